' Maps a schedule entry to a LINQ to SQL row that is tied to one customer and to any number of
' users. Users are linked through ScheduleUser rows in the Associations EntitySet, matched on
' their ScheduleId. UserIdList, Users and UserNames are views over that set. The constructor must
' create the EntitySet because the Associations setter assigns into the existing instance rather
' than replacing it.
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
<Table>
Public Class Schedule
    Inherits BaseTable(Of Schedule)
    Implements IBaseTable

    <Column(IsPrimaryKey:=True, CanBeNull:=False)>
    Public Property Id As Long

    <Column>
    Public Property CustomerId As Long
    <Column>
    Public Property OfficialName As String
    <Column>
    Public Property StartDate As Date
    <Column>
    Public Property FinishDate As Date?
    <Column>
    Public Property Title As String
    <Column>
    Public Property Content As String
    <Column>
    Public Property Status As Boolean
    <Column>
    Public Property IsAllDay As Boolean
    <Column>
    Public Property IsPrivate As Boolean
    <Column>
    Public Property RoutineId As Long
    <Column>
    Public Property Place As String
    <Column>
    Public Property NavigationRange As Integer
    <Column>
    Public Property CompletedAt As Date?
    <Column>
    Public Property IsFinishedHide As Boolean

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

    ''' <summary>
    ''' A deferred query that is re-evaluated on each enumeration, so it always reflects the current
    ''' contents of Associations.
    ''' </summary>
    Public ReadOnly Property UserIdList As IEnumerable(Of Long)
        Get
            Return From a In Me.Associations Select a.UserId
        End Get
    End Property
    ''' <summary>
    ''' Built on Users, so each name comes from the User entity that the matching association row
    ''' references.
    ''' </summary>
    Public ReadOnly Property UserNames As IEnumerable(Of String)
        Get
            Return From u In Me.Users Select u.Name
        End Get
    End Property
    Public ReadOnly Property CustomerName As String
        Get
            ' Returns an empty string, not Nothing, when no customer is resolved for CustomerId.
            If Me.Customer IsNot Nothing Then
                Return Me.Customer.Name
            Else
                Return String.Empty
            End If
        End Get
    End Property

#Region "Association"
    Private _Customer As EntityRef(Of Customer)

    <Association(Storage:="_Customer", ThisKey:="CustomerId")>
    Public Property Customer As Customer
        Get
            Return Me._Customer.Entity
        End Get
        Set(ByVal value As Customer)
            Me._Customer.Entity = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the link rows whose ScheduleId matches this schedule's Id, as set by OtherKey below.
    ''' </summary>
    Private _Associations As EntitySet(Of ScheduleUser)

    <Association(Storage:="_Associations", OtherKey:="ScheduleId")>
    Public Property Associations As EntitySet(Of ScheduleUser)
        Get
            Return Me._Associations
        End Get
        Set(ByVal value As EntitySet(Of ScheduleUser))
            ' Assign replaces the set's contents with the given entities and keeps this same
            ' EntitySet instance.
            Me._Associations.Assign(value)
        End Set
    End Property
    Public Sub New()
        Me._Associations = New EntitySet(Of ScheduleUser)()
    End Sub

    Public ReadOnly Property Users As IEnumerable(Of User)
        Get
            Return Me.Associations.Select(Function(a) a.User)
        End Get
    End Property
#End Region

End Class
