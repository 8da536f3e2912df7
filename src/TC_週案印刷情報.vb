''' <summary>
''' Turns four TC_PRINT_DEFAULT objects into typed print settings for the weekly plan and related
''' sheets. Most settings live in 週案印刷's S01 to S50. 学級通信 has its own S01 to S27, 週案組名 supplies only
''' the class name, and 月別単元配当表 is reached only through the default indexer. Flags store "1" or "0",
''' and numeric settings are written with ToString. Some numeric reads fall back to 0 on empty text,
''' while the rest use plain CInt or CSng and throw on it. 検印欄リスト reads the five seal-slot flags and
''' their contents back through these properties to build a list.
''' </summary>
Public Class TC_週案印刷情報

#Region "オブジェクト"

    ''' <summary>
    ''' 週案印刷クラス
    ''' </summary>
    Public Property 週案印刷 As TC_PRINT_DEFAULT
    ''' <summary>
    ''' 学級通信クラス
    ''' </summary>
    Public Property 学級通信 As TC_PRINT_DEFAULT
    ''' <summary>
    ''' 組クラス
    ''' </summary>
    Public Property 週案組名 As TC_PRINT_DEFAULT
    ''' <summary>
    ''' 月別単元配当表クラス
    ''' </summary>
    Public Property 月別単元配当表 As TC_PRINT_DEFAULT

#End Region

#Region "定数"

    '単元配当表
    Public Const C_分数 = 0     '分数
    ''' <summary>
    ''' Each constant pair gives the codes 0 and 1 for a two-way choice. The Integer properties
    ''' below store whatever number they receive and never check it against these codes.
    ''' </summary>
    Public Const C_分単位 = 1   '分単位

    '月別単元配当表
    Public Const C_残時数 = 0   '残時数
    Public Const C_達成率 = 1   '達成率

    ''' <summary>
    ''' A further pair of 0/1 codes. Like the others, nothing in this class enforces them.
    ''' </summary>
    Public Const C_週案 = 0
    Public Const C_時数 = 1

    ''' <summary>
    ''' The last 0/1 pair. Its values are used only by callers, since no property here refers to
    ''' these constants.
    ''' </summary>
    Public Const C_予定 = 0
    Public Const C_標準時数 = 1

#End Region

#Region "【6】週案プロパティ"

#Region "印刷設定"

    ''' <summary>
    ''' 用紙サイズ
    ''' </summary>
    Public Property 用紙サイズ１() As Integer
        Get
            ' CInt is applied to S01 with no empty check, so an unset or non-numeric first paper
            ' size raises InvalidCastException on read. 用紙サイズ４, by contrast, falls back to 0.
            Return CInt(Me.週案印刷.S01)
        End Get
        Set(Value As Integer)
            Me.週案印刷.S01 = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' 用紙サイズ２
    ''' </summary>
    Public Property 用紙サイズ２() As Integer
        Get
            ' The second and third paper sizes sit in S32 and S36 because S02 to S31 already hold
            ' the settings below. They share the same throw-on-empty read.
            Return CInt(Me.週案印刷.S32)
        End Get
        Set(Value As Integer)
            Me.週案印刷.S32 = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' 用紙サイズ３
    ''' </summary>
    Public Property 用紙サイズ３() As Integer
        Get
            Return CInt(Me.週案印刷.S36)
        End Get
        Set(Value As Integer)
            Me.週案印刷.S36 = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' 用紙の向き
    ''' </summary>
    Public Property 用紙向き() As Integer
        Get
            ' Orientation is kept as a plain number in S04, and the third orientation is kept in
            ' S37. Both reads throw when the text is empty or not numeric.
            Return CInt(Me.週案印刷.S04)
        End Get
        Set(Value As Integer)
            Me.週案印刷.S04 = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' 用紙の向き
    ''' </summary>
    Public Property 用紙向き３() As Integer
        Get
            Return CInt(Me.週案印刷.S37)
        End Get
        Set(Value As Integer)
            Me.週案印刷.S37 = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' 週案 メモ欄サイズ
    ''' </summary>
    Public Property 週案メモ欄サイズ As Integer
        Get
            ' An empty or Nothing S39 returns 0 before CInt is reached, so only non-empty,
            ' non-numeric text can throw here.
            If String.IsNullOrEmpty(週案印刷.S39) Then
                Return 0
            End If
            Return CInt(週案印刷.S39)
        End Get
        Set(ByVal value As Integer)
            週案印刷.S39 = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' フォントサイズ
    ''' </summary>
    Public Property 週案フォントサイズ() As Single
        Get
            ' An empty or Nothing S02 reads as 0. Both CSng and Single.ToString follow the current
            ' culture, so a value like 10.5 round-trips through this text only under a matching
            ' decimal separator.
            If String.IsNullOrEmpty(週案印刷.S02) Then
                Return 0
            Else
                Return CSng(週案印刷.S02)
            End If
        End Get
        Set(Value As Single)
            週案印刷.S02 = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' メモフォントサイズ
    ''' </summary>
    Public Property メモフォントサイズ() As Single
        Get
            ' Unlike 週案フォントサイズ, this read has no empty check, so an unset S03 makes CSng throw.
            Return CSng(Me.週案印刷.S03)
        End Get
        Set(Value As Single)
            Me.週案印刷.S03 = Value.ToString
        End Set
    End Property

#End Region

#Region "項目"

    ''' <summary>
    ''' 先生名
    ''' </summary>
    Public Property 先生名() As String
        Get
            ' The teacher name is plain text in S05 and passes through without conversion or
            ' trimming.
            Return Me.週案印刷.S05
        End Get
        Set(Value As String)
            Me.週案印刷.S05 = Value
        End Set
    End Property

    ''' <summary>
    ''' 組名
    ''' </summary>
    Public Property 組名() As String
        Get
            ' The class name is the only value taken from 週案組名, and it is stored in that object's
            ' S01 rather than in 週案印刷. Setting it therefore changes 週案組名 alone.
            Return Me.週案組名.S01
        End Get
        Set(Value As String)
            Me.週案組名.S01 = Value
        End Set
    End Property

    ''' <summary>
    ''' 時数 予定ラベル
    ''' </summary>
    Public Property 週案予定() As String
        Get
            ' This label pair uses S07 and S08, while 時数予定 and 時数実施 further down use S09 and S10.
            ' These are four separate texts, even though the summaries repeat the same wording.
            Return Me.週案印刷.S07
        End Get
        Set(value As String)
            Me.週案印刷.S07 = value
        End Set
    End Property

    ''' <summary>
    ''' 時数 実施ラベル
    ''' </summary>
    Public Property 週案実施() As String
        Get
            Return Me.週案印刷.S08
        End Get
        Set(value As String)
            Me.週案印刷.S08 = value
        End Set
    End Property

    ''' <summary>
    ''' 時数 予定ラベル
    ''' </summary>
    Public Property 時数予定() As String
        Get
            ' The second label pair is kept in S09 and S10, apart from the 週案 pair in S07 and S08.
            Return Me.週案印刷.S09
        End Get
        Set(value As String)
            Me.週案印刷.S09 = value
        End Set
    End Property

    ''' <summary>
    ''' 時数 実施ラベル
    ''' </summary>
    Public Property 時数実施() As String
        Get
            Return Me.週案印刷.S10
        End Get
        Set(value As String)
            Me.週案印刷.S10 = value
        End Set
    End Property

    ''' <summary>
    ''' メモ
    ''' </summary>
    Public Property メモ() As Boolean
        Get
            ' Every flag in this class follows the same rule: only "1" is True, and the setter
            ' writes "1" or "0", so any other stored text normalises to "0" after one
            ' read-and-write round trip.
            If Me.週案印刷.S11 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S11 = "1"
            Else
                Me.週案印刷.S11 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' メモ タイトル
    ''' </summary>
    Public Property メモタイトル As String
        Get
            ' The memo heading is free text in S12. It is stored whether or not the メモ flag in S11
            ' is on.
            Return Me.週案印刷.S12
        End Get
        Set(ByVal value As String)
            Me.週案印刷.S12 = value
        End Set
    End Property

    ''' <summary>
    ''' ミニコマ
    ''' </summary>
    Public Property ミニコマ() As Boolean
        Get
            If Me.週案印刷.S13 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S13 = "1"
            Else
                Me.週案印刷.S13 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' めあて
    ''' </summary>
    Public Property めあて() As Boolean
        Get
            If Me.週案印刷.S14 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S14 = "1"
            Else
                Me.週案印刷.S14 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 配当分数
    ''' </summary>
    Public Property 配当分数() As Boolean
        Get
            If Me.週案印刷.S15 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S15 = "1"
            Else
                Me.週案印刷.S15 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 行事
    ''' </summary>
    Public Property 行事() As Boolean
        Get
            If Me.週案印刷.S16 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S16 = "1"
            Else
                Me.週案印刷.S16 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 土曜
    ''' </summary>
    Public Property 土曜() As Boolean
        Get
            ' Saturday is kept in S17, but Sunday is kept in S42, so the two weekend flags are not
            ' adjacent fields.
            If Me.週案印刷.S17 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S17 = "1"
            Else
                Me.週案印刷.S17 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 日曜
    ''' </summary>
    Public Property 日曜() As Boolean
        Get
            If Me.週案印刷.S42 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S42 = "1"
            Else
                Me.週案印刷.S42 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 月別単元配当表 出力日
    ''' </summary>
    Public Property 月別単元配当表_出力日() As Boolean
        Get
            ' These three flags for the monthly unit table are kept in 週案印刷 (S43 to S45). The
            ' per-subject choices for that table live in the separate 月別単元配当表 object and are
            ' reached through the default indexer.
            If Me.週案印刷.S43 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S43 = "1"
            Else
                Me.週案印刷.S43 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 月別単元配当表 カテゴリー色付け
    ''' </summary>
    Public Property 月別単元配当表_カテゴリー色付け() As Boolean
        Get
            If Me.週案印刷.S44 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S44 = "1"
            Else
                Me.週案印刷.S44 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 月別単元配当表 道徳内容項目
    ''' </summary>
    Public Property 月別単元配当表_道徳内容項目() As Boolean
        Get
            If Me.週案印刷.S45 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S45 = "1"
            Else
                Me.週案印刷.S45 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' オプション 出力するかどうか
    ''' </summary>
    Public Property オプション出力() As Boolean
        Get
            ' Whether the option is printed (S46) and which option is printed (S47) are stored
            ' independently. Turning the flag off leaves the stored kind unchanged.
            If Me.週案印刷.S46 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S46 = "1"
            Else
                Me.週案印刷.S46 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' オプション 種類
    ''' </summary>
    Public Property オプション種類() As Integer
        Get
            ' TryParse turns empty, Nothing, non-numeric or out-of-Int32-range text into 0 instead
            ' of throwing. For example, "abc" gives 0 and "3" gives 3, so a stored 0 cannot be
            ' told apart from an unset value.
            Dim rtn As Integer = 0
            If Integer.TryParse(Me.週案印刷.S47, rtn) = False Then
                Return 0
            End If
            Return rtn
        End Get
        Set(value As Integer)
            Me.週案印刷.S47 = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' 反省録 学期
    ''' </summary>
    Public Property 反省録学期() As Integer
        Get
            ' The same tolerant parse is applied to S48, so any unreadable term value reads as 0.
            Dim rtn As Integer = 0
            If Integer.TryParse(Me.週案印刷.S48, rtn) = False Then
                Return 0
            End If
            Return rtn
        End Get
        Set(value As Integer)
            Me.週案印刷.S48 = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' 反省録 出力
    ''' </summary>
    Public Property 反省録出力() As Boolean
        Get
            ' The reflection-log flag in S49 is independent of the term in S48, and setting one
            ' does not touch the other.
            If Me.週案印刷.S49 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S49 = "1"
            Else
                Me.週案印刷.S49 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 学習指導 実施時数表 出力
    ''' </summary>
    Public Property 学習指導実施時数表出力() As Boolean
        Get
            ' The flag for the learning-guidance hours table is the last field used in 週案印刷, S50.
            If Me.週案印刷.S50 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S50 = "1"
            Else
                Me.週案印刷.S50 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 印刷科目取得プロパティ
    ''' </summary>
    Default Public Property 科目(intIndex As Integer) As Boolean
        Get
            ' As the default property, it lets an instance be indexed directly: weekly(2) = False
            ' writes "0" at index 2 of 月別単元配当表. The valid index range belongs to that object's own
            ' indexer.
            If Me.月別単元配当表(intIndex) = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.月別単元配当表(intIndex) = "1"
            Else
                Me.月別単元配当表(intIndex) = "0"
            End If
        End Set
    End Property

#End Region

#Region "検印欄"

    ''' <summary>
    ''' 検印欄を有効にする
    ''' </summary>
    Public Property 検印欄() As Boolean
        Get
            ' The master seal-column switch is kept in S18. 検印欄リスト does not read it and looks only
            ' at the five per-slot flags.
            If Me.週案印刷.S18 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S18 = "1"
            Else
                Me.週案印刷.S18 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 検印欄１を表示
    ''' </summary>
    Public Property 検印欄１() As Boolean
        Get
            ' The five seal slots alternate fields: each on/off flag is at an odd number (S19,
            ' S21, S23, S25, S27), and its content text is at the even number that follows (S20 to
            ' S28).
            If Me.週案印刷.S19 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S19 = "1"
            Else
                Me.週案印刷.S19 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 検印欄１の内容
    ''' </summary>
    Public Property 検印欄１内容() As String
        Get
            Return Me.週案印刷.S20
        End Get
        Set(value As String)
            Me.週案印刷.S20 = value
        End Set
    End Property

    ''' <summary>
    ''' 検印欄２を表示
    ''' </summary>
    Public Property 検印欄２() As Boolean
        Get
            If Me.週案印刷.S21 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S21 = "1"
            Else
                Me.週案印刷.S21 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 検印欄２の内容
    ''' </summary>
    Public Property 検印欄２内容() As String
        Get
            Return Me.週案印刷.S22
        End Get
        Set(value As String)
            Me.週案印刷.S22 = value
        End Set
    End Property

    ''' <summary>
    ''' 検印欄３を表示
    ''' </summary>
    Public Property 検印欄３() As Boolean
        Get
            If Me.週案印刷.S23 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S23 = "1"
            Else
                Me.週案印刷.S23 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 検印欄３の内容
    ''' </summary>
    Public Property 検印欄３内容() As String
        Get
            Return Me.週案印刷.S24
        End Get
        Set(value As String)
            Me.週案印刷.S24 = value
        End Set
    End Property

    ''' <summary>
    ''' 検印欄４を表示
    ''' </summary>
    Public Property 検印欄４() As Boolean
        Get
            If Me.週案印刷.S25 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S25 = "1"
            Else
                Me.週案印刷.S25 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 検印欄４の内容
    ''' </summary>
    Public Property 検印欄４内容() As String
        Get
            Return Me.週案印刷.S26
        End Get
        Set(value As String)
            Me.週案印刷.S26 = value
        End Set
    End Property

    ''' <summary>
    ''' 検印欄５を表示
    ''' </summary>
    Public Property 検印欄５() As Boolean
        Get
            If Me.週案印刷.S27 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                Me.週案印刷.S27 = "1"
            Else
                Me.週案印刷.S27 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 検印欄５の内容
    ''' </summary>
    Public Property 検印欄５内容() As String
        Get
            Return Me.週案印刷.S28
        End Get
        Set(value As String)
            Me.週案印刷.S28 = value
        End Set
    End Property

    ''' <summary>
    ''' 検印欄リストを取得
    ''' </summary>
    Public Function 検印欄リスト() As List(Of String)

        ' Inside this function, the local array 検印欄 hides the 検印欄 property, so 検印欄(i) below
        ' indexes this array. Both arrays read all five flags and contents once, when the function
        ' is called.
        Dim 検印欄() = {検印欄１, 検印欄２, 検印欄３, 検印欄４, 検印欄５}
        Dim 検印欄内容() = {検印欄１内容, 検印欄２内容, 検印欄３内容, 検印欄４内容, 検印欄５内容}

        Dim res As New List(Of String)

        ' The loop walks from slot 5 down to slot 1, so the list comes out reversed. For example,
        ' with slots 1 and 3 on, the result is {検印欄３内容, 検印欄１内容}. A slot that is on adds its
        ' content even when that content is empty or Nothing.
        For i = 検印欄.Length - 1 To 0 Step -1
            If 検印欄(i) = True Then
                res.Add(検印欄内容(i))
            End If
        Next
        ' When no slot is on, an empty list is returned, never Nothing.
        Return res

    End Function

#End Region

#Region "年間指導計画部分"

    ''' <summary>
    ''' The time unit in S29 is read with plain CInt, so an empty value throws.
    ''' </summary>
    Public Property 時数単位() As Integer
        Get
            Return CInt(Me.週案印刷.S29)
        End Get
        Set(Value As Integer)
            Me.週案印刷.S29 = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' A single number in S30 records the choice between remaining hours and achievement rate. Like
    ''' the time unit, it throws on empty text.
    ''' </summary>
    Public Property 残時数_達成率() As Integer
        Get
            Return CInt(Me.週案印刷.S30)
        End Get
        Set(Value As Integer)
            Me.週案印刷.S30 = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' The colour-coding flag sits in S31, directly after the two numeric settings it accompanies.
    ''' </summary>
    Public Property 色分け() As Boolean
        Get
            If Me.週案印刷.S31 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.週案印刷.S31 = "1"
            Else
                Me.週案印刷.S31 = "0"
            End If
        End Set
    End Property


#End Region

#Region "【7】メモ印刷"

    ''' <summary>
    ''' メモ掲載ページ
    ''' </summary>
    Public Property メモ掲載ページ() As Integer
        Get
            ' The memo page number in S33 is read with CInt, so it must be stored as digits before
            ' it is read.
            Return CInt(Me.週案印刷.S33)
        End Get
        Set(Value As Integer)
            Me.週案印刷.S33 = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' 検印（週案）
    ''' </summary>
    Public Property 検印週案表示() As Boolean
        Get
            ' The seal display for the weekly plan (S34) and for the hours sheet (S35) are two
            ' independent flags.
            If Me.週案印刷.S34 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.週案印刷.S34 = "1"
            Else
                Me.週案印刷.S34 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 検印（時数）
    ''' </summary>
    Public Property 検印時数表示() As Boolean
        Get
            If Me.週案印刷.S35 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.週案印刷.S35 = "1"
            Else
                Me.週案印刷.S35 = "0"
            End If
        End Set
    End Property

#End Region

#Region "A3横印刷用追加情報"

    Public Property 予定_標準時数() As Integer
        Get
            ' The value in S38 is numeric and is read with plain CInt, so it throws on empty text.
            Return CInt(Me.週案印刷.S38)
        End Get
        Set(Value As Integer)
            Me.週案印刷.S38 = Value.ToString
        End Set
    End Property

#End Region

#Region "A3横2、A5横特別仕様"

    ''' <summary>
    ''' 沖縄仕様
    ''' </summary>
    Public Property 沖縄() As Integer
        Get
            ' Although this is typed as Integer, the getter returns only 1 or 0. The setter writes
            ' any number as text, so setting 2 stores "2", and that value then reads back as 0.
            If Me.週案印刷.S40 = "1" Then
                Return 1
            Else
                Return 0
            End If
        End Get
        Set(Value As Integer)
            Me.週案印刷.S40 = Value.ToString
        End Set
    End Property

#End Region

#Region "A3初期値変更"

    Public Property 用紙サイズ４() As Integer
        Get
            ' An empty or Nothing S41 reads as 0 instead of throwing, unlike the first three
            ' paper-size properties.
            If String.IsNullOrEmpty(Me.週案印刷.S41) Then
                Return 0
            Else
                Return CInt(Me.週案印刷.S41)
            End If
        End Get
        Set(Value As Integer)
            Me.週案印刷.S41 = Value.ToString
        End Set
    End Property

#End Region

#Region "【8】学級通信"

#Region "学級通信　印刷項目"

    Public Property 通信出力形式() As Integer
        Get
            ' From here on, fields belong to 学級通信, whose S numbers are unrelated to 週案印刷's. For
            ' example, 学級通信.S23 here is not the 週案印刷.S23 used by 検印欄３. The output format is read
            ' with plain CInt.
            Return CInt(Me.学級通信.S23)
        End Get
        Set(Value As Integer)
            Me.学級通信.S23 = Value.ToString
        End Set
    End Property

    Public Property 通信行事予定() As Integer
        Get
            ' The event-schedule choice in S24 is read with plain CInt, so it throws on empty or
            ' non-numeric text.
            Return CInt(Me.学級通信.S24)
        End Get
        Set(Value As Integer)
            Me.学級通信.S24 = Value.ToString
        End Set
    End Property

#Region "タイトル"

    ''' <summary>
    ''' Title flags one to three (S01 to S03) pair by number with the title texts in S04 to S06.
    ''' </summary>
    Public Property 通信タイトル１() As Boolean
        Get
            If Me.学級通信.S01 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S01 = "1"
            Else
                Me.学級通信.S01 = "0"
            End If
        End Set
    End Property

    Public Property 通信タイトル２() As Boolean
        Get
            If Me.学級通信.S02 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S02 = "1"
            Else
                Me.学級通信.S02 = "0"
            End If
        End Set
    End Property

    Public Property 通信タイトル３() As Boolean
        Get
            If Me.学級通信.S03 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S03 = "1"
            Else
                Me.学級通信.S03 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' Title text is stored as given, whether or not its flag is on.
    ''' </summary>
    Public Property 通信タイトル内容１() As String
        Get
            Return Me.学級通信.S04
        End Get
        Set(Value As String)
            Me.学級通信.S04 = Value
        End Set
    End Property

    Public Property 通信タイトル内容２() As String
        Get
            Return Me.学級通信.S05
        End Get
        Set(Value As String)
            Me.学級通信.S05 = Value
        End Set
    End Property

    Public Property 通信タイトル内容３() As String
        Get
            Return Me.学級通信.S06
        End Get
        Set(Value As String)
            Me.学級通信.S06 = Value
        End Set
    End Property

#End Region

#Region "行事"

    ''' <summary>
    ''' The two event flags use S07 and S08. The Saturday and Sunday flags for each of the two event
    ''' blocks follow.
    ''' </summary>
    Public Property 通信行事１() As Boolean
        Get
            If Me.学級通信.S07 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S07 = "1"
            Else
                Me.学級通信.S07 = "0"
            End If
        End Set
    End Property

    Public Property 通信行事２() As Boolean
        Get
            If Me.学級通信.S08 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S08 = "1"
            Else
                Me.学級通信.S08 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' Saturday for blocks one and two is kept in S09 and S10, while Sunday for the same blocks is
    ''' kept in S25 and S26, near the end of 学級通信's fields.
    ''' </summary>
    Public Property 通信土曜１() As Boolean
        Get
            If Me.学級通信.S09 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S09 = "1"
            Else
                Me.学級通信.S09 = "0"
            End If
        End Set
    End Property

    Public Property 通信日曜１() As Boolean
        Get
            If Me.学級通信.S25 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S25 = "1"
            Else
                Me.学級通信.S25 = "0"
            End If
        End Set
    End Property

    Public Property 通信土曜２() As Boolean
        Get
            If Me.学級通信.S10 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S10 = "1"
            Else
                Me.学級通信.S10 = "0"
            End If
        End Set
    End Property

    Public Property 通信日曜２() As Boolean
        Get
            If Me.学級通信.S26 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S26 = "1"
            Else
                Me.学級通信.S26 = "0"
            End If
        End Set
    End Property

#End Region

#Region "持ち物"

    ''' <summary>
    ''' The morning-study flag (S11) and the belongings flags that follow start the second and third
    ''' item groups. In this region, names ending ２ or ３ refer to those groups.
    ''' </summary>
    Public Property 通信朝学習２() As Boolean
        Get
            If Me.学級通信.S11 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S11 = "1"
            Else
                Me.学級通信.S11 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' Belongings flags for groups two and three (S12, S13) pair with their texts in S14 and S15.
    ''' </summary>
    Public Property 通信持ち物２() As Boolean
        Get
            If Me.学級通信.S12 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S12 = "1"
            Else
                Me.学級通信.S12 = "0"
            End If
        End Set
    End Property

    Public Property 通信持ち物３() As Boolean
        Get
            If Me.学級通信.S13 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S13 = "1"
            Else
                Me.学級通信.S13 = "0"
            End If
        End Set
    End Property

    Public Property 通信持ち物内容２() As String
        Get
            Return Me.学級通信.S14
        End Get
        Set(Value As String)
            Me.学級通信.S14 = Value
        End Set
    End Property

    Public Property 通信持ち物内容３() As String
        Get
            Return Me.学級通信.S15
        End Get
        Set(Value As String)
            Me.学級通信.S15 = Value
        End Set
    End Property

    ''' <summary>
    ''' The dismissal-time flag exists only for group two, in S16.
    ''' </summary>
    Public Property 通信下校時間２() As Boolean
        Get
            If Me.学級通信.S16 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S16 = "1"
            Else
                Me.学級通信.S16 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' Separator flags for groups two and three (S17, S18) pair with the numeric separator symbols
    ''' in S19 and S20.
    ''' </summary>
    Public Property 通信区切り２() As Boolean
        Get
            If Me.学級通信.S17 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S17 = "1"
            Else
                Me.学級通信.S17 = "0"
            End If
        End Set
    End Property

    Public Property 通信区切り３() As Boolean
        Get
            If Me.学級通信.S18 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S18 = "1"
            Else
                Me.学級通信.S18 = "0"
            End If
        End Set
    End Property

    Public Property 通信区切り記号２() As Integer
        Get
            ' The separator symbols are stored as numbers and read with plain CInt, so an empty
            ' S19 or S20 throws.
            Return CInt(Me.学級通信.S19)
        End Get
        Set(Value As Integer)
            Me.学級通信.S19 = Value.ToString
        End Set
    End Property

    Public Property 通信区切り記号３() As Integer
        Get
            Return CInt(Me.学級通信.S20)
        End Get
        Set(Value As Integer)
            Me.学級通信.S20 = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Spare-column flags for groups two and three are kept in S21 and S22.
    ''' </summary>
    Public Property 通信予備欄２() As Boolean
        Get
            If Me.学級通信.S21 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S21 = "1"
            Else
                Me.学級通信.S21 = "0"
            End If
        End Set
    End Property

    Public Property 通信予備欄３() As Boolean
        Get
            If Me.学級通信.S22 = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                Me.学級通信.S22 = "1"
            Else
                Me.学級通信.S22 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' An empty or Nothing S27 reads as 0, and any other text goes through CInt. This is the last
    ''' 学級通信 field used by the class.
    ''' </summary>
    Public Property 週案C4連携出力範囲() As Integer
        Get
            If String.IsNullOrEmpty(Me.学級通信.S27) Then
                Return 0
            Else
                Return CInt(Me.学級通信.S27)
            End If
        End Get
        Set(Value As Integer)
            Me.学級通信.S27 = Value.ToString
        End Set
    End Property

#End Region

#End Region

#End Region

#End Region

End Class
