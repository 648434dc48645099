''' <summary>The new database: create, open and check, first data.</summary>
<Collection("Controller")>
Public Class NewDataBaseTest
    Implements IClassFixture(Of DefaultDataBase)

    ''' <summary>
    ''' xUnit builds a single DefaultDataBase for this class and passes that instance to every
    ''' test's constructor, so all the tests share one database and its Controller state.
    ''' </summary>
    Private ReadOnly db As DefaultDataBase

    Public Sub New(db As DefaultDataBase)
        Me.db = db
    End Sub

    <Fact>
    Public Sub InitializeCreatesTheTablesTheirColumnsIndexesAndVersion()
        Assert.True(db.Created)
        ' A new database must hold exactly 30 tables, so adding or dropping a table changes this
        ' count.
        Assert.Equal(30L, NewDataBase.Count("select count(*) from sqlite_master where type = 'table';"))
        Assert.Equal(1L, NewDataBase.Count("select count(*) from pragma_table_info('Settings') where name = 'Enable';"))
        Assert.Equal(1L, NewDataBase.Count("select count(*) from sqlite_master where type = 'index' and name = 'Sequence_NameKey';"))
        Assert.Contains("Settings", Controller.Context.GetTable(Of SQLiteMaster)().Select(Function(t) t.Name).ToList())
        Assert.Equal(17, Controller.GetDataBaseVersion())
    End Sub

    <Fact>
    Public Sub CheckDataBaseAndInitializeOpenTheDataBase()
        Dim text As String = Path.GetTempFileName()
        File.WriteAllText(text, "not a database")
        ' CheckDataBase returns -1 for a file that is not a database and for a wrong password, and
        ' returns the version, 17, for the right password.
        Assert.Equal(-1L, SQLiteConnector.CheckDataBase(text, SystemConst.DataBasePassword))
        File.Delete(text)
        Assert.Equal(-1L, SQLiteConnector.CheckDataBase(db.FilePath, "wrong password"))
        Assert.Equal(17L, SQLiteConnector.CheckDataBase(db.FilePath, SystemConst.DataBasePassword))
        Assert.True(Controller.CheckDataBase(db.FilePath))

        ' Closing the database and reopening it with Initialize, without the create flag, shows
        ' that the existing file opens. It also leaves Controller connected for the other tests
        ' that share the fixture.
        Controller.CloseDataBase()
        Assert.False(Controller.Connected)
        Assert.True(Controller.Initialize(db.FilePath))
        Assert.True(Controller.Connected)
        Assert.Equal(db.FilePath, Controller.OpenedDataBase)
        Assert.Equal(17, Controller.GetDataBaseVersion())
    End Sub

    <Fact>
    Public Sub CreateDefaultDataFillsTheTablesWithIdsRecordedInSequence()
        For Each t In {("Customer", 5L), ("CustomerGroup1", 5L), ("CustomerGroup2", 5L), ("UserGroup", 5L),
                       ("ProductGroup", 5L), ("OfficialType", 5L), ("SupportType", 5L), ("Support", 1L),
                       ("SupportDetail", 1L), ("Schedule", 1L), ("Tax", 2L), ("TaxType", 1L), ("Product", 1L),
                       ("Sales", 1L), ("SalesDetail", 1L), ("SpecialItem", 13L), ("Settings", 1L)}
            Assert.Equal(t.Item2, NewDataBase.Count("select count(*) from " & t.Item1 & ";"))
            ' The join counts rows whose Id has a Sequence entry with the table's name as Name,
            ' the Id as Key and Status 0. Equal counts mean that every row's Id is recorded there.
            Assert.Equal(t.Item2, NewDataBase.Count("select count(*) from " & t.Item1 & " t join Sequence s on s.Name = '" &
                                                    t.Item1 & "' and s.Key = t.Id and s.Status = 0;"))
        Next
        Assert.Equal({"問合せ", "トラブル", "TODO", "記録", "その他"}, SupportType.Table.OrderBy(Function(s) s.Id).Select(Function(s) s.Name).ToArray())
        Assert.Equal(80D, Sales.Table.Once().Tax)
        Assert.Equal(1L, Settings.Setting.StartMonth)
    End Sub

End Class
