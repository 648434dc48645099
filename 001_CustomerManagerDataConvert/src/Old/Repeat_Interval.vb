Namespace Old
''' <summary>
''' 繰り返し間隔
''' </summary>
Public Enum Repeat_Interval As Integer
    ''' <summary>繰り返しなし</summary>
    NONE = 0
    ''' <summary>毎日</summary>
    EVERY_DAY = 1
    ''' <summary>毎週</summary>
    EVERY_WEEK = 2
    ''' <summary>毎月</summary>
    EVERY_MONTH = 3
    ''' <summary>毎月末日</summary>
    EVERY_MONTH_END = 4
    ''' <summary>毎年</summary>
    EVERY_YEAR = 5
End Enum
End Namespace
