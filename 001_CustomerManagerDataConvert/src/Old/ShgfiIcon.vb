Namespace Old
''' <summary>
''' アイコンサイズ
''' </summary>
Public Enum ShgfiIcon As Integer
    ''' <summary>
    ''' SmallIcon is 1 and LargeIcon is 0, so a default value means LargeIcon.
    ''' </summary>
    SmallIcon = 1
    LargeIcon = 0
End Enum
End Namespace
