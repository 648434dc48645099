' Maps one line of a sales record to a LINQ to SQL row and adds read-only values computed from the
' stored columns. ProductCode and the computed properties have no Column attribute, so the mapping
' does not persist them. Product is resolved from ProductId through an EntityRef, and
' ProductGroupId reads through it. Clone builds a new, unsaved line from the business fields of an
' existing one.
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
<Table>
Public Class SalesDetail
    Inherits BaseTable(Of SalesDetail)
    Implements IBaseTable

    Public Sub New()
        Amount = 0
    End Sub

    <Column(IsPrimaryKey:=True, CanBeNull:=False)>
    Public Property Id As Long
    <Column>
    Public Property SalesId As Long
    <Column>
    Public Property No As Integer
    <Column>
    Public Property ProductId As Long
    <Column>
    Public Property ProductName As String
    <Column>
    Public Property ProductKana As String
    <Column>
    Public Property Amount As Integer
    <Column>
    Public Property Cost As Decimal
    <Column>
    Public Property Price As Decimal
    <Column>
    Public Property Total As Decimal
    <Column>
    Public Property Tax As Decimal
    <Column>
    Public Property CostTotal As Decimal
    <Column>
    Public Property Unit As String
    <Column>
    Public Property PriceType As Integer
    <Column>
    Public Property TaxTypeId As Long
    <Column>
    Public Property Note As String
    <Column>
    Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Column>
    Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Column>
    Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt
    <Column>
    Public Property EditorId As Long Implements IBaseTable.EditorId
    ''' <summary>
    ''' Maps to a database column named Enable, not Enabled.
    ''' </summary>
    <Column(Name:="Enable", CanBeNull:=False)>
    Public Property Enabled As Boolean
    <Column>
    Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    <Column>
    Public Property SyncChar As String Implements IBaseTable.SyncChar
    '掛金計算のため現金取引の場合取り消しに対応するため取りおいておく
    Public Property ProductCode As String
    ''' <summary>
    ''' Casts the stored integer to PriceTypes and returns the name that ToEnumName gives for it.
    ''' </summary>
    Public ReadOnly Property PriceTypeName As String
        Get
            Return CType(PriceType, PriceTypes).ToEnumName()
        End Get
    End Property
    ''' <summary>
    ''' Short bracketed form of the name: a name beginning with K becomes "[K]". A null, empty or
    ''' whitespace name gives an empty string instead of "[]".
    ''' </summary>
    Public ReadOnly Property PriceTypeName2 As String
        Get
            Dim str As String = CType(PriceType, PriceTypes).ToEnumName()
            If String.IsNullOrWhiteSpace(str) Then
                Return String.Empty
            Else
                Return String.Format("[{0}]", Left(str, 1))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Computed from Amount and Price, not read from Total. For example, Amount 3 and Price 150.50
    ''' give 451.50. The Integer is widened to Decimal, so the arithmetic stays decimal.
    ''' </summary>
    Public ReadOnly Property PriceTotal As Decimal
        Get
            Return CType(Amount, Decimal) * Price
        End Get
    End Property

    Public ReadOnly Property ProductGroupId As Long
        Get
            If Me.Product IsNot Nothing Then
                Return Me.Product.ProductGroupId
            Else
                Return -1 'もし見つからなかったら「指定なし」に入れる
            End If
        End Get
    End Property

#Region "Association"
    ''' <summary>
    ''' The Association attribute names this field as its storage. LINQ to SQL fills it, and the
    ''' Product property only reads or sets its Entity.
    ''' </summary>
    Private _Product As EntityRef(Of Product)

    <Association(Storage:="_Product", ThisKey:="ProductId")>
    Public Property Product As Product
        Get
            Return Me._Product.Entity
        End Get
        Set(ByVal value As Product)
            Me._Product.Entity = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Copies No through Note only. Id, SalesId, ProductCode, the audit, Enabled and sync fields,
    ''' and the Product association stay at their defaults, so the caller must set the keys before
    ''' storing the copy.
    ''' </summary>
    Public Shared Function Clone(source As SalesDetail) As SalesDetail
        Dim dst As New SalesDetail
        dst.No = source.No
        dst.ProductId = source.ProductId
        dst.ProductName = source.ProductName
        dst.ProductKana = source.ProductKana
        dst.Amount = source.Amount
        dst.Cost = source.Cost
        dst.Price = source.Price
        dst.Total = source.Total
        dst.Tax = source.Tax
        dst.CostTotal = source.CostTotal
        dst.Unit = source.Unit
        dst.PriceType = source.PriceType
        dst.TaxTypeId = source.TaxTypeId
        dst.Note = source.Note
        Return dst
    End Function
End Class
