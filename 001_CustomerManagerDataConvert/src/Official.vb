' Maps one row of the Official table for LINQ to SQL. Each Column property is read and written as
' the column of the same name, and Id is the primary key. OfficialTypeId and CustomerId are the
' keys behind the OfficialType and Customer associations, whose linked rows sit in the private
' EntityRef fields named by each Association's Storage. OfficialTypeName reads through
' OfficialType, so it depends on that link being loaded or set. The audit and sync columns also
' fulfil IBaseTable, so the class can be handled through that interface like the other mapped
' tables.
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports Fensavex.Db

<Table()>
Public Class Official
    Inherits BaseTable(Of Official)
    Implements IBaseTable

#Region "メンバ"

    ''' <summary>ID</summary>
    <Column(IsPrimaryKey:=True)>
    Public Property Id As Long

    ''' <summary>コード
    ''' <para>100 固定(必須)(全角19字(半角なら38字)以内)</para></summary>
    <Column()>
    Public Property Code As String

    ''' <summary>名前
    ''' <para>必須(全角19字(半角なら38字)以内)</para></summary>
    <Column()>
    Public Property Name As String

    ''' <summary>フリガナ
    ''' <para>全角63文字以内</para>
    ''' </summary>
    <Column()>
    Public Property Kana As String

    ''' <summary>役職ID
    ''' <para>1 固定(必須)</para></summary>
    <Column()>
    Public Property OfficialTypeId As Long

    ''' <summary>電話番号
    ''' <para>全角8字以内==自宅TEL</para></summary>
    <Column()>
    Public Property PhoneNumber As String

    ''' <summary>メールアドレス
    ''' <para>全角が553字以内</para></summary>
    <Column()>
    Public Property Email As String

    ''' <summary>
    ''' Key column named by ThisKey on the Customer association below. The linked Customer is found
    ''' by matching this value against that table's key.
    ''' </summary>
    <Column()>
    Public Property CustomerId As Long

    ''' <summary>会社名</summary>
    <Column()>
    Public Property CompanyName As String

    ''' <summary>ユニット</summary>
    <Column()>
    Public Property Unit As String

    ''' <summary>ポスト</summary>
    <Column()>
    Public Property Post As String

    ''' <summary>メモ
    ''' <para>CustomerID の番号尾行の備考(全角32(分類)字以内)</para>
    ''' </summary>
    <Column()>
    Public Property Note As String

    <Column()>
    Public Property IsActive As Boolean

    ''' <summary>作成日時</summary>
    <Column()>
    Public Property CreatedAt As DateTime? Implements IBaseTable.CreatedAt

    ''' <summary>更新日時</summary>
    <Column()>
    Public Property UpdatedAt As DateTime? Implements IBaseTable.UpdatedAt

    ''' <summary>削除日時</summary>
    <Column()>
    Public Property DeletedAt As DateTime? Implements IBaseTable.DeletedAt

    ''' <summary>編集者ID</summary>
    <Column()>
    Public Property EditorId As Long Implements IBaseTable.EditorId

    ''' <summary>有効フラグ</summary>
    <Column()>
    Public Property Enabled As Boolean

    ''' <summary>同期番号</summary>
    <Column()>
    Public Property SyncNumber As Long Implements IBaseTable.SyncNumber

    ''' <summary>同期コード</summary>
    <Column()>
    Public Property SyncChar As String Implements IBaseTable.SyncChar


    ''' <summary>役職名</summary>
    ''' <remarks>紐付いて無い場合は空文字を返す</remarks>
    Public ReadOnly Property OfficialTypeName As String
        Get
            ' With no linked type, an empty string comes back instead of Nothing. Callers can then
            ' show or join the name without a null check.
            If Me.OfficialType Is Nothing Then
                Return String.Empty
            Else
                Return Me.OfficialType.Name
            End If
        End Get
    End Property

    ''' <summary>
    ''' Backing field for OfficialType. The Association's Storage points LINQ to SQL here, so it
    ''' fills and tracks the reference directly rather than through the property setter.
    ''' </summary>
    Private _OfficialType As EntityRef(Of OfficialType)

    ''' <summary>紐付いている役職</summary>
    <Association(IsForeignKey:=True, Storage:="_OfficialType", ThisKey:="OfficialTypeId")>
    Public Property OfficialType As OfficialType
        Get
            Return _OfficialType.Entity
        End Get
        Set(value As OfficialType)
            _OfficialType.Entity = value
        End Set
    End Property

    Private _Customer As EntityRef(Of Customer)

    ''' <summary>紐付いている顧客</summary>
    <Association(IsForeignKey:=True, Storage:="_Customer", ThisKey:="CustomerId")>
    Public Property Customer As Customer
        Get
            Return _Customer.Entity
        End Get
        Set(value As Customer)
            _Customer.Entity = value
        End Set
    End Property

#End Region

End Class
