' Names the master (M_) and transaction (T_) tables as string constants and adds shared helpers
' that read and write settings through MDBAssist connections. Readers open a ShareDenyWrite
' connection, while each setter first calls CheckWritePermission, then writes under ShareExclusive
' and commits. Several helpers come in pairs: one opens its own connection and delegates to an
' overload that takes the caller's open MDBAssist, so a batch of lookups can share one connection.
' Sales menu switches are cached in a shared field that is filled lazily from M_CONFIG, and
' GetNewCode builds the next date-prefixed document number.
Imports Fensavex.Db

Partial Public Class DataBase

#Region "マスター"

    Partial Public Class Master

#Region "M_CUSTOMER 顧客"
        ''' <summary>顧客マスタ</summary>
        Public Const Customer As String = "M_CUSTOMER"
#End Region

#Region "M_CUSTOMER_DETAIL 顧客詳細"
        ''' <summary>顧客マスタから拡張された情報</summary>
        Public Const CustomerDetail As String = "M_CUSTOMER_DETAIL"
#End Region

#Region "M_CUSTOMER_OTHER 顧客その他"
        ''' <summary>顧客マスタから拡張された補足情報(いれ物）</summary>
        Public Const CustomerOther As String = "M_CUSTOMER_OTHER"
#End Region

#Region "M_CUSTOMER_SPECIAL 顧客特殊"
        ''' <summary>顧客特殊</summary>
        Public Const CustomerSpecial As String = "M_CUSTOMER_SPECIAL"
#End Region

#Region "M_CUSTOMER_OFFICIAL 関係機関登録"
        ''' <summary>関係機関登録</summary>
        Public Const CustomerOfficial As String = "M_CUSTOMER_OFFICIAL"
#End Region

#Region "M_OFFICIAL_TYPE 関係機関種別"
        ''' <summary>関係機関種別</summary>
        Public Const OfficialType As String = "M_OFFICIAL_TYPE"
#End Region

#Region "M_CONTACT_FOLDER 問合せフォルダー"
        ''' <summary>問い合わせフォルダー</summary>
        Public Const ContactFolder As String = "M_CONTACT_FOLDER"
#End Region

#Region "M_JOB 受注ジョブ分類"
        Public Const Job As String = "M_JOB"
#End Region

#Region "M_GROUP 受注グループ"
        Public Const Group As String = "M_GROUP"
#End Region

#Region "M_SYSTEM システム"
        ''' <summary>システム</summary>
        Public Const System As String = "M_SYSTEM"
#End Region

#Region "M_INFO システム情報"
        ''' <summary>システム情報</summary>
        Public Const Info As String = "M_INFO"
#End Region

#Region "M_TANTOU 担当者"
        Public Const Tantou As String = "M_TANTOU"
#End Region

#Region "M_HOLIDAY 祝日"
        Public Const Holiday As String = "M_HOLIDAY"
#End Region

#Region "M_SEQUENCE シーケンス"
        ''' <summary>シーケンス</summary>
        Public Const Sequence As String = "M_SEQUENCE"
#End Region

        ''' <summary>選択可能項目取得用のコンボボックス選択SQL文</summary>
        Private Const SQL_FORMAT1 As String = "SELECT {0} AS ID, {1} AS NAME FROM {2} WHERE ENABLED = 1 {3} ORDER BY VAL({4}) ASC"

        ''' <summary>選択可能項目取得用のコンボボックス選択SQL文</summary>
        Private Const SQL_FORMAT2 As String = "SELECT {0} AS ID, {1} AS NAME FROM {2} WHERE ENABLED = 1 {3} ORDER BY {4}"


#Region "M_BUSINESS_TYPE 業態"
        Public Const BusinessType As String = "M_BUSINESS_TYPE"
#End Region

#Region "M_NEGOTIATE_TYPE 商談種別名"
        Public Const NegotiateType As String = "M_NEGOTIATE_TYPE"
#End Region

#Region "M_PRODUCT 商品"
        Public Const Product As String = "M_PRODUCT"
#End Region

#Region "M_PRODUCT_GROUP 商品グループ"
        Public Const ProductGroup As String = "M_PRODUCT_GROUP"
#End Region

#Region "M_COMPANY 家電メーカー"

        Public Const Company As String = "M_COMPANY"
#End Region

#Region "M_TAX 税"
        Public Const Tax As String = "M_TAX"
#End Region

#Region "M_PAYEE 請求先"
        Public Const Payee As String = "M_PAYEE"
#End Region

#Region "M_PRODUCT_SET セット商品"
        Public Const ProductSet As String = "M_PRODUCT_SET"
#End Region

#Region "M_MITSUMORI_STATUS 見積ステータス"
        Public Const MitsumoriStatus As String = "M_MITSUMORI_STATUS"
#End Region

#Region "M_ORDER_STATUS 受注ステータス"
        Public Const OrderStatus As String = "M_ORDER_STATUS"
#End Region

#Region "M_SALES_STATUS 売上ステータス"
        Public Const SalesStatus As String = "M_SALES_STATUS"
#End Region

#Region "M_SEIKYU_STATUS 請求ステータス"
        Public Const SeikyuStatus As String = "M_SEIKYU_STATUS"
#End Region

#Region "M_NYUKIN_STATUS 入金ステータス"
        Public Const NyukinStatus As String = "M_NYUKIN_STATUS"
#End Region

#Region "M_PRODUCT_STATUS 商品ステータス"
        Public Const ProductStatus As String = "M_PRODUCT_STATUS"
#End Region

#Region "M_NOUNYU_LIMIT 納入期限名"
        Public Const NounyuLimit As String = "M_NOUNYU_LIMIT"
#End Region

#Region "M_NOUNYU_BASYO 納入場所名"
        Public Const NounyuBasyo As String = "M_NOUNYU_BASYO"
#End Region

#Region "M_YUUKOU_LIMIT 有効期限名"
        Public Const YuukouLimit As String = "M_YUUKOU_LIMIT"
#End Region

#Region "M_SHIHARAI_JYOUKEN 支払条件名"
        Public Const ShiharaiJyouken As String = "M_SHIHARAI_JYOUKEN"
#End Region

#Region "M_JYUCHU_KAKUDO 受注確度名"
        Public Const JyuchuKakudo As String = "M_JYUCHU_KAKUDO"
#End Region

#Region "M_CUSTOMER_SALES 顧客見込み売上"
        ''' <summary>顧客見込み売上</summary>
        Public Const CustomerSales As String = "M_CUSTOMER_SALES"
#End Region

#Region "M_DEPOSIT_TYPE 入金区分"
        Public Const DepositType As String = "M_DEPOSIT_TYPE"
#End Region

#Region "M_SALES_TYPE 売上区分"
        Public Const SalesType As String = "M_SALES_TYPE"
#End Region

#Region "M_CONFIG コンフィグ"
        ''' <summary>コンフィグ</summary>
        Public Const Config As String = "M_CONFIG"
#End Region

        ''' <summary>問い合わせヘッダー取得</summary>
        Public Shared Function GetContactHeader() As String
            Dim s As String = ""
            ' Only a read is needed here, so the connection is opened ShareDenyWrite rather than
            ' exclusive.
            Using ma As New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
                s = CStr(ma.ExecuteScalar("CONTACT_HEADER", Master.System, "", "", ""))
            End Using

            ' An empty stored header falls back to a built-in template; CStr of a null result is
            ' also "" in VB, so a missing value takes this branch too.
            If s = "" Then
                Dim line As String = ""
                ' Padding an empty string to width 35 with the dash character yields a rule line
                ' of 35 dashes; the same line closes the header below.
                line = line.PadRight(35, "―"c)
                s = s & line & vbCrLf
                ' The brace tokens such as {Y} and {TANTOU} stay literal here; this method only
                ' supplies the template text.
                line = "記述日時:{Y}/{MO}/{D} {H}:{MI}:{S}"
                s = s & line & vbCrLf
                line = "対応分類:{CONTACT_TYPE}"
                s = s & line & vbCrLf
                line = "ご担当者：{TANTOU}　　　　　　記録者:{WRITER}"
                s = s & line & vbCrLf
                line = ""
                line = line.PadRight(35, "―"c)
                ' The closing rule is followed by a blank line so that text written after the
                ' header starts one line below it.
                s = s & line & vbCrLf & vbCrLf
            End If
            Return s
        End Function

        ''' <summary>問い合わせヘッダー保存</summary>
        Public Shared Sub SetContactHeader(ByVal text As String)
            ' When permission is refused the new header is silently dropped; the method returns
            ' without any write.
            If Not DataBase.CheckWritePermission(True) Then
                Return
            End If

            Dim p As New Dictionary(Of String, Object)
            p("CONTACT_HEADER") = text
            Using ma As New MDBAssist(MDBAssist.OpenMode.ShareExclusive)
                ' The update is passed an empty condition string and goes to M_SYSTEM, the same
                ' table GetContactHeader reads from.
                ma.UpdateData(Master.System, p, "", True, False)
                ' The change is committed before the Using block disposes the connection.
                ma.Commit()
            End Using
        End Sub

        ''' <summary>日報テンプレート取得</summary>
        Public Shared Function GetDailyReportTemplate() As String
            Dim s As String = ""
            Using ma As New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
                s = CStr(ma.ExecuteScalar("REPORT_TEMPLATE", Master.System, "", "", ""))
            End Using

            ' IsNullOrEmpty covers both a null scalar and an empty stored template, and either one
            ' gets the built-in default.
            If Not String.IsNullOrEmpty(s) Then
                Return s
            End If

            ' The default is three headings, each followed by two lines holding only a full-width
            ' space, giving the writer room under each heading.
            s = "本日の作業内容" & vbCrLf & "　" & vbCrLf & "　" & vbCrLf &
                "次回の作業内容" & vbCrLf & "　" & vbCrLf & "　" & vbCrLf &
                "連絡事項" & vbCrLf & "　" & vbCrLf & "　"
            Return s
        End Function

        ''' <summary>日報テンプレート保存</summary>
        Public Shared Sub SetDailyReportTemplate(ByVal text As String)
            ' As with SetContactHeader, a refused permission check leaves the stored template
            ' unchanged.
            If Not DataBase.CheckWritePermission(True) Then
                Return
            End If

            Dim p As New Dictionary(Of String, Object)
            p("REPORT_TEMPLATE") = text
            Using ma As New MDBAssist(MDBAssist.OpenMode.ShareExclusive)
                ma.UpdateData(Master.System, p, "", True, False)
                ma.Commit()
            End Using
        End Sub

        ''' <summary>担当者IDの文字列を数値の配列に分割</summary>
        Public Shared Function SplitTantouIdToIntgers(ByVal tantou_id As String) As Integer()
            ' A null id string is treated as empty, which ends in an empty array rather than an
            ' exception.
            If tantou_id Is Nothing Then
                tantou_id = ""
            End If

            ' Ids are stored as bracketed tokens; for example "<3><12>" becomes "3,12" and then
            ' the array {3, 12}.
            Dim s As String = tantou_id.Replace("><", ",").Replace("<", "").Replace(">", "")
            Dim ids As String() = s.Split(","c)
            Dim list As New List(Of Integer)
            For Each id As String In ids
                ' Non-numeric pieces, including the single "" left by empty input, are skipped, so
                ' malformed tokens drop out instead of raising an error.
                If IsNumeric(id) Then
                    list.Add(CInt(id))
                End If
            Next
            Return list.ToArray
        End Function

        ''' <summary>担当者名取得</summary>
        Public Shared Function GetTantouNames(ByVal tantou_id As String) As String()
            Dim r As String() = Nothing
            Using ma As New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
                ' The connection is opened here and handed to the overload, which does the lookups
                ' on it.
                r = GetTantouNames(ma, tantou_id)
            End Using
            Return r
        End Function

        ''' <summary>担当者名取得</summary>
        ''' <param name="ma">使用中のMDBAssistオブジェクト</param>
        Public Shared Function GetTantouNames(ByVal ma As MDBAssist, ByVal tantou_id As String) As String()
            Dim list As New List(Of String)
            ' Names are returned in the same order as the ids appear in the string.
            Dim ids As Integer() = SplitTantouIdToIntgers(tantou_id)
            For Each id As Integer In ids
                Dim name As String = ""
                ' The id -1 stands for everyone and is mapped to 全員 without a table lookup.
                If id = -1 Then
                    name = "全員"
                Else
                    ' Each other id costs one scalar query on M_TANTOU; the id is concatenated
                    ' into the condition, which stays numeric because it comes from an Integer.
                    name = CStr(ma.ExecuteScalar("TANTOU_NAME", Tantou, "TANTOU_ID = " & id.ToString, "", ""))
                End If
                list.Add(name)
            Next

            ' If no valid id was found, the result is a single 全員 entry, so callers never receive
            ' an empty array.
            If list.Count <= 0 Then
                list.Add("全員")
            End If
            Return list.ToArray
        End Function

        ''' <summary>顧客の担当者名取得</summary>
        Public Shared Function GetCustomerTantouName(ByVal customer_id As Long, ByRef tantou_id As String) As String
            Dim r As String = ""
            Using ma As New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
                r = GetCustomerTantouName(ma, customer_id, tantou_id)
            End Using
            Return r
        End Function

        ''' <summary>顧客の担当者名取得</summary>
        ''' <param name="ma">使用中のMDBAssistオブジェクト</param>
        Public Shared Function GetCustomerTantouName(ByVal ma As MDBAssist, ByVal customer_id As Long, ByRef tantou_id As String) As String
            ' The "<-1>" passed as the last argument, when it is what comes back, splits to the id
            ' -1 and so yields 全員. The raw id string is also handed back through the ByRef
            ' tantou_id for the caller.
            tantou_id = CStr(ma.ExecuteScalar("TANTOU_ID", CustomerOther, "CUSTOMER_ID = " & customer_id.ToString, "", "<-1>"))
            Dim names As String() = GetTantouNames(ma, tantou_id)
            ' Multiple names are joined with a comma and a space, for example "A, B".
            Return String.Join(", ", names)
        End Function

        ''' <summary>
        ''' -1 marks the cache as not yet loaded; each Use property reloads while it stays negative.
        ''' </summary>
        Private Shared _salesMenuSelect As Integer = -1

        ''' <summary>メニュー選択の再読込</summary>
        Public Shared Sub SalesMenuSelectRelaod()
            Using ma As New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
                ' Every row of M_CONFIG is read and each one overwrites the cached value, so the
                ' last row returned decides the setting.
                ma.ExecuteReader("SELECT * FROM M_CONFIG")
                While ma.Read
                    _salesMenuSelect = CInt(ma("MENU_SELECT", -1))
                    ' A missing or -1 MENU_SELECT becomes 31, which turns on all five
                    ' SalesMenuSelects bits (1+2+4+8+16). If M_CONFIG has no rows, the field stays
                    ' -1 and the next property access queries again.
                    If _salesMenuSelect = -1 Then
                        _salesMenuSelect = 31
                    End If
                End While
            End Using
        End Sub

        Public Shared ReadOnly Property UseMitsumori As Boolean
            Get
                ' Lazy load: the first access triggers the read, and later accesses use the cached
                ' bits.
                If _salesMenuSelect < 0 Then
                    SalesMenuSelectRelaod()
                End If
                ' A bitwise And tests one flag; for example, a stored 5 (1+4) enables Mitsumori
                ' and Sales but not Order.
                Return 0 < (_salesMenuSelect And SalesMenuSelects.Mitsumori)
            End Get
        End Property

        Public Shared ReadOnly Property UseOrder As Boolean
            Get
                If _salesMenuSelect < 0 Then
                    SalesMenuSelectRelaod()
                End If
                ' Same test with bit 2 (Order).
                Return 0 < (_salesMenuSelect And SalesMenuSelects.Order)
            End Get
        End Property

        Public Shared ReadOnly Property UseSeikyu As Boolean
            Get
                If _salesMenuSelect < 0 Then
                    SalesMenuSelectRelaod()
                End If
                ' Same test with bit 8 (Seikyu).
                Return 0 < (_salesMenuSelect And SalesMenuSelects.Seikyu)
            End Get
        End Property

        Public Shared ReadOnly Property UseNyukin As Boolean
            Get
                If _salesMenuSelect < 0 Then
                    SalesMenuSelectRelaod()
                End If
                ' Same test with bit 16 (Nyukin).
                Return 0 < (_salesMenuSelect And SalesMenuSelects.Nyukin)
            End Get
        End Property

    End Class

#End Region

#Region "Dataクラス"
    Partial Public Class Data

#Region "分割前"

#Region "T_CONTACT_HEAD お客様来店来社記録"
        Public Const ContactHead As String = "T_CONTACT_HEAD"
#End Region

#Region "T_CONTACT_BODY お客様来店来社記録内容"
        Public Const ContactBody As String = "T_CONTACT_BODY"
#End Region

#Region "T_SCHEDULE スケジュール"
        Public Const Schedule As String = "T_SCHEDULE"
#End Region

#Region "T_EVENT イベント"
        Public Const [Event] As String = "T_EVENT"
#End Region

#Region "T_EVENT_DATA イベント付帯情報"
        Public Const EventData As String = "T_EVENT_DATA"
#End Region

#Region "T_REPORT レポート"
        Public Const Report As String = "T_REPORT"
#End Region

#Region "T_REPORT_COMMENT レポートコメント"
        Public Const ReportComment As String = "T_REPORT_COMMENT"
#End Region

#Region "T_OPEN_COUNTER 見た回数"
        Public Const OpenCounter As String = "T_OPEN_COUNTER"
#End Region

#Region "T_PROJECT 案件"
        Public Const Project As String = "T_PROJECT"
#End Region

#Region "T_PROJECT_DETAIL 案件詳細"
        Public Const ProjectDetail As String = "T_PROJECT_DETAIL"
#End Region

#Region "T_PROJECT_MITSUMORI 案件に紐ずく見積No"
        Public Const ProjectMitsumori As String = "T_PROJECT_MITSUMORI"
#End Region

#Region "T_PROJECT_COMMENT 案件コメント"
        Public Const ProjectComment As String = "T_PROJECT_COMMENT"
#End Region

#Region "T_PROJECT_COMMENT_STATUS 案件コメントステータス"
        Public Const ProjectCommentStatus As String = "T_PROJECT_COMMENT_STATUS"
#End Region
#End Region

#Region "分割後"

#Region "T_SALES 売上"
        Public Const Sales As String = "T_SALES"
#End Region

#Region "T_SALES_DETAIL 売上商品"
        Public Const SalesDetail As String = "T_SALES_DETAIL"
#End Region

#Region "T_MITSUMORI 見積"
        Public Const Mitsumori As String = "T_MITSUMORI"
#End Region

#Region "T_MITSUMORI_Detail 見積商品"
        Public Const MitsumoriDetail As String = "T_MITSUMORI_DETAIL"
#End Region

#Region "T_MITSUMORI_PRINT 見積印刷"
        Public Const MitsumoriPrint As String = "T_MITSUMORI_PRINT"
#End Region

#Region "T_ORDER 受注"
        Public Const Order As String = "T_ORDER"
#End Region

#Region "T_ORDER_DETAIL 受注商品"
        Public Const OrderDetail As String = "T_ORDER_DETAIL"
#End Region

#Region "T_SEIKYU 請求"
        Public Const Seikyu As String = "T_SEIKYU"
#End Region

#Region "T_SEIKYU_DETAIL 請求商品"
        Public Const SeikyuDetail As String = "T_SEIKYU_DETAIL"
#End Region

#Region "T_NYUKIN 入金"
        Public Const Nyukin As String = "T_NYUKIN"
#End Region

#Region "T_NYUKIN_DETAIL 入金商品"
        Public Const NyukinDetail As String = "T_NYUKIN_DETAIL"
#End Region

#Region "T_REGULAR 定期"
        Public Const Regular As String = "T_REGULAR"
#End Region

#Region "T_REGULAR_DATA 定期データ"
        Public Const RegularData As String = "T_REGULAR_DATA"
#End Region

#Region "T_REGULAR_PATTERN 定期パターン"
        Public Const RegularPattern As String = "T_REGULAR_PATTERN"
#End Region

#Region "T_REGULAR_PATTERN_DETAIL 定期パターン詳細"
        Public Const RegularPatternDetail As String = "T_REGULAR_PATTERN_DETAIL"
#End Region

#Region "T_REGULAR_ORDER 定期受注"
        Public Const RegularOrder As String = "T_REGULAR_ORDER"
#End Region

#Region "T_REGULAR_SALES 定期売上"
        Public Const RegularSales As String = "T_REGULAR_SALES"
#End Region

#Region "T_REGULAR_SEIKYU 定期請求"
        Public Const RegularSeikyu As String = "T_REGULAR_SEIKYU"
#End Region

#Region "T_MITSUMORI_ORDER 見積に対する発注"
        ''' <summary>見積に対する発注</summary>
        Public Const MitsumoriOrder As String = "T_MITSUMORI_ORDER"
#End Region

#Region "T_ORDER_SALES 発注に対する売上"
        ''' <summary>発注に対する売上</summary>
        Public Const OrderSales As String = "T_ORDER_SALES"
#End Region

#Region "T_SALES_SEIKYU 売上に対する請求"
        ''' <summary>売上に対する請求</summary>
        Public Const SalesSeikyu As String = "T_SALES_SEIKYU"
#End Region

#Region "T_SEIKYU_NYUKIN 請求に対する入金"
        ''' <summary>請求に対する入金</summary>
        Public Const SeikyuNyukin As String = "T_SEIKYU_NYUKIN"
#End Region



#Region "T_SEIKYU_PRINT 請求印刷"
        Public Const SeikyuPrint As String = "T_SEIKYU_PRINT"
#End Region

#Region "T_ORDER_PRINT 受注印刷"
        Public Const OrderPrint As String = "T_ORDER_PRINT"
#End Region

#Region "T_SALES_PRINT 売上印刷"
        Public Const SalesPrint As String = "T_SALES_PRINT"
#End Region

#End Region

        ''' <summary>商品名取得</summary>
        ''' <param name="ma">使用中のMDBAssistオブジェクト</param>
        ''' <param name="sales_id">対象のID</param>
        Public Shared Function GetSalesProductNames(ByVal ma As MDBAssist, ByVal sales_id As Long) As String()
            Dim s = ""
            Dim list As New List(Of String)
            ' The SQL is written as an XML literal, and .Value returns its text; SALES_ID is bound
            ' as a parameter rather than concatenated.
            s = <SQL>
 SELECT
   *
 FROM
   T_SALES_DETAIL
 WHERE
   SALES_ID = @wh_SALES_ID
 ORDER BY
   PRODUCT_NO ASC
 
 </SQL>.Value

            Dim p As New Dictionary(Of String, Object)
            p("@wh_SALES_ID") = sales_id
            ' The reader stays on the caller's MDBAssist, so the caller owns the connection and
            ' its lifetime.
            ma.ExecuteReader(s, p)
            While ma.Read
                ' A row without PRODUCT_NAME contributes "", keeping one entry per detail row in
                ' PRODUCT_NO order.
                Dim product_name As String = ma("PRODUCT_NAME", "")
                list.Add(product_name)
            End While
            Return list.ToArray
        End Function

        ''' <summary>商品名取得</summary>
        ''' <param name="ma">使用中のMDBAssistオブジェクト</param>
        ''' <param name="tblnam">明細テーブル</param>
        ''' <param name="id">対象のID</param>
        Public Shared Function GetProductNames(ByVal ma As MDBAssist, ByVal tblnam As String, ByVal id As Long) As String()
            Dim sql = "SELECT * FROM {0} WHERE {1} = @wh_ID ORDER BY PRODUCT_NO ASC"

            Dim list As New List(Of String)
            ' The detail table decides which foreign-key column is matched. For example, the order
            ' detail table is filtered by ORDER_ID.
            Select Case tblnam
                Case MitsumoriDetail
                    sql = String.Format(sql, tblnam, "MITSUMORI_ID")
                Case OrderDetail
                    sql = String.Format(sql, tblnam, "ORDER_ID")
                Case SalesDetail
                    sql = String.Format(sql, tblnam, "SALES_ID")
                Case SeikyuDetail
                    sql = String.Format(sql, tblnam, "SEIKYU_ID")
            End Select

            Dim p As New Dictionary(Of String, Object)
            p("@wh_SALES_ID") = id
            ma.ExecuteReader(sql, p)
            While ma.Read
                Dim product_name As String = ma("PRODUCT_NAME", "")
                list.Add(product_name)
            End While
            Return list.ToArray
        End Function

        ''' <summary>新しいNummber取得</summary>
        ''' <param name="target_date">対象日付</param>
        Public Shared Function GetNewCode(ByVal tblnam As String, ByVal target_date As String) As String
            Dim r As String = ""
            Using ma As New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
                ' Opens a read-only connection and lets the overload do the work on it.
                r = GetNewCode(ma, tblnam, target_date)
            End Using
            Return r
        End Function

        ''' <summary>新しいNummber取得</summary>
        ''' <param name="target_date">対象日付</param>
        Public Shared Function GetNewCode(ByVal ma As MDBAssist, ByVal tblnam As String, ByVal target_date As String) As String
            Dim c As String = ""

            Dim sql As String
            ' VAL turns the code text into a number, and the DESC sort puts the largest existing
            ' code for that prefix first, so only the first row is needed.
            sql = " SELECT {0} FROM {1} WHERE {0} LIKE @wh_CODE ORDER BY VAL({0}) DESC"
            Select Case tblnam
                Case Mitsumori
                    c = "MITSUMORI_CODE"
                Case Order
                    c = "ORDER_CODE"
                Case Sales
                    c = "SALES_CODE"
                Case Seikyu
                    c = "SEIKYU_CODE"
                Case Nyukin
                    c = "NYUKIN_CODE"
            End Select
            ' {0} appears twice in the format, so the code column fills both the SELECT list and
            ' the LIKE and ORDER BY positions.
            sql = String.Format(sql, c, tblnam)

            Dim p As New Dictionary(Of String, Object)
            ' The LIKE pattern matches every code that starts with target_date.
            p("@wh_CODE") = target_date & "%"
            ' With no matching code, the first serial for the prefix is 0001.
            Dim result = target_date & "0001"

            ma.ExecuteReader(sql, p)
            If ma.Read Then
                '同じ日付が存在する
                Dim s As String = ma.Item(c, "yyyyMMdd0000")
                ' The serial is everything after the first eight characters, which assumes
                ' target_date is an eight-character date prefix.
                s = s.Substring(8, s.Length - 8)

                ' For example, a highest suffix of 0012 gives 0013. Serials stop at 9999. If the
                ' highest suffix is 9999 or more, or is not numeric, the result stays at serial
                ' 0001.
                If IsNumeric(s) AndAlso CDbl(s) < 9999 Then
                    ' CDec plus one and the "0000" format keep the serial zero-padded to four
                    ' digits.
                    s = (CDec(s) + 1D).ToString("0000")
                    result = target_date & s
                End If
            End If
            Return result
        End Function

    End Class
#End Region

End Class
