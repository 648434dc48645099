' Counts events by type in a shared in-memory dictionary and persists running totals in the
' Footprints table. CountUp only touches memory. Save adds the pending counts to each type's
' stored Count inside a transaction, inserts rows for types not yet stored, and then empties the
' counter. SetFootprints reads every row back as a comma-separated "type=count" string. The
' overloads without a context use Controller.Context.
Imports System.Linq
Imports System.Linq.Expressions
Imports Fensavex.Db
Imports Linq = System.Data.Linq.Mapping

<Linq.Table> Public Class Footprints
    Inherits BaseTable(Of Footprints)
    Implements IBaseTable

    <Linq.Column(IsPrimaryKey:=True)> Public Property Id As Long
    <Linq.Column> Public Property Type As Long
    <Linq.Column> Public Property Count As Long
    <Linq.Column> Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Linq.Column> Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Linq.Column> Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt
    <Linq.Column> Public Property EditorId As Long Implements IBaseTable.EditorId
    <Linq.Column> Public Property Enabled As Boolean
    <Linq.Column> Public Property SyncChar As String Implements IBaseTable.SyncChar
    <Linq.Column> Public Property SyncNumber As Long Implements IBaseTable.SyncNumber

    ''' <summary>
    ''' カウンタ
    ''' </summary>
    Shared Counter As New Dictionary(Of FootprintsTypes, Long)

    ''' <summary>
    ''' Footprintsテーブルから値を取り出し
    ''' </summary>
    ''' <returns>Tag値</returns>
    Public Shared Function SetFootprints() As String
        ' This overload delegates to the context overload using the shared Controller.Context.
        Return SetFootprints(Controller.Context)
    End Function

    ''' <summary>
    ''' Footprintsテーブルから値を取り出し
    ''' </summary>
    ''' <returns>Tag値</returns>
    Public Shared Function SetFootprints(ByVal context As Fensavex.Db.Context) As String
        ' With no context this returns an empty string instead of querying.
        If context Is Nothing Then Return ""

        Dim createdFootprints = From fp In context.GetTable(Of Footprints)()
                                Order By fp.Type

        ' Keying by Type means that if two rows share a Type, the count read last overwrites the
        ' earlier one.
        Dim table As New Dictionary(Of Long, Long)
        For Each f In createdFootprints
            table(f.Type) = f.Count
        Next
        ' For example, rows with Type 1, Count 5 and Type 3, Count 2 produce "1=5,3=2".
        Return String.Join(",", table.Select(Function(kvp) kvp.Key & "=" & kvp.Value).ToArray())
    End Function

    ''' <summary>
    ''' 加算処理
    ''' </summary>
    ''' <param name="type">加算する項目名</param>
    Public Shared Sub CountUp(ByVal type As FootprintsTypes)
        ' The key is seeded with 0 first because reading a missing key through the Dictionary
        ' indexer throws. Two calls for the same type leave its count at 2.
        If Not Counter.ContainsKey(type) Then Counter(type) = 0
        Counter(type) += 1
    End Sub

    Public Shared Sub CountUp(ByVal types As IEnumerable(Of FootprintsTypes))
        For Each t In types
            CountUp(t)
        Next
    End Sub

    ''' <summary>
    ''' DBへ書き込み
    ''' </summary>
    Public Shared Sub Save()
        Save(Controller.Context)
    End Sub

    ''' <summary>
    ''' DBへ書き込み
    ''' </summary>
    ''' <param name="context">Contextオブジェクト</param>
    Public Shared Sub Save(ByVal context As Fensavex.Db.Context)
        Try
            context.BeginTransaction()
            ' Only types counted since the last Save are visited, so types with no new events
            ' leave their rows untouched.
            For Each type As FootprintsTypes In Counter.Keys
                Dim c = Counter(type)
                ' The enum is converted to Long so it can be compared with the Long Type column
                ' inside the query.
                Dim ut = CLng(type)

                Dim record = context.GetTable(Of Footprints). _
                                Where(
                                    Function(fp As Footprints) _
                                            fp.Type = ut). _
                                OnceOrDefault()
                ' A type seen for the first time gets a new row with a fresh Id from GetNewId,
                ' because Id is not database-generated.
                If record Is Nothing Then
                    record = New Footprints
                    record.Id = Footprints.GetNewId(context)
                    record.Type = ut
                    record.Count = c
                    record.Enabled = True
                    context.InsertOnSubmit(record)
                Else
                    ' The pending count is added to the stored total. For example, a stored value
                    ' of 10 plus 3 pending gives 13.
                    record.Count += c
                End If
            Next
            context.Commit()
        Catch
        End Try
        ' The counter is cleared whether or not the transaction succeeded, so counts from a failed
        ' save are discarded.
        Counter.Clear()
    End Sub
End Class
