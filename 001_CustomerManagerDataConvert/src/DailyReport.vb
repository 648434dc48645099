' Maps a daily report header and its timed detail lines as LINQ to SQL tables. DailyReport reaches
' its User through UserId, held in an EntityRef. It reaches its lines through an EntitySet matched
' on DailyReportDetail.DailyReportId. The DisplayName attributes supply the Japanese captions
' shown when these objects are bound through System.ComponentModel. UserName flattens the
' associated user into a plain string for display.
Imports System.ComponentModel
Imports System.Data.Linq
Imports Linq = System.Data.Linq.Mapping

<Linq.Table> Public Class DailyReport
    Inherits BaseTable(Of DailyReport)
    Implements IBaseTable

    <Linq.Column(IsPrimaryKey:=True)> Public Property Id As Long
    <Linq.Column> Public Property UserId As Long
    ''' <summary>
    ''' The brackets are required because Date is a Visual Basic keyword. The same applies in
    ''' DailyReportDetail and Holiday.
    ''' </summary>
    <Linq.Column> <DisplayName("日付")> Public Property [Date] As Date
    <Linq.Column> Public Property Content As String
    <Linq.Column> Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Linq.Column> Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Linq.Column> Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt
    <Linq.Column> Public Property EditorId As Long Implements IBaseTable.EditorId
    <Linq.Column> Public Property Enabled As Boolean
    <Linq.Column> Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    <Linq.Column> Public Property SyncChar As String Implements IBaseTable.SyncChar

    ''' <summary>
    ''' The association attribute names this field as its Storage, so LINQ to SQL loads and tracks
    ''' the related User through it rather than through the property.
    ''' </summary>
    Private _User As EntityRef(Of User)
    ''' <summary>
    ''' The set is created up front, so Details never returns Nothing, even on a report that has not
    ''' been loaded from the database.
    ''' </summary>
    Private _Details As New EntitySet(Of DailyReportDetail)

    <Linq.Association(Storage:="_User", ThisKey:="UserId")> Public Property User As User
        Get
            Return _User.Entity
        End Get
        Set(value As User)
            _User.Entity = value
        End Set
    End Property

    <Linq.Association(Storage:="_Details", OtherKey:="DailyReportId")> Public Property Details As EntitySet(Of DailyReportDetail)
        Get
            Return _Details
        End Get
        Set(value As EntitySet(Of DailyReportDetail))
            ' Assign copies the given items into the existing set instead of replacing the
            ' instance, so LINQ to SQL keeps tracking the same collection.
            _Details.Assign(value)
        End Set
    End Property

    <DisplayName("担当者")> Public ReadOnly Property UserName As String
        Get
            ' This returns an empty string instead of throwing when no User is associated, for
            ' example when UserId matches no row.
            If User IsNot Nothing Then
                Return User.Name
            End If
            Return ""
        End Get
    End Property

End Class

<Linq.Table> Public Class DailyReportDetail
    Inherits BaseTable(Of DailyReportDetail)
    Implements IBaseTable

    <Linq.Column(IsPrimaryKey:=True)> Public Property Id As Long
    <Linq.Column> Public Property DailyReportId As Long
    <Linq.Column> <DisplayName("時刻")> Public Property [Date] As Date
    <Linq.Column> <DisplayName("内容")> Public Property Content As String
    <Linq.Column> Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Linq.Column> Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Linq.Column> Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt
    <Linq.Column> Public Property EditorId As Long Implements IBaseTable.EditorId
    <Linq.Column> Public Property Enabled As Boolean
    <Linq.Column> Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    <Linq.Column> Public Property SyncChar As String Implements IBaseTable.SyncChar
End Class
