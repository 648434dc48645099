''' <summary>
''' 価格分類
''' </summary>
Public Enum PriceTypes As Integer
    ''' <summary>
    ''' New codes start at 1, but the old list has -1 for none and 0 for tax-included, so a direct
    ''' cast shifts meaning: old Out (1) would read as TaxIn (1).
    ''' </summary>
    None = 0
    ''' <summary>内税</summary>
    TaxIn = 1
    ''' <summary>外税</summary>
    TaxOut = 2
    ''' <summary>非課税</summary>
    NonTax = 3
End Enum
