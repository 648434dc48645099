' Maps the user table for LINQ to SQL and keeps the logged-in user in a shared property that Login
' sets and Logout clears, so every caller in the process sees the same user. Permission is a bit
' field: bit value 1 grants administrator and bit value 2 grants sales, and the Is/Has properties
' each test one bit. Group membership comes from the Affiliation entity set, and the group
' properties project from it on each read.
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' ユーザー
''' </summary>
<Table>
Public Class User
    Inherits BaseTable(Of User)
    Implements IBaseTable

    ''' <summary>ログインユーザ</summary>
    Public Shared Property LoginUser As User

    ''' <summary>システム管理者 2^0</summary>
    Public Const PERMISSION_ADMINISTRATOR As Integer = 1
    ''' <summary>営業権限 2^1</summary>
    Public Const PERMISSION_SALES As Integer = 2

    Public Const PermissinMax As Integer = PERMISSION_ADMINISTRATOR

    ''' <summary>
    ''' Replaces any previous login without checks; Logined reflects the change at once.
    ''' </summary>
    Public Shared Sub Login(user As User)
        LoginUser = user
    End Sub
    Public Shared Sub Logout()
        LoginUser = Nothing
    End Sub
    ''' <summary>ログイン済み？</summary>
    Public Shared ReadOnly Property Logined As Boolean
        Get
            ' True exactly when a user has been set by Login and not cleared by Logout.
            Return Not LoginUser Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' A composite format that pads a value with one space on each side; String.Format(User.Format,
    ''' "abc") gives " abc ".
    ''' </summary>
    Public Shared ReadOnly Property Format As String
        Get
            Return " {0} "
        End Get
    End Property

    ''' <summary>識別子</summary>
    <Column(IsPrimaryKey:=True)> Public Property Id As Long
    ''' <summary>ユーザー番号</summary>
    <Column>
    Public Property Code As String
    ''' <summary>名称</summary>
    <Column>
    Public Property Name As String
    ''' <summary>名称仮名</summary>
    <Column>
    Public Property Kana As String
    ''' <summary>Eメール</summary>
    <Column>
    Public Property Email As String
    ''' <summary>ログインコード</summary>
    <Column>
    Public Property LoginCode As String
    ''' <summary>ログインパスワード</summary>
    <Column>
    Public Property LoginPassword As String
    ''' <summary>表示用：*で表示</summary>
    Public ReadOnly Property LoginPasswordChar As String
        Get
            ' Returns one asterisk per password character, so "abc1" shows as "****"; a Nothing
            ' password gives an empty string.
            If LoginPassword Is Nothing Then
                Return ""
            End If
            Return New String("*"c, LoginPassword.Length)
        End Get
    End Property
    ''' <summary>
    ''' 権限
    ''' </summary>
    ''' <remarks>
    ''' Administratar:システム管理者
    ''' Sales ：売上更新
    ''' </remarks>
    <Column>
    Public Property Permission As Integer
    ''' <summary>グラフ色</summary>
    <Column>
    Public Property GraphColor As Integer = Drawing.Color.Black.ToArgb

    ''' <summary>各種設定</summary>
    <Column>
    Public Property Settings As String
    ''' <summary>使用中か否か</summary>
    <Column>
    Public Property IsActive As Boolean
#Region "ユーザーグループ"
    ''' <summary>ユーザーグループ：ID</summary>
    Public ReadOnly Property UserGroupIdList As IEnumerable(Of Long)
        Get
            ' The projection is deferred, so each enumeration reads the current contents of
            ' Affiliation.
            Return Affiliation.Select(Function(a) a.UserGroupId)
        End Get
    End Property
    ''' <summary>このユーザーが所属するユーザーグループ</summary>
    Public ReadOnly Property UserGroups As IEnumerable(Of UserGroup)
        Get
            Return Affiliation.Select(Function(a) a.UserGroup)
        End Get
    End Property
    ''' <summary>所属先ユーザーグループの名称</summary>
    Public ReadOnly Property UserGroupNames As String
        Get
            ' Joins the group names with ", "; a user with no affiliations gives an empty string.
            Return String.Join(", ", Affiliation.Select(Function(ua) ua.UserGroup.Name).ToArray)
        End Get
    End Property
#End Region

#Region "ユーザー権限"
    ''' <summary>システム管理者権限？</summary>
    Public ReadOnly Property IsAdministrator As Boolean
        Get
            ' Masks out bit 1: Permission 3 gives 3 And 1 = 1, so true; Permission 2 gives 0, so
            ' false.
            Return (Permission And PERMISSION_ADMINISTRATOR) = PERMISSION_ADMINISTRATOR
        End Get
    End Property

    ''' <summary>売上更新？</summary>
    Public ReadOnly Property HasSalesPermission As Boolean
        Get
            ' Masks out bit 2: Permission 3 gives 3 And 2 = 2, so true; Permission 1 gives 0, so
            ' false.
            Return (Permission And PERMISSION_SALES) = PERMISSION_SALES
        End Get
    End Property
#End Region

    ''' <summary>パスワード丸め</summary>
    Public ReadOnly Property DummyPassword As String
        Get
            ' Depends on LoginCode rather than the password, and always shows eight asterisks, so
            ' the display never reflects the real password length.
            If String.IsNullOrWhiteSpace(LoginCode) Then
                Return ""
            End If
            Return "********"
        End Get
    End Property

#Region "データベース共通項目"
    ''' <summary>作成日時</summary>
    <Column>
    Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    ''' <summary>更新日時</summary>
    <Column>
    Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    ''' <summary>削除日</summary>
    <Column>
    Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt
    ''' <summary>編集者</summary>
    <Column>
    Public Property EditorId As Long Implements IBaseTable.EditorId

    ''' <summary>
    ''' Not mapped to a column, so it is never loaded from or saved to the table.
    ''' </summary>
    Public Property Enabled As Boolean

    <Column>
    Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    <Column>
    Public Property SyncChar As String Implements IBaseTable.SyncChar
#End Region

#Region "コレクション参照"
    ''' <summary>
    ''' Initialised to an empty set so Affiliation is never Nothing on a new instance; Storage lets
    ''' LINQ to SQL fill this field directly, and OtherKey matches UserAffiliation.UserId against
    ''' this class's primary key.
    ''' </summary>
    Private _Affiliation As EntitySet(Of UserAffiliation) = New EntitySet(Of UserAffiliation)
    <Association(Storage:="_Affiliation", OtherKey:="UserId")>
    Public Property Affiliation As EntitySet(Of UserAffiliation)
        Get
            Return _Affiliation
        End Get
        Set(value As EntitySet(Of UserAffiliation))
            ' Assign copies the given items into the existing set instead of swapping the
            ' reference, so the object the mapping tracks stays the same.
            _Affiliation.Assign(value)
        End Set
    End Property

#End Region

End Class
