' Mirrors the Windows shell SHFILEINFO structure for interop; the two strings marshal inline as
' fixed character buffers of 260 and 80.
Imports System.Runtime.InteropServices

Namespace Old
''' <summary>
''' ファイル情報
''' </summary>
Public Structure SHFILEINFO
    Public hIcon As IntPtr
    Public iIcon As Integer
    Public dwAttributes As Integer
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
    Public szDisplayName As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)>
    Public szTypeName As String
End Structure
End Namespace
