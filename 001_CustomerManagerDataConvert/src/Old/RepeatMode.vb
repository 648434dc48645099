Namespace Old
''' <summary>
''' 定期発生モード
''' </summary>
Public Enum RepeatMode As Integer
    ''' <summary>無し</summary>
    None
    ''' <summary>毎日</summary>
    EveryDay = 100
    ''' <summary>毎週</summary>
    EveryWeek = 200
    ''' <summary>曜日指定</summary>
    ConstantWeek = 300

    ''' <summary>毎月：日にち指定</summary>
    EveryMonth = 400
    ''' <summary>毎月：曜日指定</summary>
    ConstantMonth = 500
    ''' <summary>特定月</summary>
    SelectMonth = 600

    ''' <summary>毎年：日にち指定</summary>
    EveryYear = 700
    ''' <summary>毎年：曜日指定</summary>
    ConstantYear = 800

    ''' <summary>不定期</summary>
    Irregular = 900
End Enum
End Namespace
