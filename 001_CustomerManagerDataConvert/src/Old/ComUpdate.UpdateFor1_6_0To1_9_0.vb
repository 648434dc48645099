' Upgrades the customer-manager database file step by step through MDBAssist, stamping
' M_INFO.DATABASE_VERSION at the end of each step. Each public-facing wrapper opens the file
' exclusively, runs its matching Sub, and commits only if that Sub returns normally; on any
' exception it shows a coded message, calls DeleteTemp and rethrows. Each Sub probes the schema by
' attempting a SELECT and queues ALTER/CREATE statements only from the failures. It executes that
' queue before converting data, because the conversion reads and writes the new columns and
' tables. Row-by-row updates are gathered into parallel lists of SQL and parameter dictionaries
' and run after the reader loop finishes.
Namespace Old
Partial Public Module ComUpdate

    ''' <summary>
    ''' Adds eight columns to T_SCHEDULE, deletes customers with the fixed TEL value, and resets the
    ''' new columns to defaults. It creates M_HOLIDAY when absent, fills TITLE from the first line
    ''' of DETAIL, and marks the database as 1.6.0.0.
    ''' </summary>
    Private Sub updateFor1_6_0Sub(ByVal ma As MDBAssist)

        Dim strSql As String = ""
        Dim lstSql As New List(Of String)

        ' A SELECT naming a missing column throws, and only then is the ALTER queued, so rerunning
        ' against an already-upgraded file adds nothing twice; the same probe pattern repeats for
        ' every column below.
        Try
            ' T_SCHEDULE系.

            '全日設定
            strSql = "SELECT ALL_DAY_SETTING FROM T_SCHEDULE"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE T_SCHEDULE" & vbLf & _
                     " ADD ALL_DAY_SETTING INT;"
            lstSql.Add(strSql)
        End Try
        Try
            '担当者ID
            strSql = "SELECT TANTOU_ID FROM T_SCHEDULE"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE T_SCHEDULE" & vbLf & _
                     " ADD TANTOU_ID INT;"
            lstSql.Add(strSql)
        End Try
        Try
            '担当者名称
            strSql = "SELECT TANTOU_NAME FROM T_SCHEDULE"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE T_SCHEDULE" & vbLf & _
                     " ADD TANTOU_NAME TEXT(30);"
            lstSql.Add(strSql)
        End Try
        Try
            '連絡種別ID
            strSql = "SELECT CONTACT_TYPE_ID FROM T_SCHEDULE"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE T_SCHEDULE" & vbLf & _
                     " ADD CONTACT_TYPE_ID INT;"
            lstSql.Add(strSql)
        End Try
        Try
            '連絡内容登録
            strSql = "SELECT REGISTER_CONTACT FROM T_SCHEDULE"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE T_SCHEDULE" & vbLf & _
                     " ADD REGISTER_CONTACT INT;"
            lstSql.Add(strSql)
        End Try
        Try
            '被連絡内容ID
            strSql = "SELECT REGISTERED_CONTACT_ID FROM T_SCHEDULE"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE T_SCHEDULE" & vbLf & _
                     " ADD REGISTERED_CONTACT_ID INT;"
            lstSql.Add(strSql)
        End Try
        Try
            '共有区分
            strSql = "SELECT SHARE_TYPE FROM T_SCHEDULE"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE T_SCHEDULE" & vbLf & _
                     " ADD SHARE_TYPE INT;"
            lstSql.Add(strSql)
        End Try
        Try
            'TITLE
            strSql = "SELECT TITLE FROM T_SCHEDULE"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE T_SCHEDULE" & vbLf & _
                     " ADD TITLE TEXT(255);"
            lstSql.Add(strSql)
        End Try

        ' 削除レコード一掃用ｆ-1
        Try
            ' The DELETE is queued only when this SELECT completes without throwing; if it throws,
            ' the catch swallows it and nothing is deleted.
            strSql = "SELECT CUSTOMER_ID FROM M_CUSTOMER WHERE [TEL]='090-0000-0000'"
            ma.ExecuteReader(strSql)

            strSql = vbLf & " DELETE FROM M_CUSTOMER" & vbLf & _
                     " WHERE TEL='090-0000-0000';"
            lstSql.Add(strSql)
        Catch ex As Exception
            ' 削除レコードがない場合のエラーをトラップ
        End Try

        ' 新規レコードデフォルト値設定
        strSql = vbLf & " UPDATE T_SCHEDULE" & vbLf & _
                 " SET " & vbLf & _
                 "  [ALL_DAY_SETTING] = 0" & vbLf & _
                 " ,[TANTOU_ID] = -1" & vbLf & _
                 " ,[TANTOU_NAME] = ''" & vbLf & _
                 " ,[CONTACT_TYPE_ID] = -1" & vbLf & _
                 " ,[REGISTER_CONTACT] = 0" & vbLf & _
                 " ,[REGISTERED_CONTACT_ID] = -1" & vbLf & _
                 " ,[SHARE_TYPE] = -1" & vbLf & _
                 " ,[TITLE] = ''" & vbLf & _
                 " "
        ' This UPDATE has no WHERE and is queued unconditionally, so every schedule row gets the
        ' defaults, including TITLE = '', even if the columns already existed; it follows the
        ' ALTERs in the list so the columns exist when it runs.
        lstSql.Add(strSql)

        ' M_HOLIDAY is created only when selecting from it fails.
        Try
            strSql = "SELECT * FROM M_HOLIDAY"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            '祝日カレンダーマスタテーブル
            strSql = vbLf & " CREATE TABLE" & vbLf & _
                     "   M_HOLIDAY" & vbLf & _
                     " ( HOLIDAY_DATE INT PRIMARY KEY" & vbLf & _
                     "  ,HOLIDAY_NAME TEXT (20)" & vbLf & _
                     "  ,HOLIDAY_TYPE INT" & vbLf & _
                     "  ,LST_ADD_DATE DATETIME" & vbLf & _
                     "  ,LST_UPD_DATE DATETIME" & vbLf & _
                     " );" & vbLf & _
                     " "
            lstSql.Add(strSql)
        End Try

        ' Queued statements run in the order they were added: column additions, the optional
        ' delete, the defaults, then the table creation.
        For Each sql As String In lstSql
            ma.ExecuteNonQuery(sql, True, False)
        Next
        ' The list is reused for the per-row updates, which are matched to lstArgs by index;
        ' leaving the DDL in it would shift every pairing.
        lstSql.Clear()

        ' ------------------------------------------------------------
        ' データ変換
        Dim lstArgs As New List(Of Dictionary(Of String, Object))
        ' スケジュールデータの変換
        ' タイトルにDetailの先頭行をコピー
        strSql = "SELECT * FROM T_SCHEDULE"
        ' Reads every schedule to derive a title from its DETAIL text.
        ma.ExecuteReader(strSql)
        While ma.Read
            Dim detail As String = ma("DETAIL", "")
            detail = detail.Trim
            ' Blank or whitespace-only details are skipped, so those rows keep the empty TITLE set
            ' by the default UPDATE.
            If String.IsNullOrEmpty(detail) Then
                Continue While
            Else
                ' Only the first line is kept, with a trailing CR stripped for CRLF text; "Call
                ' back" followed by CRLF and "re order" becomes "Call back".
                If detail.Contains(vbLf) Then
                    detail = detail.Split(vbLf)(0).TrimEnd(ControlChars.Cr)
                End If
                ' Titles are capped at 20 characters; a 26-character first line keeps its first
                ' 20.
                If 20 < detail.Length Then
                    detail = detail.Substring(0, 20)
                End If
                ' The same SQL text is added once per row so lstSql(i) always lines up with
                ' lstArgs(i).
                strSql = "UPDATE T_SCHEDULE SET TITLE = @up_TITLE WHERE SCHEDULE_ID = @wh_SCHEDULE_ID"
                lstSql.Add(strSql)
                Dim tmpArgs As New Dictionary(Of String, Object)
                tmpArgs("@up_TITLE") = detail
                tmpArgs("@wh_SCHEDULE_ID") = ma("SCHEDULE_ID", -1)
                lstArgs.Add(tmpArgs)
            End If
        End While

        ' The collected updates are executed only after the reader loop ends, each with its own
        ' parameter set.
        For i As Integer = 0 To lstSql.Count - 1
            ma.ExecuteNonQuery(lstSql(i), lstArgs(i), True, False)
        Next

        ' バージョン更新
        strSql = vbLf & " UPDATE" & vbLf & _
                 "   M_INFO" & vbLf & _
                 " SET" & vbLf & _
                 "   DATABASE_VERSION = '1.6.0.0'" & vbLf & _
                 " "
        ' The version stamp is the last statement, written only after every schema and data change
        ' above has run.
        ma.ExecuteNonQuery(strSql, True, False)

    End Sub

    ''' <summary>
    ''' Opens the destination exclusively as Admin with the configured password, runs the 1.6.1
    ''' step, and commits only if that step returns without an exception.
    ''' </summary>
    Private Sub updateFor1_6_1(ByVal dest_name As String)
        ShowCautionMessage()

        Try
            Using da As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor1_6_1Sub(da)

                da.Commit()
            End Using

        Catch ex As Exception
            ' The code "1060100" in the message identifies which step failed; the message format
            ' receives a line break as its first argument.
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "1060100")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)

            ' Rethrowing after DeleteTemp lets the caller see the original exception and stop any
            ' later steps.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Adds folder and staff columns to T_CONTACT, creates M_CONTACT_FOLDER, adds three M_SYSTEM
    ''' columns, copies customer names into contacts, seeds folders from contact types, and marks
    ''' 1.6.1.0.
    ''' </summary>
    Private Sub updateFor1_6_1Sub(ByVal ma As MDBAssist)

        Dim strSql As String = ""
        Dim lstSql As New List(Of String)

        Try
            ' 連絡先系.
            strSql = "SELECT CONTACT_FOLDER_ID FROM T_CONTACT"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE T_CONTACT" & vbLf & _
                     " ADD CONTACT_FOLDER_ID INT ;"
            lstSql.Add(strSql)
        End Try

        Try
            ' 連絡先系.
            strSql = "SELECT STAFF_NAME FROM T_CONTACT"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE T_CONTACT" & vbLf & _
                     " ADD STAFF_NAME TEXT(50);"
            lstSql.Add(strSql)
        End Try

        ' Every contact's folder starts at -1; the UPDATE near the end then overwrites it with the
        ' contact type ID.
        strSql = vbLf & " UPDATE T_CONTACT" & vbLf & _
                 " SET " & vbLf & _
                 "  CONTACT_FOLDER_ID = -1" & vbLf & _
                 " "
        lstSql.Add(strSql)

        Try
            strSql = "SELECT * FROM M_CONTACT_FOLDER"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            '連絡先グループマスタ
            strSql = vbLf & " CREATE TABLE" & vbLf & _
                     "   M_CONTACT_FOLDER" & vbLf & _
                     " ( CONTACT_FOLDER_ID INT PRIMARY KEY" & vbLf & _
                     "  ,CONTACT_FOLDER_CODE TEXT (6)" & vbLf & _
                     "  ,CONTACT_FOLDER_NAME TEXT (20)" & vbLf & _
                     "  ,SHARE_TYPE INT" & vbLf & _
                     "  ,LST_ADD_DATE DATETIME" & vbLf & _
                     "  ,LST_UPD_DATE DATETIME" & vbLf & _
                     " );" & vbLf & _
                     " "
            lstSql.Add(strSql)
        End Try

        Try
            ' LB_CONTACT_FOLDERカラム追加用
            strSql = "SELECT CONTACT_HEADER FROM M_SYSTEM"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE M_SYSTEM" & vbLf & _
                     " ADD CONTACT_HEADER MEMO;"
            lstSql.Add(strSql)
        End Try

        Try
            ' LB_LIST_ITEMカラム追加用
            strSql = "SELECT LIST_ITEM FROM M_SYSTEM"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE M_SYSTEM" & vbLf & _
                     " ADD LIST_ITEM MEMO;"
            lstSql.Add(strSql)
        End Try

        Try
            ' LAST_SORTカラム追加用
            strSql = "SELECT LAST_SORT FROM M_SYSTEM"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE M_SYSTEM" & vbLf & _
                     " ADD LAST_SORT TEXT(50);"
            lstSql.Add(strSql)
        End Try

        ' The DDL runs here, but the list is cleared only after the join reader opens, before any
        ' update is paired with arguments.
        For Each sql As String In lstSql
            ma.ExecuteNonQuery(sql, True, False)
        Next

        ' The inner join yields only contacts whose customer still exists, so other contacts are
        ' left without a STAFF_NAME.
        strSql = "SELECT TC.CUSTOMER_ID, MC.CUSTOMER_NAME FROM T_CONTACT TC " & _
                 "INNER JOIN M_CUSTOMER MC ON TC.CUSTOMER_ID = MC.CUSTOMER_ID"
        ma.ExecuteReader(strSql)
        lstSql.Clear()
        Dim lstArgs As New List(Of Dictionary(Of String, Object))
        While ma.Read()
            Dim custName As String = ma("CUSTOMER_NAME", "")
            ' The update filters by CUSTOMER_ID, so a customer with three contacts yields three
            ' identical updates, each writing the same name to all three rows.
            strSql = "UPDATE T_CONTACT SET STAFF_NAME = @up_STAFF_NAME WHERE CUSTOMER_ID = @wh_CUSTOMER_ID"
            lstSql.Add(strSql)
            Dim tmpArgs As New Dictionary(Of String, Object)
            tmpArgs("@up_STAFF_NAME") = custName
            tmpArgs("@wh_CUSTOMER_ID") = ma("CUSTOMER_ID", 0)
            lstArgs.Add(tmpArgs)
        End While
        For i As Integer = 0 To lstSql.Count - 1
            ma.ExecuteNonQuery(lstSql(i), lstArgs(i), True, False)
        Next

        ' Folders are seeded only when M_CONTACT_FOLDER has no rows, so an existing folder list is
        ' left as it is.
        strSql = "SELECT * FROM M_CONTACT_FOLDER"
        ma.ExecuteReader(strSql)
        If Not ma.Read() Then
            strSql = "SELECT * FROM M_CONTACT_TYPE"
            ma.ExecuteReader(strSql)
            lstSql.Clear()

            Dim lstField As New List(Of Dictionary(Of String, Object))
            Dim field As Dictionary(Of String, Object)

            ' 連絡先グループマスタ
            While ma.Read()

                field = New Dictionary(Of String, Object)
                ' Each folder reuses its contact type's ID, which is what makes the later copy of
                ' CONTACT_TYPE_ID into CONTACT_FOLDER_ID point at a real folder.
                field("CONTACT_FOLDER_ID") = ma("CONTACT_TYPE_ID")
                ' The code is formatted as two digits, so a type code of 3 becomes "03"; a
                ' non-numeric code makes CInt throw, which ends the step through the wrapper's
                ' catch.
                field("CONTACT_FOLDER_CODE") = CInt(ma("CONTACT_TYPE_CODE")).ToString("00")
                field("CONTACT_FOLDER_NAME") = ma("CONTACT_TYPE_NAME")
                field("SHARE_TYPE") = -1
                lstField.Add(field)
            End While

            For Each fld As Dictionary(Of String, Object) In lstField
                ma.InsertData("M_CONTACT_FOLDER", fld, True, False)
            Next
        End If
        ' This runs whether or not folders were seeded, linking each contact to the folder with
        ' its type's ID.
        strSql = "UPDATE T_CONTACT SET CONTACT_FOLDER_ID = CONTACT_TYPE_ID"
        ma.ExecuteNonQuery(strSql, True, False)

        ' バージョン更新
        strSql = vbLf & " UPDATE" & vbLf & _
                 "   M_INFO" & vbLf & _
                 " SET" & vbLf & _
                 "   DATABASE_VERSION = '1.6.1.0'" & vbLf & _
                 " "
        ma.ExecuteNonQuery(strSql, True, False)

    End Sub

    ''' <summary>
    ''' Same wrapper pattern as the 1.6.1 step, reporting "1080000" on failure.
    ''' </summary>
    Private Sub updateFor1_8_0(ByVal dest_name As String)
        ShowCautionMessage()

        Try
            Using da As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor1_8_0Sub(da)

                da.Commit()
            End Using

        Catch ex As Exception
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "1080000")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)

            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Creates T_EVENT and T_EVENT_DATA, turns each enabled alarm entry into a recurring event,
    ''' then expands each event into dated rows, carrying over any status recorded in T_ALERM_DAY,
    ''' and marks 1.8.0.0.
    ''' </summary>
    Private Sub updateFor1_8_0Sub(ByVal ma As MDBAssist)

        Dim strSql As String = ""
        Dim lstSql As New List(Of String)

        Try
            strSql = "SELECT * FROM T_EVENT"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            '定期予定マスタ
            strSql = vbCrLf & " CREATE TABLE" & vbCrLf & _
                     "   T_EVENT" & vbCrLf & _
                     " ( EVENT_ID INT PRIMARY KEY" & vbCrLf & _
                     "  ,CUSTOMER_ID INT" & vbCrLf & _
                     "  ,TITLE TEXT (50)" & vbCrLf & _
                     "  ,SDATE DATETIME" & vbCrLf & _
                     "  ,REPEAT_MODE INT" & vbCrLf & _
                     "  ,REPEAT_END_DATE DATETIME" & vbCrLf & _
                     "  ,IRREGULAR MEMO" & vbCrLf & _
                     "  ,DETAIL MEMO" & vbCrLf & _
                     "  ,LST_ADD_DATE DATETIME" & vbCrLf & _
                     "  ,LST_UPD_DATE DATETIME" & vbCrLf & _
                     " );" & vbCrLf & _
                     " "
            lstSql.Add(strSql)
        End Try

        ' 定期予定データマスタ
        Try
            strSql = "SELECT * FROM T_EVENT_DATA"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            ' The composite key allows one row per event per date.
            strSql = vbCrLf & " CREATE TABLE" & vbCrLf & _
                     "   T_EVENT_DATA" & vbCrLf & _
                     " ( EVENT_ID INT" & vbCrLf & _
                     "  ,SDATE DATETIME" & vbCrLf & _
                     "  ,IRREGULAR_MEMO TEXT (50)" & vbCrLf & _
                     "  ,STATUS INT" & vbCrLf & _
                     "  ,LST_ADD_DATE DATETIME" & vbCrLf & _
                     "  ,LST_UPD_DATE DATETIME" & vbCrLf & _
                     "  ,CONSTRAINT PrimaryKey PRIMARY KEY(EVENT_ID, SDATE));" & vbCrLf & _
                     " "
            lstSql.Add(strSql)
        End Try

        For Each sql As String In lstSql
            ma.ExecuteNonQuery(sql, True, False)
        Next

        ' アラーム→定期予定変換処理

        ' アラームマスタを取得し、定期予定に変換する
        strSql = "SELECT * FROM T_ALERM WHERE ENABLED = 1"
        ma.ExecuteReader(strSql)

        ' Event IDs are assigned sequentially from 1 across all alarms read in this run.
        Dim num As Long = 1 ' 定期予定NO
        Dim lst As New List(Of Dictionary(Of String, Object))
        ' 定期予定、IDとアラームIDの関連保持
        Dim dictEventalermId As New Dictionary(Of String, Long)
        ' 定期予定データの、変換用連想配列を事前に作成
        Dim dictStatus As New Dictionary(Of String, Long)
        While ma.Read()
            Dim id As Long = ma("ALERM_ID", -1)
            Dim custId As Long = ma("CUSTOMER_ID", -1)
            Dim no As Long = ma("ALERM_NO", -1)
            Dim startDate As String = ma("START_DATE", "")
            Dim endDate As String = ma("END_DATE", "")
            Dim details As String = ma("DETAIL", "")
            Dim year As Integer = ma("REPEAT_YEAR", 1)
            Dim mmdd As String = ma("REPEAT_MMDD", "")

            ' DETAIL and REPEAT_MMDD are parallel comma lists: the i-th title pairs with the i-th
            ' MMDD. An alarm with fewer MMDD entries than titles makes mmdds(i) throw.
            Dim dtls() As String = details.Split(",")
            Dim mmdds() As String = mmdd.Split(",")

            For i As Integer = 0 To dtls.Length - 1
                Dim ti As String = dtls(i)
                Dim strMmdd As String = mmdds(i)

                Dim strDate As String = Format.ToShortDateString(startDate)
                Dim formula As String = "{0}/{1}/{2}"
                ' Places MMDD in the start date's year. With a September start and MMDD "0310",
                ' March of that year is earlier than the start, so a year is added below to land
                ' on the next March.
                Dim checkDate As String = String.Format(formula, CType(strDate, Date).Year, strMmdd.Substring(0, 2), strMmdd.Substring(2, 2))
                ' At most two one-year bumps are tried; if the date is still before the start,
                ' that title is dropped and num is not advanced.
                If CType(checkDate, Date) < CType(strDate, Date) Then
                    checkDate = CType(checkDate, Date).AddYears(1).ToString("yyyy/MM/dd")
                    If CType(checkDate, Date) < CType(strDate, Date) Then
                        checkDate = CType(checkDate, Date).AddYears(1).ToString("yyyy/MM/dd")
                        If CType(checkDate, Date) < CType(strDate, Date) Then
                            Continue For
                        End If
                    End If
                End If
                Dim arg As New Dictionary(Of String, Object)
                arg("EVENT_ID") = num
                arg("CUSTOMER_ID") = custId
                arg("TITLE") = ti
                arg("SDATE") = CType(checkDate, Date)
                ' Repeat interval in months, used later as the AddMonths step: REPEAT_YEAR 1 (also
                ' the fallback) gives 12, and 2 gives 24.
                arg("REPEAT_MODE") = year * 12
                arg("REPEAT_END_DATE") = Format.ToShortDateString(endDate)
                arg("IRREGULAR") = ""
                arg("DETAIL") = ti
                ' Converting the long date string back to Date keeps today's date and drops the
                ' time of day.
                arg("LST_ADD_DATE") = CDate(Now.ToLongDateString())
                arg("LST_UPD_DATE") = CDate(Now.ToLongDateString())
                lst.Add(arg)

                ' Maps alarm ID plus the two-digit month to the new event, for example alarm 7
                ' with "0310" becomes "7-03"; two titles of one alarm in the same month overwrite
                ' each other, so the later one wins.
                dictEventalermId(id.ToString & "-" & strMmdd.Substring(0, 2)) = num

                num += 1
            Next
        End While

        ' Events are inserted before T_EVENT is read back below, so the expansion sees them.
        For Each arg As Dictionary(Of String, Object) In lst
            ma.InsertData("T_EVENT", arg, True, False)
        Next

        lst.Clear()
        ' 「アラーム済み」データの変換
        strSql = "SELECT  *  FROM  T_ALERM_DAY"
        ma.ExecuteReader(strSql)
        While ma.Read()
            Dim id As Long = ma("ALERM_ID", -1)
            Dim date1 As String = ma("SDATE", "")
            ' SDATE is read as yyyyMMdd text, so characters five and six give the month used to
            ' rebuild the "alarmId-MM" key.
            Dim mm As String = date1.Substring(4, 2)
            Dim checkKey As String = id.ToString & "-" & mm
            If dictEventalermId.ContainsKey(checkKey) Then
                num = dictEventalermId(checkKey)

                ' The status key becomes "eventId-yyyyMMdd", the same shape the expansion loop
                ' builds from each occurrence date.
                Dim key2 As String = String.Format("{0}-{1}", num, date1)
                dictStatus(key2) = ma("STATUS", 0)
            End If
        End While

        ' アラームマスタを、定期予定データに変換する
        strSql = "SELECT * FROM T_EVENT"
        ' Reads every event, including those just inserted, to expand them into dated occurrence
        ' rows.
        ma.ExecuteReader(strSql)
        While ma.Read()
            Dim id As Long = ma("EVENT_ID", -1)
            Dim startDate As Date = ma("SDATE", Now)
            Dim repeatMode As Long = ma("REPEAT_MODE", 0)
            Dim endDate As Date = ma("REPEAT_END_DATE", Now)

            ' A zero or negative interval is skipped; with 0, AddMonths would never advance
            ' startDate and the loop below would not end.
            Select Case repeatMode
                Case Is < 0
                    Continue While
                Case 0
                    Continue While
                Case Else
                    ' データを変換対象の先頭に
                    Do While startDate <= endDate
                        Dim keystr As String = String.Format("{0}-{1}", id, startDate.ToString("yyyyMMdd"))
                        Dim arg2 As New Dictionary(Of String, Object)
                        arg2("EVENT_ID") = id
                        arg2("SDATE") = startDate
                        arg2("IRREGULAR_MEMO") = ""
                        arg2("EVENT_ID") = id
                        arg2("LST_ADD_DATE") = CDate(Now.ToLongDateString())
                        arg2("LST_UPD_DATE") = CDate(Now.ToLongDateString())
                        ' A matching T_ALERM_DAY entry supplies the status; otherwise the
                        ' occurrence gets 1.
                        If dictStatus.ContainsKey(keystr) Then
                            arg2("STATUS") = dictStatus(keystr)
                        Else
                            arg2("STATUS") = 1
                        End If

                        lst.Add(arg2)
                        startDate = startDate.AddMonths(repeatMode)
                    Loop
            End Select
        End While

        ' Occurrence rows are inserted only after the T_EVENT reader loop has finished.
        For Each arg As Dictionary(Of String, Object) In lst
            ma.InsertData("T_EVENT_DATA", arg, True, False)
        Next

        ' T_ALERM,T_ALERM_DAYは、実際の処理では参照されない。
        ' 処理を最適化して、見た目上の挙動が変わらないバグを作る必要もないので残す

        ' バージョン更新
        strSql = vbLf & " UPDATE" & vbLf & _
                 "   M_INFO" & vbLf & _
                 " SET" & vbLf & _
                 "   DATABASE_VERSION = '1.8.0.0'" & vbLf & _
                 " "
        ' The version is stamped only after both new tables have been filled.
        ma.ExecuteNonQuery(strSql, True, False)

        GC.Collect()
    End Sub

    ''' <summary>
    ''' Same wrapper pattern for the 1.9.0 step, reporting "1090000" on failure and rethrowing after
    ''' DeleteTemp.
    ''' </summary>
    Private Sub updateFor1_9_0(ByVal dest_name As String)
        ShowCautionMessage()

        Try
            Using da As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor1_9_0Sub(da)

                da.Commit()
            End Using

        Catch ex As Exception
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "1090000")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)

            Throw
        End Try

    End Sub

End Module
End Namespace
