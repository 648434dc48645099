Namespace Old
''' <summary>
''' 価格分類
''' </summary>
Public Enum PriceTypes As Integer
    ''' <summary>
    ''' None is -1 and In is 0, so a zero default reads as tax-included, not as None.
    ''' </summary>
    None = -1
    ''' <summary>内税</summary>
    [In] = 0
    ''' <summary>外税</summary>
    Out
    ''' <summary>非課税</summary>
    NonTax
End Enum
End Namespace
