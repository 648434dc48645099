''' <summary>
''' The tests run Old.ComUpdate's upgrade and check on old-format database files, built by
''' OldDataBaseFile.Create or copied from Old.MySetting.OldDataBase, and then read the results back
''' through MDBAssist. InFolder copies a file into a fresh temporary folder and passes that path to
''' MDBAssist.SetConnectionString, so the MDBAssist instances built later in the same test without a
''' path work on that copy. Scalar opens its own MDBAssist on an explicit path. The class is in the
''' "OldDataBase" xUnit collection, so its tests never run in parallel with MDBAssistTest, which
''' also changes that shared connection string.
''' </summary>
<Collection("OldDataBase")>
Public Class ComUpdateTest

    <Fact>
    Public Sub UpdateDataBaseRefusesAFileWithoutAVersionAndLeavesItAsItWas()
        ' M_INFO has a row, but its DATABASE_VERSION is NULL, and M_SYSTEM holds data, so the file
        ' is neither empty nor versioned.
        Dim path As String = OldDataBaseFile.Create("CREATE TABLE M_INFO (INFO_ID AUTOINCREMENT PRIMARY KEY, DATABASE_VERSION TEXT(25))",
                                                    "INSERT INTO M_INFO (DATABASE_VERSION) VALUES (NULL)",
                                                    "CREATE TABLE M_SYSTEM (SYSTEM_ID INT)",
                                                    "INSERT INTO M_SYSTEM VALUES (5)")
        ' The bytes are read before the call so that the last assertion can prove the refusal
        ' wrote nothing to the file.
        Dim before As Byte() = File.ReadAllBytes(path)
        ' UpdateDataBase returns Nothing on success, as the later tests assert, and a message
        ' otherwise; only the start of that message is checked, and it must be the one saying the
        ' version information cannot be read.
        Assert.StartsWith("データベースのバージョン情報が読み取れません。", Old.ComUpdate.UpdateDataBase(path))
        Assert.Equal(before, File.ReadAllBytes(path))
    End Sub

    <Fact>
    Public Sub CheckDataBaseNormalizationGivesTheAccessMessageWhenTheFileTakesNoWrite()
        Dim path As String = OldDataBaseFile.Create("CREATE TABLE M_INFO (INFO_ID AUTOINCREMENT PRIMARY KEY, DATABASE_VERSION TEXT(25))",
                                                    "INSERT INTO M_INFO (DATABASE_VERSION) VALUES ('2.7.0.5')")
        ' The call fills msg, and msg starts as Nothing, so the assertion below shows that the
        ' call set it.
        Dim msg As String = Nothing
        Assert.False(Old.ComUpdate.CheckDataBaseNormalization(path, msg))
        Assert.StartsWith("データベースファイルへのアクセスに失敗しました。", msg)
    End Sub

    ''' <summary>A 1.3.0.0 file (the first version with staff): the tables that the 1.x steps read, two
    ''' customers, a contact by the staff member and a schedule.</summary>
    Private Shared ReadOnly Version1x As String() = {
        "CREATE TABLE M_INFO (INFO_ID AUTOINCREMENT PRIMARY KEY, DATABASE_VERSION TEXT(25), DL_TYPE INTEGER)",
        "INSERT INTO M_INFO (DATABASE_VERSION, DL_TYPE) VALUES ('1.3.0.0', 1)",
        "CREATE TABLE M_SYSTEM (SYSTEM_ID INT PRIMARY KEY)",
        "INSERT INTO M_SYSTEM VALUES (1)",
        "CREATE TABLE M_JOB (JOB_ID INT PRIMARY KEY, JOB_CODE TEXT(15), JOB_NAME TEXT(50), LST_ADD_DATE DATETIME, LST_UPD_DATE DATETIME)",
        "CREATE TABLE M_GROUP (GROUP_ID INT PRIMARY KEY, GROUP_CODE TEXT(15), GROUP_NAME TEXT(50), LST_ADD_DATE DATETIME, LST_UPD_DATE DATETIME)",
        "CREATE TABLE M_CUSTOMER (CUSTOMER_ID INT PRIMARY KEY, CUSTOMER_CODE TEXT(15), CUSTOMER_NAME TEXT(50), CUSTOMER_KANA TEXT(50), CUSTOMER_RYAKU TEXT(30), GENDER INT, BIRTH_YEAR TEXT(4), BIRTH_MONTH TEXT(4), TEL TEXT(15), FAX TEXT(15), MAIL TEXT(100), GROUP_ID INT, LST_ADD_DATE DATETIME, LST_UPD_DATE DATETIME)",
        "INSERT INTO M_CUSTOMER VALUES (1, '1', '山田太郎', 'ﾔﾏﾀﾞﾀﾛｳ', '', 1, '1980', '0512', '03-1111-1111', '', '', -1, #2012/01/10#, #2012/01/10#)",
        "INSERT INTO M_CUSTOMER VALUES (2, '2', '鈴木商店', 'ｽｽﾞｷｼｮｳﾃﾝ', '鈴木', 3, '', '', '06-2222-2222', '', '', -1, #2012/02/20#, #2012/02/20#)",
        "CREATE TABLE M_CUSTOMER_DETAIL (CUSTOMER_ID INT PRIMARY KEY, JOB_ID INT, JOB_NAME TEXT(50), ZIPCODE TEXT(10), PREF INT, ADDRESS1 TEXT(200), ADDRESS2 TEXT(200), TEL2 TEXT(15), TEL3 TEXT(15), MEMO1 MEMO, MEMO2 MEMO, MEMO3 MEMO)",
        "INSERT INTO M_CUSTOMER_DETAIL VALUES (1, -1, '', '1000001', 13, '千代田区1-1', '', '', '', 'メモ', '', '')",
        "INSERT INTO M_CUSTOMER_DETAIL VALUES (2, -1, '', '5300001', 27, '大阪市北区2-2', '', '', '', '', '', '')",
        "CREATE TABLE M_TANTOU (TANTOU_ID AUTOINCREMENT PRIMARY KEY, TANTOU_CODE TEXT(15), TANTOU_NAME TEXT(50), TANTOU_KANA TEXT(100), LST_ADD_DATE DATETIME, LST_UPD_DATE DATETIME)",
        "INSERT INTO M_TANTOU (TANTOU_CODE, TANTOU_NAME, TANTOU_KANA) VALUES ('1', '佐藤', 'ｻﾄｳ')",
        "CREATE TABLE T_CONTACT (CONTACT_ID INT PRIMARY KEY, CUSTOMER_ID INT, TITLE TEXT(255), SDATE TEXT(14), DETAIL MEMO, FILE_PATH TEXT(255), LIMIT_DATE TEXT(8), STATUS INT, TANTOU_ID INT, TANTOU_NAME TEXT(50), LST_ADD_DATE DATETIME, LST_UPD_DATE DATETIME)",
        "INSERT INTO T_CONTACT VALUES (1, 1, '見積の相談', '20120620', '見積書を送付', '', '20120630', 1, 1, '佐藤', #2012/06/20#, #2012/06/20#)",
        "INSERT INTO T_CONTACT VALUES (2, 2, '電話', 'H24.6.20', '折り返し', '', '', 1, 1, '佐藤', #2012/06/20#, #2012/06/20#)",
        "CREATE TABLE T_SCHEDULE (SCHEDULE_ID AUTOINCREMENT PRIMARY KEY, START_DATE TEXT(12), CUSTOMER_ID INTEGER, CUSTOMER_NAME TEXT(200), PLACE TEXT(255), DETAIL MEMO, STATUS INTEGER, LST_ADD_DATE DATETIME, LST_UPD_DATE DATETIME)",
        "INSERT INTO T_SCHEDULE (START_DATE, CUSTOMER_ID, CUSTOMER_NAME, PLACE, DETAIL, STATUS) VALUES ('201207011000', 2, '鈴木商店', '本店', '納品" & vbLf & "午前中', 0)",
        "CREATE TABLE T_OPEN_COUNTER (WINDOW_TYPE INT PRIMARY KEY, OPEN_COUNT INT, LST_ADD_DATE DATETIME, LST_UPD_DATE DATETIME)",
        "CREATE TABLE T_ALERM (ALERM_ID AUTOINCREMENT PRIMARY KEY, CUSTOMER_ID INT, ALERM_NO SMALLINT, ENABLED SMALLINT, START_DATE TEXT(8), END_DATE TEXT(8), DETAIL MEMO, REPEAT_YEAR SMALLINT, REPEAT_MMDD TEXT(60))",
        "CREATE TABLE T_ALERM_DAY (ALERM_ID INT, SDATE TEXT(8), DETAIL TEXT(50), STATUS SMALLINT)"}


    ''' <summary>A copy of the file in a folder of its own, MDBAssist's connection string on it.</summary>
    Private Shared Function InFolder(ByVal source As String) As String
        ' Each call makes a new GUID-named folder, so the file name can stay Customer.mdb. This
        ' also lets the 1.x test count exactly the files that the upgrade leaves beside it.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), "Customer.mdb")
        Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        File.Copy(source, path)
        ' MDBAssist instances built without a path later in the calling test open this copy.
        MDBAssist.SetConnectionString(path, DataBase.User, Old.MySetting.DataBasePassword)
        Return path
    End Function

    Private Shared Function Scalar(ByVal path As String, ByVal sql As String) As Object
        ' An explicit path and ShareDenyWrite let this read any file, including the
        ' old_Customer.mdb backup, through an empty parameter dictionary.
        Using ma As New MDBAssist(path, "", DataBase.User, Old.MySetting.DataBasePassword, MDBAssist.OpenMode.ShareDenyWrite)
            Return ma.ExecuteScalar(sql, New Dictionary(Of String, Object))
        End Using
    End Function

    <Fact>
    Public Sub UpdateDataBaseBringsThe2xTemplateTo2705()
        Dim path As String = InFolder(Old.MySetting.OldDataBase)
        ' Two T_EVENT rows and two T_SCHEDULE indexes are added before the upgrade, so the upgrade
        ' must convert existing rows and work with indexes that are already there.
        Using ma As New MDBAssist(MDBAssist.OpenMode.ShareExclusive)
            ma.ExecuteNonQuery("INSERT INTO T_EVENT (EVENT_ID, REPEAT_MODE) VALUES (1, 12)")
            ma.ExecuteNonQuery("INSERT INTO T_EVENT (EVENT_ID, REPEAT_MODE) VALUES (2, 24)")
            ma.ExecuteNonQuery("CREATE INDEX SCHEDULE_CUSTOMER_ID ON T_SCHEDULE (CUSTOMER_ID ASC)")
            ma.ExecuteNonQuery("CREATE INDEX SCHEDULE_STATUS ON T_SCHEDULE (STATUS ASC)")
        End Using
        Assert.Null(Old.ComUpdate.UpdateDataBase(path))
        Assert.Equal("2.7.0.5", Scalar(path, "SELECT DATABASE_VERSION FROM M_INFO"))
        ' Each query packs two columns into one number as REPEAT_MODE * 100 + REPEAT_INTERVAL. 512
        ' means mode 5 with interval 12 from the stored 12, and 302 means mode 3 with interval 2
        ' from the stored 24. This split only holds while the interval stays below 100.
        Assert.Equal({512, 302}, {CInt(Scalar(path, "SELECT REPEAT_MODE * 100 + REPEAT_INTERVAL FROM T_EVENT WHERE EVENT_ID = 1")),
                                  CInt(Scalar(path, "SELECT REPEAT_MODE * 100 + REPEAT_INTERVAL FROM T_EVENT WHERE EVENT_ID = 2"))})
        ' COUNT of a column counts only non-NULL values, and a missing column makes the query
        ' throw. So 0 shows that OFFICIAL_ZIPCODE and MINYUKIN_MEMO exist and hold no value.
        Assert.Equal(0, CInt(Scalar(path, "SELECT COUNT(OFFICIAL_ZIPCODE) FROM M_CUSTOMER_OFFICIAL")))
        Assert.Equal(0, CInt(Scalar(path, "SELECT COUNT(MINYUKIN_MEMO) FROM T_SEIKYU")))
        ' The Jet date literal selects the M_TAX row for 2014/04/01, whose TAX_VALUE must be 8.
        Assert.Equal(8, CInt(Scalar(path, "SELECT TAX_VALUE FROM M_TAX WHERE TAX_DATE = #2014/04/01#")))
        ' sqlite_master is readable because the file is an SQLite file. All three index names must
        ' be present after the upgrade, including the two created above.
        Assert.Equal(3, CInt(Scalar(path, "SELECT COUNT(*) FROM sqlite_master WHERE name IN ('SCHEDULE_SDATE', 'SCHEDULE_CUSTOMER_ID', 'SCHEDULE_STATUS')")))
    End Sub

    <Fact>
    Public Sub UpdateDataBaseCopiesA1xFileIntoTheTemplateAndKeepsTheOldOneBeside()
        Dim path As String = InFolder(OldDataBaseFile.Create(Version1x))
        Assert.Null(Old.ComUpdate.UpdateDataBase(path))
        Assert.Equal("2.7.0.5", Scalar(path, "SELECT DATABASE_VERSION FROM M_INFO"))
        ' Customer 2's old TEL now reads as TEL1, and the row must carry ENABLED = 1.
        Assert.Equal("06-2222-2222", Scalar(path, "SELECT TEL1 FROM M_CUSTOMER WHERE CUSTOMER_ID = 2 AND ENABLED = 1"))
        Assert.Equal("千代田区1-1", Scalar(path, "SELECT ADDRESS1 FROM M_CUSTOMER_DETAIL WHERE CUSTOMER_ID = 1"))
        ' Contact 1 is split into a head row, whose TANTOU_ID becomes the text '<1>' built from
        ' the old id 1, and a body row holding DETAIL with WRITER_ID 1.
        Assert.Equal("<1>", Scalar(path, "SELECT TANTOU_ID FROM T_CONTACT_HEAD WHERE CONTACT_ID = 1 AND TITLE = '見積の相談'"))
        Assert.Equal("見積書を送付", Scalar(path, "SELECT DETAIL FROM T_CONTACT_BODY WHERE CONTACT_ID = 1 AND WRITER_ID = 1"))
        ' Contact 2's SDATE is not in the eight-digit form of contact 1, yet its DETAIL must still
        ' be carried over.
        Assert.Equal("折り返し", Scalar(path, "SELECT DETAIL FROM T_CONTACT_BODY WHERE CONTACT_ID = 2"))
        ' The old DETAIL ran over two lines; only its first line must become TITLE.
        Assert.Equal("納品", Scalar(path, "SELECT TITLE FROM T_SCHEDULE WHERE CUSTOMER_ID = 2"))
        Assert.Equal("佐藤", Scalar(path, "SELECT TANTOU_NAME FROM M_TANTOU WHERE TANTOU_ID = 1 AND ENABLED = 1"))
        ' The old file stays beside the new one as old_Customer.mdb, still at 1.3.0.0. Exactly two
        ' files in the folder means the upgrade leaves nothing else there.
        Dim backup As String = IO.Path.Combine(IO.Path.GetDirectoryName(path), "old_Customer.mdb")
        Assert.Equal("1.3.0.0", Scalar(backup, "SELECT DATABASE_VERSION FROM M_INFO"))
        Assert.Equal(2, Directory.GetFiles(IO.Path.GetDirectoryName(path)).Length)
    End Sub

    <Fact>
    Public Sub SalesConfigLoadsFromTheUpgradedTemplateAndAnUpgraded1xFile()
        ' Each source is upgraded in a folder of its own, and the same settings must then load
        ' from either result.
        For Each source As String In {Old.MySetting.OldDataBase, OldDataBaseFile.Create(Version1x)}
            Assert.Null(Old.ComUpdate.UpdateDataBase(InFolder(source)))
            ' Load is given 1/1/2015, which falls after the 2014/04/01 M_TAX row, and Tax must
            ' come out as 8.
            SalesConfig.Load(#1/1/2015#)
            Assert.Equal({8D, SalesConfig.RoundType.Floor, 0, SalesConfig.RoundType.Floor, SalesConfig.SystemTaxTypes.Included},
                         {SalesConfig.Tax, SalesConfig.TaxRound, SalesConfig.PriceDigit, SalesConfig.PriceRound, SalesConfig.SystemTaxType})
        Next
    End Sub

End Class
