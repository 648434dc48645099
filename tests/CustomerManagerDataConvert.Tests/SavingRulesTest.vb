''' <summary>Saving rules, Sequence.GetNewId and footprints.</summary>
<Collection("Controller")>
Public Class SavingRulesTest
    Implements IClassFixture(Of NewDataBase)

    ''' <summary>
    ''' Taking the fixture makes xUnit create the NewDataBase for this class.
    ''' </summary>
    Public Sub New(db As NewDataBase)
    End Sub

    <Fact>
    Public Sub SavingSetsTheTimesKanaMonthAndCodesAndDeletingMarksTheSequence()
        ' Half-width ｶﾀｶﾅ gives the hiragana initial か, the July birth date gives month 7, and the
        ' zero-padded codes give 42 and 77.
        Dim added As New Customer With {.Id = Customer.GetNewId(Controller.Context), .Code = "0042", .Kana = "ｶﾀｶﾅ", .BirthDate = New Date(1980, 7, 9)}
        Dim group As New CustomerGroup1 With {.Id = CustomerGroup1.GetNewId(Controller.Context), .Code = "0077"}
        Controller.Context.InsertOnSubmit(added)
        Controller.Context.InsertOnSubmit(group)
        Controller.Commit()
        ' An insert sets CreatedAt only, and UpdatedAt stays null until the row is changed and
        ' committed again.
        Assert.NotNull(added.CreatedAt)
        Assert.Null(added.UpdatedAt)
        Assert.Equal("か", added.KanaFirst)
        Assert.Equal(7, added.BirthMonth)
        Assert.Equal(42L, added.NumericCode)
        Assert.Equal(77L, group.NumericCode)

        added.Name = "更新"
        Controller.Commit()
        Assert.NotNull(added.UpdatedAt)

        ' Deleting keeps the row's Sequence entry and sets its Status to 1, so the id is marked
        ' rather than removed.
        Controller.Context.DeleteOnSubmit(added)
        Controller.Commit()
        Assert.Equal(1L, NewDataBase.Count("select Status from Sequence where Name = 'Customer' and Key = " & added.Id & ";"))
    End Sub

    <Fact>
    Public Sub RollbackLeavesNothing()
        Controller.BeginTransaction()
        Dim group As New CustomerGroup2 With {.Id = CustomerGroup2.GetNewId(Controller.Context), .Code = "1"}
        Controller.Context.InsertOnSubmit(group)
        ' SubmitChanges writes inside the open transaction. The rollback then removes both the row
        ' and the Sequence entry GetNewId made.
        Controller.Context.SubmitChanges()
        Controller.Rollback()
        Controller.Refresh()
        Assert.Equal(0, CustomerGroup2.Table.Count())
        Assert.Equal(0L, NewDataBase.Count("select count(*) from Sequence where Name = 'CustomerGroup2';"))
    End Sub

    <Fact>
    Public Sub CommitWithANewTransactionKeepsWhatItCommits()
        Controller.BeginTransaction()
        Controller.Context.InsertOnSubmit(New Customer With {.Id = Customer.GetNewId(Controller.Context), .Code = "C1"})
        ' Commit(True) commits C1 and goes on in a new transaction, which the plain Commit closes
        ' with C2. Reopening the file shows both were saved.
        Controller.Commit(True)
        Controller.Context.InsertOnSubmit(New Customer With {.Id = Customer.GetNewId(Controller.Context), .Code = "C2"})
        Controller.Commit()

        Assert.True(Controller.Initialize(Controller.OpenedDataBase))
        Assert.Equal(2, Customer.Table.Where(Function(c) c.Code = "C1" OrElse c.Code = "C2").Count())
    End Sub

    <Fact>
    Public Sub GetNewIdHandsOutTheNextIdAndRecordsIt()
        ' On this fixture the ids start at 1. Each is recorded with Status 0, so the keys sum to
        ' 1+2+3=6.
        Assert.Equal({1L, 2L, 3L}, Enumerable.Range(1, 3).Select(Function(i) Sequence.GetNewId(Of User)(Controller.Context)).ToArray())
        Assert.Equal(6L, NewDataBase.Count("select sum(Key) from Sequence where Name = 'User' and Status = 0;"))
    End Sub

    <Fact>
    Public Sub FootprintsSaveAddsToTheStoredCountOneRowPerType()
        Footprints.CountUp(FootprintsTypes.MenuButtonSupport)
        Footprints.CountUp({FootprintsTypes.MenuButtonCustomer, FootprintsTypes.MenuButtonSupport, FootprintsTypes.SalesAnalysisOpen, FootprintsTypes.SummarySearch})
        Footprints.Save()
        Footprints.CountUp(FootprintsTypes.MenuButtonCustomer)
        ' The second Save adds to the stored counts instead of replacing them, and the table keeps
        ' one row per type, four in all.
        Footprints.Save()
        Assert.Equal("100=2,110=2,11000=1,12000=1", Footprints.SetFootprints())
        Assert.Equal(4, Footprints.Table.Count())
    End Sub

End Class
