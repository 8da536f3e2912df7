''' <summary>
''' Keeps, for one teacher and grade, the collection objects a menu screen needs, and answers term,
''' holiday and validation questions over them. ProcNew, or the menu constructor, stores the
''' database, SY and TC, rebuilds TC.L_TC_YOTEI, and then creates only the lists the given menu
''' uses, so any list property may be Nothing on other menus. The term-period list drives GetGaki,
''' the holiday checks and the month map. The attendance-book methods call those to add, move or
''' reset daily rows in the caller's LIST_JD_SYUSSEKI_D. Other members build combo sources, check
''' point totals and category usage, and assemble guidance kanten names from print defaults.
''' </summary>
Public Class TCN
    ''' <summary>
    ''' Assigned by ProcNew. GakiList, SetClassRenNoCombo, SyosetsuYukoCheck, SyuuanGaki,
    ''' CheckCategorySetting's callers and GetKoumuSidoKanten read it, so it must be set before any
    ''' of them runs.
    ''' </summary>
    Public Property SY As ComSys.SY = Nothing
    ''' <summary>
    ''' Assigned by ProcNew, which also replaces its L_TC_YOTEI. Members here read its D_TC_INFO,
    ''' L_TC_CLASS, L_TC_YOTEI, mini-test lists and L_TC_PRINT_DEFAULT, so it must be set before
    ''' they are used.
    ''' </summary>
    Public Property TC As TC = Nothing

    ''' <summary>
    ''' Each backing field below stays Nothing until a constructor or a ProcNew branch creates it
    ''' for the chosen menu. A caller may only touch the lists its menu loads.
    ''' </summary>
    Private _L_TC_SAIYO As LIST_TC_SAIYO = Nothing
    Public ReadOnly Property L_TC_SAIYO As LIST_TC_SAIYO
        Get
            Return Me._L_TC_SAIYO
        End Get
    End Property
    ''' <summary>
    ''' Read by TangenYukoCheck, SyosetsuYukoCheck, SyosetsuSetCheck and PickupPrintTestKanten. In
    ''' ProcNew it is loaded in most of the branches that load L_TC_TANGEN.
    ''' </summary>
    Private _L_TC_SAIYOKANTEN As LIST_TC_SAIYOKANTEN = Nothing
    Public ReadOnly Property L_TC_SAIYOKANTEN As LIST_TC_SAIYOKANTEN
        Get
            Return Me._L_TC_SAIYOKANTEN
        End Get
    End Property
    ''' <summary>
    ''' The tangen list that ProcNew post-processes. Only branches that create it get the HoryuFlg
    ''' marking and the SetHyokaInfo calls.
    ''' </summary>
    Private _L_TC_TANGEN As LIST_TC_TANGEN = Nothing
    Public ReadOnly Property L_TC_TANGEN As LIST_TC_TANGEN
        Get
            Return Me._L_TC_TANGEN
        End Get
    End Property
    Private _L_TC_KANTEN As LIST_TC_KANTEN = Nothing
    Public ReadOnly Property L_TC_KANTEN As LIST_TC_KANTEN
        Get
            Return Me._L_TC_KANTEN
        End Get
    End Property
    Private _L_TC_KANTEN_ONLY As LIST_TC_KANTEN_ONLY = Nothing
    Public ReadOnly Property L_TC_KANTEN_ONLY As LIST_TC_KANTEN_ONLY
        Get
            Return Me._L_TC_KANTEN_ONLY
        End Get
    End Property
    ''' <summary>
    ''' Read by SyosetsuSetCheck when the tangen is self-made (prmJisakuFlg = 1).
    ''' </summary>
    Private _L_TC_TANGEN_SYO As LIST_TC_TANGEN_SYO = Nothing
    Public ReadOnly Property L_TC_TANGEN_SYO As LIST_TC_TANGEN_SYO
        Get
            Return Me._L_TC_TANGEN_SYO
        End Get
    End Property
    Private _L_TC_AYUMI_HYOKANEN As LIST_TC_AYUMI_HYOKANEN = Nothing
    Public ReadOnly Property L_TC_AYUMI_HYOKANEN As LIST_TC_AYUMI_HYOKANEN
        Get
            Return Me._L_TC_AYUMI_HYOKANEN
        End Get
    End Property
    Private _L_TC_HYOKA As LIST_TC_HYOKA = Nothing
    Public ReadOnly Property L_TC_HYOKA As LIST_TC_HYOKA
        Get
            Return Me._L_TC_HYOKA
        End Get
    End Property
    Private _L_TC_SIDO_CSV As LIST_TC_SIDO_CSV = Nothing
    Public ReadOnly Property L_TC_SIDO_CSV As LIST_TC_SIDO_CSV
        Get
            Return Me._L_TC_SIDO_CSV
        End Get
    End Property
    Private _L_TC_BUNREI As LIST_TC_BUNREI = Nothing
    Public ReadOnly Property L_TC_BUNREI As LIST_TC_BUNREI
        Get
            Return Me._L_TC_BUNREI
        End Get
    End Property
    Private _L_TC_SINDAN_BUNMATSU As LIST_TC_SINDAN_BUNMATSU = Nothing
    Public ReadOnly Property L_TC_SINDAN_BUNMATSU As LIST_TC_SINDAN_BUNMATSU
        Get
            Return Me._L_TC_SINDAN_BUNMATSU
        End Get
    End Property
    Private _L_TC_SINDAN_KAN As LIST_TC_SINDAN_KAN = Nothing
    Public ReadOnly Property L_TC_SINDAN_KAN As LIST_TC_SINDAN_KAN
        Get
            Return Me._L_TC_SINDAN_KAN
        End Get
    End Property
    Private _L_TC_TANGEN_HAI As LIST_TC_TANGEN_HAI = Nothing
    Public ReadOnly Property L_TC_TANGEN_HAI As LIST_TC_TANGEN_HAI
        Get
            Return Me._L_TC_TANGEN_HAI
        End Get
    End Property
    Private _L_TC_TANGEN_HYOKA As LIST_TC_TANGEN_HYOKA = Nothing
    Public ReadOnly Property L_TC_TANGEN_HYOKA As LIST_TC_TANGEN_HYOKA
        Get
            Return Me._L_TC_TANGEN_HYOKA
        End Get
    End Property
    ''' <summary>
    ''' Read by 校務支援通知表評定自動設定フラグ, which looks for rows with AutoFlg 1.
    ''' </summary>
    Private _L_TC_AYUMI_HYOTEI As LIST_TC_AYUMI_HYOTEI = Nothing
    Public ReadOnly Property L_TC_AYUMI_HYOTEI As LIST_TC_AYUMI_HYOTEI
        Get
            Return Me._L_TC_AYUMI_HYOTEI
        End Get
    End Property
    Private _L_TC_AYUMI_YOBI As LIST_TC_AYUMI_YOBI = Nothing
    Public ReadOnly Property L_TC_AYUMI_YOBI As LIST_TC_AYUMI_YOBI
        Get
            Return Me._L_TC_AYUMI_YOBI
        End Get
    End Property
    ''' <summary>
    ''' Read by 指導要録評定自動設定フラグ, which looks for rows with AutoFlg 1.
    ''' </summary>
    Private _L_TC_SIDO_HYOTEI As LIST_TC_SIDO_HYOTEI = Nothing
    Public ReadOnly Property L_TC_SIDO_HYOTEI As LIST_TC_SIDO_HYOTEI
        Get
            Return Me._L_TC_SIDO_HYOTEI
        End Get
    End Property
    Private _L_TC_FUKUNAME As LIST_TC_FUKUNAME = Nothing
    Public ReadOnly Property L_TC_FUKUNAME As LIST_TC_FUKUNAME
        Get
            Return Me._L_TC_FUKUNAME
        End Get
    End Property
    Private _L_TC_TANGEN_FUKU As LIST_TC_TANGEN_FUKU = Nothing
    Public ReadOnly Property L_TC_TANGEN_FUKU As LIST_TC_TANGEN_FUKU
        Get
            Return Me._L_TC_TANGEN_FUKU
        End Get
    End Property
    Private _L_TC_SENTAKU_TANGEN As LIST_TC_SENTAKU_TANGEN = Nothing
    Public ReadOnly Property L_TC_SENTAKU_TANGEN As LIST_TC_SENTAKU_TANGEN
        Get
            Return Me._L_TC_SENTAKU_TANGEN
        End Get
    End Property
    Private _L_TC_TANGEN_HOJO As LIST_TC_TANGEN_HOJO = Nothing
    Public ReadOnly Property L_TC_TANGEN_HOJO As LIST_TC_TANGEN_HOJO
        Get
            Return Me._L_TC_TANGEN_HOJO
        End Get
    End Property
    Private _L_TC_SYOSETSU_GAKUTORE As LIST_TC_SYOSETSU_GAKUTORE = Nothing
    Public ReadOnly Property L_TC_SYOSETSU_GAKUTORE As LIST_TC_SYOSETSU_GAKUTORE
        Get
            Return Me._L_TC_SYOSETSU_GAKUTORE
        End Get
    End Property
    ''' <summary>
    ''' ProcNew calls SetOmomiRitu on this list whenever it exists after the menu branch.
    ''' </summary>
    Private _L_TC_SAIYO_MINI As LIST_TC_SAIYO_MINI = Nothing
    Public ReadOnly Property L_TC_SAIYO_MINI As LIST_TC_SAIYO_MINI
        Get
            Return Me._L_TC_SAIYO_MINI
        End Get
    End Property
    Private _L_TC_GAKUSYU_YOSU_SAVE As LIST_TC_GAKUSYU_YOSU_SAVE = Nothing
    Public ReadOnly Property L_TC_GAKUSYU_YOSU_SAVE As LIST_TC_GAKUSYU_YOSU_SAVE
        Get
            Return Me._L_TC_GAKUSYU_YOSU_SAVE
        End Get
    End Property
    Private _L_TC_GAKUSYU_YOSU_KOUMU As LIST_TC_GAKUSYU_YOSU_KOUMU = Nothing
    Public ReadOnly Property L_TC_GAKUSYU_YOSU_KOUMU As LIST_TC_GAKUSYU_YOSU_KOUMU
        Get
            Return Me._L_TC_GAKUSYU_YOSU_KOUMU
        End Get
    End Property
    Private _L_TC_GAKUSYU_HYOTEI As LIST_TC_GAKUSYU_HYOTEI = Nothing
    Public ReadOnly Property L_TC_GAKUSYU_HYOTEI As LIST_TC_GAKUSYU_HYOTEI
        Get
            Return Me._L_TC_GAKUSYU_HYOTEI
        End Get
    End Property
    Private _L_TC_GAKUSYU_HYOTEI_KOUMU As LIST_TC_GAKUSYU_HYOTEI_KOUMU = Nothing
    Public ReadOnly Property L_TC_GAKUSYU_HYOTEI_KOUMU As LIST_TC_GAKUSYU_HYOTEI_KOUMU
        Get
            Return Me._L_TC_GAKUSYU_HYOTEI_KOUMU
        End Get
    End Property
    ''' <summary>
    ''' In the 得意な教科を_比較的さわやかな態度で発表する branch, this list is built empty and filled by SelectKomu or
    ''' LoadDefault, not by its loading constructor.
    ''' </summary>
    Private _L_TC_SEIKATSU_YOSU_SAVE As LIST_TC_SEIKATSU_YOSU_SAVE = Nothing
    ''' <summary>
    ''' Unlike most list properties here, this one has a setter, so outside code may swap the loaded
    ''' list.
    ''' </summary>
    Public Property L_TC_SEIKATSU_YOSU_SAVE As LIST_TC_SEIKATSU_YOSU_SAVE
        Get
            Return Me._L_TC_SEIKATSU_YOSU_SAVE
        End Get
        Set(value As LIST_TC_SEIKATSU_YOSU_SAVE)
            Me._L_TC_SEIKATSU_YOSU_SAVE = value
        End Set
    End Property
    Private _L_TC_TOKUGAKU_YOSU_SAVE As LIST_TC_TOKUGAKU_YOSU_SAVE = Nothing
    Public ReadOnly Property L_TC_TOKUGAKU_YOSU_SAVE As LIST_TC_TOKUGAKU_YOSU_SAVE
        Get
            Return Me._L_TC_TOKUGAKU_YOSU_SAVE
        End Get
    End Property
    ''' <summary>
    ''' This is a Public field as well as the source of a read-only property, so outside code can
    ''' replace the period list directly. GakiList, GetGaki, GetGakiEx, SetSyuketsuBoGakiMonthInfo,
    ''' StartMonth, EndMonth, SyuuanGaki and CopyFromZenko all read it and need it created.
    ''' </summary>
    Public _L_TC_PERIOD As LIST_TC_PERIOD = Nothing
    Public ReadOnly Property L_TC_PERIOD As LIST_TC_PERIOD
        Get
            Return Me._L_TC_PERIOD
        End Get
    End Property
    ''' <summary>
    ''' Filled only by LoadZenko, from rows stored under the key "ZENKO".
    ''' </summary>
    Public _Z_TC_PERIOD As LIST_TC_PERIOD = Nothing
    Public ReadOnly Property Z_TC_PERIOD As LIST_TC_PERIOD
        Get
            Return Me._Z_TC_PERIOD
        End Get
    End Property
    ''' <summary>
    ''' GetKyujitsuFlgEx reads it through Is期間外. CopyFromZenko clears and refills it.
    ''' </summary>
    Public _L_TC_PERIOD_WEEK As LIST_TC_PERIOD_WEEK = Nothing
    Public ReadOnly Property L_TC_PERIOD_WEEK As LIST_TC_PERIOD_WEEK
        Get
            Return Me._L_TC_PERIOD_WEEK
        End Get
    End Property
    Private _L_TC_DOTOKU_TANGEN As LIST_TC_DOTOKU_TANGEN = Nothing
    Public ReadOnly Property L_TC_DOTOKU_TANGEN As LIST_TC_DOTOKU_TANGEN
        Get
            Return Me._L_TC_DOTOKU_TANGEN
        End Get
    End Property
    Private _L_TC_DOTOKU_SAIYO As LIST_TC_DOTOKU_SAIYO = Nothing
    Public ReadOnly Property L_TC_DOTOKU_SAIYO As LIST_TC_DOTOKU_SAIYO
        Get
            Return Me._L_TC_DOTOKU_SAIYO
        End Get
    End Property
    ''' <summary>
    ''' Loaded only by the 年間指導計画入力 branch, keyed by the global G_TeacherId. The setter lets callers
    ''' replace it.
    ''' </summary>
    Private _L_TC_PLANS As LIST_TC_PLANS = Nothing
    Public Property L_TC_PLANS As LIST_TC_PLANS
        Get
            Return Me._L_TC_PLANS
        End Get
        Set(value As LIST_TC_PLANS)
            Me._L_TC_PLANS = value
        End Set
    End Property
    Private _L_TC_DOTOKU_KANTEN As LIST_TC_DOTOKU_KANTEN = Nothing
    Public ReadOnly Property L_TC_DOTOKU_KANTEN As LIST_TC_DOTOKU_KANTEN
        Get
            Return Me._L_TC_DOTOKU_KANTEN
        End Get
    End Property
    Private _L_TC_DOTOKU_KANTEN_NERAI As LIST_TC_DOTOKU_KANTEN_NERAI = Nothing
    Public ReadOnly Property L_TC_DOTOKU_KANTEN_NERAI As LIST_TC_DOTOKU_KANTEN_NERAI
        Get
            Return Me._L_TC_DOTOKU_KANTEN_NERAI
        End Get
    End Property
    Private _L_TC_DOTOKU_CHECKPOINT As LIST_TC_DOTOKU_CHECKPOINT = Nothing
    Public ReadOnly Property L_TC_DOTOKU_CHECKPOINT As LIST_TC_DOTOKU_CHECKPOINT
        Get
            Return Me._L_TC_DOTOKU_CHECKPOINT
        End Get
    End Property

    ''' <summary>
    ''' Auto-implemented properties with implicit _-prefixed backing fields; ProcNew and LoadZenko
    ''' assign those fields directly. Each L_ list holds this teacher's rows and its Z_ partner
    ''' holds the "ZENKO" rows. CleanupKyokashoTangen, SetDotoku and CheckCategorySetting iterate
    ''' the L_ lists, so these must be loaded first.
    ''' </summary>
    Public Property L_TC_KYOUKASHO_TANGEN As LIST_TC_KYOUKASHO_TANGEN = Nothing
    Public Property Z_TC_KYOUKASHO_TANGEN As LIST_TC_KYOUKASHO_TANGEN = Nothing

    Public Property L_TC_BUNRUI_KOMOKU As LIST_TC_BUNRUI_KOMOKU = Nothing
    Public Property Z_TC_BUNRUI_KOMOKU As LIST_TC_BUNRUI_KOMOKU = Nothing

    Public Property L_TC_KYOKASHO_BUNRUI_KOMOKU As LIST_TC_KYOKASHO_BUNRUI_KOMOKU = Nothing
    Public Property Z_TC_KYOKASHO_BUNRUI_KOMOKU As LIST_TC_KYOKASHO_BUNRUI_KOMOKU = Nothing

    Public Property L_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU As LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU = Nothing
    Public Property Z_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU As LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU = Nothing

    ''' <summary>
    ''' Recomputed on every read and never cached here. SetSyuketsuBoGakiMonthInfo stores its own
    ''' snapshot in _GakiList. L_TC_PERIOD must not be Nothing, because its LIST is read first.
    ''' </summary>
    Public ReadOnly Property GakiList As List(Of Integer)
        Get
            '学期リストの作成
            Dim ResultList As New List(Of Integer)
            ' With no period rows, the term numbers come from SY's term table for TC's Gakisei.
            ' Only entries with a non-empty NmGaki are kept, so unnamed terms drop out.
            If L_TC_PERIOD.LIST.Count = 0 Then
                For Each SY_GAKI As ComSys.SY_GAKI In SY.L_SY_GAKI.FindList(TC.D_TC_INFO.Gakisei)
                    If String.IsNullOrEmpty(SY_GAKI.NmGaki) = False Then
                        ResultList.Add(SY_GAKI.Gaki)
                    End If
                Next
            Else
                ' With period rows present, terms 1 and 2 are listed. Term 3 is added only when
                ' the first row's Gakisei is 1. For example, Gakisei 0 gives [1, 2] and Gakisei 1
                ' gives [1, 2, 3].
                ResultList.Add(1)
                ResultList.Add(2)
                If Me._L_TC_PERIOD.LIST(0).Gakisei = 1 Then
                    ResultList.Add(3)
                End If
            End If

            Return ResultList
        End Get
    End Property

    ''' <summary>
    ''' _GakiList is a snapshot taken by SetSyuketsuBoGakiMonthInfo and drives its loop.
    ''' _MonthDictionary is the term-to-months map built in the same call.
    ''' </summary>
    Private _GakiList As List(Of Integer) = Nothing
    Private _MonthDictionary As Dictionary(Of Integer, List(Of Integer)) = Nothing
    ''' <summary>
    ''' Key: 学期(1～3)
    ''' Value: 月のListのDictionary
    ''' </summary>
    Public ReadOnly Property MonthDictionary As Dictionary(Of Integer, List(Of Integer))
        Get
            ' Built lazily on first read. Later changes to the period list are not reflected until
            ' SetSyuketsuBoGakiMonthInfo runs again, which HanneiGakkiToTcInfo does on each call.
            If Me._MonthDictionary Is Nothing Then
                Me.SetSyuketsuBoGakiMonthInfo()
            End If
            Return Me._MonthDictionary
        End Get
    End Property

    ''' <summary>
    ''' Assigned only in ProcNew. LoadZenko and every ProcNew branch use it, so LoadZenko called on
    ''' an instance made by another constructor passes Nothing to the list constructors.
    ''' </summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    Private _TeacherId As String = String.Empty
    Private _Nen As Integer = -1
    Private _HoryuFlag As Boolean = False

#Region "コンストラクタ"

    ''' <summary>
    ''' Leaves SY, TC, _DB and every list unset. Members that read them need ProcNew or property
    ''' assignment first.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' Loads a fixed set of fourteen lists whatever the menu. prmSY and prmTC are not stored and
    ''' _DB is not assigned. None of ProcNew's post-processing runs: no HoryuFlg marking, no
    ''' SetHyokaInfo and no SetOmomiRitu.
    ''' </summary>
    Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmSY As ComSys.SY, ByVal prmTC As TC, ByVal prmTeacherId As String, ByVal prmNen As Integer)

        _L_TC_SAIYO = New LIST_TC_SAIYO(prmDB, prmTeacherId, prmNen)
        _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(prmDB, prmTeacherId, prmNen)
        ' LIST_TC_SAIYO_MINI and, further down, LIST_TC_TANGEN_HOJO are handed Me while the lists
        ' created after them in this constructor are still Nothing.
        _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(prmDB, Me, prmTeacherId, prmNen)
        _L_TC_HYOKA = New LIST_TC_HYOKA(prmDB, prmTeacherId, prmNen)
        _L_TC_SINDAN_BUNMATSU = New LIST_TC_SINDAN_BUNMATSU(prmDB, prmTeacherId, prmNen)
        _L_TC_SINDAN_KAN = New LIST_TC_SINDAN_KAN(prmDB, prmTeacherId, prmNen)
        ' True is passed as the last argument here. ProcNew passes True only in the 単元修正 and
        ' 振り返り_補助作成 branches.
        _L_TC_TANGEN = New LIST_TC_TANGEN(prmDB, prmTeacherId, prmNen, True)
        _L_TC_KANTEN = New LIST_TC_KANTEN(prmDB, prmTeacherId, prmNen)
        _L_TC_FUKUNAME = New LIST_TC_FUKUNAME(prmDB, prmTeacherId, prmNen)
        _L_TC_TANGEN_FUKU = New LIST_TC_TANGEN_FUKU(prmDB, prmTeacherId, prmNen)
        _L_TC_TANGEN_HOJO = New LIST_TC_TANGEN_HOJO(prmDB, Me, prmTeacherId, prmNen)
        _L_TC_TANGEN_SYO = New LIST_TC_TANGEN_SYO(prmDB, prmTeacherId, prmNen)
        _L_TC_AYUMI_HYOTEI = New LIST_TC_AYUMI_HYOTEI(prmDB, prmTeacherId, prmNen)
        _L_TC_SIDO_HYOTEI = New LIST_TC_SIDO_HYOTEI(prmDB, prmTeacherId, prmNen)
    End Sub

    ''' <summary>
    ''' Constructor for menu screens. All work happens in ProcNew. The bare Throw rethrows the same
    ''' exception with its original stack trace.
    ''' </summary>
    Sub New(ByVal prmMenuNo As ComShare.CS.clsCst.メニューNO, ByVal prmDB As ComLib.DB.clsDB, ByVal prmSY As ComSys.SY, ByVal prmTC As TC, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmHoryuGetFlg As Boolean, ByVal prmDefault As Boolean)
        Try
            ProcNew(prmMenuNo, prmDB, prmSY, prmTC, prmTeacherId, prmNen, prmHoryuGetFlg, prmDefault)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region '########################################################################################

#Region "ProcNew"

    ''' <summary>
    ''' Later steps depend on the order here. The database, SY and TC are stored first, the schedule
    ''' list is rebuilt, the menu branch loads its lists, and then tangen rows are flagged and
    ''' evaluation info is derived. It may be called again on the same instance; lists that the new
    ''' menu does not reload keep their earlier contents.
    ''' </summary>
    Public Sub ProcNew(ByVal prmMenuNo As ComShare.CS.clsCst.メニューNO, ByVal prmDB As ComLib.DB.clsDB, ByVal prmSY As ComSys.SY, ByVal prmTC As TC, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmHoryuGetFlg As Boolean, ByVal prmDefault As Boolean)
        Try

            '生データからの値の設定
            '単元情報取得時、留め置き単元を取得するためには必要
            _DB = prmDB
            ' Stored before the menu branch because LIST_TC_GAKUSYU_HYOTEI and
            ' LIST_TC_GAKUSYU_HYOTEI_KOUMU receive Me.SY and Me.TC.
            Me.SY = prmSY
            Me.TC = prmTC

            ' The global teacher kind is switched to TC's own TeacherKbn only for the 全校 test
            ' below, and the caller's value is put back right after.
            Dim KbnRemake As Integer = ComShare.GL.clsGlobal.G_TeacherKbn
            ComShare.GL.clsGlobal.G_TeacherKbn = Me.TC.D_TC_INFO.TeacherKbn

            ' A 全校 teacher's schedule is loaded from rows stored under "ZENKO"; any other
            ' teacher's is loaded under prmTeacherId. GetKyujitsuFlg and GetKyujitsuFlgEx read
            ' this list.
            If ComShare.GL.clsGlobal.G_TeacherKbn.ToString = ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.全校) Then
                Me.TC.L_TC_YOTEI = New LIST_TC_YOTEI(prmDB, "ZENKO")
            Else
                Me.TC.L_TC_YOTEI = New LIST_TC_YOTEI(prmDB, prmTeacherId)
            End If

            ' Because the global is restored before the menu branches, the 年間指導計画入力 branch tests
            ' the caller's G_TeacherKbn and not TC's.
            ComShare.GL.clsGlobal.G_TeacherKbn = KbnRemake

            ' Each Case creates only the lists its screen reads. VB Select Case does not fall
            ' through, and any list not created here keeps its current value.
            Select Case prmMenuNo

                ' The tangen, kanten and adoption lists load together in almost every branch, so
                ' the post-processing after the Select runs for these menus.
                Case ComShare.CS.clsCst.メニューNO.単元配置

                    ' False is passed as the last argument of LIST_TC_TANGEN here, as in most
                    ' branches.
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_SYO = New LIST_TC_TANGEN_SYO(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_HOJO = New LIST_TC_TANGEN_HOJO(_DB, Me, prmTeacherId, prmNen)    '***** 16/12/08 追加

                ' One branch serves both 学期区分 and 達成度.
                Case ComShare.CS.clsCst.メニューNO.学期区分 _
                     , ComShare.CS.clsCst.メニューNO.達成度
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_HOJO = New LIST_TC_TANGEN_HOJO(_DB, Me, prmTeacherId, prmNen)    '***** 16/12/08 追加

                Case ComShare.CS.clsCst.メニューNO.ミニテスト学期区分
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    ' Mini-test adoption is added for this menu, so SetOmomiRitu also runs after
                    ' the Select.
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)       '***** 17/01/18 追加
                    _L_TC_TANGEN_HOJO = New LIST_TC_TANGEN_HOJO(_DB, Me, prmTeacherId, prmNen)    '***** 16/12/08 追加

                ' Only the 所見 import list is loaded. On a fresh instance L_TC_TANGEN stays
                ' Nothing, so the flagging and SetHyokaInfo steps are skipped.
                Case ComShare.CS.clsCst.メニューNO.通知表_所見取込
                    '***** 17/05/12 追加 Start
                    _L_TC_SYOSETSU_GAKUTORE = New LIST_TC_SYOSETSU_GAKUTORE(_DB, prmTeacherId, prmNen)
                    '***** 17/05/12 追加 End

                Case ComShare.CS.clsCst.メニューNO.無学年_文章を作る
                    '***** 16/12/08 追加 Start
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                    _L_TC_TANGEN_HOJO = New LIST_TC_TANGEN_HOJO(_DB, Me, prmTeacherId, prmNen)    '***** 16/12/08 追加
                    '*****

                Case ComShare.CS.clsCst.メニューNO.無学年_福留補助単元作成
                    '*** 2016/08/12 Start
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                    _L_TC_FUKUNAME = New LIST_TC_FUKUNAME(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_FUKU = New LIST_TC_TANGEN_FUKU(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_HOJO = New LIST_TC_TANGEN_HOJO(_DB, Me, prmTeacherId, prmNen)    '***** 16/12/08 追加
                    '*** 2016/08/12 End

                Case ComShare.CS.clsCst.メニューNO.無学年_用語の把握
                    '***** 16/12/08 追加 Start
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                    _L_TC_TANGEN_HOJO = New LIST_TC_TANGEN_HOJO(_DB, Me, prmTeacherId, prmNen)    '***** 16/12/08 追加

                ' Loads no mini or helper lists, so only the tangen/kanten post-processing
                ' applies.
                Case ComShare.CS.clsCst.メニューNO.無学年_思考過程を書く
                    '***** 16/12/08 追加 Start 
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    '***** 16/12/08 追加 End

                Case ComShare.CS.clsCst.メニューNO.振り返り_補助
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_SYO = New LIST_TC_TANGEN_SYO(_DB, prmTeacherId, prmNen)

                Case ComShare.CS.clsCst.メニューNO.テスト時の文章を入力
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                    _L_TC_TANGEN_HOJO = New LIST_TC_TANGEN_HOJO(_DB, Me, prmTeacherId, prmNen)    '***** 16/12/08 追加

                Case ComShare.CS.clsCst.メニューNO.単元達成に必要なこと
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                Case ComShare.CS.clsCst.メニューNO.次単元事前診断解答記号
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)

                ' Period menus load only the period and week lists. GakiList, GetGaki and the
                ' holiday checks then work, while the tangen post-processing is skipped.
                Case ComShare.CS.clsCst.メニューNO.クラス学習
                    _L_TC_PERIOD = New LIST_TC_PERIOD(_DB, prmTeacherId)
                    _L_TC_PERIOD_WEEK = New LIST_TC_PERIOD_WEEK(_DB, prmTeacherId, True)

                Case ComShare.CS.clsCst.メニューNO.時間割
                    _L_TC_PERIOD = New LIST_TC_PERIOD(_DB, prmTeacherId)
                    _L_TC_PERIOD_WEEK = New LIST_TC_PERIOD_WEEK(_DB, prmTeacherId, True)

                ' 観点マスタ and 単元マスタ have empty bodies and load nothing; only 単元修正 reaches the
                ' statements below.
                Case ComShare.CS.clsCst.メニューNO.観点マスタ
                Case ComShare.CS.clsCst.メニューNO.単元マスタ
                Case ComShare.CS.clsCst.メニューNO.単元修正                 '***** 32単元修正
                    ' One of the two branches that pass True to LIST_TC_TANGEN. This branch also
                    ' loads the diagnosis and mini lists next to the tangen set.
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, True)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_SYO = New LIST_TC_TANGEN_SYO(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_HOJO = New LIST_TC_TANGEN_HOJO(_DB, Me, prmTeacherId, prmNen)
                    _L_TC_SINDAN_KAN = New LIST_TC_SINDAN_KAN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                Case ComShare.CS.clsCst.メニューNO.単元裏
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_SYO = New LIST_TC_TANGEN_SYO(_DB, prmTeacherId, prmNen)
                ' Loads the widest diagnosis set: the mini adoption list, diagnosis kanten,
                ' diagnosis closing lines, selectable tangen and helper tangen.
                Case ComShare.CS.clsCst.メニューNO.診断登録
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                    _L_TC_SINDAN_KAN = New LIST_TC_SINDAN_KAN(_DB, prmTeacherId, prmNen)
                    _L_TC_SINDAN_BUNMATSU = New LIST_TC_SINDAN_BUNMATSU(_DB, prmTeacherId, prmNen)
                    _L_TC_SENTAKU_TANGEN = New LIST_TC_SENTAKU_TANGEN(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_HOJO = New LIST_TC_TANGEN_HOJO(_DB, Me, prmTeacherId, prmNen)
                Case ComShare.CS.clsCst.メニューNO.選択単元作成
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                    _L_TC_SINDAN_BUNMATSU = New LIST_TC_SINDAN_BUNMATSU(_DB, prmTeacherId, prmNen)
                    _L_TC_SENTAKU_TANGEN = New LIST_TC_SENTAKU_TANGEN(_DB, prmTeacherId, prmNen)
                Case ComShare.CS.clsCst.メニューNO.単元問題作成
                    '***** 17/01/18 追加 Start
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                Case ComShare.CS.clsCst.メニューNO.単元問題評価入力
                    '***** 17/01/18 追加 Start
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                    _L_TC_HYOKA = New LIST_TC_HYOKA(_DB, prmTeacherId, prmNen)
                Case ComShare.CS.clsCst.メニューNO.診断文章抽出
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                Case ComShare.CS.clsCst.メニューNO.診断文章入力
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)

                ' Widest branch: evaluation, 評定, yearly-record and period lists together. The
                ' period lists make GakiList and GetGaki usable on this screen.
                Case ComShare.CS.clsCst.メニューNO.学習評定入力
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                    _L_TC_AYUMI_HYOKANEN = New LIST_TC_AYUMI_HYOKANEN(_DB, prmTeacherId, prmNen)
                    _L_TC_AYUMI_HYOTEI = New LIST_TC_AYUMI_HYOTEI(_DB, prmTeacherId, prmNen)
                    _L_TC_AYUMI_YOBI = New LIST_TC_AYUMI_YOBI(_DB, prmTeacherId, prmNen)
                    ' True is passed as the last argument, as in the other two branches that build
                    ' this list.
                    _L_TC_GAKUSYU_YOSU_KOUMU = New LIST_TC_GAKUSYU_YOSU_KOUMU(_DB, prmTeacherId, prmNen, True)  '*** 2017/04/18
                    ' Both 評定 lists receive Me.SY and Me.TC, which were set at the top of this
                    ' method.
                    _L_TC_GAKUSYU_HYOTEI = New LIST_TC_GAKUSYU_HYOTEI(_DB, prmTeacherId, prmNen, Me.SY, Me.TC)
                    _L_TC_SIDO_HYOTEI = New LIST_TC_SIDO_HYOTEI(_DB, prmTeacherId, prmNen)
                    _L_TC_GAKUSYU_HYOTEI_KOUMU = New LIST_TC_GAKUSYU_HYOTEI_KOUMU(_DB, prmTeacherId, prmNen, Me.SY, Me.TC)
                    _L_TC_GAKUSYU_YOSU_SAVE = New LIST_TC_GAKUSYU_YOSU_SAVE(_DB, prmTeacherId, prmNen)
                    _L_TC_SEIKATSU_YOSU_SAVE = New LIST_TC_SEIKATSU_YOSU_SAVE(_DB, prmTeacherId, prmNen)
                    _L_TC_TOKUGAKU_YOSU_SAVE = New LIST_TC_TOKUGAKU_YOSU_SAVE(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_HYOKA = New LIST_TC_TANGEN_HYOKA(_DB, prmTeacherId, prmNen)
                    _L_TC_PERIOD = New LIST_TC_PERIOD(_DB, prmTeacherId)
                    _L_TC_PERIOD_WEEK = New LIST_TC_PERIOD_WEEK(_DB, prmTeacherId, True)

                Case ComShare.CS.clsCst.メニューNO.観点評定入力
                    _L_TC_GAKUSYU_HYOTEI = New LIST_TC_GAKUSYU_HYOTEI(_DB, prmTeacherId, prmNen, Me.SY, Me.TC)
                    _L_TC_GAKUSYU_YOSU_SAVE = New LIST_TC_GAKUSYU_YOSU_SAVE(_DB, prmTeacherId, prmNen)
                    _L_TC_SEIKATSU_YOSU_SAVE = New LIST_TC_SEIKATSU_YOSU_SAVE(_DB, prmTeacherId, prmNen)
                    _L_TC_TOKUGAKU_YOSU_SAVE = New LIST_TC_TOKUGAKU_YOSU_SAVE(_DB, prmTeacherId, prmNen)
                    ' Built from prmDB rather than _DB; both refer to the same object, since _DB
                    ' was just assigned from prmDB.
                    _L_TC_AYUMI_HYOTEI = New LIST_TC_AYUMI_HYOTEI(prmDB, prmTeacherId, prmNen)

                Case ComShare.CS.clsCst.メニューNO.指導に生かす_指導要録
                    _L_TC_TOKUGAKU_YOSU_SAVE = New LIST_TC_TOKUGAKU_YOSU_SAVE(_DB, prmTeacherId, prmNen)
                    _L_TC_SIDO_CSV = New LIST_TC_SIDO_CSV(_DB, prmTeacherId, prmNen)
                    _L_TC_SIDO_HYOTEI = New LIST_TC_SIDO_HYOTEI(_DB, prmTeacherId, prmNen)
                Case ComShare.CS.clsCst.メニューNO.通知表_構成
                    _L_TC_TOKUGAKU_YOSU_SAVE = New LIST_TC_TOKUGAKU_YOSU_SAVE(_DB, prmTeacherId, prmNen)

                Case ComShare.CS.clsCst.メニューNO.通知表_観点評価とつぶやき
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                    _L_TC_AYUMI_HYOKANEN = New LIST_TC_AYUMI_HYOKANEN(_DB, prmTeacherId, prmNen)
                    _L_TC_AYUMI_HYOTEI = New LIST_TC_AYUMI_HYOTEI(_DB, prmTeacherId, prmNen)
                    _L_TC_SIDO_HYOTEI = New LIST_TC_SIDO_HYOTEI(_DB, prmTeacherId, prmNen)
                Case ComShare.CS.clsCst.メニューNO.年間指導計画入力
                    _L_TC_PERIOD = New LIST_TC_PERIOD(_DB, prmTeacherId)
                    _L_TC_PERIOD_WEEK = New LIST_TC_PERIOD_WEEK(_DB, prmTeacherId, True)
                    ' Plans are keyed by the global G_TeacherId, not prmTeacherId. LIST_TC_SAIYO
                    ' gets -1 for its grade argument and LIST_TC_DOTOKU_TANGEN gets 0.
                    _L_TC_PLANS = New LIST_TC_PLANS(_DB, ComShare.GL.clsGlobal.G_TeacherId, True)   '*** 2017/04/21 追加
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, -1)
                    _L_TC_DOTOKU_TANGEN = New LIST_TC_DOTOKU_TANGEN(_DB, prmTeacherId, 0)

                    ' When the caller's global teacher kind is 教師, the three textbook lists are
                    ' narrowed by the global G_ClassId; otherwise String.Empty is passed as the
                    ' class.
                    If ComShare.GL.clsGlobal.G_TeacherKbn.ToString = ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.教師) Then
                        _L_TC_KYOUKASHO_TANGEN = New LIST_TC_KYOUKASHO_TANGEN(_DB, prmTeacherId, ComShare.GL.clsGlobal.G_ClassId)
                        _L_TC_KYOKASHO_BUNRUI_KOMOKU = New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(_DB, prmTeacherId, ComShare.GL.clsGlobal.G_ClassId)
                        _L_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU = New LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU(_DB, prmTeacherId, ComShare.GL.clsGlobal.G_ClassId)
                    Else
                        _L_TC_KYOUKASHO_TANGEN = New LIST_TC_KYOUKASHO_TANGEN(_DB, prmTeacherId, String.Empty)
                        _L_TC_KYOKASHO_BUNRUI_KOMOKU = New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(_DB, prmTeacherId, String.Empty)
                        _L_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU = New LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU(_DB, prmTeacherId, String.Empty)
                    End If

                    _L_TC_BUNRUI_KOMOKU = New LIST_TC_BUNRUI_KOMOKU(_DB, prmTeacherId)
                    ' After the teacher's own lists, LoadZenko fills the Z_ lists from the "ZENKO"
                    ' rows, so this screen holds both sets at once.
                    Me.LoadZenko()


                Case ComShare.CS.clsCst.メニューNO.授業計画情報入力
                    _L_TC_PERIOD = New LIST_TC_PERIOD(_DB, prmTeacherId)
                    _L_TC_PERIOD_WEEK = New LIST_TC_PERIOD_WEEK(_DB, prmTeacherId, True)

                    '*** 2017/04/28 部分交付のステータス済のみの場合、先生区分によっては電子教科書データがない為、バグの対応を行ったが、処理は追加が必要と判断した
                    Dim _TeacherKbn As Integer = Me.TC.D_TC_INFO.TeacherKbn

                    If _TeacherKbn.ToString = ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.教師) Then
                        _L_TC_KYOUKASHO_TANGEN = New LIST_TC_KYOUKASHO_TANGEN(_DB, prmTeacherId, ComShare.GL.clsGlobal.G_ClassId)
                        _L_TC_KYOKASHO_BUNRUI_KOMOKU = New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(_DB, prmTeacherId, ComShare.GL.clsGlobal.G_ClassId)
                        _L_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU = New LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU(_DB, prmTeacherId, ComShare.GL.clsGlobal.G_ClassId)

                    Else
                        _L_TC_KYOUKASHO_TANGEN = New LIST_TC_KYOUKASHO_TANGEN(_DB, prmTeacherId, String.Empty)
                        _L_TC_KYOKASHO_BUNRUI_KOMOKU = New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(_DB, prmTeacherId, String.Empty)
                        _L_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU = New LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU(_DB, prmTeacherId, String.Empty)
                    End If


                    _L_TC_BUNRUI_KOMOKU = New LIST_TC_BUNRUI_KOMOKU(_DB, prmTeacherId)

                ' ClassBase menus work only on rows stored under "ZENKO", with no class filter.
                Case ComShare.CS.clsCst.メニューNO.ClassBase_時間割
                    _L_TC_PERIOD = New LIST_TC_PERIOD(_DB, "ZENKO")
                    _L_TC_PERIOD_WEEK = New LIST_TC_PERIOD_WEEK(_DB, "ZENKO", True)

                    _L_TC_KYOUKASHO_TANGEN = New LIST_TC_KYOUKASHO_TANGEN(_DB, "ZENKO", String.Empty)
                    _L_TC_KYOKASHO_BUNRUI_KOMOKU = New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(_DB, "ZENKO", String.Empty)
                    _L_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU = New LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU(_DB, "ZENKO", String.Empty)

                    _L_TC_BUNRUI_KOMOKU = New LIST_TC_BUNRUI_KOMOKU(_DB, "ZENKO")
                    ' If no category rows exist under "ZENKO", DefaultSetting(prmSY) fills the
                    ' list instead of leaving it empty. Nothing here writes those defaults to the
                    ' database.
                    If _L_TC_BUNRUI_KOMOKU.Count = 0 Then
                        _L_TC_BUNRUI_KOMOKU.DefaultSetting(prmSY)
                    End If

                Case ComShare.CS.clsCst.メニューNO.ClassBase_授業計画情報入力
                    _L_TC_PERIOD = New LIST_TC_PERIOD(_DB, "ZENKO")
                    _L_TC_PERIOD_WEEK = New LIST_TC_PERIOD_WEEK(_DB, "ZENKO", True)

                    _L_TC_KYOUKASHO_TANGEN = New LIST_TC_KYOUKASHO_TANGEN(_DB, "ZENKO", String.Empty)
                    _L_TC_BUNRUI_KOMOKU = New LIST_TC_BUNRUI_KOMOKU(_DB, "ZENKO")
                    If _L_TC_BUNRUI_KOMOKU.Count = 0 Then
                        _L_TC_BUNRUI_KOMOKU.DefaultSetting(prmSY)
                    End If
                    _L_TC_KYOKASHO_BUNRUI_KOMOKU = New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(_DB, "ZENKO", String.Empty)
                    _L_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU = New LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU(_DB, "ZENKO", String.Empty)

                ' Both moral-education menus load the same five lists, with 0 as the last argument
                ' wherever the constructor takes one.
                Case ComShare.CS.clsCst.メニューNO.道徳_年間指導計画,
                     ComShare.CS.clsCst.メニューNO.道徳_道徳性 '道徳性
                    _L_TC_DOTOKU_TANGEN = New LIST_TC_DOTOKU_TANGEN(_DB, prmTeacherId, 0)
                    _L_TC_DOTOKU_SAIYO = New LIST_TC_DOTOKU_SAIYO(_DB, prmTeacherId, prmNen, 0)
                    _L_TC_DOTOKU_KANTEN = New LIST_TC_DOTOKU_KANTEN(_DB, prmTeacherId, 0)
                    _L_TC_DOTOKU_KANTEN_NERAI = New LIST_TC_DOTOKU_KANTEN_NERAI(_DB, prmTeacherId, 0)
                    _L_TC_DOTOKU_CHECKPOINT = New LIST_TC_DOTOKU_CHECKPOINT(_DB, prmTeacherId)
                Case ComShare.CS.clsCst.メニューNO.学級独自_修正 '*** 2016/10/30 Moved
                    _L_TC_PERIOD = New LIST_TC_PERIOD(_DB, prmTeacherId)

                Case ComShare.CS.clsCst.メニューNO.旧指導要録学力の記録
                    _L_TC_GAKUSYU_YOSU_KOUMU = New LIST_TC_GAKUSYU_YOSU_KOUMU(_DB, prmTeacherId, prmNen, True)

                ' If no yearly-record rows exist, defaults are inserted inside a transaction and
                ' the list is then reloaded, so the screen starts with rows.
                Case ComShare.CS.clsCst.メニューNO.得意な教科を_比較的さわやかな態度で発表する
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)

                    _L_TC_GAKUSYU_YOSU_KOUMU = New LIST_TC_GAKUSYU_YOSU_KOUMU(_DB, prmTeacherId, prmNen, True)
                    If _L_TC_GAKUSYU_YOSU_KOUMU.LIST.Count = 0 Then
                        _DB.BeginTransaction()
                        ' The defaults are written under the global G_TeacherId, while the load
                        ' before and after uses prmTeacherId.
                        L_TC_GAKUSYU_YOSU_KOUMU.InsertDefaultData(ComShare.GL.clsGlobal.G_TeacherId, prmNen, -1, -1, True, False)
                        _DB.Commit()
                        ' Reloaded after Commit, so the list holds the rows just inserted and not
                        ' the empty result.
                        _L_TC_GAKUSYU_YOSU_KOUMU = New LIST_TC_GAKUSYU_YOSU_KOUMU(_DB, prmTeacherId, prmNen, True)
                    End If

                    ' Built with the parameterless constructor and filled by SelectKomu.
                    ' LoadDefault runs only when SelectKomu finds nothing.
                    _L_TC_SEIKATSU_YOSU_SAVE = New LIST_TC_SEIKATSU_YOSU_SAVE()
                    Me._L_TC_SEIKATSU_YOSU_SAVE.SelectKomu(_DB, prmTeacherId, prmNen)
                    If Me._L_TC_SEIKATSU_YOSU_SAVE.LIST.Count = 0 Then
                        _L_TC_SEIKATSU_YOSU_SAVE.LoadDefault(_DB, prmNen, -1, prmTeacherId)
                    End If

                    _L_TC_AYUMI_HYOTEI = New LIST_TC_AYUMI_HYOTEI(_DB, prmTeacherId, prmNen)
                    _L_TC_SIDO_HYOTEI = New LIST_TC_SIDO_HYOTEI(_DB, prmTeacherId, prmNen)
                    _L_TC_GAKUSYU_HYOTEI_KOUMU = New LIST_TC_GAKUSYU_HYOTEI_KOUMU(_DB, prmTeacherId, prmNen, Me.SY, Me.TC)
                    _L_TC_AYUMI_HYOKANEN = New LIST_TC_AYUMI_HYOKANEN(_DB, prmTeacherId, prmNen)

                Case ComShare.CS.clsCst.メニューNO.学期評価_補助所見作成
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)

                Case ComShare.CS.clsCst.メニューNO.次単元事前診断入力
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                    _L_TC_SINDAN_KAN = New LIST_TC_SINDAN_KAN(_DB, prmTeacherId, prmNen)
                    _L_TC_SENTAKU_TANGEN = New LIST_TC_SENTAKU_TANGEN(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_HOJO = New LIST_TC_TANGEN_HOJO(_DB, Me, prmTeacherId, prmNen)

                Case ComShare.CS.clsCst.メニューNO.次単元事前診断入力_補助決定
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)

                Case ComShare.CS.clsCst.メニューNO.最重点観点

                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)

                    _L_TC_SAIYO_MINI = New LIST_TC_SAIYO_MINI(_DB, Me, prmTeacherId, prmNen)
                    _L_TC_SENTAKU_TANGEN = New LIST_TC_SENTAKU_TANGEN(_DB, prmTeacherId, prmNen)

                Case ComShare.CS.clsCst.メニューNO.狙い設定
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, False)
                    _L_TC_KANTEN = New LIST_TC_KANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_DOTOKU_TANGEN = New LIST_TC_DOTOKU_TANGEN(_DB, prmTeacherId, 0)

                ' Passes True to LIST_TC_TANGEN, like 単元修正, and adds the helper tangen list.
                Case ComShare.CS.clsCst.メニューNO.振り返り_補助作成
                    _L_TC_TANGEN = New LIST_TC_TANGEN(_DB, prmTeacherId, prmNen, True)
                    _L_TC_SAIYO = New LIST_TC_SAIYO(_DB, prmTeacherId, prmNen)
                    _L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(_DB, prmTeacherId, prmNen)
                    _L_TC_TANGEN_HOJO = New LIST_TC_TANGEN_HOJO(_DB, Me, prmTeacherId, prmNen)
            End Select

            ' Runs for whichever branch created L_TC_TANGEN. Each tangen's term is checked against
            ' SY's term table for TC's Gakisei. A tangen whose lookup comes back with Gaki -1 gets
            ' HoryuFlg 1 and ModFlg 0.
            If _L_TC_TANGEN IsNot Nothing Then
                For Each TC_TANGEN As TC_TANGEN In _L_TC_TANGEN.FindList(-1)
                    '期情報をチェックする時は、実際に取得している期を使う
                    Dim SY_GAKI As ComSys.SY_GAKI = prmSY.L_SY_GAKI.FindData(prmTC.D_TC_INFO.Gakisei, TC_TANGEN.Gaki)
                    If SY_GAKI.Gaki = -1 Then
                        TC_TANGEN.HoryuFlg = 1
                        TC_TANGEN.ModFlg = 0
                    End If
                Next
            End If

            ' Both SetHyokaInfo calls need the tangen and the kanten lists. The kanten list's call
            ' runs before the tangen list's, and both receive Me, so they see every list this
            ' branch loaded.
            If _L_TC_TANGEN IsNot Nothing AndAlso _L_TC_KANTEN IsNot Nothing Then _L_TC_KANTEN.SetHyokaInfo(Me)
            If _L_TC_TANGEN IsNot Nothing AndAlso _L_TC_KANTEN IsNot Nothing Then _L_TC_TANGEN.SetHyokaInfo(Me)
            ' Runs whenever the mini adoption list exists, even when no tangen list was loaded.
            If _L_TC_SAIYO_MINI IsNot Nothing Then _L_TC_SAIYO_MINI.SetOmomiRitu()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the Z_ lists from the rows stored under "ZENKO", with no class filter, using _DB. It
    ''' must therefore follow ProcNew. The week list has no Z_ partner and is not loaded here.
    ''' </summary>
    Public Sub LoadZenko()
        _Z_TC_PERIOD = New LIST_TC_PERIOD(_DB, "ZENKO")

        _Z_TC_KYOUKASHO_TANGEN = New LIST_TC_KYOUKASHO_TANGEN(_DB, "ZENKO", String.Empty)
        _Z_TC_BUNRUI_KOMOKU = New LIST_TC_BUNRUI_KOMOKU(_DB, "ZENKO")
        _Z_TC_KYOKASHO_BUNRUI_KOMOKU = New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(_DB, "ZENKO", String.Empty)
        _Z_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU = New LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU(_DB, "ZENKO", String.Empty)
    End Sub

#End Region '########################################################################################
    'Group = 通知表機能共通

    Public Sub SetTangenCombo(ByRef cmbObj As ComControl.ComClassicComboBox, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer)
        ' Fills a combo with the tangen of one term and subject: code as value, name as display
        ' text. An empty FindList result gives an empty combo, not an error.
        Try
            '単元コンボ作成
            Dim td As New DataTable
            ' Both columns are String, so the combo's value is the tangen code as text.
            td.Columns.Add("TangenCd", System.Type.GetType("System.String"))
            td.Columns.Add("TangenNm", System.Type.GetType("System.String"))
            Dim dr As DataRow
            For Each objTangen As TC_TANGEN In L_TC_TANGEN.FindList(prmGaki, prmSubjectCd)
                dr = td.NewRow
                dr("TangenCd") = objTangen.TangenCd
                dr("TangenNm") = objTangen.TangenNm
                td.Rows.Add(dr)
            Next
            ' CreateList binds the table before ValueMember and DisplayMember are set, in the same
            ' order as the other combo builders here.
            cmbObj.CreateList(td)
            cmbObj.ValueMember = "TangenCd"
            cmbObj.DisplayMember = "TangenNm"
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub SetTangenComboSyo(ByRef cmbObj As ComControl.ComClassicComboBox, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer)
        ' Same as SetTangenCombo, but tangen of the 振り返り and 生活補助単元 kinds are left out, so only
        ' ordinary tangen appear.
        Try
            '単元コンボ作成
            Dim td As New DataTable
            td.Columns.Add("TangenCd", System.Type.GetType("System.String"))
            td.Columns.Add("TangenNm", System.Type.GetType("System.String"))
            Dim dr As DataRow
            For Each objTangen As TC_TANGEN In L_TC_TANGEN.FindList(prmGaki, prmSubjectCd)
                ' 振り返り is compared through its ID string, while 生活補助単元 is compared as an enum
                ' value. A tangen must be neither to be listed.
                If objTangen.TangenKbn.ToString <> ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.単元区分.振り返り) AndAlso objTangen.TangenKbn <> ComShare.CS.clsCst.単元区分.生活補助単元 Then
                    dr = td.NewRow
                    dr("TangenCd") = objTangen.TangenCd
                    dr("TangenNm") = objTangen.TangenNm
                    td.Rows.Add(dr)
                End If
            Next
            cmbObj.CreateList(td)
            cmbObj.ValueMember = "TangenCd"
            cmbObj.DisplayMember = "TangenNm"
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub SetClassRenNoCombo(ByRef cmbObj As ComControl.ComClassicComboBox)
        ' Lists the selected-subject classes of the current global subject. A row appears for each
        ' SY class entry that matches at least one of this teacher's non-deleted 選択科目クラス classes
        ' of the global grade.
        Try
            Dim dt As New DataTable
            dt.Columns.Add("ClassRenNo", System.Type.GetType("System.String"))
            dt.Columns.Add("ClassRenNm", System.Type.GetType("System.String"))
            Dim dr As DataRow
            ' The outer loop walks SY's class entries. The inner loop filters TC's classes by the
            ' global teacher kind, the 選択科目クラス kind and the global grade.
            For Each SY_CLASS_SENKA As ComSys.SY_CLASS_SENKA In SY.L_SY_CLASS_SENKA.FindList(2)
                For Each objTcClass As TC_CLASS In Me.TC.L_TC_CLASS.FindList(ComShare.GL.clsGlobal.G_TeacherKbn, ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.クラス区分.選択科目クラス), ComShare.GL.clsGlobal.G_Nen)
                    If SY_CLASS_SENKA.ClassRenNo = objTcClass.ClassNo AndAlso ComShare.GL.clsGlobal.G_SubjectCd = objTcClass.SubjectCd AndAlso objTcClass.DelFlg <> 1 Then
                        dr = dt.NewRow
                        dr("ClassRenNo") = SY_CLASS_SENKA.ClassRenNo
                        dr("ClassRenNm") = objTcClass.Kumi
                        dt.Rows.Add(dr)
                        ' Exit For stops the inner loop after the first match, so each SY class
                        ' entry adds at most one row, with its Kumi as the display name.
                        Exit For
                    End If
                Next
            Next
            cmbObj.CreateList(dt)
            cmbObj.ValueMember = "ClassRenNo"
            cmbObj.DisplayMember = "ClassRenNm"
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' True only if every tangen of the term and subject has at least one kanten row. It checks all
    ''' tangen without stopping early, and gives True when there are none.
    ''' </summary>
    Public Function TangenYukoCheck(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As Boolean
        Dim result As Boolean = True
        For Each T As TC_TANGEN In L_TC_TANGEN.FindList(prmGaki, prmSubjectCd)
            If TangenYukoCheck(prmGaki, prmSubjectCd, T.TangenCd) = False Then
                result = False
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' A tangen counts as valid when L_TC_KANTEN holds at least one row for its term, subject and
    ''' code.
    ''' </summary>
    Public Function TangenYukoCheck(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As Boolean
        Return 0 < L_TC_KANTEN.FindList(prmGaki, prmSubjectCd, prmTangenCd).Count
    End Function

    ''' <summary>
    ''' False as soon as any test kanten of the subject has two or more kanten rows for this tangen.
    ''' With no test kanten, or at most one row each, the result is True.
    ''' </summary>
    Public Function SyosetsuYukoCheck(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As Boolean
        For Each SY_KANTEN As ComSys.SY_KANTEN In SY.L_SY_KANTEN.FindTestKanten(prmSubjectCd)
            If L_TC_KANTEN.FindList(prmGaki, prmSubjectCd, prmTangenCd, SY_KANTEN.KantenCd).Count >= 2 Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Checks that, for each kanten of the tangen, the item points add up to that kanten's Haiten.
    ''' It returns False at the first mismatch and True when all match or the tangen has no kanten.
    ''' </summary>
    Public Function SyosetsuSetCheck(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmJisakuFlg As Integer, ByVal prmL_FX_SYOSETSUMON As ComTangen.LIST_FX_SYOSETSUMON) As Boolean
        If prmJisakuFlg <> 1 Then
            ' For tangen not self-made (prmJisakuFlg other than 1), the items come from
            ' prmL_FX_SYOSETSUMON, filtered by the global G_Nendo and the tangen code.
            For Each TC_KANTEN As TC_KANTEN In L_TC_KANTEN.FindList(prmGaki, prmSubjectCd, prmTangenCd)
                Dim Kantensou As Integer = 0
                For Each FX_SYOSETSUMON As ComTangen.FX_SYOSETSUMON In prmL_FX_SYOSETSUMON.FindList(ComShare.GL.clsGlobal.G_Nendo, prmTangenCd)
                    If TC_KANTEN.KantenCd = FX_SYOSETSUMON.KantenCd Then
                        Kantensou += ComShare.clsUtil.gfncZeroCnvInt(FX_SYOSETSUMON.Haiten)
                    End If
                Next
                ' Example: kanten Haiten 30 with items of 10 and 20 sums to 30 and passes. Items
                ' of 10 and 15 sum to 25 and return False.
                If Kantensou <> TC_KANTEN.Haiten Then
                    Return False
                End If
            Next
        Else
            ' Self-made tangen take their items from L_TC_TANGEN_SYO for the same term, subject
            ' and tangen.
            For Each TC_KANTEN As TC_KANTEN In L_TC_KANTEN.FindList(prmGaki, prmSubjectCd, prmTangenCd)
                ' For 国語, the C_知技知技 kanten is skipped, so its Haiten is not compared with any
                ' item total.
                If prmSubjectCd.ToString = ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.国語) AndAlso
                   TC_KANTEN.KantenCd = ComShare.CS.clsCst.C_知技知技 Then
                    Continue For
                End If

                Dim Kantensou As Integer = 0
                For Each TC_TANGEN_SYO As TC_TANGEN_SYO In L_TC_TANGEN_SYO.FindList(prmGaki, prmSubjectCd, prmTangenCd)
                    If TC_KANTEN.KantenCd = TC_TANGEN_SYO.KantenCd Then
                        Kantensou += ComShare.clsUtil.gfncZeroCnvInt(TC_TANGEN_SYO.Haiten)
                    End If
                Next
                If Kantensou <> TC_KANTEN.Haiten Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the distinct kanten keys used by a term's test tangen and its mini tests, in
    ''' ascending order. prmType sets the key: the P part only, the C part only, or the full
    ''' KantenCd.
    ''' </summary>
    Public Function PickupPrintTestKanten(ByVal prmGaki As Integer, ByVal prmMiniKbn As Integer, ByVal prmSubjectCd As Integer, ByVal prmType As ComShare.CS.clsCst.Enum集計単位) As List(Of Integer)
        Dim TenData As New Generic.SortedList(Of Integer, Integer)
        ' The locals shadow the L_TC_TANGEN and L_TC_KANTEN properties, which is why the
        ' right-hand sides use Me. to reach the properties.
        Dim L_TC_TANGEN As List(Of TC_TANGEN) = Me.L_TC_TANGEN.PickupTangen(Me, prmGaki, prmSubjectCd)
        Dim L_TC_KANTEN As List(Of TC_KANTEN) = Me.L_TC_KANTEN.PickupKanten(L_TC_TANGEN)
        For Each objKanten As TC_KANTEN In L_TC_KANTEN
            Select Case prmType
                Case ComShare.CS.clsCst.Enum集計単位.Pkanten                'Pに寄せて集計する場合
                    ' In Pkanten mode the key is GetKanten(PKantenCd, 0), so kanten that share a P
                    ' code and differ in C collapse into one entry. The ContainsKey check keeps
                    ' SortedList.Add from throwing on the repeat.
                    If TenData.ContainsKey(ComShare.clsUtil.GetKanten(objKanten.PKantenCd, 0)) = False Then
                        TenData.Add(ComShare.clsUtil.GetKanten(objKanten.PKantenCd, 0), ComShare.clsUtil.GetKanten(objKanten.PKantenCd, 0))
                    End If
                Case ComShare.CS.clsCst.Enum集計単位.Ckanten                'Cに寄せて集計する場合
                    If TenData.ContainsKey(ComShare.clsUtil.GetKanten(0, objKanten.CKantenCd)) = False Then
                        TenData.Add(ComShare.clsUtil.GetKanten(0, objKanten.CKantenCd), ComShare.clsUtil.GetKanten(0, objKanten.CKantenCd))
                    End If
                Case Else                                                   'P+C単位で集計する場合
                    If TenData.ContainsKey(objKanten.KantenCd) = False Then
                        TenData.Add(objKanten.KantenCd, objKanten.KantenCd)
                    End If
            End Select
        Next
        ' Mini-test tangen are filtered by the global G_Nen, the term, prmMiniKbn and the subject.
        ' Their kanten are keyed the same way, so both sources merge into one set.
        For Each TangenMini As TC_TANGEN_MINI In Me.TC.L_TC_TANGEN_MINI.FindList(ComShare.GL.clsGlobal.G_Nen, prmGaki, prmMiniKbn, prmSubjectCd)
            For Each KantenMini As TC_KANTEN_MINI In Me.TC.L_TC_KANTEN_MINI.FindList(prmMiniKbn, TangenMini.TangenCd)
                Select Case prmType
                    Case ComShare.CS.clsCst.Enum集計単位.Pkanten                'Pに寄せて集計する場合
                        If TenData.ContainsKey(ComShare.clsUtil.GetKanten(KantenMini.PKantenCd, 0)) = False Then
                            TenData.Add(ComShare.clsUtil.GetKanten(KantenMini.PKantenCd, 0), ComShare.clsUtil.GetKanten(KantenMini.PKantenCd, 0))
                        End If
                    Case ComShare.CS.clsCst.Enum集計単位.Ckanten                'Cに寄せて集計する場合
                        If TenData.ContainsKey(ComShare.clsUtil.GetKanten(0, KantenMini.CKantenCd)) = False Then
                            TenData.Add(ComShare.clsUtil.GetKanten(0, KantenMini.CKantenCd), ComShare.clsUtil.GetKanten(0, KantenMini.CKantenCd))
                        End If
                    Case Else                                                   'P+C単位で集計する場合
                        If TenData.ContainsKey(KantenMini.KantenCd) = False Then
                            TenData.Add(KantenMini.KantenCd, KantenMini.KantenCd)
                        End If
                End Select
            Next
        Next
        ' Keys are copied out of the SortedList, so the returned list is ascending. For example,
        ' kanten 21, 11 and 21 give [11, 21].
        Dim Kanten As New List(Of Integer)
        For Each Key As Integer In TenData.Keys
            Kanten.Add(Key)
        Next
        Return Kanten
    End Function

    ''' <summary>
    ''' Decides whether a date is a holiday for attendance. Dates outside every term are holidays,
    ''' weekends are holidays unless the schedule says 0, and weekdays are holidays only if the
    ''' schedule says 1. YMD may be any form CDate accepts.
    ''' </summary>
    Public Function GetKyujitsuFlg(ByVal YMD As String) As Boolean
        Dim KyuFlg As Integer
        Dim GetFlg As Boolean = False
        Dim KeyKyuFlg As String = String.Empty
        ' The schedule is looked up by the yyyyMMdd form of YMD. An empty TeacherId on the result
        ' is treated as no entry, which leaves KeyKyuFlg as an empty string.
        Dim Yotei As TC_YOTEI = Me.TC.L_TC_YOTEI.FindData(CDate(YMD).ToString("yyyyMMdd"))
        If String.IsNullOrEmpty(Yotei.TeacherId) = False Then
            KyuFlg = Yotei.KyujitsuFlg
            KeyKyuFlg = KyuFlg.ToString
        End If
        ' GetGaki returns -1 for dates in no term and for two-term break dates, and those count as
        ' holidays.
        If Me.GetGaki(YMD) = -1 Then
            GetFlg = True
        Else
            ' The weekend test compares the abbreviated day name under the current culture with 土
            ' and 日.
            If CDate(YMD).ToString("ddd") = "土" OrElse CDate(YMD).ToString("ddd") = "日" Then
                ' On a weekend with no schedule entry, KeyKyuFlg is empty and therefore not "0",
                ' so the day is a holiday. An entry with KyujitsuFlg 0 makes it a school day.
                If KeyKyuFlg <> "0" Then
                    GetFlg = True
                End If
            Else
                ' On weekdays only an explicit KyujitsuFlg of 1 makes a holiday; no entry or any
                ' other flag leaves a school day.
                If KeyKyuFlg = "1" Then
                    GetFlg = True
                End If
            End If
        End If
        Return GetFlg
    End Function

    ''' <summary>
    ''' Holiday test over the week-period list. Unlike GetKyujitsuFlg, dates for which Is期間外 is True
    ''' return False here. YMD must already be yyyyMMdd, since it is used as the schedule key and
    ''' parsed with that format.
    ''' </summary>
    Public Function GetKyujitsuFlgEx(ByVal YMD As String) As Boolean
        Dim GetFlg As Boolean = False
        If L_TC_PERIOD_WEEK.Is期間外(YMD) = False Then
            Dim Yotei As TC_YOTEI = Me.TC.L_TC_YOTEI.FindData(YMD)
            ' With no schedule entry, only Saturday and Sunday (by DayOfWeek, not by name) are
            ' holidays.
            If String.IsNullOrEmpty(Yotei.TeacherId) = True Then
                Dim D As Date = ComShare.clsUtil.StringToDate(YMD, "yyyyMMdd")
                If D.DayOfWeek = DayOfWeek.Saturday OrElse D.DayOfWeek = DayOfWeek.Sunday Then
                    GetFlg = True
                End If
            Else
                ' With an entry, its KyujitsuFlg alone decides, so a weekend entry with a flag
                ' other than 1 counts as a school day.
                If Yotei.KyujitsuFlg = 1 Then
                    GetFlg = True
                End If
            End If
        End If
        Return GetFlg
    End Function

    ''' <summary>
    ''' Maps a date in any CDate form to term 1 to 3, or -1. It needs L_TC_PERIOD loaded with a row
    ''' that FindData can return.
    ''' </summary>
    Public Function GetGaki(ByVal YMD As String) As Integer
        Dim Gaki As Integer = -1
        Dim TcPeriod As TC_PERIOD = _L_TC_PERIOD.FindData
        ' Normalised to yyyyMMdd so the plain string comparisons below order dates correctly; the
        ' fixed width makes text order match date order.
        Dim YmdString As String = CDate(YMD).ToString("yyyyMMdd")
        ' Only Gakisei 1 (three terms) and 0 (two terms) are handled. Any other value returns -1.
        Select Case TcPeriod.Gakisei
            Case 1
                ' Bounds are inclusive and terms are tried in order 1, 2, 3, so a date inside two
                ' overlapping ranges takes the lower term.
                If TcPeriod.Period1F <= YmdString AndAlso YmdString <= TcPeriod.Period1T Then
                    Gaki = 1
                Else
                    If TcPeriod.Period2F <= YmdString AndAlso YmdString <= TcPeriod.Period2T Then
                        Gaki = 2
                    Else
                        If TcPeriod.Period3F <= YmdString AndAlso YmdString <= TcPeriod.Period3T Then
                            Gaki = 3
                        End If
                    End If
                End If
            ' In the two-term case only Period1 and Period2 are terms. Period3 and Period4 serve
            ' as the break ranges checked next.
            Case 0
                If TcPeriod.Period1F <= YmdString AndAlso YmdString <= TcPeriod.Period1T Then
                    Gaki = 1
                Else
                    If TcPeriod.Period2F <= YmdString AndAlso YmdString <= TcPeriod.Period2T Then
                        Gaki = 2
                    End If
                End If
                ' A break date overrides the term found. For example, with Period1 running April
                ' to September and Period3 covering August, any August date returns -1.
                If GetSummerWinterFlg(TcPeriod, YmdString) Then
                    Gaki = -1
                End If
        End Select
        Return Gaki
    End Function


    ''' <summary>
    ''' Same logic as GetGaki, but YMD must already be yyyyMMdd, because it is compared without
    ''' conversion.
    ''' </summary>
    Public Function GetGakiEx(ByVal YMD As String) As Integer
        Dim Gaki As Integer = -1
        Dim TcPeriod As TC_PERIOD = _L_TC_PERIOD.FindData
        Select Case TcPeriod.Gakisei
            Case 1
                If TcPeriod.Period1F <= YMD AndAlso YMD <= TcPeriod.Period1T Then
                    Gaki = 1
                Else
                    If TcPeriod.Period2F <= YMD AndAlso YMD <= TcPeriod.Period2T Then
                        Gaki = 2
                    Else
                        If TcPeriod.Period3F <= YMD AndAlso YMD <= TcPeriod.Period3T Then
                            Gaki = 3
                        End If
                    End If
                End If
            Case 0
                If TcPeriod.Period1F <= YMD AndAlso YMD <= TcPeriod.Period1T Then
                    Gaki = 1
                Else
                    If TcPeriod.Period2F <= YMD AndAlso YMD <= TcPeriod.Period2T Then
                        Gaki = 2
                    End If
                End If

                If GetSummerWinterFlg(TcPeriod, YMD) Then
                    Gaki = -1
                End If
        End Select
        Return Gaki
    End Function

    ''' <summary>
    ''' 出欠簿登録時、登録対象となる学期・月を決める
    ''' </summary>
    Public Sub SetSyuketsuBoGakiMonthInfo()
        ' Rebuilds both the term snapshot and the month map from the current period row, replacing
        ' the earlier dictionary. Callers such as MonthDictionary and HanneiGakkiToTcInfo get
        ' fresh values after the period list changes.
        _GakiList = GakiList

        _MonthDictionary = New Dictionary(Of Integer, List(Of Integer))

        Dim TcPeriod As TC_PERIOD = _L_TC_PERIOD.FindData
        ' Terms missing from _GakiList get no dictionary key, so MonthDictionary(3) throws
        ' KeyNotFoundException for a two-term setup.
        For Gaki As Integer = 1 To 3
            '学期の開始日・終了日を求めます
            If Me._GakiList.Contains(Gaki) Then
                Dim StartDate As Date = Nothing
                Dim EndDate As Date = Nothing
                Dim PeriodFString As String = String.Empty
                Dim PeriodTString As String = String.Empty

                Select Case Gaki
                    Case 1
                        PeriodFString = TcPeriod.Period1F
                        PeriodTString = TcPeriod.Period1T
                    Case 2
                        PeriodFString = TcPeriod.Period2F
                        PeriodTString = TcPeriod.Period2T
                    Case 3
                        ' Term 3 reads Period3 only under Gakisei 1. In the two-term case Period3
                        ' is a break range, so its strings stay empty here.
                        If TcPeriod.Gakisei = 1 Then
                            PeriodFString = TcPeriod.Period3F
                            PeriodTString = TcPeriod.Period3T
                        End If
                End Select

                Dim ThisGakiMonthList As New List(Of Integer)
                ' A term with a missing start or end still gets a key, with an empty month list.
                If String.IsNullOrEmpty(PeriodFString) = False AndAlso String.IsNullOrEmpty(PeriodTString) = False Then
                    ' Period strings must be 8-character yyyyMMdd; they are cut into yyyy/MM/dd
                    ' for CDate.
                    StartDate = CDate(PeriodFString.Substring(0, 4) & "/" & PeriodFString.Substring(4, 2) & "/" & PeriodFString.Substring(6, 2))
                    EndDate = CDate(PeriodTString.Substring(0, 4) & "/" & PeriodTString.Substring(4, 2) & "/" & PeriodTString.Substring(6, 2))
                    Dim GakkiDate As Date = StartDate
                    ' Walks every day from start to end inclusive. Each month is recorded the
                    ' first time a non-break day falls in it, so the list is in date order. For
                    ' example, a term from September to March gives [9, 10, 11, 12, 1, 2, 3].
                    While EndDate >= GakkiDate
                        '夏、冬の対象外に備える
                        If GetSummerWinterFlg(TcPeriod, GakkiDate.ToString("yyyyMMdd")) = False Then
                            If ThisGakiMonthList.Contains(GakkiDate.Month) = False Then
                                ThisGakiMonthList.Add(GakkiDate.Month)
                            End If
                        End If
                        GakkiDate = GakkiDate.AddDays(1)
                    End While
                End If

                ' The dictionary is new on each call, so Add never meets a duplicate key.
                _MonthDictionary.Add(Gaki, ThisGakiMonthList)
            End If
        Next
    End Sub

    '夏期冬期対象となるかを判断する
    Private Function GetSummerWinterFlg(ByVal TC_PERIOD As TC_PERIOD, ByVal YmdString As String) As Boolean
        ' True only in the two-term case, when the date lies inside Period3 or Period4 inclusive.
        ' A range whose start or end is empty is ignored.
        Dim GetFlg As Boolean = False
        If TC_PERIOD.Gakisei = 0 Then
            Dim KeyKikan3F As String = TC_PERIOD.Period3F
            Dim KeyKikan3T As String = TC_PERIOD.Period3T
            Dim KeyKikan4F As String = TC_PERIOD.Period4F
            Dim KeyKikan4T As String = TC_PERIOD.Period4T
            Dim KeyRequiredFlg As Boolean = False
            If String.IsNullOrEmpty(KeyKikan3F) = False AndAlso String.IsNullOrEmpty(KeyKikan3T) = False Then
                If KeyKikan3F <= YmdString AndAlso YmdString <= KeyKikan3T Then
                    GetFlg = True
                End If
            End If
            If String.IsNullOrEmpty(KeyKikan4F) = False AndAlso String.IsNullOrEmpty(KeyKikan4T) = False Then
                If KeyKikan4F <= YmdString AndAlso YmdString <= KeyKikan4T Then
                    GetFlg = True
                End If
            End If
        End If
        Return GetFlg
    End Function

    ''' <summary>
    ''' Brings saved daily attendance rows in line with the current term dates. Rows whose date is
    ''' in no term are marked deleted, rows filed under the wrong term are moved, and missing days
    ''' are added for every student of prmClassId. Changes go through SetData on prmL_JD_SYUSSEKI_D,
    ''' and no database write happens here.
    ''' </summary>
    Public Sub HanneiGakkiToSyussekiBo(ByVal prmClassId As String _
                                     , ByVal prmL_JD_BASE As ComClass.LIST_JD_BASE _
                                     , ByVal prmL_JD_INFO As ComClass.LIST_JD_INFO _
                                     , ByVal prmL_JD_SYUSSEKI_D As ComClass.LIST_JD_SYUSSEKI_D _
                                     , ByVal prmL_JD_SYUSSEKI_M As ComClass.LIST_JD_SYUSSEKI_M _
                                     , ByVal prmL_JD_SYUSSEKI_S As ComClass.LIST_JD_SYUSSEKI_S)
        ' Month is a school-year index: 1 to 9 map to April to December of G_Nendo, and 10 to 12
        ' map to January to March of G_Nendo + 1.
        For Month As Integer = 1 To 12

            Dim KeyMsFD As String = String.Empty
            Select Case Month
                Case 1 To 9
                    ' For example, Month 1 gives "G_Nendo/04" and Month 10 gives "(G_Nendo+1)/01".
                    ' The same mapping is used for each row's Month below.
                    KeyMsFD = ComShare.GL.clsGlobal.G_Nendo.ToString & "/" & (Month + 3).ToString.PadLeft(2, "0"c)
                Case 10 To 12
                    KeyMsFD = (ComShare.GL.clsGlobal.G_Nendo + 1).ToString & "/" & (Month - 9).ToString.PadLeft(2, "0"c)
            End Select

            If String.IsNullOrEmpty(KeyMsFD) = False Then
                '出欠簿の月の情報から、その月の年月日にて出欠簿にデータをセットする

                Dim KeyTaishouTsuki As Integer = CInt(KeyMsFD.Substring(5, 2))
                ' The first day of the next month minus one day gives the month's last day. For
                ' Month 1 this runs from April 1 to May 1 and back to April 30, so the day loop
                ' runs 30 times.
                Dim MsFD As Date = CDate(KeyMsFD & "/01")
                Dim MsFDPM1 As Date = MsFD.AddMonths(1)
                Dim MsTD As Date = CDate(MsFDPM1.ToString("yyyy/MM") & "/01")
                Dim MsED As Date = MsTD.AddDays(-1)

                If prmL_JD_SYUSSEKI_D.FindList(String.Empty, -1, Month).Count > 0 Then
                    '出欠簿にデータが保存された月の場合に限り実行する

                    '指定クラス(設定されていなければ担任クラス)の在籍者を対象に処理を行う
                    For Each JD_BASE As ComClass.JD_BASE In prmL_JD_BASE.FindList(prmClassId)
                        ' First pass over the saved rows of each student for this month. It
                        ' re-derives the term of each row's own date and compares it with the term
                        ' stored on the row.
                        For Each JD_SYUSSEKI_D As ComClass.JD_SYUSSEKI_D In prmL_JD_SYUSSEKI_D.FindList(JD_BASE.JidoId, -1, Month)


                            '対象の日付に紐付く期を求める
                            Dim KeyMDFD As String = String.Empty
                            ' The row's Month uses the same school-year index, and its Day is
                            ' padded to form a yyyy/MM/dd string for GetGaki.
                            Select Case JD_SYUSSEKI_D.Month
                                Case 1 To 9
                                    KeyMDFD = ComShare.GL.clsGlobal.G_Nendo.ToString & "/" & (JD_SYUSSEKI_D.Month + 3).ToString.PadLeft(2, "0"c) & "/" & JD_SYUSSEKI_D.Day.ToString.PadLeft(2, "0"c)
                                Case 10 To 12
                                    KeyMDFD = (ComShare.GL.clsGlobal.G_Nendo + 1).ToString & "/" & (JD_SYUSSEKI_D.Month - 9).ToString.PadLeft(2, "0"c) & "/" & JD_SYUSSEKI_D.Day.ToString.PadLeft(2, "0"c)
                            End Select

                            If String.IsNullOrEmpty(KeyMDFD) = False Then
                                Dim Gaki As Integer = GetGaki(KeyMDFD)

                                ' A date that now falls in no term, or in a two-term break, has
                                ' its row marked DelFlg 1 through SetData.
                                If Gaki = -1 Then

                                    '期が取得できない場合は該当データを全て削除する
                                    JD_SYUSSEKI_D.DelFlg = 1
                                    prmL_JD_SYUSSEKI_D.SetData(JD_SYUSSEKI_D)

                                Else

                                    '現在、指定されている期と設定すべき期が異なる場合
                                    'DBでは、各々PK項目であるので、更新は出来ない

                                    If JD_SYUSSEKI_D.Gaki <> Gaki Then
                                        ' Term is part of the row's key, so a term change is
                                        ' handled as delete plus insert. The old row gets DelFlg 1
                                        ' and a row under the new term is created if none exists.
                                        JD_SYUSSEKI_D.DelFlg = 1
                                        prmL_JD_SYUSSEKI_D.SetData(JD_SYUSSEKI_D)

                                        ' Checks whether the target key (student, new term, month,
                                        ' day) already has a row. If it does, that row is kept as
                                        ' it is and the old row's counts are not merged into it.
                                        Dim RecCheck As ComClass.JD_SYUSSEKI_D = prmL_JD_SYUSSEKI_D.FindData(JD_SYUSSEKI_D.JidoId, Gaki, JD_SYUSSEKI_D.Month, JD_SYUSSEKI_D.Day)
                                        ' An empty JidoId on the returned object is treated as no
                                        ' row. That object is then filled with the key and all
                                        ' counts of the old row, and stored with UpdFlg 1.
                                        If String.IsNullOrEmpty(RecCheck.JidoId) = True Then
                                            ''レコードが無い場合、既存の処理を元にDeleteされたレコードの処理を行う

                                            RecCheck.JidoId = JD_SYUSSEKI_D.JidoId
                                            RecCheck.Gaki = Gaki
                                            RecCheck.Month = JD_SYUSSEKI_D.Month
                                            RecCheck.Day = JD_SYUSSEKI_D.Day
                                            RecCheck.Jnichi = JD_SYUSSEKI_D.Jnichi
                                            RecCheck.Teishi = JD_SYUSSEKI_D.Teishi
                                            RecCheck.Kibiki = JD_SYUSSEKI_D.Kibiki
                                            RecCheck.Byouki = JD_SYUSSEKI_D.Byouki
                                            RecCheck.Jiko = JD_SYUSSEKI_D.Jiko
                                            RecCheck.Chikoku = JD_SYUSSEKI_D.Chikoku
                                            RecCheck.Soutai = JD_SYUSSEKI_D.Soutai
                                            RecCheck.TenNyuSyu = JD_SYUSSEKI_D.TenNyuSyu
                                            RecCheck.UpdFlg = 1
                                            prmL_JD_SYUSSEKI_D.SetData(RecCheck)
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next

                    '対象月の、最終日を求める

                    For Day As Integer = 1 To MsED.Day

                        ' Second pass over every calendar day of the month. For each student, a
                        ' day inside a term that has no row under that term gets a new row.
                        Dim KeyYmd As String = KeyMsFD & "/" & Day.ToString.PadLeft(2, "0"c)
                        Dim KeyGaki As Integer = GetGaki(KeyYmd)

                        '新しい期が判明した時は、担任クラスの在籍者を対象に
                        '新しい期にセットする該当データが無ければ、キーのみをセットする

                        If KeyGaki <> -1 Then

                            ' The holiday test runs once per day, before the student loop, since
                            ' it does not depend on the student.
                            Dim Kyujitsu As Boolean = GetKyujitsuFlg(KeyYmd)

                            For Each JD_BASE As ComClass.JD_BASE In prmL_JD_BASE.FindList(prmClassId)

                                Dim W_JD_SYUSSEKI_D As ComClass.JD_SYUSSEKI_D

                                ' Only missing keys are filled. Existing rows keep their counts,
                                ' including rows just moved in the first pass.
                                W_JD_SYUSSEKI_D = prmL_JD_SYUSSEKI_D.FindData(JD_BASE.JidoId, KeyGaki, Month, Day)
                                If String.IsNullOrEmpty(W_JD_SYUSSEKI_D.JidoId) = True Then

                                    W_JD_SYUSSEKI_D.JidoId = JD_BASE.JidoId
                                    W_JD_SYUSSEKI_D.Gaki = KeyGaki
                                    W_JD_SYUSSEKI_D.Month = Month
                                    W_JD_SYUSSEKI_D.Day = Day

                                    ' New rows on a school day get Jnichi 1 and new rows on a
                                    ' holiday get Jnichi 0. Every other count starts at 0.
                                    If Kyujitsu = True Then
                                        W_JD_SYUSSEKI_D.Jnichi = 0
                                        W_JD_SYUSSEKI_D.Teishi = 0
                                        W_JD_SYUSSEKI_D.Kibiki = 0
                                        W_JD_SYUSSEKI_D.Byouki = 0
                                        W_JD_SYUSSEKI_D.Jiko = 0
                                        W_JD_SYUSSEKI_D.Chikoku = 0
                                        W_JD_SYUSSEKI_D.Soutai = 0
                                        W_JD_SYUSSEKI_D.TenNyuSyu = 0
                                    Else
                                        W_JD_SYUSSEKI_D.Jnichi = 1
                                        W_JD_SYUSSEKI_D.Teishi = 0
                                        W_JD_SYUSSEKI_D.Kibiki = 0
                                        W_JD_SYUSSEKI_D.Byouki = 0
                                        W_JD_SYUSSEKI_D.Jiko = 0
                                        W_JD_SYUSSEKI_D.Chikoku = 0
                                        W_JD_SYUSSEKI_D.Soutai = 0
                                        W_JD_SYUSSEKI_D.TenNyuSyu = 0
                                    End If

                                    W_JD_SYUSSEKI_D.UpdFlg = 1

                                    prmL_JD_SYUSSEKI_D.SetData(W_JD_SYUSSEKI_D)
                                End If

                            Next

                        End If

                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recomputes the month map and writes each listed term's first and last month, converted by
    ''' GetMonthVal, into prmTC.D_TC_INFO as F1/T1, F2/T2 and F3/T3. Terms not in GakiList are left
    ''' untouched.
    ''' </summary>
    Public Sub HanneiGakkiToTcInfo(ByVal prmTC As TC)
        '現在取得している期の情報をinfoに反映

        SetSyuketsuBoGakiMonthInfo()

        For Gaki As Integer = 1 To 3

            ' GakiList is re-read here, not the _GakiList snapshot, so both come from the same
            ' period data only while nothing changes between the calls.
            If Me.GakiList.Contains(Gaki) Then
                Dim Month1 As Integer = -1
                Dim Month2 As Integer = -1

                ' The month list is in date order, so element 0 is the term's first month and the
                ' last element its final month. A term with no months writes -1 to both fields.
                If Me.MonthDictionary(Gaki).Count > 0 Then
                    Month1 = ComShare.clsUtil.GetMonthVal(Me.MonthDictionary(Gaki)(0))
                    Month2 = ComShare.clsUtil.GetMonthVal(Me.MonthDictionary(Gaki)(Me.MonthDictionary(Gaki).Count - 1))
                End If

                Select Case Gaki
                    Case 1
                        prmTC.D_TC_INFO.F1 = Month1
                        prmTC.D_TC_INFO.T1 = Month2
                    Case 2
                        prmTC.D_TC_INFO.F2 = Month1
                        prmTC.D_TC_INFO.T2 = Month2
                    Case 3
                        ' For term 3, -1/-1 is replaced by the fixed pair 10 and 12 instead of
                        ' being stored.
                        If Month1 = -1 AndAlso Month2 = -1 Then
                            prmTC.D_TC_INFO.F3 = 10
                            prmTC.D_TC_INFO.T3 = 12
                        Else
                            prmTC.D_TC_INFO.F3 = Month1
                            prmTC.D_TC_INFO.T3 = Month2
                        End If
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies the schedule's holiday flags to existing daily rows of months that already hold
    ''' saved data. Unlike HanneiGakkiToSyussekiBo, it never creates, moves or deletes rows; it only
    ''' rewrites counts.
    ''' </summary>
    Public Sub HanneiGyoujiyoteiToSyussekiBo(ByVal prmClassId As String _
                                     , ByVal prmL_JD_BASE As ComClass.LIST_JD_BASE _
                                     , ByVal prmL_JD_INFO As ComClass.LIST_JD_INFO _
                                     , ByVal prmL_JD_SYUSSEKI_D As ComClass.LIST_JD_SYUSSEKI_D _
                                     , ByVal prmL_JD_SYUSSEKI_M As ComClass.LIST_JD_SYUSSEKI_M _
                                     , ByVal prmL_JD_SYUSSEKI_S As ComClass.LIST_JD_SYUSSEKI_S)
        For Month As Integer = 1 To 12

            Dim KeyMsFD As String = String.Empty
            Select Case Month
                Case 1 To 9
                    KeyMsFD = ComShare.GL.clsGlobal.G_Nendo.ToString & "/" & (Month + 3).ToString.PadLeft(2, "0"c)
                Case 10 To 12
                    KeyMsFD = (ComShare.GL.clsGlobal.G_Nendo + 1).ToString & "/" & (Month - 9).ToString.PadLeft(2, "0"c)
            End Select

            If String.IsNullOrEmpty(KeyMsFD) = False Then

                ' Uses the same school-year month mapping and last-day calculation as
                ' HanneiGakkiToSyussekiBo.
                Dim KeyNen As Integer = CInt(KeyMsFD.Substring(5, 2))
                Dim MsFD As Date = CDate(KeyMsFD & "/01")
                Dim MsFDPM1 As Date = MsFD.AddMonths(1)
                Dim MsTD As Date = CDate(MsFDPM1.ToString("yyyy/MM") & "/01")
                Dim MsED As Date = MsTD.AddDays(-1)

                If prmL_JD_SYUSSEKI_D.FindList(String.Empty, -1, Month).Count > 0 Then
                    '出欠簿にデータが保存された月の場合に限り実行する

                    '対象月の、最終日を求める

                    For Day As Integer = 1 To MsED.Day

                        Dim KeyYmd As String = KeyMsFD & "/" & Day.ToString.PadLeft(2, "0"c)
                        Dim KeyGaki As Integer = GetGaki(KeyYmd)

                        ' Days in no term, or in a two-term break, are skipped, so their rows are
                        ' left as they are.
                        If KeyGaki <> -1 Then

                            Dim Kyujitsu As Boolean = GetKyujitsuFlg(KeyYmd)

                            For Each JD_BASE As ComClass.JD_BASE In prmL_JD_BASE.FindList(prmClassId)

                                Dim W_JD_SYUSSEKI_D As ComClass.JD_SYUSSEKI_D

                                W_JD_SYUSSEKI_D = prmL_JD_SYUSSEKI_D.FindData(JD_BASE.JidoId, KeyGaki, Month, Day)
                                ' Only rows that already exist under the day's current term are
                                ' touched.
                                If String.IsNullOrEmpty(W_JD_SYUSSEKI_D.JidoId) = False Then

                                    ' On a holiday every count is zeroed, even counts the user
                                    ' entered, and the row is stored with UpdFlg 1.
                                    If Kyujitsu = True Then
                                        W_JD_SYUSSEKI_D.Jnichi = 0
                                        W_JD_SYUSSEKI_D.Teishi = 0
                                        W_JD_SYUSSEKI_D.Kibiki = 0
                                        W_JD_SYUSSEKI_D.Byouki = 0
                                        W_JD_SYUSSEKI_D.Jiko = 0
                                        W_JD_SYUSSEKI_D.Chikoku = 0
                                        W_JD_SYUSSEKI_D.Soutai = 0
                                        W_JD_SYUSSEKI_D.TenNyuSyu = 0
                                        W_JD_SYUSSEKI_D.UpdFlg = 1
                                        prmL_JD_SYUSSEKI_D.SetData(W_JD_SYUSSEKI_D)
                                    Else
                                        ' On a school day a row is reset to Jnichi 1 only when
                                        ' Jnichi and TenNyuSyu are both 0, which is the shape of a
                                        ' former holiday row. A row with Jnichi 1 or a non-zero
                                        ' TenNyuSyu keeps its values.
                                        If W_JD_SYUSSEKI_D.Jnichi = 0 AndAlso W_JD_SYUSSEKI_D.TenNyuSyu = 0 Then
                                            W_JD_SYUSSEKI_D.Jnichi = 1
                                            W_JD_SYUSSEKI_D.Teishi = 0
                                            W_JD_SYUSSEKI_D.Kibiki = 0
                                            W_JD_SYUSSEKI_D.Byouki = 0
                                            W_JD_SYUSSEKI_D.Jiko = 0
                                            W_JD_SYUSSEKI_D.Chikoku = 0
                                            W_JD_SYUSSEKI_D.Soutai = 0
                                            W_JD_SYUSSEKI_D.TenNyuSyu = 0
                                            W_JD_SYUSSEKI_D.UpdFlg = 1
                                            prmL_JD_SYUSSEKI_D.SetData(W_JD_SYUSSEKI_D)
                                        End If
                                    End If
                                End If

                            Next

                        End If

                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces this instance's period and week rows with those stored under "ZENKO", re-stamped
    ''' with the global G_TeacherId. It changes memory only. _L_TC_PERIOD and _L_TC_PERIOD_WEEK must
    ''' already exist, because they are cleared, not created.
    ''' </summary>
    Public Sub CopyFromZenko(ByVal prmDB As ComLib.DB.clsDB)
        ' Fresh lists are loaded from prmDB, so the objects moved into this instance are not
        ' shared with any Z_ list.
        Dim _ZL_TC_PERIOD As New LIST_TC_PERIOD(prmDB, "ZENKO")
        Dim _ZL_TC_PERIO_WEEK As New LIST_TC_PERIOD_WEEK(prmDB, "ZENKO", True)
        _L_TC_PERIOD.LIST.Clear()
        _L_TC_PERIOD_WEEK.LIST.Clear()
        For Each objTcPeriod As TC_PERIOD In _ZL_TC_PERIOD.LIST
            objTcPeriod.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            ' Copied period rows are marked ZenkoFlg 1. Week rows have no such flag and only get
            ' the new TeacherId.
            objTcPeriod.ZenkoFlg = 1
            Me._L_TC_PERIOD.LIST.Add(objTcPeriod)
        Next
        For Each objPeriodWeek As TC_PERIOD_WEEK In _ZL_TC_PERIO_WEEK.LIST
            objPeriodWeek.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            Me._L_TC_PERIOD_WEEK.LIST.Add(objPeriodWeek)
        Next
    End Sub

    ''' <summary>
    ''' Returns the school-year month index of a term's first day, read from the first period row.
    ''' Any prmGaki other than 1 or 2 uses Period3F.
    ''' </summary>
    Public Function StartMonth(ByVal prmGaki As Integer) As Integer

        Dim dt As DateTime

        Select Case prmGaki
            Case 1
                dt = ComShare.clsUtil.StringToDate(L_TC_PERIOD.LIST(0).Period1F, "yyyyMMdd")
            Case 2
                dt = ComShare.clsUtil.StringToDate(L_TC_PERIOD.LIST(0).Period2F, "yyyyMMdd")
            Case Else
                dt = ComShare.clsUtil.StringToDate(L_TC_PERIOD.LIST(0).Period3F, "yyyyMMdd")
        End Select

        Dim KeyTsuki As Integer = dt.Month
        ' Months before April move to the end of the year and the rest shift back by three.
        ' January gives 10, March gives 12, April gives 1 and September gives 6.
        If KeyTsuki < 4 Then
            KeyTsuki += 9

        Else
            KeyTsuki -= 3

        End If

        StartMonth = KeyTsuki

    End Function

    ''' <summary>
    ''' Like StartMonth, but for the term's last day, with the same month conversion. For example, a
    ''' term ending in July gives 4.
    ''' </summary>
    Public Function EndMonth(ByVal prmGaki As Integer) As Integer

        Dim dt As DateTime

        Select Case prmGaki
            Case 1
                dt = ComShare.clsUtil.StringToDate(L_TC_PERIOD.LIST(0).Period1T, "yyyyMMdd")
            Case 2
                dt = ComShare.clsUtil.StringToDate(L_TC_PERIOD.LIST(0).Period2T, "yyyyMMdd")
            Case Else
                dt = ComShare.clsUtil.StringToDate(L_TC_PERIOD.LIST(0).Period3T, "yyyyMMdd")
        End Select

        Dim KeyTsuki As Integer = dt.Month
        If KeyTsuki < 4 Then
            KeyTsuki += 9

        Else
            KeyTsuki -= 3

        End If

        EndMonth = KeyTsuki

    End Function

    ''' <summary>
    ''' Chooses the SY term entry used to label a term number. The parameter TC shadows the TC
    ''' property, so the teacher info read here is the caller's.
    ''' </summary>
    Public Function SyuuanGaki(ByVal TC As TC, ByVal intGaki As Integer) As ComSys.SY_GAKI
        Dim objSyuuanGaki As ComSys.SY_GAKI = Nothing
        If intGaki = 9 Then
            objSyuuanGaki = New ComSys.SY_GAKI
            objSyuuanGaki.Gaki = intGaki
            objSyuuanGaki.NmGaki = "年　間"
            Return objSyuuanGaki

        End If

        ' When the period row is three-term, the lookup always uses the 三学期 table, whatever TC's
        ' own Gakisei says.
        If L_TC_PERIOD.LIST(0).Gakisei = 1 Then
            objSyuuanGaki = SY.L_SY_GAKI.FindData(CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.学期制.三学期)), intGaki)
            Return objSyuuanGaki
        Else
            ' In the two-term case term 3 does not exist, so a blank SY_GAKI is returned rather
            ' than Nothing.
            If intGaki = 3 Then
                objSyuuanGaki = New ComSys.SY_GAKI
                Return objSyuuanGaki
            Else
                ' A teacher set to 三学期 whose period row is two-term is looked up in the 二学期 table.
                ' Otherwise TC's own Gakisei is used.
                If TC.D_TC_INFO.Gakisei.ToString = ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.学期制.三学期) Then
                    objSyuuanGaki = SY.L_SY_GAKI.FindData(CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.学期制.二学期)), intGaki)
                Else
                    objSyuuanGaki = SY.L_SY_GAKI.FindData(TC.D_TC_INFO.Gakisei, intGaki)
                End If
            End If
        End If

        Return objSyuuanGaki
    End Function

    ''' <summary>
    ''' Lists the terms that any day of a calendar month (1 to 12) falls in, as SY term entries.
    ''' Unlike HanneiGakkiToSyussekiBo, intMonth here is a plain calendar month, not a school-year
    ''' index.
    ''' </summary>
    Public Function GetGaki(ByVal TC As TC, ByVal intMonth As Integer) As List(Of ComSys.SY_GAKI)
        Dim KeyList As New List(Of ComSys.SY_GAKI)

        Dim Nen As Integer = ComShare.GL.clsGlobal.G_Nendo
        ' January to March belong to the following calendar year of the school year, so intMonth 1
        ' with G_Nendo N uses year N + 1.
        If intMonth <= 3 Then
            Nen += 1
        End If
        Dim DaysInMonth As Integer = System.DateTime.DaysInMonth(Nen, intMonth)

        Dim GakiList As New List(Of Integer)

        For Ctr As Integer = 1 To DaysInMonth
            Dim D As Date = New Date(Nen, intMonth, Ctr)
            Dim YMDString As String = D.ToString("yyyy/MM/dd")

            ' Each day is tested through GetGaki. Days in no term or in a break are skipped, and
            ' each term is kept once in first-seen order.
            Dim Gaki As Integer = GetGaki(YMDString)
            If Gaki = -1 Then Continue For

            If GakiList.Contains(Gaki) = False Then
                GakiList.Add(Gaki)
            End If
        Next

        ' A month with no term days returns an empty list. A month in which a term ends returns
        ' two entries, for example [1, 2].
        If GakiList.Count = 0 Then
            Return KeyList
        Else
            For Each Gaki As Integer In GakiList
                KeyList.Add(Me.SyuuanGaki(TC, Gaki))
            Next
            Return KeyList
        End If
    End Function

    ''' <summary>
    ''' For each textbook tangen whose subject can no longer be found in CL, it either undoes the
    ''' move through TC_KYOKASHO_MOVED or deletes the tangen and the rows hanging from it. The
    ''' in-memory list is not changed, and the deletes run on DB without a transaction of their own.
    ''' </summary>
    Public Sub CleanupKyokashoTangen(ByVal DB As ComLib.DB.clsDB, ByVal CL As ComClass.CL, ByVal prmTeacherId As String)
        ' Numbers handed to Undo start just past the current count and rise only on successful
        ' undos, so each restored tangen gets a distinct number.
        Dim No As Integer = L_TC_KYOUKASHO_TANGEN.Count + 1

        For Each TC_KYOUKASHO_TANGEN As TC_KYOUKASHO_TANGEN In L_TC_KYOUKASHO_TANGEN

            ' Entries with SubjectSeqNo 900 or above skip both the undo and the deletes.
            If TC_KYOUKASHO_TANGEN.SubjectSeqNo >= 900 Then
                'Dammy教科についてはCheck対象から除外
                Continue For
            End If
            ' A subject found by grade and sequence number means the tangen is still valid and
            ' nothing is done.
            Dim JD_MSUBJECT As ComClass.JD_MSUBJECT = CL.L_JD_MSUBJECT.Pickup(TC_KYOUKASHO_TANGEN.Nen, TC_KYOUKASHO_TANGEN.SubjectSeqNo)
            If (JD_MSUBJECT Is Nothing) Then
                ' Undo is tried only for a 教師 teacher and a tangen not self-made. Any other
                ' teacher kind, or a self-made tangen, goes to the delete branch.
                If ComShare.GL.clsGlobal.G_TeacherKbn.ToString = ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.教師) _
                    AndAlso TC_KYOUKASHO_TANGEN.JisakuFlg <> 1 Then
                    If TC_KYOKASHO_MOVED.Undo(DB, TC_KYOUKASHO_TANGEN, No) = True Then
                        No += 1
                    End If
                Else
                    'Check対象外とした単元にぶら下がっている 分類項目、内容項目を削除
                    Dim SQL As New ComLib.StringBuilderEx
                    ' The dependent category and moral-content rows are deleted before the
                    ' textbook tangen itself, each matched by teacher, tangen code and BunkatuNo.
                    With SQL
                        .AppendLine("DELETE FROM D_KYOKASHO_BUNRUI_KOMOKU")
                        .AppendLine("WHERE")
                        .AppendLine("    TeacherId = {0}", prmTeacherId)
                        .AppendLine("AND KyoukashoTangenCd = {0}", TC_KYOUKASHO_TANGEN.KyoukashoTangenCd)
                        .AppendLine("AND BunkatuNo = {0}", TC_KYOUKASHO_TANGEN.BunkatuNo)
                        ' For a 教師 teacher each delete is also limited to the global G_ClassId, so
                        ' other classes' rows with the same key remain.
                        If ComShare.GL.clsGlobal.G_TeacherKbn.ToString = ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.教師) Then
                            .AppendLine("AND ClassId = {0}", ComShare.GL.clsGlobal.G_ClassId)
                        End If
                    End With
                    DB.Execute(SQL.ToString, False)

                    With SQL
                        .Clear()
                        .AppendLine("DELETE FROM D_KYOKASHO_DOTOKU_NAIYO_KOMOKU")
                        .AppendLine("WHERE")
                        .AppendLine("    TeacherId = {0}", prmTeacherId)
                        .AppendLine("AND KyoukashoTangenCd = {0}", TC_KYOUKASHO_TANGEN.KyoukashoTangenCd)
                        .AppendLine("AND BunkatuNo = {0}", TC_KYOUKASHO_TANGEN.BunkatuNo)
                        If ComShare.GL.clsGlobal.G_TeacherKbn.ToString = ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.教師) Then
                            .AppendLine("AND ClassId = {0}", ComShare.GL.clsGlobal.G_ClassId)
                        End If
                    End With
                    DB.Execute(SQL.ToString, False)

                    With SQL
                        .Clear()
                        .AppendLine("DELETE FROM D_KYOUKASHO_TANGEN")
                        .AppendLine("WHERE")
                        .AppendLine("    TeacherId = {0}", prmTeacherId)
                        .AppendLine("AND KyoukashoTangenCd = {0}", TC_KYOUKASHO_TANGEN.KyoukashoTangenCd)
                        .AppendLine("AND BunkatuNo = {0}", TC_KYOUKASHO_TANGEN.BunkatuNo)
                        If ComShare.GL.clsGlobal.G_TeacherKbn.ToString = ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.教師) Then
                            .AppendLine("AND ClassId = {0}", ComShare.GL.clsGlobal.G_ClassId)
                        End If
                    End With
                    DB.Execute(SQL.ToString, False)

                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Reports which kinds of tangen the list holds. Element 0 is True if any tangen has Gengo 0,
    ''' and element 1 is True if any has another value. An empty list returns False, False; a mixed
    ''' list returns True, True.
    ''' </summary>
    Public Shared Function テスト入力方法チェック(ByVal lstTangen As List(Of TC_TANGEN)) As Boolean()
        Dim 言語種別 As Boolean = False
        Dim 言語以外 As Boolean = False
        For Each objTangen As TC_TANGEN In lstTangen
            If objTangen.Gengo = 0 Then
                言語種別 = True
            Else
                言語以外 = True
            End If
        Next

        ' Dim arr(1) gives two elements, indexes 0 and 1.
        Dim arr(1) As Boolean
        arr(0) = 言語種別
        arr(1) = 言語以外
        Return arr
    End Function

    ''' <summary>
    ''' True when the edited category list W_TC_BUNRUI_KOMOKU can be accepted for prmNen. Acceptance
    ''' needs either no category to differ from the loaded one, or no textbook-category assignment
    ''' to use a differing category.
    ''' </summary>
    Public Function CheckCategorySetting(ByVal W_TC_BUNRUI_KOMOKU As LIST_TC_BUNRUI_KOMOKU, ByVal prmNen As Integer) As Boolean

        ' 相違点 returns the BunruiId values that differ between the loaded and edited lists for this
        ' grade.
        Dim BunruiIdList As List(Of Integer) = L_TC_BUNRUI_KOMOKU.相違点(W_TC_BUNRUI_KOMOKU, prmNen)

        If BunruiIdList.Count = 0 Then
            Return True

        Else

            '以下、実行する各判定に関しては、設定をクリアする行為につき
            'NGの時は、メッセージ表示をさせます

            For Each TC_KYOKASHO_BUNRUI_KOMOKU As TC_KYOKASHO_BUNRUI_KOMOKU In L_TC_KYOKASHO_BUNRUI_KOMOKU

                ' Any assignment counts here, whatever its grade or subject. For example, with
                ' differing IDs [5], one assignment of category 5 returns False.
                If BunruiIdList.Contains(TC_KYOKASHO_BUNRUI_KOMOKU.BunruiId) = True Then
                    Return False
                End If

            Next

            Return True

        End If

    End Function

    ''' <summary>
    ''' Same test, but only assignments of KMK's grade and subject are counted. When KMK has
    ''' sub-subjects, the sub-subjects are checked instead of KMK itself.
    ''' </summary>
    Public Function CheckCategorySetting(ByVal W_TC_BUNRUI_KOMOKU As LIST_TC_BUNRUI_KOMOKU, ByVal KMK As ComClass.JD_MSUBJECT) As Boolean

        Dim BunruiIdList As List(Of Integer) = L_TC_BUNRUI_KOMOKU.相違点(W_TC_BUNRUI_KOMOKU, KMK.Nen)

        If BunruiIdList.Count = 0 Then
            Return True
        Else
            '以下、実行する各判定に関しては、設定をクリアする行為につき
            'NGの時は、メッセージ表示をさせます

            If KMK.GetSubKamokuCount = 0 Then
                ' The subject's sequence number is first converted with 科目連番変換 so it matches the
                ' SubjectSeqNo stored on the assignments.
                For Each TC_KYOKASHO_BUNRUI_KOMOKU As TC_KYOKASHO_BUNRUI_KOMOKU In L_TC_KYOKASHO_BUNRUI_KOMOKU
                    Dim SubjectSeqNo As Integer = ComShare.clsUtil.科目連番変換(KMK.SubjectCd, KMK.SubjectSeqNo, KMK.BaseFlg)
                    If TC_KYOKASHO_BUNRUI_KOMOKU.Nen = KMK.Nen AndAlso TC_KYOKASHO_BUNRUI_KOMOKU.SubjectSeqNo = SubjectSeqNo Then
                        If BunruiIdList.Contains(TC_KYOKASHO_BUNRUI_KOMOKU.BunruiId) = True Then
                            Return False
                        End If
                    End If
                Next

            Else
                ' Each sub-subject gets its own converted sequence number, while the grade
                ' compared is the parent KMK.Nen.
                For Each SUB_KMK As ComClass.JD_MSUBJECT In KMK.SubKamoku
                    For Each TC_KYOKASHO_BUNRUI_KOMOKU As TC_KYOKASHO_BUNRUI_KOMOKU In L_TC_KYOKASHO_BUNRUI_KOMOKU
                        Dim SubjectSeqNo As Integer = ComShare.clsUtil.科目連番変換(SUB_KMK.SubjectCd, SUB_KMK.SubjectSeqNo, SUB_KMK.BaseFlg)
                        If TC_KYOKASHO_BUNRUI_KOMOKU.Nen = KMK.Nen AndAlso TC_KYOKASHO_BUNRUI_KOMOKU.SubjectSeqNo = SubjectSeqNo Then
                            If BunruiIdList.Contains(TC_KYOKASHO_BUNRUI_KOMOKU.BunruiId) = True Then
                                Return False
                            End If
                        End If
                    Next

                Next

            End If

            Return True

        End If

    End Function

    ''' <summary>
    ''' For each textbook tangen of the given grade and subject sequence, the moral-content keys
    ''' come from the matching FX textbook tangen and are passed to
    ''' L_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU.SetDotoku.
    ''' </summary>
    Public Sub SetDotoku(ByVal FX As ComTangen.FX, ByVal intNen As Integer, ByVal intSubjectSeqNo As Integer)

        For Each TC_KYOUKASHO_TANGEN As TC_KYOUKASHO_TANGEN In L_TC_KYOUKASHO_TANGEN

            If TC_KYOUKASHO_TANGEN.SubjectSeqNo = intSubjectSeqNo AndAlso TC_KYOUKASHO_TANGEN.Nen = intNen Then
                Dim FX_KYOKASHO_TANGEN As ComTangen.FX_KYOKASHO_TANGEN = FX.L_FX_KYOKASHO.Pickup(TC_KYOUKASHO_TANGEN.KyoukashoTangenCd)
                ' Textbook tangen with no FX counterpart are skipped and keep their current
                ' moral-content rows.
                If FX_KYOKASHO_TANGEN Is Nothing Then
                    Continue For
                End If

                Dim KeyList As List(Of Integer) = FX_KYOKASHO_TANGEN.GetDotokuList
                L_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU.SetDotoku(TC_KYOUKASHO_TANGEN, KeyList)
            End If

        Next

    End Sub

    ''' <summary>
    ''' False when the term's evaluation stages exceed 3 or its 評定 stages are below 3. Otherwise it
    ''' returns True if any of the term's 評定 rows has AutoFlg 1. For example, 3 and 5 stages lead to
    ''' the flag check, and 4 stages return False at once.
    ''' </summary>
    Public Function 校務支援通知表評定自動設定フラグ(ByVal intGaki As Integer) As Boolean
        If Me.TC.L_TC_PRINT_DEFAULT.校務支援通知表評価段階(intGaki) > 3 _
           OrElse Me.TC.L_TC_PRINT_DEFAULT.校務支援通知表評定段階(intGaki) < 3 Then

            Return False
        Else
            ' Stops at the first row with AutoFlg 1. No rows, or none flagged, gives False.
            For Each TC_AYUMI_HYOTEI As TC_AYUMI_HYOTEI In L_TC_AYUMI_HYOTEI.FindList(intGaki)
                If TC_AYUMI_HYOTEI.AutoFlg = 1 Then
                    Return True
                End If
            Next

            Return False

        End If

    End Function

    ''' <summary>
    ''' True if any 指導要録 評定 row of the term has AutoFlg 1. It needs L_TC_SIDO_HYOTEI loaded, as done
    ''' by the 学習評定入力 and 指導に生かす_指導要録 branches.
    ''' </summary>
    Public Function 指導要録評定自動設定フラグ(ByVal intGaki As Integer) As Boolean
        For Each TC_SIDO_HYOTEI As TC_SIDO_HYOTEI In L_TC_SIDO_HYOTEI.FindList(intGaki)
            If TC_SIDO_HYOTEI.AutoFlg = 1 Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Builds, for each test subject of the global grade, the list of guidance kanten with their
    ''' display names, keyed by SubjectCd. Subject and kanten names come from the F_SidoSubject and
    ''' F_SidoSettei print defaults when those rows exist, and from SY otherwise.
    ''' </summary>
    Public Function GetKoumuSidoKanten() As Dictionary(Of Integer, List(Of TC_GAKUSYU_YOSU_SAVE))
        ' An empty TeacherId on either returned row is treated as no saved setting and switches to
        ' SY's names.
        Dim TC_PRINT_DEFAULT_F_SidoSubject As TC_PRINT_DEFAULT = Me.TC.L_TC_PRINT_DEFAULT.FindData("F_SidoSubject")
        Dim TC_PRINT_DEFAULT_F_SidoSettei As TC_PRINT_DEFAULT = Me.TC.L_TC_PRINT_DEFAULT.FindData("F_SidoSettei")

        Dim KoumuSidoKantenList As New Dictionary(Of Integer, List(Of TC_GAKUSYU_YOSU_SAVE))

        For Each SubjectCd As Integer In ComShare.clsUtil.GetTestSubject(ComShare.GL.clsGlobal.G_Nen)
            ' For a 担任 teacher, subjects that CheckSenkaSubject rejects are left out entirely and
            ' get no dictionary key.
            If Me.TC.D_TC_INFO.TeacherKbn.ToString = ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.担任) Then
                If Me.TC.CheckSenkaSubject(ComShare.GL.clsGlobal.G_Nen, SubjectCd) = False Then
                    Continue For
                End If
            End If

            Dim SY_SUBJECT As ComSys.SY_SUBJECT = Me.SY.L_SY_SUBJECT.FindData(SubjectCd)
            Dim SubjectNm As String = String.Empty
            If String.IsNullOrEmpty(TC_PRINT_DEFAULT_F_SidoSubject.TeacherId) = True Then
                SubjectNm = SY_SUBJECT.SubjectNm
            Else
                ' Each subject reads its own slot, S01 for 国語 through S10 for 道徳. A subject code
                ' outside this list keeps an empty name.
                Select Case SubjectCd.ToString
                    Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.国語)
                        SubjectNm = TC_PRINT_DEFAULT_F_SidoSubject.S01
                    Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.社会)
                        SubjectNm = TC_PRINT_DEFAULT_F_SidoSubject.S02
                    Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.算数)
                        SubjectNm = TC_PRINT_DEFAULT_F_SidoSubject.S03
                    Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.理科)
                        SubjectNm = TC_PRINT_DEFAULT_F_SidoSubject.S04
                    Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.生活)
                        SubjectNm = TC_PRINT_DEFAULT_F_SidoSubject.S05
                    Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.音楽)
                        SubjectNm = TC_PRINT_DEFAULT_F_SidoSubject.S06
                    Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.図工)
                        SubjectNm = TC_PRINT_DEFAULT_F_SidoSubject.S07
                    Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.家庭)
                        SubjectNm = TC_PRINT_DEFAULT_F_SidoSubject.S08
                    Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.体育)
                        SubjectNm = TC_PRINT_DEFAULT_F_SidoSubject.S09
                    Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.道徳)
                        SubjectNm = TC_PRINT_DEFAULT_F_SidoSubject.S10
                End Select
            End If

            Dim KoumuSidoKanten As New List(Of TC_GAKUSYU_YOSU_SAVE)
            ' The custom kanten name is written onto SY_KANTEN.KantenSeiNmKoumu and then copied
            ' into the result row.
            For Each SY_KANTEN As ComSys.SY_KANTEN In Me.SY.L_SY_KANTEN.GetKantenRyoiki(SubjectCd, False)
                '列名変更
                If String.IsNullOrEmpty(TC_PRINT_DEFAULT_F_SidoSettei.TeacherId) = False Then
                    ' Each subject has its own run of slots for PKantenCd 11, 12 and 13; for
                    ' example 算数 with PKantenCd 12 reads S13. Kanten with other P codes keep
                    ' whatever KantenSeiNmKoumu already holds.
                    Select Case SY_KANTEN.SubjectCd.ToString
                        Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.国語)
                            Select Case SY_KANTEN.PKantenCd
                                Case 11
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S01
                                Case 12
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S02
                                Case 13
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S03
                            End Select
                        Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.社会)
                            Select Case SY_KANTEN.PKantenCd
                                Case 11
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S08
                                Case 12
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S09
                                Case 13
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S10
                            End Select
                        Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.算数)
                            Select Case SY_KANTEN.PKantenCd
                                Case 11
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S12
                                Case 12
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S13
                                Case 13
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S14
                            End Select
                        Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.理科)
                            Select Case SY_KANTEN.PKantenCd
                                Case 11
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S16
                                Case 12
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S17
                                Case 13
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S18
                            End Select
                        Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.生活)
                            Select Case SY_KANTEN.PKantenCd
                                Case 11
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S20
                                Case 12
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S21
                                Case 13
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S22
                            End Select
                        Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.音楽)
                            Select Case SY_KANTEN.PKantenCd
                                Case 11
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S23
                                Case 12
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S24
                                Case 13
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S25
                            End Select
                        Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.図工)
                            Select Case SY_KANTEN.PKantenCd
                                Case 11
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S27
                                Case 12
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S28
                                Case 13
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S29
                            End Select
                        Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.家庭)
                            Select Case SY_KANTEN.PKantenCd
                                Case 11
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S31
                                Case 12
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S32
                                Case 13
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S33
                            End Select
                        Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.体育)
                            Select Case SY_KANTEN.PKantenCd
                                Case 11
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S35
                                Case 12
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S36
                                Case 13
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S37
                            End Select
                        Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.道徳)
                            Select Case SY_KANTEN.PKantenCd
                                Case 11
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S40
                                Case 12
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S41
                                Case 13
                                    SY_KANTEN.KantenSeiNmKoumu = TC_PRINT_DEFAULT_F_SidoSettei.S42
                            End Select
                    End Select
                Else
                    ' Without saved settings, the Koumu name is reset to the standard KantenSeiNm.
                    SY_KANTEN.KantenSeiNmKoumu = SY_KANTEN.KantenSeiNm
                End If

                ' One result row per kanten, carrying the subject name chosen above and the
                ' kanten's current Koumu name.
                Dim TC_GAKUSYU_YOSU_SAVE As New TC_GAKUSYU_YOSU_SAVE
                TC_GAKUSYU_YOSU_SAVE.SubjectNm = SubjectNm
                TC_GAKUSYU_YOSU_SAVE.SubjectCd = SY_SUBJECT.SubjectCd
                TC_GAKUSYU_YOSU_SAVE.KantenCd = SY_KANTEN.KantenCd
                TC_GAKUSYU_YOSU_SAVE.KantenNm = SY_KANTEN.KantenSeiNmKoumu
                KoumuSidoKanten.Add(TC_GAKUSYU_YOSU_SAVE)
            Next
            ' Dictionary.Add throws if GetTestSubject yields the same subject code twice, so each
            ' subject must appear once.
            KoumuSidoKantenList.Add(SY_SUBJECT.SubjectCd, KoumuSidoKanten)
        Next
        Return KoumuSidoKantenList
    End Function

End Class
