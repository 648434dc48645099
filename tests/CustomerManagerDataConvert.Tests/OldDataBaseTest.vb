<Collection("OldDataBase")>
Public Class OldDataBaseTest

    <Fact>
    Public Sub ContactHeaderAndReportTemplateFallBackToTheirDefaultsAndAreSaved()
        OldDataBaseFile.Create("CREATE TABLE M_INFO (INFO_ID AUTOINCREMENT PRIMARY KEY, DATABASE_VERSION TEXT(25))",
                               "INSERT INTO M_INFO (DATABASE_VERSION) VALUES ('2.7.0.5')",
                               "CREATE TABLE M_SYSTEM (SYSTEM_ID INT PRIMARY KEY, CONTACT_HEADER MEMO, REPORT_TEMPLATE MEMO)",
                               "INSERT INTO M_SYSTEM (SYSTEM_ID) VALUES (1)")
        Assert.Contains("対応分類:{CONTACT_TYPE}", DataBase.Master.GetContactHeader())
        Assert.StartsWith("本日の作業内容", DataBase.Master.GetDailyReportTemplate())
        DataBase.Master.SetContactHeader("ヘッダー")
        DataBase.Master.SetDailyReportTemplate("テンプレート")
        Assert.Equal("ヘッダー", DataBase.Master.GetContactHeader())
        Assert.Equal("テンプレート", DataBase.Master.GetDailyReportTemplate())
    End Sub

    <Fact>
    Public Sub StaffNamesComeFromTheIdsWithAllStaffForMinusOneOrNone()
        OldDataBaseFile.Create("CREATE TABLE M_TANTOU (TANTOU_ID AUTOINCREMENT PRIMARY KEY, TANTOU_NAME TEXT(50))",
                               "INSERT INTO M_TANTOU (TANTOU_NAME) VALUES ('山田')",
                               "INSERT INTO M_TANTOU (TANTOU_NAME) VALUES ('佐藤')",
                               "CREATE TABLE M_CUSTOMER_OTHER (CUSTOMER_ID INT PRIMARY KEY, TANTOU_ID MEMO)",
                               "INSERT INTO M_CUSTOMER_OTHER VALUES (7, '<2><1>')")
        Assert.Equal({3, 12, -1}, DataBase.Master.SplitTantouIdToIntgers("<3><12><-1>"))
        Assert.Empty(DataBase.Master.SplitTantouIdToIntgers(Nothing))
        Assert.Equal({"佐藤", "全員"}, DataBase.Master.GetTantouNames("<2><-1>"))
        Assert.Equal({"全員"}, DataBase.Master.GetTantouNames(""))
        Dim tantou_id As String = Nothing
        Assert.Equal("佐藤, 山田", DataBase.Master.GetCustomerTantouName(7, tantou_id))
        Assert.Equal("<2><1>", tantou_id)
        Assert.Equal("全員", DataBase.Master.GetCustomerTantouName(8, tantou_id))
        Assert.Equal("<-1>", tantou_id)
    End Sub

    <Fact>
    Public Sub SalesMenuFlagsAreBitsOfMenuSelectAndAllWhenItIsEmpty()
        OldDataBaseFile.Create("CREATE TABLE M_CONFIG (CONFIG_ID INT PRIMARY KEY, MENU_SELECT INT)",
                               "INSERT INTO M_CONFIG VALUES (1, 9)")
        DataBase.Master.SalesMenuSelectRelaod()
        Assert.Equal({True, False, True, False}, {DataBase.Master.UseMitsumori, DataBase.Master.UseOrder, DataBase.Master.UseSeikyu, DataBase.Master.UseNyukin})
        Using ma As New MDBAssist(MDBAssist.OpenMode.ShareExclusive)
            ma.ExecuteNonQuery("UPDATE M_CONFIG SET MENU_SELECT = NULL")
        End Using
        DataBase.Master.SalesMenuSelectRelaod()
        Assert.Equal({True, True, True, True}, {DataBase.Master.UseMitsumori, DataBase.Master.UseOrder, DataBase.Master.UseSeikyu, DataBase.Master.UseNyukin})
    End Sub

    <Fact>
    Public Sub ProductNamesComeInProductNoOrderAndNewCodesFollowTheDay()
        OldDataBaseFile.Create("CREATE TABLE T_SALES_DETAIL (SALES_ID INT, PRODUCT_NO INT, PRODUCT_NAME TEXT(50))",
                               "INSERT INTO T_SALES_DETAIL VALUES (1, 2, 'B')",
                               "INSERT INTO T_SALES_DETAIL VALUES (1, 1, 'A')",
                               "INSERT INTO T_SALES_DETAIL VALUES (2, 1, 'X')",
                               "CREATE TABLE T_ORDER_DETAIL (ORDER_ID INT, PRODUCT_NO INT, PRODUCT_NAME TEXT(50))",
                               "INSERT INTO T_ORDER_DETAIL VALUES (1, 2, 'D')",
                               "INSERT INTO T_ORDER_DETAIL VALUES (1, 1, 'C')",
                               "CREATE TABLE T_SALES (SALES_ID INT PRIMARY KEY, SALES_CODE TEXT(20))",
                               "INSERT INTO T_SALES VALUES (1, '202401010009')",
                               "INSERT INTO T_SALES VALUES (2, '202401010010')")
        Using ma As New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
            Assert.Equal({"A", "B"}, DataBase.Data.GetSalesProductNames(ma, 1))
            Assert.Equal({"C", "D"}, DataBase.Data.GetProductNames(ma, DataBase.Data.OrderDetail, 1))
        End Using
        Assert.Equal("202401010011", DataBase.Data.GetNewCode(DataBase.Data.Sales, "20240101"))
        Assert.Equal("202401020001", DataBase.Data.GetNewCode(DataBase.Data.Sales, "20240102"))
    End Sub

    <Fact>
    Public Sub SalesConfigLoadsTheTaxRateInForceOnTheDayAndTheRounding()
        OldDataBaseFile.Create("CREATE TABLE M_COMPANY (COMPANY_ID INT PRIMARY KEY, PRICE_DIGIT INT, PRICE_ROUND INT, TAX_TYPE INT)",
                               "INSERT INTO M_COMPANY VALUES (1, 2, 2, 1)",
                               "CREATE TABLE M_TAX (TAX_ID INT PRIMARY KEY, TAX_DATE DATETIME, TAX_VALUE MONEY, TAX_ROUND INT)",
                               "INSERT INTO M_TAX VALUES (1, #1997/04/01#, 5, 3)",
                               "INSERT INTO M_TAX VALUES (2, #2014/04/01#, 8, 2)")
        SalesConfig.Load(#3/31/2014 11:00:00 PM#)
        Assert.Equal({5D, SalesConfig.RoundType.Round, 2, SalesConfig.RoundType.Ceiling, SalesConfig.SystemTaxTypes.Included},
                     {SalesConfig.Tax, SalesConfig.TaxRound, SalesConfig.PriceDigit, SalesConfig.PriceRound, SalesConfig.SystemTaxType})
        Assert.Equal("\\#,0.00", SalesConfig.PriceFormat)
        SalesConfig.Load(#4/1/2014 11:00:00 PM#)
        Assert.Equal(8D, SalesConfig.Tax)
        Assert.Equal(SalesConfig.RoundType.Ceiling, SalesConfig.TaxRound)
    End Sub

    <Fact>
    Public Sub UserIsReadFromTheCurrentRowAndReloaded()
        OldDataBaseFile.Create("CREATE TABLE M_TANTOU (TANTOU_ID AUTOINCREMENT PRIMARY KEY, TANTOU_CODE TEXT(15), TANTOU_NAME TEXT(50), TANTOU_KANA TEXT(100), MAIL TEXT(100), PERMISSION INT)",
                               "INSERT INTO M_TANTOU (TANTOU_CODE, TANTOU_NAME, PERMISSION) VALUES ('01', '山田', 1)")
        Dim user As Old.User
        Using ma As New MDBAssist(MDBAssist.OpenMode.ShareExclusive)
            ma.ExecuteReader("SELECT * FROM M_TANTOU")
            ma.Read()
            user = New Old.User(ma)
            ma.ExecuteNonQuery("UPDATE M_TANTOU SET TANTOU_NAME = '佐藤', MAIL = 'a@b'")
        End Using
        Assert.Equal({"1", "01", "山田", "", "", "1", "False"}, {user.Id, user.Code, user.Name, user.Kana, user.Mail, user.Permission, user.IsAdmin}.Select(Function(v) CStr(v)))
        user.Reload()
        Assert.Equal({"佐藤", "a@b"}, {user.Name, user.Mail})
    End Sub

End Class
