' Maps a support classification that is either shared by all customers or owned by one customer,
' as decided by CustomerId. IsPrivate drives both the prefixed display code and the shared or
' dedicated label shown in lists.
Imports System.ComponentModel
Imports System.Data.Linq.Mapping

<Table()> Public Class SupportType
    Inherits BaseTable(Of SupportType)
    Implements IBaseTable
    Implements ICommonMaster

    <Column(IsPrimaryKey:=True)> Public Property Id As Long
    <Column(), DisplayName("コード")> Public Property Code As String Implements ICommonMaster.Code
    <Column(), DisplayName("名称")> Public Property Name As String Implements ICommonMaster.Name
    <Column()> Public Property CustomerId As Long
    <Column()> Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt
    <Column()> Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt
    <Column()> Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt

    '使用しない
    <Column()> Public Property EditorId As Long Implements IBaseTable.EditorId
    Public Property Enabled As Boolean  '使用しない
    '使用しない
    <Column()> Public Property SyncNumber As Long Implements IBaseTable.SyncNumber
    '使用しない
    <Column()> Public Property SyncChar As String Implements IBaseTable.SyncChar

    Public ReadOnly Property IsPrivate As Boolean
        Get
            ' A CustomerId of 0 marks the type as shared; any other value ties it to that
            ' customer.
            Return (Me.CustomerId <> 0)
        End Get
    End Property

    <DisplayName("コード")>
    Public ReadOnly Property DisplayCode As String
        Get
            ' Code "01" becomes "C01" for a customer-specific type and "P01" for a shared one; a
            ' Nothing Code leaves only the letter.
            Return If(Me.IsPrivate, "C", "P") & Me.Code
        End Get
    End Property

    <DisplayName("共通・専用")>
    Public ReadOnly Property IsPrivateName As String
        Get
            Return If(Me.IsPrivate, "専用", "共通")
        End Get
    End Property

End Class
