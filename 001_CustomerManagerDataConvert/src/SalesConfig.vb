''' <summary>
''' Keeps sales-related enumerations and process-wide tax and price settings in shared fields, with
''' defaults of 5 percent tax and floor rounding until Load runs. Load reads the first M_COMPANY row
''' for price digits, price rounding and system tax type, then the latest M_TAX rate dated on or
''' before the given day. From these it derives the inclusive-tax divisor and the display format
''' strings. AdjustPrice and AdjustTax apply the loaded rounding modes, so they reflect whichever
''' Load ran last.
''' </summary>
Public Class SalesConfig

    Public Enum ProductType As Integer
        DefProduct = 0
        SetProduct = 1
    End Enum

    Public Enum JobMode As Integer
        Insert = 0
        Update = 1
        Delete = 2
        Copy = 3
        Pass = 4
    End Enum

    Public Enum PassTyp As Integer
        One = 0
        All = 1
    End Enum

    Public Enum MenuMode As Integer
        Mitsumori = 0
        Order = 1
        Sales = 2
        Seikyu = 3
        Nyukin = 4
        Customer = 5
    End Enum

    Public Enum PriceTypes As Integer
        Taxation = 0
        NonTaxable = 9
    End Enum

    Public Enum ProductStatus As Integer
        Sales_On = 0
        Sales_Off = 9
    End Enum

    Public Enum DspMode As Integer
        List = 0
        Detail = 1
    End Enum

    Public Enum PriceType As Integer
        TaxOut = 0      '外税（空）
        TaxIn = 1       '内税（込）
        TaxNo = 2       '非課税（不要）
    End Enum

    Public Enum SystemTaxTypes As Integer
        None = -1
        '外税（空）
        Excluded = 0
        '内税（込）
        Included = 1
    End Enum

    Public Enum RoundType As Integer
        '切り捨て
        Floor = 1
        '切り上げ
        Ceiling = 2
        '四捨五入
        Round = 3
    End Enum

    Public Const List_Show_Max As Integer = 300
    Public Const List_Limit_Max As Integer = 5000

    ''' <summary>
    ''' The defaults 5 and 21 agree with the derivation in Load: (100 + 5) / 5 = 21.
    ''' </summary>
    Private Shared _tax As Decimal = 5
    Private Shared _reverseTax As Decimal = 21
    Private Shared _taxDigit As Integer = 0
    Private Shared _taxRound As RoundType = RoundType.Floor
    ''' <summary>
    ''' The escaped backslash is emitted literally before the grouped integer, so 1234567 formats as
    ''' a backslash followed by 1,234,567.
    ''' </summary>
    Private Shared _taxFormat As String = "\\#,0"
    Private Shared _priceDigit As Integer = 0
    Private Shared _priceRound As RoundType = RoundType.Floor
    Private Shared _priceFormat As String = "\\#,0"
    Private Shared _systemTaxType As SystemTaxTypes = SystemTaxTypes.None

    ''' <summary>
    ''' 消費税
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Tax() As Decimal
        Get
            Return _tax
        End Get
    End Property

    ''' <summary>
    ''' 消費税小数桁数
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property TaxDigit() As Integer
        Get
            Return _taxDigit
        End Get
    End Property

    ''' <summary>
    ''' 消費税端数処理
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property TaxRound() As RoundType
        Get
            Return _taxRound
        End Get
    End Property

    ''' <summary>
    ''' 消費税表示書式
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property TaxFormat() As String
        Get
            Return _taxFormat
        End Get
    End Property

    ''' <summary>
    ''' 内税用消費税
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ReverseTax() As Decimal
        Get
            Return _reverseTax
        End Get
    End Property

    ''' <summary>
    ''' 金額少数桁数
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property PriceDigit() As Integer
        Get
            Return _priceDigit
        End Get
    End Property

    ''' <summary>
    ''' 金額端数処理
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property PriceRound() As RoundType
        Get
            Return _priceRound
        End Get
    End Property


    ''' <summary>
    ''' 金額表示書式
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property PriceFormat() As String
        Get
            Return _priceFormat
        End Get
    End Property

    ''' <summary>
    ''' システムデータコンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Shared Sub New()
    End Sub


    Public Shared ReadOnly Property SystemTaxType() As SystemTaxTypes
        Get
            Return _systemTaxType
        End Get
    End Property

    ''' <summary>
    ''' 販売設定ロード
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub Load()
        ' Uses the current time, so today's effective tax rate is loaded.
        Load(Now)
    End Sub

    Public Shared Sub Load(dt As DateTime)
        ' Opens its own connection with ShareDenyWrite and disposes it when loading finishes.
        Using ma As New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
            Load(ma, dt)
        End Using
    End Sub

    ''' <summary>
    ''' 販売設定ロード
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub Load(ma As MDBAssist, dt As DateTime)
        Dim sql As String
        Dim sqlCompany As String
        Dim reverseTax As Double

        sqlCompany = "SELECT * FROM M_COMPANY"
        sql = "SELECT TOP 1 TAX_VALUE, TAX_ROUND FROM M_TAX " & _
              "WHERE TAX_DATE <= #{0:yyyy/MM/dd 23:59:59}# ORDER BY TAX_DATE DESC"
        ' The time part is fixed at 23:59:59, so every rate dated on the given day qualifies. For
        ' dt 2014/04/01 10:00 the literal becomes #2014/04/01 23:59:59#, and TOP 1 with DESC picks
        ' that day's row over an older one.
        sql = String.Format(sql, dt)

        ' Tax settings are reset before reading, so a missing M_TAX row falls back to 5 percent
        ' and floor rounding. Price digits, price rounding and system tax type are not reset, so
        ' they keep earlier values when M_COMPANY has no row.
        _tax = 5
        _reverseTax = 21
        _taxDigit = 0
        _taxRound = RoundType.Floor

        ma.ExecuteReader(sqlCompany)

        If ma.Read() Then
            _priceDigit = CInt(ma("PRICE_DIGIT", 0))
            _priceRound = CType(CInt(ma("PRICE_ROUND", 1)), RoundType)
            _systemTaxType = CType(CInt(ma("TAX_TYPE", -1)), SystemTaxTypes)
        End If

        ma.ExecuteReader(sql)
        If ma.Read() Then
            ' _taxDigit is forced to 0 regardless of the row, so tax is always shown and adjusted
            ' in whole units.
            _tax = CDec(ma("TAX_VALUE", 5))
            _taxDigit = 0
            _taxRound = CType(CInt(ma("TAX_ROUND", 1)), RoundType)
        End If

        '内税額計算
        reverseTax = CDbl((100 * ((100 + _tax) / CDec(100)) / _tax))
        _reverseTax = CDec(reverseTax)

        '消費税表示型
        _taxFormat = "#,0"
        For i As Integer = 0 To _taxDigit - 1
            If i = 0 Then _taxFormat += "."
            _taxFormat += "0"
        Next
        ' The percent sign is escaped so it prints literally and the value is not scaled by 100; a
        ' tax of 8 displays as 8%.
        _taxFormat += "\%"

        '金額表示型
        _priceFormat = "\\#,0"
        ' Appends one zero per price digit after a point, so PRICE_DIGIT 2 yields the pattern with
        ' .00 at the end.
        For i As Integer = 0 To _priceDigit - 1
            If i = 0 Then _priceFormat += "."
            _priceFormat += "0"
        Next
    End Sub

    ''' <summary>
    ''' The digit argument defaults to 0 and is independent of PriceDigit. Example for 123.45 with
    ''' digit 0: Floor gives 123, Ceiling gives 124 and Round gives 123. A stored rounding value
    ''' outside the three cases returns val unchanged.
    ''' </summary>
    Public Shared Function AdjustPrice(val As Decimal, Optional digit As Integer = 0) As Decimal
        Select Case _priceRound
            Case RoundType.Floor
                val = Floor(val, digit)
            Case RoundType.Ceiling
                val = Ceiling(val, digit)
            Case RoundType.Round
                val = Math.Round(val, digit, MidpointRounding.AwayFromZero)
        End Select
        Return val
    End Function

    ''' <summary>
    ''' Same selection as AdjustPrice but driven by _taxRound and always to whole units.
    ''' </summary>
    Public Shared Function AdjustTax(val As Decimal) As Decimal
        Dim digit As Integer = 0
        Select Case _taxRound
            Case RoundType.Floor
                val = Floor(val, digit)
            Case RoundType.Ceiling
                val = Ceiling(val, digit)
            Case RoundType.Round
                val = Math.Round(val, digit, MidpointRounding.AwayFromZero)
        End Select
        Return val
    End Function


    Private Shared Function Round(val As Decimal, digit As Integer) As Decimal
        Dim flg As Integer = If(CDec(0) <= val, 1, -1)

        val = val * CDec(flg)
        val = CDec(CDbl(val) * (10 ^ (digit - 1)))
        val = CDec(CDbl(val) + 0.5)       '五入
        val = Math.Floor(val)
        val = CDec(CDbl(val) / (10 ^ (digit - 1)))
        val = val * CDec(flg)

        Return val
    End Function

    ''' <summary>
    ''' Works on the magnitude and restores the sign, so negatives truncate toward zero: -12.34 with
    ''' digit 1 becomes -12.3. The scaling passes through Double, so Double precision limits apply.
    ''' </summary>
    Private Shared Function Floor(val As Decimal, digit As Integer) As Decimal
        Dim flg As Integer = If(CDec(0) <= val, 1, -1)

        val = val * CDec(flg)
        val = CDec(CDbl(val) * (10 ^ (digit)))
        val = Math.Floor(val)
        val = CDec(CDbl(val) / (10 ^ (digit)))
        val = val * CDec(flg)

        Return val
    End Function

    ''' <summary>
    ''' Rounds the magnitude up and restores the sign, so negatives move away from zero: -12.34 with
    ''' digit 0 becomes -13.
    ''' </summary>
    Private Shared Function Ceiling(val As Decimal, digit As Integer) As Decimal
        Dim flg As Integer = If(CDec(0) <= val, 1, -1)

        val = val * CDec(flg)
        val = CDec(CDbl(val) * (10 ^ (digit)))
        val = Math.Ceiling(val)
        val = CDec(CDbl(val) / (10 ^ (digit)))
        val = val * CDec(flg)

        Return val
    End Function


End Class
