' Maps the application settings table and exposes its first row through the shared Setting
' property. Four SupportPreset properties split the SupportPreset column into line-feed-separated
' slots through getPick. Two flags report whether each password holds visible text.
Imports System.Data.Linq.Mapping
<Table>
Public Class Settings
    Inherits BaseTable(Of Settings)
    Implements IBaseTable

    Public Shared ReadOnly Property Setting() As Settings
        Get
            ' Reads the inherited Table on every call and returns Nothing when the table has no
            ' rows.
            Return Table.AsEnumerable.FirstOrDefault
        End Get
    End Property
    ''' <summary>
    ''' Shared and without a Column attribute, so it is process-wide state and is not stored in the
    ''' row.
    ''' </summary>
    Public Shared Property UserVersion As Long = 0

    <Column(IsPrimaryKey:=True, CanBeNull:=False)>
    Public Property Id As Long
    <Column>
    Public Property OpenPassword As String
    <Column>
    Public Property SalesPassword As String
    <Column>
    Public Property DataBaseVersion As Long
    <Column>
    Public Property DailyReportTemplate As String
    <Column>
    Public Property CustomerListColumns As String
    <Column>
    Public Property SendFeedBack As Boolean
    <Column>
    Public Property AdjustFisicalYear As Long
    <Column>
    Public Property StartMonth As Long
    <Column>
    Public Property SupportPreset As String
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

    Public ReadOnly Property SupportPreset1 As String
        Get
            Return getPick(0)
        End Get
    End Property
    Public ReadOnly Property SupportPreset2 As String
        Get
            Return getPick(1)
        End Get
    End Property
    Public ReadOnly Property SupportPreset3 As String
        Get
            Return getPick(2)
        End Get
    End Property
    Public ReadOnly Property SupportPreset4 As String
        Get
            Return getPick(3)
        End Get
    End Property
    Private Function getPick(ByVal index As Integer) As String
        ' Splits on line feed only. For example, "a" & vbLf & "b" gives "a" at index 0 and "b" at
        ' index 1, and indexes 2 and 3 return empty strings through the length check.
        Dim items() = SupportPreset.Split(CChar(vbLf))
        If index >= items.Length Then Return String.Empty
        Return items(index)
    End Function


    Public ReadOnly Property OpenPasswordIsSet As Boolean
        Get
            ' A password made only of whitespace counts as not set.
            Return Not String.IsNullOrWhiteSpace(Me.OpenPassword)
        End Get
    End Property

    Public ReadOnly Property SalesPasswordIsSet As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(Me.SalesPassword)
        End Get
    End Property

End Class
