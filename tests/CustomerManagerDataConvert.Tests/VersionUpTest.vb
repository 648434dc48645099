''' <summary>A database set back to user_version 1 is brought to 17 with each step's change.</summary>
<Collection("Controller")>
Public Class VersionUpTest
    Implements IClassFixture(Of DefaultDataBase)

    ''' <summary>
    ''' Kept for its FilePath, which Initialize reopens.
    ''' </summary>
    Private ReadOnly db As DefaultDataBase

    Public Sub New(db As DefaultDataBase)
        Me.db = db
    End Sub

    <Fact>
    Public Sub AnOlderDataBaseIsBroughtUpTo17()
        ' A user with Permission 0 gives the upgrade a row to turn into an administrator.
        Controller.Context.InsertOnSubmit(New User With {.Id = User.GetNewId(Controller.Context), .Code = "1", .Permission = 0})
        Controller.Commit()
        Using command As Commander = Controller.Connector.CreateCommander()
            ' Each update puts back a value the later steps change, and user_version 1 makes
            ' Initialize run every step from 1.
            command.ExecuteNonQuery("update Customer set UpdatedAt = null, Capital = 5; update CustomerGroup1 set UpdatedAt = null; update Product set TaxTypeId = 0;" &
                                    "update Schedule set RoutineId = 3, IsFinishedHide = 0, Status = 1, CompletedAt = null, NavigationRange = -5;" &
                                    "update Settings set StartMonth = 0, SendFeedBack = 0, AdjustFisicalYear = 3; update Support set LastDate = null; PRAGMA user_version = 1;")
        End Using

        ' Reopening the file at user_version 1 runs the steps up to 17, and the call returns True.
        Assert.True(Controller.Initialize(db.FilePath, True))

        Assert.Equal(17, Controller.GetDataBaseVersion())
        Assert.All(Customer.Table.ToList(), Sub(c) Assert.True(c.UpdatedAt.HasValue AndAlso c.Capital = 0))
        Assert.All(CustomerGroup1.Table.ToList(), Sub(g) Assert.NotNull(g.UpdatedAt))
        Assert.Equal(1L, Product.Table.Once().TaxTypeId)
        Assert.Equal(User.PERMISSION_ADMINISTRATOR, User.Table.Once().Permission)
        Dim planned As Schedule = Schedule.Table.Once()
        Assert.True(planned.IsFinishedHide)
        ' A null CompletedAt takes the schedule's StartDate, and NavigationRange -5 is set to 0.
        Assert.Equal(planned.StartDate, planned.CompletedAt.Value)
        Assert.Equal(0, planned.NavigationRange)
        ' StartMonth 0 becomes 1, SendFeedBack is switched on, and AdjustFisicalYear 3 is reset to
        ' 0.
        Assert.Equal(1L, Settings.Setting.StartMonth)
        Assert.True(Settings.Setting.SendFeedBack)
        Assert.Equal(0L, Settings.Setting.AdjustFisicalYear)
        ' A null LastDate is filled with the date of the support's detail.
        Assert.Equal(SupportDetail.Table.Once().Date, Support.Table.Once().LastDate.Value)
    End Sub

    <Fact>
    Public Sub CustomersOfAFileFromBeforeCapitalAreLoadedAndGetCapital0()
        Using command As Commander = Controller.Connector.CreateCommander()
            ' Dropping Capital gives a file from before the column existed, and the upgrade adds
            ' it back with 0 for every customer.
            command.ExecuteNonQuery("alter table Customer drop column Capital; PRAGMA user_version = 1;")
        End Using

        Assert.True(Controller.Initialize(db.FilePath, True))

        Assert.Equal(17, Controller.GetDataBaseVersion())
        Assert.All(Customer.Table.ToList(), Sub(c) Assert.True(c.UpdatedAt.HasValue AndAlso c.Capital = 0))
    End Sub

End Class
