' Wraps one Access (Jet 4.0) OLE DB connection per instance around a single OleDbCommand that
' every query method reuses: set the text, add dictionary parameters, execute, then clear them.
' The constructors build the connection string in three ways and open it in a loop that sleeps and
' retries while each OleDbError carries a listed native error number. The last data reader stays
' open for Read, Item, GetValues and GetNames until the next query or Dispose closes it.
' ExecuteNonQuery begins a transaction lazily, Commit or RollBack ends it, Dispose rolls back one
' left open, and failures go through ErrorFunction, which logs and throws.
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Diagnostics
Imports System.Text
Imports System.IO
Imports System.IO.Directory
Imports System.Runtime.InteropServices
Imports System.Linq

''' <summary>
''' Access DB取扱用のユーティリティクラス
''' </summary>
Public Class MDBAssist
    Implements IDisposable
#Region "定数"
    ''' <summary>エラー発生箇所表示フォーマット</summary>
    Protected Const ERROR_PLACE_FORMAT As String = "【{0}:{1}:MDBAssist】"
    ''' <summary>エンコード文字列名</summary>
    Protected Const ENCODE_NAME As String = "Shift-JIS"
    ''' <summary>タイムスタンプ表示フォーマット</summary>
    Protected Const TIMESTAMP_FORMAT As String = "yyyyMMdd HH:mm:ss"
    ''' <summary>接続文字列（DB名、ユーザーID、パスワードをセット）</summary>
    Public Const CONNECTION_FORMAT As String = "Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=""{0}"";User ID={1};Mode={3};Jet OLEDB:Database Password={2};"
#End Region

#Region "クラス変数"
    ''' <summary>接続文字列</summary>
    Protected Shared _ConnectionString As String = ""
    ''' <summary>エラーログファイル</summary>
    ''' <remarks>何も指定しないとエラーログを出力しない</remarks>
    Protected Shared _ErrorLogName As String = ""
    ''' <summary>エラーログ出力フラグ</summary>
    ''' <remarks>True:出力,False:出力しない</remarks>
    Protected Shared _ErrorLogFLag As Boolean = False
    ''' <summary>Shift-JISエンコーディング</summary>
    ''' <remarks></remarks>
    Protected Shared _ShiftJISEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(ENCODE_NAME)
#End Region

#Region "パブリックプロパティ"
    ''' <summary>
    ''' 接続文字列の取得、設定
    ''' </summary>
    ''' <value>変更したい接続文字列</value>
    ''' <returns>現在の接続文字列</returns>
    ''' <remarks></remarks>
    Public Shared Property ConnectionString() As String
        Get
            ' The value is shared by every instance, and the OpenMode constructor reads it, so it
            ' must be set before that constructor runs. After SetConnectionString it still holds
            ' the text "{0}" in the Mode slot, which that constructor fills per instance.
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            ' A string assigned here with no "{0}" item passes through the later String.Format
            ' unchanged, so the OpenMode argument then has no effect. Literal braces in it must be
            ' doubled, or that Format throws FormatException.
            _ConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' DB名、ユーザーID、パスワードから接続文字列を設定する
    ''' </summary>
    ''' <param name="db_file">データベース名</param>
    ''' <param name="user_id">ユーザーID</param>
    ''' <param name="password">パスワード</param>
    ''' <remarks></remarks>
    Public Shared Sub SetConnectionString(ByVal db_file As String,
                                          ByVal user_id As String,
                                          ByVal password As String)
        ' Passing the text "{0}" as the fourth argument keeps a format item in the Mode slot, so
        ' each instance can choose its own mode. For example, file a.mdb, user Admin and password
        ' pw give ...Data Source="a.mdb";User ID=Admin;Mode={0};Jet OLEDB:Database Password=pw;,
        ' and OpenMode.ReadWrite later turns {0} into ReadWrite. Braces in the file name, user or
        ' password survive this Format and are then read as format items by the second one.
        _ConnectionString = String.Format(CONNECTION_FORMAT, _
                                          db_file, user_id, password, "{0}")
    End Sub
    ''' <summary>
    ''' エラーログファイル名の取得、設定
    ''' </summary>
    ''' <value>変更したいエラーログ名（フルパス）</value>
    ''' <returns>現在のエラーログ名（フルパス）</returns>
    ''' <remarks>エラーログ名を設定すること
    ''' エラーログファイルは追記式で書き込み</remarks>
    Public Shared Property ErrorLogName() As String
        Get
            Return _ErrorLogName
        End Get
        Set(ByVal value As String)
            ' The file is opened in append mode, never overwritten. The name goes to StreamWriter
            ' as given, so a relative path resolves against the process's current directory.
            _ErrorLogName = value
        End Set
    End Property
    ''' <summary>
    ''' エラーログ出力の有無の取得、設定
    ''' </summary>
    ''' <value>True:出力する,False:出力しない</value>
    ''' <returns>現在の設定</returns>
    ''' <remarks>エラーログファイル名を設定していないとエラー出力は行わない</remarks>
    Public Shared Property ErrorLogFlag() As Boolean
        Get
            Return _ErrorLogFLag
        End Get
        Set(ByVal value As Boolean)
            ' WriteDebugMessage checks this flag before writing. With the flag True but no usable
            ' name, the StreamWriter constructor throws, the empty Catch drops the exception, and
            ' no log line appears.
            _ErrorLogFLag = value
        End Set
    End Property
#End Region

#Region "プロパティ"
    ''' <summary>エラーメッセージの取得、設定</summary>
    ''' <value>エラーメッセージ</value>
    ''' <returns>エラー発生箇所とクエリーを含むエラーメッセージ</returns>
    ''' <remarks></remarks>
    Public Property Message() As String
        Get
            ' This holds the text composed by the setter, which starts with errorPlace. It keeps
            ' the last failure until the next one overwrites it.
            Return errorMessage
        End Get
        Set(ByVal value As String)
            ' The getter returns the composed text, so reading Message back does not give the
            ' assigned value. Assigning "x" stores errorPlace, then "x", a CRLF and the current
            ' CommandText (none when the connection failed before the command was made).
            errorMessage = errorPlace & value & vbCrLf & command?.CommandText
        End Set
    End Property
    ''' <summary>クエリーの取得、設定</summary>
    ''' <value>SQL</value>
    ''' <returns>現在のSQL</returns>
    ''' <remarks></remarks>
    Public Property Query() As String
        Get
            ' This reads the live command. After the dictionary overload of CreateDataAdapter,
            ' that is the clone, not the command inside the adapter.
            Return command.CommandText
        End Get
        Set(ByVal value As String)
            ' Together with Parameters, this is how the parameterless ExecuteReader and
            ' ExecuteNonQuery(transactionable) overloads get their statement.
            command.CommandText = value
        End Set
    End Property
    ''' <summary>DataAdapterの取得</summary>
    ''' <returns>CreateDataAdapterで作成したDataAdapter</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DataAdapter() As OleDbDataAdapter
        Get
            ' This is Nothing until CreateDataAdapter runs. Each call replaces it with a new
            ' adapter over the command as it is at that moment.
            Return adapter
        End Get
    End Property
#End Region

#Region "内部変数"
    ''' <summary>local connection</summary>
    Private connection As OleDbConnection = Nothing
    ''' <summary>local command</summary>
    Private command As OleDbCommand = Nothing
    ''' <summary>local reader</summary>
    Private reader As OleDbDataReader = Nothing
    ''' <summary>local DataAdapter</summary>
    Private adapter As OleDbDataAdapter = Nothing
    ''' <summary>local Transaction</summary>
    Private transaction As OleDbTransaction = Nothing

    ''' <summary>トランザクション開始フラグ</summary>
    Private isTran As Boolean = False
    ''' <summary>コミットorロールバックフラグ</summary>
    Private isCommitOrRollback As Boolean = False


    ''' <summary>例外発生箇所の詳細</summary>    
    Private errorPlace As String = ""
    ''' <summary>例外発生箇所の詳細（フォーマット後）</summary>
    Private errorMessage As String = ""

    ''' <summary>接続時にリトライするErrorNo</summary>
    Private allowedErrorNo As Integer() = {-67044352, _
                                           -536937472, _
                                           -544083682, _
                                           -67306500, _
                                           -544083682, _
                                           -69338147}

#End Region

    ''' <summary>
    ''' Access（mdb）接続時のオープンモード
    ''' </summary>
    ''' <remarks>Microsoft.Jet.OLEDB.4.0 Providerを使用する</remarks>
    Public Enum OpenMode As Integer
        ''' <summary>読み取り専用</summary>
        Read = 1
        ''' <summary>書き込み専用</summary>
        Write = 2
        ''' <summary>読み取り・書き込み可</summary>
        ReadWrite = 4
        ''' <summary>共有：すべて許可</summary>
        ShareDenyNone = 8
        ''' <summary>共有：読み取り不許可</summary>
        ShareDenyRead = 16
        ''' <summary>共有：書き込み不許可</summary>
        ShareDenyWrite = 32
        ''' <summary>占有モード：すべて不許可</summary>
        ShareExclusive = 64
    End Enum


    ''' <summary>Shift-JISエンコーディングの取得</summary>
    ''' <returns></returns>
    ''' <remarks>Shift-JISエンコーディングを取得する</remarks>
    Public Shared ReadOnly Property ShiftJisEncoding As Encoding
        Get
            ' The encoding is created once with the class's shared fields and used by every
            ' instance. WriteDebugMessage writes the log with it.
            Return _ShiftJISEncoding
        End Get
    End Property
    ''' <summary>コンストラクタ処理</summary>
    ''' <remarks>初期化処理</remarks>
    Protected Sub Initialize()
        '
        ' クエリ－オブジェクト生成
        command = connection.CreateCommand()

        '
        ' クエリ－プロパティ初期化
        command.CommandText = ""


        '
        ' 接続
        connection.Open()

        '
        ' その他
        reader = Nothing
        ' The connection has just opened, so no transaction is pending and none has completed.
        ' ExecuteNonQuery reads isTran to decide whether to begin one.
        isCommitOrRollback = False
        isTran = False


        '
        ' エラー発生位置の保存
        Dim sf As StackFrame = New StackFrame(1)
        ' Frame 1 is the method that called Initialize. From the constructors shown, that is a
        ' constructor of this class, whose method name is .ctor.
        Dim mi As MethodBase = sf.GetMethod()
        ' errorPlace is set only after Open has succeeded. Failures while connecting are therefore
        ' logged and reported with no place text. The result looks like 【full type
        ' name:.ctor:MDBAssist】.
        errorPlace = String.Format(ERROR_PLACE_FORMAT, mi.DeclaringType.FullName, mi.Name)

    End Sub
    ''' <summary>共通エラー処理</summary>
    ''' <param name="ex">キャッチしてきたException</param>
    ''' <remarks></remarks>
    Protected Sub ErrorFunction(ByVal ex As Exception)

        ' Message is set first, so the log line and any later read of Message describe this
        ' failure. Every path through ErrorFunction ends in a throw, so it never returns to its
        ' caller.
        Me.Message = ex.Message
        '
        ' エラー情報の表示
        WriteDebugMessage()

        '
        ' OleDb関連のみOleDbExceptionをスローする
        If TypeOf ex Is OleDbException Then
            ' The same OleDbException object is rethrown, so callers can still read its Errors
            ' collection and NativeError values.
            Throw ex
        Else
            ' Any other exception becomes an MDBAssistException built from the message text alone.
            Throw New MDBAssistException(ex.Message)
        End If

    End Sub

    ''' <summary>コンストラクタ</summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal mode As OpenMode)

        Dim connection_string As String
        Dim mode_string As String

        '
        ' 接続（リトライ）
        Do

            ' Each pass builds a new connection. A pass ends in one of three ways: Exit Do on
            ' success, a throw from ErrorFunction, or a 500 ms sleep followed by another pass.
            ' There is no retry count, so waiting lasts as long as every error stays in
            ' allowedErrorNo.
            Try


                ' 接続文字列にオプションを適用
                mode_string = MakeOpenMode(mode)
                ' ConnectionString must already hold a {0} item, as SetConnectionString leaves it.
                ' For mode ReadWrite Or ShareDenyNone (4 + 8 = 12), the item becomes
                ' ReadWrite|Share Deny None.
                connection_string = String.Format(ConnectionString, mode_string)

                ' コネクション作成
                connection = New OleDbConnection(connection_string)

                '
                ' 初期化処理
                Initialize()

                '
                ' ループ終了
                Exit Do

            Catch ex As OleDbException
                '
                ' リソースの開放
                If connection IsNot Nothing Then connection.Dispose()

                ' A retry needs every error in the collection to be allowed. The first error whose
                ' NativeError is not in allowedErrorNo makes ErrorFunction throw the
                ' OleDbException. An Errors collection with no entries throws nothing here and
                ' leads to a retry.
                For Each e As OleDbError In ex.Errors
                    ' Contains here is the LINQ extension on the array, matching the provider's
                    ' native error number exactly.
                    If Not allowedErrorNo.Contains(e.NativeError) Then
                        ErrorFunction(ex)
                    End If
                Next

                '
                ' スリープ
                System.Threading.Thread.Sleep(500)

            Catch ex As Exception

                '
                ' エラー処理
                ErrorFunction(ex)

                '
                ' ループ終了
                Exit Do

            End Try

        Loop


    End Sub
    ''' <summary>コンストラクタ</summary>
    ''' <param name="connection_string">オーバーライドされた接続文字列</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal connection_string As String)
        '
        ' 接続（リトライ）
        Do

            ' This is the same retry loop as the OpenMode constructor, but the string is used
            ' exactly as passed. It must already carry its Mode value, because no format item is
            ' filled in here.
            Try

                ' コネクション作成
                connection = New OleDbConnection(connection_string)

                '
                ' 初期化処理
                Initialize()

                '
                ' ループ終了
                Exit Do

            Catch ex As OleDbException

                '
                ' リソースの開放
                If connection IsNot Nothing Then connection.Dispose()

                ' The same all-errors rule applies: a single unlisted NativeError ends the loop
                ' with a throw.
                For Each e As OleDbError In ex.Errors
                    If Not allowedErrorNo.Contains(e.NativeError) Then
                        ErrorFunction(ex)
                    End If
                Next

                '
                ' スリープ
                System.Threading.Thread.Sleep(500)

            Catch ex As Exception

                '
                ' エラー処理
                ErrorFunction(ex)

                '
                ' ループ終了
                Exit Do

            End Try

        Loop


    End Sub

    ''' <summary>コンストラクタ</summary>
    ''' <param name="dbpath">MDBファイルパス</param>
    ''' <param name="catalog">カタログ(未使用)</param>
    ''' <param name="user">ユーザID</param>
    ''' <param name="password">パスワード</param>
    ''' <param name="mode">オープンモード</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal dbpath As String, _
                   ByVal catalog As String, _
                   ByVal user As String, _
                   ByVal password As String, _
                   ByVal mode As OpenMode)

        Dim connection_string As String
        Dim mode_string As String

        '
        ' 接続（リトライ）
        Do

            Try

                ' 接続文字列にオプションを適用
                mode_string = MakeOpenMode(mode)
                ' The string is built directly from CONNECTION_FORMAT, so the shared
                ' ConnectionString is neither read nor changed. Path c.mdb, user Admin, password
                ' pw and mode ShareExclusive (64) give Mode=Share Exclusive.
                connection_string = String.Format(CONNECTION_FORMAT, dbpath, user, password, mode_string)

                ' コネクション作成
                connection = New OleDbConnection(connection_string)

                '
                ' 初期化処理
                Initialize()

                '
                ' ループ終了
                Exit Do

            Catch ex As OleDbException

                '
                ' リソースの開放
                If connection IsNot Nothing Then connection.Dispose()

                ' The connection disposed in this Catch is replaced by a new one on the next pass,
                ' so no pass reuses a failed connection object.
                For Each e As OleDbError In ex.Errors
                    If Not allowedErrorNo.Contains(e.NativeError) Then
                        ErrorFunction(ex)
                    End If
                Next

                ' スリープ
                System.Threading.Thread.Sleep(500)

            Catch ex As Exception

                '
                ' エラー処理
                ErrorFunction(ex)

                '
                ' ループ終了
                Exit Do

            End Try

        Loop


    End Sub

    ''' <summary>オープンモード用フラグの作成</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeOpenMode(ByVal mode As OpenMode) As String
        ' Each set bit adds its provider keyword, and the words are joined with |. For example,
        ' Read Or ShareDenyWrite is 1 + 32 = 33 and gives Read|Share Deny Write.
        Dim tmp As New List(Of String)
        '
        ' フラグの作成
        If 0 < (mode And OpenMode.Read) Then
            tmp.Add("Read")
        End If
        If 0 < (mode And OpenMode.Write) Then
            tmp.Add("Write")
        End If
        ' ReadWrite is its own bit (4), not Read plus Write. Passing Read Or Write (3) gives
        ' Read|Write instead.
        If 0 < (mode And OpenMode.ReadWrite) Then
            tmp.Add("ReadWrite")
        End If
        If 0 < (mode And OpenMode.ShareDenyNone) Then
            tmp.Add("Share Deny None")
        End If
        If 0 < (mode And OpenMode.ShareDenyRead) Then
            tmp.Add("Share Deny Read")
        End If
        If 0 < (mode And OpenMode.ShareDenyWrite) Then
            tmp.Add("Share Deny Write")
        End If
        If 0 < (mode And OpenMode.ShareExclusive) Then
            tmp.Add("Share Exclusive")
        End If
        ' The order of words follows the checks above, from Read to Share Exclusive, whatever
        ' order the flags were combined in.
        Return String.Join("|", tmp.ToArray)
    End Function

    ''' <summary>DataReaderを閉じる</summary>
    ''' <remarks></remarks>
    Private Sub CloseDataReader()

        ' A connection can have only one open reader at a time, so every query method calls this
        ' first. A reader that is already closed or was never created is left alone, and the field
        ' keeps its reference either way.
        If reader IsNot Nothing AndAlso reader.IsClosed = False Then
            reader.Close()
        End If

    End Sub
    ''' <summary>パラメーターのクリア＆設定</summary>
    ''' <param name="param">パラメーター</param>
    ''' <remarks></remarks>
    Private Sub SetParameter(ByVal param As Dictionary(Of String, Object))

        ' This adds parameters and never clears them, so every caller clears Parameters
        ' afterwards; a statement that fails clears them itself. The OLE DB provider binds
        ' parameters by position, not by name, so the order in which the dictionary yields its
        ' keys must match the order of the markers in the SQL.
        For Each key As String In param.Keys
            ' The key becomes the parameter name, and OleDbParameter infers the parameter type
            ' from the runtime type of the value.
            command.Parameters.Add(New OleDbParameter(key, param(key)))
        Next

    End Sub

#Region "クエリーメソッド"
    ''' <summary>select文のみ発行</summary>
    ''' <remarks></remarks>
    Public Sub ExecuteReader()

        Try


            CloseDataReader()
            ' The reader is kept in the field so Read, Item, GetValues and GetNames can use it
            ' after this returns. It runs whatever text and parameters the command currently
            ' holds.
            reader = command.ExecuteReader()

        Catch ex As Exception
            ' Clearing on failure means a failed call leaves no parameters behind for the next
            ' statement. On success, this overload leaves them in place for its caller to clear.
            command.Parameters.Clear()
            ErrorFunction(ex)

        End Try
    End Sub
    ''' <summary>select文のみ発行</summary>
    ''' <param name="query">SQL（パラメーターを埋め込まない）</param>
    ''' <remarks></remarks>
    Public Sub ExecuteReader(ByVal query As String)

        ' Any parameters already on the command are sent with this text. That is why the
        ' dictionary overload adds its parameters before calling here.
        command.CommandText = query

        ExecuteReader()

    End Sub
    ''' <summary>select文のみ発行</summary>
    ''' <param name="query">SQL（パラメーター位置にはパラメーター記号を配置）</param>
    ''' <param name="parameter">パラメーター配列</param>
    ''' <remarks></remarks>
    Public Sub ExecuteReader(ByVal query As String, ByVal parameter As Dictionary(Of String, Object))

        SetParameter(parameter)

        '
        ' select文発行
        ExecuteReader(query)

        ' This runs only if the query succeeded. On failure, the inner call has already cleared
        ' the parameters before throwing.
        command.Parameters.Clear()

    End Sub
    ''' <summary>直近のexecuteReaderの項目名一覧を取得</summary>
    ''' <returns>一覧</returns>
    ''' <remarks></remarks>
    Public Function GetNames() As String()

        ' This returns Nothing before the first query. Afterwards the names come from the last
        ' reader, in column order; for example, SELECT ID, NAME gives {ID, NAME}.
        If reader IsNot Nothing Then
            Dim ret As New List(Of String)
            For i As Integer = 0 To reader.FieldCount - 1
                Dim n As String = reader.GetName(i)
                ret.Add(n)
            Next
            Return ret.ToArray
        Else
            Return Nothing
        End If

    End Function


    ''' <summary>更新系以外のsql発行時にDataAdapterにセット</summary>
    ''' <param name="sql">発行するSQL</param>
    ''' <remarks>パラメーターは先にセットしておく</remarks>
    Public Sub CreateDataAdapter(ByVal sql As String)

        Try

            ' Closing the reader leaves the connection free for the adapter to open its own reader
            ' when it fills.
            CloseDataReader()

            ' 汎用実行の場合
            command.CommandText = sql

            ' DataAdapterにコマンドを適用
            adapter = New OleDbDataAdapter(command)


        Catch ex As Exception

            ' Nothing runs against the database in this method. Errors in the SQL itself surface
            ' later, when the adapter fills, outside this Try.
            ErrorFunction(ex)

        End Try
    End Sub
    ''' <summary>更新系以外のsql発行時にDataAdapterにセット</summary>
    ''' <param name="sql">発行するSQL</param>
    ''' <param name="parameter">パラメーター</param>
    ''' <remarks></remarks>
    Public Sub CreateDataAdapter(ByVal sql As String, ByVal parameter As Dictionary(Of String, Object))

        '
        ' パラメーターセット
        SetParameter(parameter)


        ' The adapter is built over the command that still holds the parameters just added. The
        ' one-argument overload does not clone, so an adapter made by it shares the live command,
        ' and later queries change its text and parameters.
        CreateDataAdapter(sql)

        ' DataAdapterのコマンドは値を持ったまま残し、以後の呼び出しには写しを使う
        command = command.Clone()
        command.Parameters.Clear()

    End Sub

    ''' <summary>insert,update,delete用。事前にcommandにSQLとパラメーターをセットしておく</summary>
    ''' <param name="transactionable">トランザクションを張るかのフラグ</param>
    ''' <remarks></remarks>
    Public Sub ExecuteNonQuery(Optional ByVal transactionable As Boolean = False)

        Try


            CloseDataReader()

            ' A transaction is begun on the first transactionable call after the instance opened or
            ' after the last Commit or RollBack; until one of those, later calls reuse it through
            ' command.Transaction. While command.Transaction is set, calls with transactionable
            ' False also run inside it.
            If transactionable AndAlso Not isTran Then
                ' トランザクション開始
                transaction = connection.BeginTransaction()
                ' OLE DB requires a command on a connection with a pending transaction to have
                ' Transaction set, or execution throws InvalidOperationException. BeginTransaction
                ' alone does not attach the command.
                command.Transaction = transaction
                isTran = True
                ' This is cleared so that Commit and RollBack act on the new transaction instead
                ' of returning early.
                isCommitOrRollback = False
            End If

            ' This runs whatever text and parameters the command holds. The affected-row count it
            ' returns is discarded.
            command.ExecuteNonQuery()


        Catch ex As Exception

            ' RollBack returns at once when no transaction is pending, so a failed
            ' non-transactional statement simply throws. A failure inside a transaction undoes
            ' every statement run in it so far before ErrorFunction rethrows.
            command.Parameters.Clear()
            '
            ' ロールバック
            RollBack()
            ErrorFunction(ex)

        End Try


    End Sub
    ''' <summary>insert,update,delete用</summary>
    ''' <param name="query">SQL（パラメーターを埋め込まない）</param>
    ''' <param name="transactionable">トランザクションを張るかのフラグ</param>
    ''' <remarks></remarks>
    Public Sub ExecuteNonQuery(ByVal query As String, _
                               Optional ByVal transactionable As Boolean = False, _
                               Optional ByVal let_commit As Boolean = False)
        ' Only the text is set here. Parameters must already be on the command, as InsertData and
        ' UpdateData put them there beforehand.
        command.CommandText = query

        ExecuteNonQuery(transactionable)

        '
        ' コミット
        If let_commit Then
            ' Commit is reached only when ExecuteNonQuery succeeded. With transactionable False
            ' but a transaction still pending from an earlier call, that transaction is committed.
            ' If none was ever begun, transaction is Nothing, Commit fails, and ErrorFunction
            ' throws MDBAssistException. After one has already been committed, Commit just
            ' returns.
            Commit()
        End If

    End Sub
    ''' <summary>insert,update,delete用</summary>
    ''' <param name="query">SQL（パラメーター位置にはパラメーター記号を配置）</param>
    ''' <param name="parameter">パラメーター配列</param>
    ''' <param name="transactionable">トランザクションを張るかのフラグ</param>
    ''' <remarks></remarks>
    Public Sub ExecuteNonQuery(ByVal query As String, _
                               ByVal parameter As Dictionary(Of String, Object), _
                               Optional ByVal transactionable As Boolean = False, _
                               Optional ByVal let_commit As Boolean = False)

        '
        ' パラメーターを追加
        SetParameter(parameter)

        '
        ' update文発行
        ExecuteNonQuery(query, transactionable, let_commit)

        ' On failure this line is skipped, but ExecuteNonQuery has already cleared the parameters
        ' before throwing.
        command.Parameters.Clear()

    End Sub

    ''' <summary>Select用で最初の行の指定したカラムの値を返す</summary>
    ''' <param name="field">カラム</param>
    ''' <param name="table">テーブル</param>
    ''' <param name="where">where（任意）</param>
    ''' <param name="order">ORDER（任意）</param>
    ''' <param name="default">該当レコードがない場合の返却値（任意）</param>
    ''' <returns></returns>
    ''' <remarks>SELECT TOP 1 カラム FROM テーブル ORDER BY **** に相当</remarks>
    Public Function ExecuteScalar(ByVal field As String, _
                        ByVal table As String, _
                        Optional ByVal where As String = "", _
                        Optional ByVal order As String = "", _
                        Optional ByVal [default] As Object = Nothing) As Object

        CloseDataReader()
        Dim ret As Object = [default]

        Try

            ' For example, field NAME, table T, where ID = 1 and order NAME give SELECT TOP 1 NAME
            ' FROM T WHERE ID = 1 ORDER BY NAME. Any piece passed as an empty string is left out
            ' of the query.
            Dim query As String = "SELECT TOP 1 "

            ' フィールド指定
            If field <> "" Then
                query &= field
            End If

            ' テーブル指定
            If table <> "" Then
                query &= " FROM " & table
            End If

            ' where指定
            If where <> "" Then
                query &= " WHERE " & where
            End If

            ' order by指定
            If order <> "" Then
                query &= " ORDER BY " & order
            End If

            ' Any parameters left on the command are sent too, because this overload neither adds
            ' nor clears them.
            command.CommandText = query

            ' ExecuteScalar returns Nothing when no row matches and DBNull when the first column
            ' holds NULL.
            Dim value As Object = command.ExecuteScalar

            ' Both cases keep the default, so the caller cannot tell "no row" from a NULL value.
            ' With a default of 0, either case returns 0.
            If value IsNot Nothing AndAlso Not DBNull.Value.Equals(value) Then
                ret = value
            End If

        Catch ex As Exception

            ErrorFunction(ex)

        End Try

        ' This is reached only on success, since ErrorFunction throws from the Catch.
        Return ret

    End Function

    ''' <summary>Select用で最初の行の最初の列の値を返す</summary>
    ''' <param name="query">select文（パラメーター位置にはパラメーター記号を配置）</param>
    ''' <param name="param">パラメーター</param>
    ''' <param name="default">該当レコードがない場合の返却値（任意）</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExecuteScalar(ByVal query As String, ByVal param As Dictionary(Of String, Object), Optional ByVal [default] As Object = Nothing) As Object
        CloseDataReader()
        Dim ret As Object = [default]
        Try

            ' クエリーセット
            CloseDataReader()
            ' The text is set before the parameters here. The order does not matter, because
            ' nothing runs until ExecuteScalar.
            command.CommandText = query

            ' パラメーターセット
            SetParameter(param)

            ' execute
            Dim value As Object = command.ExecuteScalar

            If value IsNot Nothing AndAlso Not DBNull.Value.Equals(value) Then
                ret = value
            End If

        Catch ex As Exception

            ErrorFunction(ex)

        Finally

            ' Finally runs even while ErrorFunction's exception is leaving the method, so the
            ' parameters are cleared on success and on failure alike.
            command.Parameters.Clear()

        End Try

        Return ret
    End Function

#End Region

#Region "トランザクション完了"
    ''' <summary>ロールバックを行う</summary>
    ''' <remarks></remarks>
    Public Sub RollBack()

        Try
            ' A transaction already committed or rolled back is not completed again; the next
            ' transactionable call begins a new one. An InvalidOperationException from Rollback is
            ' ignored and leaves the flag unset.
            If isCommitOrRollback OrElse transaction Is Nothing Then
                Exit Sub
            End If

            'ロールバック実行
            transaction.Rollback()
            ' The flags change only after Rollback returns. If Rollback throws, isTran stays True,
            ' and a later Dispose calls RollBack again.
            isCommitOrRollback = True
            isTran = False

            ' The empty Using only disposes the transaction. The field still refers to the
            ' disposed object, and isCommitOrRollback keeps it from being completed again.
            Using transaction
            End Using
            ' Detaching the transaction lets later statements run outside any transaction, instead
            ' of pointing at the finished one.
            command.Transaction = Nothing

        Catch ex As InvalidOperationException

            ' 何もしない

        Catch ex As Exception

            ' エラー時処理
            ErrorFunction(ex)

        End Try

    End Sub
    ''' <summary>コミットを行う</summary>
    ''' <remarks></remarks>
    Public Sub Commit()

        Try
            CloseDataReader()
            ' A Commit after the transaction was already committed or rolled back returns quietly
            ' without touching the database.
            If isCommitOrRollback Then
                Exit Sub
            End If

            ' コミット実行
            transaction.Commit()
            ' The flags change only after Commit returns, so a failed commit leaves the
            ' transaction pending for the RollBack in the Catch below.
            isCommitOrRollback = True
            isTran = False

            Using transaction
            End Using
            command.Transaction = Nothing

        Catch ex As InvalidOperationException

            ' コミットできなかったことを呼び出し元に伝える
            ErrorFunction(ex)

        Catch ex As Exception

            ' エラー時処理
            RollBack()
            ' For any failure other than InvalidOperationException, a pending transaction is
            ' rolled back first. RollBack still sees isCommitOrRollback as False, so it undoes the
            ' work before ErrorFunction throws.
            ErrorFunction(ex)

        End Try

    End Sub
#End Region

    ''' <summary>エラーメッセージの出力</summary>
    ''' <remarks>ErrorLogFlagがTrueの場合のみ出力</remarks>
    Private Sub WriteDebugMessage()

        ' errorMessage already starts with errorPlace, so the place appears twice in the line:
        ' timestamp, place, then place again, message, CRLF and SQL text. The timestamp is year,
        ' month and day, followed by 24-hour time.
        Dim print As String = Now.ToString(TIMESTAMP_FORMAT) & " " & errorPlace & " " & errorMessage

        ' エラーログファイル出力
        If ErrorLogFlag Then
            Try
                ' The file is opened in append mode with Shift-JIS, so each error adds a line. Any
                ' exception from opening or writing, including one caused by an empty name, is
                ' swallowed by the empty Catch, so it never replaces the failure being reported.
                Dim sw As New StreamWriter(ErrorLogName, True, ShiftJisEncoding)
                Using sw
                    sw.WriteLine(print)
                End Using
            Catch
            End Try
        End If


    End Sub

    ''' <summary>カレントレコードの項目取得（インデックス指定）</summary>
    ''' <value>列インデックス</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal index As Integer) As Object
        Get
            ' This needs a reader positioned on a row by Read. DBNull is returned as it is, not
            ' replaced.
            Return reader.Item(index)
        End Get
    End Property
    ''' <summary>カレントレコードの項目取得（カラム名指定）</summary>
    ''' <value>カラム名</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal name As String) As Object
        Get
            ' The column is looked up by name. An unknown name makes the reader throw
            ' IndexOutOfRangeException.
            Return reader.Item(name)
        End Get
    End Property
    ''' <summary>カレントレコードの項目取得（インデックス指定）</summary>
    ''' <value>列インデックス</value>
    ''' <param name="default">値がNullの場合に返却するデフォルト値</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal index As Integer, ByVal [default] As Object) As Object
        Get
            Dim ret As Object = reader.Item(index)
            ' DBNull and Nothing both map to the default. Count passes 0 here, so a NULL count
            ' reads as 0.
            If DBNull.Value.Equals(ret) OrElse ret Is Nothing Then
                ret = [default]
            End If
            Return ret
        End Get
    End Property
    ''' <summary>カレントレコードの項目取得（カラム名指定）</summary>
    ''' <value>カラム名</value>
    ''' <param name="default">値がNullの場合に返却するデフォルト値</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal name As String, ByVal [default] As Object) As Object
        Get
            Dim ret As Object = reader.Item(name)
            If DBNull.Value.Equals(ret) OrElse ret Is Nothing Then
                ret = [default]
            End If
            Return ret
        End Get
    End Property
    ''' <summary>
    ''' カレントレコードの全項目をObject[]で返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetValues() As Object()
        ' FieldCount sizes the array so GetValues fills every column; three columns give indices 0
        ' to 2. NULL columns arrive as DBNull, not as Nothing.
        Dim len As Integer = reader.FieldCount
        Dim ret(len - 1) As Object
        '
        ' 全項目取得
        reader.GetValues(ret)
        Return ret
    End Function
    ''' <summary>
    ''' DataReaderを1行進める
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Read() As Boolean
        ' This advances the reader kept from the last query, and False means there are no more
        ' rows. Count and Exists call it straight after ExecuteReader to test the first row.
        Return reader.Read
    End Function


#Region "最上位関数"

    ''' <summary>フィールド一覧を返す</summary>
    ''' <param name="table_name">テーブル名</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFieldList(ByVal table_name As String) As String()
        Return Nothing
    End Function

    ''' <summary>挿入処理</summary>
    ''' <param name="table_name">テーブル名</param>
    ''' <param name="data">挿入データ（key:挿入カラム名, Value:挿入データ）</param>
    ''' <param name="transactionable">トランザクションを張るかのフラグ</param>
    ''' <remarks></remarks>
    Public Sub InsertData(ByVal table_name As String, _
                          ByVal data As Dictionary(Of String, Object), _
                          Optional ByVal transactionable As Boolean = False, _
                          Optional ByVal let_commit As Boolean = False)

        '
        ' data.keys => f1, f2, ...
        Dim flds As New List(Of String)
        ' The keys are read once into a list, so the column list, the markers and the parameters
        ' all follow the same order, which positional binding relies on.
        For Each key As String In data.Keys
            flds.Add(key)
        Next

        '
        ' SQL生成
        Dim sql As String = " INSERT INTO " & table_name & " ( [" & String.Join("], [", flds.ToArray) & "]) VALUES (@vb_" & String.Join(", @vb_", flds.ToArray) & ");"


        ' パラメーターに条件、データを埋め込む
        command.Parameters.Clear()
        ' For example, keys ID and NAME give INSERT INTO T ( [ID], [NAME]) VALUES (@vb_ID,
        ' @vb_NAME); with the parameters added as @vb_ID, then @vb_NAME. The Clear just above
        ' drops anything left on the command.
        For Each fld As String In flds
            command.Parameters.Add(New OleDbParameter("@vb_" & fld, data.Item(fld)))
        Next

        '
        ' 実行
        ExecuteNonQuery(sql, transactionable, let_commit)

        ' This is reached only on success. On failure, ExecuteNonQuery has already cleared the
        ' parameters.
        command.Parameters.Clear()
    End Sub

    ''' <summary>更新処理</summary>
    ''' <param name="table_name">テーブル名</param>
    ''' <param name="data">更新データ（key:更新対照カラム名, Value:更新データ）</param>
    ''' <param name="where">更新条件（key:カラム名, value:値）（任意）</param>
    ''' <param name="transactionable">トランザクションを張るかのフラグ</param>
    ''' <remarks></remarks>
    Public Sub UpdateData(ByVal table_name As String, _
                          ByVal data As Dictionary(Of String, Object), _
                          ByVal where As Dictionary(Of String, Object), _
                          Optional ByVal transactionable As Boolean = False, _
                          Optional ByVal let_commit As Boolean = False)

        '
        ' data.keys => cols
        Dim cols As New List(Of String)
        For Each key As String In data.Keys
            cols.Add(key)
        Next

        '
        ' SQL生成
        Dim sql As String = "UPDATE " & table_name & " SET "

        '
        ' col1 = @vb_col1, col2 = @vb_col2, ...
        Dim tmp_array As New List(Of String)
        For Each col As String In cols
            tmp_array.Add("[" & col & "] = @vb_" & col)
        Next
        ' For example, data NAME = x gives UPDATE T SET [NAME] = @vb_NAME. Each column is
        ' bracketed, but the table name is used as given.
        sql &= String.Join(", ", tmp_array.ToArray)

        '
        ' where:
        ' col1 = @wh_w1 AND col2 = @wh_w2 AND col4 = @wh_w4 ...
        tmp_array.Clear()
        For Each key As String In where.Keys
            tmp_array.Add("[" & key & "] = @wh_" & key)
        Next

        ' An empty where dictionary adds no WHERE clause, so every row of the table is updated.
        If 0 < tmp_array.Count Then
            sql &= " WHERE " & String.Join(" AND ", tmp_array.ToArray)
        End If


        ' パラメーターに条件、データを埋め込む
        command.Parameters.Clear()
        ' Parameters are added in the same sequence as their markers in the text: all SET values
        ' first, then all conditions. For SET [NAME] = @vb_NAME WHERE [ID] = @wh_ID, x binds first
        ' and 1 second.
        For Each col As String In cols
            command.Parameters.Add(New OleDbParameter("@vb_" & col, data.Item(col)))
        Next
        For Each key As String In where.Keys
            command.Parameters.Add(New OleDbParameter("@wh_" & key, where.Item(key)))
        Next

        '
        ' 実行
        ExecuteNonQuery(sql, transactionable, let_commit)
        command.Parameters.Clear()

    End Sub

    ''' <summary>オーバーロード(where直接指定)</summary>
    ''' <param name="table_name">テーブル名</param>
    ''' <param name="data">更新データ（key:更新対照カラム名, Value:更新データ）</param>
    ''' <param name="where">更新条件（指定文字列 WHERE無しの場合自動セット）（任意）</param>
    ''' <param name="transactionable">トランザクションを張るかのフラグ</param>
    ''' <remarks></remarks>
    Public Sub UpdateData(ByVal table_name As String, _
                          ByVal data As Dictionary(Of String, Object), _
                          Optional ByVal where As String = "", _
                          Optional ByVal transactionable As Boolean = False, _
                          Optional ByVal let_commit As Boolean = False)

        '
        ' data.keys => cols
        Dim cols As New List(Of String)
        For Each key As String In data.Keys
            cols.Add(key)
        Next

        '
        ' SQL生成
        Dim sql As String = " UPDATE " & table_name & " SET "

        '
        ' col1 = @vb_col1, col2 = @vb_col2, ...
        Dim tmp_array As New List(Of String)
        For Each col As String In cols
            tmp_array.Add("[" & col & "] = @vb_" & col)
        Next
        sql &= String.Join(", ", tmp_array.ToArray)

        '
        ' 条件部
        where = where.Trim
        ' Text that does not start with WHERE (compared in upper case) has WHERE prepended, so ID
        ' = 1 becomes WHERE ID = 1. An empty condition updates every row.
        If where <> "" AndAlso Not where.ToUpper.StartsWith("WHERE") Then
            where = " WHERE " & where
        End If
        sql &= where

        ' パラメーターに条件、データを埋め込む
        command.Parameters.Clear()
        ' Only the SET values are bound here. The condition text is used literally, so it must not
        ' contain parameter markers.
        For Each col As String In cols
            command.Parameters.Add(New OleDbParameter("@vb_" & col, data.Item(col)))
        Next

        '
        ' 実行
        ExecuteNonQuery(sql, transactionable, let_commit)
        command.Parameters.Clear()

    End Sub

    ''' <summary>削除処理</summary>
    ''' <param name="table_name">テーブル名</param>
    ''' <param name="where">更新条件（key:カラム名, value:値）</param>
    ''' <param name="transactionable">トランザクションを張るかのフラグ</param>
    ''' <remarks></remarks>
    Public Sub DeleteData(ByVal table_name As String, _
                          ByVal where As Dictionary(Of String, Object), _
                          Optional ByVal transactionable As Boolean = False, _
                          Optional ByVal let_commit As Boolean = False)


        '
        ' SQL生成
        Dim sql As String = " DELETE FROM " & table_name

        '
        ' パラメーターに条件、データを埋め込む
        command.Parameters.Clear()

        '
        ' where:
        ' col1 = @wh_w1 AND col2 = @wh_w2 AND col4 = @wh_w4 ...
        Dim tmp_array As New List(Of String)
        ' Each pair adds its condition and its parameter in the same pass, which keeps markers and
        ' parameters in the same order.
        For Each kvp As KeyValuePair(Of String, Object) In where
            tmp_array.Add("[" & kvp.Key & "] = @wh_" & kvp.Key)
            command.Parameters.Add(New OleDbParameter("@wh_" & kvp.Key, kvp.Value))
        Next
        ' An empty dictionary leaves no WHERE clause, so every row is deleted.
        If 0 < tmp_array.Count Then
            sql &= " WHERE " & String.Join(" AND ", tmp_array.ToArray)
        End If

        '
        ' 実行
        ExecuteNonQuery(sql, transactionable, let_commit)
        command.Parameters.Clear()

    End Sub
    ''' <summary>削除処理</summary>
    ''' <param name="table_name">テーブル名</param>
    ''' <param name="where">削除条件（任意）</param>
    ''' <param name="transactionable">トランザクションを張るかのフラグ</param>
    ''' <remarks></remarks>
    Public Sub DeleteData(ByVal table_name As String, _
                          Optional ByVal where As String = "", _
                          Optional ByVal transactionable As Boolean = False, _
                          Optional ByVal let_commit As Boolean = False)

        '
        ' SQL生成
        Dim sql As String = " DELETE FROM " & table_name

        '
        ' 条件部
        where = where.Trim
        If where <> "" AndAlso Not where.ToUpper.StartsWith("WHERE") Then
            where = " WHERE " & where
        End If
        ' This overload neither clears nor adds parameters, so it expects the command to hold none
        ' when it runs.
        sql &= where

        '
        ' 実行
        ExecuteNonQuery(sql, transactionable, let_commit)

    End Sub

    ''' <summary>カウント処理</summary>
    ''' <param name="table_name">テーブル名</param>
    ''' <param name="where">検索条件（key:カラム名, value:値）</param>
    ''' <param name="field_name">*以外のSQL</param>
    ''' <returns>カウント値</returns>
    ''' <remarks></remarks>
    Public Function Count(ByVal table_name As String, _
                          ByVal where As Dictionary(Of String, Object), _
                          Optional ByVal field_name As String = "*") As Long
        Dim ret As Long = 0

        '
        ' SQL生成
        Dim sql As String = " SELECT COUNT(" & field_name & ") AS CNT FROM " & table_name

        '
        ' パラメーターに条件、データを埋め込む
        command.Parameters.Clear()

        '
        ' where:
        ' col1 = @wh_w1 AND col2 = @wh_w2 AND col4 = @wh_w4 ...
        Dim tmp_array As New List(Of String)
        ' Each condition and its parameter are added together, in the dictionary's order, as in
        ' DeleteData.
        For Each kvp As KeyValuePair(Of String, Object) In where
            tmp_array.Add("[" & kvp.Key & "] = @wh_" & kvp.Key)
            command.Parameters.Add(New OleDbParameter("@wh_" & kvp.Key, kvp.Value))
        Next
        If 0 < tmp_array.Count Then
            sql &= " WHERE " & String.Join(" AND ", tmp_array.ToArray)
        End If

        '
        ' 実行
        ExecuteReader(sql)
        ' COUNT without GROUP BY always yields exactly one row. The reader stays open afterwards
        ' until the next query closes it. The count comes back from the provider as an Integer and
        ' is widened to Long on assignment.
        If Read() Then
            ret = Item("CNT", 0)
        End If

        ' Clearing after the read is fine here, because the statement already ran when
        ' ExecuteReader returned.
        command.Parameters.Clear()

        Return ret
    End Function

    ''' <summary>カウント処理</summary>
    ''' <param name="table_name">テーブル名</param>
    ''' <param name="where">検索条件(文字列直接指定)</param>
    ''' <param name="field_name">*以外のSQL</param>
    ''' <returns>カウント値</returns>
    ''' <remarks></remarks>
    Public Function Count(ByVal table_name As String, _
                          Optional ByVal where As String = "", _
                          Optional ByVal field_name As String = "*") As Long
        ' field_name goes straight into COUNT(...). A column name counts only rows where that
        ' column is not NULL, while the default * counts every row.
        Dim ret As Long = 0

        '
        ' SQL生成
        Dim sql As String = " SELECT COUNT(" & field_name & ") AS CNT FROM " & table_name

        '
        ' 条件部
        where = where.Trim
        If where <> "" AndAlso Not where.ToUpper.StartsWith("WHERE") Then
            where = " WHERE " & where
        End If
        sql &= where

        '
        ' SELECT文実行
        ExecuteReader(sql)

        If Read() Then
            ret = Item("CNT", 0)
        End If

        Return ret
    End Function

    ''' <summary>データ存在チェック</summary>
    ''' <param name="table_name">テーブル名</param>
    ''' <param name="where">where,文字列直接指定</param>
    ''' <returns>True:データあり,False:なし</returns>
    ''' <remarks></remarks>
    Public Function Exists(ByVal table_name As String, _
                           Optional ByVal where As String = "") As Boolean
        '
        ' SQL生成
        Dim sql As String = " SELECT * FROM " & table_name

        '
        ' 条件部
        where = where.Trim
        If where <> "" AndAlso Not where.ToUpper.StartsWith("WHERE") Then
            where = " WHERE " & where
        End If
        sql &= where

        '
        ' SELECT文実行
        ExecuteReader(sql)

        ' Only the first row is read, and the reader stays open until the next query closes it.
        If Read() Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>データ存在チェック</summary>
    ''' <param name="table_name">テーブル名</param>
    ''' <param name="where">検索条件（key:カラム名, value:値）</param>
    ''' <returns>True:データあり,False:なし</returns>
    ''' <remarks></remarks>
    Public Function Exists(ByVal table_name As String, _
                           ByVal where As Dictionary(Of String, Object)) As Boolean

        '
        ' SQL生成
        Dim sql As String = " SELECT * FROM " & table_name

        '
        ' パラメーターに条件、データを埋め込む
        command.Parameters.Clear()

        '
        ' where:
        ' col1 = @wh_w1 AND col2 = @wh_w2 AND col4 = @wh_w4 ...
        Dim tmp_array As New List(Of String)
        ' Each condition and its parameter are added together, so markers and parameters keep the
        ' same order.
        For Each kvp As KeyValuePair(Of String, Object) In where
            tmp_array.Add("[" & kvp.Key & "] = @wh_" & kvp.Key)
            command.Parameters.Add(New OleDbParameter("@wh_" & kvp.Key, kvp.Value))
        Next
        If 0 < tmp_array.Count Then
            sql &= " WHERE " & String.Join(" AND ", tmp_array.ToArray)
        End If

        '
        ' 実行
        ExecuteReader(sql)
        ' The parameters are cleared before Read, because the statement already ran when
        ' ExecuteReader returned.
        command.Parameters.Clear()

        If Read() Then
            Return True
        Else
            Return False
        End If



    End Function

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' This is False until Dispose first runs. Later calls then skip all cleanup.
    ''' </summary>
    Private disposedValue As Boolean = False ' 重複する呼び出しを検出するには

    '
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then

            ' The reader is closed first, so the rollback and the connection close below do not
            ' meet an open reader.
            CloseDataReader()


            ' ロールバックする
            If isTran Then
                ' A transaction still pending is rolled back here rather than left for the
                ' connection close to end.
                RollBack()
            End If

            '
            ' リソースの開放
            If command IsNot Nothing Then command.Dispose()
            If connection IsNot Nothing Then
                connection.Close()
                connection.Dispose()
            End If

        End If
        ' The flag is set outside the If, so it is set on the first call whatever happened inside.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' このコードは、破棄可能なパターンを正しく実装できるように Visual Basic によって追加されました。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
        Dispose(True)
        ' Dispose(True) has already released the command and connection, so finalization is
        ' suppressed for this object.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

End Class
