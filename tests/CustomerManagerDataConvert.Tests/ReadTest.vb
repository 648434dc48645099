''' <summary>The models' read-only properties on the first data and a few added rows.</summary>
<Collection("Controller")>
Public Class ReadTest
    Implements IClassFixture(Of DefaultDataBase)

    ''' <summary>
    ''' Taking the fixture makes xUnit create the shared DefaultDataBase for this class. The body
    ''' needs nothing from it.
    ''' </summary>
    Public Sub New(db As DefaultDataBase)
    End Sub

    <Fact>
    Public Sub TheModelsReadTheData()
        Dim context As Context = Controller.Context
        ' A sales user linked to user groups 1 and 2 and to customer 1 supplies the UserNames,
        ' UserGroupNames and permission checks below.
        Dim staff As New User With {.Id = User.GetNewId(context), .Code = "1", .Name = "担当A", .LoginCode = "a", .LoginPassword = "abc1", .Permission = User.PERMISSION_SALES}
        context.InsertOnSubmit(staff)
        context.InsertOnSubmit(New UserAffiliation With {.Id = UserAffiliation.GetNewId(context), .UserId = staff.Id, .UserGroupId = 1})
        context.InsertOnSubmit(New UserAffiliation With {.Id = UserAffiliation.GetNewId(context), .UserId = staff.Id, .UserGroupId = 2})
        context.InsertOnSubmit(New CustomerUser With {.Id = CustomerUser.GetNewId(context), .CustomerId = 1, .UserId = staff.Id})
        ' This is customer 1's only official, so Official1 is filled and Official2Code is Nothing.
        context.InsertOnSubmit(New Official With {.Id = Official.GetNewId(context), .CustomerId = 1, .Code = "K1", .OfficialTypeId = 2, .Note = "備考"})
        ' Group 2 of CustomerGroup1 shows up below as the name グループ1-2.
        Customer.Table.Where(Function(c) c.Id = 1).Once().CustomerGroup1Id = 2
        Controller.Commit()
        Controller.Refresh()

        Dim setting As Settings = Settings.Setting
        Assert.StartsWith("Name=未対応検索", setting.SupportPreset1)
        Assert.Equal("", setting.SupportPreset4)
        Assert.False(setting.OpenPasswordIsSet Or setting.SalesPasswordIsSet)
        Assert.Equal({"グループ1", "メモ3", "自由入力欄5", ""}, {SpecialItem.CustomerGroup1, SpecialItem.Note3, SpecialItem.GetNameFromName("SpecialText5"), SpecialItem.GetNameFromName("Other")})

        Dim first As Customer = Customer.Table.Where(Function(c) c.Id = 1).Once()
        ' Fields left empty give empty strings, and UserNames comes from the CustomerUser row
        ' added above.
        Assert.Equal({"090-1234-5678", "サンプル県サンプル市1-2-3", "", "Personal", "Male", "グループ1-2", "", "担当A"},
                     {first.PhoneNumber, first.Address, first.WorkplaceAddress, first.TypeName, first.GenderName, first.CustomerGroup1Name, first.CustomerGroup2Name, first.UserNames})
        Assert.Equal({"K1", "関係者区分2", "備考", Nothing}, {first.Official1Code, first.Official1OfficialTypeName, first.Official1Note, first.Official2Code})

        Dim item As Product = Product.Table.Once()
        Dim slip As Sales = Sales.Table.Once()
        Dim detail As SalesDetail = slip.Details.Single()
        Assert.Equal({"TaxOut", "[T]", "TaxOut", "[T]", "Round"}, {item.PriceTypeName, item.PriceTypeName2, detail.PriceTypeName, detail.PriceTypeName2, Tax.Table.Once().RoundModeName})

        staff = User.Table.Once()
        Assert.Equal({False, True}, {staff.IsAdministrator, staff.HasSalesPermission})
        ' LoginPasswordChar gives one * per character of abc1, while DummyPassword gives eight.
        ' Group names are joined with ", ".
        Assert.Equal({"****", "********", "ユーザーグループ1, ユーザーグループ2"}, {staff.LoginPasswordChar, staff.DummyPassword, staff.UserGroupNames})

        ' The clones keep customer, total and product name but have Id 0 and SalesId 0.
        Dim salesCopy As Sales = Sales.Clone(slip)
        Dim detailCopy As SalesDetail = SalesDetail.Clone(detail)
        Assert.Equal({1L, 1080D, 0L}, {salesCopy.CustomerId, salesCopy.Total, salesCopy.Id})
        Assert.Equal({"商品名1", "1080", "0"}, {detailCopy.ProductName, detailCopy.Total.ToString(), detailCopy.SalesId.ToString()})
    End Sub

    <Fact>
    Public Sub SupportDetailSkipsAStaffMemberThatIsNotFound()
        Dim detail As SupportDetail = SupportDetail.Table.Once()
        ' No user has id 999, so the link row exists but leads to no one.
        Controller.Context.InsertOnSubmit(New SupportDetailUser With {.Id = SupportDetailUser.GetNewId(Controller.Context), .SupportDetailId = detail.Id, .UserId = 999})
        Controller.Commit()
        Controller.Refresh()
        detail = SupportDetail.Table.Once()
        ' The unknown id is dropped from UserIdList and from the names, not shown as blank.
        Assert.Empty(detail.UserIdList)
        Assert.Equal("", detail.EditableUserNames)
    End Sub

    <Fact>
    Public Sub IrregularMonthsGives29FebruaryOnlyInALeapYear()
        ' The expected list is built from the current year, so 02/29 appears only when that year
        ' is a leap year and is otherwise left out of IrregularMonths.
        Dim year As Integer = Today.Year
        Dim expected As New List(Of Date) From {New Date(year, 1, 15), New Date(year, 12, 31)}
        If Date.IsLeapYear(year) Then expected.Insert(1, New Date(year, 2, 29))
        Assert.Equal(expected, New Routine With {.IrregularSettings = "01/15" & vbLf & "02/29" & vbLf & "12/31"}.IrregularMonths)
    End Sub

End Class
