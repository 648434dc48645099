' Upgrades a customer-management database file one schema version at a time, from 1.4.0 up to
' 1.6.0. Each wrapper routine here shows a caution, opens the file at dest_name through MDBAssist
' in ShareExclusive mode with the configured password, and runs the matching Sub. It commits only
' if that Sub returns normally; on any exception it shows an error message with a seven-digit step
' code, calls DeleteTemp on the file and rethrows. Each Sub issues its DDL before the data changes
' that need the new columns, reads rows fully before writing, and ends by writing its own version
' into M_INFO.DATABASE_VERSION. Later steps rely on earlier ones: 1.5.1 copies columns added in
' 1.5.0, and 1.5.4 fills the table created in 1.5.1.
Imports Fensavex.Db


Namespace Old
Partial Public Module ComUpdate

    '---------------------------------------------------------------------------
    ' 定数定義
    '---------------------------------------------------------------------------

    '------------------------------------------------------------------------------------------------------------------------
    ' バージョン 1.4.0 への更新処理
    '------------------------------------------------------------------------------------------------------------------------

    Private Sub updateFor1_4_0Sub(ByVal ma As MDBAssist)
        ' Builds the whole 1.4.0 change as a list of SQL statements and runs them only at the end,
        ' in the order added, on the connection it is given; it neither commits nor closes ma.
        Dim sql As String = ""


        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' M_CONTACT_TYPE を作成
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim sqlList As New List(Of String)

        ' M_CONTACT_TYPE gets an AUTOINCREMENT key, a code, a name, two timestamps and five spare
        ' 200-character text fields; it must exist before the seeding INSERTs queued next.
        sql = "" + vbLf + _
        " CREATE TABLE" + vbLf + _
        "   M_CONTACT_TYPE" + vbLf + _
        " ( CONTACT_TYPE_ID AUTOINCREMENT PRIMARY KEY" + vbLf + _
        "  ,CONTACT_TYPE_CODE TEXT (20)" + vbLf + _
        "  ,CONTACT_TYPE_NAME TEXT (50)" + vbLf + _
        "  ,LST_ADD_DATE DATETIME" + vbLf + _
        "  ,LST_UPD_DATE DATETIME" + vbLf + _
        "  ,FIELD1 TEXT (200)" + vbLf + _
        "  ,FIELD2 TEXT (200)" + vbLf + _
        "  ,FIELD3 TEXT (200)" + vbLf + _
        "  ,FIELD4 TEXT (200)" + vbLf + _
        "  ,FIELD5 TEXT (200)" + vbLf + _
        " );" + vbLf + _
        " " + vbLf + _
        " "
        sqlList.Add(sql)

        ' Template for one seed row: {0} goes in unquoted as the code and {1} inside single quotes
        ' as the name. Now is formatted once, when this template is built, as a #-delimited date
        ' with no time part, so every seeded row gets the same add and update date. The template
        ' holds no other braces, which the String.Format call below depends on.
        sql = "" + vbLf + _
        " INSERT INTO" + vbLf + _
        "   M_CONTACT_TYPE" + vbLf + _
        " ( CONTACT_TYPE_CODE" + vbLf + _
        "  ,CONTACT_TYPE_NAME" + vbLf + _
        "  ,LST_ADD_DATE" + vbLf + _
        "  ,LST_UPD_DATE" + vbLf + _
        "  ,FIELD1" + vbLf + _
        "  ,FIELD2" + vbLf + _
        "  ,FIELD3" + vbLf + _
        "  ,FIELD4" + vbLf + _
        "  ,FIELD5" + vbLf + _
        " ) VALUES (" + vbLf + _
        "   {0}" + vbLf + _
        "  ,'{1}'" + vbLf + _
        "  ," + Now.ToString("#yyyy/MM/dd#") + vbLf + _
        "  ," + Now.ToString("#yyyy/MM/dd#") + vbLf + _
        "  ,''" + vbLf + _
        "  ,''" + vbLf + _
        "  ,''" + vbLf + _
        "  ,''" + vbLf + _
        "  ,''" + vbLf + _
        " );" + vbLf + _
        " "

        ' cnt gives codes 1 to 8 in list order, so the first name gets code 1 and the eighth gets
        ' code 8; reordering the list changes which code each name carries.
        Dim cnt As Integer = 1
        Dim type_list As New List(Of String)

        type_list.Add("商談")
        type_list.Add("来店")
        type_list.Add("接客記録")
        type_list.Add("問合せ")
        type_list.Add("クレーム")
        type_list.Add("資料請求")
        type_list.Add("見積")
        type_list.Add("受発注")

        For Each [type] As String In type_list
            ' Each name is placed between single quotes with no escaping, so a name added to this
            ' list must not contain a single quote.
            Dim sql2 As String = String.Format(sql, cnt, [type])
            sqlList.Add(sql2)
            cnt += 1
        Next

        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' T_CONTACT(応接履歴)テーブルの更新
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' 連絡種別フィールド追加
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        sql = "" + vbLf + _
        " ALTER TABLE T_CONTACT" + vbLf + _
        " ADD CONTACT_TYPE_ID INT;"
        ' The new column is empty on existing rows, so the UPDATE queued next has to come after
        ' this statement.
        sqlList.Add(sql)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' T_CONTACT(応接履歴)テーブルの更新
        ' → CONTACT_TYPE_ID にデフォルト値を振る
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        sql = "" + vbLf + _
        " UPDATE T_CONTACT SET " + vbLf + _
        " CONTACT_TYPE_ID = -1;"
        ' Every existing contact row gets -1 instead of NULL in CONTACT_TYPE_ID.
        sqlList.Add(sql)


        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' T_OPEN_COUNTER のカウンタを一度削除し,初期化する
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim windowType As Integer = 9

        sql = "" + vbLf + _
        " DELETE FROM" + vbLf + _
        "   T_OPEN_COUNTER" + vbLf + _
        " WHERE " + vbLf + _
        "   WINDOW_TYPE = " + windowType.ToString() + vbLf + _
        " "
        sqlList.Add(sql)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' T_OPEN_COUNTER のカウンタを追加
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        sql = "" + vbLf + _
        " INSERT INTO" + vbLf + _
        "   T_OPEN_COUNTER" + vbLf + _
        " ( WINDOW_TYPE" + vbLf + _
        "  ,OPEN_COUNT" + vbLf + _
        "  ,LST_ADD_DATE" + vbLf + _
        "  ,LST_UPD_DATE" + vbLf + _
        " ) VALUES (" + vbLf + _
        "   " + windowType.ToString() + vbLf + _
        "  ,0" + vbLf + _
        "  ," + Now.ToString("#yyyy/MM/dd#") + vbLf + _
        "  ," + Now.ToString("#yyyy/MM/dd#") + vbLf + _
        " );" + vbLf + _
        " "
        sqlList.Add(sql)


        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' M_INFOのバージョン情報の更新
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        sql = "" + vbCrLf + _
        " UPDATE" + vbCrLf + _
        "   M_INFO" + vbCrLf + _
        " SET" + vbCrLf + _
        "   DATABASE_VERSION = '1.4.0.0'" + vbCrLf + _
        " "
        ' The version write is queued last, so it runs only if every earlier statement in the list
        ' went through without throwing.
        sqlList.Add(sql)

        Dim sql3 As String

        ' Statements run strictly in list order: the table before its rows, the column before its
        ' default value, the version last.
        For Each sql3 In sqlList
            ma.ExecuteNonQuery(sql3, True, False)
        Next

    End Sub


    '------------------------------------------------------------------------------------------------------------------------
    ' バージョン1.4.2への更新
    '------------------------------------------------------------------------------------------------------------------------

    Private Sub updateFor1_4_2(ByVal dest_name As String)
        ' Caution first, then an exclusive open, the Sub, and Commit as the last statement inside
        ' Using, so Commit is reached only when the Sub returns normally.
        ShowCautionMessage()

        Try
            Using ma As MDBAssist = New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor1_4_2Sub(ma)
                ma.Commit()
            End Using

        Catch ex As Exception
            ' The catch sits outside the Using, so ma is already disposed when it runs and
            ' DeleteTemp works on a closed file. The code follows the version with two digits per
            ' part after the first, so 1.4.2 gives 1040200, and it is the second format argument
            ' after the line break.
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "1040200")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)

            ' Rethrowing keeps the original exception, so the caller still sees the failure after
            ' the message and the cleanup.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Widens attachment storage to MEMO and then rewrites each non-empty T_CONTACT.FILE_PATH from
    ''' a plain path into an XML file list.
    ''' </summary>
    Private Sub updateFor1_4_2Sub(ByVal ma As MDBAssist)
        Dim sql As String = ""

        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' 客先明細に添付ファイル用フィールドを
        ' 追加
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim sqlList As New List(Of String)
        sql = "" + vbLf + _
        " ALTER TABLE M_CUSTOMER_DETAIL" + vbLf + _
        " ADD FILE_PATH MEMO;"
        sqlList.Add(sql)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' 応接履歴の添付ファイル用フィールドをメモ型に変更する
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        sql = "" + vbLf + _
        " ALTER TABLE T_CONTACT" + vbLf + _
        " ALTER COLUMN FILE_PATH MEMO;" + vbLf + _
        " "
        ' The T_CONTACT column becomes MEMO before the rewrite below, because each path grows into
        ' an XML element holding it twice plus tags.
        sqlList.Add(sql)

        ' These two DDL statements run here, before the reader opens, so the SELECT below already
        ' works on the MEMO column.
        For Each sql In sqlList
            ma.ExecuteNonQuery(sql, True, False)
        Next

        '---------------------------------------------------------------------------
        ' 応接履歴の添付ファイル用フィールドをリスト用xmlフォーマットに変更する
        '---------------------------------------------------------------------------
        sql = "" + vbLf + _
        " SELECT" + vbLf + _
        "   CONTACT_ID AS CONTACT_ID" + vbLf + _
        "  ,FILE_PATH AS FILE_PATH" + vbLf + _
        " FROM" + vbLf + _
        "   T_CONTACT" + vbLf + _
        " "

        ' Ids and paths go into two lists kept in step by index, and all rows are read before any
        ' UPDATE is issued, so no write runs while the reader is open.
        Dim cont_id_list As New List(Of Long)
        Dim flist_list As New List(Of String)

        ma.ExecuteReader(sql)
        While (ma.Read)
            Dim cont_id As Long = ma("CONTACT_ID")
            Dim f_list As String = CStr(ma("FILE_PATH"))
            ' Empty paths are skipped and stay empty instead of becoming an empty file list.
            If (f_list <> "") Then
                cont_id_list.Add(cont_id)
                flist_list.Add(f_list)
            End If
        End While

        Dim i As Integer
        For i = 0 To cont_id_list.Count - 1
            Dim cont_id As Long = cont_id_list(i)
            Dim f_list As String = flist_list(i)

            ' Example: a path C:\a&b.txt becomes
            ' <FILELIST><FILEINFO><NAME>C:\a&amp;b.txt</NAME><PATH>C:\a&amp;b.txt</PATH></FILEINFO></FILELIST>,
            ' the same escaped text used as both name and path, and the result goes through
            ' ToVarchar before entering the SET clause. A value already in this form would be
            ' wrapped a second time if this ran again.
            sql = "" + vbLf + _
            " UPDATE" + vbLf + _
            "   T_CONTACT" + vbLf + _
            " SET" + vbLf + _
            "   FILE_PATH = " + ToVarchar(String.Format("<FILELIST><FILEINFO><NAME>{0}</NAME><PATH>{0}</PATH></FILEINFO></FILELIST>", System.Security.SecurityElement.Escape(f_list))) + vbLf + _
            " WHERE" + vbLf + _
            "   CONTACT_ID = " + cont_id.ToString() + vbLf + _
            " "

            ' One UPDATE per converted row, keyed by the CONTACT_ID collected in the same list
            ' position.
            ma.ExecuteNonQuery(sql, True, False)
        Next

        '''''''''''''''''''''''''''''''''''
        ' バージョン情報更新
        sql = "" + vbLf + _
        " UPDATE" + vbLf + _
        "   M_INFO" + vbLf + _
        " SET" + vbLf + _
        "   DATABASE_VERSION = '1.4.2.0'" + vbLf + _
        " "
        ma.ExecuteNonQuery(sql, True, False)

    End Sub


    '------------------------------------------------------------------------------------------------------------------------
    ' バージョン1.5.0への更新
    '------------------------------------------------------------------------------------------------------------------------

    Private Sub updateFor1_5_0(ByVal dest_name As String)
        ' Same open, commit and error handling as the 1.4.2 step; failures report code 1050000.
        ShowCautionMessage()
        Try
            Using ma As MDBAssist = New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor1_5_0Sub(ma)
                ma.Commit()
            End Using
        Catch ex As Exception
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "1050000")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs in two batches: the first adds columns and the window type 10 counter row, the second
    ''' fills SDATE2 and that counter from old data. The second batch needs the first, since its
    ''' statements write to SDATE2 and to the counter row the first batch inserts.
    ''' </summary>
    Private Sub updateFor1_5_0Sub(ByVal ma As MDBAssist)
        Dim sql As String = ""

        '-------------------------------------------------------------------------------
        ' 1) 【客先】テーブルの更新
        '  - [CUSTOMER_TYPE]フィールドの追加
        '-------------------------------------------------------------------------------
        Dim sqlList As New List(Of String)
        ' Existing customers get NULL here until the UPDATE after the first batch sets
        ' CUSTOMER_TYPE to 0 on every row.
        sql = " ALTER TABLE M_CUSTOMER ADD COLUMN [CUSTOMER_TYPE] INT;"
        sqlList.Add(sql)

        '-------------------------------------------------------------------------------
        ' 2) 【客先明細】テーブルの更新
        '-------------------------------------------------------------------------------
        sql = " ALTER TABLE M_CUSTOMER_DETAIL ADD COLUMN"
        ' All new detail columns go in one ALTER statement with bracketed names; the closing
        ' semicolon is appended after the last column.
        sql += vbLf + "  [TEL1_MEMO] TEXT(50)"
        sql += vbLf + " ,[TEL2_MEMO] TEXT(50)"
        sql += vbLf + " ,[TEL3_MEMO] TEXT(50)"
        sql += vbLf + " ,[WORKPLACE_NAME] TEXT(200)"
        sql += vbLf + " ,[WORKPLACE_KANA] TEXT(200)"
        sql += vbLf + " ,[WORKPLACE_POST] TEXT(200)"
        sql += vbLf + " ,[WORKPLACE_UNIT] TEXT(200)"
        sql += vbLf + " ,[WORKPLACE_TEL] TEXT(30)"
        sql += vbLf + " ,[WORKPLACE_ZIPCODE] TEXT(10)"
        sql += vbLf + " ,[WORKPLACE_PREF] INT"
        sql += vbLf + " ,[WORKPLACE_ADDRESS1] TEXT(200)"
        sql += vbLf + " ,[WORKPLACE_ADDRESS2] TEXT(200)"
        sql += vbLf + " ,[MOBILE_MAIL] TEXT(100)"
        sql += vbLf + " ,[URL] TEXT(255)"
        sql += vbLf + " ,[STAFF_LINK] MEMO"
        sql += vbLf + " ,[STAFF1_NAME] TEXT(200)"
        sql += vbLf + " ,[STAFF1_KANA] TEXT(200)"
        sql += vbLf + " ,[STAFF1_POST] TEXT(200)"
        sql += vbLf + " ,[STAFF1_UNIT] TEXT(200)"
        sql += vbLf + " ,[STAFF1_MAIL] TEXT(100)"
        sql += vbLf + " ,[STAFF2_NAME] TEXT(200)"
        sql += vbLf + " ,[STAFF2_KANA] TEXT(200)"
        sql += vbLf + " ,[STAFF2_POST] TEXT(200)"
        sql += vbLf + " ,[STAFF2_UNIT] TEXT(200)"
        sql += vbLf + " ,[STAFF2_MAIL] TEXT(100)"
        sql += vbLf + " ,[STAFF3_NAME] TEXT(200)"
        sql += vbLf + " ,[STAFF3_KANA] TEXT(200)"
        sql += vbLf + " ,[STAFF3_POST] TEXT(200)"
        sql += vbLf + " ,[STAFF3_UNIT] TEXT(200)"
        sql += vbLf + " ,[STAFF3_MAIL] TEXT(100)"
        sql += vbLf + " ,[SPECIAL_DAY1] DATETIME"
        sql += vbLf + " ,[SPECIAL_DAY1_MEMO] TEXT(50)"
        sql += vbLf + " ,[SPECIAL_DAY2] DATETIME"
        sql += vbLf + " ,[SPECIAL_DAY2_MEMO] TEXT(50)"
        sql += vbLf + " ,[SPECIAL_DAY3] DATETIME"
        sql += vbLf + " ,[SPECIAL_DAY3_MEMO] TEXT(50)"
        sql += ";"
        sqlList.Add(sql)

        '-------------------------------------------------------------------------------
        ' 3) 【応接履歴】テーブルの更新
        ' ・ 約束を含まない場合にNULLを格納する[SDATE2]フィールの追加
        '-------------------------------------------------------------------------------
        sql = " ALTER TABLE T_CONTACT ADD COLUMN" + vbLf + _
            " [SDATE2] DATE;"
        ' SDATE2 is a DATE column that stays NULL for every row whose SDATE is not converted
        ' below.
        sqlList.Add(sql)

        '-------------------------------------------------------------------------------
        ' 4) 【ユーザ情報】テーブルのパスワードフィールドの追加
        '      - [PASSWORD](TEXT 100 Byte)
        '-------------------------------------------------------------------------------
        sql = " ALTER TABLE M_INFO ADD COLUMN" + vbLf + _
            " [PASSWORD] TEXT(100);"
        sqlList.Add(sql)

        '-------------------------------------------------------------------------------
        ' 5) 【カウンター】添付フォルダのカウンタを追加する
        '-------------------------------------------------------------------------------
        Dim windowType As Integer = 10
        ' Unlike the 1.4.0 counter row, the dates here are yyyy/MM/dd strings passed through
        ' ToVarchar rather than #-delimited literals; the count starts at 0 and may be raised in
        ' the second batch.
        sql = "" + vbLf + _
        " INSERT INTO" + vbLf + _
        "   T_OPEN_COUNTER" + vbLf + _
        " ( WINDOW_TYPE" + vbLf + _
        "  ,OPEN_COUNT" + vbLf + _
        "  ,LST_ADD_DATE" + vbLf + _
        "  ,LST_UPD_DATE" + vbLf + _
        " ) VALUES (" + vbLf + _
        "   " & windowType.ToString() & vbLf + _
        "  ,0" + vbLf + _
        "  ," & ToVarchar(Now.ToString("yyyy/MM/dd")) & vbLf + _
        "  ," & ToVarchar(Now.ToString("yyyy/MM/dd")) & vbLf + _
        " );" + vbLf + _
        " "
        sqlList.Add(sql)

        ' The first batch runs here so the new columns and the counter row exist before the reads
        ' and writes below.
        For Each sql_cmd As String In sqlList
            ma.ExecuteNonQuery(sql_cmd, True, False)
        Next

        '-------------------------------------------------------------------------------
        ' 客先種別の初期値0を設定
        '-------------------------------------------------------------------------------
        sql = "UPDATE M_CUSTOMER SET CUSTOMER_TYPE = 0"
        ' Sets every customer to type 0, not only the rows left NULL by the new column.
        ma.ExecuteNonQuery(sql, True, False)

        ' sqlList is reused for the second batch; clearing it keeps the statements already run
        ' from running twice.
        sqlList.Clear()

        '-------------------------------------------------------------------------------
        ' T_CONTACT.SDATEのデータの分類
        '  (1)YYYYMMDDのデータ(20110620)は、[SDATE2]フィールドに変換を保存する
        '  (2)それ以外のデータは、[SDATE2]フィールドを空欄のままとする
        '
        ' (1) SDATE が 8バイトのデータのReplaceを行う
        '  (SDATE : 20110620 => 2011/06/20 00:00:00)
        '-------------------------------------------------------------------------------
        Dim sdate As String
        sql = " SELECT CONTACT_ID, SDATE FROM T_CONTACT"
        ma.ExecuteReader(sql)
        While (ma.Read)
            ' An empty SDATE has length 0 and is left alone by the test below.
            sdate = CStr(ma("SDATE", ""))

            ' Only an 8-character SDATE that reads as a yyyy/MM/dd date is reshaped. Rows of any
            ' other form keep SDATE2 as NULL.
            If (8 = sdate.Length) AndAlso IsDate(sdate.Insert(6, "/").Insert(4, "/")) Then
                ' Inserting at index 6 before index 4 keeps index 6 pointing at the intended
                ' character; the other order would shift it by one. For ABCDEFGH the first insert
                ' gives ABCDEF/GH, the second ABCD/EF/GH, and the time 00:00:00 is appended.
                ' Statements are only collected here and run after the reader is done.
                sdate = sdate.Insert(6, "/").Insert(4, "/") + " 00:00:00"
                ' Quotes are doubled before the value goes into the literal, and the key is taken
                ' from the same row's CONTACT_ID.
                sql = "UPDATE T_CONTACT SET SDATE2 = '" & sdate.Replace("'", "''") & "' WHERE CONTACT_ID = " + ma("CONTACT_ID", "").ToString() & ";"
                sqlList.Add(sql)
            End If
        End While

        '-------------------------------------------------------------------------------
        ' 旧データベースの添付件数をT_OPEN_COUNTERに保存する
        ' ※1.5.0にて[添付フォルダ]の機能を追加
        '   1.4.2以前では【客先明細】に添付ファイルパスが保存されていれば添付ファイルに分類
        '-------------------------------------------------------------------------------
        Dim recCount As Integer
        ' Rows with NULL FILE_PATH do not satisfy <> '' and are not counted; only detail rows with
        ' a non-empty path are.
        sql = "SELECT COUNT(*) AS CNT FROM M_CUSTOMER_DETAIL WHERE FILE_PATH <> '';"
        ma.ExecuteReader(sql)
        If (ma.Read()) Then
            recCount = ma("CNT", 0)
            ' With a count of 0 no UPDATE is queued and the counter keeps the 0 it was inserted
            ' with; with a count of 3 the queued statement sets OPEN_COUNT = 3 WHERE WINDOW_TYPE =
            ' 10.
            If (0 < recCount) Then
                windowType = 10
                sql = "UPDATE T_OPEN_COUNTER SET OPEN_COUNT = " & recCount.ToString() + _
                        " WHERE WINDOW_TYPE = " & windowType.ToString()
                sqlList.Add(sql)
            End If
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' M_INFOのバージョン情報の更新
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        sql = "" + vbLf + _
            " UPDATE" + vbLf + _
            "   M_INFO" + vbLf + _
            " SET" + vbLf + _
            "   DATABASE_VERSION = '1.5.0.0'" + vbLf + _
            " "
        ' Queued last, so the version changes only after all SDATE2 and counter statements in the
        ' list have run.
        sqlList.Add(sql)

        Dim sql3 As String
        For Each sql3 In sqlList
            ma.ExecuteNonQuery(sql3, True, False)
        Next

    End Sub

    '----------------------------------------------------------------------------------
    ' バージョン1.5.1への更新
    '----------------------------------------------------------------------------------

    Private Sub updateFor1_5_1(ByVal dest_name As String)
        ' Same open, commit and error handling as the other steps; failures report code 1050100.
        ShowCautionMessage()

        Try
            Using ma As MDBAssist = New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor1_5_1Sub(ma)
                ma.Commit()
            End Using

        Catch ex As Exception
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "1050100")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Moves memo, staff and special-day data from M_CUSTOMER_DETAIL into a new M_CUSTOMER_OTHER
    ''' table keyed by customer, blanks those columns in the detail table, then fills missing
    ''' CUSTOMER_TYPE values.
    ''' </summary>
    Private Sub updateFor1_5_1Sub(ByVal ma As MDBAssist)
        Dim sql As String = ""

        '-------------------------------------------------------------------------------
        ' 1) 【客先その他】テーブルの作成
        '-------------------------------------------------------------------------------
        Dim sqlList As New List(Of String)

        ' CUSTOMER_ID is a plain INT primary key, not AUTOINCREMENT, so each row takes the detail
        ' row's id, and a second detail row with the same id would make its insert fail.
        sql = "" + vbLf + _
        " CREATE TABLE" + vbLf + _
        "   M_CUSTOMER_OTHER" + vbLf + _
        " ( [CUSTOMER_ID] INT PRIMARY KEY" + vbLf + _
        "  ,[MEMO1] MEMO" + vbLf + _
        "  ,[MEMO2] MEMO" + vbLf + _
        "  ,[MEMO3] MEMO" + vbLf + _
        "  ,[STAFF_LINK] MEMO" + vbLf + _
        "  ,[STAFF1_NAME] TEXT(200)" + vbLf + _
        "  ,[STAFF1_KANA] TEXT(200)" + vbLf + _
        "  ,[STAFF1_POST] TEXT(200)" + vbLf + _
        "  ,[STAFF1_UNIT] TEXT(200)" + vbLf + _
        "  ,[STAFF1_MAIL] TEXT(100)" + vbLf + _
        "  ,[STAFF2_NAME] TEXT(200)" + vbLf + _
        "  ,[STAFF2_KANA] TEXT(200)" + vbLf + _
        "  ,[STAFF2_POST] TEXT(200)" + vbLf + _
        "  ,[STAFF2_UNIT] TEXT(200)" + vbLf + _
        "  ,[STAFF2_MAIL] TEXT(100)" + vbLf + _
        "  ,[STAFF3_NAME] TEXT(200)" + vbLf + _
        "  ,[STAFF3_KANA] TEXT(200)" + vbLf + _
        "  ,[STAFF3_POST] TEXT(200)" + vbLf + _
        "  ,[STAFF3_UNIT] TEXT(200)" + vbLf + _
        "  ,[STAFF3_MAIL] TEXT(100)" + vbLf + _
        "  ,[SPECIAL_DAY1] DATETIME" + vbLf + _
        "  ,[SPECIAL_DAY1_MEMO] TEXT(50)" + vbLf + _
        "  ,[SPECIAL_DAY2] DATETIME" + vbLf + _
        "  ,[SPECIAL_DAY2_MEMO] TEXT(50)" + vbLf + _
        "  ,[SPECIAL_DAY3] DATETIME" + vbLf + _
        "  ,[SPECIAL_DAY3_MEMO] TEXT(50)" + vbLf + _
        " );" + vbLf + _
        " " + vbLf + _
        " "

        ma.ExecuteNonQuery(sql, True, False)

        '-----------------------------------------------------------------------------
        ' 2) 既存データのコピー
        '-----------------------------------------------------------------------------
        sql = "SELECT * FROM M_CUSTOMER_DETAIL"
        ' Every detail row is read into its own dictionary and kept in up_list; inserts start only
        ' after the reader has been read to the end.
        ma.ExecuteReader(sql)
        Dim up_list As New List(Of Dictionary(Of String, Object))
        While (ma.Read())
            Dim data As New Dictionary(Of String, Object)
            Dim fld As String = ""

            fld = "CUSTOMER_ID"
            data(fld) = ma(fld, -1)
            fld = "MEMO1"
            data(fld) = ma(fld, "")
            fld = "MEMO2"
            data(fld) = ma(fld, "")
            fld = "MEMO3"
            data(fld) = ma(fld, "")
            fld = "STAFF_LINK"
            data(fld) = ma(fld, "")
            fld = "STAFF1_NAME"
            data(fld) = ma(fld, "")
            ' Text fields are cut, not rejected: names, kana and units keep at most 20 characters,
            ' posts 40, mails 100 and special-day memos 10. A 25-character STAFF1_NAME keeps its
            ' first 20, while MEMO1 to MEMO3 and STAFF_LINK are copied whole.
            If (20 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 20)
            fld = "STAFF1_KANA"
            data(fld) = ma(fld, "")
            If (20 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 20)
            fld = "STAFF1_POST"
            data(fld) = ma(fld, "")
            If (40 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 40)
            fld = "STAFF1_UNIT"
            data(fld) = ma(fld, "")
            If (20 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 20)
            fld = "STAFF1_MAIL"
            data(fld) = ma(fld, "")
            If (100 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 100)
            fld = "STAFF2_NAME"
            data(fld) = ma(fld, "")
            If (20 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 20)
            fld = "STAFF2_KANA"
            data(fld) = ma(fld, "")
            If (20 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 20)
            fld = "STAFF2_POST"
            data(fld) = ma(fld, "")
            If (40 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 40)
            fld = "STAFF2_UNIT"
            data(fld) = ma(fld, "")
            If (20 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 20)
            fld = "STAFF2_MAIL"
            data(fld) = ma(fld, "")
            If (100 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 100)
            fld = "STAFF3_NAME"
            data(fld) = ma(fld, "")
            If (20 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 20)
            fld = "STAFF3_KANA"
            data(fld) = ma(fld, "")
            If (20 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 20)
            fld = "STAFF3_POST"
            data(fld) = ma(fld, "")
            If (40 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 40)
            fld = "STAFF3_UNIT"
            data(fld) = ma(fld, "")
            If (20 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 20)
            fld = "STAFF3_MAIL"
            data(fld) = ma(fld, "")
            If (100 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 100)
            fld = "SPECIAL_DAY1"
            ' The special days are read with no fallback argument and stored as read.
            data(fld) = ma(fld)
            fld = "SPECIAL_DAY2"
            data(fld) = ma(fld)
            fld = "SPECIAL_DAY3"
            data(fld) = ma(fld)
            fld = "SPECIAL_DAY1_MEMO"
            data(fld) = ma(fld, "")
            If (10 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 10)
            fld = "SPECIAL_DAY2_MEMO"
            data(fld) = ma(fld, "")
            If (10 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 10)
            fld = "SPECIAL_DAY3_MEMO"
            data(fld) = ma(fld, "")
            If (10 < data(fld).ToString().Length) Then data(fld) = data(fld).ToString().Substring(0, 10)

            up_list.Add(data)
        End While

        '-------------------------------------------------------------------------------
        ' 3) 【客先その他】テーブルに更新
        '-------------------------------------------------------------------------------
        Dim data_empty As New Dictionary(Of String, Object)

        ' 空データ構造
        data_empty("MEMO1") = ""
        data_empty("MEMO2") = ""
        data_empty("MEMO3") = ""
        data_empty("STAFF_LINK") = ""
        data_empty("STAFF1_NAME") = ""
        data_empty("STAFF1_KANA") = ""
        data_empty("STAFF1_POST") = ""
        data_empty("STAFF1_UNIT") = ""
        data_empty("STAFF1_MAIL") = ""
        data_empty("STAFF2_NAME") = ""
        data_empty("STAFF2_KANA") = ""
        data_empty("STAFF2_POST") = ""
        data_empty("STAFF2_UNIT") = ""
        data_empty("STAFF2_MAIL") = ""
        data_empty("STAFF3_NAME") = ""
        data_empty("STAFF3_KANA") = ""
        data_empty("STAFF3_POST") = ""
        data_empty("STAFF3_UNIT") = ""
        data_empty("STAFF3_MAIL") = ""
        ' The three date columns are cleared with DBNull.Value rather than an empty string; the
        ' text columns above get empty strings.
        data_empty("SPECIAL_DAY1") = DBNull.Value
        data_empty("SPECIAL_DAY2") = DBNull.Value
        data_empty("SPECIAL_DAY3") = DBNull.Value
        data_empty("SPECIAL_DAY1_MEMO") = ""
        data_empty("SPECIAL_DAY2_MEMO") = ""
        data_empty("SPECIAL_DAY3_MEMO") = ""

        For Each row As Dictionary(Of String, Object) In up_list
            ' Rows are copied before the detail columns are cleared below; in the other order the
            ' new table would receive blank values.
            ma.InsertData("M_CUSTOMER_OTHER", row, True, False)
        Next
        ' The filter 0 <= CUSTOMER_ID clears only rows with a non-negative id; a row with a
        ' negative id keeps its detail data although it was copied above.
        ma.UpdateData("M_CUSTOMER_DETAIL", data_empty, "0 <= CUSTOMER_ID", True, False)

        '-------------------------------------------------------------------------------
        ' 4) 【CUSTOMER】テーブルへデータの設定
        ' CUSTOMER_TYPEに客先種別の初期値0を設定
        '-------------------------------------------------------------------------------
        data_empty.Clear()
        ' data_empty is reused as the value set for M_CUSTOMER.
        data_empty("CUSTOMER_TYPE") = 0
        ' ISNULL(CUSTOMER_TYPE) limits the update to rows with no type, so any type already set
        ' keeps its value.
        ma.UpdateData("M_CUSTOMER", data_empty, "ISNULL(CUSTOMER_TYPE)", True, False)

        '-------------------------------------------------------------------------------
        ' 5) バージョン情報更新
        '-------------------------------------------------------------------------------
        sql = "" + vbCrLf + _
            " UPDATE" + vbCrLf + _
            "   M_INFO" + vbCrLf + _
            " SET" + vbCrLf + _
            "   DATABASE_VERSION = '1.5.1.0'" + vbCrLf + _
            " "
        ' Written last, after the copy, the clearing and the type fill have all returned.
        ma.ExecuteNonQuery(sql, True, False)

    End Sub

    '----------------------------------------------------------------------------------
    ' バージョン1.5.4への更新
    '----------------------------------------------------------------------------------

    Private Sub updateFor1_5_4(ByVal dest_name As String)
        ' Same open, commit and error handling as the other steps; failures report code 1050400.
        ShowCautionMessage()

        Try
            Using ma As MDBAssist = New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor1_5_4Sub(ma)
                ma.Commit()
            End Using

        Catch ex As Exception
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "1050400")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Makes sure every M_CUSTOMER row has a matching M_CUSTOMER_OTHER row by inserting key-only
    ''' rows for the ones that lack it.
    ''' </summary>
    Private Sub updateFor1_5_4Sub(ByVal ma As MDBAssist)
        Dim sql As String = ""

        '-------------------------------------------------------------------------------
        ' 1) 【客先その他】に対して,客先があって,客先その他にないデータのIDを取得
        '-------------------------------------------------------------------------------
        Dim sqlList As New List(Of String)

        ' The subquery lists customer ids that already have an M_CUSTOMER_OTHER row through the
        ' inner join, and NOT ( ... IN ... ) keeps the rest; with customers 1, 2 and 3 and other
        ' rows for 1 and 3, only 2 is returned.
        sql = "" + vbLf + _
        " SELECT" + vbLf + _
        "   CUSTOMER_ID" + vbLf + _
        " FROM" + vbLf + _
        "   M_CUSTOMER" + vbLf + _
        " WHERE" + vbLf + _
        "   NOT (" + vbLf + _
        "     CUSTOMER_ID IN (" + vbLf + _
        "       SELECT" + vbLf + _
        "         MC.CUSTOMER_ID" + vbLf + _
        "       FROM" + vbLf + _
        "         M_CUSTOMER MC" + vbLf + _
        "         INNER JOIN" + vbLf + _
        "         M_CUSTOMER_OTHER MCO" + vbLf + _
        "         ON MC.CUSTOMER_ID = MCO.CUSTOMER_ID" + vbLf + _
        "     )" + vbLf + _
        "   )" + vbLf + _
        " "
        Dim insDataList As New List(Of Dictionary(Of String, Object))

        ma.ExecuteReader(sql)
        While (ma.Read)
            ' All missing ids are collected before any insert, so nothing is written while the
            ' reader is open.
            Dim rec_id As Long = ma("CUSTOMER_ID", -1)
            Dim insData As New Dictionary(Of String, Object)
            insData("CUSTOMER_ID") = rec_id
            insDataList.Add(insData)
        End While

        '-------------------------------------------------------------------------------
        ' 2) 【客先その他】にキーの挿入し,不足してたデータを補完する
        '-------------------------------------------------------------------------------

        For Each insData As Dictionary(Of String, Object) In insDataList
            ' Only CUSTOMER_ID is supplied, so this insert leaves every other column of the new
            ' row unset.
            ma.InsertData("M_CUSTOMER_OTHER", insData, True, False)
        Next

        '-------------------------------------------------------------------------------
        ' 3) バージョン情報更新
        '-------------------------------------------------------------------------------
        sql = "" + vbLf + _
            " UPDATE" + vbLf + _
            "   M_INFO" + vbLf + _
            " SET" + vbLf + _
            "   DATABASE_VERSION = '1.5.4.0'" + vbLf + _
            " "
        ' Written last, after every missing row was inserted.
        ma.ExecuteNonQuery(sql, True, False)

    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    ' バージョン1.6.0への更新
    '------------------------------------------------------------------------------------------------------------------------

    Private Sub updateFor1_6_0(ByVal dest_name As String)
        ' Runs updateFor1_6_0Sub inside the same open, commit and cleanup pattern as the other
        ' steps; failures report code 1060000.
        ShowCautionMessage()

        Try
            Using ma As MDBAssist = New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor1_6_0Sub(ma)
                ma.Commit()
            End Using

        Catch ex As Exception
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "1060000")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)

            Throw
        End Try
    End Sub

End Module
End Namespace
