Imports System.Data.Common

''' <summary>
''' The class shares the "OldDataBase" collection with ComUpdateTest, because both change
''' MDBAssist's shared connection string, and xUnit never runs one collection's tests in parallel.
''' </summary>
<Collection("OldDataBase")>
Public Class MDBAssistTest

    <Fact>
    Public Sub WritesInATransactionAndReadsBackWithDefaults()
        Dim path As String = OldDataBaseFile.Create("CREATE TABLE T (ID AUTOINCREMENT PRIMARY KEY, NAME TEXT(50), D DATETIME, NOTE MEMO)")
        Using ma As New MDBAssist(MDBAssist.OpenMode.ShareExclusive)
            ma.InsertData("T", New Dictionary(Of String, Object) From {{"NAME", "a"}, {"D", #4/1/2014#}, {"NOTE", "0123"}}, True)
            ' This row sets D to DBNull and leaves NOTE out, so both fields read back as DBNull in
            ' GetValues below.
            ma.InsertData("T", New Dictionary(Of String, Object) From {{"NAME", "b"}, {"D", DBNull.Value}}, True, True)
            ma.UpdateData("T", New Dictionary(Of String, Object) From {{"NAME", "c"}}, New Dictionary(Of String, Object) From {{"ID", 2}})
        End Using
        Using ma As New MDBAssist(MDBAssist.OpenMode.ShareExclusive)
            ' The key @x does not match the marker @wh_ID, but the delete still binds because
            ' binding goes by position, not by name. RollBack then undoes the delete.
            ma.ExecuteNonQuery("DELETE FROM T WHERE ID = @wh_ID", New Dictionary(Of String, Object) From {{"@x", 1}}, True)
            ma.RollBack()
            ' The next transactional write begins a transaction of its own, which RollBack undoes too.
            ma.ExecuteNonQuery("DELETE FROM T", True)
            ma.RollBack()
        End Using
        ' The connection is opened from CONNECTION_FORMAT with an empty password and mode "Read",
        ' and it still finds both rows, which shows that both deletes were rolled back.
        Using ma As New MDBAssist(String.Format(MDBAssist.CONNECTION_FORMAT, path, DataBase.User, "", "Read"))
            ma.ExecuteReader("SELECT * FROM T ORDER BY ID")
            Assert.Equal({"ID", "NAME", "D", "NOTE"}, ma.GetNames())
            Assert.True(ma.Read())
            Assert.Equal(#4/1/2014#, ma("D"))
            ' The two-argument indexer returns the value when present and the default when the
            ' value is DBNull, as the "none" read of row 2's NULL D shows.
            Assert.Equal("0123", ma("NOTE", ""))
            Assert.True(ma.Read())
            ' ID must be the Long 2L, not an Integer, for Assert.Equal to match.
            Assert.Equal({2L, "c", DBNull.Value, DBNull.Value}, ma.GetValues())
            Assert.Equal("none", ma("D", "none"))
            Assert.False(ma.Read())
            ' Ordering by ID DESC makes "c" the first value. The filter ID = 9 matches nothing, so
            ' that call returns its last argument, "x".
            Assert.Equal("c", ma.ExecuteScalar("NAME", "T", "", "ID DESC", ""))
            Assert.Equal("a", ma.ExecuteScalar("NAME", "T", "D = #2014/04/01#", "", ""))
            Assert.Equal("x", ma.ExecuteScalar("NAME", "T", "ID = 9", "", "x"))
            ma.CreateDataAdapter("SELECT * FROM T")
            ' Fill returns the number of rows it added, so 2 confirms that both rows survived.
            Assert.Equal(2, ma.DataAdapter.Fill(New System.Data.DataTable))
        End Using
    End Sub

    <Fact>
    Public Sub DataAdapterFillsWithItsParametersAndTheNextCallBindsItsOwn()
        OldDataBaseFile.Create("CREATE TABLE M_TEST (ID INT PRIMARY KEY, NAME TEXT(50))",
                               "INSERT INTO M_TEST VALUES (1, 'a')", "INSERT INTO M_TEST VALUES (2, 'b')", "INSERT INTO M_TEST VALUES (3, 'c')")
        Using ma As New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
            ' The '?' marker is bound from @ID = 1, so Fill returns only the rows with IDs 2 and
            ' 3.
            ma.CreateDataAdapter("SELECT * FROM M_TEST WHERE ID > ?", New Dictionary(Of String, Object) From {{"@ID", 1}})
            Dim table As New System.Data.DataTable
            Assert.Equal(2, ma.DataAdapter.Fill(table))
            Assert.Equal({"b", "c"}, table.Rows.Cast(Of System.Data.DataRow)().Select(Function(r) r("NAME")))
            ' A statement naming the missing column X throws. The next call must then bind its own
            ' @ID = 3 and not reuse leftover parameters.
            Assert.ThrowsAny(Of DbException)(Sub() ma.ExecuteReader("SELECT [X] FROM M_TEST WHERE ID = ?", New Dictionary(Of String, Object) From {{"@ID", 1}}))
            ma.ExecuteReader("SELECT NAME FROM M_TEST WHERE ID = ?", New Dictionary(Of String, Object) From {{"@ID", 3}})
            Assert.True(ma.Read())
            Assert.Equal("c", ma("NAME"))
        End Using
    End Sub

    <Fact>
    Public Sub FailuresComeOutAsOleDbExceptionOrMDBAssistException()
        OldDataBaseFile.Create("CREATE TABLE T (ID INT)")
        Using ma As New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
            Dim ex As DbException = Assert.ThrowsAny(Of DbException)(Sub() ma.ExecuteReader("SELECT [X] FROM T"))
            ' Matching by type name shows that the caller receives the OleDbException itself, not
            ' a wrapper around it.
            Assert.Equal("OleDbException", ex.GetType().Name)
            ' let_commit without a transaction of this instance.
            Assert.Throws(Of MDBAssistException)(Sub() ma.ExecuteNonQuery("UPDATE T SET ID = 1", False, True))
        End Using
        ' A missing file is not retried: the constructor throws.
        MDBAssist.SetConnectionString(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N")), DataBase.User, "")
        Assert.ThrowsAny(Of DbException)(Function() New MDBAssist(MDBAssist.OpenMode.Read))
    End Sub

End Class
