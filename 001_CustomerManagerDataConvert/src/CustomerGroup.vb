' Defines two LINQ to SQL entity classes with identical columns, each mapped to its own table
' named after the class because Linq.Table is given no Name. Each passes itself as the type
' argument to BaseTable, exposes Code and Name through ICommonMaster, and carries the audit and
' sync columns required by IBaseTable.
Imports Linq = System.Data.Linq.Mapping

<Linq.Table> Public Class CustomerGroup1
    Inherits BaseTable(Of CustomerGroup1)
    Implements IBaseTable
    Implements ICommonMaster

    ''' <summary>
    ''' Id is the only primary key column and is not marked as database-generated, so the caller
    ''' must assign it before inserting a row.
    ''' </summary>
    <Linq.Column(IsPrimaryKey:=True)> Public Property Id As Long
    <Linq.Column> Public Property Code As String Implements ICommonMaster.Code
    ''' <summary>
    ''' NumericCode is nullable and separate from the string Code, and ICommonMaster does not expose
    ''' it.
    ''' </summary>
    <Linq.Column> Public Property NumericCode As Long?
    <Linq.Column> Public Property Name As String Implements ICommonMaster.Name
    <Linq.Column> Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Linq.Column> Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Linq.Column> Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt
    <Linq.Column> Public Property EditorId As Long Implements IBaseTable.EditorId
    <Linq.Column> Public Property Enabled As Boolean
    <Linq.Column> Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    <Linq.Column> Public Property SyncChar As String Implements IBaseTable.SyncChar
End Class
''' <summary>
''' CustomerGroup2 repeats every CustomerGroup1 column but maps to its own table, so a column added
''' to one class is not picked up by the other.
''' </summary>
<Linq.Table> Public Class CustomerGroup2
    Inherits BaseTable(Of CustomerGroup2)
    Implements IBaseTable
    Implements ICommonMaster

    <Linq.Column(IsPrimaryKey:=True)> Public Property Id As Long
    <Linq.Column> Public Property Code As String Implements ICommonMaster.Code
    <Linq.Column> Public Property NumericCode As Long?
    <Linq.Column> Public Property Name As String Implements ICommonMaster.Name
    <Linq.Column> Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Linq.Column> Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Linq.Column> Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt
    <Linq.Column> Public Property EditorId As Long Implements IBaseTable.EditorId
    <Linq.Column> Public Property Enabled As Boolean
    <Linq.Column> Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    <Linq.Column> Public Property SyncChar As String Implements IBaseTable.SyncChar
End Class
