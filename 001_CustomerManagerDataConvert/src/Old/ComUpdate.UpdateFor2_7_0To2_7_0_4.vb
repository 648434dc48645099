' Migrates a customer database through the 2.7.0.x schema versions, one step at a time. Each step
' has a worker that takes an open MDBAssist connection, and most steps also have an outer routine
' that opens the file exclusively, runs the worker, commits, and reports failures. A worker probes
' for a column with a SELECT and, depending on whether that probe throws, queues ALTER, INSERT or
' UPDATE statements in a list. It then runs the list in order and finally stamps
' M_INFO.DATABASE_VERSION. The largest step moves sales-contact, delivery and billing details out
' of M_CUSTOMER_SALES into new M_CUSTOMER_OFFICIAL rows before dropping the old columns. Because
' every write is queued, all reads see the database as it was before the step, so new ids and
' codes are tracked in local counters.
Option Strict On

Imports System.Data.SQLite
Imports Fensavex.Db

Namespace Old
    Partial Public Module ComUpdate


        '=======================================================================
        ' データベース構造の更新
        '=======================================================================
        #Region "データベース構造の更新 ver. 2.7.0.0"
        '------------------------------------------------------------
        ' 更新処理 ver. 2.7.0.0
        '------------------------------------------------------------
        Private Sub updateFor2_7_0Sub(ByVal ma As MDBAssist)
            ' sql is reused as scratch for every statement, while sqls holds the queued writes;
            ' these run only at the end, in the order they are added here.
            Dim sql As String = ""
            Dim sqls As New List(Of String)
            ' Each inner list holds one customer's 16 string fields. Index 0 is the id, 1 the
            ' sales contact, 2 to 8 the delivery fields and 9 to 15 the billing fields, all
            ' captured before any source column is dropped.
            Dim customers As New List(Of List(Of String))

            '------------------------------------------------------------
            ' 窓口(M_CUSTOMER_OFFICIAL)の住所項目の追加
            '------------------------------------------------------------
            Try
                '-妥当性確認-
                sql = "SELECT [OFFICIAL_ZIPCODE] FROM M_CUSTOMER_OFFICIAL"
                ' If the new address column can be selected, this part has already run and nothing
                ' is queued. A SELECT that throws is taken to mean the four columns are missing.
                ma.ExecuteReader(sql)
            Catch
                '-新しい構造を追加-
                sql = "ALTER TABLE M_CUSTOMER_OFFICIAL ADD COLUMN [OFFICIAL_ZIPCODE] TEXT(10);" : sqls.Add(sql)
                ' These ADD COLUMN statements are queued ahead of every INSERT below, and those
                ' INSERTs name the new OFFICIAL_* address columns, so the order in sqls must keep
                ' them first.
                sql = "ALTER TABLE M_CUSTOMER_OFFICIAL ADD COLUMN [OFFICIAL_PREF] INT;" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_OFFICIAL ADD COLUMN [OFFICIAL_ADDRESS1] TEXT(100);" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_OFFICIAL ADD COLUMN [OFFICIAL_ADDRESS2] TEXT(100);" : sqls.Add(sql)
            End Try

            ' Type ids for the two new contact kinds, shared by all customers. -1 means not yet
            ' looked up; once found or created, the id is cached so every customer reuses it.
            Dim nouhin_type_id As Integer = -1
            Dim seikyu_type_id As Integer = -1
            ' Highest existing type id, read once. A newly created type takes this plus one, and
            ' the counter is then bumped locally because the queued INSERT is not yet in the
            ' table.
            Dim max_official_type_id As Long = CLng(ma.ExecuteScalar("OFFICIAL_TYPE_ID", "M_OFFICIAL_TYPE", "", "OFFICIAL_TYPE_ID DESC", 0))
            ' Ordered through VAL so codes compare numerically, which makes "10" the maximum
            ' rather than "9".
            Dim max_off_type_code As String = CStr(ma.ExecuteScalar("OFFICIAL_TYPE_CODE", "M_OFFICIAL_TYPE", "", "VAL(OFFICIAL_TYPE_CODE) DESC", ""))
            Dim oft_code_len As Integer
            ' Works out the next free code at the old width. "0009" has length 4, 9+1 gives "10",
            ' and padding makes "0010". "99" becomes "100" because PadLeft never truncates. An
            ' empty or non-numeric result starts the sequence at "0001".
            If IsNumeric(max_off_type_code) Then
                oft_code_len = max_off_type_code.Length
                max_off_type_code = CStr(CLng(max_off_type_code) + 1).PadLeft(oft_code_len, "0"c)
            Else
                max_off_type_code = "0001"
            End If

            '◆export:顧客データ(請求書情報)を取得
            '-SQL発行-
            sql = "SELECT * FROM M_CUSTOMER_SALES " & _
                     "WHERE ((SALES_TANTOU <> '') OR (NOUHIN_ADDRESS1 <> '') OR (SEIKYU_ADDRESS1 <> ''))"
            ' Only customers with a sales contact, a delivery address line or a billing address
            ' line are read, since these are the only fields that produce INSERTs below.
            ma.ExecuteReader(sql)

            '-情報収集-
            While ma.Read()
                '顧客ID
                Dim customer_id As Long = CLng(ma("CUSTOMER_ID", -1))
                '営業担当
                Dim sales_tantou As String = CStr(ma("SALES_TANTOU", ""))
                '納品先情報
                Dim nouhin_zipcode As String = CStr(ma("NOUHIN_ZIPCODE", ""))
                ' The prefecture falls back to -1 and is kept as text, then spliced into the
                ' INSERT without quotes so it lands as a number.
                Dim nouhin_pref As String = CStr(ma("NOUHIN_PREF", -1))
                Dim nouhin_address1 As String = CStr(ma("NOUHIN_ADDRESS1", ""))
                Dim nouhin_address2 As String = CStr(ma("NOUHIN_ADDRESS2", ""))
                Dim nouhin_tantou As String = CStr(ma("NOUHIN_TANTOU", ""))
                Dim nouhin_tel As String = CStr(ma("NOUHIN_TEL", ""))
                Dim nouhin_post As String = CStr(ma("NOUHIN_POST", ""))
                '請求先情報
                Dim seikyu_zipcode As String = CStr(ma("SEIKYU_ZIPCODE", ""))
                Dim seikyu_pref As String = CStr(ma("SEIKYU_PREF", -1))
                Dim seikyu_address1 As String = CStr(ma("SEIKYU_ADDRESS1", ""))
                Dim seikyu_address2 As String = CStr(ma("SEIKYU_ADDRESS2", ""))
                Dim seikyu_tantou As String = CStr(ma("SEIKYU_TANTOU", ""))
                Dim seikyu_tel As String = CStr(ma("SEIKYU_TEL", ""))
                Dim seikyu_post As String = CStr(ma("SEIKYU_POST", ""))

                ' Every customer is collected into plain lists inside the While loop, and the
                ' per-customer ExecuteScalar lookups are issued only after that loop has finished.
                Dim row As New List(Of String)
                row.Add(CStr(customer_id))
                row.Add(sales_tantou)
                row.Add(nouhin_zipcode)
                row.Add(nouhin_pref)
                row.Add(nouhin_address1)
                row.Add(nouhin_address2)
                row.Add(nouhin_tantou)
                row.Add(nouhin_tel)
                row.Add(nouhin_post)
                row.Add(seikyu_zipcode)
                row.Add(seikyu_pref)
                row.Add(seikyu_address1)
                row.Add(seikyu_address2)
                row.Add(seikyu_tantou)
                row.Add(seikyu_tel)
                row.Add(seikyu_post)
                customers.Add(row)
            End While

            '取得した得意先から登録SQLを作成
            For Each row As List(Of String) In customers

                ' Unpacks by the fixed positions used when the row was built, so a change to the
                ' Add order above must be matched here.
                Dim customer_id As String = row(0)
                Dim sales_tantou As String = row(1)
                Dim nouhin_zipcode As String = row(2)
                Dim nouhin_pref As String = row(3)
                Dim nouhin_address1 As String = row(4)
                Dim nouhin_address2 As String = row(5)
                Dim nouhin_tantou As String = row(6)
                Dim nouhin_tel As String = row(7)
                Dim nouhin_post As String = row(8)
                Dim seikyu_zipcode As String = row(9)
                Dim seikyu_pref As String = row(10)
                Dim seikyu_address1 As String = row(11)
                Dim seikyu_address2 As String = row(12)
                Dim seikyu_tantou As String = row(13)
                Dim seikyu_tel As String = row(14)
                Dim seikyu_post As String = row(15)

                '顧客ごとの窓口ID、窓口コードの最大値
                Dim max_official_id As Long = CLng(ma.ExecuteScalar("OFFICIAL_ID", "M_CUSTOMER_OFFICIAL", "CUSTOMER_ID = " & customer_id, "OFFICIAL_ID DESC", 0))
                Dim max_official_code As String = CStr(ma.ExecuteScalar("OFFICIAL_CODE", "M_CUSTOMER_OFFICIAL", "CUSTOMER_ID = " & customer_id, "VAL(OFFICIAL_CODE) DESC", ""))
                Dim code_len As Integer
                ' As with the type codes, max_official_code now holds the next code to use, not
                ' the current maximum. Example: with id 5 and code "003", a sales row gets id 6
                ' and code "004", a delivery row gets 7 and "005", and a billing row gets 8 and
                ' "006".
                If IsNumeric(max_official_code) Then
                    code_len = max_official_code.Length
                    max_official_code = CStr(CLng(max_official_code) + 1).PadLeft(code_len, "0"c)
                Else
                    max_official_code = "0001"
                End If

                '-営業担当-
                If (sales_tantou <> "") Then
                    ' The sales contact becomes a row with only a name. OFFICIAL_NO and
                    ' OFFICIAL_TYPE_ID are both -1, so this row refers to no M_OFFICIAL_TYPE
                    ' entry. Single quotes in the name are doubled to keep the SQL literal intact.
                    sql = ""
                    sql &= " INSERT INTO M_CUSTOMER_OFFICIAL"
                    sql &= " ([CUSTOMER_ID], [OFFICIAL_ID], [OFFICIAL_NO], [OFFICIAL_CODE], [OFFICIAL_TYPE_ID], [OFFICIAL_NAME]) "
                    sql &= " VALUES (" & customer_id
                    sql &= "," & CStr(max_official_id + 1)
                    sql &= ",-1"
                    sql &= ",'" & max_official_code & "'"
                    sql &= ", -1"
                    sql &= ",'" & Replace(sales_tantou, "'", "''") & "'"
                    sql &= ");"
                    sqls.Add(sql)
                    ' Both counters advance after each queued row, so the next kind for the same
                    ' customer gets the following id and code. A code that started at "0001"
                    ' continues as "0002".
                    max_official_id = max_official_id + 1
                    code_len = max_official_code.Length
                    max_official_code = CStr(CLng(max_official_code) + 1).PadLeft(code_len, "0"c)
                End If

                '-納品先-
                If (nouhin_address1 <> "") Then
                    'M_OFFICIAL_TYPEテーブルに納品先タイプ選択
                    If (nouhin_type_id < 0) Then
                        '納品先はINSERT済みか？
                        nouhin_type_id = CInt(ma.ExecuteScalar("OFFICIAL_TYPE_ID", "M_OFFICIAL_TYPE", "OFFICIAL_TYPE_NAME = '納品先'", "", -1))
                        ' Looks up an existing 納品先 type only when first needed. If none exists,
                        ' its creation is queued with the next type id and code, and that id is
                        ' kept. A second lookup could not see the queued row and would create a
                        ' duplicate type.
                        If (nouhin_type_id < 0) Then
                            nouhin_type_id = CInt(max_official_type_id + 1)
                            ' VALUES is positional, so this relies on M_OFFICIAL_TYPE's column
                            ' order: id, code, name, two date values and a trailing 1.
                            sql = "INSERT INTO " & "M_OFFICIAL_TYPE" & _
                                    " VALUES (" & _
                                    nouhin_type_id & _
                                    ",'" & max_off_type_code & "'" & _
                                    ", '納品先'" & _
                                    ", #01/01/2012#" & _
                                    ", #01/01/2012#" & _
                                    ", 1" & _
                                    ");"
                            sqls.Add(sql)
                            ' Bumps the shared type counters so that, if the billing type is
                            ' created later in the same run, it gets the next id and code.
                            max_official_type_id = max_official_type_id + 1
                            oft_code_len = max_off_type_code.Length
                            max_off_type_code = CStr(CLng(max_off_type_code) + 1).PadLeft(oft_code_len, "0"c)
                        End If
                    End If
                    'M_CUSTOMER_OFFICIALに納品先を追加
                    sql = ""
                    ' The delivery row puts the contact person in OFFICIAL_NAME, and the phone,
                    ' post and address values in the columns added at the start of this step. Each
                    ' text value has its quotes doubled.
                    sql &= " INSERT INTO M_CUSTOMER_OFFICIAL"
                    sql &= " ([CUSTOMER_ID], [OFFICIAL_ID], [OFFICIAL_NO], [OFFICIAL_CODE], [OFFICIAL_TYPE_ID], [OFFICIAL_NAME], [OFFICIAL_TEL], [OFFICIAL_POST], [OFFICIAL_ZIPCODE], [OFFICIAL_PREF], [OFFICIAL_ADDRESS1], [OFFICIAL_ADDRESS2]) "
                    sql &= " VALUES (" & customer_id
                    sql &= "," & CStr(max_official_id + 1)
                    sql &= ",-1"
                    sql &= ",'" & max_official_code & "'"
                    sql &= ", " & CStr(nouhin_type_id)
                    sql &= ",'" & Replace(nouhin_tantou, "'", "''") & "'"
                    sql &= ",'" & Replace(nouhin_tel, "'", "''") & "'"
                    sql &= ",'" & Replace(nouhin_post, "'", "''") & "'"
                    sql &= ",'" & Replace(nouhin_zipcode, "'", "''") & "'"
                    sql &= "," & nouhin_pref
                    sql &= ",'" & Replace(nouhin_address1, "'", "''") & "'"
                    sql &= ",'" & Replace(nouhin_address2, "'", "''") & "'"
                    sql &= ");"
                    sqls.Add(sql)
                    ' Advances the counters so a billing row for the same customer follows with
                    ' the next id and code.
                    max_official_id = max_official_id + 1
                    code_len = max_official_code.Length
                    max_official_code = CStr(CLng(max_official_code) + 1).PadLeft(code_len, "0"c)
                End If

                '-請求先-
                If (seikyu_address1 <> "") Then
                    'M_OFFICIAL_TYPEに請求先タイプ選択
                    If (seikyu_type_id < 0) Then
                        '請求先はINSERT済みか？
                        seikyu_type_id = CInt(ma.ExecuteScalar("OFFICIAL_TYPE_ID", "M_OFFICIAL_TYPE", "OFFICIAL_TYPE_NAME = '請求先'", "", -1))
                        ' Uses the same first-use lookup and creation as 納品先. Whichever of the two
                        ' types is needed first in the run takes max+1, and the other takes the
                        ' value after it.
                        If (seikyu_type_id < 0) Then
                            seikyu_type_id = CInt(max_official_type_id + 1)
                            sql = "INSERT INTO " & "M_OFFICIAL_TYPE" & _
                                    " VALUES (" & _
                                    seikyu_type_id & _
                                    ",'" & max_off_type_code & "'" & _
                                    ", '請求先'" & _
                                    ", #01/01/2012#" & _
                                    ", #01/01/2012#" & _
                                    ", 1" & _
                                    ");"
                            sqls.Add(sql)
                            max_official_type_id = max_official_type_id + 1
                            oft_code_len = max_off_type_code.Length
                            max_off_type_code = CStr(CLng(max_off_type_code) + 1).PadLeft(oft_code_len, "0"c)
                        End If
                    End If
                    'M_CUSTOMER_OFFICIALに請求先を追加
                    sql = ""
                    ' The billing row mirrors the delivery row field for field, using the billing
                    ' type id.
                    sql &= " INSERT INTO M_CUSTOMER_OFFICIAL"
                    sql &= " ([CUSTOMER_ID], [OFFICIAL_ID], [OFFICIAL_NO], [OFFICIAL_CODE], [OFFICIAL_TYPE_ID], [OFFICIAL_NAME], [OFFICIAL_TEL], [OFFICIAL_POST], [OFFICIAL_ZIPCODE], [OFFICIAL_PREF], [OFFICIAL_ADDRESS1], [OFFICIAL_ADDRESS2]) "
                    sql &= " VALUES (" & customer_id
                    sql &= "," & CStr(max_official_id + 1)
                    sql &= ",-1"
                    sql &= ",'" & max_official_code & "'"
                    sql &= ", " & CStr(seikyu_type_id)
                    sql &= ",'" & Replace(seikyu_tantou, "'", "''") & "'"
                    sql &= ",'" & Replace(seikyu_tel, "'", "''") & "'"
                    sql &= ",'" & Replace(seikyu_post, "'", "''") & "'"
                    sql &= ",'" & Replace(seikyu_zipcode, "'", "''") & "'"
                    sql &= "," & seikyu_pref
                    sql &= ",'" & Replace(seikyu_address1, "'", "''") & "'"
                    sql &= ",'" & Replace(seikyu_address2, "'", "''") & "'"
                    sql &= ");"
                    sqls.Add(sql)
                    max_official_id = max_official_id + 1
                    code_len = max_official_code.Length
                    max_official_code = CStr(CLng(max_official_code) + 1).PadLeft(code_len, "0"c)
                End If
            Next

            '◆テーブル定義更新
            Try
                '-妥当性確認-
                sql = "SELECT [COVER_ZIPCODE] FROM M_CUSTOMER_SALES"
                ' Probes for a column that exists only after this step. When the probe fails, the
                ' moved fields are dropped and the COVER_* columns are added. Because these
                ' statements are queued after every INSERT above, the data is copied before its
                ' source columns disappear.
                ma.ExecuteReader(sql)
            Catch
                '-過去の構造を削除-
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [SALES_TANTOU];"
                sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [NOUHIN_ZIPCODE];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [NOUHIN_PREF];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [NOUHIN_ADDRESS1];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [NOUHIN_ADDRESS2];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [NOUHIN_TANTOU];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [NOUHIN_TEL];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [SEIKYU_ZIPCODE];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [SEIKYU_PREF];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [SEIKYU_ADDRESS1];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [SEIKYU_ADDRESS2];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [SEIKYU_TANTOU];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [SEIKYU_TEL];" : sqls.Add(sql)
                ' SALES_POST, NOUHIN_POST and SEIKYU_POST are also dropped here, after their
                ' values have been captured in the customer rows.
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [SALES_POST];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [NOUHIN_POST];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [SEIKYU_POST];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [COVER_TYPE];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [COVER_KIND];" : sqls.Add(sql)
                ' COVER_POST is dropped here and recreated below as TEXT(200), so its earlier
                ' values are not carried over.
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [COVER_POST];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [SALES_TANTOU_RYAKU];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [NOUHIN_TANTOU_RYAKU];" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES DROP COLUMN [SEIKYU_TANTOU_RYAKU];" : sqls.Add(sql)
                '-新しい構造を追加-
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_ZIPCODE] TEXT(10);" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_PREF] INT;" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_ADDRESS1] TEXT(100);" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_ADDRESS2] TEXT(100);" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_COMPANY_NAME] TEXT(50);" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_RYAKU] TEXT(50);" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_UNIT] TEXT(200);" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_POST] TEXT(200);" : sqls.Add(sql)
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_TANTOU] TEXT(50);" : sqls.Add(sql)
            End Try

            '-sql実行-
            For Each s As String In sqls
                ' Queued statements run strictly in list order: address columns first, then the
                ' type and official INSERTs, then the column drops and additions.
                ma.ExecuteNonQuery(s, True, False)
            Next

            '-更新文-
            'DBバージョン
            sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.7.0.0';"
            ' The version is stamped only after every queued statement has run without throwing.
            ma.ExecuteNonQuery(sql, True, False)

        End Sub
#End Region

#Region "データベース構造の更新 ver. 2.7.0.1"
        '------------------------------------------------------------
        ' 更新処理 ver. 2.7.0.1
        '------------------------------------------------------------
        Private Sub updateFor2_7_0_1Sub(ByVal ma As MDBAssist)
            ' This worker has no data migration. It only removes columns from T_REGULAR_PATTERN.
            Dim sql As String = ""
            Dim sqls As New List(Of String)

            '◆テーブル定義更新
            Try
                '-妥当性確認-
                sql = "SELECT [CUSTOMER_TEL] FROM T_REGULAR_PATTERN"
                ' Unlike the other steps, the drops are queued only when the probe succeeds,
                ' meaning the old columns still exist. A failing probe means they are already
                ' gone, and the empty Catch leaves the list empty, so only the version is stamped.
                ma.ExecuteReader(sql)
                '-過去の構造を削除-
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [CUSTOMER_TEL];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [CUSTOMER_ZIPCODE];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [CUSTOMER_PREF];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [CUSTOMER_ADDRESS1];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [CUSTOMER_ADDRESS2];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [CUSTOMER_TANTOU_NAME];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [CUSTOMER_DEPOSIT_TYPE];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [NOUHIN_ZIPCODE];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [NOUHIN_PREF];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [NOUHIN_ADDRESS1];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [NOUHIN_ADDRESS2];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [NOUHIN_TANTOU];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [NOUHIN_TEL];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [SEIKYU_ZIPCODE];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [SEIKYU_PREF];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [SEIKYU_ADDRESS1];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [SEIKYU_ADDRESS2];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [SEIKYU_TANTOU];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [SEIKYU_TEL];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [NOUNYU_LIMIT];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [NOUNYU_BASYO];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [YUUKOU_LIMIT];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [SHIHARAI_JYOUKEN];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [HACCHU_CODE];" : sqls.Add(sql)
                sql = "ALTER TABLE T_REGULAR_PATTERN DROP COLUMN [NOUHIN_DATE];" : sqls.Add(sql)
            Catch
            End Try

            '-sql実行-
            For Each s As String In sqls
                ' Runs the queued drops in order. The list is empty when the probe failed.
                ma.ExecuteNonQuery(s, True, False)
            Next

            '-更新文-
            'DBバージョン
            sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.7.0.1';"
            ' Stamped whether or not any drops were queued.
            ma.ExecuteNonQuery(sql, True, False)

        End Sub
        ''' <summary>
        ''' DBの更新作業2(M_INFO.DATABASE_VERSIONが"2.7.0.1"の時に実行)
        ''' </summary>
        Private Sub updateFor2_7_0_1(ByVal dest_name As String)

            ' The user is warned before the file is opened.
            ShowCautionMessage()

            Try
                ' The file is opened in ShareExclusive mode for the whole step. Commit is reached
                ' only if the worker returns normally, so any statement that throws skips it.
                Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                    '----------------------------------------
                    ' 処理
                    '----------------------------------------
                    updateFor2_7_0_1Sub(ma)
                    ma.Commit()
                End Using
            Catch ex As Exception
                ' On any failure, the message is built with this step's code "2070001", DeleteTemp
                ' is called with dest_name, and Throw passes the original exception up unchanged.
                Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2070001")
                MsgBox(msg, MsgBoxStyle.Information, TITLE)
                DeleteTemp(dest_name)
                Throw
            End Try
        End Sub
#End Region

#Region "データベース構造の更新 ver. 2.7.0.2"
        '------------------------------------------------------------
        ' 更新処理 ver. 2.7.0.2
        '------------------------------------------------------------
        Private Sub updateFor2_7_0_2Sub(ByVal ma As MDBAssist)
            ' Same queue-then-run pattern as the earlier workers.
            Dim sql As String = ""
            Dim sqls As New List(Of String)

            'From M_CUSTOMER_SALES
            'M_CUSTOMER_COVER_RYAKU
            '     ↓
            'COVER_TANTOU_RYAKU:様
            '------------------------------------------------------------
            ' カバー担当者略称の項目追加
            '------------------------------------------------------------
            '◆テーブル定義更新
            Try
                '-妥当性確認-
                sql = "SELECT [COVER_TANTOU_RYAKU] FROM M_CUSTOMER_SALES"
                ' If the probe succeeds, the column already exists and nothing is queued.
                ' Otherwise the column is added and then filled.
                ma.ExecuteReader(sql)
            Catch
                '-過去の構造を削除-
                '  削除するフィールドはない
                '-新しい構造を追加-
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_TANTOU_RYAKU] TEXT(50);" : sqls.Add(sql)
                'カバー担当者に名前が入っている場合'様'を設定
                sql = "" & _
                        "UPDATE M_CUSTOMER_SALES SET" & _
                        " [COVER_TANTOU_RYAKU] = '様'" & _
                        " WHERE [COVER_TANTOU] <> '';"
                ' This UPDATE is queued after the ADD COLUMN so the column exists when it runs.
                ' Rows whose COVER_TANTOU is empty or NULL keep a NULL value, because NULL <> ''
                ' is not true in SQL.
                sqls.Add(sql)
            End Try

            '-sql実行-
            For Each s As String In sqls
                ' Runs the ADD and UPDATE in that order, or nothing if the column was already
                ' present.
                ma.ExecuteNonQuery(s, True, False)
            Next

            '-更新文-
            'DBバージョン
            sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.7.0.2';"
            ' The version is written even when nothing was queued, so a rerun on an updated file
            ' only restamps it.
            ma.ExecuteNonQuery(sql, True, False)

        End Sub
        ''' <summary>
        ''' DBの更新作業3(M_INFO.DATABASE_VERSIONが"2.7.0.2"の時に実行)
        ''' </summary>
        Private Sub updateFor2_7_0_2(ByVal dest_name As String)

            ShowCautionMessage()

            Try
                Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                    '----------------------------------------
                    ' 処理
                    '----------------------------------------
                    updateFor2_7_0_2Sub(ma)
                    ma.Commit()
                End Using
            Catch ex As Exception
                ' Failures report code "2070002", call DeleteTemp with dest_name, and rethrow the
                ' original exception.
                Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2070002")
                MsgBox(msg, MsgBoxStyle.Information, TITLE)
                DeleteTemp(dest_name)
                Throw
            End Try
        End Sub
#End Region

#Region "データベース構造の更新 ver. 2.7.0.3"
        '------------------------------------------------------------
        ' 更新処理 ver. 2.7.0.3
        '------------------------------------------------------------
        Private Sub updateFor2_7_0_3Sub(ByVal ma As MDBAssist)
            ' Same queue-then-run pattern as the earlier workers.
            Dim sql As String = ""
            Dim sqls As New List(Of String)

            'From T_INSATU & T_SEIKYU
            '---------------------------------------------
            ' 未入金メモ項目の追加、支払期限の非表示
            '---------------------------------------------
            '◆項目定義追加
            ' T_SEIKYU.MINYUKIN_MEMO

            '-MINYUKIN_MEMO-
            '請求の未入金管理表示の理由項目(アプリケーションの理由一覧とは別の項目)
            '◆テーブル定義更新
            Try
                '-妥当性確認-
                sql = "SELECT [MINYUKIN_MEMO] FROM T_SEIKYU"
                ' The new memo column and the status change both depend on this one probe, so the
                ' status row is disabled only on the run that adds the column.
                ma.ExecuteReader(sql)
            Catch
                '-新しい構造を追加-
                'T_SEIKYU
                sql = "ALTER TABLE T_SEIKYU ADD COLUMN [MINYUKIN_MEMO] MEMO;" : sqls.Add(sql)
                '支払期限を非表示
                sql = "" & _
                        "UPDATE M_SEIKYU_STATUS SET" & _
                        " [ENABLED] = 0" & _
                        " WHERE [SEIKYU_STATUS_ID] = 2;"
                ' The status row with id 2 is kept in place and only switched off through ENABLED
                ' = 0.
                sqls.Add(sql)
            End Try

            '-sql実行-
            For Each s As String In sqls
                ' Runs the column addition before the status update, or nothing if the column
                ' already existed.
                ma.ExecuteNonQuery(s, True, False)
            Next

            '-更新文-
            'DBバージョン
            sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.7.0.3';"
            ma.ExecuteNonQuery(sql, True, False)

        End Sub
        ''' <summary>
        ''' DBの更新作業4(M_INFO.DATABASE_VERSIONが"2.7.0.3"の時に実行)
        ''' </summary>
        Private Sub updateFor2_7_0_3(ByVal dest_name As String)

            ' Same pattern as the other outer routines: warn, open exclusively, run the worker,
            ' and commit only on success.
            ShowCautionMessage()

            Try
                Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                    '----------------------------------------
                    ' 処理
                    '----------------------------------------
                    updateFor2_7_0_3Sub(ma)
                    ma.Commit()
                End Using
            Catch ex As Exception
                ' Failures report code "2070003", call DeleteTemp with dest_name, and rethrow.
                Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2070003")
                MsgBox(msg, MsgBoxStyle.Information, TITLE)
                DeleteTemp(dest_name)
                Throw
            End Try
        End Sub
#End Region

#Region "データベース構造の更新 ver. 2.7.0.4"
        ''' <summary>
        ''' DBの更新作業5(M_INFO.DATABASE_VERSIONが"2.7.0.4"の時に実行)
        ''' </summary>
        Private Sub updateFor2_7_0_4(ByVal dest_name As String)

            ' Uses the same warn, open, run and commit sequence as the earlier steps, with
            ' updateFor2_7_0_4Sub as the worker.
            ShowCautionMessage()

            Try
                Using ma As New MDBAssist(dest_name, "", "Admin", MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                    '----------------------------------------
                    ' 処理
                    '----------------------------------------
                    updateFor2_7_0_4Sub(ma)
                    ' Commit is skipped if updateFor2_7_0_4Sub throws.
                    ma.Commit()
                End Using
            Catch ex As Exception
                ' Failures report code "2070004", call DeleteTemp with dest_name, and rethrow the
                ' original exception.
                Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2070004")
                MsgBox(msg, MsgBoxStyle.Information, TITLE)
                DeleteTemp(dest_name)
                Throw
            End Try
        End Sub
#End Region

    End Module
End Namespace
