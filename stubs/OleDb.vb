' Stand-in for the Microsoft Jet OLE DB provider (System.Data.OleDb), which Mono does not have.
' Compiled into the 001 project only off Windows (see its .vbproj); on Windows the real provider
' is used. It holds only the members that MDBAssist.vb, MDBAssistException.vb and Old/ComUpdate*.vb
' call, and hands the work on to System.Data.SQLite: here an "Access file" is an SQLite file.
' - Data Source is taken from the connection string, its backslashes turned to '/' off Windows.
'   The file must exist, as with Jet; no connection pooling, so a closed file can be copied over.
' - The Jet database password and Mode (share/exclusive) are accepted and NOT enforced: the file
'   is a plain, unencrypted SQLite file and several connections may open it at once.
' - The Jet SQL of the project's own statements is turned into SQLite's by JetSql (JetSql.vb).
' - Parameters bind by position, as OLE DB does; a marker's name does not matter.
' - A failing statement raises OleDbException with one OleDbError whose NativeError is SQLite's
'   result code (never one that MDBAssist retries).
Imports System.Data.SQLite
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Inner As SQLiteConnection

        Public Sub New(ByVal connectionString As String)
            Dim path As String = Regex.Match(connectionString, "Data Source\s*=\s*(""(?<p>[^""]*)""|(?<p>[^;]*))", RegexOptions.IgnoreCase).Groups("p").Value.Trim
            If IO.Path.DirectorySeparatorChar <> "\"c Then path = path.Replace("\"c, "/"c)
            Inner = New SQLiteConnection(New SQLiteConnectionStringBuilder With {.DataSource = path, .Pooling = False, .FailIfMissing = True}.ToString)
        End Sub

        Public Sub Open()
            JetSql.Run(Sub() Inner.Open())
            JetSql.BindFunctions(Inner)
        End Sub

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand(Me)
        End Function

        Public Function BeginTransaction() As OleDbTransaction
            Return JetSql.Run(Function() New OleDbTransaction(Inner.BeginTransaction()))
        End Function

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public NotInheritable Class OleDbTransaction
        Implements IDisposable

        Friend ReadOnly Inner As SQLiteTransaction

        Friend Sub New(ByVal inner As SQLiteTransaction)
            Me.Inner = inner
        End Sub

        Public Sub Commit()
            JetSql.Run(Sub() Inner.Commit())
        End Sub

        Public Sub Rollback()
            JetSql.Run(Sub() Inner.Rollback())
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public NotInheritable Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub
    End Class

    Public NotInheritable Class OleDbCommand
        Implements IDisposable

        Private ReadOnly connection As OleDbConnection

        Public Property CommandText As String = ""
        Public Property Transaction As OleDbTransaction
        Public ReadOnly Property Parameters As New List(Of OleDbParameter)

        Friend Sub New(ByVal connection As OleDbConnection)
            Me.connection = connection
        End Sub

        ''' <summary>The command in SQLite's SQL, the first parameters bound to its markers in order.</summary>
        Private Function CreateSQLiteCommand() As SQLiteCommand
            Dim markers As Integer = 0
            Dim cmd As New SQLiteCommand(JetSql.Translate(CommandText, markers), connection.Inner)
            If Transaction IsNot Nothing Then cmd.Transaction = Transaction.Inner
            For Each p As OleDbParameter In Parameters.Take(markers)
                cmd.Parameters.Add(New SQLiteParameter With {.Value = If(p.Value, DBNull.Value)})
            Next
            Return cmd
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Dim cmd As SQLiteCommand = CreateSQLiteCommand()
            Return JetSql.Run(Function() New OleDbDataReader(cmd.ExecuteReader(), cmd))
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SQLiteCommand = CreateSQLiteCommand()
                Return JetSql.Run(Function() cmd.ExecuteNonQuery())
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using r As OleDbDataReader = ExecuteReader()
                Return If(r.Read(), r(0), Nothing)
            End Using
        End Function

        ''' <summary>A copy with the same connection, text, transaction and parameter values.</summary>
        Public Function Clone() As OleDbCommand
            Dim copy As New OleDbCommand(connection) With {.CommandText = CommandText, .Transaction = Transaction}
            copy.Parameters.AddRange(Parameters.Select(Function(p) New OleDbParameter(p.ParameterName, p.Value)))
            Return copy
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class OleDbDataReader
        Implements IDisposable

        Private ReadOnly inner As SQLiteDataReader
        Private ReadOnly command As SQLiteCommand

        Friend Sub New(ByVal inner As SQLiteDataReader, ByVal command As SQLiteCommand)
            Me.inner = inner
            Me.command = command
        End Sub

        Public ReadOnly Property IsClosed As Boolean
            Get
                Return inner.IsClosed
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer
            Get
                Return inner.FieldCount
            End Get
        End Property

        Public Function GetName(ByVal i As Integer) As String
            Return inner.GetName(i)
        End Function

        ''' <summary>The value as the column's declared type gives it; a date column holding text Jet
        ''' would have turned into a date (e.g. '2012/11/01') is read as that date.</summary>
        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Try
                    Return inner.GetValue(i)
                Catch ex As FormatException
                    Return Date.Parse(inner.GetString(i), Globalization.CultureInfo.InvariantCulture)
                End Try
            End Get
        End Property

        ''' <summary>A name "alias.COLUMN" (Jet's name for a column that two joined tables share) is
        ''' COLUMN of the table that the alias stands for in the statement.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Dim q As Match = Regex.Match(name, "^(\w+)\.(\w+)$")
                If q.Success Then
                    Dim table As String = Regex.Match(command.CommandText, "(\w+)\s+(AS\s+)?" & q.Groups(1).Value & "\b", RegexOptions.IgnoreCase).Groups(1).Value
                    For i As Integer = 0 To FieldCount - 1
                        If String.Equals(inner.GetName(i), q.Groups(2).Value, StringComparison.OrdinalIgnoreCase) AndAlso
                           {table, q.Groups(1).Value}.Contains(inner.GetTableName(i), StringComparer.OrdinalIgnoreCase) Then Return Item(i)
                    Next
                End If
                Return Item(inner.GetOrdinal(name))
            End Get
        End Property

        Public Function GetValues(ByVal values As Object()) As Integer
            For i As Integer = 0 To Math.Min(values.Length, FieldCount) - 1
                values(i) = Item(i)
            Next
            Return Math.Min(values.Length, FieldCount)
        End Function

        Public Function Read() As Boolean
            Return JetSql.Run(Function() inner.Read())
        End Function

        Public Sub Close()
            inner.Close()
            command.Dispose()
        End Sub

        Private Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public NotInheritable Class OleDbDataAdapter
        Public ReadOnly Property SelectCommand As OleDbCommand

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        ''' <summary>Adds the rows of SelectCommand to the table (and the columns it lacks).</summary>
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim count As Integer = 0
            Using r As OleDbDataReader = SelectCommand.ExecuteReader()
                For i As Integer = 0 To r.FieldCount - 1
                    If Not dataTable.Columns.Contains(r.GetName(i)) Then dataTable.Columns.Add(r.GetName(i), GetType(Object))
                Next
                While r.Read()
                    Dim row As DataRow = dataTable.NewRow()
                    For i As Integer = 0 To r.FieldCount - 1
                        row(r.GetName(i)) = r(i)
                    Next
                    dataTable.Rows.Add(row)
                    count += 1
                End While
            End Using
            Return count
        End Function
    End Class

    Public NotInheritable Class OleDbException
        Inherits Common.DbException

        Public ReadOnly Property Errors As OleDbError()

        Friend Sub New(ByVal ex As SQLiteException)
            MyBase.New(ex.Message, ex)
            Errors = {New OleDbError(ex.ErrorCode)}
        End Sub
    End Class

    Public NotInheritable Class OleDbError
        Public ReadOnly Property NativeError As Integer

        Friend Sub New(ByVal nativeError As Integer)
            Me.NativeError = nativeError
        End Sub
    End Class

End Namespace
