' Part of the stand-in for the Jet OLE DB provider (see OleDb.vb): turns the Jet SQL that the
' project's own statements use into SQLite's, registers the Jet functions they call, and turns
' SQLite's errors into OleDbException. Nothing beyond what those statements need.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Friend Module JetSql

        ''' <summary>Runs an SQLite call, its SQLiteException raised as OleDbException.</summary>
        Friend Function Run(Of T)(ByVal f As Func(Of T)) As T
            Try
                Return f()
            Catch ex As SQLiteException
                Throw New OleDbException(ex)
            End Try
        End Function

        Friend Sub Run(ByVal f As Action)
            Run(Function()
                    f()
                    Return True
                End Function)
        End Sub

        ''' <summary>Jet's Val and Format, as SQLite functions of the connection.</summary>
        Friend Sub BindFunctions(ByVal connection As SQLiteConnection)
            Bind(connection, "VAL", 1, Function(a) If(IsDBNull(a(0)), a(0), Val(CStr(a(0)))))
            Bind(connection, "FORMAT", 2, Function(a) If(IsDBNull(a(0)), a(0), Format(If(TypeOf a(0) Is String AndAlso IsDate(a(0)), CDate(a(0)), a(0)), CStr(a(1)))))
        End Sub

        Private Sub Bind(ByVal connection As SQLiteConnection, ByVal name As String, ByVal count As Integer, ByVal f As Func(Of Object(), Object))
            connection.BindFunction(New SQLiteFunctionAttribute(name, count, FunctionType.Scalar), New SQLiteInvokeDelegate(Function(n, a) f(a)), Nothing)
        End Sub

        ''' <summary>
        ''' Jet SQL into SQLite's: #date# literals, parameter markers (by position, counted in
        ''' markers), ISNULL(x), SELECT TOP n, ALTER COLUMN (a no-op: SQLite columns take any type),
        ''' ALTER TABLE ADD of several columns, AUTOINCREMENT/COUNTER keys, MEMO columns (text),
        ''' DROP INDEX ... ON and CREATE INDEX ... WITH PRIMARY. Quoted text and [names] stay as
        ''' they are.
        ''' </summary>
        Friend Function Translate(ByVal sql As String, ByRef markers As Integer) As String
            Dim count As Integer = 0
            Dim ddl As Boolean = Regex.IsMatch(sql, "^\s*(CREATE|ALTER)\s+TABLE\b", RegexOptions.IgnoreCase)
            Dim parts As String() = Regex.Split(sql, "('(?:[^']|'')*'|\[[^\]]*\]|""(?:[^""]|"""")*"")")
            For i As Integer = 0 To parts.Length - 1 Step 2
                Dim s As String = Regex.Replace(parts(i), "#([^#]+)#", Function(m) Date.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture).ToString("\'yyyy-MM-dd HH:mm:ss\'", CultureInfo.InvariantCulture))
                s = Regex.Replace(s, "@\w+|\?", Function(m)
                                                     count += 1
                                                     Return "?"
                                                 End Function)
                s = Regex.Replace(s, "\bISNULL\s*\(([^()]*)\)", "(($1) IS NULL)", RegexOptions.IgnoreCase)
                If ddl Then
                    s = Regex.Replace(s, "\b(AUTOINCREMENT|COUNTER)\b(\s+PRIMARY\s+KEY)?", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
                    s = Regex.Replace(s, "\bMEMO(?=\s*([,);]|$))", "TEXT", RegexOptions.IgnoreCase)
                End If
                parts(i) = s
            Next
            markers = count
            sql = String.Join("", parts)

            Const opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
            Dim top As Match = Regex.Match(sql, "^(\s*SELECT\s+)TOP\s+(\d+)\s(.*?)[\s;]*$", opt)
            If top.Success Then Return top.Groups(1).Value & top.Groups(3).Value & " LIMIT " & top.Groups(2).Value
            If Regex.IsMatch(sql, "^\s*ALTER\s+TABLE\s+\S+\s+ALTER\s+COLUMN\b", opt) Then Return "SELECT 0"
            Dim add As Match = Regex.Match(sql, "^\s*ALTER\s+TABLE\s+(\S+)\s+ADD\s+(COLUMN\s+)?(.*?)[\s;]*$", opt)
            If add.Success Then
                Return String.Join("", Regex.Split(add.Groups(3).Value, ",(?![^(]*\))").Select(Function(c) "ALTER TABLE " & add.Groups(1).Value & " ADD COLUMN " & c.Trim & ";"))
            End If
            sql = Regex.Replace(sql, "^(\s*DROP\s+INDEX\s+\S+)\s+ON\s+\S+", "$1", opt)
            Dim primary As Match = Regex.Match(sql, "^(\s*CREATE\s+)(INDEX\s.*?)\s+WITH\s+PRIMARY\b", opt)
            If primary.Success Then sql = primary.Groups(1).Value & "UNIQUE " & primary.Groups(2).Value & sql.Substring(primary.Length)
            Return sql
        End Function

    End Module

End Namespace
