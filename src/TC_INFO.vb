Imports ComLib.DB
Imports ComShare

#Region "先生マスターENTITY"

''' <summary>
''' Holds one M_SENSEI row in memory. Each tracked setter raises ModFlg only when the value really
''' changes. AddFlg starts at 1, so a new instance is inserted. updateM_SENSEI uses these flags to
''' choose between insert and update, then clears them. StartMonth and EndMonth turn the stored term
''' months into month numbers, with defaults that depend on the term system. The shared functions
''' build a new teacher ID and check for a duplicate name.
''' </summary>
Public Class TC_INFO
#Region "プロパティ"
#Region "共通"
    ''' <summary>
    ''' This auto-property has no change tracking, so assigning it never sets ModFlg. UpdateData and
    ''' deleteM_SENSEI use it as their only key in the WHERE clause. Changing it on a loaded
    ''' instance therefore changes which row those calls touch; it does not rename the existing row.
    ''' </summary>
    Public Property TeacherId() As String = String.Empty ' 先生ID
    ''' <summary>
    ''' The backing field starts as String.Empty, not Nothing. InsertData therefore always has a
    ''' string to pass to gfncNullCnvStr, even when the caller never set a name.
    ''' </summary>
    Private _TeacherNm As String = String.Empty         ' 先生名
    ''' <summary>
    ''' Every tracked property below follows the same pattern. The setter compares the new value
    ''' with the backing field and only writes and marks the object modified when they differ.
    ''' Assigning the current value again leaves ModFlg as it was, so updateM_SENSEI will not issue
    ''' an UPDATE for that assignment alone.
    ''' </summary>
    Public Property TeacherNm() As String               ' 先生名
        Get
            Return _TeacherNm
        End Get
        Set(ByVal value As String)
            ' VB's string <> treats Nothing and "" as equal. If the field holds String.Empty and
            ' Nothing is assigned, the branch is skipped, the field keeps String.Empty and ModFlg
            ' is not raised.
            If value <> _TeacherNm Then
                _TeacherNm = value
                ' Setting ModFlg to 1 is the only signal updateM_SENSEI reads to choose UpdateData
                ' for an existing row. Loading values through these setters also raises it, so a
                ' freshly filled instance counts as modified until updateM_SENSEI or the caller
                ' resets the flag.
                Me.ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>
    ''' The -1 default marks a value that was never assigned. The same convention applies to every
    ''' Integer field in this class. The comparison with the enumeration named in the comment is
    ''' left to the code that sets it.
    ''' </summary>
    Private _TeacherKbn As Integer = -1                 ' 先生区分 (CS.clsCst.先生区分)
    Public Property TeacherKbn() As Integer             ' 先生区分 (CS.clsCst.先生区分)
        Get
            Return _TeacherKbn
        End Get
        Set(ByVal value As Integer)
            If value <> _TeacherKbn Then
                _TeacherKbn = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _Password As String = String.Empty          ' パスワード
    Public Property Password() As String                ' パスワード
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            If value <> _Password Then
                _Password = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _SecretCd As Integer = -1                   ' 秘密の質問コード
    Public Property SecretCd() As Integer               ' 秘密の質問コード
        Get
            Return _SecretCd
        End Get
        Set(ByVal value As Integer)
            If value <> _SecretCd Then
                _SecretCd = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _Answer As String = String.Empty            ' 合言葉
    Public Property Answer() As String                  ' 合言葉
        Get
            Return _Answer
        End Get
        Set(ByVal value As String)
            If value <> _Answer Then
                _Answer = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _BackupPass As String = String.Empty        ' データバックアップ時のパスワード
    Public Property BackupPass() As String              ' データバックアップ時のパスワード
        Get
            Return _BackupPass
        End Get
        Set(ByVal value As String)
            If value <> _BackupPass Then
                _BackupPass = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _RestorePass As String = String.Empty       ' データリストア時のパスワード
    Public Property RestorePass() As String             ' データリストア時のパスワード
        Get
            Return _RestorePass
        End Get
        Set(ByVal value As String)
            If value <> _RestorePass Then
                _RestorePass = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _DataDel As Integer = -1                    ' データ削除区分
    Public Property DataDel() As Integer                ' データ削除区分
        Get
            Return _DataDel
        End Get
        Set(ByVal value As Integer)
            If value <> _DataDel Then
                _DataDel = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>
    ''' This value is not filled in automatically anywhere in this class. InsertData and UpdateData
    ''' write whatever the caller last assigned, or -1 if nothing was assigned.
    ''' </summary>
    Private _TimeStamp As Integer = -1                  ' タイムスタンプ
    Public Property TimeStamp() As Integer              ' タイムスタンプ
        Get
            Return _TimeStamp
        End Get
        Set(ByVal value As Integer)
            If value <> _TimeStamp Then
                _TimeStamp = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _ClassDataKbn As Integer = -1               ' クラスデータ区分
    Public Property ClassDataKbn() As Integer           ' クラスデータ区分
        Get
            Return _ClassDataKbn
        End Get
        Set(ByVal value As Integer)
            If value <> _ClassDataKbn Then
                _ClassDataKbn = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _PasswordSenka As String = String.Empty     ' 生活NAVIパスワード
    Public Property PasswordSenka() As String           ' 生活NAVIパスワード
        Get
            Return _PasswordSenka
        End Get
        Set(ByVal value As String)
            If value <> _PasswordSenka Then
                _PasswordSenka = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _Syusseki As Integer = -1                   ' 出席区分
    Public Property Syusseki() As Integer               ' 出席区分
        Get
            Return _Syusseki
        End Get
        Set(ByVal value As Integer)
            If value <> _Syusseki Then
                _Syusseki = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _Icon As String = String.Empty              ' アイコン(TEXT形式)
    Public Property Icon() As String                    ' アイコン(TEXT形式)
        Get
            Return _Icon
        End Get
        Set(ByVal value As String)
            If value <> _Icon Then
                _Icon = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _Tannin As String = String.Empty            ' 担任
    Public Property Tannin() As String                  ' 担任
        Get
            Return _Tannin
        End Get
        Set(ByVal value As String)
            If value <> _Tannin Then
                _Tannin = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _TanninTel As String = String.Empty         ' 担任の電話
    Public Property TanninTel() As String               ' 担任の電話
        Get
            Return _TanninTel
        End Get
        Set(ByVal value As String)
            If value <> _TanninTel Then
                _TanninTel = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _Gako As String = String.Empty              ' 学校
    Public Property Gako() As String                    ' 学校
        Get
            Return _Gako
        End Get
        Set(ByVal value As String)
            If value <> _Gako Then
                _Gako = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _GakoTel As String = String.Empty           ' 学校の電話
    Public Property GakoTel() As String                 ' 学校の電話
        Get
            Return _GakoTel
        End Get
        Set(ByVal value As String)
            If value <> _GakoTel Then
                _GakoTel = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _ClassIdSbn As Integer = -1                 ' クラスID割当区分
    Public Property ClassIdSbn() As Integer             ' クラスID割当区分
        Get
            Return _ClassIdSbn
        End Get
        Set(ByVal value As Integer)
            If value <> _ClassIdSbn Then
                _ClassIdSbn = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _JidoIdSbn As Integer = -1                  ' 児童生徒ID割当区分
    Public Property JidoIdSbn() As Integer              ' 児童生徒ID割当区分
        Get
            Return _JidoIdSbn
        End Get
        Set(ByVal value As Integer)
            If value <> _JidoIdSbn Then
                _JidoIdSbn = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _LockFlg As Integer = -1                    ' ロックフラグ
    Public Property LockFlg() As Integer                ' ロックフラグ
        Get
            Return _LockFlg
        End Get
        Set(ByVal value As Integer)
            If value <> _LockFlg Then
                _LockFlg = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>
    ''' StartMonth and EndMonth do not read this count. They choose between two and three terms from
    ''' Gakisei alone, so the two values are kept consistent only by whoever sets them.
    ''' </summary>
    Private _NGaki As Integer = -1                      ' 学期の数
    Public Property NGaki() As Integer                  ' 学期の数
        Get
            Return _NGaki
        End Get
        Set(ByVal value As Integer)
            If value <> _NGaki Then
                _NGaki = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

#End Region
#Region "学期超え前"
    ''' <summary>
    ''' F1/T1, F2/T2 and F3/T3 hold the start and end month of each term. StartMonth and EndMonth
    ''' read them and substitute per-system default months when gfncEmptyCnvInt yields an empty
    ''' value.
    ''' </summary>
    Private _F1 As Integer = -1                         ' １学期-開始月
    Private _T1 As Integer = -1                         ' １学期-終了月
    Private _F2 As Integer = -1                         ' ２学期-開始月
    Private _T2 As Integer = -1                         ' ２学期-終了月
    Private _F3 As Integer = -1                         ' ３学期-開始月
    Private _T3 As Integer = -1                         ' ３学期-終了月
    Private _BackupDate As String = String.Empty        ' データバックアップ年月日
    ''' <summary>
    ''' Gakisei decides which branch StartMonth and EndMonth take. UpdateData also compares it with
    ''' GakiseiRead to detect a switch from three terms to two.
    ''' </summary>
    Private _Gakisei As Integer = -1                    ' 学期制
    Private _ZenkaiHozon As Integer = -1                ' 前回データソフトの区分
    Private _SyuanMode As Integer = -1                  ' 出欠簿ソフトの起動モード
    Private _NiniHanei As Integer = -1                  ' 任意行表示の反映
    Private _NowNen As Integer = -1                     ' 現在の年度
    Private _NowClassId As String = String.Empty        ' 現在のクラスID
    ''' <summary>
    ''' Like the other fields in this group, it starts at -1 and is only persisted through
    ''' InsertData and UpdateData.
    ''' </summary>
    Private _MimamoriDispCount As Integer = -1          ' 保留データ - 毎回表示/件数オーバー時のみを切り替え
    Private _Security As Integer = -1                   ' セキュリティ制限区分
    Private _OpenFlg As Integer = -1                    ' オープンするソフトの区分
    Private _ShowOnlyGroup As Integer = -1              ' グループ表示のみ区分
    Private _GakoAdr As String = String.Empty           ' 学校住所
    Private _KochoNm As String = String.Empty           ' 校長名
    Private _SotsugyoDate As String = String.Empty      ' 卒業式
    Private _ShohonDate As String = String.Empty        ' 終業式
    Private _ShowKoumuID As Integer = -1                ' 校務ID表示可能フラグ

#Region "学期超え前の指定項目が存在するかのチェックは不要の為そのまま使う"
    ''' <summary>
    ''' Per the region title, these term-month properties are used directly without checking whether
    ''' the items exist, unlike what the group name might suggest. Each one still raises ModFlg on a
    ''' real change.
    ''' </summary>
    Public Property F1() As Integer         ' １学期-開始月
        Get
            Return _F1
        End Get
        Set(ByVal value As Integer)
            If value <> _F1 Then
                _F1 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property T1() As Integer         ' １学期-終了月
        Get
            Return _T1
        End Get
        Set(ByVal value As Integer)
            If value <> _T1 Then
                _T1 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property F2() As Integer         ' ２学期-開始月
        Get
            Return _F2
        End Get
        Set(ByVal value As Integer)
            If value <> _F2 Then
                _F2 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property T2() As Integer         ' ２学期-終了月
        Get
            Return _T2
        End Get
        Set(ByVal value As Integer)
            If value <> _T2 Then
                _T2 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property F3() As Integer         ' ３学期-開始月
        Get
            Return _F3
        End Get
        Set(ByVal value As Integer)
            If value <> _F3 Then
                _F3 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property T3() As Integer         ' ３学期-終了月
        Get
            Return _T3
        End Get
        Set(ByVal value As Integer)
            If value <> _T3 Then
                _T3 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The date is kept as a plain string and passed to SQL through gfncNullCnvStr. No date parsing
    ''' or format check happens in this class.
    ''' </summary>
    Public Property BackupDate() As String           ' データバックアップ年月日
        Get
            Return _BackupDate
        End Get
        Set(ByVal value As String)
            If value <> _BackupDate Then
                _BackupDate = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>
    ''' A change here is what UpdateData reacts to: if GakiseiRead holds the three-term ID and this
    ''' holds a two-term ID, term-3 data is cleaned up after the main update.
    ''' </summary>
    Public Property Gakisei() As Integer         ' 学期制
        Get
            Return _Gakisei
        End Get
        Set(ByVal value As Integer)
            If value <> _Gakisei Then
                _Gakisei = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property ZenkaiHozon() As Integer     ' 前回データソフトの区分
        Get
            Return _ZenkaiHozon
        End Get
        Set(ByVal value As Integer)
            If value <> _ZenkaiHozon Then
                _ZenkaiHozon = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property SyuanMode() As Integer       ' 出欠簿ソフトの起動モード
        Get
            Return _SyuanMode
        End Get
        Set(ByVal value As Integer)
            If value <> _SyuanMode Then
                _SyuanMode = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property NiniHanei() As Integer       ' 任意行表示の反映
        Get
            Return _NiniHanei
        End Get
        Set(ByVal value As Integer)
            If value <> _NiniHanei Then
                _NiniHanei = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property NowNen() As Integer          ' 現在の年度
        Get
            Return _NowNen
        End Get
        Set(ByVal value As Integer)
            If value <> _NowNen Then
                _NowNen = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>
    ''' The class ID is stored as a string, like TeacherId. No check is made here that the
    ''' referenced class exists.
    ''' </summary>
    Public Property NowClassId() As String            ' 現在のクラスID
        Get
            Return _NowClassId
        End Get
        Set(ByVal value As String)
            If value <> _NowClassId Then
                _NowClassId = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property MimamoriDispCount() As Integer       ' 保留データ - 毎回表示/件数オーバー時のみを切り替え
        Get
            Return _MimamoriDispCount
        End Get
        Set(ByVal value As Integer)
            If value <> _MimamoriDispCount Then
                _MimamoriDispCount = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property Security() As Integer       ' セキュリティ制限区分
        Get
            Return _Security
        End Get
        Set(ByVal value As Integer)
            If value <> _Security Then
                _Security = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property OpenFlg() As Integer         ' オープンするソフトの区分
        Get
            Return _OpenFlg
        End Get
        Set(ByVal value As Integer)
            If value <> _OpenFlg Then
                _OpenFlg = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property ShowOnlyGroup() As Integer         ' グループ表示のみ区分
        Get
            Return _ShowOnlyGroup
        End Get
        Set(ByVal value As Integer)
            If value <> _ShowOnlyGroup Then
                _ShowOnlyGroup = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property GakoAdr() As String         ' 学校住所
        Get
            Return _GakoAdr
        End Get
        Set(ByVal value As String)
            If value <> _GakoAdr Then
                _GakoAdr = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property KochoNm() As String         ' 校長名
        Get
            Return _KochoNm
        End Get
        Set(ByVal value As String)
            If value <> _KochoNm Then
                _KochoNm = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property SotsugyoDate() As String         ' 卒業式
        Get
            Return _SotsugyoDate
        End Get
        Set(ByVal value As String)
            If value <> _SotsugyoDate Then
                _SotsugyoDate = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property ShohonDate() As String         ' 終業式
        Get
            Return _ShohonDate
        End Get
        Set(ByVal value As String)
            If value <> _ShohonDate Then
                _ShohonDate = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Public Property ShowKoumuID() As Integer         ' 校務ID表示可能フラグ
        Get
            Return _ShowKoumuID
        End Get
        Set(ByVal value As Integer)
            If value <> _ShowKoumuID Then
                _ShowKoumuID = value
                Me.ModFlg = 1
            End If
        End Set
    End Property
#End Region

#Region "学期超え対応しない項目"
    ''' <summary>
    ''' GakiseiRead has no change tracking and is not written by InsertData or UpdateData. It is
    ''' compared only in UpdateData, so the caller must set it to the term system the row had before
    ''' editing for the term-3 cleanup to ever run.
    ''' </summary>
    Public Property GakiseiRead() As Integer = -1
    ''' <summary>
    ''' Starting at 1 means a newly constructed instance is inserted on its first updateM_SENSEI
    ''' call. A caller that loads an existing row must set AddFlg to 0 itself, or the row is
    ''' inserted again instead of updated.
    ''' </summary>
    Public Property AddFlg() As Integer = 1
    ''' <summary>
    ''' The initial -1 is neither 1 nor 0. Until a tracked setter runs, updateM_SENSEI on a non-new
    ''' instance does nothing.
    ''' </summary>
    Public Property ModFlg() As Integer = -1
    Public Property DelFlg() As Integer = -1
#End Region

#Region "外部呼出し用のStartMonth"
    ''' <summary>
    ''' As the Default property, StartMonth lets callers write info(2) for info.StartMonth(2). It
    ''' returns the start month of term Gaki under the current Gakisei. If the system is not
    ''' recognised, or the term number is outside the range that system has, the result stays -1.
    ''' </summary>
    Default Public ReadOnly Property StartMonth(Gaki As Integer) As Integer
        Get
            StartMonth = -1
            ' The match is done on text: Gakisei is turned into its string form and compared with
            ' what ToID returns for each term-system constant. An unassigned Gakisei (-1) matches
            ' no case and yields -1.
            Select Case Me.Gakisei.ToString
                Case CS.InputCharTypeExtend.ToID(CS.clsCst.学期制._3学期制)    ' ３学期制(1･2･3学期)
                    Select Case Gaki
                        Case 1
                            ' When the helper yields an empty value for the stored month, a fixed
                            ' default is used instead. For the three-term system the defaults are
                            ' 1, 5 and 10 for terms 1, 2 and 3.
                            If String.IsNullOrEmpty(clsUtil.gfncEmptyCnvInt(Me.F1)) Then
                                StartMonth = 1
                            Else
                                StartMonth = clsUtil.gfncEmptyCnvInt(Me.F1)
                            End If
                        Case 2
                            If String.IsNullOrEmpty(clsUtil.gfncEmptyCnvInt(Me.F2)) Then
                                ' Example: under the three-term system with F2 giving an empty
                                ' value, StartMonth(2) returns 5. With F2 = 4 it returns 4,
                                ' because the stored value wins whenever it is not empty.
                                StartMonth = 5
                            Else
                                StartMonth = clsUtil.gfncEmptyCnvInt(Me.F2)
                            End If
                        Case 3
                            If String.IsNullOrEmpty(clsUtil.gfncEmptyCnvInt(Me.F3)) Then
                                StartMonth = 10
                            Else
                                StartMonth = clsUtil.gfncEmptyCnvInt(Me.F3)
                            End If
                    End Select
                ' The two-term system and the other constant listed here share one branch with
                ' identical defaults. Gaki = 3 is not handled under them, so StartMonth(3) returns
                ' -1.
                Case CS.InputCharTypeExtend.ToID(CS.clsCst.学期制._2学期制), CS.InputCharTypeExtend.ToID(CS.clsCst.学期制._1年中_2_平成) ' ２学期制(1･2学期)
                    Select Case Gaki
                        Case 1
                            If String.IsNullOrEmpty(clsUtil.gfncEmptyCnvInt(Me.F1)) Then
                                StartMonth = 1
                            Else
                                StartMonth = clsUtil.gfncEmptyCnvInt(Me.F1)
                            End If
                        Case 2
                            If String.IsNullOrEmpty(clsUtil.gfncEmptyCnvInt(Me.F2)) Then
                                ' Example: under a two-term Gakisei with F2 empty, StartMonth(2)
                                ' is 7. EndMonth(1) also defaults to 7, so with no stored months
                                ' both terms share month 7.
                                StartMonth = 7
                            Else
                                StartMonth = clsUtil.gfncEmptyCnvInt(Me.F2)
                            End If
                    End Select
            End Select
        End Get
    End Property
#End Region

#Region "外部呼出し用のEndMonth"
    ''' <summary>
    ''' EndMonth mirrors StartMonth but reads T1–T3, and it is not the default property. It returns
    ''' -1 for an unrecognised Gakisei or a term number the system does not have.
    ''' </summary>
    Public ReadOnly Property EndMonth(Gaki As Integer) As Integer
        Get
            EndMonth = -1
            Select Case Me.Gakisei.ToString
                Case CS.InputCharTypeExtend.ToID(CS.clsCst.学期制._3学期制)    ' ３学期制(1･2･3学期)
                    Select Case Gaki
                        Case 1
                            If String.IsNullOrEmpty(clsUtil.gfncEmptyCnvInt(Me.T1)) Then
                                ' With no stored end months, the three-term defaults are 4, 9 and
                                ' 12. Together with StartMonth's 1, 5 and 10, that gives the
                                ' ranges 1–4, 5–9 and 10–12.
                                EndMonth = 4
                            Else
                                EndMonth = clsUtil.gfncEmptyCnvInt(Me.T1)
                            End If
                        Case 2
                            If String.IsNullOrEmpty(clsUtil.gfncEmptyCnvInt(Me.T2)) Then
                                EndMonth = 9
                            Else
                                EndMonth = clsUtil.gfncEmptyCnvInt(Me.T2)
                            End If
                        Case 3
                            If String.IsNullOrEmpty(clsUtil.gfncEmptyCnvInt(Me.T3)) Then
                                EndMonth = 12
                            Else
                                EndMonth = clsUtil.gfncEmptyCnvInt(Me.T3)
                            End If
                    End Select
                ' This branch covers the same pair of term-system constants as StartMonth, so both
                ' properties always agree on whether a Gakisei has two terms.
                Case CS.InputCharTypeExtend.ToID(CS.clsCst.学期制._2学期制), CS.InputCharTypeExtend.ToID(CS.clsCst.学期制._1年中_2_平成) ' ２学期制(1･2学期)
                    Select Case Gaki
                        Case 1
                            If String.IsNullOrEmpty(clsUtil.gfncEmptyCnvInt(Me.T1)) Then
                                ' Example: a two-term teacher with T1 empty and T2 = 3 gets
                                ' EndMonth(1) = 7 and EndMonth(2) = 3. Only the empty value is
                                ' replaced; a stored value is returned as is, even if it comes
                                ' before the start month.
                                EndMonth = 7
                            Else
                                EndMonth = clsUtil.gfncEmptyCnvInt(Me.T1)
                            End If
                        Case 2
                            If String.IsNullOrEmpty(clsUtil.gfncEmptyCnvInt(Me.T2)) Then
                                EndMonth = 12
                            Else
                                EndMonth = clsUtil.gfncEmptyCnvInt(Me.T2)
                            End If
                    End Select
            End Select
        End Get
    End Property
#End Region
#End Region

#Region "メソッド"

#Region "M_SENSEI更新"
    ''' <summary>
    ''' This is the single save entry point. It inserts when the object is new, updates when a
    ''' tracked property changed, and otherwise sends nothing to the database.
    ''' </summary>
    Public Sub updateM_SENSEI(prmDB As clsDB)
        ' AddFlg takes priority. A new object whose properties were also changed is inserted once
        ' with all current values, never inserted and then updated.
        If Me.AddFlg = 1 Then
            ' 追加
            Me.InsertData(prmDB)

        ElseIf Me.ModFlg = 1 Then
            ' 更新
            Me.UpdateData(prmDB)
        End If

        ' The flags are cleared only after InsertData or UpdateData returns. If either throws, the
        ' exception leaves before this point and the flags keep their values, so a later call
        ' tries the same statement again. After success, the next call updates only if a setter
        ' raises ModFlg again.
        Me.AddFlg = 0
        Me.ModFlg = 0
        Me.DelFlg = 0
    End Sub
#End Region

#Region "M_SENSEI削除"
    ''' <summary>
    ''' Deletes the M_SENSEI row whose TeacherId equals this instance's TeacherId. It does not touch
    ''' the object's flags or any related tables.
    ''' </summary>
    Public Sub deleteM_SENSEI(prmDB As clsDB)
        Dim sb As New System.Text.StringBuilder

        With sb
            .AppendLine(" DELETE FROM")
            .AppendLine("    M_SENSEI")
            .AppendLine(" WHERE")
            ' "0 = 0" is always true. It lets every real condition be appended with a leading AND,
            ' a pattern repeated in each statement in this class.
            .AppendLine("    0 = 0")
            .AppendLine(" AND")
            ' The key passes through gfncNullCnvStr before being joined into the statement text.
            ' That is the same conversion InsertData uses for this column, so the WHERE clause
            ' matches the stored form.
            .AppendLine("    TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
        End With
        'Execute Update SQL
        Try
            ' The catch only rethrows with Throw, which keeps the original stack trace, so the
            ' caller sees the database exception unchanged.
            prmDB.Execute(sb.ToString, True)
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "M_SENSEI追加"
    ''' <summary>
    ''' Writes every column from the current property values in one INSERT, including values still
    ''' at their -1 or empty defaults. It does not check that TeacherId is set or unique.
    ''' </summary>
    Public Sub InsertData(prmDB As clsDB)
        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendLine(" INSERT INTO M_SENSEI ( ")
            sql.AppendLine("      TeacherId ")
            sql.AppendLine("     ,TeacherNm ")
            sql.AppendLine("     ,TeacherKbn ")
            sql.AppendLine("     ,Password ")
            sql.AppendLine("     ,SecretCd ")
            sql.AppendLine("     ,Answer ")
            sql.AppendLine("     ,BackupPass ")
            sql.AppendLine("     ,RestorePass ")
            sql.AppendLine("     ,DataDel ")
            sql.AppendLine("     ,TimeStamp ")
            sql.AppendLine("     ,ClassDataKbn ")
            sql.AppendLine("     ,PasswordSenka ")
            sql.AppendLine("     ,Syusseki ")
            sql.AppendLine("     ,Icon ")
            sql.AppendLine("     ,Tannin ")
            sql.AppendLine("     ,TanninTel ")
            sql.AppendLine("     ,Gako ")
            sql.AppendLine("     ,GakoTel ")
            sql.AppendLine("     ,ClassIdSbn ")
            sql.AppendLine("     ,JidoIdSbn ")
            sql.AppendLine("     ,LockFlg ")
            sql.AppendLine("     ,NGaki ")
            sql.AppendLine("     ,F1 ")
            sql.AppendLine("     ,T1 ")
            sql.AppendLine("     ,F2 ")
            sql.AppendLine("     ,T2 ")
            sql.AppendLine("     ,F3 ")
            sql.AppendLine("     ,T3 ")
            sql.AppendLine("     ,BackupDate ")
            sql.AppendLine("     ,Gakisei ")
            sql.AppendLine("     ,ZenkaiHozon ")
            sql.AppendLine("     ,SyuanMode ")
            sql.AppendLine("     ,NiniHanei ")
            sql.AppendLine("     ,NowNen ")
            sql.AppendLine("     ,NowClassId ")
            sql.AppendLine("     ,MimamoriDispCount ")
            sql.AppendLine("     ,Security ")
            sql.AppendLine("     ,OpenFlg ")
            sql.AppendLine("     ,ShowOnlyGroup ")
            sql.AppendLine("     ,GakoAdr ")
            sql.AppendLine("     ,KochoNm ")
            sql.AppendLine("     ,SotsugyoDate ")
            sql.AppendLine("     ,ShohonDate ")
            sql.AppendLine("     ,ShowKoumuID ")
            ' Values are appended in exactly the same order as the column list above. Adding or
            ' moving a column means editing both lists at the same position, or values land in the
            ' wrong columns.
            sql.AppendLine(" ) VALUES ( ")
            ' String properties go through gfncNullCnvStr, and Integer properties are first turned
            ' into text with ToString and then go through gfncNullCnvInt. Each value's SQL form
            ' comes from those two helpers.
            sql.AppendLine("      " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.TeacherNm))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.TeacherKbn.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.Password))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.SecretCd.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.Answer))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.BackupPass))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.RestorePass))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.DataDel.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.TimeStamp.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.ClassDataKbn.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.PasswordSenka))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Syusseki.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.Icon))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.Tannin))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.TanninTel))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.Gako))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.GakoTel))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.ClassIdSbn.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.JidoIdSbn.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.LockFlg.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.NGaki.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.F1.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.T1.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.F2.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.T2.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.F3.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.T3.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.BackupDate))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Gakisei.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.ZenkaiHozon.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.SyuanMode.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.NiniHanei.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.NowNen.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.NowClassId))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.MimamoriDispCount.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Security.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.OpenFlg.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.ShowOnlyGroup.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.GakoAdr))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.KochoNm))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.SotsugyoDate))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.ShohonDate))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.ShowKoumuID.ToString))
            sql.AppendLine(" ) ")
            ' GakiseiRead is not consulted here, so inserting a row never triggers the term-3
            ' cleanup that UpdateData performs.
            prmDB.Execute(sql.ToString, True)
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "M_SENSEI更新"
    ''' <summary>
    ''' Overwrites every column except TeacherId for the row keyed by TeacherId, not just the
    ''' columns that changed. It then runs a cleanup step when the term system has gone from three
    ''' terms to two.
    ''' </summary>
    Public Sub UpdateData(prmDB As clsDB)
        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendLine(" UPDATE M_SENSEI ")
            sql.AppendLine(" SET ")
            sql.AppendLine("      TeacherNm = " & clsUtil.gfncNullCnvStr(Me.TeacherNm))
            sql.AppendLine("     ,TeacherKbn = " & clsUtil.gfncNullCnvInt(Me.TeacherKbn.ToString))
            sql.AppendLine("     ,Password = " & clsUtil.gfncNullCnvStr(Me.Password))
            sql.AppendLine("     ,SecretCd = " & clsUtil.gfncNullCnvInt(Me.SecretCd.ToString))
            sql.AppendLine("     ,Answer = " & clsUtil.gfncNullCnvStr(Me.Answer))
            sql.AppendLine("     ,BackupPass = " & clsUtil.gfncNullCnvStr(Me.BackupPass))
            sql.AppendLine("     ,RestorePass = " & clsUtil.gfncNullCnvStr(Me.RestorePass))
            sql.AppendLine("     ,DataDel = " & clsUtil.gfncNullCnvInt(Me.DataDel.ToString))
            sql.AppendLine("     ,TimeStamp = " & clsUtil.gfncNullCnvInt(Me.TimeStamp.ToString))
            sql.AppendLine("     ,ClassDataKbn = " & clsUtil.gfncNullCnvInt(Me.ClassDataKbn.ToString))
            sql.AppendLine("     ,PasswordSenka = " & clsUtil.gfncNullCnvStr(Me.PasswordSenka))
            sql.AppendLine("     ,Syusseki = " & clsUtil.gfncNullCnvInt(Me.Syusseki.ToString))
            sql.AppendLine("     ,Icon = " & clsUtil.gfncNullCnvStr(Me.Icon))
            sql.AppendLine("     ,Tannin = " & clsUtil.gfncNullCnvStr(Me.Tannin))
            sql.AppendLine("     ,TanninTel = " & clsUtil.gfncNullCnvStr(Me.TanninTel))
            sql.AppendLine("     ,Gako = " & clsUtil.gfncNullCnvStr(Me.Gako))
            sql.AppendLine("     ,GakoTel = " & clsUtil.gfncNullCnvStr(Me.GakoTel))
            sql.AppendLine("     ,ClassIdSbn = " & clsUtil.gfncNullCnvInt(Me.ClassIdSbn.ToString))
            sql.AppendLine("     ,JidoIdSbn = " & clsUtil.gfncNullCnvInt(Me.JidoIdSbn.ToString))
            sql.AppendLine("     ,LockFlg = " & clsUtil.gfncNullCnvInt(Me.LockFlg.ToString))
            sql.AppendLine("     ,NGaki = " & clsUtil.gfncNullCnvInt(Me.NGaki.ToString))
            sql.AppendLine("     ,F1 = " & clsUtil.gfncNullCnvInt(Me.F1.ToString))
            sql.AppendLine("     ,T1 = " & clsUtil.gfncNullCnvInt(Me.T1.ToString))
            sql.AppendLine("     ,F2 = " & clsUtil.gfncNullCnvInt(Me.F2.ToString))
            sql.AppendLine("     ,T2 = " & clsUtil.gfncNullCnvInt(Me.T2.ToString))
            sql.AppendLine("     ,F3 = " & clsUtil.gfncNullCnvInt(Me.F3.ToString))
            sql.AppendLine("     ,T3 = " & clsUtil.gfncNullCnvInt(Me.T3.ToString))
            sql.AppendLine("     ,BackupDate = " & clsUtil.gfncNullCnvStr(Me.BackupDate))
            sql.AppendLine("     ,Gakisei = " & clsUtil.gfncNullCnvInt(Me.Gakisei.ToString))
            sql.AppendLine("     ,ZenkaiHozon = " & clsUtil.gfncNullCnvInt(Me.ZenkaiHozon.ToString))
            sql.AppendLine("     ,SyuanMode = " & clsUtil.gfncNullCnvInt(Me.SyuanMode.ToString))
            sql.AppendLine("     ,NiniHanei = " & clsUtil.gfncNullCnvInt(Me.NiniHanei.ToString))
            sql.AppendLine("     ,NowNen = " & clsUtil.gfncNullCnvInt(Me.NowNen.ToString))
            sql.AppendLine("     ,NowClassId = " & clsUtil.gfncNullCnvStr(Me.NowClassId))
            sql.AppendLine("     ,MimamoriDispCount = " & clsUtil.gfncNullCnvInt(Me.MimamoriDispCount.ToString))
            sql.AppendLine("     ,Security = " & clsUtil.gfncNullCnvInt(Me.Security.ToString))
            sql.AppendLine("     ,OpenFlg = " & clsUtil.gfncNullCnvInt(Me.OpenFlg.ToString))
            sql.AppendLine("     ,ShowOnlyGroup = " & clsUtil.gfncNullCnvInt(Me.ShowOnlyGroup.ToString))
            sql.AppendLine("     ,GakoAdr = " & clsUtil.gfncNullCnvStr(Me.GakoAdr))
            sql.AppendLine("     ,KochoNm = " & clsUtil.gfncNullCnvStr(Me.KochoNm))
            sql.AppendLine("     ,SotsugyoDate = " & clsUtil.gfncNullCnvStr(Me.SotsugyoDate))
            sql.AppendLine("     ,ShohonDate = " & clsUtil.gfncNullCnvStr(Me.ShohonDate))
            sql.AppendLine("     ,ShowKoumuID = " & clsUtil.gfncNullCnvInt(Me.ShowKoumuID.ToString))
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            ' If TeacherId was changed after loading, this WHERE clause targets the new ID. If no
            ' row has that ID, the UPDATE affects nothing and no error is raised here.
            sql.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            ' The main row is written first. The cleanup below runs only after this statement
            ' returns without an exception.
            prmDB.Execute(sql.ToString, True)

            ' ３学期制から２学期制に切り替えたときは３学期のデータを消す
            If clsUtil.gfncEmptyCnvInt(Me.GakiseiRead) = CS.InputCharTypeExtend.ToID(CS.clsCst.学期制._3学期制) AndAlso _
               (clsUtil.gfncEmptyCnvInt(Me.Gakisei) = CS.InputCharTypeExtend.ToID(CS.clsCst.学期制._2学期制) OrElse clsUtil.gfncEmptyCnvInt(Me.Gakisei) = CS.InputCharTypeExtend.ToID(CS.clsCst.学期制._1年中_2_平成)) Then

                ' 出欠
                sql = New System.Text.StringBuilder
                ' This block runs only when GakiseiRead holds the three-term ID and the new
                ' Gakisei is one of the two-term IDs. It removes this teacher's term-3 rows from
                ' M_SAIYO, because a two-term year has no third term for them to belong to.
                sql.AppendLine(" DELETE FROM M_SAIYO ")
                sql.AppendLine(" WHERE ")
                sql.AppendLine("     0 = 0 ")
                sql.AppendLine(" AND ")
                sql.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
                sql.AppendLine(" AND ")
                ' Only rows with Gaki = 3 are removed, so term 1 and 2 data survive the switch.
                ' Running the statement again finds nothing left to delete.
                sql.AppendLine("     Gaki = 3 ")
                prmDB.Execute(sql.ToString, False)

                ' 単元テンプレート
                sql = New System.Text.StringBuilder
                ' Template rows are not deleted. They are kept and moved out of term 3, so they
                ' can still be reassigned later.
                sql.AppendLine(" UPDATE M_TANGEN ")
                sql.AppendLine(" SET ")
                ' Term-3 rows get Gaki = 0 and HoryuFlg = 1. After this, no row for the teacher
                ' has Gaki = 3, so repeating the switch changes nothing further.
                sql.AppendLine("      Gaki = 0 ")
                sql.AppendLine("     ,HoryuFlg = 1 ")
                sql.AppendLine(" WHERE ")
                sql.AppendLine("     0 = 0 ")
                sql.AppendLine(" AND ")
                sql.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
                sql.AppendLine(" AND ")
                sql.AppendLine("     Gaki = 3 ")
                prmDB.Execute(sql.ToString, False)

            End If

        Catch ex As Exception
            ' A failure in any of the three statements is rethrown as is. This method does not
            ' undo statements that already succeeded.
            Throw
        End Try
    End Sub
#End Region

#End Region

#Region "ユーティリティ"
    ''' <summary>
    ''' Builds a new teacher ID from a "T" prefix, the current time and three random characters.
    ''' </summary>
    Public Shared Function SbnTeacherId() As String
        Try
            ' The result is 16 characters: "T" (1), the time as yyMMddHHmmss (12) and three
            ' characters from clsRandom.RandomGetChars (3). Two IDs made within the same second
            ' differ only in their random part.
            SbnTeacherId = "T" & DateTime.Now.ToString("yyMMddHHmmss") & clsRandom.RandomGetChars(3)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reports whether a teacher with exactly this name already exists within the group of kinds
    ''' that the given kind is checked against.
    ''' </summary>
    Public Shared Function ExistTeacherNm(prmDB As clsDB, prmTeacherNm As String, prmTeacherKbn As CS.clsCst.先生区分) As Boolean
        Dim dt As DataTable = Nothing

        Try
            Dim sb As New System.Text.StringBuilder

            sb.AppendLine(" SELECT ")
            sb.AppendLine("      TeacherId ")
            sb.AppendLine("     ,TeacherNm ")
            sb.AppendLine(" FROM ")
            sb.AppendLine("     M_SENSEI ")
            sb.AppendLine(" WHERE ")
            sb.AppendLine("     0 = 0 ")
            sb.AppendLine(" AND ")
            sb.AppendLine("     TeacherNm = " & clsUtil.gfncNullCnvStr(prmTeacherNm))
            ' Both general-teacher and manager kinds compare against TeacherKbn values 1, 2 and 4.
            ' The student kind compares against 3 and 4. Any other kind adds no condition, so the
            ' name is checked against every row. Value 4 appears in both lists, so a row of that
            ' kind blocks the name for both groups.
            Select Case prmTeacherKbn
                Case CS.clsCst.先生区分._一般教員, CS.clsCst.先生区分._管理職
                    sb.AppendLine(" AND ")
                    sb.AppendLine("     TeacherKbn IN (1,2,4) ")
                Case CS.clsCst.先生区分._生徒
                    sb.AppendLine(" AND ")
                    sb.AppendLine("     TeacherKbn IN (3,4) ")
            End Select
            ' Fill returns the matching rows. Only TeacherId and TeacherNm are selected, because
            ' only the name is examined below.
            dt = prmDB.Fill(sb.ToString)

            If dt.Rows.Count > 0 Then
                ' Only the first returned row is examined. A match from the database counts only
                ' if its TeacherNm is also equal to the argument under VB string comparison, so a
                ' row the database matched under a looser comparison can still give False.
                If prmTeacherNm = dt.Rows(0)("TeacherNm").ToString Then
                    Return True
                End If
            End If

            ' This is reached when no row matches or when the first row's name differs from the
            ' argument under VB comparison.
            Return False

        Catch ex As Exception
            Throw

        End Try
    End Function

#End Region


End Class
#End Region
