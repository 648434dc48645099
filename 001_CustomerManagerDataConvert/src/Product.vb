' Maps the Product table for LINQ to SQL and adds read-only display values derived from it.
' DisplayName attributes supply labels that binding components, such as grids, can use as headers.
' ProductGroupId backs the ProductGroup association, whose linked row is held in the EntityRef
' named by Storage, and ProductGroupName reads through that link. PriceType is stored as an
' Integer and cast to PriceTypes for PriceTypeName and PriceTypeName2. Both of those take their
' text from Extensions.ToEnumName.
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.ComponentModel
Imports Fensavex.Db

<Table()>
Public Class Product
    Inherits BaseTable(Of Product)
    Implements IBaseTable

#Region "メンバ"

    ''' <summary>ID</summary>
    <Column(IsPrimaryKey:=True)>
    Public Property Id As Long

    ''' <summary>コード</summary>
    <Column()>
    <DisplayName("商品コード")>
    Public Property Code As String

    ''' <summary>名前</summary>
    <Column()>
    <DisplayName("商品名")>
    Public Property Name As String

    ''' <summary>かな</summary>
    <Column()>
    <DisplayName("ふりがな")>
    Public Property Kana As String

    ''' <summary>略称</summary>
    <Column()>
    <DisplayName("略称")>
    Public Property Abbreviation As String

    ''' <summary>商品群ID</summary>
    <Column()>
    Public Property ProductGroupId As Long

    ''' <summary>単位</summary>
    <Column()>
    <DisplayName("単位")>
    Public Property Unit As String

    ''' <summary>価格区分ID</summary>
    <Column()>
    Public Property PriceType As Integer = PriceTypes.TaxIn

    ''' <summary>税区分ID</summary>
    <Column()>
    Public Property TaxTypeId As Long = 1

    ''' <summary>単価(円)</summary>
    <Column()>
    <DisplayName("価格")>
    Public Property Price As Decimal

    ''' <summary>原価(円)</summary>
    <Column()>
    <DisplayName("原価")>
    Public Property Cost As Decimal

    ''' <summary>
    ''' The value is nullable, and a newly constructed Product starts at True. A row read from the
    ''' database can still carry Nothing here.
    ''' </summary>
    <Column()>
    <DisplayName("状態")>
    Public Property Status As Boolean? = True

    <Column()>
    Public Property Attachments As String

    ''' <summary>備考1</summary>
    <Column()>
    Public Property Note1 As String

    ''' <summary>備考2</summary>
    <Column()>
    Public Property Note2 As String

    ''' <summary>備考3</summary>
    <Column()>
    Public Property Note3 As String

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

#End Region

    ''' <summary>
    ''' Backing field named by the association's Storage. LINQ to SQL assigns the linked
    ''' ProductGroup to it directly, and both accessors below go through its Entity.
    ''' </summary>
    Private _ProductGroup As EntityRef(Of ProductGroup)

    ''' <summary>商品群</summary>
    <Association(Storage:="_ProductGroup", ThisKey:="ProductGroupId")>
    Public Property ProductGroup As ProductGroup
        Get
            Return _ProductGroup.Entity
        End Get
        Set(value As ProductGroup)
            _ProductGroup.Entity = value
        End Set
    End Property

    <DisplayName("商品グループ")>
    Public ReadOnly Property ProductGroupName As String
        Get
            ' If no group is linked, for example when ProductGroupId matches no loaded row, this
            ' returns an empty string instead of Nothing.
            If Me.ProductGroup IsNot Nothing Then
                Return Me.ProductGroup.Name
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>単価単位</summary>
    Public ReadOnly Property PriceTypeName As String
        Get
            ' CType accepts any Integer, including one that matches no PriceTypes member. The text
            ' produced in that case is left to ToEnumName.
            Return Extensions.ToEnumName(Of PriceTypes)(CType(Me.PriceType, PriceTypes))
        End Get
    End Property

    ''' <summary>単価単位の頭文字</summary>
    Public ReadOnly Property PriceTypeName2 As String
        Get
            Dim name As String = Extensions.ToEnumName(Of PriceTypes)(CType(Me.PriceType, PriceTypes))
            ' A missing or blank name gives an empty string rather than an empty pair of brackets.
            If String.IsNullOrWhiteSpace(name) Then Return String.Empty
            ' Only the first character of the name is kept and wrapped in brackets, so a name
            ' beginning with X becomes "[X]".
            Return String.Format("[{0}]", Left(name, 1))
        End Get
    End Property

End Class
