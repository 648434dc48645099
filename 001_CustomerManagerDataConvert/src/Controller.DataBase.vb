Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Data.SQLite
Imports System.IO
Imports System.Reflection
Imports Fensavex.Db
Imports Fensavex.Db.SQLite

Partial Public Class Controller

#Region "接続"
    ''' <summary>
    ''' データベースを初期化します
    ''' </summary>
    ''' <param name="dataSource">データベースファイルのパス</param>
    ''' <returns>初期化に成功した場合はTrue、失敗した場合はFalseを返します</returns>
    Public Shared Function Initialize(ByVal dataSource As String) As Boolean
        ' Passes isCreate False, so a file that is missing or not recognised is refused instead of
        ' being created. It goes through the same escaping and checks as the two-argument
        ' overload.
        Return Initialize(dataSource, False)
    End Function

    ''' <summary>
    ''' データベースを初期化します
    ''' </summary>
    ''' <param name="dataSource">データベースファイルのパス</param>
    ''' <param name="isCreate">データベースが存在しない場合に新しく作る場合はTrue</param>
    ''' <returns>初期化に成功した場合はTrue、失敗した場合はFalseを返します</returns>
    Public Shared Function Initialize(ByVal dataSource As String, ByVal isCreate As Boolean) As Boolean
        ' Each backslash is doubled before the path is stored or checked, so C:\data\db.sqlite
        ' becomes C:\\data\\db.sqlite. File.Exists, the connector's check, the not-found message
        ' and OpenedDataBase all receive this escaped form.
        dataSource = dataSource.Replace("\", "\\")
        Connector.DataSource = dataSource
        ' SQLiteConnector.CheckDataBase below is handed this same password constant, and so is the
        ' public CheckDataBase method further down.
        Connector.Password = SystemConst.DataBasePassword

        '既存の接続をすべて破棄する
        CloseDataBase()

        ' With isCreate True, the file test is skipped and a new database may be built. Otherwise
        ' the file must exist and the connector's check must return zero or more. CheckDataBase
        ' treats a negative result the same way when it reports to the user.
        If isCreate = True OrElse (File.Exists(dataSource) AndAlso SQLiteConnector.CheckDataBase(dataSource, SystemConst.DataBasePassword) >= 0) Then

            ' CloseDataBase has just disposed any earlier connector. This new instance becomes the
            ' one shared Connector used by Context, by the transaction methods and by every
            ' upgrade step.
            Connector = New SQLiteConnector
            ' CreateContext returns Nothing while Connector is Nothing, so this assignment has to
            ' come after the line above.
            Context = CreateContext() 'コネクションがセットされてから

            ' These handler lists are shared state on DbContext. Clearing the insert and update
            ' lists first means a second call to Initialize does not register those handlers
            ' twice.
            DbContext.BeforeInsert.Clear()
            DbContext.BeforeUpdate.Clear()
            DbContext.BeforeInsert.Add(AddressOf BeforeInsert)
            DbContext.BeforeUpdate.Add(AddressOf BeforeUpdate)
            ' On every delete of an IBaseTable entity, BeforeDelete rewrites the matching Sequence
            ' row.
            DbContext.BeforeDelete.Add(AddressOf BeforeDelete)

            '自動でデータをセットするBeforeデータも登録
            DbContext.BeforeInsert.Add(AddressOf DataComplement)
            ' DataComplement is added to both lists after the timestamp handlers. Derived customer
            ' and group fields are therefore recomputed on every update as well, not only on the
            ' first insert.
            DbContext.BeforeUpdate.Add(AddressOf DataComplement)

            'データベースが無ければ作成
            If Not CreateDataBase() Then
                ' CreateDataBase returns False only after it has caught a Locked or Busy error and
                ' shown its message. The connection is closed before the exit is requested, and
                ' the caller still receives False.
                CloseDataBase()
                Application.Exit()
                Return False
            End If

            'データベースのバージョンアップ
            If Not VersionUp(isCreate = False) Then '新規作成の場合はバージョンアップのメッセージを表示しない
                ' Passing isCreate = False to VersionUp turns the upgrade prompt off for a newly
                ' created file, so those files run every step silently. VersionUp returns False
                ' only when the user declines the prompt, and declining shuts down the same way as
                ' a failed creation.
                CloseDataBase()
                Application.Exit()
                Return False
            End If

            ' Recorded only after creation and upgrade have both succeeded. It holds the escaped
            ' form of the path from the top of this method.
            OpenedDataBase = dataSource

            ' At this point Connector and Context are set, the handlers are registered and the
            ' file's user_version equals MaximumVersion.
            Return True
        Else

            ' Only a missing file produces a message. A file that exists but fails the connector's
            ' check returns False without any message.
            If File.Exists(dataSource) = False Then
                Dim message As String = "データベースが見つかりませんでした。" & vbCrLf & vbCrLf & dataSource
                MsgBox(message, MsgBoxStyle.Information, "コンバーター")
            End If

            Return False
        End If
    End Function

    ''' <summary>
    ''' データベースを閉じます
    ''' </summary>
    Public Shared Sub CloseDataBase()

        ' The empty Using block disposes the connector. Setting the property to Nothing afterwards
        ' makes Connected report False.
        If Not Connector Is Nothing Then
            Using (Connector)
            End Using
            Connector = Nothing
        End If

        Connector.CloseSingleConnection()
        ' Clearing every SQLite connection pool also discards idle pooled connections, not only
        ' the connector disposed above.
        SQLiteConnection.ClearAllPools()
    End Sub

    ''' <summary>
    ''' 開かれているデータベースのファイルパス
    ''' </summary>
    Public Shared Property OpenedDataBase As String

    ''' <summary>
    ''' データベースに接続されているかを取得します
    ''' </summary>
    Public Shared ReadOnly Property Connected As Boolean
        Get
            ' True exactly while a Connector instance is set. Initialize assigns a new one, and
            ' CloseDataBase is the only place in this class that resets it to Nothing.
            Return Not Connector Is Nothing
        End Get
    End Property

#End Region

#Region "データ作成時に自動でセットする項目"

    ''' <summary>
    ''' 挿入前イベント
    ''' </summary>
    Public Shared Sub BeforeInsert(ByVal context As DbContext, ByVal entity As Object)
        ' Entities that do not implement IBaseTable pass through unchanged. For the rest,
        ' CreatedAt is set to the local time at the moment of the insert.
        Dim data As IBaseTable = TryCast(entity, IBaseTable)
        If Not data Is Nothing Then
            data.CreatedAt = Now
        End If
    End Sub

    ''' <summary>
    ''' 更新前イベント
    ''' </summary>
    Public Shared Sub BeforeUpdate(ByVal context As DbContext, ByVal entity As Object)
        ' Follows the same pattern as BeforeInsert but stamps UpdatedAt. CreatedAt keeps the value
        ' it was given at insert time.
        Dim data As IBaseTable = TryCast(entity, IBaseTable)
        If Not data Is Nothing Then
            data.UpdatedAt = Now
        End If
    End Sub

    ''' <summary>
    ''' データを作り込む
    ''' </summary>
    Public Shared Sub DataComplement(ByVal context As DbContext, ByVal entity As Object)

        ' The entity is tested against each type in turn, and the method returns after the first
        ' match. An entity therefore only receives the fields derived for its own type.
        Dim customer As Customer = TryCast(entity, Customer)
        If Not customer Is Nothing Then
            If Not String.IsNullOrWhiteSpace(customer.Kana) Then
                ' Kana is widened and then converted to hiragana, so half-width and katakana input
                ' give the same initial. For example, ｶﾀｶﾅ becomes カタカナ, then かたかな, and KanaFirst
                ' is set to か.
                Dim str As String = StrConv(StrConv(customer.Kana, VbStrConv.Wide, 0), VbStrConv.Hiragana, 0)
                customer.KanaFirst = str.First()
            Else
                ' Null, empty or whitespace-only Kana stores an empty initial, so a stale initial
                ' from an earlier value does not remain.
                customer.KanaFirst = ""
            End If
            If customer.BirthDate.HasValue Then
                ' A BirthDate in July gives BirthMonth 7. Removing BirthDate clears BirthMonth on
                ' the next insert or update.
                customer.BirthMonth = customer.BirthDate.Value.Month
            Else
                customer.BirthMonth = Nothing
            End If
            ' NumericCode is recomputed from Code by the ToLong extension on each save, so it
            ' follows any change to Code.
            customer.NumericCode = customer.Code.ToLong()
            Return
        End If

        Dim customerGroup1 As CustomerGroup1 = TryCast(entity, CustomerGroup1)
        If Not customerGroup1 Is Nothing Then
            ' Group rows only receive NumericCode, derived from Code in the same way as for
            ' customers.
            customerGroup1.NumericCode = customerGroup1.Code.ToLong()
            Return
        End If

        Dim customerGroup2 As CustomerGroup2 = TryCast(entity, CustomerGroup2)
        If Not customerGroup2 Is Nothing Then
            customerGroup2.NumericCode = customerGroup2.Code.ToLong()
            Return
        End If

    End Sub

    ''' <summary>
    ''' 削除前イベント
    ''' </summary>
    Public Shared Sub BeforeDelete(ByVal context As DbContext, ByVal entity As Object)
        ' The entity's runtime class name serves as the Sequence Name, so a Customer entity
        ' matches Sequence rows whose Name is 'Customer'.
        Dim tableName As String = entity.GetType.Name

        Dim data As IBaseTable = TryCast(entity, IBaseTable)
        If Not data Is Nothing Then
            ' entity.Id is read late-bound from Object. Deleting Customer 42 runs: update Sequence
            ' set Status = 1, SyncChar = null, SyncNumber = 0 where Name = 'Customer' and Key =
            ' 42; The statement goes through the context passed to the handler, not through the
            ' shared Context property.
            context.ExecuteCommand("update Sequence set Status = 1, SyncChar = null, SyncNumber = 0 where Name = '" & tableName & "' and Key = " & entity.Id & ";")
        End If
    End Sub


#End Region

#Region "リンク"

    ''' <summary>
    ''' コネクション
    ''' </summary>
    Public Shared Property Connector As Connector

    ''' <summary>
    ''' コンテキスト
    ''' </summary>
    Public Shared Property Context As Context

    ''' <summary>
    ''' コンテキストを作成する
    ''' </summary>
    Public Shared Function CreateContext() As Context
        If Connector Is Nothing Then
            ' Returns Nothing instead of throwing while no database is open. Refresh and
            ' Initialize store the result directly.
            Return Nothing
        Else
            Return Connector.CreateContext()
        End If

    End Function


    ''' <summary>
    ''' コンテキストを解放する
    ''' </summary>
    Public Shared Sub ReleaseContext()

        ' The shared Context is disposed by an empty Using block and the property is cleared, so
        ' the next CreateContext starts from a new instance.
        If Not Context Is Nothing Then
            Using Context
            End Using
            Context = Nothing
        End If

    End Sub


    ''' <summary>
    ''' コンテキストを作り直す
    ''' </summary>
    Public Shared Sub Refresh()

        ' The old context is released before the new one is made, so at most one shared Context
        ' exists at any time.
        ReleaseContext()

        Context = CreateContext()

        If Not User.LoginUser Is Nothing Then
            ' The logged-in user object was obtained through the released context. It is replaced
            ' by the copy that the new Context finds for it.
            User.LoginUser = Context.Find(Of User)(User.LoginUser)
        End If

    End Sub

#End Region

#Region "トランザクション"

    ''' <summary>
    ''' トランザクションを開始する
    ''' </summary>
    Public Shared Sub BeginTransaction()
        ' Needs both Connector and Context to be set. The transaction is opened on the connector
        ' and attached to the shared Context, which is what Commit and Rollback act on.
        Context.SetTransaction(Connector.BeginTransaction)
    End Sub


    ''' <summary>
    ''' コミットする
    ''' </summary>
    ''' <param name="setNewTransaction">コミット後に新しいトランザクションを設定する場合はTrue</param>
    Public Shared Sub Commit(ByVal setNewTransaction As Boolean)
        ' Commits first and opens a new transaction only when asked. This lets a caller commit in
        ' batches while always staying inside a transaction.
        Commit()
        If setNewTransaction = True Then
            BeginTransaction()
        End If
    End Sub


    ''' <summary>
    ''' コミットする
    ''' </summary>
    Public Shared Sub Commit()

        Try
            ' SubmitChanges runs before Commit, so the pending inserts, updates and deletes are
            ' sent inside the transaction that Commit then ends.
            Context.SubmitChanges()
            Context.Commit()
        Catch ex As ChangeConflictException

            ' Only a change conflict triggers this rollback, and the exception is rethrown
            ' afterwards. Any other exception from the two calls above propagates without a
            ' rollback.
            Rollback()

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' ロールバックする
    ''' </summary>
    Public Shared Sub Rollback()
        ' Acts on the shared Context. If Context is Nothing, for example after ReleaseContext,
        ' this call fails with a null reference.
        Context.Rollback()
    End Sub

#End Region

#Region "データベース関連"

    ''' <summary>
    ''' データベースを作成する際にテーブルを作成する
    ''' </summary>
    Public Shared Function CreateDataBase() As Boolean
        ' This runs on every Initialize, not only for new files. Every statement below uses if not
        ' exists or if exists, so on an existing file it only adds what is missing and drops the
        ' listed indexes.
        Try
            ' A separate connector is opened here instead of the shared Connector, and End Using
            ' disposes it.
            Using sqlConnector As New SQLiteConnector
                Dim command As Commander = sqlConnector.CreateCommander(True)

                'テーブル作成
                CreateTable(Of Customer)(command)
                CreateTable(Of CustomerGroup1)(command)
                CreateTable(Of CustomerGroup2)(command)
                CreateTable(Of Official)(command)
                CreateTable(Of User)(command)
                CreateTable(Of UserGroup)(command)
                CreateTable(Of Product)(command)
                CreateTable(Of ProductGroup)(command)
                CreateTable(Of Settings)(command)
                CreateTable(Of SpecialItem)(command)
                CreateTable(Of Holiday)(command)
                CreateTable(Of Tax)(command)
                CreateTable(Of TaxType)(command)
                CreateTable(Of OfficialType)(command)
                CreateTable(Of SupportType)(command)
                CreateTable(Of Support)(command)
                CreateTable(Of SupportDetail)(command)
                CreateTable(Of Sales)(command)
                CreateTable(Of SalesDetail)(command)
                CreateTable(Of Schedule)(command)
                CreateTable(Of DailyReport)(command)
                CreateTable(Of DailyReportDetail)(command)
                CreateTable(Of Routine)(command)
                ' No foreign keys are declared, so the order of these calls does not matter.
                CreateTable(Of Sequence)(command)
                CreateTable(Of Footprints)(command)
                CreateTable(Of CustomerUser)(command)
                CreateTable(Of SupportDetailUser)(command)
                CreateTable(Of ScheduleUser)(command)
                CreateTable(Of RoutineUser)(command)
                CreateTable(Of UserAffiliation)(command)

                'インデックス作成
                command.ExecuteNonQuery("create index if not exists Customer_Id on Customer(Id);")
                ' Dropping with if exists does nothing when the index is already gone, so
                ' repeating it on every Initialize raises no error.
                command.ExecuteNonQuery("drop index if exists Customer_Enabled;")
                command.ExecuteNonQuery("create index if not exists Customer_CustomerGroup1Id on Customer(CustomerGroup1Id);")
                command.ExecuteNonQuery("create index if not exists Customer_CustomerGroup2Id on Customer(CustomerGroup2Id);")
                command.ExecuteNonQuery("create index if not exists Customer_KanaFirst on Customer(KanaFirst);")
                command.ExecuteNonQuery("create index if not exists Official_Id on Official(Id);")
                command.ExecuteNonQuery("create index if not exists Official_CustomerId_Id on Official(CustomerId, Id);")
                command.ExecuteNonQuery("create index if not exists Support_Id on Support(Id);")
                command.ExecuteNonQuery("create index if not exists Support_Status on Support(Status);")
                command.ExecuteNonQuery("create index if not exists Support_LastDate on Support(LastDate);")

                command.ExecuteNonQuery("create index if not exists Support_LimitDate on Support(LimitDate);")
                command.ExecuteNonQuery("create index if not exists Support_CustomerId on Support(CustomerId);")
                command.ExecuteNonQuery("create index if not exists Support_FinishDate on Support(FinishDate);")
                ' A composite index on Status and LimitDate sits beside the single-column ones,
                ' serving lookups that filter on Status first and then on LimitDate.
                command.ExecuteNonQuery("create index if not exists Support_Status_LimitDate on Support(Status,LimitDate);")
                command.ExecuteNonQuery("create index if not exists SupportDetail_Id on SupportDetail(Id);")
                command.ExecuteNonQuery("create index if not exists SupportDetail_SupportId on SupportDetail(SupportId);")
                command.ExecuteNonQuery("create index if not exists SupportDetail_SupportId_Id on SupportDetail(SupportId, Id);")
                command.ExecuteNonQuery("create index if not exists SupportDetail_Date on SupportDetail(Date);")
                command.ExecuteNonQuery("create index if not exists Schedule_Id on Schedule(Id);")
                command.ExecuteNonQuery("create index if not exists Schedule_Date on Schedule(StartDate, FinishDate);")
                command.ExecuteNonQuery("create index if not exists Schedule_StartDate on Schedule(StartDate);")
                command.ExecuteNonQuery("create index if not exists Schedule_FinishDate on Schedule(FinishDate);")
                command.ExecuteNonQuery("create index if not exists Schedule_IsPrivate on Schedule(IsPrivate);")
                command.ExecuteNonQuery("create index if not exists Schedule_IsFinishedHide on Schedule(IsFinishedHide);")
                command.ExecuteNonQuery("create index if not exists Schedule_RoutineId on Schedule(RoutineId);")
                command.ExecuteNonQuery("create index if not exists Schedule_CustomerId on Schedule(CustomerId);")
                command.ExecuteNonQuery("create index if not exists Schedule_CompletedAt on Schedule(CompletedAt);")
                command.ExecuteNonQuery("create index if not exists Schedule_Status_RoutineId on Schedule(Status,RoutineId);")
                command.ExecuteNonQuery("create index if not exists Sequence_Id on Sequence(Id);")
                command.ExecuteNonQuery("create index if not exists Sequence_Name on Sequence(Name);")
                command.ExecuteNonQuery("create index if not exists Sequence_Key on Sequence(Key);")
                ' The composite Name,Key index matches the where clause that BeforeDelete runs
                ' against Sequence.
                command.ExecuteNonQuery("create index if not exists Sequence_NameKey on Sequence(Name,Key);")
                command.ExecuteNonQuery("create index if not exists Sales_Id on Sales(Id);")
                command.ExecuteNonQuery("create index if not exists Sales_Date on Sales(Date);")
                command.ExecuteNonQuery("create index if not exists Sales_CustomerId on Sales(CustomerId);")
                command.ExecuteNonQuery("drop index if exists Sales_UserId;")
                command.ExecuteNonQuery("drop index if exists Sales_UserGroupId;")
                command.ExecuteNonQuery("drop index if exists Sales_IsPaid;")
                command.ExecuteNonQuery("create index if not exists SalesDetail_Id on SalesDetail(Id);")
                command.ExecuteNonQuery("create index if not exists SalesDetail_SalesId on SalesDetail(SalesId);")
                command.ExecuteNonQuery("create index if not exists SalesDetail_SalesId_Id on SalesDetail(SalesId, Id);")
                command.ExecuteNonQuery("drop index if exists SalesDetail_No;")
                command.ExecuteNonQuery("create index if not exists SalesDetail_ProductId on SalesDetail(ProductId);")
                command.ExecuteNonQuery("create index if not exists SalesDetail_SalesId_ProductId on SalesDetail(SalesId, ProductId);")
                command.ExecuteNonQuery("drop index if exists SalesDetail_Enabled;")
                command.ExecuteNonQuery("create index if not exists Product_Id on Product(Id);")
                command.ExecuteNonQuery("create index if not exists Product_ProductGroupId on Product(ProductGroupId);")

                command.ExecuteNonQuery("create index if not exists DailyReport_Id on DailyReport(Id);")
                command.ExecuteNonQuery("create index if not exists DailyReport_Date on DailyReport(Date);")
                command.ExecuteNonQuery("create index if not exists DailyReport_UserId on DailyReport(UserId);")
                command.ExecuteNonQuery("create index if not exists DailyReportDetail_Id on DailyReportDetail(Id);")
                command.ExecuteNonQuery("create index if not exists DailyReportDetail_DailyReportId on DailyReportDetail(DailyReportId);")
                command.ExecuteNonQuery("create index if not exists DailyReportDetail_Date on DailyReportDetail(Date);")
                command.ExecuteNonQuery("create index if not exists DailyReportDetail_Id on DailyReportDetail(Id);")
                command.ExecuteNonQuery("create index if not exists DailyReportDetail_DailyReportId_Id on DailyReportDetail(DailyReportId, Id);")
                command.ExecuteNonQuery("create index if not exists ScheduleUser_Id on ScheduleUser(Id);")
                command.ExecuteNonQuery("drop index if exists ScheduleUser_UserId;")
                ' On the link tables, single-column indexes are dropped in favour of composite
                ' ones. For example, ScheduleUser_UserId is removed, and
                ' ScheduleUser_ScheduleId_UserId covers lookups that start with ScheduleId.
                command.ExecuteNonQuery("create index if not exists ScheduleUser_ScheduleId_UserId on ScheduleUser(ScheduleId, UserId);")
                command.ExecuteNonQuery("create index if not exists SupportDetailUser_Id on SupportDetailUser(Id);")
                command.ExecuteNonQuery("drop index if exists SupportDetailUser_SupportDetailId;")
                command.ExecuteNonQuery("drop index if exists SupportDetailUser_UserId;")
                command.ExecuteNonQuery("drop index if exists SupportDetailUser_SupportDetailIdUserId;")
                command.ExecuteNonQuery("create index if not exists SupportDetailUser_SupportDetailId_UserId on SupportDetailUser(SupportDetailId, UserId);")
                command.ExecuteNonQuery("create index if not exists CustomerUser_Id on CustomerUser(Id);")
                command.ExecuteNonQuery("drop index if exists CustomerUser_CustomerId;")
                command.ExecuteNonQuery("drop index if exists CustomerUser_UserId;")
                command.ExecuteNonQuery("create index if not exists CustomerUser_CustomerId_UserId on CustomerUser(CustomerId, UserId);")
                command.ExecuteNonQuery("create index if not exists RoutineUser_Id on RoutineUser(Id);")
                command.ExecuteNonQuery("drop index if exists RoutineUser_RoutineId;")
                command.ExecuteNonQuery("drop index if exists RoutineUser_UserId;")
                command.ExecuteNonQuery("create index if not exists RoutineUser_RoutineId_UserId on RoutineUser(RoutineId, UserId);")
                command.ExecuteNonQuery("create index if not exists UserAffiliation_Id on UserAffiliation(Id);")
                command.ExecuteNonQuery("create index if not exists UserAffiliation_UserId_UserGroupId on UserAffiliation(UserId, UserGroupId);")
                command.ExecuteNonQuery("create index if not exists UserGroup_Id on UserGroup(Id);")
            End Using

        Catch ex As SQLiteException When ex.ErrorCode = SQLiteErrorCode.Locked

            ' Only Locked and Busy errors are caught and turned into a message and False. Any
            ' other exception from the statements above leaves this method and propagates out of
            ' Initialize.
            Dim message As String = "データベースを開くことができませんでした。"
            MsgBox(message, MsgBoxStyle.Exclamation, "コンバーター")
            Return False

        Catch ex As SQLiteException When ex.ErrorCode = SQLiteErrorCode.Busy

            Dim message As String = "データベースを開くことができませんでした。"
            MsgBox(message, MsgBoxStyle.Exclamation, "コンバーター")
            Return False

        End Try

        ' Reached only when every table, column and index statement ran without a caught error.
        Return True

    End Function

    ''' <summary>
    ''' テーブルを作成する
    ''' </summary>
    Private Shared Sub CreateTable(Of T)(ByVal command As Commander)
        ' Reads the public instance properties of T by reflection. The table takes the class name
        ' itself, so CreateTable(Of Customer) works on a table called Customer.
        Dim type As Type = GetType(T)
        Dim props As PropertyInfo() = type.GetProperties(BindingFlags.Public Or BindingFlags.Instance)

        Dim columnAttributeType As Type = GetType(ColumnAttribute)

        Dim stringType As Type = GetType(String)
        Dim intType As Type = GetType(Integer)
        Dim longType As Type = GetType(Long)
        Dim decimalType As Type = GetType(Decimal)
        Dim booleanType As Type = GetType(Boolean)
        Dim dateType As Type = GetType(DateTime)

        Dim nintType As Type = GetType(Integer?)
        Dim nlongType As Type = GetType(Long?)
        Dim ndecimalType As Type = GetType(Decimal?)
        Dim ndateType As Type = GetType(Date?)
        Dim nbooleanType As Type = GetType(Boolean?)

        ' The table is created with only Id as its integer primary key, and every other column is
        ' added one at a time below. Old files and new files therefore end up with the same
        ' columns.
        command.ExecuteNonQuery("create table if not exists " & type.Name & " (Id integer primary key unique not null);")

        For Each prop As PropertyInfo In props
            ' Skipped because the create statement above already defined Id.
            If prop.Name = "Id" Then Continue For
            ' A property becomes a column only if it carries exactly one ColumnAttribute declared
            ' on itself, since inherited attributes are not included. Properties without the
            ' attribute are ignored.
            Dim attrs As Object() = prop.GetCustomAttributes(columnAttributeType, False)
            If attrs IsNot Nothing AndAlso attrs.Length = 1 Then
                Dim attr As ColumnAttribute = DirectCast(attrs.First(), ColumnAttribute)
                ' Property types not listed below, enums included, keep this varchar fallback.
                Dim columnType As String = "varchar"
                If stringType.Equals(prop.PropertyType) Then
                    columnType = "varchar"
                ElseIf intType.Equals(prop.PropertyType) OrElse nintType.Equals(prop.PropertyType) Then
                    columnType = "int"
                ElseIf longType.Equals(prop.PropertyType) OrElse nlongType.Equals(prop.PropertyType) Then
                    columnType = "integer"
                ElseIf decimalType.Equals(prop.PropertyType) OrElse ndecimalType.Equals(prop.PropertyType) Then
                    columnType = "decimal"
                ElseIf booleanType.Equals(prop.PropertyType) OrElse nbooleanType.Equals(prop.PropertyType) Then
                    columnType = "boolean"
                ElseIf dateType.Equals(prop.PropertyType) OrElse ndateType.Equals(prop.PropertyType) Then
                    columnType = "datetime"
                End If
                ' Only the four non-nullable value types get a default. A Decimal property gives
                ' decimal default 0, a Decimal? property gives plain decimal, and DateTime gets no
                ' default.
                If {intType, longType, decimalType, booleanType}.Contains(prop.PropertyType) Then columnType &= " default 0" '既存の行も読み込めるように

                ' The attribute's Name is used as the column name when it is set. When it is
                ' Nothing, the property name is used instead.
                AddColumnIfNotExists(command, type.Name, If(attr.Name, prop.Name), columnType)

            End If
        Next

    End Sub

    ''' <summary>
    ''' カラムが存在するかを確認する
    ''' </summary>
    Private Shared Function ExistsColumn(ByVal command As Commander, ByVal table As String, ByVal column As String) As Boolean
        table = table.Trim()
        column = column.Trim()

        command.ExecuteReader("PRAGMA table_info(" & table & ");")

        While command.Read
            Dim name As String = command("name", "").ToString()
            ' The comparison ignores case, as SQLite does for column names, so Kana and kana count
            ' as the same column.
            If name.ToLower() = column.ToLower() Then
                Return True
            End If
        End While

        Return False
    End Function

    ''' <summary>
    ''' カラムが存在するかをチェックして存在しない場合にカラムを追加する
    ''' </summary>
    Private Shared Sub AddColumnIfNotExists(ByVal command As Commander, ByVal table As String, ByVal column As String, ByVal type As String)
        type = type.Trim()

        ' Adding only when the column is absent lets CreateTable run against the same file
        ' repeatedly without errors.
        If ExistsColumn(command, table, column) = True Then
            Return
        End If

        ' For table Customer, column Kana and type varchar, this produces: alter table Customer
        ' add column Kana varchar;
        Dim commandText As String = String.Format("alter table {0} add column {1} {2};", table, column, type)
        command.ExecuteNonQuery(commandText)

    End Sub

    ''' <summary>
    ''' 初期データを登録する
    ''' </summary>
    Public Shared Sub CreateDefaultData()

        ' All sample rows below are queued on the shared Context inside the transaction opened on
        ' the next line. That transaction is committed once, after the last row.
        With Context

            .BeginTransaction()

            Dim customer As Customer
            Dim customerGroup1 As CustomerGroup1
            Dim customerGroup2 As CustomerGroup2
            Dim userGroup As UserGroup
            Dim supportType As SupportType
            ' The loop runs five times, for i from 1 to 5. i.ToString("0000") gives the codes 0001
            ' to 0005, while the name suffixes use the plain number.
            For Each i As Integer In Enumerable.Range(1, 5)
                customer = New Customer
                ' Each Id is taken from GetNewId with the shared Context before the row is queued,
                ' so later rows can refer to it.
                customer.Id = BaseTable(Of Customer).GetNewId(Context)
                customer.Type = CustomerTypes.Personal
                customer.Code = i.ToString("0000")
                customer.Name = "テスト顧客" & i
                customer.Kana = "てすとこきゃく" & i
                customer.Gender = Genders.Male
                customer.PhoneNumber1 = "090-1234-5678"
                customer.PhoneNumberNote1 = "携帯電話"
                customer.Email = "test@example.com"
                customer.Url = "http://www.sample.example/"
                customer.PostalCode = "000-0000"
                customer.Address1 = "サンプル県サンプル市"
                customer.Address2 = "1-2-3"
                customer.RegistedAt = Today
                customer.Enabled = True
                Context.InsertOnSubmit(customer)

                userGroup = New UserGroup
                userGroup.Id = BaseTable(Of UserGroup).GetNewId(Context)
                userGroup.Code = i.ToString("0000")
                userGroup.Name = "ユーザーグループ" & i
                userGroup.Enabled = True
                Context.InsertOnSubmit(userGroup)

                customerGroup1 = New CustomerGroup1
                customerGroup1.Id = BaseTable(Of CustomerGroup1).GetNewId(Context)
                customerGroup1.Code = i.ToString("0000")
                customerGroup1.Name = "グループ1-" & i
                customerGroup1.Enabled = True
                Context.InsertOnSubmit(customerGroup1)

                customerGroup2 = New CustomerGroup2
                customerGroup2.Id = BaseTable(Of CustomerGroup2).GetNewId(Context)
                customerGroup2.Code = i.ToString("0000")
                customerGroup2.Name = "グループ2-" & i
                customerGroup2.Enabled = True
                Context.InsertOnSubmit(customerGroup2)

                Dim productGroup As New ProductGroup
                productGroup.Id = BaseTable(Of ProductGroup).GetNewId(Context)
                productGroup.Code = i.ToString("0000")
                productGroup.Name = "商品グループ" & i
                productGroup.Enabled = True
                Context.InsertOnSubmit(productGroup)

                Dim officialType As New OfficialType
                officialType.Id = BaseTable(Of OfficialType).GetNewId(Context)
                officialType.Code = i.ToString("0000")
                officialType.Name = "関係者区分" & i
                officialType.Enabled = True
                Context.InsertOnSubmit(officialType)

                supportType = New SupportType
                supportType.Id = BaseTable(Of SupportType).GetNewId(Context)
                supportType.Code = i.ToString("0000")
                ' Each of the five support types gets a fixed name chosen by i. The range produces
                ' only the values 1 to 5, so every case is covered.
                Select Case i
                    Case 1
                        supportType.Name = "問合せ"
                    Case 2
                        supportType.Name = "トラブル"
                    Case 3
                        supportType.Name = "TODO"
                    Case 4
                        supportType.Name = "記録"
                    Case 5
                        supportType.Name = "その他"
                End Select
                supportType.Enabled = True
                Context.InsertOnSubmit(supportType)
            Next

            '■対応履歴
            Dim support As New Support
            support.Id = BaseTable(Of Support).GetNewId(Context)
            support.Title = "対応履歴のテストデータです"
            ' CustomerId 1 refers to the first customer made in the loop when its Id comes out as
            ' 1. The schedule and sales rows below use the same value.
            support.CustomerId = 1
            support.OfficialName = "先方担当名"
            support.LimitDate = Now.AddDays(1)
            support.Status = False
            support.Enabled = True
            support.LastDate = Now
            Context.InsertOnSubmit(support)

            Dim supportDetail As New SupportDetail
            supportDetail.Id = BaseTable(Of SupportDetail).GetNewId(Context)
            ' The detail's SupportId is the Id just assigned to support, which links the two rows
            ' before either is submitted.
            supportDetail.SupportId = support.Id
            supportDetail.Date = Now
            supportDetail.Content = "お客様とのやり取りの情報を保存することができます。"
            supportDetail.Enabled = True
            Context.InsertOnSubmit(supportDetail)


            '■予定
            Dim schedule As New Schedule
            schedule.Id = BaseTable(Of Schedule).GetNewId(Context)
            schedule.Title = "予定情報のテストデータです"
            schedule.CustomerId = 1
            schedule.StartDate = Now
            schedule.OfficialName = "先方担当名"
            schedule.Content = "予定の詳しい内容はこちらに記述します。"
            schedule.Status = False
            schedule.Enabled = True
            Context.InsertOnSubmit(schedule)

            '■税率
            Dim tax1 As New Tax
            ' tax1 and tax2 share TaxTypeId 1 and the same rounding mode. They differ in their
            ' Date and in Rate, 5 against 8.
            tax1.Id = BaseTable(Of Tax).GetNewId(Context)
            tax1.Date = New Date(1989, 4, 1)
            tax1.TaxTypeId = 1
            tax1.Rate = 5
            tax1.RoundMode = RoundModes.Round
            tax1.Enabled = True
            Context.InsertOnSubmit(tax1)

            Dim tax2 As New Tax
            tax2.Id = BaseTable(Of Tax).GetNewId(Context)
            tax2.Date = New Date(2014, 4, 1)
            tax2.TaxTypeId = 1
            tax2.Rate = 8
            tax2.RoundMode = RoundModes.Round
            tax2.Enabled = True
            Context.InsertOnSubmit(tax2)

            '■税区分
            Dim TaxType As New TaxType
            ' The single TaxType is given code 0001. The taxes above and the product below refer
            ' to it through TaxTypeId 1.
            TaxType.Id = BaseTable(Of TaxType).GetNewId(Context)
            TaxType.Code = "0001"
            TaxType.Name = "税区分1"
            TaxType.Enabled = True
            Context.InsertOnSubmit(TaxType)

            '■商品
            Dim product As New Product
            product.Id = BaseTable(Of Product).GetNewId(Context)
            ' The product's code and names are built from its own Id. Id 1 gives Code 0001, Name
            ' 商品名1 and Abbreviation 商品1.
            product.Code = product.Id.ToString("0000")
            product.Name = "商品名" & product.Id
            product.Kana = "ｼｮｳﾋﾝﾒｲ" & product.Id
            product.Abbreviation = "商品" & product.Id
            product.ProductGroupId = 1
            product.PriceType = PriceTypes.TaxOut
            product.TaxTypeId = 1
            product.Price = 1000
            product.Cost = 800
            product.Status = True
            product.Attachments = ""
            product.Note1 = ""
            product.Note2 = ""
            product.Note3 = ""
            product.Enabled = True
            Context.InsertOnSubmit(product)

            '■売上
            Dim sales As New Sales
            sales.Id = BaseTable(Of Sales).GetNewId(Context)
            sales.Title = "購買履歴のテストデータです"
            sales.Date = Now
            sales.CustomerId = 1
            sales.CustomerName = "テスト顧客1"
            sales.OfficialName = "先方担当名"
            ' The tax is computed with a fixed rate of 8, not looked up from the Tax rows.
            ' Subtotal adds it to the price of 1000, and because Adjust is 0 and Amount is 1,
            ' Total equals Subtotal.
            sales.Tax = Tax.GetTaxValue(product.Price, 8, RoundModes.Round)
            sales.TaxOut = sales.Tax
            sales.Subtotal = product.Price + sales.Tax
            sales.CostTotal = product.Cost
            sales.Adjust = 0
            sales.Amount = 1
            sales.Total = sales.Subtotal
            sales.UserId = 0
            sales.UserGroupId = 0
            sales.Enabled = True
            Context.InsertOnSubmit(sales)

            '■売上明細
            Dim salesDetail As New SalesDetail
            salesDetail.Id = BaseTable(Of SalesDetail).GetNewId(Context)
            salesDetail.SalesId = sales.Id
            salesDetail.No = 1
            salesDetail.Amount = 1
            salesDetail.ProductId = product.Id
            salesDetail.ProductName = product.Name
            salesDetail.Price = product.Price
            salesDetail.Cost = product.Cost
            salesDetail.PriceType = PriceTypes.TaxOut
            salesDetail.TaxTypeId = 1
            ' Uses the same computation as the sales header, so this detail's Tax and Total match
            ' sales.Tax and sales.Subtotal.
            salesDetail.Tax = Tax.GetTaxValue(product.Price, 8, RoundModes.Round)
            salesDetail.Total = salesDetail.Price + salesDetail.Tax
            salesDetail.CostTotal = salesDetail.Cost
            salesDetail.Enabled = True
            Context.InsertOnSubmit(salesDetail)

            '各種項目
            Dim specialItem As SpecialItem = Nothing

            specialItem = New SpecialItem()
            ' Thirteen SpecialItem rows follow: two group labels, three date fields, five
            ' free-text fields and three memo fields. Only the Name differs between them.
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "グループ1"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            specialItem = New SpecialItem()
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "グループ2"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            specialItem = New SpecialItem()
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "日付項目1"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            specialItem = New SpecialItem()
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "日付項目2"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            specialItem = New SpecialItem()
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "日付項目3"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            specialItem = New SpecialItem()
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "自由入力欄1"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            specialItem = New SpecialItem()
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "自由入力欄2"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            specialItem = New SpecialItem()
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "自由入力欄3"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            specialItem = New SpecialItem()
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "自由入力欄4"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            specialItem = New SpecialItem()
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "自由入力欄5"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            specialItem = New SpecialItem()
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "メモ1"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            specialItem = New SpecialItem()
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "メモ2"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            specialItem = New SpecialItem()
            specialItem.Id = BaseTable(Of SpecialItem).GetNewId()
            specialItem.Name = "メモ3"
            specialItem.Enabled = True
            Context.InsertOnSubmit(specialItem)

            Dim settings As New Settings
            settings.Id = BaseTable(Of Settings).GetNewId(Context)
            settings.DataBaseVersion = 10
            ' The seven default list columns are joined with line feeds only.
            settings.CustomerListColumns = String.Join(vbLf, {"Code", "Name", "Kana", "PhoneNumber", "PostalCode", "Address1", "Address2"})
            ' Each preset is one CRLF-terminated line of comma-separated Key=value pairs. The
            ' third preset sets LimitDate to [now] 10 days.
            settings.SupportPreset = "Name=未対応検索,Incomplete=true,Limit=100" & vbCrLf & "Name=直近検索,Limit=100" & vbCrLf & "Name=要対応検索,Incomplete=true,LimitDate=[now] 10 days" & vbCrLf
            settings.DailyReportTemplate = "□本日の作業内容" & vbCrLf & "　" & vbCrLf & "　" & vbCrLf & "□次回の作業内容" & vbCrLf & "　" & vbCrLf & "　" & vbCrLf & "□連絡事項" & vbCrLf & "　"
            settings.StartMonth = 1
            settings.Enabled = True
            Context.InsertOnSubmit(settings)

            ' Ends the transaction opened at the start of the With block.
            Context.Commit()

        End With

    End Sub


    ''' <summary>
    ''' Builds one script of create table and create index statements joined with CRLF. Each
    ''' statement keeps its own trailing semicolon.
    ''' </summary>
    Private Shared Function GetCreateCommandText(ByVal command As Commander) As String

        Dim commands As New List(Of String)

        ' Every column is listed inline here, whereas CreateTable derives columns from the mapped
        ' properties.
        commands.Add("create table if not exists Customer (Id integer primary key unique not null, Code varchar, Name varchar, Kana varchar, Type int, Abbreviation varchar, Honorific varchar, Gender int, BirthDate datetime, PostalCode varchar, Address1 varchar, Address2 varchar, PhoneNumber1 varchar, PhoneNumber2 varchar, PhoneNumberNote1  varchar, PhoneNumberNote2 varchar, FaxNumber varchar, Email varchar, MobileMail varchar, Url varchar, UserIds varchar, CustomerGroup1Id integer, CustomerGroup2Id integer, WorkplaceName varchar, WorkplaceKana varchar, WorkplacePost varchar, WorkplaceUnit varchar, WorkplacePhoneNumber varchar, WorkplacePhoneNumberNote varchar, WorkplacePostalCode varchar, WorkplaceAddress1 varchar, WorkplaceAddress2 varchar, Attachments varchar, RegistedAt datetime, SpecialDate1 datetime, SpecialDate2 datetime, SpecialDate3 datetime, SpecialText1 varchar, SpecialText2 varchar, SpecialText3 varchar, SpecialText4 varchar, SpecialText5 varchar, Note1 varchar, Note2 varchar, Note3 varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists CustomerGroup1 (Id integer primary key unique not null, Code varchar, Name varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists CustomerGroup2 (Id integer primary key unique not null, Code varchar, Name varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists Official (Id integer primary key unique not null, Code varchar, Name varchar, Kana varchar, OfficialTypeId integer, PhoneNumber varchar, Email varchar, CustomerId integer, CompanyName varchar, Post varchar, Unit varchar, Note varchar, IsActive boolean, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists User (Id integer primary key unique not null, Code varchar, Name varchar, Kana varchar, Email varchar, LoginCode varchar, LoginPassword varchar, Permission int, GraphColor int, Settings varchar, UserGroupIds varchar, IsActive boolean, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists UserGroup (Id integer primary key unique not null, Code varchar, Name varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists Product (Id integer primary key unique not null, Code varchar, Name varchar, Kana varchar, Abbreviation varchar, ProductGroupId integer, Unit varchar, PriceType int, TaxTypeId integer, Price decimal, Cost decimal, Status boolean, Attachments varchar, Note1 varchar, Note2 varchar, Note3 varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists ProductGroup (Id integer primary key unique not null, Code varchar, Name varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists Settings (Id integer primary key unique not null, DataBaseVersion integer, OpenPassword varchar, SalesPassword varchar, DailyReportTemplate varchar, CustomerListColumns varchar, SupportPreset varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists SpecialItem (Id integer primary key unique not null, Name varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists Holiday (Id integer primary key unique not null, Date datetime, Name varchar, IsDownloaded boolean, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists Tax (Id integer primary key unique not null, TaxTypeId integer, Date datetime, Rate decimal, RoundMode int, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists TaxType (Id integer primary key unique not null, Code varchar, Name varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists OfficialType (Id integer primary key unique not null, Code varchar, Name varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists SupportType (Id integer primary key unique not null, Code varchar, Name varchar, CustomerId integer, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists Support (Id integer primary key unique not null, CustomerId integer, OfficialName varchar, SupportTypeId integer, Title varchar, Status boolean, LimitDate datetime, FinishDate datetime, Attachments varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists SupportDetail (Id integer primary key unique not null, SupportId integer, Date datetime, UserIds varchar, Content varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists Sales (Id integer primary key unique not null, CustomerId integer, CustomerName varchar, OfficialName varchar, Date datetime, UserId integer, UserGroupId integer, Title varchar, IsPaid boolean, Amount int, Subtotal decimal, TaxOut decimal, Adjust decimal, Total decimal, Tax decimal, CostTotal decimal, Note varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists SalesDetail (Id integer primary key unique not null, SalesId integer, No int, ProductId integer, ProductName varchar, ProductKana varchar, Amount int, Cost decimal, Price decimal,  Total decimal, Tax decimal, CostTotal decimal, Unit varchar, PriceType int, TaxTypeId integer, Note varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists Schedule (Id integer primary key unique not null, CustomerId integer, OfficialName varchar, StartDate datetime, FinishDate datetime, UserIds varchar, Title varchar, Content varchar, NavigationRange int, Status boolean, IsAllDay boolean, IsPrivate boolean, RoutineId integer, Place varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists DailyReport (Id integer primary key unique not null, UserId integer, Date datetime, Content varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists DailyReportDetail (Id integer primary key unique not null, DailyReportId integer, Date datetime, Content varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists Routine (Id integer primary key unique not null, RangeStartDate datetime, RangeFinishDate datetime, RepeatType int, DayOfWeeks int, RepeatStep int, IrregularSettings varchar, StartDate datetime, FinishDate datetime, IsAllDay boolean, IsLastDay boolean, StartDay int, FinishDay int, StartHour int, FinishHour int, StartMinute int, FinishMinute int, Title varchar, CustomerId long, NavigationRange int, UserIds varchar, Content varchar, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists Sequence (Id integer primary key unique not null, Name varchar, Key integer, Status int, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        commands.Add("create table if not exists FootPrint (Id integer primary key unique not null, Counter integer, CreatedAt datetime, UpdatedAt datetime, DeletedAt datetime, EditorId integer, Enabled boolean, SyncNumber integer, SyncChar varchar);")

        'インデックス作成
        commands.Add("create index if not exists Customer_Id on Customer(Id);")
        commands.Add("create index if not exists Customer_Enabled on Customer(Enabled);")
        commands.Add("create index if not exists Customer_CustomerGroup1Id on Customer(CustomerGroup1Id);")
        commands.Add("create index if not exists Customer_CustomerGroup2Id on Customer(CustomerGroup2Id);")
        commands.Add("create index if not exists Support_Id on Support(Id);")
        commands.Add("create index if not exists Support_LastSupportDate on Support(LastSupportDate);")
        commands.Add("create index if not exists SupportDetail_Id on SupportDetail(Id);")
        commands.Add("create index if not exists SupportDetail_SupportId on SupportDetail(SupportId);")
        commands.Add("create index if not exists Schedule_Id on Schedule(Id);")
        commands.Add("create index if not exists Schedule_Date on Schedule(StartDate, FinishDate);")
        commands.Add("create index if not exists Sequence_Id on Sequence(Id);")
        commands.Add("create index if not exists Sequence_Name on Sequence(Name);")
        commands.Add("create index if not exists Sequence_Key on Sequence(Key);")
        commands.Add("create index if not exists Sequence_NameKey on Sequence(Name,Key);")
        commands.Add("create index if not exists Sales_Id on Sales(Id);")
        commands.Add("create index if not exists Sales_Date on Sales(Date);")
        commands.Add("create index if not exists Sales_CustomerId on Sales(CustomerId);")
        commands.Add("create index if not exists SalesDetail_Id on SalesDetail(Id);")
        commands.Add("create index if not exists SalesDetail_SalesId on SalesDetail(SalesId);")
        commands.Add("create index if not exists SalesDetail_ProductId on SalesDetail(ProductId);")
        commands.Add("create index if not exists SalesDetail_SalesId_ProductId on SalesDetail(SalesId, ProductId);")
        commands.Add("create index if not exists SalesDetail_Enabled on SalesDetail(Enabled);")
        commands.Add("create index if not exists Product_Id on Product(Id);")
        commands.Add("create index if not exists Product_ProductGroupId on Product(ProductGroupId);")

        Return String.Join(vbCrLf, commands.ToArray)
    End Function


    ''' <summary>
    ''' データベースのチェックを行う
    ''' </summary>
    Public Shared Function CheckDataBase(ByVal path As String) As Boolean

        ' Applies the same backslash escaping as Initialize before asking the connector for the
        ' file's version.
        Dim result As Long = SQLiteConnector.CheckDataBase(path.Replace("\", "\\"), SystemConst.DataBasePassword)

        ' A negative result means the file was not recognised. The message shows the path as
        ' passed in, without the escaping.
        If result < 0 Then
            Dim message As String = "顧客マネージャーのデータベースではないため" & vbCrLf _
                & "開くことができませんでした。" & vbCrLf & vbCrLf & path
            MsgBox(message, MsgBoxStyle.Exclamation, "コンバーター")
            Return False
        End If

        ' With MaximumVersion at 17, a result of 18 is refused. A result of 17 or lower passes,
        ' and VersionUp later brings it up to 17.
        If MaximumVersion < result Then
            Dim message As String = "お使いのデータベースはこのバージョンでは開くことができません。" & vbCrLf _
                & "最新バージョンをインストールして再度、お試しください。" & vbCrLf & vbCrLf & path
            MsgBox(message, MsgBoxStyle.Exclamation, "コンバーター")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' データベースのバージョンを取得する
    ''' </summary>
    Public Shared Function GetDataBaseVersion() As Integer

        ' Reports version 0 instead of throwing when no Connector is set.
        If Not Connected Then Return 0

        ' A short-lived commander serves the single scalar query and is disposed when the Using
        ' block ends.
        Using command As Commander = Connector.CreateCommander()
            Return GetDataBaseVersion(command)
        End Using

    End Function

    ''' <summary>
    ''' データベースのバージョンを取得する
    ''' </summary>
    Public Shared Function GetDataBaseVersion(ByVal command As Commander) As Integer
        ' user_version is the integer SQLite keeps in the file header, and it is 0 in a new file.
        ' A newly created database therefore runs every upgrade step.
        Return CInt(command.ExecuteScalar("PRAGMA user_version;"))
    End Function

    ''' <summary>
    ''' データベースのバージョンアップ
    ''' </summary>
    ''' <param name="showMessage">バージョンアップメッセージを表示する場合はTrue</param>
    ''' <returns>バージョンアップに成功した場合はTrue</returns>
    Private Shared Function VersionUp(Optional ByVal showMessage As Boolean = True) As Boolean

        ' This first read only decides whether the confirmation prompt is needed.
        Dim version As Integer = GetDataBaseVersion()

        If version < MaximumVersion Then
            If showMessage Then
                Dim message As String = "データベースを更新します。" & vbCrLf _
                    & "共有でご利用の場合は他のユーザーにアプリケーションの終了を促してください。" & vbCrLf _
                    & "他のユーザーが開いたままデータベースを更新すると" & vbCrLf _
                    & "データベースが破損する可能性があります。" & vbCrLf & vbCrLf _
                    & "［はい］を押すと更新を開始します。" & vbCrLf _
                    & "［いいえ］を押すとアプリケーションを終了します。"
                ' Any answer other than Yes returns False before any step runs. Initialize then
                ' closes the database and exits.
                If MsgBox(message, MsgBoxStyle.Information + MsgBoxStyle.YesNo, "コンバーター") <> MsgBoxResult.Yes Then
                    Return False
                End If

            End If
        End If

        ' Read again and then held fixed for the chain below. A file at version 15 runs only
        ' VersionUpTo16 and VersionUpTo17, while a new file at 0 runs all seventeen steps in
        ' order.
        version = GetDataBaseVersion()

        ' Each step writes its own number into user_version before it commits. If the chain stops
        ' part way, a later Initialize starts from the last number that was written.
        If version < 1 Then : VersionUpTo1() : End If
        If version < 2 Then : VersionUpTo2() : End If
        If version < 3 Then : VersionUpTo3() : End If
        If version < 4 Then : VersionUpTo4() : End If
        If version < 5 Then : VersionUpTo5() : End If
        If version < 6 Then : VersionUpTo6() : End If
        If version < 7 Then : VersionUpTo7() : End If
        If version < 8 Then : VersionUpTo8() : End If
        If version < 9 Then : VersionUpTo9() : End If
        If version < 10 Then : VersionUpTo10() : End If
        If version < 11 Then : VersionUpTo11() : End If
        If version < 12 Then : VersionUpTo12() : End If
        If version < 13 Then : VersionUpTo13() : End If
        If version < 14 Then : VersionUpTo14() : End If
        If version < 15 Then : VersionUpTo15() : End If
        If version < 16 Then : VersionUpTo16() : End If
        If version < 17 Then : VersionUpTo17() : End If

        ' version still holds the value read before the chain, so the completion message appears
        ' only when steps actually ran and prompting is enabled.
        If version < MaximumVersion Then
            If showMessage Then
                Dim message As String = "データベースの更新が完了しました。"
                MsgBox(message, MsgBoxStyle.Information, "コンバーター")
            End If
        End If

        ' Also returned when the file was already at MaximumVersion and no step ran.
        Return True

    End Function

    ''' <summary>
    ''' バージョン管理
    ''' </summary>
    Private Shared Sub VersionUpTo1()

        ' Every step follows the same order: rebuild the shared Context, open a transaction on it,
        ' run its statements, write the version, then Commit, which submits and commits.
        Refresh()

        BeginTransaction()
        Using command As Commander = Connector.CreateCommander()
            'スキーマ更新処理
            command.ExecuteNonQuery("PRAGMA user_version = 1;")
        End Using
        Commit()

    End Sub

    Private Shared Sub VersionUpTo2()

        Refresh()

        BeginTransaction()

        'バージョンアップ処理
        Using Context As Context = Connector.CreateContext()
            ' Inside this Using block, the local Context shadows the shared property. The loops
            ' stamp UpdatedAt on every customer and on both group tables.
            For Each customer As Customer In BaseTable(Of Customer).Table
                customer.UpdatedAt = Now
            Next
            For Each customerGroup1 As CustomerGroup1 In BaseTable(Of CustomerGroup1).Table
                customerGroup1.UpdatedAt = Now
            Next
            For Each customerGroup2 As CustomerGroup2 In BaseTable(Of CustomerGroup2).Table
                customerGroup2.UpdatedAt = Now
            Next
        End Using

        'バージョン番号を改める
        Using command As Commander = Connector.CreateCommander()
            'スキーマ更新処理
            command.ExecuteNonQuery("PRAGMA user_version = 2;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo3()

        Refresh()

        BeginTransaction()

        'バージョンアップ処理
        Using Context As Context = Connector.CreateContext()
            For Each product As Product In BaseTable(Of Product).Table
                ' Products with TaxTypeId 0 are pointed at tax type 1. Any other value is kept.
                If product.TaxTypeId = 0 Then product.TaxTypeId = 1
            Next
        End Using

        Using command As Commander = Connector.CreateCommander()
            'スキーマ更新処理
            command.ExecuteNonQuery("PRAGMA user_version = 3;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo4()

        Refresh()

        BeginTransaction()

        'バージョンアップ処理
        Using Context As Context = Connector.CreateContext()
            For Each user As User In BaseTable(Of User).Table
                ' Every existing user is given PERMISSION_ADMINISTRATOR, whatever permission it
                ' had before.
                user.Permission = User.PERMISSION_ADMINISTRATOR
            Next
        End Using

        Using command As Commander = Connector.CreateCommander()
            'スキーマ更新処理
            command.ExecuteNonQuery("PRAGMA user_version = 4;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo5()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()
            '完了済みフラグ
            command.ExecuteNonQuery("update Schedule set IsFinishedHide = 0 where RoutineId < 0;")
            ' The sign of RoutineId decides the flag: negative values get 0 and positive values
            ' get 1. A RoutineId of exactly 0 matches neither statement and stays unchanged until
            ' VersionUpTo7.
            command.ExecuteNonQuery("update Schedule set IsFinishedHide = 1 where 0 < RoutineId;")
            ' Every routine is reset to 0, regardless of its earlier value.
            command.ExecuteNonQuery("update Routine set IsFinishedHide = 0;")

            command.ExecuteNonQuery("PRAGMA user_version = 5;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo6()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()
            '完了済みフラグ
            command.ExecuteNonQuery("update Schedule set CompletedAt = StartDate where Status = 1;")

            ' Before the version is written, finished schedules (Status = 1) receive CompletedAt
            ' copied from StartDate. Unfinished schedules keep whatever CompletedAt they had.
            command.ExecuteNonQuery("PRAGMA user_version = 6;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo7()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()
            '完了済みフラグ
            command.ExecuteNonQuery("update Schedule set IsFinishedHide = 0 where RoutineId <= 0;")

            ' The statement above extends VersionUpTo5's rule to RoutineId 0. Every schedule
            ' without a positive RoutineId now has IsFinishedHide 0.
            command.ExecuteNonQuery("PRAGMA user_version = 7;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo8()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()
            ' Capital is set to 0 for every customer, regardless of its earlier content.
            command.ExecuteNonQuery("update Customer set Capital = 0;")

            command.ExecuteNonQuery("PRAGMA user_version = 8;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo9()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()
            '項目追加のみ
            command.ExecuteNonQuery("PRAGMA user_version = 9;")
        End Using

        ' No data changes in this step. Its columns come from CreateTable, which Initialize runs
        ' before VersionUp.
        Commit()

    End Sub

    Private Shared Sub VersionUpTo10()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()
            ' Negative NavigationRange values become 0 in both Schedule and Routine, so -1 becomes
            ' 0. Zero and positive values are not touched.
            command.ExecuteNonQuery("UPDATE Schedule SET NavigationRange = 0 WHERE NavigationRange < 0;")
            command.ExecuteNonQuery("UPDATE Routine SET NavigationRange = 0 WHERE NavigationRange < 0;")

            command.ExecuteNonQuery("PRAGMA user_version = 10;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo11()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()
            ' Applies to every Settings row: AdjustFisicalYear becomes 0 and StartMonth becomes 1.
            command.ExecuteNonQuery("UPDATE Settings SET AdjustFisicalYear = 0, StartMonth = 1;")

            command.ExecuteNonQuery("PRAGMA user_version = 11;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo12()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()
            ' Every Settings row gets SendFeedBack 1.
            command.ExecuteNonQuery("UPDATE Settings SET SendFeedBack = 1;")

            command.ExecuteNonQuery("PRAGMA user_version = 12;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo13()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()

            '更新では何もしない
            command.ExecuteNonQuery("PRAGMA user_version = 13;")
        End Using

        ' Steps 13, 14 and 16 only advance user_version, which keeps the numbered chain in
        ' VersionUp continuous.
        Commit()

    End Sub

    Private Shared Sub VersionUpTo14()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()

            '更新では何もしない
            command.ExecuteNonQuery("PRAGMA user_version = 14;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo15()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()

            '最終発生日の調整
            command.ExecuteNonQuery("update Support set LastDate = (select Max(Date) from SupportDetail sd where sd.SupportId = Support.Id Group By sd.SupportId);")

            ' The statement above sets each Support's LastDate to the latest Date among its
            ' SupportDetail rows. A Support with no details gets NULL, because the subquery
            ' returns no row.
            command.ExecuteNonQuery("PRAGMA user_version = 15;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo16()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()

            '更新では何もしない
            command.ExecuteNonQuery("PRAGMA user_version = 16;")
        End Using

        Commit()

    End Sub

    Private Shared Sub VersionUpTo17()

        Refresh()

        BeginTransaction()

        Using command As Commander = Connector.CreateCommander()

            '開始月が無効の場合に１年単位で表示にする
            command.ExecuteNonQuery("update Settings set StartMonth = 1 where StartMonth <= 0;")

            ' The statement above only changes StartMonth values of 0 or below, so 0 becomes 1.
            ' Values from 1 to 12 stay as they were.
            command.ExecuteNonQuery("PRAGMA user_version = 17;")
        End Using

        Commit()

    End Sub

#End Region

#Region "データベースバージョン"

    ''' <summary>
    ''' 現在のユーザーバージョン
    ''' </summary>
    Private Shared ReadOnly Property MaximumVersion As Integer
        Get
            ' The highest step VersionUp knows. Adding a VersionUpTo18 means raising this value
            ' and adding a version < 18 line in VersionUp. CheckDataBase refuses files whose
            ' version is above this number.
            Return 17
        End Get
    End Property

#End Region

End Class
