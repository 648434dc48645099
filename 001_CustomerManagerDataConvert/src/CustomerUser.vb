' Maps a link row between a Customer and a User through LINQ to SQL attributes. CustomerId and
' UserId hold the two keys, and the Customer and User properties expose the related entities
' through EntityRef storage fields. The timestamp, editor and sync columns implement the
' IBaseTable members, while the class also derives from BaseTable(Of CustomerUser). No property
' checks or transforms its value on assignment.
Imports System.Data.Linq.Mapping

Imports Fensavex.Db
Imports System.Data.Linq


''' <summary>
''' With no Name argument, the Table attribute maps the class to a table named after the class
''' itself.
''' </summary>
<Table()> _
Public Class CustomerUser
    Inherits BaseTable(Of CustomerUser)
    Implements IBaseTable

#Region "定義"
#End Region

#Region "フィールド"
    ''' <summary>
    ''' These are the storage fields named in the Association attributes below, so LINQ to SQL
    ''' writes loaded related entities straight into them. EntityRef is a structure, so the fields
    ''' need no construction.
    ''' </summary>
    Private _Customer As EntityRef(Of Customer)
    Private _User As EntityRef(Of User)
#End Region

#Region "プロパティ"
    ''' <summary>
    ''' This auto-implemented key is the only IsPrimaryKey column, so it is what the DataContext
    ''' uses to track row identity.
    ''' </summary>
    <Column(IsPrimaryKey:=True)>
    Public Property Id() As Long

    <Column()>
    Public Property CustomerId() As Long
        Get
            Return _CustomerId
        End Get
        Set(ByVal value As Long)
            _CustomerId = value
        End Set
    End Property
    Private _CustomerId As Long

    <Column()>
    Public Property UserId() As Long
        Get
            Return _UserId
        End Get
        Set(ByVal value As Long)
            _UserId = value
        End Set
    End Property
    Private _UserId As Long

    ''' <summary>
    ''' Nullable so a row may have no creation, update or deletion time stored; these three
    ''' implement the IBaseTable timestamps.
    ''' </summary>
    <Column()>
    Public Property CreatedAt() As Nullable(Of Date) Implements IBaseTable.CreatedAt
        Get
            Return _CreatedAt
        End Get
        Set(ByVal value As Nullable(Of Date))
            _CreatedAt = value
        End Set
    End Property
    Private _CreatedAt As Nullable(Of DateTime)

    <Column()>
    Public Property UpdatedAt() As Nullable(Of Date) Implements IBaseTable.UpdatedAt
        Get
            Return _UpdatedAt
        End Get
        Set(ByVal value As Nullable(Of Date))
            _UpdatedAt = value
        End Set
    End Property
    Private _UpdatedAt As Nullable(Of DateTime)

    <Column()>
    Public Property DeletedAt() As Nullable(Of Date) Implements IBaseTable.DeletedAt
        Get
            Return _DeletedAt
        End Get
        Set(ByVal value As Nullable(Of Date))
            _DeletedAt = value
        End Set
    End Property
    Private _DeletedAt As Nullable(Of DateTime)

    <Column()>
    Public Property EditorId() As Long Implements IBaseTable.EditorId
        Get
            Return _EditorId
        End Get
        Set(ByVal value As Long)
            _EditorId = value
        End Set
    End Property
    Private _EditorId As Long

    ''' <summary>
    ''' Enabled is a mapped column but is not part of IBaseTable, unlike the neighbouring audit and
    ''' sync columns.
    ''' </summary>
    <Column()>
    Public Property Enabled() As Boolean

    <Column()>
    Public Property SyncChar() As String Implements IBaseTable.SyncChar
        Get
            Return _SyncChar
        End Get
        Set(ByVal value As String)
            _SyncChar = value
        End Set
    End Property
    Private _SyncChar As String

    <Column()>
    Public Property SyncNumber() As Long Implements IBaseTable.SyncNumber
        Get
            Return _SyncNumber
        End Get
        Set(ByVal value As Long)
            _SyncNumber = value
        End Set
    End Property
    Private _SyncNumber As Long

    ''' <summary>
    ''' ThisKey ties this association to CustomerId. Setting Customer only replaces the entity held
    ''' in _Customer and does not copy its key into CustomerId.
    ''' </summary>
    <Association(Storage:="_Customer", ThisKey:="CustomerId")> _
    Public Property Customer() As Customer
        Get
            Return Me._Customer.Entity
        End Get
        Set(ByVal value As Customer)
            Me._Customer.Entity = value
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as Customer, keyed by UserId and stored in _User.
    ''' </summary>
    <Association(Storage:="_User", ThisKey:="UserId")> _
    Public Property User() As User
        Get
            Return Me._User.Entity
        End Get
        Set(ByVal value As User)
            Me._User.Entity = value
        End Set
    End Property
#End Region

#Region "メソッド"
#End Region

End Class
