' Upgrades an Access database file in place, one version step at a time (2.0.2, 2.1.0, 2.1.1,
' 2.1.2), by running DDL and data SQL through MDBAssist. Each step has an outer routine and a Sub
' routine. The outer routine shows the caution message, opens the file exclusively, passes the
' open MDBAssist to its Sub routine and commits. On any exception it shows an error message
' carrying that step's code, calls DeleteTemp on the file and rethrows. The Sub routines do the
' actual changes, and each one that is shown ends by writing the new version string into
' M_INFO.DATABASE_VERSION.
Imports System.Data.OleDb
Imports Fensavex.Db
Imports CustomerManagerDataConvert.Old.ComDb
Imports CustomerManagerDataConvert.Old.MySetting

Namespace Old
Partial Public Module ComUpdate

#Region "Ver2.0.2"

    ''' <summary>
    ''' 更新処理(Ver2.0.2)
    ''' </summary>
    ''' <param name="dest_name">元ファイル名</param>
    Private Sub updateFor2_0_2(ByVal dest_name As String)
        '注意メッセージ表示
        ShowCautionMessage()
        ' The Try also covers opening the database, so a failure to open the file in exclusive
        ' mode is reported the same way as a failed SQL statement.
        Try
            '変換先DBオープン
            Using ma As New MDBAssist(dest_name, _
                                             "", _
                                             "Admin", _
                                             DataBasePassword, _
                                             MDBAssist.OpenMode.ShareExclusive)
                '更新処理サブ
                updateFor2_0_2Sub(ma)
                'コミット
                ma.Commit()
            End Using
        Catch ex As Exception
            ' ERROR_MSG is formatted with a line break as {0} and the step code as {1}; "2000200"
            ' identifies the 2.0.2 step, so the user can tell which step failed.
            Dim Msg As String = String.Format(ERROR_MSG, vbCrLf, "2000200")
            MsgBox(Msg, MsgBoxStyle.Information, TITLE)
            ' After a failure, the file named by dest_name is passed to DeleteTemp, so the caller
            ' should not expect that file to remain for later steps.
            DeleteTemp(dest_name)
            ' A bare Throw rethrows the original exception with its stack, so the caller sees the
            ' failure and any later version steps it would run do not continue as if this one
            ' succeeded.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' 更新処理サブ(Ver2.0.2)
    ''' </summary>
    Private Sub updateFor2_0_2Sub(ByVal ma As MDBAssist)
        ' The same variable is reused for each statement, and each statement runs before the next
        ' is assigned.
        Dim sql As String
        '見積システムSQL
        sql = "ALTER TABLE T_SALES ALTER COLUMN [CUSTOMER_TANTOU_NAME] TEXT(50);"
        ' Sets T_SALES.CUSTOMER_TANTOU_NAME to TEXT(50); if this throws, control leaves before the
        ' version stamp below is written.
        ma.ExecuteNonQuery(sql, True, False)
        ' The UPDATE has no WHERE clause, so every row in M_INFO receives the version string.
        sql = _
            vbLf & _
            " UPDATE" & vbLf & _
            "   M_INFO" & vbLf & _
            " SET" & vbLf & _
            "   DATABASE_VERSION = '2.0.2.0'" & vbLf & _
            " "
        ma.ExecuteNonQuery(sql, True, False)
    End Sub

#End Region

#Region "Ver2.1.0"

    ''' <summary>
    ''' 更新処理(Ver2.1.0)
    ''' </summary>
    ''' <param name="dest_name">対象ファイル</param>
    Private Sub updateFor2_1_0(ByVal dest_name As String)
        '注意メッセージ表示
        ShowCautionMessage()
        ' Same open, sub, commit pattern as the 2.0.2 step; Commit is reached only when
        ' updateFor2_1_0Sub returns without an exception.
        Try
            '変換先DBオープン
            Using ma As New MDBAssist(dest_name, _
                                             "", _
                                             "Admin", _
                                             DataBasePassword, _
                                             MDBAssist.OpenMode.ShareExclusive)
                '更新処理サブ
                updateFor2_1_0Sub(ma)
                'コミット
                ma.Commit()
            End Using
        Catch ex As Exception
            ' "2010000" is the code shown to the user for a failure in the 2.1.0 step.
            Dim Msg As String = String.Format(ERROR_MSG, vbCrLf, "2010000")
            MsgBox(Msg, MsgBoxStyle.Information, TITLE)
            ' The file is handed to DeleteTemp before the exception is rethrown, matching the
            ' other steps.
            DeleteTemp(dest_name)
            Throw
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' 更新処理サブ(Ver2.1.0)
    ''' </summary>
    Private Sub updateFor2_1_0Sub(ByVal ma As MDBAssist)
        ' sql is assigned for each statement and then reused as the loop variable when the list is
        ' executed.
        Dim sql As String = ""
        '変更SQL文を格納するリスト
        Dim chgList As New List(Of String)
        ' This Try acts as a probe rather than error handling: if selecting [ENABLED] raises an
        ' OleDbException, the column is missing and the file is treated as not yet converted, so
        ' every schema and seed statement is queued. If the select succeeds, only the two
        ' statements after End Try are queued. Exceptions other than OleDbException are not caught
        ' here and propagate to updateFor2_1_0.
        Try
            '[M_Customer].[ENABLED]が存在するか確認(このSQLを実行してエラーが出れば[ENABLED]が存在しない)
            ma.ExecuteReader("SELECT [ENABLED] FROM M_CUSTOMER")
            ' Read makes the provider actually touch the result, so a missing column surfaces
            ' inside this Try.
            ma.Read()
        Catch ex As OleDbException
            '[M_CUSTOMER] : ALTER TABLE ADD [ENABLED]
            sql = "ALTER TABLE M_CUSTOMER ADD COLUMN [ENABLED] INT;"
            chgList.Add(sql)
            '[M_COMPANY] : ALTER TABLE ADD [TAX_TYPE]
            sql = "ALTER TABLE M_COMPANY ADD COLUMN [TAX_TYPE] INT;"
            chgList.Add(sql)
            '[M_COMPANY] : ALTER TABLE ADD [LOGO_FILE]
            sql = "ALTER TABLE M_COMPANY ADD COLUMN [LOGO_FILE] TEXT(50);"
            chgList.Add(sql)
            '[M_CONFIG] : CREATE TABLE
            sql = "CREATE TABLE M_CONFIG (" & _
                "CONFIG_ID INT PRIMARY KEY, " & _
                "MITSUMORI_PRINT_TANTOU INT, " & _
                "MITSUMORI_OTHER_TEXT MEMO);"
            ' M_CONFIG is created with its columns only; no rows are queued for it here.
            chgList.Add(sql)
            '[M_CUSTOMER_SALES] : CREATE TABLE
            sql = "CREATE TABLE M_CUSTOMER_SALES ( " & _
                "CUSTOMER_ID INT PRIMARY KEY, " & _
                "GYOUSYU TEXT(100), " & _
                "SALES_TANTOU TEXT(30), " & _
                "DEPOSIT_TYPE_ID INT, " & _
                "BIKO MEMO, " & _
                "LST_ADD_DATE DATETIME, " & _
                "LST_UPD_DATE DATETIME);"
            ' M_CUSTOMER_SALES is keyed by CUSTOMER_ID, allowing at most one row per customer.
            chgList.Add(sql)
            '[M_DEPOSIT_TYPE] : CREATE TABLE
            sql = "CREATE TABLE M_DEPOSIT_TYPE ( " & _
                "DEPOSIT_TYPE_ID INT PRIMARY KEY, " & _
                "DEPOSIT_TYPE_CODE TEXT(6), " & _
                "DEPOSIT_TYPE_NAME TEXT(20), " & _
                "SHARE_TYPE INT, " & _
                "LST_ADD_DATE DATETIME, " & _
                "LST_UPD_DATE DATETIME, " & _
                "ENABLED INT);"
            ' Created empty; unlike the other new code tables, no seed row is queued for
            ' M_DEPOSIT_TYPE.
            chgList.Add(sql)
            '[M_JYUCHU_KAKUDO] : CREATE TABLE
            sql = "CREATE TABLE M_JYUCHU_KAKUDO ( " & _
                "JYUCHU_KAKUDO_ID INT PRIMARY KEY, " & _
                "JYUCHU_KAKUDO_CODE TEXT(15), " & _
                "JYUCHU_KAKUDO_NAME TEXT(30), " & _
                "LST_ADD_DATE DATETIME, " & _
                "LST_UPD_DATE DATETIME, " & _
                "ENABLED INT);"
            ' Column order here matters because the seed INSERTs below list values without column
            ' names: ID, CODE, NAME, LST_ADD_DATE, LST_UPD_DATE, ENABLED.
            chgList.Add(sql)
            '[M_MITSUMORI_STATUS] : CREATE TABLE
            sql = "CREATE TABLE M_MITSUMORI_STATUS ( " & _
                "MITSUMORI_STATUS_ID INT PRIMARY KEY, " & _
                "MITSUMORI_STATUS_CODE TEXT(15), " & _
                "MITSUMORI_STATUS_NAME TEXT(20),  " & _
                "LST_ADD_DATE DATETIME, " & _
                "LST_UPD_DATE DATETIME, " & _
                "ENABLED INT);"
            chgList.Add(sql)
            '[M_NOUNYU_BASYO] : CREATE TABLE
            sql = "CREATE TABLE M_NOUNYU_BASYO ( " & _
                "NOUNYU_BASYO_ID INT PRIMARY KEY, " & _
                "NOUNYU_BASYO_CODE TEXT(15), " & _
                "NOUNYU_BASYO_NAME TEXT(30),  " & _
                "LST_ADD_DATE DATETIME, " & _
                "LST_UPD_DATE DATETIME, " & _
                "ENABLED INT);"
            chgList.Add(sql)
            '[M_NOUNYU_LIMIT] : CREATE TABLE
            sql = "CREATE TABLE M_NOUNYU_LIMIT ( " & _
                "NOUNYU_LIMIT_ID INT PRIMARY KEY, " & _
                "NOUNYU_LIMIT_CODE TEXT(15), " & _
                "NOUNYU_LIMIT_NAME TEXT(30),  " & _
                "LST_ADD_DATE DATETIME, " & _
                "LST_UPD_DATE DATETIME, " & _
                "ENABLED INT);"
            chgList.Add(sql)
            '[M_PRODUCT_SET] : CREATE TABLE
            sql = "CREATE TABLE M_PRODUCT_SET ( " & _
                "PRODUCT_ID INT, " & _
                "SET_NO INT, " & _
                "SET_PRODUCT_ID INT, " & _
                "SU INT, " & _
                "BIKO MEMO, " & _
                "LST_ADD_DATE DATETIME, " & _
                "LST_UPD_DATE DATETIME, " & _
                "CONSTRAINT PrimaryKey PRIMARY KEY(PRODUCT_ID, SET_NO) );"
            ' Composite key: each PRODUCT_ID can have several set rows, distinguished by SET_NO.
            chgList.Add(sql)
            '[M_SHIHARAI_JYOUKEN] : CREATE TABLE
            sql = "CREATE TABLE M_SHIHARAI_JYOUKEN ( " & _
                "SHIHARAI_JYOUKEN_ID INT PRIMARY KEY, " & _
                "SHIHARAI_JYOUKEN_CODE TEXT(15), " & _
                "SHIHARAI_JYOUKEN_NAME TEXT(30),  " & _
                "LST_ADD_DATE DATETIME, " & _
                "LST_UPD_DATE DATETIME, " & _
                "ENABLED INT);"
            chgList.Add(sql)
            '[M_YUUKOU_LIMIT] : CREATE TABLE
            sql = "CREATE TABLE M_YUUKOU_LIMIT ( " & _
                "YUUKOU_LIMIT_ID INT PRIMARY KEY, " & _
                "YUUKOU_LIMIT_CODE TEXT(15), " & _
                "YUUKOU_LIMIT_NAME TEXT(30),  " & _
                "LST_ADD_DATE DATETIME, " & _
                "LST_UPD_DATE DATETIME, " & _
                "ENABLED INT);"
            chgList.Add(sql)
            '[T_MITSUMORI] : CREATE TABLE
            sql = "CREATE TABLE T_MITSUMORI ( " & _
               "MITSUMORI_ID INT PRIMARY KEY, " & _
               "MITSUMORI_CODE TEXT(20), " & _
               "MITSUMORI_DATE DATETIME, " & _
               "MITSUMORI_STATUS INT, " & _
               "MITSUMORI_TYPE INT, " & _
               "KENMEI TEXT(50), " & _
               "SUBTOTAL MONEY, " & _
               "TAX MONEY, " & _
               "ADJUST MONEY, " & _
               "TOTAL MONEY, " & _
               "DETAIL_CNT INT, " & _
               "CUSTOMER_ID INT, " & _
               "CUSTOMER_NAME TEXT(30), " & _
               "CUSTOMER_RYAKU TEXT(30), " & _
               "CUSTOMER_TEL TEXT(30), " & _
               "CUSTOMER_ZIPCODE TEXT(10), " & _
               "CUSTOMER_PREF INT, " & _
               "CUSTOMER_ADDRESS1 TEXT(100), " & _
               "CUSTOMER_ADDRESS2 TEXT(100), " & _
               "CUSTOMER_TANTOU_NAME TEXT(20), " & _
               "CUSTOMER_DEPOSIT_TYPE INT, " & _
               "TANTOU_ID INT, " & _
               "NOUNYU_LIMIT TEXT(50), " & _
               "NOUNYU_BASYO TEXT(50), " & _
               "YUUKOU_LIMIT TEXT(50), " & _
               "SHIHARAI_JYOUKEN TEXT(50), " & _
               "JYUCHU_KAKUDO TEXT(50), " & _
               "[OTHER] MEMO, " & _
               "FILE_PATH MEMO, " & _
               "LST_ADD_DATE DATETIME, " & _
               "LST_UPD_DATE DATETIME);"
            ' [OTHER] is bracketed so Access parses it as a column name; the same is done for
            ' INDEX, TYPE, NO and NAME in T_MITSUMORI_PRINT.
            chgList.Add(sql)
            '[T_MITSUMORI_DETAIL] : CREATE TABLE
            sql = "CREATE TABLE T_MITSUMORI_DETAIL ( " & _
               "MITSUMORI_ID INT, " & _
               "PRODUCT_NO INT, " & _
               "PRODUCT_ID INT, " & _
               "PRODUCT_NAME TEXT(50), " & _
               "PRODUCT_KANA TEXT(30), " & _
               "AMOUNT INT, " & _
               "UNIT TEXT(50), " & _
               "COST MONEY, " & _
               "PRICE MONEY, " & _
               "PRICE_TYPE INT, " & _
               "BIKO MEMO, " & _
               "CONSTRAINT PrimaryKey PRIMARY KEY(MITSUMORI_ID, PRODUCT_NO) );"
            ' Detail rows are keyed by MITSUMORI_ID plus PRODUCT_NO, giving one line per position
            ' within an estimate.
            chgList.Add(sql)
            '[T_MITSUMORI_PRINT] : CREATE TABLE
            sql = "CREATE TABLE T_MITSUMORI_PRINT ( " & _
               "MITSUMORI_ID INT, " & _
               "[INDEX] INT, " & _
               "[TYPE] INT, " & _
               "[NO] INT, " & _
               "[NAME] TEXT(255), " & _
               "CONSTRAINT PrimaryKey PRIMARY KEY(MITSUMORI_ID, [INDEX]) );"
            ' T_MITSUMORI_PRINT is keyed by MITSUMORI_ID and [INDEX], so each estimate can hold
            ' several ordered print entries.
            chgList.Add(sql)
            '[M_COMPANY]TAX_TYPE = 1
            sql = "UPDATE M_COMPANY SET TAX_TYPE = " & (1).ToString
            chgList.Add(sql)

            '[M_JYUCHU_KAKUDO] : INSERT
            sql = "INSERT INTO M_JYUCHU_KAKUDO VALUES (1, '1', '高', #2012/11/01#, #2012/11/01#, 1);"
            chgList.Add(sql)
            '[M_JYUCHU_KAKUDO] : INSERT
            sql = "INSERT INTO M_JYUCHU_KAKUDO VALUES (2, '2', '中', #2012/11/01#, #2012/11/01#, 1);"
            chgList.Add(sql)
            '[M_JYUCHU_KAKUDO] : INSERT
            sql = "INSERT INTO M_JYUCHU_KAKUDO VALUES (3, '3', '低', #2012/11/01#, #2012/11/01#, 1);"
            chgList.Add(sql)
            '[M_MITSUMORI_STATUS] : INSERT
            sql = "INSERT INTO M_MITSUMORI_STATUS VALUES (1, '1', '見積', #2012/11/01#, #2012/11/01#, 1);"
            chgList.Add(sql)
            '[M_MITSUMORI_STATUS] : INSERT
            sql = "INSERT INTO M_MITSUMORI_STATUS VALUES (2, '2', '受注', #2012/11/01#, #2012/11/01#, 1);"
            chgList.Add(sql)
            '[M_MITSUMORI_STATUS] : INSERT
            sql = "INSERT INTO M_MITSUMORI_STATUS VALUES (9, '9', 'ｷｬﾝｾﾙ', #2012/11/01#, #2012/11/01#, 1);"
            chgList.Add(sql)
            '[M_NOUNYU_BASYO] : INSERT
            sql = "INSERT INTO M_NOUNYU_BASYO VALUES (1, '1', '御 指 示 通 り', #2012/11/01#, #2012/11/01#, 1);"
            chgList.Add(sql)
            '[M_NOUNYU_LIMIT] : INSERT
            sql = "INSERT INTO M_NOUNYU_LIMIT VALUES (1, '1', '協 議 の 上', #2012/11/01#, #2012/11/01#, 1);"
            chgList.Add(sql)
            '[M_SHIHARAI_JYOUKEN] : INSERT
            sql = "INSERT INTO M_SHIHARAI_JYOUKEN VALUES (1, '1', '検　収　後', #2012/11/01#, #2012/11/01#, 1);"
            chgList.Add(sql)
            '[M_YUUKOU_LIMIT] : INSERT
            sql = "INSERT INTO M_YUUKOU_LIMIT VALUES (1, '1', '見積提出後90日', #2012/11/01#, #2012/11/01#, 1);"
            chgList.Add(sql)
        End Try

        '[M_INFO].[DATABASE_VERSION] = '2.1.0.0'
        sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.1.0.0';"
        chgList.Add(sql)

        '[M_CUSTOMER]ENABLED = 1
        sql = "UPDATE M_CUSTOMER SET ENABLED = 1;"
        chgList.Add(sql)

        '各SQL文を一覧より実行
        For Each sql In chgList
            ma.ExecuteNonQuery(sql, True, False)
        Next
    End Sub

#End Region

#Region "Ver2.1.1"
    ''' <summary>
    ''' 更新処理(Ver2.1.1)
    ''' </summary>
    ''' <param name="dest_name">対象ファイル</param>
    Private Sub updateFor2_1_1(ByVal dest_name)
        '注意メッセージ表示
        ShowCautionMessage()
        ' Same pattern as the other steps, with "2010100" as the step code.
        Try
            '変換先DBオープン
            Using ma As New MDBAssist(dest_name, _
                                             "", _
                                             "Admin", _
                                             DataBasePassword, _
                                             MDBAssist.OpenMode.ShareExclusive)
                '更新処理サブ
                updateFor2_1_1Sub(ma)
                'コミット
                ma.Commit()
            End Using
        Catch ex As Exception
            Dim Msg As String = String.Format(ERROR_MSG, vbCrLf, "2010100")
            MsgBox(Msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            ' The exception is rethrown after cleanup so the caller stops.
            Throw
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' 更新処理サブ(Ver2.1.1)
    ''' </summary>
    ''' <param name="ma">MDBAssistオブジェクト</param>
    Private Sub updateFor2_1_1Sub(ByVal ma As MDBAssist)
        ' Reassigns every M_TANTOU.TANTOU_ID below zero, except User.ADMIN_USER_ID, to a new
        ' positive ID above the current maximum, and rewrites every shown table that refers to the
        ' old ID.
        Dim sql As String = ""
        ' Holds the parameter sets for one table at a time; rows are read fully before any of them
        ' are updated, then the list is cleared.
        Dim rows As New List(Of Dictionary(Of String, Object))
        ' During the loop the list holds the old negative IDs converted to strings, which are used
        ' directly in SQL text and in "<id>" patterns.
        Dim chgList As New List(Of String)                          '担当者ID（負数）および変更SQL文を格納するリスト
        Dim maxID As Integer
        Dim nextMaxID As Integer
        ' w carries the LIKE parameter for the current old ID and is reused for every
        ' string-column select in one iteration.
        Dim w As New Dictionary(Of String, Object)
        Dim w2 As New Dictionary(Of String, Object)
        'M_TANTOUの負の担当者IDを取得
        chgList.Clear()
        ' The admin ID is excluded by concatenating User.ADMIN_USER_ID into the filter; all other
        ' negative IDs are collected.
        sql = "SELECT * FROM M_TANTOU WHERE TANTOU_ID < 0 AND TANTOU_ID <> " & User.ADMIN_USER_ID
        ma.ExecuteReader(sql)
        While ma.Read
            ' All IDs are gathered before any update runs, so renumbering M_TANTOU cannot change
            ' which rows the loop visits.
            chgList.Add(ma.Item("TANTOU_ID", -1))
        End While
        'M_TANTOUの最大IDを取得
        maxID = 0
        nextMaxID = 0
        ' Selects TANTOU_ID from M_TANTOU among positive IDs in descending order, giving the
        ' current largest positive ID as the base. For example, if the positive IDs are 1 to 5 and
        ' the negative IDs are -3 and -7, the new IDs are 6 and 7, in the order the reader
        ' returned them.
        maxID = ma.ExecuteScalar("TANTOU_ID", "M_TANTOU", "TANTOU_ID > 0", "TANTOU_ID DESC", 0)
        'M_TANTOUの負数IDに最大ID+1から割り当てる
        '各マスタの関連テーブルなどIDを持つ全テーブルを更新
        nextMaxID = maxID
        ' Every reference update below runs within one iteration, so each old ID is fully moved
        ' before the next ID is handled.
        For Each tantou As String In chgList
            '次のMAX-ID
            nextMaxID += 1
            ' The pattern "%<-3>%" finds -3 anywhere inside a list such as "<1><-3><4>", and the
            ' closing bracket keeps it from matching "<-33>".
            w.Item("@wh_ID") = String.Format("%<{0}>%", tantou)
            Dim key_before As String = "<" & tantou & ">"                           'key before
            ' With old ID -3 and new ID 6, key_before is "<-3>" and key_after is "<6>".
            Dim key_after As String = "<" & nextMaxID & ">"                         'key after
            'M_TANTOU
            '   PK
            sql = String.Format("UPDATE {0} SET {1} = {3} WHERE {1} = {2}", "M_TANTOU", "TANTOU_ID", tantou, nextMaxID)
            ma.ExecuteNonQuery(sql, True, False)

            'M_CUSTOMER_OTHER
            '   TANTOU_ID   : 「<担当者ID>」形式の文字列のため個別対応
            '   select data
            sql = "SELECT * FROM M_CUSTOMER_OTHER WHERE TANTOU_ID LIKE @wh_ID"
            ' M_CUSTOMER_OTHER stores staff as "<id>" tokens in text, so matching rows are read
            ' and rewritten one by one instead of with a single numeric UPDATE.
            ma.ExecuteReader(sql, w)
            While ma.Read
                '   make update values
                Dim val As String = ma.Item("TANTOU_ID", "<-1>")
                ' Replace changes every occurrence of the token, for example "<1><-3>" becomes
                ' "<1><6>".
                val = val.Replace(key_before, key_after)
                w2 = New Dictionary(Of String, Object)
                w2.Item("@wh_TANTOU_ID") = val
                ' The row's CUSTOMER_ID is stored as the key parameter, so each rewritten string
                ' goes back to the row it was read from.
                w2.Item("@wh_ID") = ma.Item("CUSTOMER_ID", -1)
                rows.Add(w2)
            End While
            '   update each values
            sql = "UPDATE M_CUSTOMER_OTHER SET TANTOU_ID = @wh_TANTOU_ID WHERE CUSTOMER_ID = @wh_ID"
            ' Each saved parameter set drives one UPDATE; w2 is emptied after use and rows is
            ' cleared afterward, so nothing carries over into the next table.
            For Each w2 In rows
                ma.ExecuteNonQuery(sql, w2, True, False)
                w2.Clear()
            Next
            '   clear
            rows.Clear()

            'T_CONTACT_HEAD
            '   TANTOU_ID   : 「<担当者ID>」形式の文字列のため個別対応
            '   select data
            sql = "SELECT * FROM T_CONTACT_HEAD WHERE TANTOU_ID LIKE @wh_ID"
            ' Same read-then-rewrite treatment as above, keyed by CONTACT_ID.
            ma.ExecuteReader(sql, w)
            While ma.Read
                '   make update values
                Dim val As String = ma.Item("TANTOU_ID", "<-1>")
                val = val.Replace(key_before, key_after)
                w2 = New Dictionary(Of String, Object)
                w2.Item("@wh_TANTOU_ID") = val
                w2.Item("@wh_ID") = ma.Item("CONTACT_ID", -1)
                rows.Add(w2)
            End While
            '   update each values
            sql = "UPDATE T_CONTACT_HEAD SET TANTOU_ID = @wh_TANTOU_ID WHERE CONTACT_ID = @wh_ID"
            For Each w2 In rows
                ma.ExecuteNonQuery(sql, w2, True, False)
                w2.Clear()
            Next
            '   clear
            rows.Clear()

            'T_CONTACT_BODY
            '   WRITER_ID
            sql = String.Format("UPDATE {0} SET {1} = {3} WHERE {1} = {2}", "T_CONTACT_BODY", "WRITER_ID", tantou, nextMaxID)
            ma.ExecuteNonQuery(sql, True, False)

            'T_SCHEDULE
            '   TANTOU_ID   : 「<担当者ID>」形式の文字列のため個別対応
            '   select data
            sql = "SELECT * FROM T_SCHEDULE WHERE TANTOU_ID LIKE @wh_ID"
            ' Same token rewrite for T_SCHEDULE, with each row written back by SCHEDULE_ID.
            ma.ExecuteReader(sql, w)
            While ma.Read
                '   make update values
                Dim val As String = ma.Item("TANTOU_ID", "<-1>")
                val = val.Replace(key_before, key_after)
                w2 = New Dictionary(Of String, Object)
                w2.Item("@wh_TANTOU_ID") = val
                w2.Item("@wh_ID") = ma.Item("SCHEDULE_ID", -1)
                rows.Add(w2)
            End While
            '   update each values
            sql = "UPDATE T_SCHEDULE SET TANTOU_ID = @wh_TANTOU_ID WHERE SCHEDULE_ID = @wh_ID"
            For Each w2 In rows
                ma.ExecuteNonQuery(sql, w2, True, False)
                w2.Clear()
            Next
            '   clear
            rows.Clear()

            'T_SALES : TANTOU_ID
            sql = String.Format("UPDATE {0} SET {1} = {3} WHERE {1} = {2}", "T_SALES", "TANTOU_ID", tantou, nextMaxID)
            ' After this runs, no T_SALES row still holds the old ID, so repeating it with the
            ' same values changes nothing more.
            ma.ExecuteNonQuery(sql, True, False)
            'T_SALES : TANTOU_ID
            sql = String.Format("UPDATE {0} SET {1} = {3} WHERE {1} = {2}", "T_SALES", "TANTOU_ID", tantou, nextMaxID)
            ma.ExecuteNonQuery(sql, True, False)
            'T_REPORT_COMMENT : FROM_TANTOU_ID
            sql = String.Format("UPDATE {0} SET {1} = {3} WHERE {1} = {2}", "T_REPORT_COMMENT", "FROM_TANTOU_ID", tantou, nextMaxID)
            ' Both the sender and receiver columns of T_REPORT_COMMENT are moved, each with its
            ' own UPDATE.
            ma.ExecuteNonQuery(sql, True, False)
            'T_REPORT_COMMENT : TO_TANTOU_ID
            sql = String.Format("UPDATE {0} SET {1} = {3} WHERE {1} = {2}", "T_REPORT_COMMENT", "TO_TANTOU_ID", tantou, nextMaxID)
            ma.ExecuteNonQuery(sql, True, False)
            'T_MITSUMORI     : TANTOU_ID
            sql = String.Format("UPDATE {0} SET {1} = {3} WHERE {1} = {2}", "T_MITSUMORI", "TANTOU_ID", tantou, nextMaxID)
            ' T_MITSUMORI.TANTOU_ID is numeric and is updated directly.
            ma.ExecuteNonQuery(sql, True, False)

            'T_EVENT
            '   TANTOU_ID   : 「<担当者ID>」形式の文字列のため個別対応
            '   select data
            sql = "SELECT * FROM T_EVENT WHERE TANTOU_ID LIKE @wh_ID"
            ' Same token rewrite for T_EVENT, with each row written back by EVENT_ID.
            ma.ExecuteReader(sql, w)
            While ma.Read
                '   make update values
                Dim val As String = ma.Item("TANTOU_ID", "<-1>")
                val = val.Replace(key_before, key_after)
                w2 = New Dictionary(Of String, Object)
                w2.Item("@wh_TANTOU_ID") = val
                w2.Item("@wh_ID") = ma.Item("EVENT_ID", -1)
                rows.Add(w2)
            End While
            '   update each values
            sql = "UPDATE T_EVENT SET TANTOU_ID = @wh_TANTOU_ID WHERE EVENT_ID = @wh_ID"
            For Each w2 In rows
                ma.ExecuteNonQuery(sql, w2, True, False)
                w2.Clear()
            Next
            '   clear
            rows.Clear()

            'T_EVENT_DATA
            '   WRITER_ID
            sql = String.Format("UPDATE {0} SET {1} = {3} WHERE {1} = {2}", "T_EVENT_DATA", "WRITER_ID", tantou, nextMaxID)
            ' T_EVENT_DATA.WRITER_ID is the last reference moved for the current ID before the
            ' loop takes the next one.
            ma.ExecuteNonQuery(sql, True, False)
        Next
        '[M_INFO].[DATABASE_VERSION] = '2.1.1.0'
        sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.1.1.0';"
        chgList.Add(sql)
        ' The version is stamped only after every collected ID has been moved; if no negative IDs
        ' were found, this is the only statement that runs after the lookups.
        ma.ExecuteNonQuery(sql, True, False)
    End Sub
#End Region


#Region "Ver2.1.2"


    ''' <summary>
    ''' 更新処理(Ver2.1.2)
    ''' </summary>
    ''' <param name="dest_name">元ファイル名</param>
    Private Sub updateFor2_1_2(ByVal dest_name As String)
        ' The caution message is shown before the file is opened, as in the other steps.
        ShowCautionMessage()
        Try
            ' The file is opened exclusively with the shared database password, so no other
            ' process can use it while the 2.1.2 changes run.
            Using ma As New MDBAssist(dest_name, _
                                             "", _
                                             "Admin", _
                                             DataBasePassword, _
                                             MDBAssist.OpenMode.ShareExclusive)
                updateFor2_1_2Sub(ma)
                ' Commit is reached only when updateFor2_1_2Sub returns normally.
                ma.Commit()
            End Using
        Catch ex As Exception
            ' "2010200" is the code shown for a failure in the 2.1.2 step.
            Dim msg As String = (String.Format(ERROR_MSG, vbCrLf, "2010200"))
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            ' The file is handed to DeleteTemp before the rethrow, as in the other steps.
            DeleteTemp(dest_name)
            Throw
        End Try
    End Sub


#End Region

End Module
End Namespace
