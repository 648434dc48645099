' Holds one routine row and computes views of it. The Column properties pass values straight
' through private backing fields. LINQ to SQL fills the Customer reference and the Schedules and
' Associations sets through their Association keys. CustomerName, UserIdList and Users read those
' associations, so they only return data once the DataContext has attached or loaded the related
' rows. IrregularDates and IrregularMonths both split the same IrregularSettings text on line
' feeds: the first reads each line as a full date, the second as a month and day.
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' Maps one recurring schedule routine to its table through LINQ to SQL attributes. Only properties
''' marked Column are read and written; Enabled carries no such attribute here.
''' </summary>
<Table()> Public Class Routine
    Inherits BaseTable(Of Routine)
    Implements IBaseTable

    ''' <summary>
    ''' Backing fields for the Column properties. Those columns give no Storage, so LINQ to SQL
    ''' reads and writes through the property accessors and these fields are only touched through
    ''' them.
    ''' </summary>
    Private _RangeStartDate As Date?
    Private _RangeFinishDate As Date?
    Private _RepeatType As Integer
    Private _DayOfWeeks As Integer
    Private _RepeatStep As Integer
    Private _IrregularSettings As String
    Private _StartDate As Date?
    Private _FinishDate As Date?
    Private _IsAllDay As Boolean
    Private _IsLastDay As Boolean
    Private _StartDay As Integer?
    Private _FinishDay As Integer?
    Private _StartHour As Integer?
    Private _FinishHour As Integer?
    Private _StartMinute As Integer?
    Private _FinishMinute As Integer?
    Private _Title As String
    Private _CustomerId As Long
    Private _Content As String
    Private _NavigationRange As Integer
    Private _IsFinishedHide As Boolean
    Private _CreatedAt As Date?
    Private _UpdatedAt As Date?
    Private _DeletedAt As Date?
    Private _EditorId As Long
    Private _SyncNumber As Long
    Private _SyncChar As String
    ''' <summary>
    ''' EntityRef is a structure, so this field needs no initialiser. Its Entity starts as Nothing
    ''' until a customer is assigned or loaded by CustomerId.
    ''' </summary>
    Private _Customer As EntityRef(Of Customer)
    ''' <summary>
    ''' Created inline so the Schedules getter never returns Nothing. The setter refills this same
    ''' instance rather than swapping it, so the DataContext keeps tracking one collection per
    ''' routine.
    ''' </summary>
    Private _Schedules As EntitySet(Of Schedule) = New EntitySet(Of Schedule)
    Private _Associations As EntitySet(Of RoutineUser) = New EntitySet(Of RoutineUser)

    ''' <summary>ID</summary>
    <Column(IsPrimaryKey:=True)> Public Property Id As Long
    ''' <summary>繰り返し開始日</summary>
    <Column()> Public Property RangeStartDate As Date?
        Get
            Return _RangeStartDate
        End Get
        Set(ByVal value As Date?)
            _RangeStartDate = value
        End Set
    End Property
    ''' <summary>繰り返し終了日</summary>
    <Column()> Public Property RangeFinishDate As Date?
        Get
            Return _RangeFinishDate
        End Get
        Set(ByVal value As Date?)
            _RangeFinishDate = value
        End Set
    End Property
    ''' <summary>繰り返しタイプ [ 0:無し, 1:毎日, 2:毎週, 3:毎月, 4:毎年, 5:不定期 ]</summary>
    <Column()> Public Property RepeatType As Integer
        Get
            Return _RepeatType
        End Get
        Set(ByVal value As Integer)
            _RepeatType = value
        End Set
    End Property
    ''' <summary>複数の組み合わせ</summary>
    <Column()> Public Property DayOfWeeks As Integer
        Get
            Return _DayOfWeeks
        End Get
        Set(ByVal value As Integer)
            _DayOfWeeks = value
        End Set
    End Property
    ''' <summary>間隔</summary>
    <Column()> Public Property RepeatStep As Integer
        Get
            Return _RepeatStep
        End Get
        Set(ByVal value As Integer)
            _RepeatStep = value
        End Set
    End Property
    ''' <summary>不定期の日付</summary>
    <Column()> Public Property IrregularSettings As String
        Get
            Return _IrregularSettings
        End Get
        Set(ByVal value As String)
            _IrregularSettings = value
        End Set
    End Property
    ''' <summary>定期開始日</summary>
    <Column()> Public Property StartDate As Date?
        Get
            Return _StartDate
        End Get
        Set(ByVal value As Date?)
            _StartDate = value
        End Set
    End Property
    ''' <summary>定期終了日</summary>
    <Column()> Public Property FinishDate As Date?
        Get
            Return _FinishDate
        End Get
        Set(ByVal value As Date?)
            _FinishDate = value
        End Set
    End Property
    ''' <summary>終日か否かのフラグ</summary>
    <Column()> Public Property IsAllDay As Boolean
        Get
            Return _IsAllDay
        End Get
        Set(ByVal value As Boolean)
            _IsAllDay = value
        End Set
    End Property
    ''' <summary>最終日か否かのフラグ</summary>
    <Column()> Public Property IsLastDay As Boolean
        Get
            Return _IsLastDay
        End Get
        Set(ByVal value As Boolean)
            _IsLastDay = value
        End Set
    End Property
    ''' <summary>開始日（定期日付）</summary>
    <Column()> Public Property StartDay As Integer?
        Get
            Return _StartDay
        End Get
        Set(ByVal value As Integer?)
            _StartDay = value
        End Set
    End Property
    ''' <summary>終了日（定期日付）</summary>
    <Column()> Public Property FinishDay As Integer?
        Get
            Return _FinishDay
        End Get
        Set(ByVal value As Integer?)
            _FinishDay = value
        End Set
    End Property
    ''' <summary>開始時間</summary>
    <Column()> Public Property StartHour As Integer?
        Get
            Return _StartHour
        End Get
        Set(ByVal value As Integer?)
            _StartHour = value
        End Set
    End Property
    ''' <summary>終了時間</summary>
    <Column()> Public Property FinishHour As Integer?
        Get
            Return _FinishHour
        End Get
        Set(ByVal value As Integer?)
            _FinishHour = value
        End Set
    End Property
    ''' <summary>開始分</summary>
    <Column()> Public Property StartMinute As Integer?
        Get
            Return _StartMinute
        End Get
        Set(ByVal value As Integer?)
            _StartMinute = value
        End Set
    End Property
    ''' <summary>終了分</summary>
    <Column()> Public Property FinishMinute As Integer?
        Get
            Return _FinishMinute
        End Get
        Set(ByVal value As Integer?)
            _FinishMinute = value
        End Set
    End Property
    ''' <summary>件名</summary>
    <Column()> Public Property Title As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property
    ''' <summary>お客様ID</summary>
    <Column()> Public Property CustomerId As Long
        Get
            Return _CustomerId
        End Get
        Set(ByVal value As Long)
            _CustomerId = value
        End Set
    End Property
    ''' <summary>内容</summary>
    <Column()> Public Property Content As String
        Get
            Return _Content
        End Get
        Set(ByVal value As String)
            _Content = value
        End Set
    End Property
    ''' <summary>ナビゲート期間（月〜日）</summary>
    <Column()> Public Property NavigationRange As Integer
        Get
            Return _NavigationRange
        End Get
        Set(ByVal value As Integer)
            _NavigationRange = value
        End Set
    End Property
    ''' <summary>最終日が来たら非表示にするか否か</summary>
    <Column()> Public Property IsFinishedHide As Boolean
        Get
            Return _IsFinishedHide
        End Get
        Set(ByVal value As Boolean)
            _IsFinishedHide = value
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
            ' Reading Entity may make the DataContext load the customer row matching CustomerId
            ' when deferred loading is on. It stays Nothing when no row matches or the entity is
            ' detached.
            Return _Customer.Entity
        End Get
        Set(ByVal value As Customer)
            _Customer.Entity = value
        End Set
    End Property
    ''' <summary>スケジュールの集合</summary>
    <Association(OtherKey:="RoutineId", Storage:="_Schedules")> _
    Public Property Schedules As EntitySet(Of Schedule)
        Get
            Return _Schedules
        End Get
        Set(ByVal value As EntitySet(Of Schedule))
            ' Assign replaces the contents of the existing set with the items of value instead of
            ' replacing the field, so the association storage the mapping points at stays the same
            ' object.
            _Schedules.Assign(value)
        End Set
    End Property
    ''' <summary>関連</summary>
    <Association(OtherKey:="RoutineId", Storage:="_Associations")> _
    Public Property Associations As EntitySet(Of RoutineUser)
        Get
            Return _Associations
        End Get
        Set(ByVal value As EntitySet(Of RoutineUser))
            ' Same as Schedules: the contents are copied into the existing set, so the UserIdList
            ' and Users projections keep reading the tracked collection.
            _Associations.Assign(value)
        End Set
    End Property
    ''' <summary>
    ''' Empty string rather than Nothing when no customer is linked, so callers can show or
    ''' concatenate the result without a null check.
    ''' </summary>
    Public ReadOnly Property CustomerName As String
        Get
            If Customer IsNot Nothing Then Return Customer.Name
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' The Select is deferred, so each enumeration reads Associations again and sees rows added or
    ''' removed since the property was read.
    ''' </summary>
    Public ReadOnly Property UserIdList As IEnumerable(Of Long)
        Get
            ' 関連オブジェクトに関連担当者が含まれているので処理はシンプル
            Return Associations.Select(Function(a) a.UserId)
        End Get
    End Property
    ''' <summary>
    ''' Deferred like UserIdList. Each item is whatever the RoutineUser's own User reference holds
    ''' when enumerated.
    ''' </summary>
    Public ReadOnly Property Users As IEnumerable(Of User)
        Get
            ' 関連オブジェクトに関連担当者が含まれているので処理はシンプル
            Return Associations.Select(Function(a) a.User)
        End Get
    End Property
    ''' <summary>
    ''' Returns a new list on every read, holding only the lines that parse as dates, in their
    ''' original order. Lines that do not parse are dropped silently. Blank text gives an empty
    ''' list, but IrregularSettings must not be Nothing, or Split fails before any line is checked.
    ''' </summary>
    Public ReadOnly Property IrregularDates As IEnumerable(Of Date)
        Get
            Dim result = New List(Of Date)
            ' Splitting on line feed alone means text stored with CR+LF leaves a carriage return
            ' on each piece, and IsDate must accept it for that line to count.
            For Each date_string In IrregularSettings.Split(vbLf)
                If IsDate(date_string) Then
                    ' The string is converted to Date implicitly with the same culture-dependent
                    ' parsing IsDate just accepted, so the conversion cannot fail here.
                    result.Add(date_string)
                End If
            Next
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Like IrregularDates, this returns a fresh filtered list and needs IrregularSettings to be
    ''' non-Nothing. Here each line is expected to hold a month and day without a year.
    ''' </summary>
    Public ReadOnly Property IrregularMonths As IEnumerable(Of Date)
        Get
            Dim result = New List(Of Date)
            ' Each line holds only a month and day. Year 2000 is prefixed for the first check because
            ' it is a leap year; the second check, in the current year, lets 29 February through only
            ' in a year that has that day.
            For Each month_string In IrregularSettings.Split(vbLf)
                ' AndAlso skips the second check when the first fails. A line that is already a
                ' full date becomes invalid once "2000/" is prefixed, so full dates are rejected
                ' here.
                If IsDate("2000/" & month_string) AndAlso IsDate(month_string) Then
                    ' The stored Date comes from the bare line, so its year is the one the
                    ' conversion fills in, not 2000. For example, two lines giving 15 March and 29
                    ' February become the current year's 15 March, plus 29 February only in a leap
                    ' year.
                    result.Add(month_string)
                End If
            Next
            Return result
        End Get
    End Property
End Class
