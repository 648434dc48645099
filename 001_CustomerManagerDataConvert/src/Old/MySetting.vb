' Holds process-wide settings in shared members: folder and file paths, text encodings, flags and
' the main form. The shared constructor computes the stored paths once, from the executable's
' directory and the per-user and all-users application-data folders, and creates the per-user
' folder if it is missing. The path properties are read-only, and only that constructor assigns
' their fields. DownloadType, ShowErrorMessage, IsTrial, ForceExit and MainForm are writable
' shared state. AddHistory and GetHistories keep a most-recent-first list of up to five database
' paths in a UTF-8 text file under the application folder.
Imports System.Text
Imports System.IO

Namespace Old
Public Class MySetting
    Public Sub New()
    End Sub

    ''' <summary>
    ''' 自己実行パスを返す
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ProgramFolder() As String
        Get
            Return _programFolder
        End Get
    End Property
    Private Shared _programFolder As String = ""

    ''' <summary>
    ''' アプリケーションフォルダを返す
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ApplicationFolder() As String
        Get
            Return _applicationFolder
        End Get
    End Property
    Private Shared _applicationFolder As String = ""


    ''' <summary>
    ''' アプリケーション名を返す
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ApplicationName() As String
        Get
            Return _applicationName
        End Get
    End Property
    Private Shared _applicationName As String = ""

    ''' <summary>
    ''' 共通アプリケーションフォルダ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property CommonApplicationFolder() As String
        Get
            Return _commonApplicationFolder
        End Get
    End Property
    Private Shared _commonApplicationFolder As String = ""


    ''' <summary>
    ''' ShiftJIS用のEncoding
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ShiftJisEncoding() As Encoding
        Get
            Return _shiftJisEncoding
        End Get
    End Property
    Private Shared _shiftJisEncoding As Encoding = Nothing

    ''' <summary>
    ''' UTF8(BOM無し)用のEncoding
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Utf8Encoding() As Encoding
        Get
            Return _utf8Encoding
        End Get
    End Property
    ''' <summary>
    ''' Built in the shared constructor with UTF8Encoding(False), so text written with it has no
    ''' byte-order mark; the history file is read and written with it.
    ''' </summary>
    Private Shared _utf8Encoding As Encoding = Nothing

    ''' <summary>
    ''' アイコンのファイル名を返す
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property IconFilename() As String
        Get
            Return _iconFilename
        End Get
    End Property
    Private Shared _iconFilename As String = ""

    ''' <summary>
    ''' iniファイルのファイル名を返す
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property IniFilename() As String
        Get
            Return _iniFilename
        End Get
    End Property
    Private Shared _iniFilename As String = ""

    ''' <summary>
    ''' 郵便番号データのファイル名
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property AddressFilename() As String
        Get
            ' Returns a bare file name with no folder, so callers have to combine it with a
            ' directory themselves.
            Return "KEN_ALL.CSV"
        End Get
    End Property

    ''' <summary>
    ''' 空のデータベースファイル名
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property WhiteDataBaseFilename() As String
        Get
            Return _whiteDataBaseFilename
        End Get
    End Property
    Private Shared _whiteDataBaseFilename As String = ""

    ''' <summary>
    ''' 旧データベースファイル名
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property OldDataBase() As String
        Get
            Return _OldDataBase
        End Get
    End Property
    Private Shared _OldDataBase As String = ""

    ''' <summary>
    ''' dbのデフォルトパス
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DefaultDataBaseFilename() As String
        Get
            Return _defaultDataBasePath
        End Get
    End Property
    Private Shared _defaultDataBasePath As String = ""

    ''' <summary>
    ''' データベースのプロダクトコード
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ProductCode() As String
        Get
            Return _productCode
        End Get
    End Property
    Private Shared _productCode As String = ""

    ''' <summary>
    ''' データベースのパスワード
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DataBasePassword() As String
        Get
            Return "<DATABASE_PASSWORD>"
        End Get
    End Property

    ''' <summary>
    ''' ダウンロード方式
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property DownloadType() As Integer
        Get
            Return _downLoadType
        End Get
        Set(ByVal value As Integer)
            _downLoadType = value
        End Set
    End Property
    ''' <summary>
    ''' Starts at 1. Like the other writable shared settings here, an assignment is seen by every
    ''' caller in the process and is not persisted by this class.
    ''' </summary>
    Private Shared _downLoadType As Integer = 1

    ''' <summary>
    ''' ダウンロード完了時にエラーメッセージを表示するか
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property ShowErrorMessage() As Boolean
        Get
            Return _showErrorMessage
        End Get
        Set(ByVal value As Boolean)
            _showErrorMessage = value
        End Set
    End Property
    Private Shared _showErrorMessage As Boolean = True

    ''' <summary>
    ''' ライセンスファイルの場所
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property LicenseFileName() As String
        Get
            Return _licenseFilenName
        End Get
    End Property
    Private Shared _licenseFilenName As String = ""


    Public Shared Property IsTrial() As Boolean
        Get
            Return _isTrial
        End Get
        Set(ByVal value As Boolean)
            _isTrial = value
        End Set
    End Property
    Private Shared _isTrial As Boolean = False

    Public Shared ReadOnly Property TrialLimitRegistry() As String
        Get
            Return _trialLimitRegistry
        End Get
    End Property
    Private Shared _trialLimitRegistry As String = ""

    Public Shared Property ForceExit() As Boolean
        Get
            Return _forceExit
        End Get
        Set(ByVal value As Boolean)
            _forceExit = value
        End Set
    End Property
    Private Shared _forceExit As Boolean = False

    Public Shared Property MainForm() As Form
        Get
            Return _mainForm
        End Get
        Set(ByVal value As Form)
            _mainForm = value
        End Set
    End Property
    ''' <summary>
    ''' Holds a Windows Forms Form set by callers; it stays Nothing until assigned.
    ''' </summary>
    Private Shared _mainForm As Form = Nothing


    ''' <summary>
    ''' 引き継ぎファイル名
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property TakeOverFileName() As String
        Get
            Return _takeOverFileName
        End Get
    End Property
    Private Shared _takeOverFileName As String = ""

    ''' <summary>
    ''' サイクル処理記録ログ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DataBaseHistoryFileName() As String
        Get
            ' Computed on each access from ApplicationFolder, so it follows whatever folder the
            ' shared constructor produced.
            Return ApplicationFolder & "\dbhistory.list"
        End Get
    End Property

    ''' <summary>
    ''' Runs once, before the first access to any shared member. The shared field initializers above
    ''' run first, and this body then overwrites them.
    ''' </summary>
    Shared Sub New()
        ' DirectoryPath is the folder holding the running executable, so the icon and bundled data
        ' paths resolve next to it.
        _programFolder = My.Application.Info.DirectoryPath
        ' If GetEncoding throws here, the class fails to initialize, and every later access raises
        ' TypeInitializationException.
        _shiftJisEncoding = Encoding.GetEncoding("Shift-JIS")
        _utf8Encoding = New UTF8Encoding(False)

        ' アプリケーションフォルダの作成
        _commonApplicationFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\FENSAVEX\"
        _trialLimitRegistry = "SOFTWARE\FENSAVEX\"
        _applicationFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\FENSAVEX\"
        _commonApplicationFolder &= ApplicationName
        _applicationFolder &= ApplicationName
        _trialLimitRegistry &= ApplicationName
        ' These two values depend on the folders just computed, so they must stay after the
        ' ApplicationName appends.
        _licenseFilenName = CommonApplicationFolder & "\.errorlog"
        _takeOverFileName = ApplicationFolder + "takeover.bin"

        ' Only the per-user folder is created here; the common folder and the Data folder under
        ' ProgramFolder are not created by this code.
        If Not Directory.Exists(ApplicationFolder) Then Directory.CreateDirectory(ApplicationFolder)

        ' The ini, icon and default database names are built from AssemblyName, so renaming the
        ' assembly changes those file names.
        _iniFilename = ApplicationFolder & "" & My.Application.Info.AssemblyName & ".ini"
        _iconFilename = ProgramFolder & "\" & My.Application.Info.AssemblyName & ".ico"
        _OldDataBase = ProgramFolder + "\Data\" + "OldDataBase.dll"
        _whiteDataBaseFilename = ApplicationFolder + "WhiteDataBase.dll"
        _defaultDataBasePath = ApplicationFolder + My.Application.Info.AssemblyName & ".dat"
    End Sub

    ''' <summary>
    ''' Moves newPath to the front of the history file and keeps at most five entries. The file is
    ''' read fully, the first equal entry is removed, newPath is inserted at index 0, the tail is
    ''' trimmed and the whole file is rewritten. Example: with A,B,C,D,E stored, adding C gives
    ''' C,A,B,D,E, and adding F gives F,A,B,C,D. The comparison is exact and case-sensitive.
    ''' </summary>
    Public Shared Sub AddHistory(newPath As String)
        Dim strHistory As New List(Of String)
        If System.IO.File.Exists(DataBaseHistoryFileName) Then

            Using sr As New StreamReader(DataBaseHistoryFileName, MySetting.Utf8Encoding)
                While Not sr.EndOfStream
                    Dim oneLine As String = sr.ReadLine
                    strHistory.Add(oneLine)
                End While
            End Using

        End If
        ' Remove drops only the first match, so any later duplicates already in the file survive.
        If strHistory.Contains(newPath) Then
            strHistory.Remove(newPath)
        End If
        strHistory.Insert(0, newPath)
        ' Each RemoveAt(5) drops the sixth item, so the loop leaves exactly five entries when more
        ' were present.
        While 5 < strHistory.Count
            strHistory.RemoveAt(5)
        End While

        ' Append is False, so the file is truncated and rewritten. An I/O error here propagates to
        ' the caller after the reader above has already been closed.
        Using sw As New StreamWriter(DataBaseHistoryFileName, False, MySetting.Utf8Encoding)
            For Each str As String In strHistory
                sw.WriteLine(str)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Returns the stored paths in file order, which is most recent first when AddHistory wrote
    ''' them. It returns an empty list when the file does not exist, and a blank line comes back as
    ''' an empty string.
    ''' </summary>
    Public Shared Function GetHistories() As IEnumerable(Of String)
        Dim strHistory As New List(Of String)
        If System.IO.File.Exists(DataBaseHistoryFileName) Then

            Using sr As New StreamReader(DataBaseHistoryFileName, MySetting.Utf8Encoding)
                While Not sr.EndOfStream
                    Dim oneLine As String = sr.ReadLine
                    strHistory.Add(oneLine)
                End While
            End Using

        End If
        Return strHistory
    End Function

    ''' <summary>
    ''' 最小日付= 1868/9/8
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property MinDate() As Date
        Get
            Return _MinDate
        End Get
    End Property
    Private Shared _MinDate As Date = New Date(1868, 9, 8)
End Class
End Namespace
