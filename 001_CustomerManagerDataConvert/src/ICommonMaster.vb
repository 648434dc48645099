''' <summary>
''' 汎用マスタ、複合マスタなどの共通項目宣言
''' </summary>
Public Interface ICommonMaster

    ''' <summary>コード</summary>
    Property Code As String
    ''' <summary>名称</summary>
    Property Name As String


End Interface
