' Gives zero-based column positions in the postal address CSV; Length, 9, is the column count, not
' a column.
Namespace Old
''' <summary>
''' 販売管理クライアント従来バージョン
''' </summary>
''' <remarks>住所郵便データベース(KENAll.csv)の情報が無い時にインストールされる買い得サンプルのcsvファイルカラム</remarks>
Public Enum KenAllCsvIndex As Integer
    Id = 0
    OldZip = 1
    Zip = 2
    PrefKana = 3
    CityKana = 4
    TownKana = 5
    PrefName = 6
    CityName = 7
    TownName = 8
    Length = 9
End Enum
End Namespace
