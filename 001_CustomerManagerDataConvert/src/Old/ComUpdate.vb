' Brings an older customer-database file up to the current schema: it copies the file to a
' timestamped .temp file in the same folder, runs version-gated upgrade steps against the copy,
' and copies the result back over the original. UpdateDataBase first checks that the file's
' version can be read and that the file can be written, then loads DATABASE_VERSION into
' DataBaseVersion, which every later gate compares against without re-reading. Update1xSub runs
' the 1.x steps plus the 2.0.0 conversion, and Update2xSub runs the 2.x steps; each step opens the
' temp file exclusively, queues its SQL in a list and executes it in order. A failed step shows an
' error code, deletes the temp file and rethrows, so the original is not overwritten. Separate
' helpers gather window-open counters and table row counts into a string dictionary.
Imports Fensavex.Db

Namespace Old
Partial Public Module ComUpdate

    ''' <summary>
    ''' {0} appears twice and receives a line break each time, giving a blank line; {1} is the step
    ''' code, so "1030000" ends the message with E1030000.
    ''' </summary>
    Private Const ERROR_MSG As String = "データベースの更新に失敗しました。{0}{0}エラーコード：E{1}"
    ''' <summary>
    ''' Request method, text encoding and content type of a form-encoded HTTP post.
    ''' </summary>
    Private Const METHOD As String = "POST"
    Private Const ENCODE As String = "Shift-JIS"
    Private Const CONTENT_TYPE As String = "application/x-www-form-urlencoded"
    Private Const TITLE As String = "更新処理"

    Private _downloadUrl As String = ""
    ''' <summary>
    ''' Cleared at the end of a successful UpdateDataBase run.
    ''' </summary>
    Private shownCautionMessage As Boolean = False

    'ダウンロード用URL
    Public ReadOnly Property DownLoadUrl() As String
        Get
            Return _downloadUrl
        End Get
    End Property

    ''' <summary>
    ''' Set once by UpdateDataBase and then read by both chains and every step gate; the steps do
    ''' not change it, so all gates in one call compare against the version read at the start.
    ''' </summary>
    Public DataBaseVersion As System.Version = Nothing
    ''' <summary>
    ''' Update2xSub runs whenever the stored version is below this, and UpdateDataBase ends the
    ''' process when the stored version is above it.
    ''' </summary>
    Public ReadOnly ApplicationVersion As New Version(9, 9, 9, 9)

    '更新に時間がかかる可能性があるとき
    Private Sub ShowCautionMessage()
    End Sub

    ''' <summary>
    ''' データベースファイルを更新します
    ''' </summary>
    ''' <param name="databasePath">古いバージョンのデータベースファイル</param>
    ''' <returns>更新できない場合エラーメッセージ　更新できる場合NULL</returns>
    ''' <remarks></remarks>
    Public Function UpdateDataBase(ByVal databasePath As String) As String
        Dim msg As String = ""
        Dim ret As Boolean = False
        ' The check fails before anything is copied or changed, and its message is returned as the
        ' result instead of throwing.
        ret = CheckDataBaseNormalization(databasePath, msg)
        If ret = False Then
            Return msg
        End If

        ' This connection is opened with the exclusive mode and is only used to read M_INFO.
        Using ma = New MDBAssist(MDBAssist.OpenMode.ShareExclusive)
            Dim dbVersion As String = ma.ExecuteScalar("DATABASE_VERSION", "M_INFO", "", "", "1.0.0.0")
            Dim dlType As String = ma.ExecuteScalar("DL_TYPE", "M_INFO", "", "", 1)
            Try
                DataBaseVersion = New Version(dbVersion)
            Catch
                DataBaseVersion = New Version("1.0.0.0")
            End Try
        End Using

        If DataBaseVersion < New Version(2, 0, 0, 0) Then
            Update1xSub(databasePath)
        End If

        Update2xSub(databasePath)

        ' This compares the version read before the upgrade; End terminates the whole process at
        ' once, without returning to the caller.
        If ApplicationVersion < DataBaseVersion Then
            '新しいデータベースをさらに古いバージョンのシステムで使う場合終了する
            End
        End If

        shownCautionMessage = False
        ' Nothing means success. Exceptions rethrown by upgrade steps are not caught here and
        ' reach the caller instead of becoming a message.
        Return Nothing


    End Function

    ''' <summary>
    ''' Returns True only when both probes pass; msg is written only on failure. The first probe
    ''' opens the file at path exclusively and parses DATABASE_VERSION. A value read back as Nothing
    ''' makes New Version throw, so an empty version is reported the same way as a damaged file.
    ''' </summary>
    Public Function CheckDataBaseNormalization(ByVal path As String, ByRef msg As String) As Boolean
        Try
            Using ma = New MDBAssist(path, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                Dim db_version As String = ma.ExecuteScalar("DATABASE_VERSION", "M_INFO", "", "", Nothing)
                Dim ver = New Version(db_version)
            End Using
        Catch ex As Exception
            msg = "データベースのバージョン情報が読み取れません。" + vbLf + vbLf
            msg += "・データベースが破損している可能性があります。" + vbLf
            msg += "・ファイル共有をしている場合は、" + vbLf
            msg += "　権限が正しく設定されていない可能性があります。" + vbLf
            msg += vbLf
            msg += "アプリケーションやOSの再起動をしても" + vbLf
            msg += "同様のメッセージが表示される場合は" + vbLf
            msg += "バックアップファイルをデータファイルに上書きして" + vbLf
            msg += "アプリケーションを再起動してください。"
            Return False
        End Try

        Try
            ' The second probe checks write access by writing SYSTEM_ID = 1 to M_SYSTEM and
            ' committing. A read-only file or folder, or missing rights, surfaces here as an
            ' exception.
            Dim d = New Dictionary(Of String, Object)
            d("SYSTEM_ID") = 1
            Using ma = New MDBAssist(path, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                ma.UpdateData("M_SYSTEM", d, "", True, False)
                ma.Commit()
            End Using
        Catch ex As Exception
            msg = "データベースファイルへのアクセスに失敗しました。" + vbLf
            msg += "データベースファイルやフォルダが読み取り専用になっている、" + vbLf
            msg += "もしくはユーザーの権限が正しく設定されていない可能性があります。"
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Works entirely on a copy, so the original file changes only at the final File.Copy.
    ''' </summary>
    Private Sub Update1xSub(ByVal oldDbPath As String)
        If New Version(1, 10, 0, 0) < DataBaseVersion Then
            Exit Sub
        End If

        Dim fi = New IO.FileInfo(oldDbPath)
        ' The temp name is the current time to the millisecond plus .temp. The loop sleeps 10 ms
        ' and rebuilds the name until no file has it, so a second upgrade in the same folder gets
        ' a different copy.
        Dim dest_name As String = fi.DirectoryName + "\" + Now.ToString("yyyyMMddHHmmssfff") + ".temp"
        '以下は同時に複数のデータベースファイルに接続がある場合のみ配慮が必要
        While IO.File.Exists(dest_name)
            System.Threading.Thread.Sleep(10)
            dest_name = fi.DirectoryName + "\" + Now.ToString("yyyyMMddHHmmssfff") + ".temp"
        End While

        ' CopyTo without overwrite throws if a file with that name appeared after the check.
        fi.CopyTo(dest_name)


        Using ma = New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
            'バージョンの古いものから評価する
            If DataBaseVersion < New Version("1.0.1.0") Then
                updateFor1_0_1(dest_name)
            End If
            If DataBaseVersion < New Version("1.3.0.0") Then
                updateFor1_3_0(dest_name)
            End If
            If DataBaseVersion < New Version("1.4.0.0") Then
                updateFor1_4_0(dest_name)
            End If
            If DataBaseVersion < New Version("1.4.2.0") Then
                updateFor1_4_2(dest_name)
            End If
            If DataBaseVersion < New Version("1.5.0.0") Then
                updateFor1_5_0(dest_name)
            End If
            If DataBaseVersion < New Version("1.5.1.0") Then
                updateFor1_5_1(dest_name)
            End If
            If DataBaseVersion < New Version("1.5.4.0") Then
                updateFor1_5_4(dest_name)
            End If
            If DataBaseVersion < New Version("1.6.0.0") Then
                updateFor1_6_0(dest_name)
            End If
            If DataBaseVersion < New Version("1.6.1.0") Then
                updateFor1_6_1(dest_name)
            End If
            If DataBaseVersion < New Version("1.8.0.0") Then
                updateFor1_8_0(dest_name)
            End If
            If DataBaseVersion < New Version("1.9.0.0") Then
                updateFor1_9_0(dest_name)
            End If
            If DataBaseVersion < New Version("1.10.0.0") Then
                updateFor1_10_0(dest_name)
            End If
            ' Runs without a gate and is the only step that also receives the original path.
            updateFor2_0_0(oldDbPath, dest_name)
        End Using

        ' Reached only if every step succeeded; a rethrown step exception skips this copy, leaving
        ' the original unchanged.
        IO.File.Copy(dest_name, fi.FullName, True)
        DeleteTemp(dest_name)
    End Sub

    Private Sub Update2xSub(ByVal oldDbPath As String)
        ' Every stored version below ApplicationVersion runs this chain, including one just
        ' converted by Update1xSub.
        If ApplicationVersion <= DataBaseVersion Then
            Exit Sub
        End If

        Dim fi = New IO.FileInfo(oldDbPath)
        Dim dest_name As String = fi.DirectoryName + "\" + Now.ToString("yyyyMMddHHmmssfff") + ".temp"
        '以下は同時に複数のデータベースファイルに接続がある場合のみ配慮が必要
        While IO.File.Exists(dest_name)
            System.Threading.Thread.Sleep(10)
            dest_name = fi.DirectoryName + "\" + Now.ToString("yyyyMMddHHmmssfff") + ".temp"
        End While

        fi.CopyTo(dest_name)

        Using ma = New MDBAssist(MDBAssist.OpenMode.ShareExclusive)
            ' Rewrites each SYSTEM_ID with its own value. The data stays the same, but a write is
            ' issued on ma before the steps, and ma.Commit below completes it.
            ma.ExecuteNonQuery("UPDATE M_SYSTEM SET SYSTEM_ID = SYSTEM_ID", True, False)
            'バージョンの古いものから評価する
            If DataBaseVersion < New System.Version("2.0.2.0") Then
                updateFor2_0_2(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.1.0.0") Then
                updateFor2_1_0(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.1.1.0") Then
                updateFor2_1_1(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.1.2.0") Then
                updateFor2_1_2(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.1.3.0") Then
                updateFor2_1_3(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.1.4.0") Then
                updateFor2_1_4(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.1.5.0") Then
                updateFor2_1_5(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.1.6.0") Then
                updateFor2_1_6(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.1.7.0") Then
                updateFor2_1_7(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.2.0.0") Then
                updateFor2_2_0(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.3.0.0") Then
                updateFor2_3_0(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.3.1.0") Then
                updateFor2_3_1(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.4.0.0") Then
                updateFor2_4_0(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.5.0.0") Then
                updateFor2_5_0(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.6.0.0") Then
                updateFor2_6_0(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.6.0.1") Then
                updateFor2_6_0_1(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.6.0.2") Then
                updateFor2_6_0_2(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.6.0.3") Then
                updateFor2_6_0_3(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.7.0.0") Then
                updateFor2_7_0(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.7.0.1") Then
                updateFor2_7_0_1(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.7.0.2") Then
                updateFor2_7_0_2(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.7.0.3") Then
                updateFor2_7_0_3(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.7.0.4") Then
                updateFor2_7_0_4(dest_name)
            End If
            If DataBaseVersion < New System.Version("2.7.0.5") Then
                updateFor2_7_0_5(dest_name)
            End If

            ma.Commit()
        End Using

        ' Written back only after ma committed and every step returned normally.
        IO.File.Copy(dest_name, fi.FullName, True)
        DeleteTemp(dest_name)
    End Sub


    ''' <summary>
    ''' Adds one entry per T_OPEN_COUNTER row, keyed by W plus WINDOW_TYPE. For example, WINDOW_TYPE
    ''' 3 with OPEN_COUNT 42 gives data("W3") = "42". The M_CUSTOMER row count goes under reg_count.
    ''' Existing keys are overwritten, not duplicated.
    ''' </summary>
    Private Sub GetOpenCountToPostData(ByVal data As Dictionary(Of String, String))
        Dim sql As String

        sql = "SELECT * FROM T_OPEN_COUNTER ORDER BY WINDOW_TYPE ASC"
        Using md = New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
            md.ExecuteReader(sql)

            While md.Read()
                Dim key As String = "W" + md.Item("WINDOW_TYPE", 0).ToString()
                data(key) = md.Item("OPEN_COUNT", 0)
            End While

            Dim regCount As Integer = md.ExecuteScalar("COUNT(*)", "M_CUSTOMER", "", "", 0)
            data("reg_count") = CStr(regCount)
        End Using
    End Sub

    ''' <summary>
    ''' Same counters and reg_count, plus row counts of T_MITSUMORI, T_ORDER and T_SALES;
    ''' products_count counts only M_PRODUCT rows where ENABLED = 1.
    ''' </summary>
    Private Sub GetOpenCountToPostDataForSales(ByVal data As Dictionary(Of String, String))

        Using md = New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
            Dim sql As String
            sql = "SELECT * FROM T_OPEN_COUNTER ORDER BY WINDOW_TYPE ASC"
            md.ExecuteReader(sql)

            While md.Read()
                Dim key As String = "W" + md.Item("WINDOW_TYPE", 0).ToString()
                data(key) = md.Item("OPEN_COUNT", 0)
            End While

            Dim regCount As Integer = md.ExecuteScalar("COUNT(*)", "M_CUSTOMER", "", "", 0)
            Dim mitsumoriCount As Integer = md.ExecuteScalar("COUNT(*)", "T_MITSUMORI", "", "", 0)
            Dim orderCount As Integer = md.ExecuteScalar("COUNT(*)", "T_ORDER", "", "", 0)
            Dim salesCount As Integer = md.ExecuteScalar("COUNT(*)", "T_SALES", "", "", 0)
            Dim productsCount As Integer = md.ExecuteScalar("COUNT(*)", "M_PRODUCT", "ENABLED = 1", "", 0)
            data("reg_count") = CStr(regCount)
            data("mitsumori_count") = CStr(mitsumoriCount)
            data("order_count") = CStr(orderCount)
            data("sales_count") = CStr(salesCount)
            data("products_count") = CStr(productsCount)
        End Using
    End Sub
    ''' <summary>
    ''' Same counters and reg_count, plus row counts of T_MITSUMORI, T_PROJECT, T_PROJECT_DETAIL and
    ''' T_PROJECT_COMMENT; products_count counts only enabled M_PRODUCT rows.
    ''' </summary>
    Private Sub GetOpenCountToPostDataForSFAM(ByVal data As Dictionary(Of String, String))

        Using md = New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
            Dim sql As String
            sql = "SELECT * FROM T_OPEN_COUNTER ORDER BY WINDOW_TYPE ASC"
            md.ExecuteReader(sql)

            While md.Read()
                Dim key As String = "W" + md.Item("WINDOW_TYPE", 0).ToString()
                data(key) = md.Item("OPEN_COUNT", 0)
            End While

            Dim regCount As Integer = md.ExecuteScalar("COUNT(*)", "M_CUSTOMER", "", "", 0)
            Dim mitsumoriCount As Integer = md.ExecuteScalar("COUNT(*)", "T_MITSUMORI", "", "", 0)
            Dim projectCount As Integer = md.ExecuteScalar("COUNT(*)", "T_PROJECT", "", "", 0)
            Dim projectDetailCount As Integer = md.ExecuteScalar("COUNT(*)", "T_PROJECT_DETAIL", "", "", 0)
            Dim projectCommentCount As Integer = md.ExecuteScalar("COUNT(*)", "T_PROJECT_COMMENT", "", "", 0)
            Dim productsCount As Integer = md.ExecuteScalar("COUNT(*)", "M_PRODUCT", "ENABLED = 1", "", 0)
            data("reg_count") = CStr(regCount)
            data("mitsumori_count") = CStr(mitsumoriCount)
            data("project_count") = CStr(projectCount)
            data("project_detail_count") = CStr(projectDetailCount)
            data("project_comment_count") = CStr(projectCommentCount)
            data("products_count") = CStr(productsCount)
        End Using
    End Sub

    ''' <summary>
    ''' Makes a SQL string literal by doubling each single quote and wrapping the text in quotes:
    ''' O'Neil becomes 'O''Neil' and an empty string becomes ''. A Nothing argument throws at
    ''' Contains.
    ''' </summary>
    Private Function ToVarchar(ByVal str As String) As String
        If str.Contains("'") Then
            str = str.Replace("'", "''")
        End If
        str = "'" + str + "'"
        Return str
    End Function
    ''' <summary>
    ''' Swallows any delete failure, so cleanup inside an error path cannot replace the original
    ''' exception.
    ''' </summary>
    Private Sub DeleteTemp(ByVal name As String)
        Try
            IO.File.Delete(name)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Probes for the column by selecting it. Any failure of that SELECT, not only a missing
    ''' column, queues an ALTER in lst rather than running it, so the caller decides when to
    ''' execute. For table M_X, field MEMO2 and type TEXT(200), it queues " ALTER TABLE M_X ADD
    ''' COLUMN [MEMO2] TEXT(200);".
    ''' </summary>
    Private Sub AlterTableAddColumn(ByVal ma As MDBAssist, ByVal table_name As String, ByVal field_name As String, ByVal type_name As String, ByVal lst As List(Of String))
        Dim sql As String = ""

        Try
            sql = "SELECT [" + field_name + "] FROM " + table_name
            ma.ExecuteReader(sql)
        Catch
            sql = " ALTER TABLE " + table_name + " ADD COLUMN [" + field_name + "] " + type_name + ";"
            lst.Add(sql)
        End Try

    End Sub


    ''' <summary>
    ''' Each step wrapper follows this shape: open the temp file exclusively, run the Sub, commit.
    ''' On failure it shows the step's code, deletes the temp file and rethrows, which also aborts
    ''' the chain and the copy back.
    ''' </summary>
    Private Sub updateFor1_0_1(ByVal dest_name As String)

        ShowCautionMessage()

        Try
            Using ma = New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor1_0_1Sub(ma)
                ma.Commit()
            End Using
        Catch ex As Exception
            Dim msg As String
            ' 1000100 is this step's code, shown after the E prefix in ERROR_MSG.
            msg = String.Format(ERROR_MSG, vbCrLf, "1000100")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Statements are queued first and run afterwards in list order. M_INFO must be created before
    ''' the INSERT at the end can fill it.
    ''' </summary>
    Private Sub updateFor1_0_1Sub(ByVal ma As MDBAssist)
        Dim sql As String = ""
        Dim lstSql As New List(Of String)

        sql = "
 CREATE TABLE
   M_INFO
 ( INFO_ID AUTOINCREMENT PRIMARY KEY
  ,DATABASE_VERSION TEXT (25)
  ,SERIAL_CODE TEXT (255)
  ,DL_TYPE INTEGER
  ,DL_URL MEMO
  ,AUTO_VER_CHECK INTEGER
  ,SETTING1 INTEGER
  ,SETTING2 INTEGER
  ,SETTING3 INTEGER
  ,SETTING4 INTEGER
  ,SETTING5 INTEGER
  ,FIELD1 TEXT (200)
  ,FIELD2 TEXT (200)
  ,FIELD3 TEXT (200)
  ,FIELD4 TEXT (200)
  ,FIELD5 TEXT (200)
 );
 "
        lstSql.Add(sql)

        sql = "
 CREATE TABLE
   T_SCHEDULE
 ( SCHEDULE_ID AUTOINCREMENT PRIMARY KEY
  ,START_DATE TEXT (12)
  ,CUSTOMER_ID INTEGER
  ,CUSTOMER_NAME TEXT (200)
  ,PLACE TEXT (255)
  ,DETAIL MEMO
  ,STATUS INTEGER
  ,FIELD1 TEXT (200)
  ,FIELD2 TEXT (200)
  ,FIELD3 TEXT (200)
  ,FIELD4 TEXT (200)
  ,FIELD5 TEXT (200)
  ,LST_ADD_DATE DATETIME
  ,LST_UPD_DATE DATETIME
 );"
        lstSql.Add(sql)

        Dim arr As New List(Of String)
        arr.Add("M_SYSTEM")
        arr.Add("M_JOB")
        arr.Add("M_GROUP")
        arr.Add("M_CUSTOMER")
        arr.Add("M_CUSTOMER_DETAIL")
        arr.Add("T_CONTACT")

        ' Six tables times FIELD1 to FIELD5 queues 30 ALTER statements, each adding a TEXT(200)
        ' column.
        For Each item In arr
            For cnt As Integer = 1 To 5
                sql = String.Format("ALTER TABLE {0} ADD FIELD{1} TEXT (200);", item, cnt)
                lstSql.Add(sql)
            Next
        Next

        sql = "
 INSERT INTO
   M_INFO
 ( DATABASE_VERSION
  ,SERIAL_CODE
  ,DL_TYPE
  ,DL_URL
 ) VALUES (
   '1.0.1.0'
  ,''
  ,1
  ,'http://www.vector.co.jp/soft/winnt/business/se492094.html'
 );
 "
        lstSql.Add(sql)

        ' An exception stops the loop partway. Commit in the wrapper is then skipped, and the temp
        ' file is deleted.
        For Each item In lstSql
            ma.ExecuteNonQuery(item, True, False)
        Next

    End Sub

    Private Sub updateFor1_3_0(ByVal dest_name As String)
        ShowCautionMessage()

        Try
            Using ma As MDBAssist = New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor1_3_0Sub(ma)
                ma.Commit()
            End Using
        Catch ex As Exception
            Dim msg As String
            msg = String.Format(ERROR_MSG, vbCrLf, "1030000")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Order matters: the new tables and columns are queued before the UPDATE and INSERT statements
    ''' that fill them, and the version stamp comes last.
    ''' </summary>
    Private Sub updateFor1_3_0Sub(ByVal ma As MDBAssist)
        Dim sql As String = ""
        Dim lstSql As New List(Of String)


        sql = "
 CREATE TABLE
   M_TANTOU
 ( TANTOU_ID AUTOINCREMENT PRIMARY KEY
  ,TANTOU_CODE TEXT (15)
  ,TANTOU_NAME TEXT (50)
  ,TANTOU_KANA TEXT (100)
  ,LST_ADD_DATE DATETIME
  ,LST_UPD_DATE DATETIME
  ,FIELD1 TEXT (200)
  ,FIELD2 TEXT (200)
  ,FIELD3 TEXT (200)
  ,FIELD4 TEXT (200)
  ,FIELD5 TEXT (200)
 );
 "
        lstSql.Add(sql)


        sql = "
 CREATE TABLE
   T_OPEN_COUNTER
 ( WINDOW_TYPE INT PRIMARY KEY
  ,OPEN_COUNT INT
  ,LST_ADD_DATE DATETIME
  ,LST_UPD_DATE DATETIME
 );
 "
        lstSql.Add(sql)

        sql = "
 CREATE TABLE
   T_ALERM
 ( ALERM_ID AUTOINCREMENT PRIMARY KEY
  ,CUSTOMER_ID INT
  ,ALERM_NO SMALLINT
  ,ENABLED SMALLINT
  ,START_DATE TEXT(8)
  ,END_DATE TEXT(8)
  ,DETAIL MEMO
  ,REPEAT_YEAR SMALLINT
  ,REPEAT_MMDD TEXT(60)
  ,LST_ADD_DATE DATETIME
  ,LST_UPD_DATE DATETIME
  ,FIELD1 TEXT(200)
  ,FIELD2 TEXT(200)
  ,FIELD3 TEXT(200)
  ,FIELD4 TEXT(200)
  ,FIELD5 TEXT(200)
 );
 "
        lstSql.Add(sql)

        sql = "
 CREATE TABLE
   T_ALERM_DAY
 ( ALERM_ID INT
  ,SDATE TEXT(8)
  ,DETAIL TEXT(50)
  ,STATUS SMALLINT
  ,LST_ADD_DATE DATETIME
  ,LST_UPD_DATE DATETIME
  ,FIELD1 TEXT(200)
  ,FIELD2 TEXT(200)
  ,FIELD3 TEXT(200)
  ,FIELD4 TEXT(200)
  ,FIELD5 TEXT(200)
 );
 "
        lstSql.Add(sql)


        sql = "
 ALTER TABLE M_JOB
 ADD JOB_CODE TEXT(15);"
        lstSql.Add(sql)


        sql = "
 ALTER TABLE M_GROUP
 ADD GROUP_CODE TEXT(15);"
        lstSql.Add(sql)

        sql = "
 ALTER TABLE M_CUSTOMER
 ADD CUSTOMER_CODE TEXT(15);"
        lstSql.Add(sql)

        sql = "
 ALTER TABLE M_CUSTOMER
 ADD FAX TEXT(15);"
        lstSql.Add(sql)

        sql = "
 ALTER TABLE M_CUSTOMER
 ADD CUSTOMER_RYAKU TEXT(30);"
        lstSql.Add(sql)

        sql = "
 ALTER TABLE M_INFO
 ADD DOUBLE_CLICK_TO_CONTACT INT;"
        lstSql.Add(sql)

        sql = "
 ALTER TABLE T_CONTACT
 ADD LIMIT_DATE TEXT(8);"
        lstSql.Add(sql)

        sql = "
 ALTER TABLE T_CONTACT
 ADD STATUS INT;"
        lstSql.Add(sql)

        sql = "
 ALTER TABLE T_CONTACT
 ADD TANTOU_ID INT;"
        lstSql.Add(sql)

        sql = "
 ALTER TABLE T_CONTACT
 ADD TANTOU_NAME TEXT(50);"
        lstSql.Add(sql)

        sql = "
 ALTER TABLE T_CONTACT
 ADD EDIT_DATE TEXT(14);"
        lstSql.Add(sql)

        ' Gives existing rows a code equal to their ID, so a row with JOB_ID 12 gets JOB_CODE 12.
        ' The same is done for groups and customers.
        sql = "
 UPDATE 
   M_JOB
 SET
   JOB_CODE = JOB_ID
 "
        lstSql.Add(sql)

        sql = "
 UPDATE 
   M_GROUP
 SET
   GROUP_CODE = GROUP_ID
 "
        lstSql.Add(sql)

        sql = "
 UPDATE 
   M_CUSTOMER
 SET
   CUSTOMER_CODE = CUSTOMER_ID
 "
        lstSql.Add(sql)

        sql = "
 UPDATE 
   M_INFO
 SET
   DOUBLE_CLICK_TO_CONTACT = 0
 "
        lstSql.Add(sql)

        ' Existing contacts get TANTOU_ID -1, an empty name and limit date, and STATUS 1.
        sql = "
 UPDATE 
   T_CONTACT
 SET
   TANTOU_ID = -1
  ,TANTOU_NAME = ''
  ,STATUS = 1
  ,LIMIT_DATE = ''
 "
        lstSql.Add(sql)

        ' {0} is filled per row by String.Format. The date text is inserted once while this string
        ' is built, in the form #yyyy/MM/dd#, so all rows share the same dates.
        sql = "
 INSERT INTO
   T_OPEN_COUNTER
 ( WINDOW_TYPE
  ,OPEN_COUNT
  ,LST_ADD_DATE
  ,LST_UPD_DATE
 ) VALUES (
   {0}
  ,0
  ," + Now.ToString("#yyyy/MM/dd#") + "
  ," + Now.ToString("#yyyy/MM/dd#") + "
 );
 "

        ' Creates counter rows for WINDOW_TYPE 1 through 8, each starting at 0. For example, cnt 3
        ' yields VALUES (3, 0, ...).
        For cnt As Integer = 1 To 8
            Dim v_sql As String
            v_sql = String.Format(sql, cnt)
            lstSql.Add(v_sql)
        Next

        ' The version is stamped in the same batch, so it changes only if every earlier statement
        ' succeeded.
        sql = "
 UPDATE
   M_INFO
 SET
   DATABASE_VERSION = '1.3.0.0'
 "
        lstSql.Add(sql)

        ' Runs the queued statements in order on the caller's connection; the wrapper commits them
        ' afterwards.
        For Each item In lstSql
            ma.ExecuteNonQuery(item, True, False)
        Next


    End Sub

    ''' <summary>
    ''' Same wrapper shape as updateFor1_0_1.
    ''' </summary>
    Private Sub updateFor1_4_0(ByVal dest_name As String)
        ShowCautionMessage()

        Try
            Using ma As MDBAssist = New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                updateFor1_4_0Sub(ma)
                ma.Commit()
            End Using
        Catch ex As Exception
            Dim msg As String
            ' 1040000 identifies this step in the message shown on failure.
            msg = String.Format(ERROR_MSG, vbCrLf, "1040000")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            Throw
        End Try

    End Sub


End Module
End Namespace
