Imports System.Data.Linq.Mapping

''' <summary>
''' Table name defaults to the class name; only the name column maps.
''' </summary>
<Table()> _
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
