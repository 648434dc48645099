Imports System.Data.Linq.Mapping

''' <summary>
''' The database's own catalog, sqlite_master; only the name column maps.
''' </summary>
<Table(Name:="sqlite_master")> _
Public Class SQLiteMaster

    <Column(Name:="name")> _
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property
    Private _Name As String


End Class
