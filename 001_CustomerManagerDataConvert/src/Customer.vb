' Maps one customer row for LINQ to SQL: each property marked Column is read from and written to a
' table column, with Id as the primary key, and the IBaseTable members carry the audit and sync
' columns. The read-only properties in the binding region and the Official*-prefixed properties
' are not stored; they flatten stored values and related rows into strings, and their DisplayName
' attributes supply column captions wherever the object is bound. Association properties expose
' related rows through private EntitySet and EntityRef fields, which LINQ to SQL reaches through
' the Storage names. Enabled carries no Column attribute, so it lives only in memory.
Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports Fensavex.Db
''' <summary>
''' 顧客テーブル
''' </summary>
<Table()> _
Public Class Customer
    Inherits BaseTable(Of Customer)
    Implements IBaseTable

    ''' <summary>
    ''' 主キー
    ''' </summary>
    <Column(IsPrimaryKey:=True)> Public Property Id As Long

    ''' <summary>
    ''' コード(ハンディ連携可能)
    ''' </summary>
    <DisplayName("顧客番号")> _
    <Column()>
    Public Property Code As String

    ''' <summary>
    ''' Nullable numeric column with no DisplayName, so TypeDescriptor-based binding captions it
    ''' with the property name; nothing in this class derives it from Code or keeps the two in step.
    ''' </summary>
    <Column()>
    Public Property NumericCode As Long?

    ''' <summary>
    ''' 氏名/会社名
    ''' </summary>
    <DisplayName("氏名")> _
    <Column()>
    Public Property Name As String

    ''' <summary>
    ''' ふりがな
    ''' </summary>
    <Column(), DisplayName("ふりがな")> _
    Public Property Kana As String

    ''' <summary>
    ''' ふりがなの先頭文字
    ''' </summary>
    <Column()>
    Public Property KanaFirst As String

    ''' <summary>
    ''' 個人区分 (1:個人)
    ''' </summary>
    <Column()>
    Public Property [Type] As Integer = CustomerTypes.Personal

    ''' <summary>
    ''' 略称
    ''' </summary>
    <DisplayName("略称")> _
    <Column()>
    Public Property Abbreviation As String

    ''' <summary>
    ''' 敬称
    ''' </summary>
    <DisplayName("敬称")> _
    <Column()>
    Public Property Honorific As String

    ''' <summary>
    ''' 性別
    ''' </summary>
    <Column()>
    Public Property Gender As Integer

    ''' <summary>
    ''' 生年月日
    ''' </summary>
    <DisplayName("生年月日")> _
    <Column()>
    Public Property BirthDate As Date?

    ''' <summary>
    ''' Stored independently of BirthDate: this class never computes the month from the date, so a
    ''' caller that sets one must set the other itself if they are to agree.
    ''' </summary>
    <Column()>
    Public Property BirthMonth As Integer?

    ''' <summary>
    ''' 設立日
    ''' </summary>
    <DisplayName("設立日")> _
    <Column()>
    Public Property EstablishmentDate As Date?

    ''' <summary>
    ''' 資本金(万円)
    ''' </summary>
    <Column(), DisplayName("資本金(万円)")> _
    Public Property Capital As Decimal

    ''' <summary>
    ''' 郵便番号
    ''' </summary>
    <DisplayName("郵便番号")> _
    <Column()>
    Public Property PostalCode As String

    ''' <summary>
    ''' 住所１
    ''' </summary>
    <DisplayName("住所１")> _
    <Column()>
    Public Property Address1 As String

    ''' <summary>
    ''' 住所２
    ''' </summary>
    <Column(), DisplayName("住所２")> _
    Public Property Address2 As String

    ''' <summary>
    ''' 電話番号１
    ''' </summary>
    <DisplayName("電話番号１")> _
    <Column()>
    Public Property PhoneNumber1 As String

    ''' <summary>
    ''' 電話番号２
    ''' </summary>
    <DisplayName("電話番号２")> _
    <Column()>
    Public Property PhoneNumber2 As String

    ''' <summary>
    ''' 電話番号１のメモ
    ''' </summary>
    <DisplayName("電話番号１メモ")> _
    <Column()>
    Public Property PhoneNumberNote1 As String

    ''' <summary>
    ''' 電話番号２のメモ
    ''' </summary>
    <DisplayName("電話番号２メモ")> _
    <Column()>
    Public Property PhoneNumberNote2 As String

    ''' <summary>
    ''' FAX番号
    ''' </summary>
    <DisplayName("FAX番号")> _
    <Column()>
    Public Property FaxNumber As String

    ''' <summary>
    ''' メールアドレス
    ''' </summary>
    <Column(), DisplayName("メールアドレス")> _
    Public Property Email As String

    ''' <summary>
    ''' 携帯メールアドレス
    ''' </summary>
    <DisplayName("携帯メールアドレス")> _
    <Column()>
    Public Property MobileMail As String

    ''' <summary>
    ''' URL
    ''' </summary>
    <Column(), DisplayName("URL")> _
    Public Property Url As String

    ''' <summary>
    ''' 顧客分類１ID
    ''' </summary>
    <Column()>
    Public Property CustomerGroup1Id As Long

    ''' <summary>
    ''' 顧客分類２ID
    ''' </summary>
    <Column()>
    Public Property CustomerGroup2Id As Long

    ''' <summary>
    ''' 勤務先名
    ''' </summary>
    <DisplayName("勤務先名")> _
    <Column()>
    Public Property WorkplaceName As String

    ''' <summary>
    ''' 勤務先名ふりがな
    ''' </summary>
    <DisplayName("勤務先名ふりがな")> _
    <Column()>
    Public Property WorkplaceKana As String

    ''' <summary>
    ''' 部署
    ''' </summary>
    <DisplayName("部署")> _
    <Column()>
    Public Property WorkplaceUnit As String

    ''' <summary>
    ''' 役職
    ''' </summary>
    <DisplayName("役職")> _
    <Column()>
    Public Property WorkplacePost As String

    ''' <summary>
    ''' 職場電話番号
    ''' </summary>
    <Column(), DisplayName("勤務先電話番号")> _
    Public Property WorkplacePhoneNumber As String

    ''' <summary>
    ''' 職場電話番号のメモ
    ''' </summary>
    <Column(), DisplayName("勤務先電話番号メモ")> _
    Public Property WorkplacePhoneNumberNote As String

    ''' <summary>
    ''' 職場郵便番号
    ''' </summary>
    <Column(), DisplayName("勤務先郵便番号")> _
    Public Property WorkplacePostalCode As String

    ''' <summary>
    ''' 職場住所１
    ''' </summary>
    <Column(), DisplayName("勤務先住所１")> _
    Public Property WorkplaceAddress1 As String

    ''' <summary>
    ''' 職場住所２
    ''' </summary>
    <Column(), DisplayName("勤務先住所２")> _
    Public Property WorkplaceAddress2 As String

    ''' <summary>
    ''' 添付ファイル一覧
    ''' </summary>
    <Column()>
    Public Property Attachments As String

    ''' <summary>
    ''' 登録日
    ''' </summary>
    <DisplayName("登録日")> _
    <Column()>
    Public Property RegistedAt As Date?

    ''' <summary>
    ''' フリー日付１
    ''' </summary>
    <Column()>
    Public Property SpecialDate1 As Date?

    ''' <summary>
    ''' フリー日付２
    ''' </summary>
    <Column()>
    Public Property SpecialDate2 As Date?

    ''' <summary>
    ''' フリー日付３
    ''' </summary>
    <Column()>
    Public Property SpecialDate3 As Date?

    ''' <summary>
    ''' フリー文字列１
    ''' </summary>
    <Column()>
    Public Property SpecialText1 As String

    ''' <summary>
    ''' フリー文字列２
    ''' </summary>
    <Column()>
    Public Property SpecialText2 As String

    ''' <summary>
    ''' フリー文字列３
    ''' </summary>
    <Column()>
    Public Property SpecialText3 As String

    ''' <summary>
    ''' フリー文字列４
    ''' </summary>
    <Column()>
    Public Property SpecialText4 As String

    ''' <summary>
    ''' フリー文字列５
    ''' </summary>
    <Column()>
    Public Property SpecialText5 As String

    ''' <summary>
    ''' 顧客に関するメモ1
    ''' </summary>
    <Column()>
    Public Property Note1 As String

    ''' <summary>
    ''' 顧客に関するメモ2
    ''' </summary>
    <Column()>
    Public Property Note2 As String

    ''' <summary>
    ''' 顧客に関するメモ3
    ''' </summary>
    <Column()>
    Public Property Note3 As String

    ''' <summary>
    ''' 作成日時
    ''' </summary>
    <Column()>
    Public Property CreatedAt As Date? Implements IBaseTable.CreatedAt

    ''' <summary>
    ''' 更新日時
    ''' </summary>
    <Column()>
    Public Property UpdatedAt As Date? Implements IBaseTable.UpdatedAt

    ''' <summary>
    ''' 削除日時
    ''' </summary>
    <Column()>
    Public Property DeletedAt As Date? Implements IBaseTable.DeletedAt

    ''' <summary>
    ''' 編集者ID
    ''' </summary>
    <Column()>
    Public Property EditorId As Long Implements IBaseTable.EditorId

    ''' <summary>
    ''' 有効かどうか
    ''' </summary>
    Public Property Enabled As Boolean

    ''' <summary>
    ''' 同期用シリアル番号
    ''' </summary>
    <Column()>
    Public Property SyncNumber As Long Implements IBaseTable.SyncNumber

    ''' <summary>
    ''' 旧データ取得時のキー
    ''' </summary>
    <Column()>
    Public Property SyncChar As String Implements IBaseTable.SyncChar

#Region "バインドプロパティ"

    ''' <summary>
    ''' 電話番号 (バインド用)
    ''' </summary>
    <DisplayName("電話番号")> _
    Public ReadOnly Property PhoneNumber() As String
        Get
            ' Collects only the phone numbers that have visible text, so blank or whitespace-only
            ' entries add no empty lines to the combined value.
            Dim l As New List(Of String)
            If Not String.IsNullOrWhiteSpace(PhoneNumber1) Then
                l.Add(PhoneNumber1)
            End If
            If Not String.IsNullOrWhiteSpace(PhoneNumber2) Then
                l.Add(PhoneNumber2)
            End If
            If Not String.IsNullOrWhiteSpace(WorkplacePhoneNumber) Then
                l.Add(WorkplacePhoneNumber)
            End If
            ' Order is PhoneNumber1, PhoneNumber2, then WorkplacePhoneNumber. For example, "A",
            ' blank and "B" give "A" & vbCrLf & "B"; if all three are blank the result is an empty
            ' string, not Nothing.
            Return String.Join(vbCrLf, l.ToArray())
        End Get
    End Property

    ''' <summary>
    ''' 住所 (バインド用)
    ''' </summary>
    <DisplayName("住所")> _
    Public ReadOnly Property Address() As String
        Get
            ' VB string concatenation treats Nothing as an empty string, so a missing part never
            ' throws; no separator is inserted, so "X" and "Y" become "XY".
            Return Address1 & Address2
        End Get
    End Property

    ''' <summary>
    ''' 職場住所 (バインド用)
    ''' </summary>
    <DisplayName("職場住所")> _
    Public ReadOnly Property WorkplaceAddress() As String
        Get
            ' Same joining rule as Address: no separator, and Nothing parts count as empty, so
            ' both parts missing gives an empty string.
            Return WorkplaceAddress1 & WorkplaceAddress2
        End Get
    End Property

    ''' <summary>
    ''' 顧客分類１(名称)
    ''' </summary>
    Public ReadOnly Property CustomerGroup1Name() As String
        Get
            ' The reference is Nothing when no CustomerGroup1 row matches CustomerGroup1Id or none
            ' was assigned, so an empty string is shown instead of throwing on .Name.
            If CustomerGroup1 Is Nothing Then
                Return String.Empty
            End If
            Return CustomerGroup1.Name
        End Get
    End Property

    ''' <summary>
    ''' 顧客分類２(名称)
    ''' </summary>
    Public ReadOnly Property CustomerGroup2Name() As String
        Get
            ' Same fallback as CustomerGroup1Name: an empty string when the related row is absent.
            If CustomerGroup2 Is Nothing Then
                Return String.Empty
            End If
            Return CustomerGroup2.Name
        End Get
    End Property

    ''' <summary>
    ''' 顧客種別テキスト
    ''' </summary>
    <DisplayName("顧客種別")> _
    Public ReadOnly Property TypeName() As String
        Get
            ' Only the Personal value gets the Personal label; every other stored integer,
            ' including ones outside the enum, is shown as Company. New instances start as
            ' Personal through the property initializer.
            Select Case [Type]
                Case CustomerTypes.Personal
                    Return CustomerTypes.Personal.ToEnumName()
                Case Else
                    Return CustomerTypes.Company.ToEnumName()
            End Select
        End Get
    End Property

    ''' <summary>
    ''' 性別テキスト
    ''' </summary>
    <DisplayName("性別")> _
    Public ReadOnly Property GenderName() As String
        Get
            ' Male and Female get their own labels; any other stored integer, whether NotSet or a
            ' value outside the enum, falls through to the NotSet label.
            Select Case Gender
                Case Genders.Male
                    Return Genders.Male.ToEnumName()
                Case Genders.Female
                    Return Genders.Female.ToEnumName()
                Case Else
                    Return Genders.NotSet.ToEnumName()
            End Select
        End Get
    End Property

    ''' <summary>
    ''' 担当者(一覧表示用)
    ''' </summary>
    <DisplayName("担当者")> _
    Public ReadOnly Property UserNames() As String
        Get
            ' Joins the user name of every CustomerUser link with ", ", in set order; an empty set
            ' gives an empty string. Each link's User must be resolvable, since .Name is read on
            ' it directly.
            Return String.Join(", ", Associations.Select(Function(u) u.User.Name).ToArray())
        End Get
    End Property

#End Region

    '
    ' 関係者
    ' Handy連携用に、バインドする関係者は１〜３番目として扱う
    ' (保存時は順序情報もあり)
    '
    Private ReadOnly Property Official1() As Official
        Get
            ' Skip(0).FirstOrDefault yields the first Official in the set's enumeration order, or
            ' Nothing when the set is empty; the set is enumerated anew on every read.
            Return Officials.Skip(0).FirstOrDefault()
        End Get
    End Property
    ''' <summary>
    ''' Second Official in enumeration order; Nothing when the set holds fewer than two.
    ''' </summary>
    Private ReadOnly Property Official2() As Official
        Get
            ' Skip(1) passes over the first element. With exactly one Official this returns
            ' Nothing, and every Official2 property then returns Nothing.
            Return Officials.Skip(1).FirstOrDefault()
        End Get
    End Property
    ''' <summary>
    ''' Third Official in enumeration order; Nothing when the set holds fewer than three.
    ''' </summary>
    Private ReadOnly Property Official3() As Official
        Get
            ' With two Officials, Skip(2) leaves nothing, so FirstOrDefault gives Nothing and each
            ' Official3 property returns Nothing; any Officials beyond the third are never shown
            ' by these properties.
            Return Officials.Skip(2).FirstOrDefault()
        End Get
    End Property
    ''' <summary>
    ''' The thirty properties from here on pass one field of Official1, Official2 or Official3
    ''' through for binding. Each returns Nothing, not an empty string as the group-name properties
    ''' do, when that position has no Official.
    ''' </summary>
    <DisplayName("関係者1コード")> _
    Public ReadOnly Property Official1Code() As String
        Get
            ' Reading Official1 here and again on the next line enumerates Officials twice; both
            ' reads see the same element only while the set is not changed in between.
            If Official1 Is Nothing Then Return Nothing
            Return Official1.Code
        End Get
    End Property
    <DisplayName("関係者1氏名")> _
    Public ReadOnly Property Official1Name() As String
        Get
            If Official1 Is Nothing Then Return Nothing
            Return Official1.Name
        End Get
    End Property
    <DisplayName("関係者1ふりがな")> _
    Public ReadOnly Property Official1Kana() As String
        Get
            If Official1 Is Nothing Then Return Nothing
            Return Official1.Kana
        End Get
    End Property
    <DisplayName("関係者1関係者区分")> _
    Public ReadOnly Property Official1OfficialTypeName() As String
        Get
            If Official1 Is Nothing Then Return Nothing
            ' OfficialTypeName is read from the Official object itself, so its text follows
            ' whatever that class computes rather than anything stored on the customer.
            Return Official1.OfficialTypeName
        End Get
    End Property
    <DisplayName("関係者1電話番号")> _
    Public ReadOnly Property Official1PhoneNumber() As String
        Get
            If Official1 Is Nothing Then Return Nothing
            Return Official1.PhoneNumber
        End Get
    End Property
    <DisplayName("関係者1メールアドレス")> _
    Public ReadOnly Property Official1Email() As String
        Get
            If Official1 Is Nothing Then Return Nothing
            Return Official1.Email
        End Get
    End Property
    <DisplayName("関係者1会社")> _
    Public ReadOnly Property Official1CompanyName() As String
        Get
            If Official1 Is Nothing Then Return Nothing
            Return Official1.CompanyName
        End Get
    End Property
    <DisplayName("関係者1部署")> _
    Public ReadOnly Property Official1Unit() As String
        Get
            If Official1 Is Nothing Then Return Nothing
            Return Official1.Unit
        End Get
    End Property
    <DisplayName("関係者1役職")> _
    Public ReadOnly Property Official1Post() As String
        Get
            If Official1 Is Nothing Then Return Nothing
            Return Official1.Post
        End Get
    End Property
    <DisplayName("関係者1備考")> _
    Public ReadOnly Property Official1Note() As String
        Get
            If Official1 Is Nothing Then Return Nothing
            Return Official1.Note
        End Get
    End Property
    ''' <summary>
    ''' Official2 properties follow the same null check and pass-through as the Official1 ones, one
    ''' position further into the set.
    ''' </summary>
    <DisplayName("関係者2コード")> _
    Public ReadOnly Property Official2Code() As String
        Get
            If Official2 Is Nothing Then Return Nothing
            Return Official2.Code
        End Get
    End Property
    <DisplayName("関係者2氏名")> _
    Public ReadOnly Property Official2Name() As String
        Get
            If Official2 Is Nothing Then Return Nothing
            Return Official2.Name
        End Get
    End Property
    <DisplayName("関係者2ふりがな")> _
    Public ReadOnly Property Official2Kana() As String
        Get
            If Official2 Is Nothing Then Return Nothing
            Return Official2.Kana
        End Get
    End Property
    <DisplayName("関係者2関係者区分")> _
    Public ReadOnly Property Official2OfficialTypeName() As String
        Get
            If Official2 Is Nothing Then Return Nothing
            Return Official2.OfficialTypeName
        End Get
    End Property
    <DisplayName("関係者2電話番号")> _
    Public ReadOnly Property Official2PhoneNumber() As String
        Get
            If Official2 Is Nothing Then Return Nothing
            Return Official2.PhoneNumber
        End Get
    End Property
    <DisplayName("関係者2メールアドレス")> _
    Public ReadOnly Property Official2Email() As String
        Get
            If Official2 Is Nothing Then Return Nothing
            Return Official2.Email
        End Get
    End Property
    <DisplayName("関係者2会社")> _
    Public ReadOnly Property Official2CompanyName() As String
        Get
            If Official2 Is Nothing Then Return Nothing
            Return Official2.CompanyName
        End Get
    End Property
    <DisplayName("関係者2部署")> _
    Public ReadOnly Property Official2Unit() As String
        Get
            If Official2 Is Nothing Then Return Nothing
            Return Official2.Unit
        End Get
    End Property
    <DisplayName("関係者2役職")> _
    Public ReadOnly Property Official2Post() As String
        Get
            If Official2 Is Nothing Then Return Nothing
            Return Official2.Post
        End Get
    End Property
    <DisplayName("関係者2備考")> _
    Public ReadOnly Property Official2Note() As String
        Get
            If Official2 Is Nothing Then Return Nothing
            Return Official2.Note
        End Get
    End Property
    ''' <summary>
    ''' Official3 properties cover the last position exposed for binding; a fourth or later Official
    ''' has no matching properties here.
    ''' </summary>
    <DisplayName("関係者3コード")> _
    Public ReadOnly Property Official3Code() As String
        Get
            If Official3 Is Nothing Then Return Nothing
            Return Official3.Code
        End Get
    End Property
    <DisplayName("関係者3氏名")> _
    Public ReadOnly Property Official3Name() As String
        Get
            If Official3 Is Nothing Then Return Nothing
            Return Official3.Name
        End Get
    End Property
    <DisplayName("関係者3ふりがな")> _
    Public ReadOnly Property Official3Kana() As String
        Get
            If Official3 Is Nothing Then Return Nothing
            Return Official3.Kana
        End Get
    End Property
    <DisplayName("関係者3関係者区分")> _
    Public ReadOnly Property Official3OfficialTypeName() As String
        Get
            If Official3 Is Nothing Then Return Nothing
            Return Official3.OfficialTypeName
        End Get
    End Property
    <DisplayName("関係者3電話番号")> _
    Public ReadOnly Property Official3PhoneNumber() As String
        Get
            If Official3 Is Nothing Then Return Nothing
            Return Official3.PhoneNumber
        End Get
    End Property
    <DisplayName("関係者3メールアドレス")> _
    Public ReadOnly Property Official3Email() As String
        Get
            If Official3 Is Nothing Then Return Nothing
            Return Official3.Email
        End Get
    End Property
    <DisplayName("関係者3会社")> _
    Public ReadOnly Property Official3CompanyName() As String
        Get
            If Official3 Is Nothing Then Return Nothing
            Return Official3.CompanyName
        End Get
    End Property
    <DisplayName("関係者3部署")> _
    Public ReadOnly Property Official3Unit() As String
        Get
            If Official3 Is Nothing Then Return Nothing
            Return Official3.Unit
        End Get
    End Property
    <DisplayName("関係者3役職")> _
    Public ReadOnly Property Official3Post() As String
        Get
            If Official3 Is Nothing Then Return Nothing
            Return Official3.Post
        End Get
    End Property
    <DisplayName("関係者3備考")> _
    Public ReadOnly Property Official3Note() As String
        Get
            If Official3 Is Nothing Then Return Nothing
            ' Last pass-through: Note of the third Official, or Nothing when the set has fewer
            ' than three entries.
            Return Official3.Note
        End Get
    End Property

    ''' <summary>
    ''' 顧客・担当者関連
    ''' </summary>
    <Association(Storage:="_Associations", OtherKey:="CustomerId")> _
    Public Property Associations() As EntitySet(Of CustomerUser)
        Get
            ' Returns the same EntitySet instance every time, so callers that add or remove items
            ' change the set tracked for this customer.
            Return Me._Associations
        End Get
        Set(ByVal value As EntitySet(Of CustomerUser))
            ' Assign replaces the contents of the existing set with the given items instead of
            ' swapping the field, so the instance LINQ to SQL knows through Storage stays the
            ' same.
            Me._Associations.Assign(value)
        End Set
    End Property
    ''' <summary>
    ''' Created inline so the set is never Nothing, even on a Customer built with New before any
    ''' DataContext is involved. OtherKey CustomerId joins CustomerUser.CustomerId to this row's
    ''' key.
    ''' </summary>
    Private _Associations As EntitySet(Of CustomerUser) = New EntitySet(Of CustomerUser)()

    ''' <summary>
    ''' 顧客担当者（ショートカット）
    ''' </summary>
    Public ReadOnly Property Users As IEnumerable(Of User)
        Get
            ' Lazy projection over Associations: each enumeration re-reads the current links, so
            ' it reflects later changes and needs every link's User resolvable.
            Return Associations.Select(Function(u) u.User)
        End Get
    End Property

    '
    ' 顧客分類１
    '
    <Association(ThisKey:="CustomerGroup1Id", Storage:="_CustomerGroup1")> _
    Public Property CustomerGroup1() As CustomerGroup1
        Get
            ' Entity is Nothing while no related row has been assigned or loaded, which is why the
            ' group-name properties check for it.
            Return Me._CustomerGroup1.Entity
        End Get
        Set(value As CustomerGroup1)
            ' Only the EntityRef changes; CustomerGroup1Id is a separate column property that this
            ' setter leaves as it was.
            Me._CustomerGroup1.Entity = value
        End Set
    End Property
    ''' <summary>
    ''' EntityRef is a structure, so this field starts at its default without an explicit New;
    ''' ThisKey CustomerGroup1Id is matched against the related row's key.
    ''' </summary>
    Private _CustomerGroup1 As EntityRef(Of CustomerGroup1)

    '
    ' 顧客分類２
    '
    <Association(ThisKey:="CustomerGroup2Id", Storage:="_CustomerGroup2")> _
    Public Property CustomerGroup2() As CustomerGroup2
        Get
            ' Nothing while no CustomerGroup2 is assigned or loaded; CustomerGroup2Name relies on
            ' this.
            Return Me._CustomerGroup2.Entity
        End Get
        Set(value As CustomerGroup2)
            ' As with CustomerGroup1, assigning the entity does not update CustomerGroup2Id in
            ' this class.
            Me._CustomerGroup2.Entity = value
        End Set
    End Property
    ''' <summary>
    ''' Default EntityRef value; the Association attribute ties it to CustomerGroup2Id through the
    ''' Storage name.
    ''' </summary>
    Private _CustomerGroup2 As EntityRef(Of CustomerGroup2)

    '
    ' 関係者
    '
    <Association(OtherKey:="CustomerId", Storage:="_Officials")> _
    Public Property Officials() As EntitySet(Of Official)
        Get
            ' The element order of this set drives Official1, Official2 and Official3, so how it
            ' is loaded decides which Official appears in each position.
            Return Me._Officials
        End Get
        Set(ByVal value As EntitySet(Of Official))
            ' Contents replaced in place through Assign; the Official1 to Official3 properties see
            ' the new order on their next read.
            Me._Officials.Assign(value)
        End Set
    End Property
    ''' <summary>
    ''' Initialized inline so Official lookups on a new Customer see an empty set and return Nothing
    ''' instead of failing.
    ''' </summary>
    Private _Officials As EntitySet(Of Official) = New EntitySet(Of Official)()

    '
    ' サポート
    '
    <Association(OtherKey:="CustomerId", Storage:="_Supports")> _
    Public Property Supports() As EntitySet(Of Support)
        Get
            ' Same instance on every read, so changes to the returned set apply to this customer's
            ' Supports.
            Return Me._Supports
        End Get
        Set(ByVal value As EntitySet(Of Support))
            ' Assign copies the given items into the existing set and keeps the tracked instance.
            Me._Supports.Assign(value)
        End Set
    End Property
    ''' <summary>
    ''' Never Nothing; joined through Support.CustomerId per the OtherKey above.
    ''' </summary>
    Private _Supports As EntitySet(Of Support) = New EntitySet(Of Support)()

    '
    ' スケジュール
    '
    <Association(OtherKey:="CustomerId", Storage:="_Schedules")> _
    Public Property Schedules() As EntitySet(Of Schedule)
        Get
            ' Shared instance; edits to it apply directly to this customer's schedules.
            Return Me._Schedules
        End Get
        Set(ByVal value As EntitySet(Of Schedule))
            ' Contents replaced in place, as with the other EntitySet setters.
            Me._Schedules.Assign(value)
        End Set
    End Property
    ''' <summary>
    ''' Inline initialization keeps Schedules usable before the object is attached to any
    ''' DataContext.
    ''' </summary>
    Private _Schedules As EntitySet(Of Schedule) = New EntitySet(Of Schedule)()

    '
    ' 売上
    '
    <Association(OtherKey:="CustomerId", Storage:="_Sales")> _
    Public Property Sales() As EntitySet(Of Sales)
        Get
            ' Returns the tracked set; the property shares its name with the Sales element type,
            ' which is told apart here only by context.
            Return Me._Sales
        End Get
        Set(ByVal value As EntitySet(Of Sales))
            ' Assign replaces the items while keeping the same set object.
            Me._Sales.Assign(value)
        End Set
    End Property
    ''' <summary>
    ''' Never Nothing; joined through Sales.CustomerId.
    ''' </summary>
    Private _Sales As EntitySet(Of Sales) = New EntitySet(Of Sales)()

    '
    ' 売上定義
    '
    <Association(OtherKey:="CustomerId", Storage:="_Routines")> _
    Public Property Routines() As EntitySet(Of Routine)
        Get
            ' Returns the tracked Routine set for this customer.
            Return Me._Routines
        End Get
        Set(ByVal value As EntitySet(Of Routine))
            ' Contents replaced in place through Assign, like the other related sets.
            Me._Routines.Assign(value)
        End Set
    End Property
    ''' <summary>
    ''' Inline initialization keeps Routines non-null; rows join through Routine.CustomerId.
    ''' </summary>
    Private _Routines As EntitySet(Of Routine) = New EntitySet(Of Routine)()

End Class
