' Maps one dated entry of a support case, with its content and the staff linked through
' SupportDetailUser rows. Users projects each association to its User. UserNames, UserIdList and
' EditableUserNames all build on Users and skip users that are Nothing. FirstLine shortens the
' content for list display. EditableUserNames and MakedTime hold values only in memory.
Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports Fensavex.Db

<Table()> Public Class SupportDetail
    Inherits BaseTable(Of SupportDetail)
    Implements IBaseTable

#Region "Database Columns"

    <Column(IsPrimaryKey:=True)> Public Property Id As Long
    <Column()> Public Property SupportId As Long
    <Column(), DisplayName("対応日時")> Public Property [Date] As Date
    <Column(), DisplayName("内容")> Public Property Content As String
    <Column()> Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Column()> Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Column()> Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt

    '使用しない
    <Column()> Public Property EditorId As Long Implements IBaseTable.EditorId
    Public Property Enabled As Boolean  '使用しない
    '使用しない
    <Column()> Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    '使用しない
    <Column()> Public Property SyncChar As String Implements IBaseTable.SyncChar

#End Region

#Region "Extension"

    Public ReadOnly Property Users As IEnumerable(Of User)
        Get
            ' Deferred projection: it is re-evaluated against Associations each time it is
            ' enumerated, and an association without a user yields Nothing.
            Return Associations.Select(Function(a) a.User)
        End Get
    End Property

    <DisplayName("担当者")>
    Public ReadOnly Property UserNames As String
        Get
            Dim names = From u In Users
                        Where u IsNot Nothing
                        Select u.Name
            ' Two linked users named A and B plus one missing user give "A, B"; no links give an
            ' empty string.
            Return String.Join(", ", names.ToArray())
        End Get
    End Property

    <DisplayName("内容")>
    Public ReadOnly Property FirstLine As String
        Get
            Dim cont As String = If(Me.Content, String.Empty)
            ' CRLF becomes LF first so a Windows break splits once; a lone CR left after that is
            ' removed, so "a" CR "b" joins into "ab". A null Content gives "", which splits into
            ' one empty element.
            cont = cont.Replace(vbCrLf, vbLf).Replace(vbCr, String.Empty)
            Return cont.Split(vbLf).FirstOrDefault()
        End Get
    End Property


    Public ReadOnly Property UserIdList As IEnumerable(Of Long)
        Get
            ' Also deferred, so the Ids reflect the associations present when it is enumerated.
            Return Me.Users.Where(Function(u) u IsNot Nothing).Select(Function(u) u.Id)
        End Get
    End Property

#End Region

#Region "Association"

    <Association(Storage:="_Support", ThisKey:="SupportId")>
    Public Property Support As Support
        Get
            Return Me._Support.Entity
        End Get
        Set(ByVal value As Support)
            Me._Support.Entity = value
        End Set
    End Property
    Private _Support As EntityRef(Of Support)

    <Association(Storage:="_Associations", OtherKey:="SupportDetailId")>
    Public Property Associations As EntitySet(Of SupportDetailUser)
        Get
            Return Me._Associations
        End Get
        Set(ByVal value As EntitySet(Of SupportDetailUser))
            Me._Associations.Assign(value)
        End Set
    End Property
    Private _Associations As New EntitySet(Of SupportDetailUser)

#End Region

#Region "Custom Property"

    Public Property EditableUserNames As String
        Get
            ' A blank or whitespace-only override falls back to the names from Users, so setting
            ' "" or spaces clears it. Users that are not found are skipped, as in UserNames.
            If String.IsNullOrWhiteSpace(Me._EditableUserNames) Then
                Dim names = From u In Users
                            Where u IsNot Nothing
                            Select u.Name
                Return String.Join(", ", names.ToArray())
            Else
                Return Me._EditableUserNames
            End If

        End Get
        Set(value As String)
            Me._EditableUserNames = value
        End Set
    End Property
    Private _EditableUserNames As String

    ''' <summary>
    ''' Set from Now when the instance is constructed; it has no Column, so it is never saved or
    ''' loaded.
    ''' </summary>
    Public Property MakedTime As Date = Now

#End Region

End Class
