''' <summary>
''' 顧客種別分類
''' </summary>
Public Enum CustomerTypes As Integer
    ''' <summary>
    ''' Zero is kept for "not set" and real kinds start at 1, while the old list makes Personal 0,
    ''' so old values must be mapped, not cast.
    ''' </summary>
    None = 0
    ''' <summary>個人</summary>
    Personal = 1
    ''' <summary>法人</summary>
    Company = 2
End Enum
