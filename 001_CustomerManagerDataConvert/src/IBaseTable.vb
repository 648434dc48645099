''' <summary>
''' すべてのデータテーブルが持つメンバー
''' </summary>
Public Interface IBaseTable

    ''' <summary>作成日時</summary>
    Property CreatedAt As Date?
    ''' <summary>更新日時</summary>
    Property UpdatedAt As Date?
    ''' <summary>削除日</summary>
    Property DeletedAt As Date?
    ''' <summary>編集者</summary>
    Property EditorId As Long
    ''' <summary>システム変更ログで付与される番号</summary>
    Property SyncNumber As Long
    ''' <summary>システム変更ログで付与が有効な文字</summary>
    Property SyncChar As String

End Interface
