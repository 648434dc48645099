' Maps a dated tax rate with a rounding mode. Its shared helpers compute a tax amount for a price
' under one of three RoundModes. GetTaxValue computes tax added on top of a tax-exclusive price,
' while GetTaxInValue extracts the tax already contained in a tax-inclusive price. Both return 0
' for any other mode value.
Imports System.ComponentModel
Imports System.Data.Linq.Mapping
Imports Fensavex.Db

<Table()> Public Class Tax
    Inherits BaseTable(Of Tax)
    Implements IBaseTable

    'Id,TaxTypeId,Date,Rate,RoundMode,CreatedAt,UpdatedAt,DeletedAt,EditorId,Enabled,SyncNumber,SyncChar
    <Column(IsPrimaryKey:=True)> Public Property Id As Long
    <Column()> Public Property TaxTypeId As Long
    <Column()> Public Property [Date] As Date
    <Column()> Public Property Rate As Decimal
    <Column()> Public Property RoundMode As Integer
    <Column()> Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Column()> Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Column()> Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt

    <Column()> Public Property EditorId As Long Implements IBaseTable.EditorId '使用しない
    Public Property Enabled As Boolean  '使用しない
    <Column()> Public Property SyncNumber As Long Implements IBaseTable.SyncNumber '使用しない
    <Column()> Public Property SyncChar As String Implements IBaseTable.SyncChar '使用しない

    Public ReadOnly Property RoundModeName As String
        Get
            Return CType(RoundMode, RoundModes).ToEnumName()
        End Get
    End Property

    ''' <summary>
    ''' Rate is a percentage: price 1,005 at rate 8 gives 80.4, which Truncate makes 80, Ceiling 81
    ''' and Round 80; an exact 80.5 would round to 81.
    ''' </summary>
    Public Shared Function GetTaxValue(price As Decimal, rate As Decimal, round As Integer) As Decimal
        Dim tax As Decimal = 0
        Select Case CType(round, RoundModes)
            Case RoundModes.Truncate
                ' 切り捨て
                tax = Math.Truncate((price * rate) / 100)
            Case RoundModes.Ceiling
                ' 切り上げ
                tax = Math.Ceiling((price * rate) / 100)
            Case RoundModes.Round
                ' 四捨五入
                tax = Math.Round((price * rate) / 100, MidpointRounding.AwayFromZero)
            Case Else
                tax = 0
        End Select

        Return tax
    End Function

    Public Shared Function GetTaxInValue(price As Decimal, rate As Decimal, round As Integer) As Decimal
        Dim tax As Decimal = 0
        ' taxIn is the tax contained in the tax-inclusive price: at rate 8, 1,000 * 8 / 108 = 74.07.
        Dim taxIn = price * rate / (100 + rate)
        Select Case CType(round, RoundModes)
            Case RoundModes.Truncate
                ' 切り捨て
                tax = CInt(Fix(taxIn))
            Case RoundModes.Ceiling
                ' 切り上げ
                tax = Math.Ceiling(taxIn)
            Case RoundModes.Round
                ' 四捨五入
                tax = Math.Round(taxIn, MidpointRounding.AwayFromZero)
            Case Else
                tax = 0
        End Select

        Return tax
    End Function

End Class
