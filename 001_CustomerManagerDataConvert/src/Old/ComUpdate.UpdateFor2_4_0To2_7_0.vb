Namespace Old
Partial Public Module ComUpdate


    ''' <summary>イベント更新</summary>
    ''' <param name="ma">DBアクセス</param>
    Private Sub updateFor2_4_0Sub(ma As MDBAssist)
        ' Statements are collected here and executed only after the reader loop has finished, so
        ' no update runs while T_EVENT is still being read.
        Dim al As New List(Of String)
        Dim sb As String = ""
        Try
            sb = "SELECT REPEAT_INTERVAL FROM T_EVENT"
            ' If REPEAT_INTERVAL already exists this probe succeeds, nothing is queued, and only
            ' the version stamp below runs. Any exception, not only a missing column, sends
            ' control into the migration branch.
            ma.ExecuteReader(sb)
        Catch ex As Exception
            ' The ALTER is queued first, so at execution time the column exists before any UPDATE
            ' below writes to it.
            sb = "ALTER TABLE T_EVENT ADD COLUMN REPEAT_INTERVAL INT;"
            al.Add(sb)

            sb = "SELECT * FROM T_EVENT"
            ma.ExecuteReader(sb)
            While ma.Read
                ' The second argument is the fallback value handed to ma for each field: -1 for
                ' the id and 0 for the mode.
                Dim event_id As Integer = ma("EVENT_ID", -1)
                Dim repeat_mode As Integer = ma("REPEAT_MODE", 0)

                ' {0:D} writes the Repeat_Interval enum as its integer value, and {1} receives the
                ' old mode or a value derived from it. REPEAT_MODE is thus overwritten with the
                ' enum code, and the former number moves into REPEAT_INTERVAL.
                sb = "UPDATE T_EVENT SET REPEAT_MODE = {0:D}, REPEAT_INTERVAL = {1} WHERE EVENT_ID= " & event_id
                ' The branch order matters. 12 must be tested before "Mod 12 = 0", or it would
                ' become monthly with interval 1. Examples: -1 gives month end with interval -1, 1
                ' gives daily, 12 gives yearly, 24 gives monthly with Floor(24/12) = 2, and 7
                ' gives weekly with interval 7. The last ElseIf catches every remaining positive
                ' value, so each row gets exactly one statement.
                If repeat_mode < 0 Then
                    '毎月末日
                    sb = String.Format(sb, Repeat_Interval.EVERY_MONTH_END, repeat_mode)
                ElseIf repeat_mode = 0 Then
                    '繰り返しなし
                    sb = String.Format(sb, Repeat_Interval.NONE, repeat_mode)
                ElseIf repeat_mode = 1 Then
                    '毎日
                    sb = String.Format(sb, Repeat_Interval.EVERY_DAY, repeat_mode)
                ElseIf repeat_mode = 12 Then
                    '毎年
                    sb = String.Format(sb, Repeat_Interval.EVERY_YEAR, repeat_mode)
                ElseIf repeat_mode Mod 12 = 0 Then
                    '毎月
                    sb = String.Format(sb, Repeat_Interval.EVERY_MONTH, Math.Floor(repeat_mode / 12))
                ElseIf repeat_mode Mod 12 <> 0 Then
                    '毎週
                    sb = String.Format(sb, Repeat_Interval.EVERY_WEEK, repeat_mode)
                End If

                al.Add(sb)
            End While
        End Try

        ' Executes the ALTER and then the per-event UPDATEs in queue order. An empty queue is the
        ' result when the probe succeeded.
        For Each sd As String In al
            ma.ExecuteNonQuery(sd, True, False)
        Next

        ' The version is stamped whether or not anything was migrated.
        sb = "UPDATE M_INFO SET DATABASE_VERSION = '2.4.0.0';"
        ma.ExecuteNonQuery(sb, True, False)
    End Sub

    ''' <summary>
    ''' 2.5.0への更新
    ''' </summary>
    Private Sub updateFor2_5_0(dest_name As String)
        ' The caution is shown before the database is opened, so it appears even if opening fails.
        ShowCautionMessage()

        Try
            ' The file is opened with ShareExclusive as user "Admin", using the configured
            ' password. Commit is reached only if the Sub returns without throwing.
            Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor2_5_0Sub(ma)
                ma.Commit()
            End Using
        Catch ex As Exception
            ' ERROR_MSG receives a line break as {0} and this step's code as {1}. Each wrapper
            ' passes its own code, so the message tells which upgrade step failed.
            Dim msg As String = String.Format(ERROR_MSG, vbNewLine, "2050000")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            ' Rethrows the original exception after cleanup, so the caller does not continue with
            ' later upgrade steps.
            Throw
        End Try
    End Sub

    ''' <summary>定期表かんれん</summary>
    Private Sub updateFor2_5_0Sub(ma As MDBAssist)
        ' Each of the seven T_REGULAR* tables is probed on its own, so a file that already has
        ' some of them gets only the missing ones created.
        Dim al As New List(Of String)
        Dim sb As String = ""

        '定期表
        Try
            sb = "SELECT * FROM T_REGULAR"
            ma.ExecuteReader(sb)
        Catch ex As Exception
            sb = ""
            ' Uses Access/Jet column types: MEMO for long text, TEXT(n) for bounded text and MONEY
            ' for currency.
            sb &= " CREATE TABLE T_REGULAR ("
            sb &= "  [REGULAR_ID] INT PRIMARY KEY"
            sb &= " ,[REGULAR_TYPE] INT"
            sb &= " ,[CUSTOMER_ID] INT"
            sb &= " ,[SDATE] DATETIME"
            sb &= " ,[REPEAT_MODE] INT"
            sb &= " ,[REPEAT_END_DATE] DATETIME"
            sb &= " ,[IRREGULAR] MEMO"
            sb &= " ,[DETAIL] MEMO"
            sb &= " ,[LAST_DAY] INT"
            sb &= " ,[REPEAT_INTERVAL] INT"
            sb &= " ,[TANTOU_ID] INT"
            sb &= " ,[WRITER_ID] INT"
            sb &= " ,[LST_ADD_DATE] DATETIME"
            sb &= " ,[LST_UPD_DATE] DATETIME"
            sb &= " );"
            al.Add(sb)
        End Try

        '定期表_DATA
        Try
            sb = "SELECT * FROM T_REGULAR_DATA"
            ma.ExecuteReader(sb)
        Catch ex As Exception
            sb = ""
            sb &= " CREATE TABLE T_REGULAR_DATA ("
            sb &= "  [REGULAR_ID] INT"
            sb &= " ,[SDATE] DATETIME"
            sb &= " ,[IRREGULAR_MEMO] TEXT (50)"
            sb &= " ,[STATUS] INT"
            sb &= " ,[LST_ADD_DATE] DATETIME"
            sb &= " ,[LST_UPD_DATE] DATETIME"
            ' The composite key allows one T_REGULAR_DATA row per regular entry and date.
            sb &= " ,CONSTRAINT PrimaryKey PRIMARY KEY([REGULAR_ID], [SDATE])"
            sb &= " );"
            al.Add(sb)
        End Try

        'T_REGULAR_PATTERN
        Try
            sb = "SELECT * FROM T_REGULAR_PATTERN"
            ma.ExecuteReader(sb)
        Catch ex As Exception
            sb = ""
            sb &= " CREATE TABLE T_REGULAR_PATTERN ("
            sb &= "  [REGULAR_ID] INT PRIMARY KEY"
            sb &= " ,[KENMEI] TEXT(50)"
            sb &= " ,[SUBTOTAL] MONEY"
            sb &= " ,[TAX] MONEY"
            sb &= " ,[ADJUST] MONEY"
            sb &= " ,[TOTAL] MONEY"
            sb &= " ,[DETAIL_CNT] INT"
            sb &= " ,[CUSTOMER_ID] INT"
            sb &= " ,[CUSTOMER_NAME] TEXT(30)"
            sb &= " ,[CUSTOMER_RYAKU] TEXT(30)"
            sb &= " ,[CUSTOMER_TEL] TEXT(30)"
            sb &= " ,[CUSTOMER_ZIPCODE] TEXT(10)"
            sb &= " ,[CUSTOMER_PREF] INT"
            sb &= " ,[CUSTOMER_ADDRESS1] TEXT(100)"
            sb &= " ,[CUSTOMER_ADDRESS2] TEXT(100)"
            sb &= " ,[CUSTOMER_TANTOU_NAME] TEXT(20)"
            sb &= " ,[CUSTOMER_DEPOSIT_TYPE] INT"
            sb &= " ,[NOUHIN_ZIPCODE] TEXT(10)"
            sb &= " ,[NOUHIN_PREF] INT"
            sb &= " ,[NOUHIN_ADDRESS1] TEXT(100)"
            sb &= " ,[NOUHIN_ADDRESS2] TEXT(100)"
            sb &= " ,[NOUHIN_TANTOU] TEXT(20)"
            sb &= " ,[NOUHIN_TEL] TEXT(30)"
            sb &= " ,[SEIKYU_ZIPCODE] TEXT(10)"
            sb &= " ,[SEIKYU_PREF] INT"
            sb &= " ,[SEIKYU_ADDRESS1] TEXT(100)"
            sb &= " ,[SEIKYU_ADDRESS2] TEXT(100)"
            sb &= " ,[SEIKYU_TANTOU] TEXT(20)"
            sb &= " ,[SEIKYU_TEL] TEXT(30)"
            sb &= " ,[TANTOU_ID] INT"
            sb &= " ,[WRITER_ID] INT"
            sb &= " ,[NOUNYU_LIMIT] TEXT(50)"
            sb &= " ,[NOUNYU_BASYO] TEXT(50)"
            sb &= " ,[YUUKOU_LIMIT] TEXT(50)"
            sb &= " ,[SHIHARAI_JYOUKEN] TEXT(50)"
            sb &= " ,[HACCHU_CODE] TEXT(50)"
            sb &= " ,[NOUHIN_DATE] TEXT(50)"
            sb &= " ,[MEMO] MEMO"
            sb &= " ,[FILE_PATH] MEMO"
            sb &= " ,[LST_ADD_DATE] DATETIME"
            sb &= " ,[LST_UPD_DATE] DATETIME"
            sb &= " );"
            al.Add(sb)
        End Try

        'T_REGULAR_PATTERN_DETAIL
        Try
            sb = "SELECT * FROM T_REGULAR_PATTERN_DETAIL"
            ma.ExecuteReader(sb)
        Catch ex As Exception
            sb = ""
            sb &= " CREATE TABLE T_REGULAR_PATTERN_DETAIL ("
            sb &= "  [REGULAR_ID] INT"
            sb &= " ,[PRODUCT_NO] INT"
            sb &= " ,[PRODUCT_ID] INT"
            sb &= " ,[PRODUCT_NAME] TEXT(30)"
            sb &= " ,[PRODUCT_KANA] TEXT(30)"
            sb &= " ,[AMOUNT] INT"
            sb &= " ,[UNIT] TEXT(50)"
            sb &= " ,[COST] MONEY"
            sb &= " ,[PRICE] MONEY"
            sb &= " ,[PRICE_TYPE] INT"
            sb &= " ,[BIKO] MEMO"
            ' Detail lines are keyed by regular entry and PRODUCT_NO, so a product number is
            ' unique only within one pattern.
            sb &= " ,CONSTRAINT PrimaryKey PRIMARY KEY([REGULAR_ID], [PRODUCT_NO])"
            sb &= " );"
            al.Add(sb)
        End Try

        'T_REGULAR_ORDER
        Try
            sb = "SELECT * FROM T_REGULAR_ORDER"
            ma.ExecuteReader(sb)
        Catch ex As Exception
            sb = ""
            sb &= " CREATE TABLE T_REGULAR_ORDER ("
            sb &= "  [REGULAR_ID] INT"
            sb &= " ,[ORDER_ID] INT"
            sb &= " ,[LST_ADD_DATE] DATETIME"
            sb &= " ,[LST_UPD_DATE] DATETIME"
            ' T_REGULAR_ORDER, T_REGULAR_SALES and T_REGULAR_SEIKYU share this shape: a pair key
            ' linking a regular entry to another record, plus timestamps.
            sb &= " ,CONSTRAINT PrimaryKey PRIMARY KEY([REGULAR_ID], [ORDER_ID])"
            sb &= " );"
            al.Add(sb)
        End Try

        'T_REGULAR_SALES
        Try
            sb = "SELECT * FROM T_REGULAR_SALES"
            ma.ExecuteReader(sb)
        Catch ex As Exception
            sb = ""
            sb &= " CREATE TABLE T_REGULAR_SALES ("
            sb &= "  [REGULAR_ID] INT"
            sb &= " ,[SALES_ID] INT"
            sb &= " ,[LST_ADD_DATE] DATETIME"
            sb &= " ,[LST_UPD_DATE] DATETIME"
            sb &= " ,CONSTRAINT PrimaryKey PRIMARY KEY([REGULAR_ID], [SALES_ID])"
            sb &= " );"
            al.Add(sb)
        End Try

        'T_REGULAR_SEIKYU
        Try
            sb = "SELECT * FROM T_REGULAR_SEIKYU"
            ma.ExecuteReader(sb)
        Catch ex As Exception
            sb = ""
            sb &= " CREATE TABLE T_REGULAR_SEIKYU ("
            sb &= "  [REGULAR_ID] INT"
            sb &= " ,[SEIKYU_ID] INT"
            sb &= " ,[LST_ADD_DATE] DATETIME"
            sb &= " ,[LST_UPD_DATE] DATETIME"
            sb &= " ,CONSTRAINT PrimaryKey PRIMARY KEY([REGULAR_ID], [SEIKYU_ID])"
            sb &= " );"
            al.Add(sb)
        End Try

        ' All queued CREATE TABLE statements run only after every probe has finished.
        For Each sd As String In al
            ma.ExecuteNonQuery(sd, True, False)
        Next

        ' Stamped even when every table already existed.
        sb = "UPDATE M_INFO SET DATABASE_VERSION = '2.5.0.0';"
        ma.ExecuteNonQuery(sb, True, False)
    End Sub

    ''' <summary>
    ''' 2.6.0 へのアップデート
    ''' </summary>
    Private Sub updateFor2_6_0(dest_name As String)
        ShowCautionMessage()

        Try
            Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor2_6_0Sub(ma)
                ma.Commit()
            End Using
        Catch ex As Exception
            Dim msg As String = String.Format(ERROR_MSG, vbNewLine, "2060000")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            Throw
        End Try
    End Sub

    ''' <summary>スケジュール更新処理</summary>
    Private Sub updateFor2_6_0Sub(ma As MDBAssist)
        Dim al As New List(Of String)
        Dim sb As String = ""

        Try
            sb = "SELECT FINISH_DATE FROM T_SCHEDULE"
            ma.ExecuteReader(sb)
        Catch ex As Exception
            'SCHEDULEの完了日時フィール追加
            sb = "ALTER TABLE T_SCHEDULE ADD COLUMN FINISH_DATE DATETIME;"
            ' The column is added before the fill below. Queue order guarantees this when the list
            ' is executed.
            al.Add(sb)

            'SCHEDULEの完了日時にLST_UPD_DATEを設定する
            sb = "UPDATE T_SCHEDULE SET [FINISH_DATE] = [LST_UPD_DATE]"
            al.Add(sb)
        End Try

        'SQLを実行する
        For Each sd As String In al
            ma.ExecuteNonQuery(sd, True, False)
        Next

        'DBの更新履歴を更新する
        sb = "UPDATE M_INFO SET DATABASE_VERSION = '2.6.0.0';"
        ma.ExecuteNonQuery(sb, True, False)
    End Sub

    ''' <summary>
    ''' 2.6.0.1 へのアップデート
    ''' </summary>
    Private Sub updateFor2_6_0_1(dest_name As String)
        ShowCautionMessage()

        Try
            ' No Commit here, unlike the 2.5.0 wrapper: updateFor2_6_0_1Sub commits at its own
            ' end.
            Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor2_6_0_1Sub(ma)
            End Using
        Catch ex As Exception
            Dim msg As String = String.Format(ERROR_MSG, vbNewLine, "2060001")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' DBを更新する
    ''' </summary>
    Private Sub updateFor2_6_0_1Sub(ma As MDBAssist)
        ' Unlike the other Subs, this one runs its statements immediately instead of queuing them,
        ' because the index steps depend on RollBack and per-statement commits.
        Dim al As New List(Of String)
        Dim sb As String = ""

        'T_SCHEDULEのINDEX更新
        Try
            '一旦インデックスを消す
            sb = "DROP INDEX SCHEDULE_SDATE ON T_SCHEDULE"
            ' A successful DROP shows the index exists. RollBack is then relied on to undo the
            ' drop, so an existing index is kept and only a missing one is created in the Catch.
            ' That creation is committed at once, so the RollBack of the next probe keeps it.
            ma.ExecuteNonQuery(sb, True, False)
            ma.RollBack()
        Catch ex As Exception
            '削除できない場合正常に作成し直す
            sb = "CREATE INDEX SCHEDULE_SDATE ON T_SCHEDULE (START_DATE ASC);"
            ma.ExecuteNonQuery(sb, True, True)
        End Try
        ' Same DROP-then-RollBack probe as above, applied to the CUSTOMER_ID index.
        Try
            '一旦インデックスを消す
            sb = "DROP INDEX SCHEDULE_CUSTOMER_ID ON T_SCHEDULE"
            ma.ExecuteNonQuery(sb, True, False)
            ma.RollBack()
        Catch ex As Exception
            '削除できない場合正常に作成し直す
            sb = "CREATE INDEX SCHEDULE_CUSTOMER_ID ON T_SCHEDULE (CUSTOMER_ID ASC);"
            ma.ExecuteNonQuery(sb, True, True)
        End Try
        ' Same probe pattern, applied to the STATUS index.
        Try
            '一旦インデックスを消す
            sb = "DROP INDEX SCHEDULE_STATUS ON T_SCHEDULE"
            ma.ExecuteNonQuery(sb, True, False)
            ma.RollBack()
        Catch ex As Exception
            '削除できない場合正常に作成し直す
            sb = "CREATE INDEX SCHEDULE_STATUS ON T_SCHEDULE (STATUS ASC);"
            ma.ExecuteNonQuery(sb, True, False)
        End Try

        'お客様一覧に登録日を追加
        Try
            ' The REGIST_DATE column is added only when this SELECT fails. A second run therefore
            ' leaves existing registration dates untouched.
            sb = "SELECT REGIST_DATE FROM M_CUSTOMER"
            ma.ExecuteReader(sb)
        Catch ex As Exception
            'お客様一覧に登録日を追加
            sb = "ALTER TABLE M_CUSTOMER ADD COLUMN [REGIST_DATE] DATETIME;"
            ' The ALTER runs before the UPDATE below, which needs the new column.
            ma.ExecuteNonQuery(sb, True, False)

            '作成年月日から登録日を設定する。
            sb = "UPDATE M_CUSTOMER SET [REGIST_DATE] = FORMAT([LST_ADD_DATE], 'yyyy/MM/dd') WHERE LST_ADD_DATE IS NOT NULL"
            ' FORMAT drops the time of day, so REGIST_DATE gets the creation day at midnight. Rows
            ' whose LST_ADD_DATE is NULL keep a NULL REGIST_DATE.
            ma.ExecuteNonQuery(sb, True, False)
        End Try

        'データベースの更新履歴を更新する
        sb = "UPDATE M_INFO SET DATABASE_VERSION = '2.6.0.1';"
        ' The version stamp is written before the Commit below, so both are committed together.
        ma.ExecuteNonQuery(sb, True, False)

        'コミットする
        ma.Commit()
    End Sub

    ''' <summary>
    ''' 2.6.0.2 へのアップデート
    ''' </summary>
    Private Sub updateFor2_6_0_2(dest_name As String)
        ShowCautionMessage()

        Try
            Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor2_6_0_2Sub(ma)
            End Using
        Catch ex As Exception
            Dim msg As String = String.Format(ERROR_MSG, vbNewLine, "2060002")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' DBを更新する
    ''' </summary>
    Private Sub updateFor2_6_0_2Sub(ma As MDBAssist)
        Dim al As New List(Of String)
        Dim sb As String = ""

        '完了日時の更新
        sb = "SELECT * FROM T_SCHEDULE WHERE STATUS = 1"
        ' Only schedules with STATUS = 1 get their FINISH_DATE recalculated. All statements are
        ' built first and executed after the loop.
        ma.ExecuteReader(sb)
        While ma.Read
            '開始日時の設定
            Dim w_start As String = ma("START_DATE", "000000000000")
            Dim w_sdate As String = ""
            ' Strings shorter than 12 characters are skipped, and characters beyond the twelfth
            ' are ignored. The pieces become "yyyy/MM/dd HH:mm:00", with seconds always zero.
            If w_start.Length >= 12 Then
                w_sdate &= w_start.Substring(0, 4) & "/"
                w_sdate &= w_start.Substring(4, 2) & "/"
                w_sdate &= w_start.Substring(6, 2) & " "
                w_sdate &= w_start.Substring(8, 2) & ":"
                w_sdate &= w_start.Substring(10, 2) & ":00"
                ' Impossible values, such as month 13 or minute 75, make IsDate false and leave
                ' that row's FINISH_DATE unchanged.
                If IsDate(w_sdate) Then

                    ' The #...# delimiters form an Access date literal. CDate turns the rebuilt
                    ' text back into a Date so the format pattern can apply, and FINISH_DATE
                    ' becomes the schedule's start time.
                    sb = "UPDATE T_SCHEDULE SET FINISH_DATE = #{0:yyyy/MM/dd HH:mm:00}# WHERE SCHEDULE_ID = " & ma("SCHEDULE_ID", -1)
                    sb = String.Format(sb, CDate(w_sdate))

                    al.Add(sb)
                End If
            End If
        End While

        ' An empty result set produces no statements, but the version is still stamped.
        For Each sd As String In al
            ma.ExecuteNonQuery(sd, True, False)
        Next

        'データベースの更新履歴を更新する
        sb = "UPDATE M_INFO SET DATABASE_VERSION = '2.6.0.2';"
        ma.ExecuteNonQuery(sb, True, False)

        'コミットする
        ma.Commit()
    End Sub

    ''' <summary>
    ''' 2.6.0.3 へのアップデート
    ''' </summary>
    Private Sub updateFor2_6_0_3(dest_name As String)
        ShowCautionMessage()

        Try
            Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor2_6_0_3Sub(ma)
            End Using
        Catch ex As Exception
            Dim msg As String = String.Format(ERROR_MSG, vbNewLine, "2060003")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' DBを更新する
    ''' </summary>
    Private Sub updateFor2_6_0_3Sub(ma As MDBAssist)
        Dim al As New List(Of String)
        Dim sb As String = ""

        'システム項目にリスト出力項目（詳細）を追加する
        Try
            ' The probe succeeds once LIST_ITEM_SFAM exists, so rerunning this step only rewrites
            ' the version.
            sb = "SELECT [LIST_ITEM_SFAM] FROM M_SYSTEM"
            ma.ExecuteReader(sb)
        Catch ex As Exception
            'システム項目にリスト出力項目（詳細）
            sb = "ALTER TABLE M_SYSTEM ADD COLUMN [LIST_ITEM_SFAM] MEMO;"
            ' Added as MEMO with no default, so existing M_SYSTEM rows hold NULL in the new
            ' column.
            ma.ExecuteNonQuery(sb, True, False)
        End Try

        'データベースの更新履歴を更新する
        sb = "UPDATE M_INFO SET DATABASE_VERSION = '2.6.0.3';"
        ma.ExecuteNonQuery(sb, True, False)

        'コミットする
        ma.Commit()
    End Sub

    ''' <summary>2.7.0へ更新する</summary>
    ''' <param name="dest_name">更新先のデータベース</param>
    Private Sub updateFor2_7_0(dest_name As String)
        ShowCautionMessage()

        Try
            ' Same pattern as the 2.5.0 wrapper: the Sub runs inside the exclusive connection, and
            ' this wrapper commits only on success.
            Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor2_7_0Sub(ma)
                ma.Commit()
            End Using
        Catch ex As Exception
            ' Error code for the 2.7.0 step. Cleanup and rethrow follow as in the other wrappers.
            Dim msg As String = String.Format(ERROR_MSG, vbNewLine, "2070000")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            Throw
        End Try
    End Sub

End Module
End Namespace
