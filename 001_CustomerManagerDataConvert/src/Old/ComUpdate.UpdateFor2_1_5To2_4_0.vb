' Upgrades an existing database, reached through MDBAssist and written in the Jet/Access SQL
' dialect, one schema step at a time from 2.1.5 up to 2.4.0. Each updateForX wrapper shows a
' caution message, opens the file in exclusive mode, runs its matching ...Sub and commits. On any
' exception it shows a step-specific error code, calls DeleteTemp on the file and rethrows. The
' Sub methods probe for each table or column with a SELECT and treat an exception as "missing".
' They queue the needed DDL and seed statements in a list, run the list in order, then write the
' new version into M_INFO.DATABASE_VERSION.
Imports CustomerManagerDataConvert.MyCommon

Namespace Old
    Partial Public Module ComUpdate

        ''' <summary>
        ''' Creates the project tables and the business-type and negotiate-type masters, then stamps
        ''' 2.1.5.0. A table counts as missing only when its SELECT throws, so a table that already
        ''' exists is left with whatever columns it has. Statements are only queued inside the Catch
        ''' blocks and run after every probe has finished.
        ''' </summary>
        Private Sub updateFor2_1_5Sub(ByVal ma As MDBAssist)
            ' Holds the pending statements; they run in the order they were added.
            Dim arrSql As New List(Of String)
            Dim sql As String = ""

            ' Probe: if the table exists the SELECT succeeds and nothing is queued; any exception
            ' means it must be created.
            Try
                sql = "SELECT * FROM T_PROJECT"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                ' sql still holds the probe text here, so it is cleared before the CREATE
                ' statement is built.
                sql = ""
                sql &= " CREATE TABLE T_PROJECT ("
                sql &= "  [PROJECT_ID] INT PRIMARY KEY"
                sql &= " ,[CUSTOMER_ID] INT"
                sql &= " ,[OFFICIAL_NAME] TEXT(50)"
                sql &= " ,[TANTOU_ID] MEMO"
                sql &= " ,[BUSINESS_TYPE_ID] INT"
                sql &= " ,[TITLE] TEXT(100)"
                sql &= " ,[ACCURACY_ID] INT"
                sql &= " ,[PROSPECTIVE_PRICE] MONEY"
                sql &= " ,[COST] MONEY"
                sql &= " ,[ORDER_TIME] DATETIME"
                sql &= " ,[ORDER_STATUS] INT"
                sql &= " ,[ORDER_DATE] DATETIME"
                sql &= " ,[ORDER_PRICE] MONEY"
                sql &= " ,[PROJECT_STATUS] INT"
                sql &= " ,[FINISH_DATE] DATETIME"
                sql &= " ,[LST_ADD_DATE] DATETIME"
                sql &= " ,[LST_UPD_DATE] DATETIME"
                sql &= " );"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT * FROM T_PROJECT_DETAIL"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = ""
                sql &= " CREATE TABLE T_PROJECT_DETAIL ("
                sql &= "  [PROJECT_ID] INT"
                sql &= " ,[DETAIL_ID] INT"
                sql &= " ,[NEGOTIATE_TYPE_ID] INT"
                sql &= " ,[WRITE_DATE] DATETIME"
                sql &= " ,[WRITER_ID] INT"
                sql &= " ,[TITLE] TEXT(100)"
                sql &= " ,[DETAIL] MEMO"
                sql &= " ,[NEXT_WORK] TEXT(100)"
                sql &= " ,[LIMIT_DATE] DATETIME"
                sql &= " ,[DETAIL_STATUS] INT"
                sql &= " ,[FINISH_DATE] DATETIME"
                sql &= " ,[ATTACHMENT] MEMO"
                sql &= " ,[LST_ADD_DATE] DATETIME"
                sql &= " ,[LST_UPD_DATE] DATETIME"
                ' Composite key, so DETAIL_ID only needs to be unique within one project: rows
                ' (7,1) and (8,1) can coexist, but a second (7,1) cannot.
                sql &= " ,CONSTRAINT PrimaryKey PRIMARY KEY(PROJECT_ID, DETAIL_ID)"
                sql &= " );"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT * FROM T_PROJECT_COMMENT"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = ""
                sql &= " CREATE TABLE T_PROJECT_COMMENT ("
                sql &= "  [PROJECT_ID] INT"
                sql &= " ,[COMMENT_ID] INT"
                sql &= " ,[COMMENT_DATE] DATETIME"
                sql &= " ,[WRITER_ID] INT"
                sql &= " ,[TITLE] TEXT(100)"
                sql &= " ,[DETAIL] MEMO"
                sql &= " ,CONSTRAINT PrimaryKey PRIMARY KEY(PROJECT_ID, COMMENT_ID)"
                sql &= " );"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT * FROM T_PROJECT_COMMENT_STATUS"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = ""
                sql &= " CREATE TABLE T_PROJECT_COMMENT_STATUS ("
                sql &= "  [PROJECT_ID] INT"
                sql &= " ,[COMMENT_ID] INT"
                sql &= " ,[TANTOU_ID] INT"
                sql &= " ,[STATUS] INT"
                sql &= " ,[FINISH_DATE] DATETIME"
                ' Three-part key: one status row per TANTOU_ID for each comment of a project.
                sql &= " ,CONSTRAINT PrimaryKey PRIMARY KEY(PROJECT_ID, COMMENT_ID, TANTOU_ID)"
                sql &= " );"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT * FROM T_PROJECT_MITSUMORI"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = ""
                sql &= " CREATE TABLE T_PROJECT_MITSUMORI ("
                sql &= "  [PROJECT_ID] INT"
                sql &= " ,[MITSUMORI_ID] INT"
                sql &= " ,[LST_ADD_DATE] DATETIME"
                sql &= " ,[LST_UPD_DATE] DATETIME"
                sql &= " ,CONSTRAINT PrimaryKey PRIMARY KEY(PROJECT_ID, MITSUMORI_ID)"
                sql &= " );"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT * FROM M_BUSINESS_TYPE"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = ""
                sql &= " CREATE TABLE M_BUSINESS_TYPE ("
                sql &= "  [BUSINESS_TYPE_ID] INT PRIMARY KEY"
                sql &= " ,[BUSINESS_TYPE_CODE] TEXT(15)"
                sql &= " ,[BUSINESS_TYPE_NAME] TEXT(30)"
                sql &= " ,[LST_ADD_DATE] DATETIME"
                sql &= " ,[LST_UPD_DATE] DATETIME"
                sql &= " ,[ENABLED] INT"
                sql &= " );"

                arrSql.Add(sql)

                ' The seed rows are queued only inside this Catch, that is only when the table was
                ' just created, so a rerun never inserts IDs 1 to 3 a second time. The values
                ' follow the column order: ID, code, name, add date, update date, ENABLED. #
                ' delimits a Jet date literal.
                sql = "INSERT INTO M_BUSINESS_TYPE VALUES (1, '0001', '事業区分1', #01/01/2012#, #01/01/2012#, 1);"

                arrSql.Add(sql)

                sql = "INSERT INTO M_BUSINESS_TYPE VALUES (2, '0002', '事業区分2', #01/01/2012#, #01/01/2012#, 1);"

                arrSql.Add(sql)

                sql = "INSERT INTO M_BUSINESS_TYPE VALUES (3, '0003', '事業区分3', #01/01/2012#, #01/01/2012#, 1);"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT * FROM M_NEGOTIATE_TYPE"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = ""
                sql &= " CREATE TABLE M_NEGOTIATE_TYPE ("
                sql &= "  [NEGOTIATE_TYPE_ID] INT PRIMARY KEY"
                sql &= " ,[NEGOTIATE_TYPE_CODE] TEXT(15)"
                sql &= " ,[NEGOTIATE_TYPE_NAME] TEXT(30)"
                sql &= " ,[LST_ADD_DATE] DATETIME"
                sql &= " ,[LST_UPD_DATE] DATETIME"
                sql &= " ,[ENABLED] INT"
                sql &= " );"

                arrSql.Add(sql)

                ' Four negotiation types (meeting, proposal, estimate, order) are seeded under the
                ' same rule: only together with a freshly created table.
                sql = "INSERT INTO M_NEGOTIATE_TYPE VALUES (1, '0001', '商談', #01/01/2012#, #01/01/2012#, 1);"

                arrSql.Add(sql)

                sql = "INSERT INTO M_NEGOTIATE_TYPE VALUES (2, '0002', '提案', #01/01/2012#, #01/01/2012#, 1);"

                arrSql.Add(sql)

                sql = "INSERT INTO M_NEGOTIATE_TYPE VALUES (3, '0003', '見積り', #01/01/2012#, #01/01/2012#, 1);"

                arrSql.Add(sql)

                sql = "INSERT INTO M_NEGOTIATE_TYPE VALUES (4, '0004', '受注', #01/01/2012#, #01/01/2012#, 1);"

                arrSql.Add(sql)
            End Try

            ' sql is reused as the loop variable. List order guarantees that each CREATE TABLE
            ' runs before the INSERTs that fill it.
            For Each sql In arrSql
                ma.ExecuteNonQuery(sql, True, False)
            Next

            ' The version stamp runs only after every queued statement has been executed.
            sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.1.5.0';"

            arrSql.Add(sql)
            ma.ExecuteNonQuery(sql, True, False)
        End Sub

        ''' <summary>
        ''' Runs the 2.1.6 step on one exclusive connection; Commit is reached only if the Sub
        ''' returns without throwing. The Using block disposes the connection before the Catch runs,
        ''' so DeleteTemp is called after the exclusive handle has been released.
        ''' </summary>
        Private Sub updateFor2_1_6(ByVal dest_name As String)
            ShowCautionMessage()

            Try
                Using ma As New MDBAssist(dest_name, "", "Admin", _
                                          MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                    updateFor2_1_6Sub(ma)

                    ma.Commit()
                End Using
            Catch ex As Exception
                ' The code follows the step's version: 2.1.6 becomes 2010600 (major, two-digit
                ' minor, two-digit patch, then 00). The later wrappers use the same pattern.
                Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2010600")

                MsgBox(msg, MsgBoxStyle.Information, TITLE)

                DeleteTemp(dest_name)

                ' A bare Throw rethrows the original exception with its stack, so the caller sees
                ' the failure after the message and cleanup.
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Adds PROJECT_START_MONTH and PROJECT_ADJUST_YEAR to M_CONFIG and gives them the values 1
        ''' and 0.
        ''' </summary>
        Private Sub updateFor2_1_6Sub(ByVal ma As MDBAssist)
            Dim arrSql As New List(Of String)
            Dim sql As String = ""

            ' Selecting the single column throws when the column does not exist, and that queues
            ' the ALTER.
            Try
                sql = "SELECT PROJECT_START_MONTH FROM M_CONFIG"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CONFIG ADD COLUMN [PROJECT_START_MONTH] INT;"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT PROJECT_ADJUST_YEAR FROM M_CONFIG"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CONFIG ADD COLUMN [PROJECT_ADJUST_YEAR] INT;"

                arrSql.Add(sql)
            End Try

            ' The ALTERs are still only queued at this point, so this read checks just whether
            ' M_CONFIG has any row.
            sql = "SELECT * FROM M_CONFIG"
            ma.ExecuteReader(sql)

            ' Read returning True means at least one row exists; the UPDATE has no WHERE, so every
            ' row gets the defaults. An empty table instead gets one row with CONFIG_ID 1.
            If ma.Read = True Then
                sql = ""
                sql &= "UPDATE M_CONFIG SET"
                sql &= " [PROJECT_START_MONTH] = 1"
                sql &= ",[PROJECT_ADJUST_YEAR] = 0;"

                arrSql.Add(sql)
            Else
                sql = ""
                sql &= " INSERT INTO M_CONFIG"
                ' Only the listed columns are given; the others are left to the table's defaults.
                sql &= " ([CONFIG_ID], [PROJECT_START_MONTH], [PROJECT_ADJUST_YEAR]) "
                sql &= " VALUES (1, 1, 0);"

                arrSql.Add(sql)
            End If

            ' List order matters: the ALTER statements come first, so the columns exist before the
            ' UPDATE or INSERT that names them. Reordering the list would make those statements
            ' fail.
            For Each sql In arrSql
                ma.ExecuteNonQuery(sql, True, False)
            Next

            sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.1.6.0';"

            arrSql.Add(sql)
            ma.ExecuteNonQuery(sql, True, False)
        End Sub

        ''' <summary>
        ''' Same wrapper pattern for the 2.1.7 step, with error code 2010700.
        ''' </summary>
        Private Sub updateFor2_1_7(ByVal dest_name As String)
            ShowCautionMessage()

            Try
                Using ma As New MDBAssist(dest_name, "", "Admin", _
                                          MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                    updateFor2_1_7Sub(ma)

                    ma.Commit()
                End Using
            Catch ex As Exception
                Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2010700")

                MsgBox(msg, MsgBoxStyle.Information, TITLE)

                DeleteTemp(dest_name)

                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Copies the tax rounding setting from M_COMPANY into a new M_TAX.TAX_ROUND column, then
        ''' sets M_COMPANY.TAX_DIGIT to 0 on every row.
        ''' </summary>
        Private Sub updateFor2_1_7Sub(ByVal ma As MDBAssist)
            Dim arrSql As New List(Of String)
            Dim sql As String = ""

            Try
                sql = "SELECT TAX_ROUND FROM M_TAX"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_TAX ADD COLUMN [TAX_ROUND] INT;"

                arrSql.Add(sql)
            End Try

            ' Read before any queued statement runs, so M_COMPANY still holds its old value. CInt
            ' throws on a result it cannot convert, and that exception ends up in the wrapper's
            ' Catch.
            Dim enTaxMD As Integer = CInt(ma.ExecuteScalar("TAX_ROUND", "M_COMPANY", "", "", 1))

            sql = "SELECT * FROM M_TAX"
            ma.ExecuteReader(sql)

            ' With rows present, every M_TAX row gets the company value; if enTaxMD is 2, the
            ' statement becomes "UPDATE M_TAX SET [TAX_ROUND] = 2;". An empty table instead gets
            ' one default row whose TAX_ROUND is 1, not the value that was read.
            If ma.Read = True Then
                sql = ""
                sql &= "UPDATE M_TAX SET"
                sql &= " [TAX_ROUND] = " & enTaxMD & ";"

                arrSql.Add(sql)
            Else
                sql = ""
                sql &= " INSERT INTO M_TAX"
                sql &= " ([TAX_ID], [TAX_DATE], [TAX_VALUE], [TAX_ROUND], [LST_ADD_DATE], [LST_UPD_DATE]) "
                sql &= " VALUES (1, #04/01/1997#, 5, 1, #01/01/2012#, #01/01/2012#);"

                arrSql.Add(sql)
            End If

            ' Queued after the M_TAX statements and has no WHERE, so it applies to every company
            ' row.
            sql = "UPDATE M_COMPANY SET TAX_DIGIT = 0;"

            arrSql.Add(sql)

            For Each sql In arrSql
                ma.ExecuteNonQuery(sql, True, False)
            Next

            sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.1.7.0';"

            arrSql.Add(sql)
            ma.ExecuteNonQuery(sql, True, False)
        End Sub

        ''' <summary>
        ''' The Sub handles its own commit or rollback. The version stamp is then written and
        ''' committed through a second, separate connection, opened only after the first one has
        ''' been disposed.
        ''' </summary>
        Private Sub updateFor2_2_0(ByVal dest_name As String)
            ShowCautionMessage()

            Try
                Using ma As New MDBAssist(dest_name, "", "Admin", _
                                          MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                    updateFor2_2_0Sub(ma)
                End Using

                Using ma As New MDBAssist(dest_name, "", "Admin", _
                                          MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                    Dim sql As String = ""
                    sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.2.0.0';"
                    ma.ExecuteNonQuery(sql, True, False)

                    ma.Commit()
                End Using
            Catch ex As Exception
                Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2020000")

                MsgBox(msg, MsgBoxStyle.Information, TITLE)

                DeleteTemp(dest_name)

                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Uses DROP INDEX EVENT_ID_INDEX as the probe. If it succeeds, the new index layout is
        ''' already there, so RollBack is called instead of Commit and nothing else runs. If it
        ''' throws, the old layout is rebuilt: the primary key is dropped, two single-column indexes
        ''' are created, and a composite primary key is added.
        ''' </summary>
        Private Sub updateFor2_2_0Sub(ByVal ma As MDBAssist)
            Dim sql As String = ""

            Try
                sql = "DROP INDEX EVENT_ID_INDEX ON T_EVENT_DATA"
                ma.ExecuteNonQuery(sql, True, False)
                ma.RollBack()
            Catch ex As Exception
                ' The old key is dropped first so the name PrimaryKey is free for the rebuilt key.
                ' A failure in this Catch is not caught here and goes up to the wrapper.
                sql = "DROP INDEX PrimaryKey ON T_EVENT_DATA"
                ma.ExecuteNonQuery(sql, True, False)

                sql = "CREATE INDEX EVENT_ID_INDEX ON T_EVENT_DATA (EVENT_ID ASC);"
                ma.ExecuteNonQuery(sql, True, False)

                sql = "CREATE INDEX SDATE_INDEX ON T_EVENT_DATA (SDATE ASC);"
                ma.ExecuteNonQuery(sql, True, False)

                ' WITH PRIMARY makes this the table's primary key. Because it spans two columns,
                ' the same EVENT_ID can appear on different SDATE values, for example (5, day 1)
                ' and (5, day 2).
                sql = "CREATE INDEX PrimaryKey ON T_EVENT_DATA (EVENT_ID, SDATE) WITH PRIMARY;"
                ma.ExecuteNonQuery(sql, True, False)

                ' This is the only commit for this connection; the wrapper's first Using block
                ' does not commit it.
                ma.Commit()
            End Try
        End Sub

        ''' <summary>
        ''' Same wrapper pattern for the 2.3.0 step, with error code 2030000.
        ''' </summary>
        Private Sub updateFor2_3_0(ByVal dest_name As String)
            ShowCautionMessage()

            Try
                Using ma As New MDBAssist(dest_name, "", "Admin", _
                                          MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                    updateFor2_3_0Sub(ma)

                    ma.Commit()
                End Using
            Catch ex As Exception
                Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2030000")

                MsgBox(msg, MsgBoxStyle.Information, TITLE)

                DeleteTemp(dest_name)

                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Adds the cover-sheet settings to M_CONFIG and the per-customer post and cover columns to
        ''' M_CUSTOMER_SALES, then fills them with defaults.
        ''' </summary>
        Private Sub updateFor2_3_0Sub(ByVal ma As MDBAssist)
            Dim arrSql As New List(Of String)
            Dim sql As String = ""

            Try
                sql = "SELECT COVER_PRINT FROM M_CONFIG"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CONFIG ADD COLUMN [COVER_PRINT] INT;"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT COVER_COMMENT_TEXT FROM M_CONFIG"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CONFIG ADD COLUMN [COVER_COMMENT_TEXT] MEMO;"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT SALES_POST FROM M_CUSTOMER_SALES"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [SALES_POST] TEXT(100);"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT NOUHIN_POST FROM M_CUSTOMER_SALES"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [NOUHIN_POST] TEXT(100);"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT SEIKYU_POST FROM M_CUSTOMER_SALES"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [SEIKYU_POST] TEXT(100);"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT COVER_TYPE FROM M_CUSTOMER_SALES"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_TYPE] INT;"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT COVER_KIND FROM M_CUSTOMER_SALES"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_KIND] INT;"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT COVER_POST FROM M_CUSTOMER_SALES"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_POST] INT;"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT COVER_COMMENT_TEXT FROM M_CUSTOMER_SALES"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_COMMENT_TEXT] MEMO;"

                arrSql.Add(sql)
            End Try

            ' Default cover-letter text, a short letter that lists one invoice as enclosed. Each
            ' line is prefixed with vbCrLf, so the text starts with a line break, and full-width
            ' spaces position the lines. The text is placed inside single quotes in the SQL, so it
            ' must not contain an apostrophe.
            Dim strCoverComment As String = ""
            strCoverComment &= vbCrLf & "　　　　　　　　　　　　　 書類送付のご案内"
            strCoverComment &= vbCrLf
            strCoverComment &= vbCrLf & "拝啓　貴社ますますご発展の趣、お喜び申し上げます。"
            strCoverComment &= vbCrLf & "さて、下記の通りご送付いたしますのでご査収のほどお願い申し上げます。"
            strCoverComment &= vbCrLf
            strCoverComment &= vbCrLf & "　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　敬具"
            strCoverComment &= vbCrLf
            strCoverComment &= vbCrLf
            strCoverComment &= vbCrLf & "                　　　　　　　　　記"
            strCoverComment &= vbCrLf
            strCoverComment &= vbCrLf & "　　　　　　　　　　　　　請　求　書　１　通"
            strCoverComment &= vbCrLf
            strCoverComment &= vbCrLf & "　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　以上"

            sql = "SELECT * FROM M_CONFIG"
            ma.ExecuteReader(sql)

            ' Same update-or-insert rule as in the 2.1.6 step: every existing config row is
            ' updated, and an empty table gets CONFIG_ID 1.
            If ma.Read = True Then
                sql = ""
                sql &= "UPDATE M_CONFIG SET"
                sql &= " [COVER_PRINT] = 1"
                sql &= ",[COVER_COMMENT_TEXT] = '" & strCoverComment & "';"

                arrSql.Add(sql)
            Else
                sql = ""
                sql &= " INSERT INTO M_CONFIG"
                sql &= " ([CONFIG_ID], [COVER_PRINT], [COVER_COMMENT_TEXT]) "
                sql &= " VALUES (1, 1, '" & strCoverComment & "');"

                arrSql.Add(sql)
            End If

            ' Only existing customer rows are reset to empty strings and 0; there is no Else,
            ' because this step creates no customer rows.
            sql = "SELECT * FROM M_CUSTOMER_SALES"
            ma.ExecuteReader(sql)

            If ma.Read = True Then
                sql = ""
                sql &= "UPDATE M_CUSTOMER_SALES SET"
                sql &= " [SALES_POST] = ''"
                sql &= ",[NOUHIN_POST] = ''"
                sql &= ",[SEIKYU_POST] = ''"
                sql &= ",[COVER_TYPE] = 0"
                sql &= ",[COVER_KIND] = 0"
                sql &= ",[COVER_POST] = 0"
                sql &= ",[COVER_COMMENT_TEXT] = '';"

                arrSql.Add(sql)
            End If

            ' The ALTER statements were queued before the UPDATEs, so the new columns exist when
            ' they are set.
            For Each sql In arrSql
                ma.ExecuteNonQuery(sql, True, False)
            Next

            sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.3.0.0';"

            arrSql.Add(sql)
            ma.ExecuteNonQuery(sql, True, False)
        End Sub

        ''' <summary>
        ''' Same wrapper pattern for the 2.3.1 step, with error code 2030100.
        ''' </summary>
        Private Sub updateFor2_3_1(ByVal dest_name As String)
            ShowCautionMessage()

            Try
                Using ma As New MDBAssist(dest_name, "", "Admin", _
                                          MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                    updateFor2_3_1Sub(ma)

                    ma.Commit()
                End Using
            Catch ex As Exception
                Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2030100")

                MsgBox(msg, MsgBoxStyle.Information, TITLE)

                DeleteTemp(dest_name)

                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Adds three abbreviation columns and COVER_PRINT to M_CUSTOMER_SALES and clears them on
        ''' every existing row.
        ''' </summary>
        Private Sub updateFor2_3_1Sub(ByVal ma As MDBAssist)
            Dim arrSql As New List(Of String)
            Dim sql As String = ""

            Try
                sql = "SELECT SALES_TANTOU_RYAKU FROM M_CUSTOMER_SALES"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [SALES_TANTOU_RYAKU] TEXT(30);"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT NOUHIN_TANTOU_RYAKU FROM M_CUSTOMER_SALES"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [NOUHIN_TANTOU_RYAKU] TEXT(30);"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT SEIKYU_TANTOU_RYAKU FROM M_CUSTOMER_SALES"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [SEIKYU_TANTOU_RYAKU] TEXT(30);"

                arrSql.Add(sql)
            End Try

            Try
                sql = "SELECT COVER_PRINT FROM M_CUSTOMER_SALES"
                ma.ExecuteReader(sql)
            Catch ex As Exception
                sql = "ALTER TABLE M_CUSTOMER_SALES ADD COLUMN [COVER_PRINT] INT;"

                arrSql.Add(sql)
            End Try

            sql = "SELECT * FROM M_CUSTOMER_SALES"
            ma.ExecuteReader(sql)

            ' COVER_PRINT is set to 0 on every customer row, while the 2.3.0 step set M_CONFIG's
            ' COVER_PRINT to 1.
            If ma.Read = True Then
                sql = ""
                sql &= "UPDATE M_CUSTOMER_SALES SET"
                sql &= " [SALES_TANTOU_RYAKU] = ''"
                sql &= ",[NOUHIN_TANTOU_RYAKU] = ''"
                sql &= ",[SEIKYU_TANTOU_RYAKU] = ''"
                sql &= ",[COVER_PRINT] = 0"

                arrSql.Add(sql)
            End If

            ' Runs the queued ALTERs first and then the UPDATE, in the order they were added.
            For Each sql In arrSql
                ma.ExecuteNonQuery(sql, True, False)
            Next

            sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.3.1.0';"

            arrSql.Add(sql)
            ma.ExecuteNonQuery(sql, True, False)
        End Sub

        ''' <summary>
        ''' Same wrapper pattern for the 2.4.0 step, with error code 2040000: commit on success; on
        ''' failure a message, DeleteTemp and a rethrow.
        ''' </summary>
        Private Sub updateFor2_4_0(ByVal dest_name As String)
            ShowCautionMessage()

            Try
                Using ma As New MDBAssist(dest_name, "", "Admin", _
                                          MySetting.DataBasePassword, MDBAssist.OpenMode.ShareExclusive)
                    updateFor2_4_0Sub(ma)

                    ma.Commit()
                End Using
            Catch ex As Exception
                Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2040000")

                MsgBox(msg, MsgBoxStyle.Information, TITLE)

                DeleteTemp(dest_name)

                Throw
            End Try
        End Sub
    End Module
End Namespace
