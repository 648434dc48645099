' Maps one support case to a LINQ to SQL entity linked to its customer, its support type and its
' dated detail entries. The DisplayName labels name the values shown to users. The read-only
' extension properties turn the associations into display text. The customer and type names fall
' back to an empty string when the related row is absent, and the staff names come from the detail
' entries.
Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports Fensavex.Db

<Table()> Public Class Support
    Inherits BaseTable(Of Support)
    Implements IBaseTable

#Region "Database Columns"

    <Column(IsPrimaryKey:=True)> Public Property Id As Long
    <Column()> Public Property CustomerId As Long
    <Column()> <DisplayName("関係者")> Public Property OfficialName As String
    <Column()> Public Property SupportTypeId As Long

    <Column()> <DisplayName("件名")> Public Property Title As String
    <Column()> <DisplayName("状態")> Public Property Status As Boolean
    <Column()> <DisplayName("対応期限")> Public Property LimitDate As Date?
    <Column()> <DisplayName("完了日")> Public Property FinishDate As Date?

    <Column()> Public Property Attachments As String   '未実装
    <Column()> <DisplayName("対応日時")> Public Property LastDate As Date?

    <Column()> Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Column()> Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Column()> Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt

    '使用しない
    <Column()> Public Property EditorId As Long Implements IBaseTable.EditorId
    ''' <summary>
    ''' Without a Column attribute this value is kept only in memory and never saved.
    ''' </summary>
    Public Property Enabled As Boolean  '使用しない
    '使用しない
    <Column()> Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    '使用しない
    <Column()> Public Property SyncChar As String Implements IBaseTable.SyncChar

#End Region

#Region "Association"

    ''' <summary>
    ''' ThisKey ties CustomerId to the customer's primary key; the EntityRef holds the related
    ''' customer, and assigning Customer replaces that entity.
    ''' </summary>
    <Association(Storage:="_Customer", ThisKey:="CustomerId")>
    Public Property Customer As Customer
        Get
            Return Me._Customer.Entity
        End Get
        Set(ByVal value As Customer)
            Me._Customer.Entity = value
        End Set
    End Property
    Private _Customer As EntityRef(Of Customer)

    <Association(Storage:="_SupportType", ThisKey:="SupportTypeId")>
    Public Property SupportType As SupportType
        Get
            Return Me._SupportType.Entity
        End Get
        Set(ByVal value As SupportType)
            Me._SupportType.Entity = value
        End Set
    End Property
    Private _SupportType As EntityRef(Of SupportType)

    ''' <summary>
    ''' OtherKey makes this the set of SupportDetail rows whose SupportId equals this Id; the setter
    ''' uses Assign so the mapped set instance stays the same and only its contents are replaced.
    ''' </summary>
    <Association(Storage:="_Details", OtherKey:="SupportId")>
    Public Property Details As EntitySet(Of SupportDetail)
        Get
            Return Me._Details
        End Get
        Set(ByVal value As EntitySet(Of SupportDetail))
            Me._Details.Assign(value)
        End Set
    End Property
    Private _Details As New EntitySet(Of SupportDetail)


#End Region

#Region "Extension"

    <DisplayName("顧客名")>
    Public ReadOnly Property CustomerName As String
        Get
            If Me.Customer IsNot Nothing Then
                Return Me.Customer.Name
            End If
            Return String.Empty
        End Get
    End Property

    <DisplayName("対応分類")>
    Public ReadOnly Property SupportTypeName As String
        Get
            If Me.SupportType IsNot Nothing Then
                Return Me.SupportType.Name
            End If
            Return String.Empty
        End Get
    End Property

    <DisplayName("担当者")>
    Public ReadOnly Property LastUserNames As String
        Get
            ' Details are ordered by Date descending before their UserNames go to OnceOrDefault,
            ' so the newest entry comes first; with no details the sequence is empty.
            Return Me.Details.OrderByDescending(Function(d) d.Date).Select(Function(d) d.UserNames).OnceOrDefault()
        End Get
    End Property

#End Region

End Class
