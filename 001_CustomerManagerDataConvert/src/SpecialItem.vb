' Maps a table of up to 13 fixed, numbered items to a LINQ to SQL entity. Each item's Name is
' exposed through a shared read-only property tied to one Id. Every property calls GetName, which
' queries the shared Table for the row with that Id on each access. Nothing is cached, so a
' renamed row shows at once. GetNameFromName lets callers pick one of those properties by a key
' string.
Imports System.ComponentModel
Imports System.Data.Linq.Mapping
Imports Fensavex.Db

<Table()> Public Class SpecialItem
    Inherits BaseTable(Of SpecialItem)
    Implements IBaseTable

    ''' <summary>
    ''' The highest Id used by the shared properties below; they cover Ids 1 through 13 with no
    ''' gaps.
    ''' </summary>
    Public Const MaxCount As Integer = 13

#Region "Database Columns"

    <Column(IsPrimaryKey:=True)> Public Property Id As Long
    <Column()> Public Property Name As String
    'この3つに関しては CreatedAt, UpdatedAt, DeletedAt は使わない。
    <Column()> Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Column()> Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Column()> Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt

    '使用しない
    <Column()> Public Property EditorId As Long Implements IBaseTable.EditorId
    ''' <summary>
    ''' Carries no Column attribute, so LINQ to SQL neither loads nor saves it.
    ''' </summary>
    Public Property Enabled As Boolean
    '使用しない
    <Column()> Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    '使用しない
    <Column()> Public Property SyncChar As String Implements IBaseTable.SyncChar

#End Region

#Region "Static Preferred access"

    ' カスタマーグループ1
    Public Shared ReadOnly Property CustomerGroup1 As String
        Get
            Return GetName(1)
        End Get
    End Property
    ' カスタマーグループ2
    Public Shared ReadOnly Property CustomerGroup2 As String
        Get
            Return GetName(2)
        End Get
    End Property
    ' 特別日付1
    Public Shared ReadOnly Property SpecialDate1 As String
        Get
            Return GetName(3)
        End Get
    End Property
    ' 特別日付2
    Public Shared ReadOnly Property SpecialDate2 As String
        Get
            Return GetName(4)
        End Get
    End Property
    ' 特別日付3
    Public Shared ReadOnly Property SpecialDate3 As String
        Get
            Return GetName(5)
        End Get
    End Property
    ' 特別テキスト1
    Public Shared ReadOnly Property SpecialText1 As String
        Get
            Return GetName(6)
        End Get
    End Property
    ' 特別テキスト2
    Public Shared ReadOnly Property SpecialText2 As String
        Get
            Return GetName(7)
        End Get
    End Property
    ' 特別テキスト3
    Public Shared ReadOnly Property SpecialText3 As String
        Get
            Return GetName(8)
        End Get
    End Property
    ' 特別テキスト4
    Public Shared ReadOnly Property SpecialText4 As String
        Get
            Return GetName(9)
        End Get
    End Property
    ' 特別テキスト5
    Public Shared ReadOnly Property SpecialText5 As String
        Get
            Return GetName(10)
        End Get
    End Property
    ' 備考1
    Public Shared ReadOnly Property Note1 As String
        Get
            Return GetName(11)
        End Get
    End Property
    ' 備考2
    Public Shared ReadOnly Property Note2 As String
        Get
            Return GetName(12)
        End Get
    End Property
    ' 備考3
    Public Shared ReadOnly Property Note3 As String
        Get
            Return GetName(13)
        End Get
    End Property

    ''' <summary>
    ''' Filters Table on Id and projects only Name before OnceOrDefault, so whole rows are not
    ''' materialized; an Id with no row reaches OnceOrDefault as an empty sequence.
    ''' </summary>
    Private Shared Function GetName(id As Long) As String
        Return Table.Where(Function(si) si.Id = id).Select(Function(si) si.Name).OnceOrDefault()
    End Function

    ''' <summary>
    ''' Keys do not all equal the property names: CustomerGroup1 and CustomerGroup2 are reached
    ''' through "CustomerGroup1Name" and "CustomerGroup2Name". For example "Note2" returns
    ''' GetName(12), while any unlisted key, including Nothing, returns String.Empty without
    ''' touching the database.
    ''' </summary>
    Public Shared Function GetNameFromName(name As String) As String
        Select Case name
            Case "CustomerGroup1Name"
                Return CustomerGroup1
            Case "CustomerGroup2Name"
                Return CustomerGroup2
            Case "SpecialDate1"
                Return SpecialDate1
            Case "SpecialDate2"
                Return SpecialDate2
            Case "SpecialDate3"
                Return SpecialDate3
            Case "SpecialText1"
                Return SpecialText1
            Case "SpecialText2"
                Return SpecialText2
            Case "SpecialText3"
                Return SpecialText3
            Case "SpecialText4"
                Return SpecialText4
            Case "SpecialText5"
                Return SpecialText5
            Case "Note1"
                Return Note1
            Case "Note2"
                Return Note2
            Case "Note3"
                Return Note3
            Case Else
                Return String.Empty
        End Select
    End Function

#End Region

End Class
