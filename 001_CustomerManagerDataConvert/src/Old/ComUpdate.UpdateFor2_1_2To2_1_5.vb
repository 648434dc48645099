' Brings an Access database forward through schema versions 2.1.2 to 2.1.5 by running Jet SQL over
' an MDBAssist connection. Each step method first probes for a table that the step introduces. If
' the probe raises an OleDbException, the step has not been applied yet, so it creates tables,
' adds columns and seeds lookup rows. Whatever the probe finds, each step ends by writing its
' version string into M_INFO. The wrapper methods open the file exclusively, run one step and
' commit only if that step returned normally; on any exception they show a coded message, call
' DeleteTemp on the file path and rethrow. The 2.1.4 step rewrites the M_SEQUENCE row that the
' 2.1.3 step creates, so the steps have to run in version order.
Namespace Old
Partial Public Module ComUpdate

#Region "2.1.2更新処理"
    ''' <summary>
    ''' 2.1.2バージョン更新処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updateFor2_1_2Sub(ByVal ma As MDBAssist)

        ' sql holds the statement being built and sql_list collects the whole 2.1.2 batch, so
        ' nothing is executed until the loop after the last INSERT.
        Dim sql As String = ""
        Dim sql_list As New List(Of String)
        ' M_PAYEE is the marker for the whole 2.1.2 change. If selecting from it succeeds, every
        ' CREATE, ALTER and INSERT below is skipped and only the version stamp runs. Only
        ' OleDbException is caught, so any other failure of the probe goes straight to the caller.
        Try
            ma.ExecuteReader("SELECT PAYEE_ID FROM M_PAYEE")
            ' Read sits inside the Try as well, so an OleDbException raised by either call is
            ' treated as the table being absent.
            ma.Read()
        Catch ex As OleDb.OleDbException
            '更新処理用クエリ登録
            '------------------------------------------
            'M_ORDER_STATUS
            '------------------------------------------
            sql = " CREATE TABLE M_ORDER_STATUS (" _
                & "  [ORDER_STATUS_ID] INT PRIMARY KEY" _
                & " ,[ORDER_STATUS_CODE] TEXT(15)" _
                & " ,[ORDER_STATUS_NAME] TEXT(20)" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " ,[ENABLED] INT" _
                & " );"
            ' The INSERTs at the end of the list give no column list, so they depend on this
            ' column order: ID, code, name, two dates, ENABLED. Each CREATE must be queued before
            ' the INSERTs that fill its table.
            sql_list.Add(sql)

            '------------------------------------------
            'M_PAYEE
            '------------------------------------------
            sql = " CREATE TABLE M_PAYEE (" _
                & "  [PAYEE_ID] INT PRIMARY KEY" _
                & " ,[PAYEE_CODE] TEXT(15)" _
                & " ,[PAYEE_NAME] TEXT(20)" _
                & " ,[PAYEE_TYPE] INT" _
                & " ,[BANK_NAME] TEXT(30)" _
                & " ,[BRANCH_NAME] TEXT(50)" _
                & " ,[ACCOUNT_TYPE] TEXT(50)" _
                & " ,[ACCOUNT_NO] TEXT(50)" _
                & " ,[ACCOUNT_NAME] TEXT(50)" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " ,[ENABLED] INT" _
                & " );"
            ' Once this table exists the probe above succeeds, so a later call skips the entire
            ' batch no matter which other statements have run.
            sql_list.Add(sql)

            '------------------------------------------
            'M_PRODUCT_STATUS
            '------------------------------------------
            sql = " CREATE TABLE M_PRODUCT_STATUS (" _
                & "  [PRODUCT_STATUS_TYPE] INT" _
                & " ,[PRODUCT_STATUS_ID] INT" _
                & " ,[PRODUCT_STATUS_CODE] TEXT(15)" _
                & " ,[PRODUCT_STATUS_NAME] TEXT(20)" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " ,[ENABLED] INT" _
                & " ,CONSTRAINT PrimaryKey PRIMARY KEY([PRODUCT_STATUS_TYPE], [PRODUCT_STATUS_ID])" _
                & " );"
            ' The key is the pair (PRODUCT_STATUS_TYPE, PRODUCT_STATUS_ID), so the same ID may
            ' repeat under different types. Access names indexes per table, which lets each
            ' composite-key table here reuse the constraint name PrimaryKey.
            sql_list.Add(sql)

            '------------------------------------------
            'M_SALES_STATUS
            '------------------------------------------
            sql = " CREATE TABLE M_SALES_STATUS (" _
                & "  [SALES_STATUS_ID] INT PRIMARY KEY" _
                & " ,[SALES_STATUS_CODE] TEXT(15)" _
                & " ,[SALES_STATUS_NAME] TEXT(20)" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " ,[ENABLED] INT" _
                & " );"
            ' Same six-column shape as M_ORDER_STATUS; its positional inserts below supply the
            ' values in this order.
            sql_list.Add(sql)

            '------------------------------------------
            'M_SALES_TYPE
            '------------------------------------------
            sql = " CREATE TABLE M_SALES_TYPE (" _
                & "  [SALES_TYPE_ID] INT PRIMARY KEY" _
                & " ,[SALES_TYPE_CODE] TEXT(15)" _
                & " ,[SALES_TYPE_NAME] TEXT(20)" _
                & " ,[MINUS_TYPE] INT" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " ,[ENABLED] INT" _
                & " );"
            ' MINUS_TYPE sits between the name and the dates, so the M_SALES_TYPE inserts pass it
            ' as the fourth value.
            sql_list.Add(sql)

            '------------------------------------------
            'M_SEIKYU_STATUS
            '------------------------------------------
            sql = " CREATE TABLE M_SEIKYU_STATUS (" _
                & "  [SEIKYU_STATUS_ID] INT PRIMARY KEY" _
                & " ,[SEIKYU_STATUS_CODE] TEXT(15)" _
                & " ,[SEIKYU_STATUS_NAME] TEXT(20)" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " ,[ENABLED] INT" _
                & " );"
            ' Seeded below with IDs 1, 2, 3 and 9, the same ID set that M_ORDER_STATUS receives.
            sql_list.Add(sql)

            '------------------------------------------
            'T_MITSUMORI_ORDER
            '------------------------------------------
            sql = " CREATE TABLE T_MITSUMORI_ORDER (" _
                & "  [MITSUMORI_ID] INT" _
                & " ,[ORDER_ID] INT" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " ,CONSTRAINT PrimaryKey PRIMARY KEY([MITSUMORI_ID], [ORDER_ID])" _
                & " );"
            ' Pair table between T_MITSUMORI and T_ORDER rows. The composite key allows one ID on
            ' either side to appear with many partners but forbids the same pair twice.
            sql_list.Add(sql)

            '------------------------------------------
            'T_NYUKIN
            '------------------------------------------
            sql = " CREATE TABLE T_NYUKIN (" _
                & "  [NYUKIN_ID] INT PRIMARY KEY" _
                & " ,[NYUKIN_CODE] TEXT(20)" _
                & " ,[NYUKIN_DATE] DATETIME" _
                & " ,[NYUKIN_STATUS] INT" _
                & " ,[NYUKIN_TYPE] INT" _
                & " ,[TOTAL] MONEY" _
                & " ,[CUSTOMER_ID] INT" _
                & " ,[CUSTOMER_NAME] TEXT(30)" _
                & " ,[TANTOU_ID] INT" _
                & " ,[WRITER_ID] INT" _
                & " ,[SEIKYU_ID] INT" _
                & " ,[MEMO] MEMO" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " );"
            ' Amounts use the Access MONEY type and free text uses MEMO, as in the other
            ' transaction tables here. The table has its own SEIKYU_ID column in addition to the
            ' separate T_SEIKYU_NYUKIN pair table.
            sql_list.Add(sql)

            '------------------------------------------
            'T_NYUKIN_DETAIL
            '------------------------------------------
            sql = " CREATE TABLE T_NYUKIN_DETAIL (" _
                & "  [NYUKIN_ID] INT" _
                & " ,[DEPOSIT_TYPE_ID] INT" _
                & " ,[PRICE] MONEY" _
                & " ,[MEMO] MEMO" _
                & " ,CONSTRAINT PrimaryKey PRIMARY KEY([NYUKIN_ID], [DEPOSIT_TYPE_ID])" _
                & " );"
            ' Keyed on (NYUKIN_ID, DEPOSIT_TYPE_ID), so one T_NYUKIN row can hold at most one
            ' PRICE per deposit type. IDs 1 to 9 are seeded into M_DEPOSIT_TYPE at the end of this
            ' batch.
            sql_list.Add(sql)

            '------------------------------------------
            'T_ORDER
            '------------------------------------------
            sql = " CREATE TABLE T_ORDER (" _
                & "  [ORDER_ID] INT PRIMARY KEY" _
                & " ,[ORDER_CODE] TEXT(20)" _
                & " ,[ORDER_DATE] DATETIME" _
                & " ,[ORDER_STATUS] INT" _
                & " ,[ORDER_TYPE] INT" _
                & " ,[KENMEI] TEXT(50)" _
                & " ,[SUBTOTAL] MONEY" _
                & " ,[TAX] MONEY" _
                & " ,[ADJUST] MONEY" _
                & " ,[TOTAL] MONEY" _
                & " ,[DETAIL_CNT] INT" _
                & " ,[CUSTOMER_ID] INT" _
                & " ,[CUSTOMER_NAME] TEXT(30)" _
                & " ,[CUSTOMER_RYAKU] TEXT(30)" _
                & " ,[CUSTOMER_TEL] TEXT(30)" _
                & " ,[CUSTOMER_ZIPCODE] TEXT(10)" _
                & " ,[CUSTOMER_PREF] INT" _
                & " ,[CUSTOMER_ADDRESS1] TEXT(100)" _
                & " ,[CUSTOMER_ADDRESS2] TEXT(100)" _
                & " ,[CUSTOMER_TANTOU_NAME] TEXT(20)" _
                & " ,[CUSTOMER_DEPOSIT_TYPE] INT" _
                & " ,[NOUHIN_ZIPCODE] TEXT(10)" _
                & " ,[NOUHIN_PREF] INT" _
                & " ,[NOUHIN_ADDRESS1] TEXT(100)" _
                & " ,[NOUHIN_ADDRESS2] TEXT(100)" _
                & " ,[NOUHIN_TANTOU] TEXT(20)" _
                & " ,[NOUHIN_TEL] TEXT(30)" _
                & " ,[SEIKYU_ZIPCODE] TEXT(10)" _
                & " ,[SEIKYU_PREF] INT" _
                & " ,[SEIKYU_ADDRESS1] TEXT(100)" _
                & " ,[SEIKYU_ADDRESS2] TEXT(100)" _
                & " ,[SEIKYU_TANTOU] TEXT(20)" _
                & " ,[SEIKYU_TEL] TEXT(30)" _
                & " ,[TANTOU_ID] INT" _
                & " ,[WRITER_ID] INT" _
                & " ,[NOUNYU_LIMIT] TEXT(50)" _
                & " ,[NOUNYU_BASYO] TEXT(50)" _
                & " ,[YUUKOU_LIMIT] TEXT(50)" _
                & " ,[SHIHARAI_JYOUKEN] TEXT(50)" _
                & " ,[HACCHU_CODE] TEXT(50)" _
                & " ,[NOUHIN_DATE] TEXT(50)" _
                & " ,[MEMO] MEMO" _
                & " ,[FILE_PATH] MEMO" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " );"
            ' Each order row carries its own CUSTOMER_, NOUHIN_ and SEIKYU_ address columns. Their
            ' widths match the columns added to M_CUSTOMER_SALES and T_SALES below. Date-like
            ' fields such as NOUHIN_DATE and NOUNYU_LIMIT are TEXT(50), so the database does no
            ' date checking on them.
            sql_list.Add(sql)

            '------------------------------------------
            'T_ORDER_DETAIL
            '------------------------------------------
            sql = " CREATE TABLE T_ORDER_DETAIL (" _
                & "  [ORDER_ID] INT" _
                & " ,[PRODUCT_NO] INT" _
                & " ,[PRODUCT_ID] INT" _
                & " ,[PRODUCT_NAME] TEXT(30)" _
                & " ,[PRODUCT_KANA] TEXT(30)" _
                & " ,[PRODUCT_STATUS] INT" _
                & " ,[AMOUNT] INT" _
                & " ,[UNIT] TEXT(50)" _
                & " ,[COST] MONEY" _
                & " ,[PRICE] MONEY" _
                & " ,[PRICE_TYPE] INT" _
                & " ,[BIKO] MEMO" _
                & " ,CONSTRAINT PrimaryKey PRIMARY KEY([ORDER_ID], [PRODUCT_NO])" _
                & " );"
            ' Lines are keyed on (ORDER_ID, PRODUCT_NO), so a PRODUCT_NO may appear only once
            ' within an order but may repeat across orders.
            sql_list.Add(sql)

            '------------------------------------------
            'T_ORDER_PRINT
            '------------------------------------------
            sql = " CREATE TABLE T_ORDER_PRINT (" _
                & "  [ORDER_ID] INT" _
                & " ,[INDEX] INT" _
                & " ,[TYPE] INT" _
                & " ,[NO] INT" _
                & " ,[NAME] TEXT(255)" _
                & " ,CONSTRAINT PrimaryKey PRIMARY KEY([ORDER_ID], [INDEX])" _
                & " );"
            ' INDEX, TYPE, NO and NAME are bracketed so Access SQL does not read them as keywords.
            ' INDEX is itself a keyword of CREATE statements. The same applies to T_SALES_PRINT
            ' and T_SEIKYU_PRINT.
            sql_list.Add(sql)


            '------------------------------------------
            'T_ORDER_SALES
            '------------------------------------------
            sql = " CREATE TABLE T_ORDER_SALES (" _
                & "  [ORDER_ID] INT" _
                & " ,[SALES_ID] INT" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " ,CONSTRAINT PrimaryKey PRIMARY KEY([ORDER_ID], [SALES_ID])" _
                & " );"
            ' Pair table linking T_ORDER to T_SALES rows, with the same composite-key rule as
            ' T_MITSUMORI_ORDER.
            sql_list.Add(sql)

            '------------------------------------------
            'T_SALES_PRINT
            '------------------------------------------
            sql = " CREATE TABLE T_SALES_PRINT (" _
                & "  [SALES_ID] INT" _
                & " ,[INDEX] INT" _
                & " ,[TYPE] INT" _
                & " ,[NO] INT" _
                & " ,[NAME] TEXT(255)" _
                & " ,CONSTRAINT PrimaryKey PRIMARY KEY([SALES_ID], [INDEX])" _
                & " );"
            ' Same layout as T_ORDER_PRINT, keyed by SALES_ID and INDEX instead.
            sql_list.Add(sql)

            '------------------------------------------
            'T_SALES_SEIKYU
            '------------------------------------------
            sql = " CREATE TABLE T_SALES_SEIKYU (" _
                & "  [SALES_ID] INT" _
                & " ,[SEIKYU_ID] INT" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " ,CONSTRAINT PrimaryKey PRIMARY KEY([SALES_ID], [SEIKYU_ID])" _
                & " );"
            ' Pair table linking sales to billing rows; a given (SALES_ID, SEIKYU_ID) pair can be
            ' stored only once.
            sql_list.Add(sql)

            '------------------------------------------
            'T_SEIKYU
            '------------------------------------------
            sql = " CREATE TABLE T_SEIKYU (" _
                & "  [SEIKYU_ID] INT PRIMARY KEY" _
                & " ,[SEIKYU_CODE] TEXT(20)" _
                & " ,[SEIKYU_DATE] DATETIME" _
                & " ,[SEIKYU_STATUS] INT" _
                & " ,[SEIKYU_TYPE] INT" _
                & " ,[KENMEI] TEXT(50)" _
                & " ,[SUBTOTAL] MONEY" _
                & " ,[TAX] MONEY" _
                & " ,[ADJUST] MONEY" _
                & " ,[TOTAL] MONEY" _
                & " ,[DETAIL_CNT] INT" _
                & " ,[CUSTOMER_ID] INT" _
                & " ,[CUSTOMER_NAME] TEXT(30)" _
                & " ,[CUSTOMER_RYAKU] TEXT(30)" _
                & " ,[CUSTOMER_TEL] TEXT(30)" _
                & " ,[CUSTOMER_ZIPCODE] TEXT(10)" _
                & " ,[CUSTOMER_PREF] INT" _
                & " ,[CUSTOMER_ADDRESS1] TEXT(100)" _
                & " ,[CUSTOMER_ADDRESS2] TEXT(100)" _
                & " ,[CUSTOMER_TANTOU_NAME] TEXT(20)" _
                & " ,[CUSTOMER_DEPOSIT_TYPE] INT" _
                & " ,[NOUHIN_ZIPCODE] TEXT(10)" _
                & " ,[NOUHIN_PREF] INT" _
                & " ,[NOUHIN_ADDRESS1] TEXT(100)" _
                & " ,[NOUHIN_ADDRESS2] TEXT(100)" _
                & " ,[NOUHIN_TANTOU] TEXT(20)" _
                & " ,[NOUHIN_TEL] TEXT(30)" _
                & " ,[SEIKYU_ZIPCODE] TEXT(10)" _
                & " ,[SEIKYU_PREF] INT" _
                & " ,[SEIKYU_ADDRESS1] TEXT(100)" _
                & " ,[SEIKYU_ADDRESS2] TEXT(100)" _
                & " ,[SEIKYU_TANTOU] TEXT(20)" _
                & " ,[SEIKYU_TEL] TEXT(30)" _
                & " ,[TANTOU_ID] INT" _
                & " ,[WRITER_ID] INT" _
                & " ,[HACCHU_CODE] TEXT(50)" _
                & " ,[NOUHIN_DATE] TEXT(50)" _
                & " ,[MEMO] MEMO" _
                & " ,[FILE_PATH] MEMO" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " );"
            ' Matches T_ORDER column for column, except that it has SEIKYU_ names for the code,
            ' date, status and type. It also lacks NOUNYU_LIMIT, NOUNYU_BASYO, YUUKOU_LIMIT and
            ' SHIHARAI_JYOUKEN.
            sql_list.Add(sql)

            '------------------------------------------
            'T_SEIKYU_DETAIL
            '------------------------------------------
            sql = " CREATE TABLE T_SEIKYU_DETAIL (" _
                & "  [SEIKYU_ID] INT" _
                & " ,[PRODUCT_NO] INT" _
                & " ,[PRODUCT_ID] INT" _
                & " ,[PRODUCT_NAME] TEXT(30)" _
                & " ,[PRODUCT_KANA] TEXT(30)" _
                & " ,[AMOUNT] INT" _
                & " ,[UNIT] TEXT(50)" _
                & " ,[COST] MONEY" _
                & " ,[PRICE] MONEY" _
                & " ,[PRICE_TYPE] INT" _
                & " ,[BIKO] MEMO" _
                & " ,CONSTRAINT PrimaryKey PRIMARY KEY([SEIKYU_ID], [PRODUCT_NO])" _
                & " );"
            ' Same as T_ORDER_DETAIL without PRODUCT_STATUS, with lines keyed on (SEIKYU_ID,
            ' PRODUCT_NO).
            sql_list.Add(sql)

            '------------------------------------------
            'T_SEIKYU_PRINT
            '------------------------------------------
            sql = " CREATE TABLE T_SEIKYU_PRINT (" _
                & "  [SEIKYU_ID] INT" _
                & " ,[INDEX] INT" _
                & " ,[TYPE] INT" _
                & " ,[NO] INT" _
                & " ,[NAME] TEXT(255)" _
                & " ,CONSTRAINT PrimaryKey PRIMARY KEY([SEIKYU_ID], [INDEX])" _
                & " );"
            ' Third print table with the shared ID, INDEX, TYPE, NO, NAME layout, keyed by
            ' SEIKYU_ID.
            sql_list.Add(sql)

            '------------------------------------------
            'T_SEIKYU_NYUKIN
            '------------------------------------------
            sql = " CREATE TABLE T_SEIKYU_NYUKIN (" _
                & "  [SEIKYU_ID] INT" _
                & " ,[NYUKIN_ID] INT" _
                & " ,[LST_ADD_DATE] DATETIME" _
                & " ,[LST_UPD_DATE] DATETIME" _
                & " ,CONSTRAINT PrimaryKey PRIMARY KEY([SEIKYU_ID], [NYUKIN_ID])" _
                & " );"
            ' Pair table between T_SEIKYU and T_NYUKIN; one bill can pair with several deposits
            ' and one deposit with several bills.
            sql_list.Add(sql)

            '------------------------------------------
            'M_COMAPNY
            '------------------------------------------
            sql = "ALTER TABLE M_COMPANY ADD COLUMN [PAYEE_ID] INT;"
            ' The statements from here on alter existing tables. M_COMPANY, M_CONFIG,
            ' M_CUSTOMER_SALES, T_MITSUMORI, T_SALES and T_SALES_DETAIL must already be present
            ' and must not yet have the columns being added.
            sql_list.Add(sql)

            '------------------------------------------
            'M_CONFIG
            '------------------------------------------
            sql = "ALTER TABLE M_CONFIG ADD COLUMN [MENU_SELECT] INT;"
            sql_list.Add(sql)


            '------------------------------------------
            'M_CUSTOMER_SALES
            '------------------------------------------
            sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [NOUHIN_ZIPCODE] TEXT(10);"
            ' Each new column is its own queued statement. The widths match the NOUHIN_ and
            ' SEIKYU_ columns that T_ORDER and T_SEIKYU are created with.
            sql_list.Add(sql)
            sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [NOUHIN_PREF] INT;"
            sql_list.Add(sql)
            sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [NOUHIN_ADDRESS1] TEXT(100);"
            sql_list.Add(sql)
            sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [NOUHIN_ADDRESS2] TEXT(100);"
            sql_list.Add(sql)
            sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [NOUHIN_TANTOU] TEXT(20);"
            sql_list.Add(sql)
            sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [NOUHIN_TEL] TEXT(30);"
            sql_list.Add(sql)
            sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [SEIKYU_ZIPCODE] TEXT(10);"
            sql_list.Add(sql)
            sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [SEIKYU_PREF] INT;"
            sql_list.Add(sql)
            sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [SEIKYU_ADDRESS1] TEXT(100);"
            sql_list.Add(sql)
            sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [SEIKYU_ADDRESS2] TEXT(100);"
            sql_list.Add(sql)
            sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [SEIKYU_TANTOU] TEXT(20);"
            sql_list.Add(sql)
            sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [SEIKYU_TEL] TEXT(30);"
            sql_list.Add(sql)

            '------------------------------------------
            'T_MITSUMORI
            '------------------------------------------
            sql = "ALTER TABLE T_MITSUMORI ADD COLUMN [WRITER_ID] INT;"
            ' Gives T_MITSUMORI the WRITER_ID and MEMO columns that the new T_ORDER and T_SEIKYU
            ' tables already have.
            sql_list.Add(sql)
            sql = "ALTER TABLE T_MITSUMORI ADD COLUMN [MEMO] MEMO;"
            sql_list.Add(sql)

            '------------------------------------------
            'T_SALES
            '------------------------------------------
            sql = "ALTER TABLE T_SALES ADD COLUMN [SALES_CODE] TEXT(20);"
            ' These add to T_SALES the code, status, type, address, writer and file columns that
            ' T_ORDER and T_SEIKYU are created with. WRITER_ID added here is filled by the UPDATE
            ' further down.
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [SALES_STATUS] INT;"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [SALES_TYPE] INT;"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [KENMEI] TEXT(50);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [CUSTOMER_RYAKU] TEXT(30);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [CUSTOMER_TEL] TEXT(30);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [CUSTOMER_ZIPCODE] TEXT(10);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [CUSTOMER_PREF] INT;"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [CUSTOMER_ADDRESS1] TEXT(100);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [CUSTOMER_ADDRESS2] TEXT(100);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [CUSTOMER_DEPOSIT_TYPE] INT;"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [NOUHIN_ZIPCODE] TEXT(10);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [NOUHIN_PREF] INT;"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [NOUHIN_ADDRESS1] TEXT(100);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [NOUHIN_ADDRESS2] TEXT(100);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [NOUHIN_TANTOU] TEXT(20);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [NOUHIN_TEL] TEXT(30);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [SEIKYU_ZIPCODE] TEXT(10);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [SEIKYU_PREF] INT;"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [SEIKYU_ADDRESS1] TEXT(100);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [SEIKYU_ADDRESS2] TEXT(100);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [SEIKYU_TANTOU] TEXT(20);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [SEIKYU_TEL] TEXT(30);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [WRITER_ID] INT;"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [HACCHU_CODE] TEXT(50);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [NOUHIN_DATE] TEXT(50);"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES ADD COLUMN [FILE_PATH] MEMO;"
            sql_list.Add(sql)

            '------------------------------------------
            'T_SALES_DETAIL
            '------------------------------------------
            sql = "ALTER TABLE T_SALES_DETAIL ADD COLUMN [UNIT] TEXT(50);"
            ' UNIT, PRICE_TYPE and BIKO give sales lines the same extra fields that T_ORDER_DETAIL
            ' and T_SEIKYU_DETAIL are created with.
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES_DETAIL ADD COLUMN [PRICE_TYPE] INT;"
            sql_list.Add(sql)
            sql = "ALTER TABLE T_SALES_DETAIL ADD COLUMN [BIKO] MEMO;"
            sql_list.Add(sql)

            '------------------------------------------
            'T_SALES
            '------------------------------------------
            sql = "UPDATE T_SALES SET WRITER_ID = TANTOU_ID;"
            ' This has to stay after the ALTER that adds WRITER_ID, because the list runs in
            ' order. It copies each existing sale's TANTOU_ID into the new column. For example, a
            ' row with TANTOU_ID 4 gets WRITER_ID 4 instead of staying Null.
            sql_list.Add(sql)

            '------------------------------------------
            'M_ORDER_STATUS
            '------------------------------------------
            sql = "INSERT INTO M_ORDER_STATUS VALUES (1, '1', '受注', #01/01/2012#, #01/01/2012#, 1);"
            ' Values map by position to the CREATE above. ENABLED is 1 on every seed row, and both
            ' date columns get the same fixed literal in Access # date syntax.
            sql_list.Add(sql)
            sql = "INSERT INTO M_ORDER_STATUS VALUES (2, '2', '受注完了', #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)
            sql = "INSERT INTO M_ORDER_STATUS VALUES (3, '3', '売上', #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)
            sql = "INSERT INTO M_ORDER_STATUS VALUES (9, '9', 'ｷｬﾝｾﾙ', #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)

            '------------------------------------------
            'M_PRODUCT_STATUS
            '------------------------------------------
            sql = "INSERT INTO M_PRODUCT_STATUS VALUES (2, 0, '0', '未', #01/01/2012#, #01/01/2012#, 1);"
            ' All three rows share PRODUCT_STATUS_TYPE 2 with IDs 0, 1 and 9, which the composite
            ' key permits. Inserting the same pairs again would violate that key; the M_PAYEE
            ' probe keeps the batch from running a second time.
            sql_list.Add(sql)
            sql = "INSERT INTO M_PRODUCT_STATUS VALUES (2, 1, '1', '納品済み', #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)
            sql = "INSERT INTO M_PRODUCT_STATUS VALUES (2, 9, '9', 'ｷｬﾝｾﾙ', #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)

            '------------------------------------------
            'M_SALES_STATUS
            '------------------------------------------
            sql = "INSERT INTO M_SALES_STATUS VALUES (1, '1', '売上', #01/01/2012#, #01/01/2012#, 1);"
            ' Two sales statuses, IDs 1 and 2, in the same positional layout as M_ORDER_STATUS.
            sql_list.Add(sql)
            sql = "INSERT INTO M_SALES_STATUS VALUES (2, '2', '請求', #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)

            '------------------------------------------
            'M_SALES_TYPE
            '------------------------------------------
            sql = "INSERT INTO M_SALES_TYPE VALUES (1, '1', '売上', 0, #01/01/2012#, #01/01/2012#, 1);"
            ' The fourth value is MINUS_TYPE: 0 for ID 1 and 1 for ID 2.
            sql_list.Add(sql)
            sql = "INSERT INTO M_SALES_TYPE VALUES (2, '2', '返品', 1, #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)

            '------------------------------------------
            'M_SEIKYU_STATUS
            '------------------------------------------
            sql = "INSERT INTO M_SEIKYU_STATUS VALUES (1, '1', '請求', #01/01/2012#, #01/01/2012#, 1);"
            ' Seeds the four billing statuses; ID 9 follows 3 directly, as in M_ORDER_STATUS.
            sql_list.Add(sql)
            sql = "INSERT INTO M_SEIKYU_STATUS VALUES (2, '2', '一部入金', #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)
            sql = "INSERT INTO M_SEIKYU_STATUS VALUES (3, '3', '入金完了', #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)
            sql = "INSERT INTO M_SEIKYU_STATUS VALUES (9, '9', 'ｷｬﾝｾﾙ', #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)

            '------------------------------------------
            'M_DEPOSIT_TYPE
            '------------------------------------------
            sql = "INSERT INTO M_DEPOSIT_TYPE VALUES (1, '01', '現金', 0, #01/01/2012#, #01/01/2012#, 1);"
            ' M_DEPOSIT_TYPE is not created in this batch, so it must already exist with seven
            ' columns in this order. Codes restart at '01' from ID 5 on, where the fourth value
            ' changes from 0 to 1. A code is therefore unique only together with that fourth
            ' value; for example, ID 1 and ID 5 both have code '01'.
            sql_list.Add(sql)
            sql = "INSERT INTO M_DEPOSIT_TYPE VALUES (2, '02', '振込', 0, #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)
            sql = "INSERT INTO M_DEPOSIT_TYPE VALUES (3, '03', '小切手', 0, #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)
            sql = "INSERT INTO M_DEPOSIT_TYPE VALUES (4, '04', '手形', 0, #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)
            sql = "INSERT INTO M_DEPOSIT_TYPE VALUES (5, '01', '値引き', 1, #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)
            sql = "INSERT INTO M_DEPOSIT_TYPE VALUES (6, '02', '手数料', 1, #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)
            sql = "INSERT INTO M_DEPOSIT_TYPE VALUES (7, '03', '振込手数料', 1, #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)
            sql = "INSERT INTO M_DEPOSIT_TYPE VALUES (8, '04', '相殺', 1, #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)
            sql = "INSERT INTO M_DEPOSIT_TYPE VALUES (9, '05', 'その他', 1, #01/01/2012#, #01/01/2012#, 1);"
            sql_list.Add(sql)

            ' Runs the batch in list order on the same connection. If one statement throws, the
            ' loop stops and the exception leaves this method, so the remaining statements and the
            ' version stamp below do not run.
            For Each item In sql_list
                ma.ExecuteNonQuery(item, True, False)
            Next item

        End Try

        ' DBバージョン番号の更新
        '------------------------------------------
        'M_INFO
        '------------------------------------------
        sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.1.2.0';"
        sql_list.Add(sql)
        ' This sits outside the Try, so it runs on every call whether or not the batch ran. Only
        ' an exception from the batch keeps it from running.
        ma.ExecuteNonQuery(sql, True, False)
    End Sub

#End Region
#Region "2.1.3用更新敷処理"
    ''' <summary>
    ''' Runs the 2.1.3 step against the file at dest_name on its own exclusive connection, and
    ''' commits only when updateFor2_1_3Sub returns normally.
    ''' </summary>
    Private Sub updateFor2_1_3(ByVal dest_name As String)

        ' Called before the connection is opened, so the message appears even when opening the
        ' file fails.
        ShowCautionMessage()

        Try
            'マスターデータベースにアクセス
            Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                ' Commit is reached only if the step returned. An exception skips it, and the
                ' Using block still disposes the connection.
                updateFor2_1_3Sub(ma)

                'コミット
                ma.Commit()
            End Using
        Catch ex As Exception
            ' Every exception type ends up here, including an OleDbException the step did not
            ' handle. The code string passed into ERROR_MSG is what tells this failure apart from
            ' the 2.1.4 and 2.1.5 wrappers, which pass their own codes.
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2010300")
            MsgBox(msg, vbInformation, TITLE)
            '一時ファイルの削除
            DeleteTemp(dest_name)
            ' DeleteTemp gets the same dest_name that was opened. The bare Throw then rethrows the
            ' original exception with its stack, so the caller sees the failure after the user has
            ' seen the message.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' 2.1.3バージョン更新処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updateFor2_1_3Sub(ByVal ma As MDBAssist)
        Dim sql As String = ""
        Dim sql_list As New List(Of String)
        ' M_SEQUENCE is the marker for 2.1.3. The table is created and seeded only if selecting
        ' from it raises an OleDbException.
        Try
            ma.ExecuteReader("SELECT SEQUENCE_ID FROM M_SEQUENCE")
            ma.Read()
        Catch ex As OleDb.OleDbException

            '------------------------------------------
            'M_SEQUENCE
            '------------------------------------------
            sql = " CREATE TABLE M_SEQUENCE (" _
                & "   [SEQUENCE_ID] INT PRIMARY KEY " _
                & " ,[CUSTOMER_ID] INT" _
                & " );"
            sql_list.Add(sql)
            ' Executed at once rather than queued, because the INSERT below needs the table to
            ' exist already.
            ma.ExecuteNonQuery(sql, True, False)

            ' Descending order puts the highest CUSTOMER_ID in the first row, so reading the first
            ' value gives the maximum. For example, IDs 3, 17 and 9 yield 17, and the result is
            ' converted implicitly to Integer.
            sql = "SELECT CUSTOMER_ID FROM M_CUSTOMER ORDER BY CUSTOMER_ID DESC"
            Dim mainte_item As New Dictionary(Of String, Object)
            Dim maxCustomerId As Integer = ma.ExecuteScalar(sql, mainte_item, 0)

            ' The sequence is a single row with SEQUENCE_ID 1. It holds the highest existing ID
            ' itself, not the next free one. Because maxCustomerId is an Integer, only a number is
            ' placed in the SQL text.
            sql = "INSERT INTO M_SEQUENCE ([SEQUENCE_ID], [CUSTOMER_ID]) VALUES (1, " & maxCustomerId & ");"
            ' This runs inside the Catch, so if it fails the exception leaves the method and the
            ' version stamp below is skipped.
            ma.ExecuteNonQuery(sql, True, False)

        End Try

        ' DBバージョン番号の更新
        '------------------------------------------
        'M_INFO
        '------------------------------------------
        sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.1.3.0';"
        sql_list.Add(sql)
        ' Runs on every call, so the stamp is written even when M_SEQUENCE already existed.
        ma.ExecuteNonQuery(sql, True, False)

    End Sub
#End Region

#Region "2.1.4更新処理"
    ''' <summary>
    ''' 2.1.4用更新処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updateFor2_1_4(ByVal dest_name As String)

        ShowCautionMessage()

        ' Same flow as updateFor2_1_3; only the step that is called and the message code differ.
        Try
            'マスターデータベースにアクセス
            Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor2_1_4Sub(ma)

                'コミット
                ma.Commit()
            End Using
        Catch ex As Exception
            ' A distinct code lets the message show that the 2.1.4 step failed. DeleteTemp and the
            ' rethrow follow, as in the other wrappers.
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2010400")
            MsgBox(msg, vbInformation, TITLE)
            '一時ファイルの削除
            DeleteTemp(dest_name)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' 2.1.4バージョン更新処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updateFor2_1_4Sub(ByVal ma As MDBAssist)
        ' シーケンスの更新
        Dim sql As String = ""
        ' There is no probe here: the step runs every time it is called and needs the M_SEQUENCE
        ' table created by the 2.1.3 step. It finds the highest CUSTOMER_ID the same way; for
        ' example, if customers up to 42 exist, the stored value becomes 42.
        sql = "SELECT CUSTOMER_ID FROM M_CUSTOMER ORDER BY CUSTOMER_ID DESC"
        Dim mainte_item As New Dictionary(Of String, Object)
        Dim maxCustomerId As Integer = ma.ExecuteScalar(sql, mainte_item, 0)

        ' With no WHERE clause every row of M_SEQUENCE is set, and the 2.1.3 step seeds exactly
        ' one row. Running the step twice leaves the same value, since it always writes the
        ' current maximum.
        sql = "UPDATE M_SEQUENCE SET [CUSTOMER_ID] = " & maxCustomerId & ";"
        ma.ExecuteNonQuery(sql, True, False)

        ' DBバージョン番号の更新
        sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.1.4.0';"
        ' The stamp comes after the sequence write, so if the UPDATE above fails the stored
        ' version stays unchanged.
        ma.ExecuteNonQuery(sql, True, False)

    End Sub
#End Region

#Region "2.1.5更新処理"
    ''' <summary>
    ''' 2.1.5用更新処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updateFor2_1_5(ByVal dest_name As String)

        ShowCautionMessage()

        ' Same wrapper shape as the 2.1.3 and 2.1.4 versions: commit only after the step returns,
        ' then message, DeleteTemp and rethrow on any exception.
        Try
            'マスターデータベースにアクセス
            Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor2_1_5Sub(ma)

                'コミット
                ma.Commit()
            End Using
        Catch ex As Exception
            ' The code passed here identifies the 2.1.5 step in the error text shown to the user.
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2010500")
            MsgBox(msg, vbInformation, TITLE)
            '一時ファイルの削除
            DeleteTemp(dest_name)
            Throw
        End Try

    End Sub
#End Region
End Module
End Namespace
