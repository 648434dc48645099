' Upgrades an Access database file through schema versions 1.9.0, 1.10.0 and 2.0.0. The 1.9.0 and
' 1.10.0 steps probe for each column or table with a SELECT and, when the probe throws, queue the
' matching ALTER TABLE or CREATE TABLE plus any seed rows. The queued statements then run in order
' through ExecuteNonQuery, and DATABASE_VERSION is stamped. The ...Sub methods never commit;
' updateFor1_10_0 commits after its sub returns. The 2.0.0 step works on files instead: it makes a
' timestamped temp copy, runs dataCopy1To2 against it and the destination, backs up the old file,
' and then replaces the destination with the temp copy.
Option Strict On

Imports Fensavex.Core.Utility

Namespace Old
Partial Public Module ComUpdate


#Region "更新処理"

    ''' <summary>
    ''' Db1_9_0用更新処理
    ''' </summary>
    ''' <param name="ma">ターゲットDb</param>
    ''' <remarks>CustomerIDで更新</remarks>
    Private Sub updateFor1_9_0Sub(ByVal ma As MDBAssist)

        'Sql文
        Dim strSql As String = ""
        '格納用sql文リスト
        Dim sqlList As New List(Of String)
        '格納用Dicリスト
        Dim dicList As New List(Of Dictionary(Of String, Object))


        'TableCreate用フラグ
        Dim tableCreateFlg As Boolean = False

#Region "カラムの追加・テーブル作成"

        'M_CUSTOMER　CUSTOMER_RYAKU2の追加
        Try
            ' A failing SELECT is read as "column absent". Any exception raised here, not only a
            ' missing column, sends control to the Catch and queues the ALTER.
            strSql = "SELECT CUSTOMER_RYAKU2 FROM M_CUSTOMER"

            ma.ExecuteReader(strSql)

        Catch ex As Exception
            ' The ALTER is only queued here. All queued schema changes run together in the loop
            ' further down, after every probe has finished.
            strSql = vbLf & " ALTER TABLE M_CUSTOMER" & vbLf & _
                     " ADD CUSTOMER_RYAKU2 TEXT(30) ;"
            sqlList.Add(strSql)
        End Try

        'M_SYSTEM 記念日用にSPECIAL_ITEM追加
        Try
            strSql = "SELECT SPECIAL_ITEM FROM M_SYSTEM"

            ma.ExecuteReader(strSql)

        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE M_SYSTEM" & vbLf & _
                     " ADD SPECIAL_ITEM MEMO ;"
            sqlList.Add(strSql)
        End Try

        'T_EVENT　LAST_DAYカラム（最後の日付用）の追加
        Try
            ' LAST_DAY and CALL_RANGE are probed separately, so a database that already has one of
            ' them gets only the other added.
            strSql = "SELECT LAST_DAY FROM T_EVENT"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE T_EVENT" & vbLf & _
                     " ADD LAST_DAY INT ;"
            sqlList.Add(strSql)
        End Try

        'T_EVENT　CALL_RANGEカラム（電話予定期間）の追加
        Try
            strSql = "SELECT CALL_RANGE FROM T_EVENT"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE T_EVENT" & vbLf & _
                     " ADD CALL_RANGE INT ;"
            sqlList.Add(strSql)
        End Try

        '既存のイベントに値を入れておく
        strSql = vbLf & " UPDATE T_EVENT SET" & vbLf & _
                 "  LAST_DAY = 0" & vbLf & _
                 " ,CALL_RANGE = -1" & vbLf & _
                 " ;"
        ' This statement is queued on every run, not just when the columns were added, so every
        ' T_EVENT row gets LAST_DAY 0 and CALL_RANGE -1. It sits after both ALTERs in the list, so
        ' the columns exist by the time it runs.
        sqlList.Add(strSql)


        'M_CUSTOMER_SPECIAL テーブルの新設（記念日用）
        Try
            strSql = "SELECT * FROM M_CUSTOMER_SPECIAL"

            ma.ExecuteReader(strSql)

        Catch ex As Exception
            ' CUSTOMER_ID is the only key, which allows one M_CUSTOMER_SPECIAL row per customer;
            ' the copy below inserts exactly one row for each M_CUSTOMER row.
            strSql = vbLf & _
            " CREATE TABLE" & vbLf & _
            "   M_CUSTOMER_SPECIAL" & vbLf & _
            " ( CUSTOMER_ID INT PRIMARY KEY" & vbLf & _
            "  ,SPECIAL_DAY1 DATETIME" & vbLf & _
            "  ,SPECIAL_DAY2 DATETIME" & vbLf & _
            "  ,SPECIAL_DAY3 DATETIME" & vbLf & _
            "  ,SPECIAL_TEXT1 TEXT(50)" & vbLf & _
            "  ,SPECIAL_TEXT2 TEXT(50)" & vbLf & _
            "  ,SPECIAL_TEXT3 TEXT(50)" & vbLf & _
            "  ,SPECIAL_TEXT4 TEXT(50)" & vbLf & _
            "  ,SPECIAL_TEXT5 TEXT(50)" & vbLf & _
            " );" & vbLf & _
            " "
            sqlList.Add(strSql)
        End Try


        'M_CUSTOMER_OFFICIAL テーブル作成(namecardと同じカラム構成）
        'M_CUSTOMER_PERSONAL は削除して統合
        Try
            strSql = "SELECT * FROM M_CUSTOMER_OFFICIAL"

            ma.ExecuteReader(strSql)

        Catch ex As Exception
            ' The key is the pair (CUSTOMER_ID, OFFICIAL_ID). The copy below numbers OFFICIAL_ID
            ' from 1 within each customer, so each pair it produces is distinct.
            strSql = vbLf & _
            " CREATE TABLE" & vbLf & _
            "   M_CUSTOMER_OFFICIAL" & vbLf & _
            " ( CUSTOMER_ID INT" & vbLf & _
            "  ,OFFICIAL_ID INT" & vbLf & _
            "  ,OFFICIAL_NO INT" & vbLf & _
            "  ,OFFICIAL_CODE TEXT(10)" & vbLf & _
            "  ,OFFICIAL_TYPE_ID INT" & vbLf & _
            "  ,OFFICIAL_NAME TEXT(50)" & vbLf & _
            "  ,OFFICIAL_KANA TEXT(50)" & vbLf & _
            "  ,OFFICIAL_TEL  TEXT(15)" & vbLf & _
            "  ,OFFICIAL_MAIL TEXT(100)" & vbLf & _
            "  ,OFFICIAL_COMPANY_NAME TEXT(50)" & vbLf & _
            "  ,OFFICIAL_UNIT TEXT(200)" & vbLf & _
            "  ,OFFICIAL_POST TEXT(200)" & vbLf & _
            "  ,OFFICIAL_MEMO TEXT(200)" & vbLf & _
            "  ,CONSTRAINT PrimaryKey PRIMARY KEY(CUSTOMER_ID, OFFICIAL_ID)" & vbLf & _
            " );" & vbLf & _
            " "
            sqlList.Add(strSql)
        End Try

        ' M_OFFICIAL_TYPE テーブル作成 イベントと同じカラム構成
        ' 連絡先関連項目は4_11_2でM_TEL_ORDER_Types削除
        Try
            strSql = "SELECT * FROM M_OFFICIAL_TYPE"

            ma.ExecuteReader(strSql)

        Catch ex As Exception
            'テーブルがなければテーブル作成用フラグをtrue
            tableCreateFlg = True

            'テーブル作成＆初期値代入
            strSql = vbLf & _
            " CREATE TABLE" & vbLf & _
            "   M_OFFICIAL_TYPE" & vbLf & _
            " ( OFFICIAL_TYPE_ID AUTOINCREMENT PRIMARY KEY" & vbLf & _
            "  ,OFFICIAL_TYPE_CODE TEXT(20)" & vbLf & _
            "  ,OFFICIAL_TYPE_NAME TEXT(50)" & vbLf & _
            "  ,LST_ADD_DATE DATETIME" & vbLf & _
            "  ,LST_UPD_DATE DATETIME" & vbLf & _
            " );" & vbLf & _
            " "
            ' Setting tableCreateFlg is what later allows the staff-to-official copy, so that copy
            ' and these three seed rows happen only in the run that creates M_OFFICIAL_TYPE.
            sqlList.Add(strSql)

            ' OFFICIAL_TYPE_ID is AUTOINCREMENT, so it is omitted and the database assigns it.
            ' Both date columns receive the current time, written as a quoted text literal.
            strSql = " " & vbLf & _
                     " INSERT INTO" & vbLf & _
                     " M_OFFICIAL_TYPE" & vbLf & _
                     " ( OFFICIAL_TYPE_CODE" & vbLf & _
                     "  ,OFFICIAL_TYPE_NAME" & vbLf & _
                     "  ,LST_ADD_DATE" & vbLf & _
                     "  ,LST_UPD_DATE" & vbLf & _
                     " ) VALUES (" & vbLf & _
                     "   '0001'" & vbLf & _
                     "  ,'社員'" & vbLf & _
                     "  ,'" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'" & vbLf & _
                     "  ,'" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'" & vbLf & _
                     " );" & vbLf & _
                     " "
            sqlList.Add(strSql)

            strSql = " " & vbLf & _
                     " INSERT INTO" & vbLf & _
                     " M_OFFICIAL_TYPE" & vbLf & _
                     " ( OFFICIAL_TYPE_CODE" & vbLf & _
                     "  ,OFFICIAL_TYPE_NAME" & vbLf & _
                     "  ,LST_ADD_DATE" & vbLf & _
                     "  ,LST_UPD_DATE" & vbLf & _
                     " ) VALUES (" & vbLf & _
                     "   '0002'" & vbLf & _
                     "  ,'家族'" & vbLf & _
                     "  ,'" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'" & vbLf & _
                     "  ,'" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'" & vbLf & _
                     " );" & vbLf & _
                     " "
            sqlList.Add(strSql)

            strSql = " " & vbLf & _
                     " INSERT INTO" & vbLf & _
                     " M_OFFICIAL_TYPE" & vbLf & _
                     " ( OFFICIAL_TYPE_CODE" & vbLf & _
                     "  ,OFFICIAL_TYPE_NAME" & vbLf & _
                     "  ,LST_ADD_DATE" & vbLf & _
                     "  ,LST_UPD_DATE" & vbLf & _
                     " ) VALUES (" & vbLf & _
                     "   '0003'" & vbLf & _
                     "  ,'その他'" & vbLf & _
                     "  ,'" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'" & vbLf & _
                     "  ,'" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'" & vbLf & _
                     " );" & vbLf & _
                     " "
            sqlList.Add(strSql)
        End Try

        'INSER,UPDATE,DELETEは今回に限りここで実行
        For Each s As String In sqlList
            ' The statements run in the order they were queued: column additions, the T_EVENT
            ' reset, table creations, then seed inserts. Each seed insert therefore follows its
            ' own CREATE.
            ma.ExecuteNonQuery(s, True, False)
        Next
        ' The list is emptied so it can be reused by the later sections.
        sqlList.Clear()
#End Region


#Region "記念日・役職員のデータをコピー"

        ' The LEFT OUTER JOIN keeps customers that have no M_CUSTOMER_OTHER row; their three
        ' SPECIAL_DAY values come back empty and are stored with DBNull.Value given as the
        ' default.
        strSql = "SELECT MC.CUSTOMER_ID, SPECIAL_DAY1, SPECIAL_DAY2, SPECIAL_DAY3 FROM M_CUSTOMER MC" &
            " LEFT OUTER JOIN M_CUSTOMER_OTHER MCO ON MC.CUSTOMER_ID = MCO.CUSTOMER_ID"

        ma.ExecuteReader(strSql)

        ' Every row is read into dicList first. The inserts only start after this loop ends, so
        ' the reader on ma is finished before ma is used to write.
        While ma.Read()

            '項目ループ用に一度ローカル変数に入れる
            Dim customerId As Integer = CInt(ma.Item("CUSTOMER_ID", -1))

            '記念日用値セット
            Dim dic1 As New Dictionary(Of String, Object)
            dic1("CUSTOMER_ID") = customerId
            dic1("SPECIAL_DAY1") = ma("SPECIAL_DAY1", DBNull.Value)
            dic1("SPECIAL_DAY2") = ma("SPECIAL_DAY2", DBNull.Value)
            dic1("SPECIAL_DAY3") = ma("SPECIAL_DAY3", DBNull.Value)
            dicList.Add(dic1)

        End While

        '記念日情報を代入
        For Each d As Dictionary(Of String, Object) In dicList
            ' Each customer gets one insert, carrying the three dates taken from M_CUSTOMER_OTHER.
            ma.InsertData("M_CUSTOMER_SPECIAL", d, True, False)
        Next

        dicList.Clear()

#End Region

#Region "役職員をコピー"
        'M_OFFICIAL_TYPEをつくったら
        If tableCreateFlg Then

            sqlList.Clear()

            '連絡先
            strSql = "SELECT * FROM M_CUSTOMER_OTHER MCO INNER JOIN M_CUSTOMER MC ON MCO.CUSTOMER_ID = MC.CUSTOMER_ID"

            ' This uses an INNER JOIN, so only customers that have both an M_CUSTOMER and an
            ' M_CUSTOMER_OTHER row are considered. SELECT * returns CUSTOMER_ID from both tables,
            ' which is why the ID is read below through the qualified name "MCO.CUSTOMER_ID".
            ma.ExecuteReader(strSql)

            'データが重複する場合の修正用
            While ma.Read()

                '項目ループ用に一度ローカル変数に入れる
                Dim officialNo As Integer = 1
                '3人分のループ
                For i As Integer = 1 To 3

                    '項目ループ用に一度ローカル変数に入れる
                    Dim customerId As Long = CLng(ma.Item("MCO.CUSTOMER_ID", -1))
                    'MAIN連絡先
                    Dim customerType As Integer = CInt(ma.Item("CUSTOMER_TYPE", CustomerTypes.Personal))
                    ' The column name is built from the slot number; for example, i = 2 reads
                    ' STAFF2_NAME, and the same applies to KANA, POST, UNIT and MAIL.
                    Dim officialName As String = CStr(ma.Item("STAFF" & i & "_NAME", ""))
                    Dim officialKana As String = CStr(ma.Item("STAFF" & i & "_KANA", ""))
                    Dim officialPost As String = CStr(ma.Item("STAFF" & i & "_POST", ""))
                    Dim officialUnit As String = CStr(ma.Item("STAFF" & i & "_UNIT", ""))
                    Dim officialMail As String = CStr(ma.Item("STAFF" & i & "_MAIL", ""))

                    ' A slot whose five fields are all empty is skipped without advancing
                    ' officialNo, so numbering has no gaps. Example: STAFF1 empty, STAFF2 and
                    ' STAFF3 filled gives OFFICIAL_ID 1 and 2.
                    If officialName = "" _
                        AndAlso officialKana = "" _
                        AndAlso officialPost = "" _
                        AndAlso officialUnit = "" _
                        AndAlso officialMail = "" Then
                        Continue For

                    End If


                    '連絡先情報を代入
                    Dim dic2 As New Dictionary(Of String, Object)
                    dic2("CUSTOMER_ID") = customerId
                    dic2("OFFICIAL_ID") = officialNo
                    dic2("OFFICIAL_NO") = officialNo
                    ' OFFICIAL_CODE is the same number zero-padded to four digits, so 2 becomes
                    ' "0002".
                    dic2("OFFICIAL_CODE") = officialNo.ToString("0000")
                    ' Copied officials get type ID -1, not the ID of any of the three seeded
                    ' M_OFFICIAL_TYPE rows.
                    dic2("OFFICIAL_TYPE_ID") = -1
                    dic2("OFFICIAL_NAME") = officialName
                    dic2("OFFICIAL_KANA") = officialKana
                    ' No STAFF phone field is read, so the phone is stored as an empty string.
                    dic2("OFFICIAL_TEL") = ""
                    dic2("OFFICIAL_MAIL") = officialMail
                    ' The customer's name becomes the company name only when CUSTOMER_TYPE equals
                    ' Company. A null type falls to the Personal default given above and yields
                    ' "".
                    dic2("OFFICIAL_COMPANY_NAME") = If(customerType = CustomerTypes.Company, ma.Item("CUSTOMER_NAME", ""), "")
                    dic2("OFFICIAL_UNIT") = officialUnit
                    dic2("OFFICIAL_POST") = officialPost
                    dic2("OFFICIAL_MEMO") = ""

                    dicList.Add(dic2)

                    ' The counter advances only after a row is queued, which keeps OFFICIAL_ID and
                    ' OFFICIAL_NO contiguous for each customer.
                    officialNo = officialNo + 1
                Next


            End While


            For Each d As Dictionary(Of String, Object) In dicList
                ' As with the special days, the inserts run only after the reader loop has
                ' finished.
                ma.InsertData("M_CUSTOMER_OFFICIAL", d, True, False)
            Next

            ' dicList is cleared so it is empty again if later code reuses it.
            dicList.Clear()

        End If


#End Region

#Region "記念日のメモ統合"

        ' If the query below returns no rows, all three memos stay "".
        Dim sp1 As String = ""
        Dim sp2 As String = ""
        Dim sp3 As String = ""

        '統合の時にメモが入っていればそちらを優先する
        strSql = "SELECT * FROM M_CUSTOMER MC" &
                " LEFT OUTER JOIN M_CUSTOMER_OTHER MCO ON MC.CUSTOMER_ID = MCO.CUSTOMER_ID ORDER BY MC.LST_UPD_DATE DESC"
        ma.ExecuteReader(strSql)
        ' Only the first row is read. Because of ORDER BY MC.LST_UPD_DATE DESC, that row is the
        ' most recently updated customer, and its three memo texts are the only ones kept.
        If ma.Read() Then
            sp1 = CStr(ma.Item("SPECIAL_DAY1_MEMO", ""))
            sp2 = CStr(ma.Item("SPECIAL_DAY2_MEMO", ""))
            sp3 = CStr(ma.Item("SPECIAL_DAY3_MEMO", ""))
        End If

        Dim values As New Dictionary(Of String, Object)
        ' There are seven line feeds, which produce eight lines: the three memos followed by five
        ' empty lines. For example, "A","B","C" becomes A|B|C|||||. That is the same count as the
        ' SPECIAL_DAY1-3 and SPECIAL_TEXT1-5 columns created above.
        values("SPECIAL_ITEM") = sp1 & vbLf & sp2 & vbLf & sp3 & vbLf & vbLf & vbLf & vbLf & vbLf

        ' UpdateData is called with an empty condition string, and the same call shape is used
        ' again below for LIST_ITEM.
        ma.UpdateData("M_SYSTEM", values, "", True, False)


        'いらない項目を削除
        strSql = "UPDATE M_CUSTOMER_OTHER SET " & _
        "STAFF1_NAME = '', STAFF1_KANA = '', STAFF1_POST = '', STAFF1_UNIT = '', STAFF1_MAIL = '', " & _
        "STAFF2_NAME = '', STAFF2_KANA = '', STAFF2_POST = '', STAFF2_UNIT = '', STAFF2_MAIL = '', " & _
        "STAFF3_NAME = '', STAFF3_KANA = '', STAFF3_POST = '', STAFF3_UNIT = '', STAFF3_MAIL = '';"
        ' The official copy above reads these STAFF columns, so blanking them must come after it.
        ma.ExecuteNonQuery(strSql, True, False)


#End Region

        ' LIST_ITEM is read from M_SYSTEM as a single value and converted with CStr.
        Dim lastStr As String = CStr(ma.ExecuteScalar("LIST_ITEM", "M_SYSTEM", "", "", ""))
        ' Every Staff1 through Staff3 token becomes Official1 through Official3. For example,
        ' "Name,Staff2,Tel" becomes "Name,Official2,Tel".
        lastStr = lastStr.Replace("Staff1", "Official1").Replace("Staff2", "Official2").Replace("Staff3", "Official3")

        values.Clear()

        values("LIST_ITEM") = lastStr

        ' values was cleared first, so only LIST_ITEM is written back here and SPECIAL_ITEM is not
        ' written again.
        ma.UpdateData("M_SYSTEM", values, "", True, False)


        strSql = vbLf & _
                 " UPDATE" & vbLf & _
                 "   M_INFO" & vbLf & _
                 " SET" & vbLf & _
                 "   DATABASE_VERSION = '1.9.0.0'" & vbLf & _
                 " "
        ' The version stamp runs immediately as the last step and is not queued, so it follows
        ' every change above.
        ma.ExecuteNonQuery(strSql, True, False)

        'Commit は呼び出し元で行う
    End Sub

    ''' <summary>
    ''' Db1_10_0用更新処理
    ''' </summary>
    ''' <param name="dest_name">対象DB</param>
    Private Sub updateFor1_10_0(ByVal dest_name As String)

        '注意喚起
        ShowCautionMessage()

        ' The open, the update and the Commit share one Try, so any failure among them ends in the
        ' Catch below.
        Try


            'DBセット
            Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)

                '各バージョンでの更新処理呼出
                updateFor1_10_0Sub(ma)

                ' Commit is reached only if updateFor1_10_0Sub returns normally. An exception
                ' leaves the Using block before this line.
                ma.Commit()

            End Using

        Catch ex As Exception
            ' The code "1100000" is formatted into ERROR_MSG together with a line break. The
            ' destination is then passed to DeleteTemp, and the exception is rethrown so the
            ' caller stops.
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "1100000")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' 1.10.0用更新処理
    ''' </summary>
    ''' <param name="ma">ターゲットDb</param>
    Private Sub updateFor1_10_0Sub(ByVal ma As MDBAssist)

        'Sql文
        Dim strSql As String = ""
        '格納用sql文リスト
        Dim sqlList As New List(Of String)
        '格納用Dicリスト
        Dim dicList As New List(Of Dictionary(Of String, Object))

        '売上パスワードカラム追加
        Try
            ' This probe on M_INFO follows the same pattern as above: a failing SELECT queues the
            ' ALTER.
            strSql = "SELECT SALES_PASSWORD FROM M_INFO"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            strSql = vbLf & " ALTER TABLE M_INFO" & vbLf & _
                     " ADD SALES_PASSWORD TEXT(50);"
            sqlList.Add(strSql)
        End Try


        'M_COMPANY テーブル SELECTでエラーが出たらCREATE
        Try
            strSql = "SELECT * FROM M_COMPANY"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            'テーブル作成＆初期値代入
            strSql = vbLf & _
            " CREATE TABLE" & vbLf & _
            "   M_COMPANY" & vbLf & _
            " ( COMPANY_ID INT PRIMARY KEY" & vbLf & _
            "  ,TAX INT" & vbLf & _
            "  ,TAX_DIGIT INT" & vbLf & _
            "  ,TAX_ROUND INT" & vbLf & _
            "  ,LST_UPD_DATE DATETIME" & vbLf & _
            " );" & vbLf & _
            " "
            sqlList.Add(strSql)
            ' The INSERT has no column list, so its values depend on matching the column order of
            ' the CREATE just above. It is queued only together with that CREATE, so an existing
            ' M_COMPANY table is left untouched.
            strSql = "INSERT INTO M_COMPANY VALUES (1, 5, 0, 1, #2012/09/07#);"
            sqlList.Add(strSql)
        End Try

        'M_TAX テーブル SELECTでエラーが出たらCREATE
        Try
            strSql = "SELECT * FROM M_TAX"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            'テーブル作成＆初期値代入
            strSql = vbLf & _
            " CREATE TABLE" & vbLf & _
            "   M_TAX" & vbLf & _
            " ( TAX_ID INT PRIMARY KEY" & vbLf & _
            "  ,TAX_DATE DATETIME" & vbLf & _
            "  ,TAX_VALUE INT" & vbLf & _
            "  ,LST_ADD_DATE DATETIME" & vbLf & _
            "  ,LST_UPD_DATE DATETIME" & vbLf & _
            " );" & vbLf & _
            " "
            sqlList.Add(strSql)
            ' As with M_COMPANY, this positional insert depends on the column order of the M_TAX
            ' CREATE above it.
            strSql = "INSERT INTO M_TAX VALUES (1, #1997/04/01#, 5, #2012/09/07#, #2012/09/07#);"
            sqlList.Add(strSql)
        End Try

        'M_PRODUCT テーブル SELECTでエラーが出たらCREATE
        Try
            strSql = "SELECT * FROM M_PRODUCT"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            'テーブル作成＆初期値代入
            strSql = vbLf & _
            " CREATE TABLE" & vbLf & _
            "   M_PRODUCT" & vbLf & _
            " ( PRODUCT_ID INT PRIMARY KEY" & vbLf & _
            "  ,PRODUCT_CODE TEXT(30)" & vbLf & _
            "  ,PRODUCT_NAME TEXT(30)" & vbLf & _
            "  ,PRODUCT_KANA TEXT(30)" & vbLf & _
            "  ,PRODUCT_GROUP_ID INT" & vbLf & _
            "  ,PRICE INT" & vbLf & _
            "  ,[MEMO] MEMO" & vbLf & _
            "  ,LST_ADD_DATE DATETIME" & vbLf & _
            "  ,LST_UPD_DATE DATETIME" & vbLf & _
            "  ,ENABLED INT" & vbLf & _
            " );" & vbLf & _
            " "
            sqlList.Add(strSql)
            ' The three sample products carry PRODUCT_GROUP_ID 1, 2 and 3, which match the
            ' GROUP_ID values seeded into M_PRODUCT_GROUP below.
            strSql = "INSERT INTO M_PRODUCT VALUES (1, '0001', 'テスト商品1', 'ﾃｽﾄｼｮｳﾋﾝ1', 1, 105, '', #2012/09/07#, #2012/09/07#, 0);"
            sqlList.Add(strSql)
            strSql = "INSERT INTO M_PRODUCT VALUES (2, '0002', 'テスト商品2', 'ﾃｽﾄｼｮｳﾋﾝ2', 2, 210, '', #2012/09/07#, #2012/09/07#, 0);"
            sqlList.Add(strSql)
            strSql = "INSERT INTO M_PRODUCT VALUES (3, '0003', 'テスト商品3', 'ﾃｽﾄｼｮｳﾋﾝ3', 3, 315, '', #2012/09/07#, #2012/09/07#, 0);"
            sqlList.Add(strSql)
        End Try

        'M_PRODUCT_GROUP テーブル SELECTでエラーが出たらCREATE
        Try
            strSql = "SELECT * FROM M_PRODUCT_GROUP"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            'テーブル作成＆初期値代入
            strSql = vbLf & _
            " CREATE TABLE" & vbLf & _
            "   M_PRODUCT_GROUP" & vbLf & _
            " ( GROUP_ID INT PRIMARY KEY" & vbLf & _
            "  ,GROUP_CODE TEXT(20)" & vbLf & _
            "  ,GROUP_NAME TEXT(20)" & vbLf & _
            "  ,LST_ADD_DATE DATETIME" & vbLf & _
            "  ,LST_UPD_DATE DATETIME" & vbLf & _
            "  ,ENABLED INT" & vbLf & _
            " );" & vbLf & _
            " "
            sqlList.Add(strSql)
            strSql = "INSERT INTO M_PRODUCT_GROUP VALUES (1, '0001', 'グループ1', #2012/09/07#, #2012/09/07#, 0);"
            sqlList.Add(strSql)
            strSql = "INSERT INTO M_PRODUCT_GROUP VALUES (2, '0002', 'グループ2', #2012/09/07#, #2012/09/07#, 0);"
            sqlList.Add(strSql)
            strSql = "INSERT INTO M_PRODUCT_GROUP VALUES (3, '0003', 'グループ3', #2012/09/07#, #2012/09/07#, 0);"
            sqlList.Add(strSql)
        End Try

        'T_SALES テーブル SELECTでエラーが出たらCREATE
        Try
            strSql = "SELECT * FROM T_SALES"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            'テーブル作成
            strSql = vbLf & _
            " CREATE TABLE" & vbLf & _
            "   T_SALES" & vbLf & _
            " ( SALES_ID INT PRIMARY KEY" & vbLf & _
            "  ,SALES_DATE DATETIME" & vbLf & _
            "  ,SUBTOTAL MONEY" & vbLf & _
            "  ,TAX MONEY" & vbLf & _
            "  ,ADJUST MONEY" & vbLf & _
            "  ,TOTAL MONEY" & vbLf & _
            "  ,DETAIL_CNT INT" & vbLf & _
            "  ,CUSTOMER_ID INT" & vbLf & _
            "  ,CUSTOMER_NAME TEXT(30)" & vbLf & _
            "  ,CUSTOMER_TANTOU_NAME TEXT(20)" & vbLf & _
            "  ,TANTOU_ID INT" & vbLf & _
            "  ,[MEMO] MEMO" & vbLf & _
            "  ,LST_ADD_DATE DATETIME" & vbLf & _
            "  ,LST_UPD_DATE DATETIME" & vbLf & _
            " );" & vbLf & _
            " "
            ' T_SALES is created without any seed rows.
            sqlList.Add(strSql)
        End Try

        'T_SALES_DETAIL テーブル SELECTでエラーが出たらCREATE
        Try
            strSql = "SELECT * FROM T_SALES_DETAIL"
            ma.ExecuteReader(strSql)
        Catch ex As Exception
            'テーブル作成
            strSql = vbLf & _
            " CREATE TABLE" & vbLf & _
            "   T_SALES_DETAIL" & vbLf & _
            " ( SALES_ID INT" & vbLf & _
            "  ,PRODUCT_NO INT" & vbLf & _
            "  ,PRODUCT_ID INT" & vbLf & _
            "  ,PRODUCT_NAME TEXT(30)" & vbLf & _
            "  ,PRODUCT_KANA TEXT(30)" & vbLf & _
            "  ,AMOUNT INT" & vbLf & _
            "  ,COST MONEY" & vbLf & _
            "  ,PRICE MONEY" & vbLf & _
            "  ,CONSTRAINT PrimaryKey PRIMARY KEY(SALES_ID, PRODUCT_NO)" & vbLf & _
            " );" & vbLf & _
            " "
            ' T_SALES_DETAIL is keyed by (SALES_ID, PRODUCT_NO), which allows one row per line
            ' number within a sale.
            sqlList.Add(strSql)
        End Try


        strSql = vbLf & _
                 " UPDATE" & vbLf & _
                 "   M_INFO" & vbLf & _
                 " SET" & vbLf & _
                 "   DATABASE_VERSION = '1.10.0.0'" & vbLf & _
                 " "
        ' Unlike the 1.9.0 step, the version stamp here is queued, so it runs last in the same
        ' loop, after all creates and inserts.
        sqlList.Add(strSql)


        'INSER,UPDATE,DELETEは今回に限りここで実行
        For Each s As String In sqlList
            ' The statements run in queued order. Nothing is committed here; the wrapper commits
            ' after this method returns.
            ma.ExecuteNonQuery(s, True, False)
        Next


        'Commitは呼び出し元で行う
    End Sub

#End Region


#Region "メイン処理"

    ''' <summary>
    ''' This wrapper shows the caution message, runs the 2.0 conversion, and on failure reports code
    ''' "2000000", passes the destination to DeleteTemp and rethrows.
    ''' </summary>
    Private Sub updateFor2_0_0(ByVal oldDbName As String, ByVal dest_name As String)

        '注意喚起
        ShowCautionMessage()

        Try

            ' All file handling happens inside updateFor2_0_0Sub, so this Try covers the copy, the
            ' conversion and the final file swap.
            updateFor2_0_0Sub(oldDbName, dest_name)

        Catch ex As Exception
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2000000")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            Throw
        End Try
    End Sub

#End Region

#Region "2.0用変換"

    ''' <summary>
    '''     2.0用変換.</summary>
    Private Sub updateFor2_0_0Sub(ByVal oldDbName As String, ByVal dest_name As String)

        ' The directory and file name of oldDbName determine where the temp file and the backup
        ' are created.
        Dim fiMoto As New IO.FileInfo(oldDbName)
        Dim jfilename As String = ""
        Dim jfilename2 As String = ""

        'バックアップ用Db名作成  old:Name.mdb
        jfilename = fiMoto.DirectoryName & "\old" & "_" & fiMoto.Name

        '一時フォルダ格納用
        jfilename2 = fiMoto.DirectoryName & "\" & DateAndTime.Now.ToString("yyyyMMddHHmmssfff") & ".temp"

        ' yoyaku is the numeric suffix used when building the backup name further down.
        Dim yoyaku As Integer = 1
        ' The temp name includes milliseconds, so sleeping 10 ms and rebuilding gives a new name;
        ' the loop repeats until no file with that name exists. The file named by
        ' MySetting.OldDataBase is then copied there, overwriting nothing.
        While (IO.File.Exists(jfilename2))
            Threading.Thread.Sleep(10)
            jfilename2 = fiMoto.DirectoryName & "\" & DateAndTime.Now.ToString("yyyyMMddHHmmssfff") & ".temp"
        End While

        ' 一時フォルダにコピー
        IO.File.Copy(MySetting.OldDataBase, jfilename2, True)

        'Db処理開始
        Try

            'DBセット
            Using maC As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)

                'Oldデータベースとの対象の顧客ID情報でコピー(CUSTOMER_IDが一致するもの)
                Using maO As New MDBAssist(jfilename2, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)

                    '20_1_2用
                    dataCopy1To2(maC, maO)

                End Using

            End Using

        Catch ex As Exception
            '元に戻す
            If IO.File.Exists(jfilename2) Then IO.File.Delete(jfilename2)
            ' The temp copy is deleted before the exception leaves, so a failed conversion does
            ' not leave a .temp file behind and dest_name has not been replaced yet.
            If ex IsNot Nothing Then
                Throw '処理終了
            Else
                Exit Sub
            End If

        End Try

        ' The backup name starts as old_Name. If that file is taken, the loop tries old1_Name,
        ' then old2_Name, and so on, until it finds a free name.
        While (IO.File.Exists(jfilename))
            jfilename = fiMoto.DirectoryName & "\old" & yoyaku.ToString & "_" & fiMoto.Name
            yoyaku = yoyaku + 1
        End While

        ' The file named by oldDbName is copied to the free backup name before the destination is
        ' replaced.
        fiMoto.CopyTo(jfilename, True)

        ' Both MDBAssist objects have been disposed by this point. The destination file is deleted
        ' and the temp file is renamed into its place, so the copy that dataCopy1To2 worked on
        ' through maO becomes dest_name.
        IO.File.Delete(dest_name)
        IO.File.Move(jfilename2, dest_name)


    End Sub

#End Region

End Module

End Namespace
