''' <summary>
''' 性別分類
''' </summary>
Public Enum Genders As Integer
    ''' <summary>
    ''' None is 0, the default of an uninitialised field; NotSet is a separate stored value, 1.
    ''' </summary>
    None = 0
    NotSet = 1
    Male = 2
    Female = 3
End Enum
