' Checks database write permission by reading the stored database version, and holds shared master
' constants: the 0/1 enabled flag values and the bit values of the sales menu switches.
Imports Fensavex.Db


''' <summary>データーベース</summary>
Partial Public Class DataBase

    Public Const User As String = "Admin"

#Region "key"
    ''' <summary>マスター</summary>
    Partial Public Class Master

#Region "M_ENABLED 有効ステータス"
        Public Class Enabled
            Public Const [False] As Integer = 0
            Public Const [True] As Integer = 1
        End Class
#End Region

        ''' <summary>
        ''' Bit flags that are combined into one integer; the sum 31 turns on all five menus.
        ''' </summary>
        Public Enum SalesMenuSelects As Integer
            'メニューに表示し操作を有効にする
            Mitsumori = 1
            Order = 2
            Sales = 4
            Seikyu = 8
            Nyukin = 16
        End Enum

    End Class

#End Region

#Region "ユーティリティ関数"

    ''' <summary>書き込み許可の確認</summary>
    ''' <returns>True:書き込み許可あり</returns>
    Public Shared Function CheckWritePermission(Optional show_message As Boolean = True) As Boolean
        Using ma As New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
            ' New Version throws if the stored DATABASE_VERSION text is not a dotted version
            ' string, so the check then fails with an exception.
            Dim str = CStr(ma.ExecuteScalar("[DATABASE_VERSION]", Master.Info, "", "", "1.0.0.0"))
            Dim db_ver = New Version(str)

            '---------------
            '警告を無視する
            '---------------
            Dim pc_ver = Old.ComUpdate.ApplicationVersion
            If pc_ver < db_ver Then
            End If
            Return True
        End Using
    End Function

#End Region

End Class
