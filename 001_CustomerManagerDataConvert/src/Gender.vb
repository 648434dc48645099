''' <summary>性別</summary>
Public Class Gender

    ''' <summary>性別コードから表示文字列を取得</summary>
    Public Shared Function GetGenderStr(ByVal code As String) As String
        ' Codes other than 1 to 3 give an empty string.
        Select Case code
            Case "1"
                Return "男性"
            Case "2"
                Return "女性"
            Case "3"
                Return "その他（企業など）"
        End Select
        Return ""
    End Function

    ''' <summary>表示文字列から性別コードを取得</summary>
    Public Shared Function GetGenderCode(ByVal str As String) As String
        ' その他 and the longer label that GetGenderStr returns for code 3 both map to 3; any
        ' unknown text gives "0".
        Select Case str
            Case "男性"
                Return "1"
            Case "女性"
                Return "2"
            Case "その他", "その他（企業など）"
                Return "3"
        End Select
        Return "0"
    End Function

    ''' <summary>
    ''' These values match the string codes above. Code 0 has no member.
    ''' </summary>
    Public Enum Types As Integer
        Male = 1
        Female = 2
        Other = 3
    End Enum

End Class
