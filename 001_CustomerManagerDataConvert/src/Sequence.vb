Imports System.Data.Linq.Mapping
<Table>
Partial Public Class Sequence
    Inherits BaseTable(Of Sequence)
    Implements IBaseTable

    ''' <summary>
    ''' The database assigns Id on insert, so a new Sequence holds 0 until LINQ to SQL submits it
    ''' and reads the value back.
    ''' </summary>
    <Column(IsPrimaryKey:=True, IsDbGenerated:=True, CanBeNull:=False)>
    Public Property Id As Long
    <Column>
    Public Property Name As String
    <Column>
    Public Property Key As Long
    <Column>
    Public Property Status As Integer
    <Column>
    Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Column>
    Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Column>
    Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt
    <Column>
    Public Property EditorId As Long Implements IBaseTable.EditorId
    ''' <summary>
    ''' The Enabled property maps to the Enable column and cannot be null, so new rows store False
    ''' unless set.
    ''' </summary>
    <Column(Name:="Enable", CanBeNull:=False)>
    Public Property Enabled As Boolean
    <Column>
    Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    <Column>
    Public Property SyncChar As String Implements IBaseTable.SyncChar

    ''' <summary>
    ''' Shortcut that always passes the shared Controller.Context. Call the overload that takes a
    ''' context directly when working with another one.
    ''' </summary>
    Public Shared Function GetNewId(Of T As {Class, New})() As Long
        ' T passes through unchanged, so the id depends on T, not Sequence.
        Return GetNewId(Of T)(Controller.Context)
    End Function

End Class
