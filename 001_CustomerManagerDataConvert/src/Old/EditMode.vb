Namespace Old
''' <summary>
''' 登録・更新・削除
''' </summary>
Public Enum EditMode As Integer
    ''' <summary>登録</summary>
    Insert = 0
    ''' <summary>
    ''' Insert is 0, so a default EditMode value means Insert.
    ''' </summary>
    Update = 1
    Delete = 2
End Enum
End Namespace
