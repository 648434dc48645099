Namespace Old
''' <summary>
''' CSV出力項目名
''' </summary>
''' <remarks>Ver2.16005</remarks>
Public Enum CSVFieldName As Integer
    ''' <summary>顧客種類</summary>
    CustomerType = 0
    ''' <summary>顧客コード</summary>
    CustomerCode
    ''' <summary>名称</summary>
    CustomerName
    ''' <summary>ふりがな</summary>
    CustomerKana
    ''' <summary>略称</summary>
    CustomerRyaku
    ''' <summary>性別</summary>
    Gender
    ''' <summary>誕生日</summary>
    BirthDay

    ''' <summary>代表電話番号１</summary>
    Tel1
    ''' <summary>代表電話１種</summary>
    Tel1Memo
    ''' <summary>代表電話番号２</summary>
    Tel2
    ''' <summary>代表電話２種</summary>
    Tel2Memo

    ''' <summary>代表電話番号３</summary>
    Tel3
    ''' <summary>代表電話３種</summary>
    Tel3Memo

    ''' <summary>FAX番号</summary>
    Fax
    ''' <summary>メール</summary>
    Mail
    ''' <summary>モバイルメール</summary>
    MobileMail
    ''' <summary>郵便番号</summary>
    Zipcode
    ''' <summary>都道府県</summary>
    Pref
    ''' <summary>住所(市区町村)</summary>
    Address1
    ''' <summary>住所（番地等）</summary>
    Address2

    ''' <summary>URL</summary>
    URL

    ''' <summary>勤務先名称</summary>
    WorkplaceName
    ''' <summary>勤務先ナマエ</summary>
    WorkplaceKana
    ''' <summary>勤務先　部署</summary>
    WorkplaceUnit
    ''' <summary>勤務先　役職</summary>
    WorkplacePost
    ''' <summary>勤務先　電話</summary>
    WorkplaceTel
    ''' <summary>郵便番号（勤務先）</summary>
    WorkplaceZipcode
    ''' <summary>都道府県（勤務先）</summary>
    WorkplacePref
    ''' <summary>住所(市区町村)（勤務先）</summary>
    WorkplaceAddress1
    ''' <summary>住所（番地等）（勤務先）</summary>
    WorkplaceAddress2

    ''' <summary>特別日付1</summary>
    SpecialDay1
    ''' <summary>特別日付2</summary>
    SpecialDay2
    ''' <summary>特別日付3</summary>
    SpecialDay3

    ''' <summary>特記事項1</summary>
    SpecialText1
    ''' <summary>特記事項2</summary>
    SpecialText2
    ''' <summary>特記事項3</summary>
    SpecialText3
    ''' <summary>特記事項4</summary>
    SpecialText4
    ''' <summary>特記事項5</summary>
    SpecialText5
    ''' <summary>メモ1</summary>
    Memo1
    ''' <summary>メモ2</summary>
    Memo2
    ''' <summary>メモ3</summary>
    Memo3
    ''' <summary>担当者１基本種別</summary>
    Official1Type
    ''' <summary>担当者１名称</summary>
    Official1Name
    ''' <summary>担当者１ふりがな</summary>
    Official1Kana

    ''' <summary>担当者１電話番号</summary>
    Official1Tel
    ''' <summary>担当者１メール</summary>
    Official1Mail

    ''' <summary>担当者１所属会社</summary>
    Official1Company
    ''' <summary>担当者１部署</summary>
    Official1Unit
    ''' <summary>担当者１役職</summary>
    Official1Post
    ''' <summary>担当者１メモ</summary>
    Official1Memo
    ''' <summary>担当者2基本種別</summary>
    Official2Type
    ''' <summary>担当者2名称</summary>
    Official2Name
    ''' <summary>担当者2ふりがな</summary>
    Official2Kana

    ''' <summary>担当者2電話番号</summary>
    Official2Tel
    ''' <summary>担当者2メール</summary>
    Official2Mail

    ''' <summary>担当者2所属会社</summary>
    Official2Company
    ''' <summary>担当者2部署</summary>
    Official2Unit
    ''' <summary>担当者2役職</summary>
    Official2Post
    ''' <summary>担当者2メモ</summary>
    Official2Memo
    ''' <summary>担当者3ふりがな</summary>
    Official3Kana

    ''' <summary>担当者3電話番号</summary>
    Official3Tel
    ''' <summary>担当者3メール</summary>
    Official3Mail

    ''' <summary>担当者3所属会社</summary>
    Official3Company
    ''' <summary>担当者3基本種別</summary>
    Official3Type
    ''' <summary>担当者3名称</summary>
    Official3Name
    ''' <summary>担当者3部署</summary>
    Official3Unit
    ''' <summary>担当者3役職</summary>
    Official3Post
    ''' <summary>担当者3メモ</summary>
    Official3Memo
    ''' <summary>
    ''' LAST follows the fields with implicit numbering from 0, so its value equals the number of
    ''' fields before it and can serve as the column count.
    ''' </summary>
    LAST
End Enum

End Namespace
