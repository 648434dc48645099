' Maps four link records for LINQ to SQL, each joining a user to one other record: a support
' detail, a schedule, a routine or a user group. Every class has the same shape: an Id primary
' key, two Long foreign key columns, and the created, updated and deleted timestamps. Each also
' has an editor id and two sync columns that implement IBaseTable, plus an Enabled flag that is
' not mapped. Each foreign key column is paired with an EntityRef field and an association
' property whose ThisKey names that column, so a DataContext can resolve the related row from the
' stored id. Setters only store values, and an association setter leaves the matching id column as
' it was.
Imports Fensavex.Db
Imports Fensavex.Db.SQLite

''' <summary>
''' With no Name given, the Table attribute maps the class to a table named after the class; each
''' row links one support detail to one user.
''' </summary>
<Global.System.Data.Linq.Mapping.Table()> _
Public Class SupportDetailUser
    Inherits BaseTable(Of SupportDetailUser)
    Implements IBaseTable


    ''' <summary>
    ''' Foreign key read by the SupportDetail association through ThisKey; assigning SupportDetail
    ''' does not change this field.
    ''' </summary>
    Private _SupportDetailId As Long

    Private _UserId As Long

    ''' <summary>
    ''' The three timestamps are nullable, so an unset value is stored as NULL rather than as the
    ''' Date default. Nothing in this class reads DeletedAt, so a row with it set still loads and
    ''' behaves like any other here.
    ''' </summary>
    Private _CreatedAt As System.Nullable(Of Date)

    Private _UpdatedAt As System.Nullable(Of Date)

    Private _DeletedAt As System.Nullable(Of Date)

    ''' <summary>
    ''' Not nullable, so an editor left unset is written as 0.
    ''' </summary>
    Private _EditorId As Long

    ''' <summary>
    ''' SyncChar and SyncNumber are carried for IBaseTable; this class passes their values through
    ''' unchanged and never interprets them.
    ''' </summary>
    Private _SyncChar As String

    Private _SyncNumber As Long

    ''' <summary>
    ''' An EntityRef is empty until an entity is assigned or a DataContext loads one using
    ''' SupportDetailId; while empty, Entity returns Nothing.
    ''' </summary>
    Private _SupportDetail As System.Data.Linq.EntityRef(Of SupportDetail)

    Private _User As System.Data.Linq.EntityRef(Of User)

    ''' <summary>
    ''' Only forwards to the base constructor; the EntityRef fields are not initialised here and
    ''' keep their default empty state.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Auto-implemented key column with no generation option, so LINQ to SQL sends whatever Id
    ''' holds on insert, 0 if the caller never set it.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(IsPrimaryKey:=True)> Public Property Id() As Long

    ''' <summary>
    ''' The attribute names no column, so the column takes the property name; the same holds for
    ''' every mapped property in this file.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property SupportDetailId() As Long

        Get
            Return Me._SupportDetailId
        End Get
        Set(value As Long)
            Me._SupportDetailId = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property UserId() As Long

        Get
            Return Me._UserId
        End Get
        Set(value As Long)
            Me._UserId = value
        End Set
    End Property

    ''' <summary>
    ''' CreatedAt, UpdatedAt and DeletedAt are both columns and IBaseTable members, so code typed
    ''' against IBaseTable reads and writes the same backing fields the mapping uses.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property CreatedAt() As System.Nullable(Of Date) Implements IBaseTable.CreatedAt

        Get
            Return Me._CreatedAt
        End Get
        Set(value As System.Nullable(Of Date))
            Me._CreatedAt = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property UpdatedAt() As System.Nullable(Of Date) Implements IBaseTable.UpdatedAt

        Get
            Return Me._UpdatedAt
        End Get
        Set(value As System.Nullable(Of Date))
            Me._UpdatedAt = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property DeletedAt() As System.Nullable(Of Date) Implements IBaseTable.DeletedAt

        Get
            Return Me._DeletedAt
        End Get
        Set(value As System.Nullable(Of Date))
            Me._DeletedAt = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property EditorId() As Long Implements IBaseTable.EditorId

        Get
            Return Me._EditorId
        End Get
        Set(value As Long)
            Me._EditorId = value
        End Set
    End Property

    ''' <summary>
    ''' Has no Column attribute, so LINQ to SQL neither loads nor saves it; every instance it
    ''' materialises starts with False.
    ''' </summary>
    Public Property Enabled() As Boolean

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property SyncChar() As String Implements IBaseTable.SyncChar

        Get
            Return Me._SyncChar
        End Get
        Set(value As String)
            Me._SyncChar = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property SyncNumber() As Long Implements IBaseTable.SyncNumber

        Get
            Return Me._SyncNumber
        End Get
        Set(value As Long)
            Me._SyncNumber = value
        End Set
    End Property

    ''' <summary>
    ''' ThisKey ties this association to SupportDetailId; OtherKey is not given, so the match is
    ''' made against the primary key of SupportDetail.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Storage:="_SupportDetail", ThisKey:="SupportDetailId")> _
    Public Property SupportDetail() As SupportDetail

        Get
            Return Me._SupportDetail.Entity
        End Get
        Set(value As SupportDetail)
            ' Stores the entity only. SupportDetailId keeps its old value, so a caller who swaps
            ' the detail must also set the id, or the saved row still points at the old detail.
            Me._SupportDetail.Entity = value
        End Set
    End Property

    ''' <summary>
    ''' Resolved from UserId against the primary key of User, the same way SupportDetail is
    ''' resolved.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Storage:="_User", ThisKey:="UserId")> _
    Public Property User() As User

        Get
            Return Me._User.Entity
        End Get
        Set(value As User)
            ' As with SupportDetail, UserId is not updated here.
            Me._User.Entity = value
        End Set
    End Property

End Class

''' <summary>
''' Same column layout as SupportDetailUser, but the other side of the link is a schedule, joined
''' through ScheduleId.
''' </summary>
<Global.System.Data.Linq.Mapping.Table()> _
Public Class ScheduleUser
    Inherits BaseTable(Of ScheduleUser)
    Implements IBaseTable


    ''' <summary>
    ''' Foreign key matched against the primary key of Schedule by the Schedule association.
    ''' </summary>
    Private _ScheduleId As Long

    Private _UserId As Long

    Private _CreatedAt As System.Nullable(Of Date)

    Private _UpdatedAt As System.Nullable(Of Date)

    Private _DeletedAt As System.Nullable(Of Date)

    Private _EditorId As Long

    Private _SyncChar As String

    Private _SyncNumber As Long

    ''' <summary>
    ''' Backs the association exposed through the property Schedule below.
    ''' </summary>
    Private _Schedule As System.Data.Linq.EntityRef(Of Schedule)

    Private _User As System.Data.Linq.EntityRef(Of User)

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Key column sent as-is on insert, as in SupportDetailUser.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(IsPrimaryKey:=True)> Public Property Id() As Long


    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property ScheduleId() As Long

        Get
            Return Me._ScheduleId
        End Get
        Set(value As Long)
            Me._ScheduleId = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property UserId() As Long

        Get
            Return Me._UserId
        End Get
        Set(value As Long)
            Me._UserId = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property CreatedAt() As System.Nullable(Of Date) Implements IBaseTable.CreatedAt

        Get
            Return Me._CreatedAt
        End Get
        Set(value As System.Nullable(Of Date))
            Me._CreatedAt = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property UpdatedAt() As System.Nullable(Of Date) Implements IBaseTable.UpdatedAt

        Get
            Return Me._UpdatedAt
        End Get
        Set(value As System.Nullable(Of Date))
            Me._UpdatedAt = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property DeletedAt() As System.Nullable(Of Date) Implements IBaseTable.DeletedAt

        Get
            Return Me._DeletedAt
        End Get
        Set(value As System.Nullable(Of Date))
            Me._DeletedAt = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property EditorId() As Long Implements IBaseTable.EditorId

        Get
            Return Me._EditorId
        End Get
        Set(value As Long)
            Me._EditorId = value
        End Set
    End Property

    ''' <summary>
    ''' Unmapped like Enabled in SupportDetailUser; a value set here is not kept once the row is
    ''' saved and read back.
    ''' </summary>
    Public Property Enabled() As Boolean

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property SyncChar() As String Implements IBaseTable.SyncChar

        Get
            Return Me._SyncChar
        End Get
        Set(value As String)
            Me._SyncChar = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property SyncNumber() As Long Implements IBaseTable.SyncNumber

        Get
            Return Me._SyncNumber
        End Get
        Set(value As Long)
            Me._SyncNumber = value
        End Set
    End Property

    ''' <summary>
    ''' The Schedule found through ScheduleId.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Storage:="_Schedule", ThisKey:="ScheduleId")> _
    Public Property Schedule() As Schedule
        Get
            Return Me._Schedule.Entity
        End Get
        Set(value As Schedule)
            ' Assigning a Schedule leaves ScheduleId unchanged, so the id must be set separately
            ' for the link to be saved.
            Me._Schedule.Entity = value
        End Set
    End Property

    ''' <summary>
    ''' Resolved through UserId; Entity stays Nothing on an instance that was created directly and
    ''' never assigned a User.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Storage:="_User", ThisKey:="UserId")> _
    Public Property User() As User

        Get
            Return Me._User.Entity
        End Get
        Set(value As User)
            Me._User.Entity = value
        End Set
    End Property

End Class

''' <summary>
''' Links a routine to a user; it differs from ScheduleUser only in its first key column and the
''' association built on it.
''' </summary>
<Global.System.Data.Linq.Mapping.Table()> _
Public Class RoutineUser
    Inherits BaseTable(Of RoutineUser)
    Implements IBaseTable


    ''' <summary>
    ''' Foreign key matched against the primary key of Routine by the Routine association.
    ''' </summary>
    Private _RoutineId As Long

    Private _UserId As Long

    Private _CreatedAt As System.Nullable(Of Date)

    Private _UpdatedAt As System.Nullable(Of Date)

    Private _DeletedAt As System.Nullable(Of Date)

    Private _EditorId As Long

    Private _SyncChar As String

    Private _SyncNumber As Long

    ''' <summary>
    ''' Empty until a Routine is assigned or loaded through RoutineId.
    ''' </summary>
    Private _Routine As System.Data.Linq.EntityRef(Of Routine)

    Private _User As System.Data.Linq.EntityRef(Of User)

    Public Sub New()
        MyBase.New()
    End Sub
    <Global.System.Data.Linq.Mapping.ColumnAttribute(IsPrimaryKey:=True)> Public Property Id() As Long

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property RoutineId() As Long

        Get
            Return Me._RoutineId
        End Get
        Set(value As Long)
            Me._RoutineId = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property UserId() As Long

        Get
            Return Me._UserId
        End Get
        Set(value As Long)
            Me._UserId = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property CreatedAt() As System.Nullable(Of Date) Implements IBaseTable.CreatedAt

        Get
            Return Me._CreatedAt
        End Get
        Set(value As System.Nullable(Of Date))
            Me._CreatedAt = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property UpdatedAt() As System.Nullable(Of Date) Implements IBaseTable.UpdatedAt

        Get
            Return Me._UpdatedAt
        End Get
        Set(value As System.Nullable(Of Date))
            Me._UpdatedAt = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property DeletedAt() As System.Nullable(Of Date) Implements IBaseTable.DeletedAt

        Get
            Return Me._DeletedAt
        End Get
        Set(value As System.Nullable(Of Date))
            Me._DeletedAt = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property EditorId() As Long Implements IBaseTable.EditorId

        Get
            Return Me._EditorId
        End Get
        Set(value As Long)
            Me._EditorId = value
        End Set
    End Property

    ''' <summary>
    ''' Not a column, so it is neither written nor read by LINQ to SQL.
    ''' </summary>
    Public Property Enabled() As Boolean

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property SyncChar() As String Implements IBaseTable.SyncChar

        Get
            Return Me._SyncChar
        End Get
        Set(value As String)
            Me._SyncChar = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property SyncNumber() As Long Implements IBaseTable.SyncNumber

        Get
            Return Me._SyncNumber
        End Get
        Set(value As Long)
            Me._SyncNumber = value
        End Set
    End Property

    ''' <summary>
    ''' The lookup through RoutineId happens only for instances a DataContext loaded; a directly
    ''' built instance returns whatever was last assigned, or Nothing.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Storage:="_Routine", ThisKey:="RoutineId")> _
    Public Property Routine() As Routine
        Get
            Return Me._Routine.Entity
        End Get
        Set(value As Routine)
            ' RoutineId is not touched here, so it and Routine can disagree until the caller sets
            ' both.
            Me._Routine.Entity = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.AssociationAttribute(Storage:="_User", ThisKey:="UserId")> _
    Public Property User() As User
        Get
            Return Me._User.Entity
        End Get
        Set(value As User)
            Me._User.Entity = value
        End Set
    End Property

End Class

''' <summary>
''' Puts a user in a user group; unlike the other three classes, the user key comes first and the
''' second key points at UserGroup.
''' </summary>
<Global.System.Data.Linq.Mapping.Table()> _
Public Class UserAffiliation
    Inherits BaseTable(Of UserAffiliation)
    Implements IBaseTable


    Private _UserId As Long

    ''' <summary>
    ''' Foreign key read by the UserGroup association through ThisKey; together with UserId it names
    ''' the pair this row joins.
    ''' </summary>
    Private _UserGroupId As Long

    Private _CreatedAt As System.Nullable(Of Date)

    Private _UpdatedAt As System.Nullable(Of Date)

    Private _DeletedAt As System.Nullable(Of Date)

    Private _EditorId As Long

    Private _SyncChar As String

    Private _SyncNumber As Long

    Private _User As System.Data.Linq.EntityRef(Of User)

    Private _UserGroup As System.Data.Linq.EntityRef(Of UserGroup)

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Primary key of the link row itself, separate from the UserId and UserGroupId pair it stores.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(IsPrimaryKey:=True)> Public Property Id() As Long

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property UserId() As Long

        Get
            Return Me._UserId
        End Get
        Set(value As Long)
            Me._UserId = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property UserGroupId() As Long

        Get
            Return Me._UserGroupId
        End Get
        Set(value As Long)
            Me._UserGroupId = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property CreatedAt() As System.Nullable(Of Date) Implements IBaseTable.CreatedAt

        Get
            Return Me._CreatedAt
        End Get
        Set(value As System.Nullable(Of Date))
            Me._CreatedAt = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property UpdatedAt() As System.Nullable(Of Date) Implements IBaseTable.UpdatedAt

        Get
            Return Me._UpdatedAt
        End Get
        Set(value As System.Nullable(Of Date))
            Me._UpdatedAt = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property DeletedAt() As System.Nullable(Of Date) Implements IBaseTable.DeletedAt

        Get
            Return Me._DeletedAt
        End Get
        Set(value As System.Nullable(Of Date))
            Me._DeletedAt = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property EditorId() As Long Implements IBaseTable.EditorId

        Get
            Return Me._EditorId
        End Get
        Set(value As Long)
            Me._EditorId = value
        End Set
    End Property

    ''' <summary>
    ''' Unmapped, so it starts as False on every loaded instance.
    ''' </summary>
    Public Property Enabled() As Boolean

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property SyncChar() As String Implements IBaseTable.SyncChar

        Get
            Return Me._SyncChar
        End Get
        Set(value As String)
            Me._SyncChar = value
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute()> _
    Public Property SyncNumber() As Long Implements IBaseTable.SyncNumber

        Get
            Return Me._SyncNumber
        End Get
        Set(value As Long)
            Me._SyncNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Matched from UserId against the primary key of User; setting it does not change UserId.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Storage:="_User", ThisKey:="UserId")> _
    Public Property User() As User

        Get
            Return Me._User.Entity
        End Get
        Set(value As User)
            Me._User.Entity = value
        End Set
    End Property


    ''' <summary>
    ''' Matched from UserGroupId against the primary key of UserGroup; as with User, the setter
    ''' leaves UserGroupId unchanged.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Storage:="_UserGroup", ThisKey:="UserGroupId")> _
    Public Property UserGroup() As UserGroup
        Get
            Return Me._UserGroup.Entity
        End Get
        Set(value As UserGroup)
            Me._UserGroup.Entity = value
        End Set
    End Property

End Class
