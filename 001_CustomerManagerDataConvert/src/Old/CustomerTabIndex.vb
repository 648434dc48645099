Namespace Old
''' <summary>
''' タブインデックス
''' </summary>
Public Enum CustomerTabIndex As Integer
    ''' <summary>基本情報</summary>
    Basic = 0
    ''' <summary>その他</summary>
    Other
    ''' <summary>相手先担当者</summary>
    Official
    ''' <summary>連絡先</summary>
    Contact
    ''' <summary>スケジュール</summary>
    Schedule
    ''' <summary>案件</summary>
    [Event]
    ''' <summary>売上</summary>
    Sales
    ''' <summary>集計</summary>
    Summary
End Enum
End Namespace
