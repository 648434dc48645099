''' <summary>
''' 消費税データ
''' </summary>
Public Class TaxTypeData

    ''' <summary>内税仕入</summary>
    Public Property InPrice As Decimal
    ''' <summary>内税売上</summary>
    Public Property OutPrice As Decimal
    ''' <summary>内税税額</summary>
    Public Property InTax As Decimal
    ''' <summary>外税税額</summary>
    Public Property OutTax As Decimal

    ''' <summary>消費税率</summary>
    Public Property TaxRate As Decimal
    ''' <summary>消費税額</summary>
    Public Property Tax As Decimal

End Class
