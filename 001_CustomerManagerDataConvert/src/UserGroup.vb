' Maps the user group table through LINQ to SQL, with Id as primary key, Code and Name through
' ICommonMaster, and the shared IBaseTable audit and sync columns; users reach groups through
' their affiliation records.
Imports System.Data.Linq.Mapping

<Table>
Public Class UserGroup
    Inherits BaseTable(Of UserGroup)
    Implements IBaseTable, ICommonMaster

    ''' <summary>識別子</summary>
    <Column(IsPrimaryKey:=True)> Public Property Id As Long
    <Column>
    Public Property Code As String Implements ICommonMaster.Code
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
    ''' Enabled lacks a Column attribute, so it is never loaded from or saved to the table.
    ''' </summary>
    Public Property Enabled As Boolean

    <Column>
    Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    <Column>
    Public Property SyncChar As String Implements IBaseTable.SyncChar
#End Region

End Class
