' Numbers the folder icon kinds, from 0 for all up to 4 for personal.
Namespace Old
''' <summary>
''' フォルダアイコンの種別
''' </summary>
Public Enum FolderImage As Integer
    All = 0
    Tray = 1
    PublicClose = 2
    PublicOpen = 3
    Personal = 4
End Enum
End Namespace
