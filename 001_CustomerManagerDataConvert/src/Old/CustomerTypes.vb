Namespace Old
''' <summary>
''' 顧客種別分類
''' </summary>
Public Enum CustomerTypes As Integer
    ''' <summary>個人</summary>
    Personal = 0
    ''' <summary>法人</summary>
    Company
End Enum
End Namespace
