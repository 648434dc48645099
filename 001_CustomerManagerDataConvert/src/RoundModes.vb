''' <summary>
''' 端数処理
''' </summary>
Public Enum RoundModes As Integer
    ''' <summary>
    ''' The value 2 is unused: Ceiling is 3 and Round is 4, so the members are not a continuous
    ''' range.
    ''' </summary>
    None = 0
    ''' <summary>切り捨て</summary>
    Truncate = 1
    ''' <summary>切り上げ</summary>
    Ceiling = 3
    ''' <summary>四捨五入</summary>
    Round = 4
End Enum
