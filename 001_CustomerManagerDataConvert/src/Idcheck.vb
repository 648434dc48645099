' Maps a single-column table holding one Long Id per row, via LINQ to SQL.
Imports System.Data.Linq.Mapping

<Table()> _
Public Class IdCheck

    <Column()> _
    Public Property Id() As Long
        Get
            Return _Id
        End Get
        Set(value As Long)
            _Id = value
        End Set
    End Property
    Private _Id As Long

End Class
