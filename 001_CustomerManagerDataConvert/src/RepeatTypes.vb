''' <summary>
''' 繰り返し分類
''' </summary>
Public Enum RepeatTypes As Integer
    ''' <summary>
    ''' The old RepeatMode steps by 100 (EveryWeek = 200) and has EveryDay, which has no member
    ''' here, so old values need a mapping.
    ''' </summary>
    None = 0
    ''' <summary>毎週</summary>
    Weekly = 1
    ''' <summary>毎月</summary>
    Monthly = 2
    ''' <summary>毎月末日</summary>
    FixedMonthly = 3
    ''' <summary>特定月</summary>
    SpecifiedMonth = 4
    ''' <summary>毎年</summary>
    Yearly = 5
    ''' <summary>毎年末日</summary>
    FixedYearly = 6
    ''' <summary>不定期</summary>
    Irregular = 7
End Enum
