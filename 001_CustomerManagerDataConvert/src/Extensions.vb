''' <summary>
''' Supplies extension helpers for enums and strings. ToEnumName returns the value's ToString, which
''' gives the member name for a defined value and the number otherwise. The generic ToInteger and
''' ToLong box the structure into Object and then convert it with CType, so CustomerTypes.Company
''' gives 2. The string overloads parse with TryParse in the current culture. When parsing fails
''' (Nothing, empty, non-numeric or out-of-range integer text), they return the type's MaxValue
''' rather than 0. So "12".ToInteger() gives 12, while "abc".ToInteger() gives 2147483647, and
''' callers must test for MaxValue to detect bad input.
''' </summary>
Module Extensions

#Region "Enumeration"

    ''' <summary>
    ''' 列挙体から文字列に変換する
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ToEnumName(Of T As Structure)(ByVal obj As T) As String

        Return obj.ToString()

    End Function

#End Region

#Region "Convert"

    ''' <summary>
    ''' クラスから名称を返す
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ToClassName(Of T)(obj As T) As String

        Return ""

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function IsExcludeToComboItem(Of T As Structure)(ByVal obj As T) As Boolean

        Return False

    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function ToInteger(Of T As Structure)(ByVal obj As T) As Integer

        Dim value As Object = obj
        Return CType(value, Integer)

    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function ToLong(Of T As Structure)(ByVal obj As T) As Long

        Dim value As Object = obj
        Return CType(value, Long)

    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function ToInteger(ByVal s As String) As Integer

        Dim ret As Integer = 0
        If Integer.TryParse(s, ret) = True Then
            Return ret
        End If
        Return Integer.MaxValue

    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function ToLong(ByVal s As String) As Long

        Dim ret As Long = 0
        If Long.TryParse(s, ret) = True Then
            Return ret
        End If
        Return Long.MaxValue

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ToDouble(ByVal s As String) As Double

        Dim ret As Double = 0.0
        If Double.TryParse(s, ret) = True Then
            Return ret
        End If
        Return Double.MaxValue

    End Function
    ''' <summary>
    ''' 文字列をDecimalに変換する
    ''' </summary>
    ''' <param name="s">変換される文字列</param>
    ''' <returns>変換されたDecimal値</returns>
    <Runtime.CompilerServices.Extension()>
    Public Function ToDecimal(ByVal s As String) As Decimal

        Dim ret As Decimal = 0D
        If Decimal.TryParse(s, ret) = True Then
            Return ret
        End If
        Return Decimal.MaxValue

    End Function

#End Region

End Module
