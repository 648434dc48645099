' Converts a version 1.0 customer database to the 2.0 layout by reading each source table through
' ma1 and writing rows to the same-named target tables through ma2, renaming, splitting or
' defaulting columns where the layouts differ. Single-row settings tables (M_INFO, M_SYSTEM,
' M_COMPANY) are updated by their source id, while list tables are inserted row by row. The val
' and where dictionaries are shared by all sections and cleared between them. Customer sections
' depend on order: the M_CUSTOMER loop inserts placeholder rows that later sections fill in by
' CUSTOMER_ID.
Imports Fensavex.Db.SQLite
Imports System.Data.SQLite

Namespace Old
Partial Public Module ComUpdate
    ''' <summary>
    ''' データベースVer1.0からVer2.0への変換
    ''' </summary>
    ''' <param name="ma1">コピー元</param>
    ''' <param name="ma2">コピー先</param>
    Private Sub dataCopy1To2(ByVal ma1 As MDBAssist, ByVal ma2 As MDBAssist)
        Dim customerId As Long = -1
        ' Column-to-value map passed to InsertData and UpdateData; because every section reuses
        ' it, a key left in it would be written into the next table, so each section clears it
        ' after its writes.
        Dim val As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
        ' Key columns for UpdateData; only the update sections fill it, and they clear it
        ' afterwards.
        Dim where As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
        ' Captured once, so every column that falls back to it in this run gets the same
        ' conversion timestamp, in the same yyyy/MM/dd HH:mm:ss pattern used for the converted
        ' birth and limit dates.
        Dim lstAddDate As String = Now.ToString("yyyy/MM/dd HH:mm:ss")
        Dim sql As String = ""

        ' ■M_INFO 基本情報
        sql = "SELECT * FROM M_INFO"
        ' ma1(column, fallback) reads a column of the current source row, the second argument
        ' giving the value used when none is available; M_INFO is read with If rather than While,
        ' so only its first row is copied.
        ma1.ExecuteReader(sql)
        If ma1.Read Then
            Dim password As String = CStr(ma1("PASSWORD", ""))

            where("INFO_ID") = ma1("INFO_ID", 1)
            val("DATABASE_VERSION") = ma1("DATABASE_VERSION", "1.0.0.0")
            val("DL_TYPE") = ma1("DL_TYPE", 1)
            val("PASSWORD") = password
            val("SALES_PASSWORD") = ma1("SALES_PASSWORD", "")
            ' This is an update, not an insert, so it only changes a target M_INFO row whose
            ' INFO_ID matches the source row's.
            ma2.UpdateData("M_INFO", val, where, True, False)
            val.Clear()
            where.Clear()
        End If
        val.Clear()
        where.Clear()

        ' ■M_SYSTEM システム
        sql = "SELECT * FROM M_SYSTEM"
        ma1.ExecuteReader(sql)
        If ma1.Read Then
            where("SYSTEM_ID") = ma1("SYSTEM_ID", 1)
            val("CONTACT_HEADER") = ma1("CONTACT_HEADER", "")
            val("LIST_ITEM") = ma1("LIST_ITEM", "")
            val("LAST_SORT") = ma1("LAST_SORT", "")
            val("SPECIAL_ITEM") = ma1("SPECIAL_ITEM", "")
            ' REPORT_TEMPLATE is not read from the source and starts empty.
            val("REPORT_TEMPLATE") = ""
            ma2.UpdateData("M_SYSTEM", val, where, True, False)
        End If
        val.Clear()
        where.Clear()


        ' ■M_CUSTOMER 得意先
        sql = "SELECT * FROM M_CUSTOMER"
        ma1.ExecuteReader(sql)

        While ma1.Read
            ' Year and month are concatenated as text before conversion; if the result does not
            ' parse as a date, BIRTH_DATE is written as NULL instead of stopping the copy.
            Dim birth As String = ma1("BIRTH_YEAR", "").ToString & ma1("BIRTH_MONTH", "").ToString
            Dim bd As Object = Format.ToShortDateString(birth)
            If IsDate(bd) Then
                bd = CDate(bd).ToString("yyyy/MM/dd HH:mm:ss")
            Else
                bd = DBNull.Value
            End If

            ' customerId carries the current customer's id into the insert statements below. It falls
            ' back to -1 if the column is missing.
            customerId = CLng(ma1("CUSTOMER_ID", -1I))

            ' -> M_CUSTOMER
            val("CUSTOMER_ID") = customerId
            val("CUSTOMER_TYPE") = ma1("CUSTOMER_TYPE", 0)
            val("CUSTOMER_CODE") = ma1("CUSTOMER_CODE", "")
            val("CUSTOMER_NAME") = ma1("CUSTOMER_NAME", "")
            val("CUSTOMER_KANA") = ma1("CUSTOMER_KANA", "")
            val("CUSTOMER_RYAKU") = ma1("CUSTOMER_RYAKU", "")
            val("CUSTOMER_RYAKU2") = ma1("CUSTOMER_RYAKU2", "")
            val("GENDER") = ma1("GENDER", 3)
            val("BIRTH_DATE") = bd
            ' The single source TEL becomes TEL1; TEL2, TEL3, MOBILE_MAIL and URL are blanked here
            ' and overwritten later from the source M_CUSTOMER_DETAIL rows.
            val("TEL1") = ma1("TEL", "")
            val("TEL2") = ""
            val("TEL3") = ""
            val("FAX") = ma1("FAX", "")
            val("MAIL") = ma1("MAIL", "")
            val("MOBILE_MAIL") = ""
            val("URL") = ""
            val("GROUP_ID") = ma1("GROUP_ID", -1I)
            ' Both timestamps keep the source values and fall back to the run timestamp.
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ma2.InsertData("M_CUSTOMER", val, True, False)
            val.Clear()

            ' -> M_CUSTOMER_DETAIL
            val("CUSTOMER_ID") = customerId
            ' val holds only CUSTOMER_ID here, so these inserts create bare placeholder rows that
            ' the detail, special and other sections below update by CUSTOMER_ID.
            ma2.InsertData("M_CUSTOMER_DETAIL", val, True, False)

            ' -> M_CUSTOMER_SPECIAL
            ma2.InsertData("M_CUSTOMER_SPECIAL", val, True, False)

            ' -> M_CUSTOMER_OTHER
            val("TANTOU_ID") = "<-1>"
            ' TANTOU_ID is added only after the M_CUSTOMER_SPECIAL insert, so it reaches
            ' M_CUSTOMER_OTHER alone; setting it earlier would push it into the other placeholder
            ' inserts too. The value uses the angle-bracket form also built for contacts and
            ' schedules.
            ma2.InsertData("M_CUSTOMER_OTHER", val, True, False)
            val.Clear()
        End While
        val.Clear()

        ' ■M_CUSTOMER_DETAIL 得意先詳細
        sql = "SELECT * FROM M_CUSTOMER_DETAIL"
        ma1.ExecuteReader(sql)

        ' Each row fills the placeholder M_CUSTOMER_DETAIL row made in the customer loop and also
        ' completes the M_CUSTOMER columns left blank there.
        While ma1.Read
            customerId = CLng(ma1("CUSTOMER_ID", 1))

            val("JOB_ID") = ma1("JOB_ID", -1I)
            val("JOB_NAME") = ma1("JOB_NAME", "")
            val("ZIPCODE") = ma1("ZIPCODE", "")
            val("PREF") = ma1("PREF", -1I)
            val("ADDRESS1") = ma1("ADDRESS1", "")
            val("ADDRESS2") = ma1("ADDRESS2", "")
            val("TEL1_MEMO") = ma1("TEL1_MEMO", "")
            val("TEL2_MEMO") = ma1("TEL2_MEMO", "")
            val("TEL3_MEMO") = ma1("TEL3_MEMO", "")
            val("FILE_PATH") = ma1("FILE_PATH", "")
            val("WORKPLACE_NAME") = ma1("WORKPLACE_NAME", "")
            val("WORKPLACE_KANA") = ma1("WORKPLACE_KANA", "")
            val("WORKPLACE_POST") = ma1("WORKPLACE_POST", "")
            val("WORKPLACE_UNIT") = ma1("WORKPLACE_UNIT", "")
            val("WORKPLACE_TEL") = ma1("WORKPLACE_TEL", "")
            val("WORKPLACE_ZIPCODE") = ma1("WORKPLACE_ZIPCODE", "")
            val("WORKPLACE_PREF") = ma1("WORKPLACE_PREF", -1I)
            val("WORKPLACE_ADDRESS1") = ma1("WORKPLACE_ADDRESS1", "")
            val("WORKPLACE_ADDRESS2") = ma1("WORKPLACE_ADDRESS2", "")
            ' where is set once per row and kept for both updates: val is cleared after the first
            ' update but where is not, so both target tables are matched on the same customer.
            where("CUSTOMER_ID") = customerId
            ma2.UpdateData("M_CUSTOMER_DETAIL", val, where, True, False)
            val.Clear()

            ' M_CUSTOMER
            val("TEL2") = ma1("TEL2", "")
            val("TEL3") = ma1("TEL3", "")
            val("MOBILE_MAIL") = ma1("MOBILE_MAIL", "")
            val("URL") = ma1("URL", "")
            ' Fills the contact columns the customer loop left empty, using the where still set
            ' above.
            ma2.UpdateData("M_CUSTOMER", val, where, True, False)
            val.Clear()
        End While
        val.Clear()
        where.Clear()

        ' ■M_CUSTOMER_OTHER 得意先その他
        sql = "SELECT * FROM M_CUSTOMER_OTHER"
        ma1.ExecuteReader(sql)

        ' Updates the placeholder rows that were inserted with TANTOU_ID "<-1>"; TANTOU_ID is not
        ' sent here, so it keeps that value. val is not cleared inside the loop, but the same four
        ' keys are overwritten on every row.
        While ma1.Read
            customerId = CLng(ma1("CUSTOMER_ID", -1I))

            val("MEMO1") = ma1("MEMO1", "")
            val("MEMO2") = ma1("MEMO2", "")
            val("MEMO3") = ma1("MEMO3", "")
            val("STAFF_LINK") = ma1("STAFF_LINK", "")
            where("CUSTOMER_ID") = customerId
            ma2.UpdateData("M_CUSTOMER_OTHER", val, where, True, False)
        End While
        val.Clear()
        where.Clear()

        ' ■M_CUSTOMER_SPECIAL 区分3
        sql = "SELECT * FROM M_CUSTOMER_SPECIAL"
        ma1.ExecuteReader(sql)

        ' The same keys are overwritten on every row; the three day columns fall back to NULL
        ' rather than to the run timestamp.
        While ma1.Read
            val("SPECIAL_DAY1") = ma1("SPECIAL_DAY1", DBNull.Value)
            val("SPECIAL_DAY2") = ma1("SPECIAL_DAY2", DBNull.Value)
            val("SPECIAL_DAY3") = ma1("SPECIAL_DAY3", DBNull.Value)
            val("SPECIAL_TEXT1") = ma1("SPECIAL_TEXT1", "")
            val("SPECIAL_TEXT2") = ma1("SPECIAL_TEXT2", "")
            val("SPECIAL_TEXT3") = ma1("SPECIAL_TEXT3", "")
            val("SPECIAL_TEXT4") = ma1("SPECIAL_TEXT4", "")
            val("SPECIAL_TEXT5") = ma1("SPECIAL_TEXT5", "")
            where("CUSTOMER_ID") = ma1("CUSTOMER_ID", -1I)
            ma2.UpdateData("M_CUSTOMER_SPECIAL", val, where, True, False)
        End While
        val.Clear()
        where.Clear()

        ' 公用担当者マスタ
        sql = "SELECT * FROM M_CUSTOMER_OFFICIAL"
        ma1.ExecuteReader(sql)

        While ma1.Read
            ' Contact persons have no placeholder rows, so each source row is inserted with its
            ' own ids.
            val("CUSTOMER_ID") = ma1("CUSTOMER_ID", -1I)
            val("OFFICIAL_ID") = ma1("OFFICIAL_ID", -1I)
            val("OFFICIAL_NO") = ma1("OFFICIAL_NO", -1I)
            val("OFFICIAL_CODE") = ma1("OFFICIAL_CODE", "")
            val("OFFICIAL_TYPE_ID") = ma1("OFFICIAL_TYPE_ID", -1I)
            val("OFFICIAL_NAME") = ma1("OFFICIAL_NAME", "")
            val("OFFICIAL_KANA") = ma1("OFFICIAL_KANA", "")
            val("OFFICIAL_TEL") = ma1("OFFICIAL_TEL", "")
            val("OFFICIAL_MAIL") = ma1("OFFICIAL_MAIL", "")
            val("OFFICIAL_COMPANY_NAME") = ma1("OFFICIAL_COMPANY_NAME", "")
            val("OFFICIAL_UNIT") = ma1("OFFICIAL_UNIT", "")
            val("OFFICIAL_POST") = ma1("OFFICIAL_POST", "")
            val("OFFICIAL_MEMO") = ma1("OFFICIAL_MEMO", "")
            ma2.InsertData("M_CUSTOMER_OFFICIAL", val, True, False)
        End While
        val.Clear()

        ' ■M_COMPANY 自社
        sql = "SELECT * FROM M_COMPANY"
        ma1.ExecuteReader(sql)

        If ma1.Read Then
            ' As with M_INFO, only the first source row is read, and it updates the target company
            ' row with the same COMPANY_ID; LST_ADD_DATE is left as it is.
            where("COMPANY_ID") = ma1("COMPANY_ID", 1)
            val("TAX") = ma1("TAX", 0)
            val("TAX_DIGIT") = ma1("TAX_DIGIT", 0)
            val("TAX_ROUND") = ma1("TAX_ROUND", 0)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ma2.UpdateData("M_COMPANY", val, where, True, False)
        End If
        val.Clear()
        where.Clear()


        ' ■M_CONTACT_FOLDER 問い合わせフォルダー
        sql = "SELECT * FROM M_CONTACT_FOLDER"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("CONTACT_FOLDER_ID") = ma1("CONTACT_FOLDER_ID", -1I)
            val("CONTACT_FOLDER_CODE") = ma1("CONTACT_FOLDER_CODE", "")
            val("CONTACT_FOLDER_NAME") = ma1("CONTACT_FOLDER_NAME", "")
            val("SHARE_TYPE") = ma1("SHARE_TYPE", -1I)
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ' ENABLED is set to 1 for every copied folder rather than read from the source;
            ' groups, jobs, official types and staff below do the same.
            val("ENABLED") = 1
            ma2.InsertData("M_CONTACT_FOLDER", val, True, False)
        End While
        val.Clear()

        ' ■M_GROUP グループマスタ
        sql = "SELECT * FROM M_GROUP"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("GROUP_ID") = ma1("GROUP_ID", -1I)
            val("GROUP_CODE") = ma1("GROUP_CODE", "")
            val("GROUP_NAME") = ma1("GROUP_NAME", "")
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            val("ENABLED") = 1
            ma2.InsertData("M_GROUP", val, True, False)
        End While
        val.Clear()


        ' ■M_HOLIDAY 休日マスタ
        sql = "SELECT * FROM M_HOLIDAY"
        ma1.ExecuteReader(sql)

        While ma1.Read
            ' HOLIDAY_DATE falls back to 0, not to the run timestamp.
            val("HOLIDAY_DATE") = ma1("HOLIDAY_DATE", 0)
            val("HOLIDAY_NAME") = ma1("HOLIDAY_NAME", "")
            val("HOLIDAY_TYPE") = ma1("HOLIDAY_TYPE", 0I)
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ma2.InsertData("M_HOLIDAY", val, True, False)
        End While
        val.Clear()


        ' ■M_JOB 職種
        sql = "SELECT * FROM M_JOB"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("JOB_ID") = ma1("JOB_ID", -1I)
            val("JOB_CODE") = ma1("JOB_CODE", "")
            val("JOB_NAME") = ma1("JOB_NAME", "")
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            val("ENABLED") = 1
            ma2.InsertData("M_JOB", val, True, False)
        End While
        val.Clear()


        ' ■M_OFFICIAL_TYPE 公用区分マスタ
        sql = "SELECT * FROM M_OFFICIAL_TYPE"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("OFFICIAL_TYPE_ID") = ma1("OFFICIAL_TYPE_ID", -1I)
            val("OFFICIAL_TYPE_CODE") = ma1("OFFICIAL_TYPE_CODE", "")
            val("OFFICIAL_TYPE_NAME") = ma1("OFFICIAL_TYPE_NAME", "")
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            val("ENABLED") = 1
            ma2.InsertData("M_OFFICIAL_TYPE", val, True, False)
        End While
        val.Clear()


        ' ■M_PRODUCT 商品
        sql = "SELECT * FROM M_PRODUCT"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("PRODUCT_ID") = ma1("PRODUCT_ID", -1I)
            val("PRODUCT_CODE") = ma1("PRODUCT_CODE", "")
            val("PRODUCT_NAME") = ma1("PRODUCT_NAME", "")
            val("PRODUCT_KANA") = ma1("PRODUCT_KANA", "")
            val("PRODUCT_GROUP_ID") = ma1("PRODUCT_GROUP_ID", -1I)
            val("PRICE") = ma1("PRICE", 0)
            ' The source MEMO column is stored as BIKO.
            val("BIKO") = ma1("MEMO", "")
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ' The source flag is inverted: a source value of 0 becomes 1, any other value becomes
            ' 0, and a missing value falls back to 9 and therefore also becomes 0.
            val("ENABLED") = If(ma1("ENABLED", 9) = 0, 1, 0)
            ma2.InsertData("M_PRODUCT", val, True, False)
        End While
        val.Clear()


        ' ■M_PRODUCT_GROUP 商品グループマスタ
        sql = "SELECT * FROM M_PRODUCT_GROUP"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("GROUP_ID") = ma1("GROUP_ID", -1I)
            val("GROUP_CODE") = ma1("GROUP_CODE", "")
            val("GROUP_NAME") = ma1("GROUP_NAME", "")
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ' Same inversion as for products: 0 becomes 1, anything else or missing becomes 0.
            val("ENABLED") = If(ma1("ENABLED", 9) = 0, 1, 0)
            ma2.InsertData("M_PRODUCT_GROUP", val, True, False)
        End While
        val.Clear()


        ' ■M_TANTOU 担当者マスタ
        sql = "SELECT * FROM M_TANTOU"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("TANTOU_ID") = ma1("TANTOU_ID", -1I)
            val("TANTOU_CODE") = ma1("TANTOU_CODE", "")
            val("TANTOU_NAME") = ma1("TANTOU_NAME", "")
            val("TANTOU_KANA") = ma1("TANTOU_KANA", "")
            ' Mail, login id and login password start empty and PERMISSION starts at 0 for every
            ' copied staff row.
            val("MAIL") = ""
            val("LOGIN_ID") = ""
            val("LOGIN_PASSWORD") = ""
            val("PERMISSION") = 0
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            val("ENABLED") = 1
            ma2.InsertData("M_TANTOU", val, True, False)
        End While
        val.Clear()


        ' ■M_TAX 消費税
        ma2.DeleteData("M_TAX", "", True, False)
        ' M_TAX is the only section that calls DeleteData on the target before inserting, here
        ' with an empty condition string.
        sql = "SELECT * FROM M_TAX"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("TAX_ID") = ma1("TAX_ID", -1I)
            val("TAX_DATE") = ma1("TAX_DATE", lstAddDate)
            ' TAX_DATE falls back to the run timestamp and TAX_VALUE to 1.
            val("TAX_VALUE") = ma1("TAX_VALUE", 1I)
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ma2.InsertData("M_TAX", val, True, False)
        End While
        val.Clear()

        ' ■T_CONTACT 問い合わせ
        sql = "SELECT * FROM T_CONTACT"
        ma1.ExecuteReader(sql)

        While ma1.Read
            ' A finish date is written only for STATUS 1, taken from SDATE2; for example STATUS 1
            ' copies that SDATE2 value into FINISH_DATE, while STATUS 0 or any other value writes
            ' NULL.
            Dim status As Integer = CInt(ma1("STATUS", 0I))
            Dim fin As Object = DBNull.Value
            If status = 1 Then
                fin = ma1("SDATE2", lstAddDate)
            End If

            Dim limitDate As Object = ma1("LIMIT_DATE", "")
            ' Converted like the birth date: a value that does not parse as a date becomes NULL.
            limitDate = Format.ToShortDateString(CStr(limitDate))
            If IsDate(limitDate) Then
                limitDate = CDate(limitDate).ToString("yyyy/MM/dd HH:mm:ss")
            Else
                limitDate = DBNull.Value
            End If

            ' head
            val("CONTACT_ID") = ma1("CONTACT_ID", -1I)
            ' Each source contact row is split into one T_CONTACT_HEAD row and one T_CONTACT_BODY
            ' row sharing the same CONTACT_ID.
            val("CUSTOMER_ID") = ma1("CUSTOMER_ID", -1I)
            val("TITLE") = ma1("TITLE", "")
            val("LIMIT_DATE") = limitDate
            ' The staff id is wrapped in angle brackets, so 5 becomes "<5>" and a missing id
            ' becomes "<-1>"; the body's WRITER_ID below keeps the bare number.
            val("TANTOU_ID") = String.Format("<{0}>", ma1("TANTOU_ID", -1I))
            ' The source STAFF_NAME column is stored as OFFICIAL_NAME.
            val("OFFICIAL_NAME") = ma1("STAFF_NAME", "")
            val("FILE_PATH") = ma1("FILE_PATH", "")
            val("CONTACT_FOLDER_ID") = ma1("CONTACT_FOLDER_ID", -1I)
            val("STATUS") = ma1("STATUS", 0I)
            val("FINISH_DATE") = fin
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ma2.InsertData("T_CONTACT_HEAD", val, True, False)
            val.Clear()

            ' body
            val("CONTACT_ID") = ma1("CONTACT_ID", -1I)
            ' BODY_ID is always 1 because each source contact yields exactly one body row; its
            ' SDATE is the same SDATE2 used for the finish date.
            val("BODY_ID") = 1
            val("SDATE") = ma1("SDATE2", lstAddDate)
            val("WRITER_ID") = ma1("TANTOU_ID", -1I)
            val("DETAIL") = ma1("DETAIL", "")
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ma2.InsertData("T_CONTACT_BODY", val, True, False)
            val.Clear()
        End While
        val.Clear()

        ' ■T_EVENT イベント
        sql = "SELECT * FROM T_EVENT"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("EVENT_ID") = ma1("EVENT_ID", -1I)
            val("CUSTOMER_ID") = ma1("CUSTOMER_ID", -1I)
            val("TITLE") = ma1("TITLE", "")
            val("SDATE") = ma1("SDATE", lstAddDate)
            val("REPEAT_MODE") = ma1("REPEAT_MODE", -1I)
            val("REPEAT_END_DATE") = ma1("REPEAT_END_DATE", lstAddDate)
            val("IRREGULAR") = ma1("IRREGULAR", "")
            val("DETAIL") = ma1("DETAIL", "")
            val("LAST_DAY") = ma1("LAST_DAY", 0I)
            val("CALL_RANGE") = ma1("CALL_RANGE", 0I)
            ' TANTOU_ID is not copied for events; each one gets "<-1>".
            val("TANTOU_ID") = "<-1>"
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ma2.InsertData("T_EVENT", val, True, False)
        End While
        val.Clear()

        ' ■T_EVENT_DATA イベント
        sql = "SELECT * FROM T_EVENT_DATA"
        ma1.ExecuteReader(sql)

        While ma1.Read
            ' Same finish-date rule as for contacts, but the date comes from SDATE.
            Dim status As Integer = CInt(ma1("STATUS", 0I))
            Dim fin As Object = DBNull.Value
            If status = 1 Then
                fin = ma1("SDATE", lstAddDate)
            End If

            val("EVENT_ID") = ma1("EVENT_ID", -1I)
            val("SDATE") = ma1("SDATE", lstAddDate)
            val("IRREGULAR_MEMO") = ma1("IRREGULAR_MEMO", "")
            val("STATUS") = status
            val("FINISH_DATE") = fin
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ma2.InsertData("T_EVENT_DATA", val, True, False)
        End While
        val.Clear()


        ' ■T_OPEN_COUNTER
        sql = "SELECT * FROM T_OPEN_COUNTER"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("WINDOW_TYPE") = ma1("WINDOW_TYPE", -1I)
            val("OPEN_COUNT") = ma1("OPEN_COUNT", 0)
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ma2.InsertData("T_OPEN_COUNTER", val, True, False)
        End While
        val.Clear()

        ' ■T_SALES 売上
        sql = "SELECT * FROM T_SALES"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("SALES_ID") = ma1("SALES_ID", -1I)
            val("SALES_DATE") = ma1("SALES_DATE", lstAddDate)
            val("SUBTOTAL") = ma1("SUBTOTAL", 0)
            val("TAX") = ma1("TAX", 0)
            val("ADJUST") = ma1("ADJUST", 0)
            val("TOTAL") = ma1("TOTAL", 0)
            val("DETAIL_CNT") = ma1("DETAIL_CNT", 0)
            val("CUSTOMER_ID") = ma1("CUSTOMER_ID", -1I)
            val("CUSTOMER_NAME") = ma1("CUSTOMER_NAME", "")
            val("CUSTOMER_TANTOU_NAME") = ma1("CUSTOMER_TANTOU_NAME", "")
            val("TANTOU_ID") = ma1("TANTOU_ID", -1I)
            val("MEMO") = ma1("MEMO", "")
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ma2.InsertData("T_SALES", val, True, False)
        End While
        val.Clear()

        ' ■T_SALES_DETAIL 売上詳細
        sql = "SELECT * FROM T_SALES_DETAIL"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("SALES_ID") = ma1("SALES_ID", -1I)
            val("PRODUCT_NO") = ma1("PRODUCT_NO", -1I)
            val("PRODUCT_ID") = ma1("PRODUCT_ID", -1I)
            val("PRODUCT_NAME") = ma1("PRODUCT_NAME", "")
            val("PRODUCT_KANA") = ma1("PRODUCT_KANA", "")
            val("AMOUNT") = ma1("AMOUNT", 0)
            val("COST") = ma1("COST", 0)
            val("PRICE") = ma1("PRICE", 0)
            ma2.InsertData("T_SALES_DETAIL", val, True, False)
        End While
        val.Clear()

        ' ■T_SCHEDULE スケジュール
        sql = "SELECT * FROM T_SCHEDULE"
        ma1.ExecuteReader(sql)

        While ma1.Read
            val("SCHEDULE_ID") = ma1("SCHEDULE_ID", -1I)
            ' START_DATE falls back to the text "20000101", not to the run timestamp used
            ' elsewhere.
            val("START_DATE") = ma1("START_DATE", "20000101")
            val("CUSTOMER_ID") = ma1("CUSTOMER_ID", -1I)
            val("CUSTOMER_NAME") = ma1("CUSTOMER_NAME", "")
            val("PLACE") = ma1("PLACE", "")
            val("TITLE") = ma1("TITLE", "")
            val("DETAIL") = ma1("DETAIL", "")
            val("STATUS") = ma1("STATUS", 0I)
            val("ALL_DAY_SETTING") = ma1("ALL_DAY_SETTING", 0I)
            val("CONTACT_TYPE_ID") = ma1("CONTACT_TYPE_ID", -1I)
            ' Wrapped in angle brackets in the same way as the contact TANTOU_ID.
            val("TANTOU_ID") = String.Format("<{0}>", ma1("TANTOU_ID", -1I))
            val("CONTACT_TYPE_ID") = ma1("CONTACT_TYPE_ID", -1I)
            val("REGISTER_CONTACT") = ma1("REGISTER_CONTACT", 0I)
            val("REGISTERED_CONTACT_ID") = ma1("REGISTERED_CONTACT_ID", -1I)
            ' Every copied schedule gets SHARE_TYPE 1 regardless of the source.
            val("SHARE_TYPE") = 1
            val("LST_ADD_DATE") = ma1("LST_ADD_DATE", lstAddDate)
            val("LST_UPD_DATE") = ma1("LST_UPD_DATE", lstAddDate)
            ma2.InsertData("T_SCHEDULE", val, True, False)
        End While
        val.Clear()

        ' ■M_INFO
        'ver2.0
        val("DATABASE_VERSION") = "2.0.0.0"
        ma2.UpdateData("M_INFO", val, True, False, False)

        ' Commit is called once, after every section and the version stamp.
        ma2.Commit()

    End Sub
End Module
End Namespace
