''' <summary>
''' 閲覧履歴種別
''' </summary>
Public Enum FootprintsTypes As Long
    ''' <summary>
    ''' Menu button entries use the hundreds, stepping by 10 from 100 to 160, so every one stays
    ''' below the first search block.
    ''' </summary>
    MenuButtonCustomer = 100
    MenuButtonSupport = 110
    MenuButtonSchedule = 120
    MenuButtonSales = 130
    MenuButtonDailyReport = 140
    MenuButtonSummary = 150
    MenuButtonProject = 160

    ''' <summary>
    ''' Each search screen starts on a thousand boundary and its conditions follow in steps of 10;
    ''' the customer block runs from 1000 for the search itself to 1270 for its last condition, so a
    ''' new condition fits in the next free step before 2000.
    ''' </summary>
    CustomerSearch = 1000
    CustomerCondition50EM = 1010
    CustomerConditionType = 1020
    CustomerConditionCode = 1030
    CustomerConditionName = 1040
    CustomerConditionKana = 1050
    CustomerConditionPhoneNumber = 1060
    CustomerConditionFaxNumber = 1070
    CustomerConditionBirthDate = 1080
    CustomerConditionBirthMonth = 1090
    CustomerConditionGender = 1100
    CustomerConditionEstablishmentDate = 1110
    CustomerConditionCapital = 1120
    CustomerConditionEmail = 1130
    CustomerConditionMobileMail = 1140
    CustomerConditionGroup1 = 1150
    CustomerConditionGroup2 = 1160
    CustomerConditionPoatal = 1170
    CustomerConditionAddress = 1180
    CustomerConditionUser = 1190
    CustomerConditionWorkplaceName = 1200
    CustomerConditionWorkplaceKana = 1210
    CustomerConditionRegistedAt = 1220
    CustomerConditionSpecialDate = 1230
    CustomerConditionSpecialText = 1240
    CustomerConditionNote = 1250
    CustomerConditionSupportLastDate = 1260
    CustomerConditionLimit = 1270

    ''' <summary>
    ''' Routine and summary customer searches have no condition entries, yet each takes a whole
    ''' thousand of its own.
    ''' </summary>
    CustomerRoutineSearch = 2000
    CustomerSummarySearch = 3000

    ''' <summary>
    ''' Support conditions fill 4010 to 4080, and the four presets then take 5000 to 8000 as
    ''' separate thousand-aligned blocks.
    ''' </summary>
    SupportSearch = 4000
    SupportConditionCustomer = 4010
    SupportConditionType = 4020
    SupportConditionDate = 4030
    SupportConditionUser = 4040
    SupportConditionStatus = 4050
    SupportConditionKeyword = 4060
    SupportConditionLimitDate = 4070
    SupportConditionLimit = 4080
    SupportSearchPreset1 = 5000
    SupportSearchPreset2 = 6000
    SupportSearchPreset3 = 7000
    SupportSearchPreset4 = 8000

    ProjectSearch = 9000
    ProjectSearchCondition = 9010

    ''' <summary>
    ''' Sales values pass 9999, so the thousand-step layout simply continues upward; the Long
    ''' underlying type leaves ample room.
    ''' </summary>
    SalesSearch = 10000
    SalesConditionCustomer = 10010
    SalesConditionDate = 10020
    SalesConditionDateButtons = 10030
    SalesConditionUser = 10040
    SalesConditionTotal = 10050
    SalesConditionCount = 10060
    SalesConditionKeyword = 10070
    SalesConditionProductCode = 10080
    SalesConditionProductGroup = 10090
    SalesConditionCustomerGroup1 = 10100
    SalesConditionCustomerGroup2 = 10110
    SalesConditionNoneCustomer = 10120
    SalesConditionPaid = 10130
    SalesConditionLimit = 10140
    ''' <summary>
    ''' Analysis entries open their own block at 11000, with conditions stepping by 10, apart from
    ''' the 10000 sales search block.
    ''' </summary>
    SalesAnalysisOpen = 11000
    SalesAnalysisDate = 11010
    SalesAnalysisProduct = 11020
    SalesAnalysisCustomer = 11030
    SalesAnalysisUser = 11040

    ''' <summary>
    ''' Highest value so far; the next block in this layout would start at 13000.
    ''' </summary>
    SummarySearch = 12000
End Enum
