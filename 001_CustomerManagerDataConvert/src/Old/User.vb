' Represents a staff record read from the M_TANTOU table. The shared Current instance starts as a
' default object carrying ADMIN_USER_ID, so IsAdmin is true until another User is assigned.
' Instances are filled either from an MDBAssist row or by Reload, which re-queries by the current
' Id. The public properties are read-only, so only these two paths change the fields.
Namespace Old
Public Class User
    Public Enum Permissions As Integer
        Sales = &H1
    End Enum

    Public Const ADMIN_USER_ID As Integer = -999

    Private Shared _current As User = Nothing

    Public Shared Property Current() As User
        Get
            Return _current
        End Get
        Set(ByVal value As User)
            _current = value
        End Set
    End Property

    Shared Sub New()
        _current = New User()
    End Sub

    Public ReadOnly Property Id() As Integer
        Get
            ' CInt narrows the stored Long and throws OverflowException if the value is outside
            ' the Integer range.
            Return CInt(_Id)
        End Get
    End Property
    ''' <summary>
    ''' Initial value of _Id, so a User built with the parameterless constructor reports IsAdmin.
    ''' </summary>
    Private _Id As Long = ADMIN_USER_ID

    Public ReadOnly Property Code() As String
        Get
            Return _Code
        End Get
    End Property
    Private _Code As String = ""

    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property
    Private _Name As String = ""

    Public ReadOnly Property Kana() As String
        Get
            Return _Kana
        End Get
    End Property
    Private _Kana As String = ""

    Public ReadOnly Property Mail() As String
        Get
            Return _mail
        End Get
    End Property
    Private _mail As String = ""

    Public ReadOnly Property Permission() As Integer
        Get
            Return _permission
        End Get
    End Property
    Private _permission As Integer = 0

    Public ReadOnly Property IsAdmin() As Boolean
        Get
            Return _Id = ADMIN_USER_ID
        End Get
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Reads the row ma is currently on without calling Read, so the caller has to position the
    ''' reader first.
    ''' </summary>
    Public Sub New(ma As MDBAssist)
        _Id = CLng(ma("TANTOU_ID", ADMIN_USER_ID))
        _Code = CStr(ma("TANTOU_CODE", ""))
        _Name = CStr(ma("TANTOU_NAME", ""))
        _Kana = CStr(ma("TANTOU_KANA", ""))
        _mail = CStr(ma("MAIL", ""))
        _permission = CInt(ma("PERMISSION", 0))
    End Sub


    Public Sub Reload()
        Dim sql As String

        ' Id is an Integer, so only digits and a sign reach the SQL text.
        sql = "SELECT * FROM M_TANTOU WHERE TANTOU_ID = " & Id.ToString()
        Using ma As New MDBAssist(MDBAssist.OpenMode.ShareDenyWrite)
            Call ma.ExecuteReader(sql)

            ' Fields are overwritten once per returned row. With no matching row the object keeps
            ' its old values, and with several rows the last one wins.
            While ma.Read()
                _Id = CLng(ma("TANTOU_ID", ADMIN_USER_ID))
                _Code = CStr(ma("TANTOU_CODE", ""))
                _Name = CStr(ma("TANTOU_NAME", ""))
                _Kana = CStr(ma("TANTOU_KANA", ""))
                _mail = CStr(ma("MAIL", ""))
                _permission = CInt(ma("PERMISSION", 0))
            End While
        End Using
    End Sub

    ''' <summary>
    ''' ログインされたユーザが権限を持っているか
    ''' </summary>
    ''' <param name="owner"></param>
    ''' <remarks></remarks>
    Public Shared Sub CheckExistLoginUser(owner As Form)
    End Sub
End Class
End Namespace
