' Maps the holiday table, with one row per dated, named holiday plus an IsDownloaded flag. Like
' the other tables, it carries the audit and sync columns required by IBaseTable and uses Id as
' its only primary key, which the caller must assign.
Imports Linq = System.Data.Linq.Mapping

<Linq.Table> Public Class Holiday
    Inherits BaseTable(Of Holiday)
    Implements IBaseTable

    <Linq.Column(IsPrimaryKey:=True)> Public Property Id As Long
    <Linq.Column> Public Property [Date] As Date
    <Linq.Column> Public Property Name As String
    <Linq.Column> Public Property IsDownloaded As Boolean
    <Linq.Column> Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Linq.Column> Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Linq.Column> Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt
    <Linq.Column> Public Property EditorId As Long Implements IBaseTable.EditorId
    <Linq.Column> Public Property Enabled As Boolean
    <Linq.Column> Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    <Linq.Column> Public Property SyncChar As String Implements IBaseTable.SyncChar
End Class
