' Maps the consumption tax category table through LINQ to SQL attributes, with Id as primary key
' and Code and Name exposed through ICommonMaster. It carries the shared IBaseTable audit and sync
' columns, and DefaultId holds 1 as the default identifier.
Imports System.Data.Linq.Mapping

''' <summary>
''' 消費税区分
''' </summary>
<Table>
Public Class TaxType
    Inherits BaseTable(Of TaxType)
    Implements IBaseTable, ICommonMaster

    ''' <summary>既定の識別子</summary>
    Public Const DefaultId As Long = 1L

    ''' <summary>識別子</summary>
    <Column(IsPrimaryKey:=True)> Public Property Id As Long
    ''' <summary>コード</summary>
    <Column>
    Public Property Code As String Implements ICommonMaster.Code
    ''' <summary>名称</summary>
    <Column>
    Public Property Name As String Implements ICommonMaster.Name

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
    ''' Enabled has no Column attribute, so LINQ to SQL neither reads nor writes it; it exists only
    ''' in memory.
    ''' </summary>
    Public Property Enabled As Boolean

    <Column>
    Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    <Column>
    Public Property SyncChar As String Implements IBaseTable.SyncChar
#End Region

End Class
