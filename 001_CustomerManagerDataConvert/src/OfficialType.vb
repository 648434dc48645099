' Maps the OfficialType table, a master of codes and names that Official rows point to through
' OfficialTypeId. Id is the primary key. Code and Name also fulfil ICommonMaster, and the audit
' and sync columns fulfil IBaseTable, so the type can be handled through either interface. It
' declares no associations of its own; Official.OfficialTypeName reads Name from the instance
' linked here.
Imports System.Data.Linq.Mapping
Imports Fensavex.Db

<Table()>
Public Class OfficialType
    Inherits BaseTable(Of OfficialType)
    Implements IBaseTable
    Implements ICommonMaster

#Region "メンバ"

    ''' <summary>ID</summary>
    <Column(IsPrimaryKey:=True)>
    Public Property Id As Long

    ''' <summary>役職コード
    ''' <para>1 固定(必須)</para>
    ''' </summary>
    <Column()>
    Public Property Code As String Implements ICommonMaster.Code


    ''' <summary>役職名
    ''' <para>全角5字((半角10字))以内</para></summary>
    <Column()>
    Public Property Name As String Implements ICommonMaster.Name

    ''' <summary>作成日時</summary>
    <Column()>
    Public Property CreatedAt As DateTime? Implements IBaseTable.CreatedAt

    ''' <summary>更新日時</summary>
    <Column()>
    Public Property UpdatedAt As DateTime? Implements IBaseTable.UpdatedAt

    ''' <summary>削除日時</summary>
    <Column()>
    Public Property DeletedAt As DateTime? Implements IBaseTable.DeletedAt

    ''' <summary>編集者ID</summary>
    <Column()>
    Public Property EditorId As Long Implements IBaseTable.EditorId

    ''' <summary>有効フラグ</summary>
    <Column()>
    Public Property Enabled As Boolean

    ''' <summary>同期番号</summary>
    <Column()>
    Public Property SyncNumber As Long Implements IBaseTable.SyncNumber

    ''' <summary>同期コード</summary>
    <Column()>
    Public Property SyncChar As String Implements IBaseTable.SyncChar

#End Region

End Class
