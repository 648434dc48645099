' Maps one sales record to the table named after the class and adds display-ready values derived
' from it. The scalar Column properties pass through backing fields. Customer, User, UserGroup and
' the Details set come from LINQ to SQL associations. The read-only properties marked DisplayName
' combine those values into text or totals, for example for grid columns bound by property name.
' The Details-based properties scan the line items, so their results depend on the detail rows
' being loaded. Clone builds a new unsaved record from an existing one, copying only some header
' fields.
Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Table()> Public Class Sales
    Inherits BaseTable(Of Sales)
    Implements IBaseTable

#Region "メンバー"
    Private _CustomerId As Long
    Private _CustomerName As String
    Private _OfficialName As String
    Private _Date As Date
    Private _UserId As Long
    Private _UserGroupId As Long
    Private _Title As String
    ''' <summary>
    ''' A new Sales starts as paid unless the loaded row or the caller sets IsPaid to False.
    ''' </summary>
    Private _IsPaid As Boolean = True
    Private _Amount As Integer
    Private _Subtotal As Decimal
    Private _TaxOut As Decimal
    Private _Adjust As Decimal
    Private _Total As Decimal
    Private _Tax As Decimal
    Private _CostTotal As Decimal
    Private _Note As String
    Private _CreatedAt As Date?
    Private _UpdatedAt As Date?
    Private _DeletedAt As Date?
    Private _EditorId As Long
    Private _SyncNumber As Long
    Private _SyncChar As String

    Private _Customer As EntityRef(Of Customer)
    Private _User As EntityRef(Of User)
    Private _UserGroup As EntityRef(Of UserGroup)
    ''' <summary>
    ''' Created inline, so Details is never Nothing on a constructed object. The Nothing checks in
    ''' the properties below therefore only matter if something else clears the field.
    ''' </summary>
    Private _Details As EntitySet(Of SalesDetail) = New EntitySet(Of SalesDetail)
#End Region

    ''' <summary>ID</summary>
    <Column(IsPrimaryKey:=True)> Public Property Id As Long
    ''' <summary>顧客ID</summary>
    <Column()> Public Property CustomerId As Long
        Get
            Return _CustomerId
        End Get
        Set(ByVal value As Long)
            _CustomerId = value
        End Set
    End Property
    ''' <summary>顧客名</summary>
    <Column()> Public Property CustomerName As String
        Get
            Return _CustomerName
        End Get
        Set(ByVal value As String)
            _CustomerName = value
        End Set
    End Property
    ''' <summary>正式名称</summary>
    <Column()> Public Property OfficialName As String
        Get
            Return _OfficialName
        End Get
        Set(ByVal value As String)
            _OfficialName = value
        End Set
    End Property
    ''' <summary>売上日</summary>
    <Column()> Public Property [Date] As Date
        Get
            Return _Date
        End Get
        Set(ByVal value As Date)
            _Date = value
        End Set
    End Property
    ''' <summary>担当者</summary>
    <Column()> Public Property UserId As Long
        Get
            Return _UserId
        End Get
        Set(ByVal value As Long)
            _UserId = value
        End Set
    End Property
    ''' <summary>担当部署ID</summary>
    <Column()> Public Property UserGroupId As Long
        Get
            Return _UserGroupId
        End Get
        Set(ByVal value As Long)
            _UserGroupId = value
        End Set
    End Property
    ''' <summary>件名</summary>
    <Column()> <DisplayName("件名")> Public Property Title As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property
    ''' <summary>入金済み</summary>
    <Column()> Public Property IsPaid As Boolean
        Get
            Return _IsPaid
        End Get
        Set(ByVal value As Boolean)
            _IsPaid = value
        End Set
    End Property
    ''' <summary>個数</summary>
    <Column()> Public Property Amount As Integer
        Get
            Return _Amount
        End Get
        Set(ByVal value As Integer)
            _Amount = value
        End Set
    End Property
    ''' <summary>小計</summary>
    <Column()> Public Property Subtotal As Decimal
        Get
            Return _Subtotal
        End Get
        Set(ByVal value As Decimal)
            _Subtotal = value
        End Set
    End Property
    ''' <summary>消費税</summary>
    <Column()> Public Property TaxOut As Decimal
        Get
            Return _TaxOut
        End Get
        Set(ByVal value As Decimal)
            _TaxOut = value
        End Set
    End Property
    ''' <summary>調整額</summary>
    <Column()> Public Property Adjust As Decimal
        Get
            Return _Adjust
        End Get
        Set(ByVal value As Decimal)
            _Adjust = value
        End Set
    End Property
    ''' <summary>売上（税込み）</summary>
    <Column()> <DisplayName("売上(税込)")> Public Property Total As Decimal
        Get
            Return _Total
        End Get
        Set(ByVal value As Decimal)
            _Total = value
        End Set
    End Property
    ''' <summary>消費税</summary>
    <Column()> <DisplayName("消費税")> Public Property Tax As Decimal
        Get
            Return _Tax
        End Get
        Set(ByVal value As Decimal)
            _Tax = value
        End Set
    End Property
    ''' <summary>原価</summary>
    <Column()> Public Property CostTotal As Decimal
        Get
            Return _CostTotal
        End Get
        Set(ByVal value As Decimal)
            _CostTotal = value
        End Set
    End Property
    ''' <summary>備考</summary>
    <Column()> Public Property Note As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            _Note = value
        End Set
    End Property
    ''' <summary>登録日時</summary>
    <Column()> Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
        Get
            Return _CreatedAt
        End Get
        Set(ByVal value As Date?)
            _CreatedAt = value
        End Set
    End Property
    ''' <summary>更新日時</summary>
    <Column()> Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
        Get
            Return _UpdatedAt
        End Get
        Set(ByVal value As Date?)
            _UpdatedAt = value
        End Set
    End Property
    ''' <summary>削除日時</summary>
    <Column()> Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt
        Get
            Return _DeletedAt
        End Get
        Set(ByVal value As Date?)
            _DeletedAt = value
        End Set
    End Property
    ''' <summary>更新者</summary>
    <Column()> Public Property EditorId As Long Implements IBaseTable.EditorId
        Get
            Return _EditorId
        End Get
        Set(ByVal value As Long)
            _EditorId = value
        End Set
    End Property
    ''' <summary>
    ''' Not marked Column, so LINQ to SQL neither reads nor writes it and it lives only in memory.
    ''' </summary>
    Public Property Enabled As Boolean
    ''' <summary>同期用番号</summary>
    <Column()> Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
        Get
            Return _SyncNumber
        End Get
        Set(ByVal value As Long)
            _SyncNumber = value
        End Set
    End Property
    ''' <summary>同期用文字列</summary>
    <Column()> Public Property SyncChar As String Implements IBaseTable.SyncChar
        Get
            Return _SyncChar
        End Get
        Set(ByVal value As String)
            _SyncChar = value
        End Set
    End Property

    ''' <summary>顧客</summary>
    <Association(ThisKey:="CustomerId", Storage:="_Customer")> _
    Public Property Customer As Customer
        Get
            Return _Customer.Entity
        End Get
        Set(ByVal value As Customer)
            _Customer.Entity = value
        End Set
    End Property
    ''' <summary>ユーザー</summary>
    <Association(ThisKey:="UserId", Storage:="_User")> _
    Public Property User As User
        Get
            Return _User.Entity
        End Get
        Set(ByVal value As User)
            _User.Entity = value
        End Set
    End Property
    ''' <summary>ユーザーグループ</summary>
    <Association(ThisKey:="UserGroupId", Storage:="_UserGroup")> _
    Public Property UserGroup As UserGroup
        Get
            Return _UserGroup.Entity
        End Get
        Set(ByVal value As UserGroup)
            _UserGroup.Entity = value
        End Set
    End Property
    ''' <summary>詳細リスト</summary>
    <Association(ThisKey:="Id", OtherKey:="SalesId", Storage:="_Details")> _
    Public Property Details As EntitySet(Of SalesDetail)
        Get
            Return _Details
        End Get
        Set(ByVal value As EntitySet(Of SalesDetail))
            _Details.Assign(value)
        End Set
    End Property

    ''' <summary>売上日</summary>
    <DisplayName("売上日")> Public ReadOnly Property SalesDate As String
        Get
            ' Formats the sale date with the weekday abbreviation and the hour and minute. ddd
            ' uses the current culture's day names, and slashes and colons are also culture
            ' separators, so the text varies by locale.
            Return [Date].ToString("yyyy/MM/dd(ddd) HH:mm")
        End Get
    End Property
    ''' <summary>担当者名</summary>
    <DisplayName("担当者")> Public ReadOnly Property UserName() As String
        Get
            ' Returns String.Empty when no user is linked. Reading User may trigger a deferred
            ' load by UserId.
            If User IsNot Nothing Then Return User.Name
            Return String.Empty
        End Get
    End Property
    ''' <summary>売上（税抜き）</summary>
    <DisplayName("売上(税抜)")> Public ReadOnly Property TotalMinusTax As Decimal
        Get
            ' Worked number: Total 1100 and Tax 100 give 1000. Both are stored columns, so this
            ' only holds if they were saved consistently.
            Return Total - Tax
        End Get
    End Property
    ''' <summary>
    ''' Joins the product names of all details in their set order. For example, details named A and
    ''' B give "A, B". No details give an empty string, because joining an empty array returns "".
    ''' </summary>
    Public ReadOnly Property ProductNames As String
        Get
            Dim result = ""
            If Details IsNot Nothing Then
                Dim a As New List(Of String)
                For Each d In Details
                    a.Add(d.ProductName)
                Next
                result = String.Join(", ", a.ToArray)
            End If
            Return result
        End Get
    End Property
    Public ReadOnly Property TitleProductNames As String
        Get
            ' IIf evaluates both arguments, so ProductNames walks the details even when Title is
            ' used. The Object result is converted back to String implicitly. Title wins unless it
            ' is Nothing, empty or only whitespace.
            Return IIf(String.IsNullOrWhiteSpace(Title), ProductNames, Title)
        End Get
    End Property
    ''' <summary>
    ''' Stops at the first detail with tax-inclusive pricing. Returns False when there are no
    ''' details.
    ''' </summary>
    Public ReadOnly Property ExistTaxInProduct As Boolean
        Get
            If Details IsNot Nothing Then
                For Each d In Details
                    If d.PriceType = PriceTypes.TaxIn Then Return True
                Next
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Same scan as ExistTaxInProduct, but matches tax-exclusive pricing.
    ''' </summary>
    Public ReadOnly Property ExistTaxOutProduct As Boolean
        Get
            If Details IsNot Nothing Then
                For Each d In Details
                    If d.PriceType = PriceTypes.TaxOut Then Return True
                Next
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Same scan again, but matches untaxed pricing.
    ''' </summary>
    Public ReadOnly Property ExistNonTaxProduct As Boolean
        Get
            If Details IsNot Nothing Then
                For Each d In Details
                    If d.PriceType = PriceTypes.NonTax Then Return True
                Next
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' -1 marks "no customer", so callers must not treat it as a valid group id.
    ''' </summary>
    Public ReadOnly Property CustomerGroup1Id As Long
        Get
            If Customer IsNot Nothing Then Return Customer.CustomerGroup1Id
            Return -1
        End Get
    End Property
    ''' <summary>
    ''' The result has no Id, Date, details, timestamps, editor or sync values, so it stays a new
    ''' unsaved record with default values for those. The caller must set what it needs before
    ''' inserting it.
    ''' </summary>
    Public Shared Function Clone(ByVal source As Sales) As Sales
        Dim result = New Sales
        ' Taken from the loaded Customer object, not from source.CustomerId. So the copy gets 0
        ' when the association is not loaded, even if source.CustomerId is set.
        result.CustomerId = If(source.Customer Is Nothing, 0, source.Customer.Id)
        result.CustomerName = source.CustomerName
        result.OfficialName = source.OfficialName
        ' The owner becomes the logged-in user, not the source's user. With nobody logged in,
        ' UserId stays 0.
        If User.Logined Then result.UserId = User.LoginUser.Id
        result.UserGroupId = source.UserGroupId
        result.Title = source.Title
        result.IsPaid = source.IsPaid
        result.Amount = source.Amount
        result.Subtotal = source.Subtotal
        result.TaxOut = source.TaxOut
        result.Adjust = source.Adjust
        result.Total = source.Total
        result.Tax = source.Tax
        result.CostTotal = source.CostTotal
        result.Note = source.Note
        Return result
    End Function
End Class
