' Loads everything the program keeps about one teacher from the database, holds it in list
' properties, and turns those lists into data sources for combo boxes and into yes/no checks. The
' teacher constructors set SY and call Reload, which refills the lists in a fixed order. The combo
' builders, subject checks and test setup then read those lists together with the global selection
' values (G_Nen, G_ClassKbn, G_TeacherKbn, G_Nendo, G_TeacherId). Because of this, Reload has to
' run, and for several builders SY has to be set, before they are called. AutoCreateTestData
' copies units, viewpoints and auxiliary items from the fixed master data into the lists of a TCN
' object. It then writes them in a single transaction.
Imports ComShare.GL.clsGlobal
Imports ComShare.CS

''' <summary>
''' TCモジュール
''' </summary>
''' <remarks>TCモジュール</remarks>
Public Class TC

#Region "PROPAERY"
    ''' <summary>
    ''' System-wide lists (terms, subjects, viewpoints). Only the two teacher constructors assign
    ''' it. The term and subject combo builders and SetSyoClassComboAll dereference it, so with the
    ''' connection-only constructor they fail.
    ''' </summary>
    Public Property SY As ComSys.SY = Nothing
    ''' <summary>
    ''' Profile row of the loaded teacher. Whatever a constructor assigns here, Reload replaces it
    ''' with the first row it reads for the teacher id. Gakisei, TeacherKbn and the F1..T3 month
    ''' bounds are read from it by the term, month and subject logic.
    ''' </summary>
    Public Property D_TC_INFO As TC_INFO = Nothing        '個人情報テーブル
    Public Property L_TC_FNC As LIST_TC_FNC = Nothing          '有効メニュー
    ''' <summary>
    ''' Assigned only in Reload. After the connection-only constructor it stays Nothing, and
    ''' SetNenCombo fails until Reload has run.
    ''' </summary>
    Public Property L_TC_NEN As LIST_TC_NEN = Nothing          '担当年データ
    Public Property L_TC_CLASS As LIST_TC_CLASS = Nothing      'クラステーブル
    Public Property L_TC_SENKA As LIST_TC_SENKA = Nothing      '専科担当クラス
    Public Property L_TC_KOMOKU As LIST_TC_KOMOKU = Nothing    '評価項目
    Public Property L_TC_PRINT_DEFAULT As LIST_TC_PRINT_DEFAULT = Nothing '印刷項目
    ''' <summary>
    ''' Rebuilt with Me as an argument, both in Reload and after DeleteM_TANGEN_MINI removes rows,
    ''' so the in-memory list matches the table again.
    ''' </summary>
    Public Property L_TC_TANGEN_MINI As LIST_TC_TANGEN_MINI = Nothing              '単元考査テーブル(ミニ)
    Public Property L_TC_KANTEN_MINI As LIST_TC_KANTEN_MINI = Nothing              '観点考査テーブル(ミニ)
    Public Property L_TC_SYOSIKI As LIST_TC_SYOSIKI = Nothing                      '所属校テーブル
    ''' <summary>
    ''' Replaced only when the M_YOTEI table exists. Otherwise Reload leaves the earlier value,
    ''' which is Nothing after a teacher constructor.
    ''' </summary>
    Public Property L_TC_YOTEI As LIST_TC_YOTEI = Nothing                          '単元考査テーブル(単元別)
    ''' <summary>
    ''' Like L_TC_YOTEI, this is refreshed only when the M_PERIOD table exists, so callers must
    ''' allow for Nothing.
    ''' </summary>
    Public Property L_TC_PERIOD As LIST_TC_PERIOD = Nothing                        '校時表データ
    Public Property L_TC_MENUOPTION As LIST_TC_MENUOPTION = Nothing                'メニュー表示設定

    ''' <summary>
    ''' These four lists are filled only by the connection-only constructor, and three of them also
    ''' by LoadData. Reload never touches them.
    ''' </summary>
    Public Property L_TC_SYOSETSU_GAKUTORE As LIST_TC_SYOSETSU_GAKUTORE = Nothing
    Public Property L_TC_SINDAN_BUNMATSU As LIST_TC_SINDAN_BUNMATSU = Nothing
    Public Property L_TC_SAIYOKANTEN As LIST_TC_SAIYOKANTEN = Nothing
    Public Property L_TC_BUNREI As LIST_TC_BUNREI = Nothing


    ''' <summary>
    ''' Recomputed from the database at the start of every Reload rather than kept from construction
    ''' time.
    ''' </summary>
    Public Property 全校管理アカウント As Boolean = False
#End Region

#Region "CONSTRUCTOR"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks>コンストラクタ</remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB)

        'ログインユーザの有効メニューの読込み
        L_TC_FNC = New LIST_TC_FNC(prmDB)

        'ログインユーザの受け持ちクラスデータの読込み
        L_TC_CLASS = New LIST_TC_CLASS(prmDB)

        ' This constructor fills only the lists whose constructors take just a connection. SY,
        ' D_TC_INFO, L_TC_NEN and the print, mini, school, period and menu-option lists stay
        ' Nothing, so any member that reads them needs Reload first.
        L_TC_SENKA = New LIST_TC_SENKA(prmDB)

        '評価項目テーブルの読込み
        L_TC_KOMOKU = New LIST_TC_KOMOKU(prmDB)

        '外部学校校時テーブルの読込み
        L_TC_YOTEI = New LIST_TC_YOTEI(prmDB)

        ' The connection-only overloads are used here. LoadData later rebuilds three of these for
        ' the global teacher id.
        L_TC_SYOSETSU_GAKUTORE = New LIST_TC_SYOSETSU_GAKUTORE(prmDB)
        L_TC_SINDAN_BUNMATSU = New LIST_TC_SINDAN_BUNMATSU(prmDB)
        L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(prmDB)
        L_TC_BUNREI = New LIST_TC_BUNREI(prmDB)
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks>コンストラクタ</remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmSY As ComSys.SY, ByVal prmTeacherId As String)
        ' The Try only rethrows, so any failure in loading the profile or in Reload reaches the
        ' caller unchanged and leaves the object partly filled.
        Try
            ' SY is set before any list is loaded. None of the combo builders that read SY can
            ' work without it.
            SY = prmSY

            ' The profile is read here by teacher id and looked up with FindData, but Reload reads
            ' it again right after and overwrites D_TC_INFO with the first row it gets.
            Dim L_TC_INFO As New LIST_TC_INFO(prmDB, prmTeacherId)

            '個人情報テーブルの読込み
            D_TC_INFO = L_TC_INFO.FindData(prmTeacherId)

            '再捜査
            Reload(prmDB, prmTeacherId)

        Catch ex As Exception
            ' Throw with no operand keeps the original stack trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks>コンストラクタ</remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmSY As ComSys.SY, ByVal prmD_TC_INFO As TC_INFO)
        Try
            ' prmD_TC_INFO must not be Nothing, because its TeacherId is what Reload loads by. The
            ' object stored here is replaced by Reload's own read.
            SY = prmSY

            '個人情報テーブルの読込み
            D_TC_INFO = prmD_TC_INFO

            '再捜査
            Reload(prmDB, prmD_TC_INFO.TeacherId)

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "FUNCTION"

    ''' <summary>
    ''' Rebuilds three of the lists for the global G_TeacherId rather than D_TC_INFO's id, passing
    ''' -1 as the third argument. L_TC_BUNREI is left as it was.
    ''' </summary>
    Public Sub LoadData(ByVal prmDB As ComLib.DB.clsDB)
        L_TC_SYOSETSU_GAKUTORE = New LIST_TC_SYOSETSU_GAKUTORE(prmDB, ComShare.GL.clsGlobal.G_TeacherId, -1)
        L_TC_SINDAN_BUNMATSU = New LIST_TC_SINDAN_BUNMATSU(prmDB, ComShare.GL.clsGlobal.G_TeacherId, -1)
        L_TC_SAIYOKANTEN = New LIST_TC_SAIYOKANTEN(prmDB, ComShare.GL.clsGlobal.G_TeacherId, -1)
    End Sub

    ''' <summary>
    ''' 再捜査
    ''' </summary>
    ''' <remarks>テスト単位の再捜査</remarks>
    Public Sub Reload(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String)

        'CSタブレットで使用するため全校管理アカウントを作り直したときの為に再度調べる
        全校管理アカウント = LIST_TC_INFO.全校管理アカウントの有無(prmDB)

        ' Taking LIST(0) assumes the query for this teacher id returns at least one row. The order
        ' of the loads below matters, because later lists receive Me and can see the fields
        ' already replaced here.
        Dim L_TC_INFO As New LIST_TC_INFO(prmDB, prmTeacherId)

        '個人情報テーブルの読込み
        D_TC_INFO = L_TC_INFO.LIST(0)

        'ログインユーザの有効メニューの読込み
        L_TC_FNC = New LIST_TC_FNC(prmDB, prmTeacherId)

        '担当年データ
        L_TC_NEN = New LIST_TC_NEN(prmDB, prmTeacherId)

        'ログインユーザの受け持ちクラスデータの読込み
        If D_TC_INFO.TeacherKbn.ToString = InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.全校) Then
            'ユーザーメンテ（CSタブレット用にアカウント管理するための存在しない人）が存在した場合は
            '実績などの機能を使用できないようにする
            L_TC_CLASS = New LIST_TC_CLASS(prmDB, String.Empty)
        Else
            ' A whole-school account loads its class list with an empty id. Every other teacher
            ' kind loads the classes for its own id.
            L_TC_CLASS = New LIST_TC_CLASS(prmDB, prmTeacherId)
        End If

        ' The specialist list is loaded with 0 as its third argument, unlike the -1 used by
        ' LoadData for the other lists.
        L_TC_SENKA = New LIST_TC_SENKA(prmDB, prmTeacherId, 0)

        '評価項目テーブルの読込み
        L_TC_KOMOKU = New LIST_TC_KOMOKU(prmDB, prmTeacherId)


        '印刷項目テーブルの読込み
        L_TC_PRINT_DEFAULT = New LIST_TC_PRINT_DEFAULT(prmDB, prmTeacherId)

        '単元テーブル(ミニ考査用)の模索
        L_TC_TANGEN_MINI = New LIST_TC_TANGEN_MINI(prmDB, Me, prmTeacherId)
        ' Me is passed after D_TC_INFO, L_TC_FNC, L_TC_NEN, L_TC_CLASS, L_TC_SENKA, L_TC_KOMOKU
        ' and L_TC_PRINT_DEFAULT have been refreshed in this call. Whatever these constructors
        ' read from the instance is therefore already current.
        L_TC_KANTEN_MINI = New LIST_TC_KANTEN_MINI(prmDB, Me, prmTeacherId)

        '所属校情報テーブルの読込み
        L_TC_SYOSIKI = New LIST_TC_SYOSIKI(prmDB, prmTeacherId)

        '予定マスタ関連は未指導地域の場合は使用しない為、処理を行わない
        If prmDB.IsExist("M_YOTEI") Then
            ' The global G_TeacherKbn is swapped to this teacher's kind while the schedule list is
            ' built, and put back afterwards. Code reading the global during that construction
            ' therefore sees the loaded teacher rather than the logged-in one.
            Dim stb As Integer = G_TeacherKbn
            G_TeacherKbn = D_TC_INFO.TeacherKbn
            If G_TeacherKbn.ToString = InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.全校) Then
                '全校アカウントの場合は登録済みデータを全取得する
                L_TC_YOTEI = New LIST_TC_YOTEI(prmDB, "ZENKO")
            Else
                L_TC_YOTEI = New LIST_TC_YOTEI(prmDB, prmTeacherId)
            End If
            ' Restores the global saved at the start, so callers see the same G_TeacherKbn as
            ' before Reload.
            G_TeacherKbn = stb
        End If

        'M_PERIOD関連は未指導地域の場合は使用しないのでやらない
        If prmDB.IsExist("M_PERIOD") Then
            ' Period data is loaded per teacher only when the table exists. Otherwise L_TC_PERIOD
            ' keeps its earlier value.
            L_TC_PERIOD = New LIST_TC_PERIOD(prmDB, prmTeacherId)
        End If

        'メニュー表示設定テーブルの読込み
        L_TC_MENUOPTION = New LIST_TC_MENUOPTION(prmDB, prmTeacherId)

    End Sub

    ''' <summary>
    ''' 学年コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">学年コンボボックス</param>
    ''' <remarks>学年コンボを作成する</remarks>
    Public Sub SetNenCombo(ByRef cmbObj As ComControl.ComClassicComboBox)
        ' Builds a two-column table and binds it. ValueMember and DisplayMember are set after
        ' CreateList, the same order every builder in this class uses.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("Nen", Type.GetType("System.String"))
            dtbSource.Columns.Add("NenNm", Type.GetType("System.String"))

            ' One row per entry of L_TC_NEN, in list order. For Nen 3 the value is "3" and the
            ' text is "3年". Needs L_TC_NEN loaded by Reload.
            For Each itm As TC_NEN In L_TC_NEN.LIST
                drData = dtbSource.NewRow()
                drData("Nen") = itm.Nen.ToString()
                drData("NenNm") = itm.Nen.ToString() & "年"
                dtbSource.Rows.Add(drData)
            Next

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "Nen"
            cmbObj.DisplayMember = "NenNm"

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 組コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">組コンボボックス</param>
    ''' <remarks>組コンボを作成する</remarks>
    Public Sub SetKumiCombo(ByVal prmClassKbn As Integer, ByVal prmNen As String, ByRef cmbObj As ComControl.ComClassicComboBox)
        ' Lists the classes of one year for the given class kind, filtered through the global
        ' G_TeacherKbn.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("ClassId", Type.GetType("System.String"))
            dtbSource.Columns.Add("ClassNm", Type.GetType("System.String"))

            ' An empty prmNen binds an empty table instead of failing. A non-numeric prmNen makes
            ' CInt throw.
            If Not String.IsNullOrEmpty(prmNen) Then
                For Each itm As TC_CLASS In L_TC_CLASS.FindList(G_TeacherKbn, prmClassKbn, CInt(prmNen))
                    drData = dtbSource.NewRow()
                    drData("ClassId") = itm.ClassId
                    ' Only the Kumi value is shown here, without a year or "組" suffix, unlike the
                    ' other class builders.
                    drData("ClassNm") = itm.Kumi
                    dtbSource.Rows.Add(drData)
                Next
            End If

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "ClassId"
            cmbObj.DisplayMember = "ClassNm"

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' クラスコンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">クラスコンボボックス</param>
    ''' <remarks>クラスコンボを作成する</remarks>
    Public Sub SetClassCombo(ByRef cmbObj As ComControl.ComClassicComboBox)
        ' The year and class kind come from the globals G_Nen and G_ClassKbn, so the caller must
        ' set them before calling.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("ClassId", Type.GetType("System.String"))
            dtbSource.Columns.Add("ClassNm", Type.GetType("System.String"))

            For Each itm As TC_CLASS In L_TC_CLASS.FindList(G_TeacherKbn, G_ClassKbn, G_Nen)
                drData = dtbSource.NewRow()
                drData("ClassId") = itm.ClassId
                ' The text joins year and class, e.g. Nen 2 and Kumi "1" give "2年1組". The value is
                ' the ClassId.
                drData("ClassNm") = itm.Nen.ToString & "年" & itm.Kumi & "組"
                dtbSource.Rows.Add(drData)
            Next

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "ClassId"
            cmbObj.DisplayMember = "ClassNm"

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' クラスコンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">クラスコンボボックス</param>
    ''' <remarks>クラスコンボを作成する</remarks>
    Public Sub SetSyoClassCombo(ByRef cmbObj As ComControl.ComClassicComboBox)
        ' Same as SetClassCombo, but FindList also receives the global G_SubjectCd, so only
        ' classes of the selected subject are listed.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("ClassId", Type.GetType("System.String"))
            dtbSource.Columns.Add("ClassNm", Type.GetType("System.String"))

            For Each itm As TC_CLASS In L_TC_CLASS.FindList(G_TeacherKbn, G_ClassKbn, G_Nen, G_SubjectCd)
                drData = dtbSource.NewRow()
                drData("ClassId") = itm.ClassId
                drData("ClassNm") = itm.Nen.ToString & "年" & itm.Kumi & "組"
                dtbSource.Rows.Add(drData)
            Next

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "ClassId"
            cmbObj.DisplayMember = "ClassNm"

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' クラスコンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">クラスコンボボックス</param>
    ''' <remarks>クラスコンボを作成する</remarks>
    Public Sub SetSyoClassComboAll(ByRef cmbObj As ComControl.ComClassicComboBox)
        ' Lists the same classes as SetClassCombo but adds each class's subject name.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("ClassId", Type.GetType("System.String"))
            dtbSource.Columns.Add("ClassNm", Type.GetType("System.String"))

            For Each itm As TC_CLASS In L_TC_CLASS.FindList(G_TeacherKbn, G_ClassKbn, G_Nen)
                drData = dtbSource.NewRow()
                drData("ClassId") = itm.ClassId
                ' The subject name is looked up in SY by the class's SubjectCd, e.g. "3年2組(subject
                ' name)". This requires SY to be set.
                drData("ClassNm") = itm.Nen.ToString & "年" & itm.Kumi & "組(" & SY.L_SY_SUBJECT.FindData(itm.SubjectCd).SubjectNm & ")"
                dtbSource.Rows.Add(drData)
            Next

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "ClassId"
            cmbObj.DisplayMember = "ClassNm"

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 学期コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">学期コンボボックス</param>
    ''' <remarks>学期コンボを作成する</remarks>
    Public Sub SetGakiCombo(ByRef cmbObj As ComControl.ComClassicComboBox)
        ' Term rows come from SY's term list filtered by the teacher's Gakisei, so a teacher on a
        ' three-term system gets three rows.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("Gaki", Type.GetType("System.String"))
            dtbSource.Columns.Add("NmGaki", Type.GetType("System.String"))

            ' Every term builder below starts with this same loop. Only the extra rows they add
            ' differ.
            For Each itm As ComSys.SY_GAKI In SY.L_SY_GAKI.FindList(D_TC_INFO.Gakisei)
                drData = dtbSource.NewRow()
                drData("Gaki") = itm.Gaki
                drData("NmGaki") = itm.NmGaki
                dtbSource.Rows.Add(drData)
            Next

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "Gaki"
            cmbObj.DisplayMember = "NmGaki"

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 学期コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">学期コンボボックス</param>
    ''' <remarks>学期コンボを作成する</remarks>
    Public Sub SetGakiNenCombo(ByRef cmbObj As ComControl.ComClassicComboBox)
        ' Adds a whole-year row after the regular terms.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("Gaki", Type.GetType("System.String"))
            dtbSource.Columns.Add("NmGaki", Type.GetType("System.String"))

            For Each itm As ComSys.SY_GAKI In SY.L_SY_GAKI.FindList(D_TC_INFO.Gakisei)
                drData = dtbSource.NewRow()
                drData("Gaki") = itm.Gaki
                drData("NmGaki") = itm.NmGaki
                dtbSource.Rows.Add(drData)
            Next

            drData = dtbSource.NewRow()
            ' Gaki 9 is the whole-year value. Writing the integer into the string column stores
            ' "9".
            drData("Gaki") = 9
            drData("NmGaki") = "年" & "　" & "間"
            dtbSource.Rows.Add(drData)

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "Gaki"
            cmbObj.DisplayMember = "NmGaki"

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 学期コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">学期コンボボックス</param>
    ''' <remarks>学期コンボを作成する</remarks>
    Public Sub SetGakiSelCombo(ByRef cmbObj As ComControl.ComClassicComboBox)
        ' Adds a "選択単元" row with Gaki 0 after the regular terms.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("Gaki", Type.GetType("System.String"))
            dtbSource.Columns.Add("NmGaki", Type.GetType("System.String"))

            For Each itm As ComSys.SY_GAKI In SY.L_SY_GAKI.FindList(D_TC_INFO.Gakisei)
                drData = dtbSource.NewRow()
                drData("Gaki") = itm.Gaki
                drData("NmGaki") = itm.NmGaki
                dtbSource.Rows.Add(drData)
            Next

            drData = dtbSource.NewRow()
            drData("Gaki") = 0
            drData("NmGaki") = "選択単元"
            dtbSource.Rows.Add(drData)

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "Gaki"
            cmbObj.DisplayMember = "NmGaki"

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Combines the two extras: the regular terms, then whole-year (9), then "選択単元" (0), in that
    ''' order.
    ''' </summary>
    Public Sub SetGakiNenSelCombo(ByRef cmbObj As ComControl.ComClassicComboBox)
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("Gaki", Type.GetType("System.String"))
            dtbSource.Columns.Add("NmGaki", Type.GetType("System.String"))

            For Each itm As ComSys.SY_GAKI In SY.L_SY_GAKI.FindList(D_TC_INFO.Gakisei)
                drData = dtbSource.NewRow()
                drData("Gaki") = itm.Gaki
                drData("NmGaki") = itm.NmGaki
                dtbSource.Rows.Add(drData)
            Next

            drData = dtbSource.NewRow()
            drData("Gaki") = 9
            drData("NmGaki") = "年" & "　" & "間"
            dtbSource.Rows.Add(drData)

            Dim newRow As DataRow
            newRow = dtbSource.NewRow()
            newRow("Gaki") = 0
            newRow("NmGaki") = "選択単元"
            dtbSource.Rows.Add(newRow)

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "Gaki"
            cmbObj.DisplayMember = "NmGaki"

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 学期コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">学期コンボボックス</param>
    ''' <remarks>学期コンボを作成する</remarks>
    Public Sub SetGakiSougouCombo(ByRef cmbObj As ComControl.ComClassicComboBox)
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("Gaki", Type.GetType("System.String"))
            dtbSource.Columns.Add("NmGaki", Type.GetType("System.String"))

            For Each itm As ComSys.SY_GAKI In SY.L_SY_GAKI.FindList(D_TC_INFO.Gakisei)
                drData = dtbSource.NewRow()
                drData("Gaki") = itm.Gaki
                drData("NmGaki") = itm.NmGaki
                dtbSource.Rows.Add(drData)
            Next

            drData = dtbSource.NewRow()
            drData("Gaki") = 9
            drData("NmGaki") = "総" & "　" & "合"
            ' InsertAt 0 puts this row at the top, while SetGakiNenCombo appends its Gaki 9 row at
            ' the bottom.
            dtbSource.Rows.InsertAt(drData, 0)

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "Gaki"
            cmbObj.DisplayMember = "NmGaki"

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 月コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj"></param>
    ''' <remarks>月コンボを作成する</remarks>
    Public Sub SetMonthCombo(ByRef cmbObj As ComControl.ComClassicComboBox, ByVal Gaki As String)
        ' Month values are positions in the school year: 1 means April of G_Nendo and 12 means
        ' March of the next year. The range comes from the term in Gaki and the teacher's term
        ' system.
        Dim dtbSource As DataTable
        Dim drData As DataRow

        Try
            With Me
                dtbSource = New DataTable
                dtbSource.Columns.Add("Month", Type.GetType("System.String"))
                dtbSource.Columns.Add("NmMonth", Type.GetType("System.String"))
                Dim fMonth As Integer = -1
                Dim tMonth As Integer = -1

                ' An empty Gaki, an unknown Gakisei, or a term number with no case here (for
                ' example 3 under a two-term system) leaves fMonth at -1. The bound table is then
                ' empty.
                If Not String.IsNullOrEmpty(Gaki) Then
                    Select Case .D_TC_INFO.Gakisei.ToString
                        Case InputCharTypeExtend.ToID(ComShare.CS.clsCst.学期制.年3学期制)
                            Select Case CInt(Gaki)
                                Case 1
                                    ' gfncEmptyCnvInt is tested as a string. An empty result means
                                    ' the teacher has no custom bound, so the default is used. The
                                    ' three-term defaults are 1-4, 5-9 and 10-12.
                                    If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.F1)) Then
                                        fMonth = 1
                                    Else
                                        fMonth = CInt(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.F1))
                                    End If
                                    If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.T1)) Then
                                        tMonth = 4
                                    Else
                                        tMonth = CInt(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.T1))
                                    End If

                                Case 2
                                    If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.F2)) Then
                                        fMonth = 5
                                    Else
                                        fMonth = CInt(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.F2))
                                    End If
                                    If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.T2)) Then
                                        tMonth = 9
                                    Else
                                        tMonth = CInt(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.T2))
                                    End If

                                Case 3
                                    If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.F3)) Then
                                        fMonth = 10
                                    Else
                                        fMonth = CInt(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.F3))
                                    End If
                                    If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.T3)) Then
                                        tMonth = 12
                                    Else
                                        tMonth = CInt(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.T3))
                                    End If

                            End Select
                        ' Two-term and 前期前半後半 systems share the defaults 1-6 and 7-12, still
                        ' overridable through F1/T1 and F2/T2.
                        Case InputCharTypeExtend.ToID(ComShare.CS.clsCst.学期制.年2学期制), InputCharTypeExtend.ToID(ComShare.CS.clsCst.学期制.前期前半後半制)
                            Select Case CInt(Gaki)
                                Case 1
                                    If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.F1)) Then
                                        fMonth = 1
                                    Else
                                        fMonth = CInt(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.F1))
                                    End If
                                    If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.T1)) Then
                                        tMonth = 6
                                    Else
                                        tMonth = CInt(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.T1))
                                    End If

                                Case 2
                                    If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.F2)) Then
                                        fMonth = 7
                                    Else
                                        fMonth = CInt(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.F2))
                                    End If
                                    If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.T2)) Then
                                        tMonth = 12
                                    Else
                                        tMonth = CInt(ComShare.clsUtil.gfncEmptyCnvInt(.D_TC_INFO.T2))
                                    End If
                            End Select
                    End Select
                End If

                ' Months are listed only when both ends were set. If fMonth is greater than tMonth
                ' the loop runs zero times.
                If fMonth <> -1 AndAlso tMonth <> -1 Then
                    For i As Integer = fMonth To tMonth
                        drData = dtbSource.NewRow()
                        drData("Month") = i
                        Select Case i
                            Case 1, 2, 3, 4, 5, 6, 7, 8, 9
                                ' Positions 1-9 map to calendar months 4-12 of G_Nendo. For
                                ' G_Nendo N and i = 2 the text is full-width "N年６月".
                                drData("NmMonth") = StrConv(G_Nendo.ToString, VbStrConv.Wide) & "年" & StrConv((i + 3).ToString, VbStrConv.Wide) & "月"
                            Case 10, 11, 12
                                ' Positions 10-12 map to calendar months 1-3 of the next year. i =
                                ' 10 gives full-width "(N+1)年１月". StrConv Wide turns the digits
                                ' full-width.
                                drData("NmMonth") = StrConv((G_Nendo + 1).ToString, VbStrConv.Wide) & "年" & StrConv((i - 9).ToString, VbStrConv.Wide) & "月"
                        End Select
                        dtbSource.Rows.Add(drData)
                    Next
                End If
            End With

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "Month"
            cmbObj.DisplayMember = "NmMonth"

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 日コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">日コンボボックス</param>
    ''' <remarks>日コンボを作成する</remarks>
    Public Sub SetDayCombo(ByRef cmbObj As ComControl.ComClassicComboBox, ByVal Month As String)
        ' Lists the days of one month given as a school-year position, using the same mapping as
        ' SetMonthCombo.
        Dim dtbSource As DataTable
        Dim drData As DataRow

        Dim DateFr As String
        Dim DateTo As String

        Try
            With Me
                dtbSource = New DataTable
                dtbSource.Columns.Add("Day", Type.GetType("System.String"))
                dtbSource.Columns.Add("NmDay", Type.GetType("System.String"))
                DateFr = String.Empty
                DateTo = String.Empty

                If Not String.IsNullOrEmpty(Month) Then
                    Select Case CInt(Month)
                        Case 1, 2, 3, 4, 5, 6, 7, 8, 9
                            ' For position 2 and G_Nendo N, DateFr is "N/05/01". The year is
                            ' padded to four digits and the month to two.
                            DateFr = G_Nendo.ToString.PadLeft(4, "0"c) & "/" & (CInt(Month) + 3).ToString.PadLeft(2, "0"c) & "/01"
                            ' The last day is found by going one month ahead and one day back,
                            ' e.g. "N/05/01" gives "N/05/31".
                            DateTo = CDate(DateFr).AddMonths(1).AddDays(-1).ToString("yyyy/MM/dd")
                        Case 10, 11, 12
                            ' Positions 10-12 fall in the next calendar year, so position 11
                            ' becomes February of N+1 and ends on the 28th or 29th.
                            DateFr = (G_Nendo + 1).ToString.PadLeft(4, "0"c) & "/" & (CInt(Month) - 9).ToString.PadLeft(2, "0"c) & "/01"
                            DateTo = CDate(DateFr).AddMonths(1).AddDays(-1).ToString("yyyy/MM/dd")
                    End Select
                End If

                If Not String.IsNullOrEmpty(DateFr) AndAlso Not String.IsNullOrEmpty(DateTo) Then
                    ' The day numbers run from 1 to the last day. Each value is the plain number
                    ' and each text the full-width digits.
                    For i As Integer = CDate(DateFr).Day To CDate(DateTo).Day
                        drData = dtbSource.NewRow()
                        drData("Day") = i
                        drData("NmDay") = StrConv(i.ToString, VbStrConv.Wide)
                        dtbSource.Rows.Add(drData)
                    Next
                End If
            End With

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "Day"
            cmbObj.DisplayMember = "NmDay"

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 教科コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">教科コンボボックス</param>
    ''' <remarks>教科コンボを作成する</remarks>
    Public Sub SetSubjectCombo(ByRef cmbObj As ComControl.ComClassicComboBox)
        ' Lists the subjects from SY that can be used for G_Nen, excluding 道徳.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("SubjectCd", Type.GetType("System.String"))
            dtbSource.Columns.Add("SubjectNm", Type.GetType("System.String"))

            For Each itm As ComSys.SY_SUBJECT In SY.L_SY_SUBJECT.LIST
                ' Here the subject code is compared with the enum directly. The other builders
                ' convert it through ToID and CInt.
                If itm.SubjectCd = ComShare.CS.clsCst.教科コード.道徳 Then
                    Continue For
                End If
                ' A subject is kept when CheckUseSubject allows it for G_Nen and the teacher
                ' either is not a specialist or has a specialist assignment for G_Nen and that
                ' subject. The code relies on FindData returning a record, not Nothing, when none
                ' exists.
                If (ComShare.clsUtil.CheckUseSubject(G_Nen, itm.SubjectCd.ToString)) AndAlso (D_TC_INFO.TeacherKbn <> CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.専科)) OrElse Not String.IsNullOrEmpty(L_TC_SENKA.FindData(G_Nen, itm.SubjectCd).TeacherId)) Then
                    drData = dtbSource.NewRow()
                    drData("SubjectCd") = itm.SubjectCd.ToString
                    drData("SubjectNm") = itm.SubjectNm
                    dtbSource.Rows.Add(drData)
                End If
            Next

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "SubjectCd"
            cmbObj.DisplayMember = "SubjectNm"

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 教科コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">教科コンボボックス</param>
    ''' <remarks>教科コンボを作成する(考査用)</remarks>
    Public Sub Set4SubjectCombo(ByRef cmbObj As ComControl.ComClassicComboBox)
        ' Builds the subject list used for tests.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("SubjectCd", Type.GetType("System.String"))
            dtbSource.Columns.Add("SubjectNm", Type.GetType("System.String"))

            ' Starts from SY's test subjects for G_Nen and keeps only 国語, 社会, 算数, 理科 and 道徳. It
            ' then applies the same usage and specialist filter as SetSubjectCombo.
            For Each itm As ComSys.SY_SUBJECT In SY.L_SY_SUBJECT.GetTestSubject(False, G_Nen)
                If itm.SubjectCd <> CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.国語)) AndAlso _
                    itm.SubjectCd <> CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.社会)) AndAlso _
                    itm.SubjectCd <> CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.算数)) AndAlso _
                    itm.SubjectCd <> CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.理科)) AndAlso _
                    itm.SubjectCd <> CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.道徳)) Then
                    Continue For
                End If
                ' For a specialist, a subject survives only if L_TC_SENKA holds a non-empty
                ' TeacherId for G_Nen and that subject.
                If (ComShare.clsUtil.CheckUseSubject(G_Nen, itm.SubjectCd.ToString)) AndAlso (D_TC_INFO.TeacherKbn <> CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.専科)) OrElse Not String.IsNullOrEmpty(L_TC_SENKA.FindData(G_Nen, itm.SubjectCd).TeacherId)) Then
                    drData = dtbSource.NewRow()
                    drData("SubjectCd") = itm.SubjectCd.ToString
                    drData("SubjectNm") = itm.SubjectNm
                    dtbSource.Rows.Add(drData)
                End If
            Next

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "SubjectCd"
            cmbObj.DisplayMember = "SubjectNm"

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' 教科コンボを作成（国語・算数のみ）
    ''' </summary>
    ''' <param name="cmbObj">教科コンボボックス</param>
    ''' <remarks>教科コンボを作成する</remarks>
    Public Sub Set2SubjectCombo(ByRef cmbObj As ComControl.ComClassicComboBox)
        ' Unlike Set4SubjectCombo, this starts from the full subject list and keeps only 国語 and
        ' 算数, before the same usage and specialist filter.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("SubjectCd", Type.GetType("System.String"))
            dtbSource.Columns.Add("SubjectNm", Type.GetType("System.String"))

            For Each itm As ComSys.SY_SUBJECT In SY.L_SY_SUBJECT.LIST
                If itm.SubjectCd <> CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.国語)) AndAlso _
                    itm.SubjectCd <> CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.算数)) Then
                    Continue For
                End If
                If (ComShare.clsUtil.CheckUseSubject(G_Nen, itm.SubjectCd.ToString)) AndAlso (D_TC_INFO.TeacherKbn <> CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.専科)) OrElse Not String.IsNullOrEmpty(L_TC_SENKA.FindData(G_Nen, itm.SubjectCd).TeacherId)) Then
                    drData = dtbSource.NewRow()
                    drData("SubjectCd") = itm.SubjectCd.ToString
                    drData("SubjectNm") = itm.SubjectNm
                    dtbSource.Rows.Add(drData)
                End If
            Next

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "SubjectCd"
            cmbObj.DisplayMember = "SubjectNm"

        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "評価項目グループ"

    ''' <summary>
    ''' 評価項目コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">評価項目コンボボックス</param>
    Public Sub SetGkatsuCombo(ByRef cmbObj As ComControl.ComClassicComboBox2, Value As String)
        ' Lists the distinct-by-row Gkatsu entries of the evaluation items and makes sure Value is
        ' present and selected. Duplicate Gkatsu values produce duplicate rows.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Dim addSource As Boolean = False
        Dim idx As Integer = -1
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("Gkatsu", Type.GetType("System.String"))
            dtbSource.Columns.Add("GkatsuNm", Type.GetType("System.String"))

            Dim cnt As Integer = 0

            ' Empty Gkatsu values are skipped, so cnt equals the row index of each added row. When
            ' Value occurs more than once, idx ends on the last match.
            For Each itm As TC_KOMOKU In L_TC_KOMOKU.LIST
                If Not String.IsNullOrEmpty(itm.Gkatsu) Then
                    drData = dtbSource.NewRow()
                    drData("Gkatsu") = itm.Gkatsu
                    drData("GkatsuNm") = itm.Gkatsu
                    dtbSource.Rows.Add(drData)
                    If Value = itm.Gkatsu Then
                        addSource = True
                        idx = cnt
                    End If
                    cnt = cnt + 1
                End If
            Next

            ' A non-empty Value missing from the items is appended as an extra row. For items "A",
            ' "", "B" and Value "C" the rows are A, B, C.
            If Not String.IsNullOrEmpty(Value) AndAlso addSource = False Then
                drData = dtbSource.NewRow()
                drData("Gkatsu") = Value
                drData("GkatsuNm") = Value
                dtbSource.Rows.Add(drData)
            End If

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "Gkatsu"
            cmbObj.DisplayMember = "GkatsuNm"
            ' An empty Value clears the text. A found Value selects its row. An appended Value
            ' selects the last row, so in the "C" example SelectedIndex is 2.
            If String.IsNullOrEmpty(Value) Then
                cmbObj.Text = String.Empty
            ElseIf addSource = True Then
                cmbObj.SelectedIndex = idx
            Else
                cmbObj.SelectedIndex = dtbSource.Rows.Count - 1
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 評価項目コンボを作成。
    ''' </summary>
    ''' <param name="Items">評価項目コンボボックスItems</param>
    ''' <param name="ItemData">評価項目コンボボックスItemData</param>
    Public Sub SetGkatsuCombo(ByRef Items() As String, ByRef ItemData() As String, Value As String)
        ' Fills parallel Items and ItemData arrays, both with the same Gkatsu text, for controls
        ' that take arrays rather than a table.
        Dim addSource As Boolean = False
        Try
            Dim cnt As Integer = 0
            ' Both arrays are first resized to one slot, keeping their first element. With no
            ' non-empty items and an empty Value, each result has length 1 and holds that kept
            ' element, or Nothing for a fresh array.
            ReDim Preserve Items(cnt)
            ReDim Preserve ItemData(cnt)

            For Each itm As TC_KOMOKU In L_TC_KOMOKU.LIST
                If Not String.IsNullOrEmpty(itm.Gkatsu) Then
                    ReDim Preserve Items(cnt)
                    ReDim Preserve ItemData(cnt)
                    Items(cnt) = itm.Gkatsu
                    ItemData(cnt) = itm.Gkatsu
                    If Value = itm.Gkatsu Then
                        addSource = True
                    End If
                    cnt = cnt + 1
                End If
            Next

            ' As in the combo overload, an unknown non-empty Value is appended. With items "A",
            ' "B" and Value "C" both arrays become A, B, C. These array versions select nothing.
            If Not String.IsNullOrEmpty(Value) AndAlso addSource = False Then
                ReDim Preserve Items(cnt)
                ReDim Preserve ItemData(cnt)
                Items(cnt) = Value
                ItemData(cnt) = Value
                cnt = cnt + 1
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 評価項目コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">評価項目コンボボックス</param>
    Public Sub SetJkatsuCombo(ByRef cmbObj As ComControl.ComClassicComboBox2, Value As String)
        ' Same pattern as the Gkatsu combo, applied to the Jkatsu field: non-empty values in item
        ' order, Value appended if absent, then the selection chosen by Value.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Dim addSource As Boolean = False
        Dim idx As Integer = -1
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("Jkatsu", Type.GetType("System.String"))
            dtbSource.Columns.Add("JkatsuNm", Type.GetType("System.String"))

            Dim cnt As Integer = 0

            For Each itm As TC_KOMOKU In L_TC_KOMOKU.LIST
                If Not String.IsNullOrEmpty(itm.Jkatsu) Then
                    drData = dtbSource.NewRow()
                    drData("Jkatsu") = itm.Jkatsu
                    drData("JkatsuNm") = itm.Jkatsu
                    dtbSource.Rows.Add(drData)
                    If Value = itm.Jkatsu Then
                        addSource = True
                        idx = cnt
                    End If
                    cnt = cnt + 1
                End If
            Next

            If Not String.IsNullOrEmpty(Value) AndAlso addSource = False Then
                drData = dtbSource.NewRow()
                drData("Jkatsu") = Value
                drData("JkatsuNm") = Value
                dtbSource.Rows.Add(drData)
            End If

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "Jkatsu"
            cmbObj.DisplayMember = "JkatsuNm"
            ' Empty Value clears the text, a matched Value selects its last matching row, and an
            ' appended Value is the final row.
            If String.IsNullOrEmpty(Value) Then
                cmbObj.Text = String.Empty
            ElseIf addSource = True Then
                cmbObj.SelectedIndex = idx
            Else
                cmbObj.SelectedIndex = dtbSource.Rows.Count - 1
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 評価項目コンボを作成。
    ''' </summary>
    ''' <param name="Items">評価項目コンボボックスItems</param>
    ''' <param name="ItemData">評価項目コンボボックスItemData</param>
    Public Sub SetJkatsuCombo(ByRef Items() As String, ByRef ItemData() As String, Value As String)
        ' Array form for Jkatsu. Both arrays start with one slot, gain one slot per non-empty
        ' Jkatsu, and get a final slot for an absent non-empty Value.
        Dim addSource As Boolean = False
        Try
            Dim cnt As Integer = 0
            ReDim Preserve Items(cnt)
            ReDim Preserve ItemData(cnt)

            For Each itm As TC_KOMOKU In L_TC_KOMOKU.LIST
                If Not String.IsNullOrEmpty(itm.Jkatsu) Then
                    ReDim Preserve Items(cnt)
                    ReDim Preserve ItemData(cnt)
                    Items(cnt) = itm.Jkatsu
                    ItemData(cnt) = itm.Jkatsu
                    If Value = itm.Jkatsu Then
                        addSource = True
                    End If
                    cnt = cnt + 1
                End If
            Next

            If Not String.IsNullOrEmpty(Value) AndAlso addSource = False Then
                ReDim Preserve Items(cnt)
                ReDim Preserve ItemData(cnt)
                Items(cnt) = Value
                ItemData(cnt) = Value
                cnt = cnt + 1
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 評価項目コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">評価項目コンボボックス</param>
    Public Sub SetCkatsuCombo(ByRef cmbObj As ComControl.ComClassicComboBox2, Value As String)
        ' Ckatsu version of the same builder. Rows keep item order, and the selection rule is
        ' identical to the Gkatsu combo.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Dim addSource As Boolean = False
        Dim idx As Integer = -1
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("Ckatsu", Type.GetType("System.String"))
            dtbSource.Columns.Add("CkatsuNm", Type.GetType("System.String"))

            Dim cnt As Integer = 0

            For Each itm As TC_KOMOKU In L_TC_KOMOKU.LIST
                If Not String.IsNullOrEmpty(itm.Ckatsu) Then
                    drData = dtbSource.NewRow()
                    drData("Ckatsu") = itm.Ckatsu
                    drData("CkatsuNm") = itm.Ckatsu
                    dtbSource.Rows.Add(drData)
                    If Value = itm.Ckatsu Then
                        addSource = True
                        idx = cnt
                    End If
                    cnt = cnt + 1
                End If
            Next

            If Not String.IsNullOrEmpty(Value) AndAlso addSource = False Then
                drData = dtbSource.NewRow()
                drData("Ckatsu") = Value
                drData("CkatsuNm") = Value
                dtbSource.Rows.Add(drData)
            End If

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "Ckatsu"
            cmbObj.DisplayMember = "CkatsuNm"
            If String.IsNullOrEmpty(Value) Then
                cmbObj.Text = String.Empty
            ElseIf addSource = True Then
                cmbObj.SelectedIndex = idx
            Else
                cmbObj.SelectedIndex = dtbSource.Rows.Count - 1
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 評価項目コンボを作成。
    ''' </summary>
    ''' <param name="Items">評価項目コンボボックスItems</param>
    ''' <param name="ItemData">評価項目コンボボックスItemData</param>
    Public Sub SetCkatsuCombo(ByRef Items() As String, ByRef ItemData() As String, Value As String)
        ' Array form for Ckatsu, with the same resizing and appending rules as the Gkatsu array
        ' overload.
        Dim addSource As Boolean = False
        Try
            Dim cnt As Integer = 0
            ReDim Preserve Items(cnt)
            ReDim Preserve ItemData(cnt)

            For Each itm As TC_KOMOKU In L_TC_KOMOKU.LIST
                If Not String.IsNullOrEmpty(itm.Ckatsu) Then
                    ReDim Preserve Items(cnt)
                    ReDim Preserve ItemData(cnt)
                    Items(cnt) = itm.Ckatsu
                    ItemData(cnt) = itm.Ckatsu
                    If Value = itm.Ckatsu Then
                        addSource = True
                    End If
                    cnt = cnt + 1
                End If
            Next

            If Not String.IsNullOrEmpty(Value) AndAlso addSource = False Then
                ReDim Preserve Items(cnt)
                ReDim Preserve ItemData(cnt)
                Items(cnt) = Value
                ItemData(cnt) = Value
                cnt = cnt + 1
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 評価項目コンボを作成。
    ''' </summary>
    ''' <param name="cmbObj">評価項目コンボボックス</param>
    Public Sub SetGyojiCombo(ByRef cmbObj As ComControl.ComClassicComboBox2, Value As String)
        ' Gyoji version of the builder. Only non-empty Gyoji values become rows.
        Dim dtbSource As DataTable
        Dim drData As DataRow
        Dim addSource As Boolean = False
        Dim idx As Integer = -1
        Try
            dtbSource = New DataTable
            dtbSource.Columns.Add("Gyoji", Type.GetType("System.String"))
            dtbSource.Columns.Add("GyojiNm", Type.GetType("System.String"))

            Dim cnt As Integer = 0

            For Each itm As TC_KOMOKU In L_TC_KOMOKU.LIST
                If Not String.IsNullOrEmpty(itm.Gyoji) Then
                    drData = dtbSource.NewRow()
                    drData("Gyoji") = itm.Gyoji
                    drData("GyojiNm") = itm.Gyoji
                    dtbSource.Rows.Add(drData)
                    If Value = itm.Gyoji Then
                        addSource = True
                        idx = cnt
                    End If
                    cnt = cnt + 1
                End If
            Next

            If Not String.IsNullOrEmpty(Value) AndAlso addSource = False Then
                drData = dtbSource.NewRow()
                drData("Gyoji") = Value
                drData("GyojiNm") = Value
                dtbSource.Rows.Add(drData)
            End If

            cmbObj.CreateList(dtbSource)
            cmbObj.ValueMember = "Gyoji"
            cmbObj.DisplayMember = "GyojiNm"
            ' The selection step must follow CreateList, since SelectedIndex refers to rows of the
            ' table just bound.
            If String.IsNullOrEmpty(Value) Then
                cmbObj.Text = String.Empty
            ElseIf addSource = True Then
                cmbObj.SelectedIndex = idx
            Else
                cmbObj.SelectedIndex = dtbSource.Rows.Count - 1
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 評価項目コンボを作成。
    ''' </summary>
    ''' <param name="Items">評価項目コンボボックスItems</param>
    ''' <param name="ItemData">評価項目コンボボックスItemData</param>
    Public Sub SetGyojiCombo(ByRef Items() As String, ByRef ItemData() As String, Value As String)
        ' Array form for Gyoji. When Value is found among the items, the arrays hold exactly the
        ' non-empty Gyoji values.
        Dim addSource As Boolean = False
        Try
            Dim cnt As Integer = 0
            ReDim Preserve Items(cnt)
            ReDim Preserve ItemData(cnt)

            For Each itm As TC_KOMOKU In L_TC_KOMOKU.LIST
                If Not String.IsNullOrEmpty(itm.Gyoji) Then
                    ReDim Preserve Items(cnt)
                    ReDim Preserve ItemData(cnt)
                    Items(cnt) = itm.Gyoji
                    ItemData(cnt) = itm.Gyoji
                    If Value = itm.Gyoji Then
                        addSource = True
                    End If
                    cnt = cnt + 1
                End If
            Next

            If Not String.IsNullOrEmpty(Value) AndAlso addSource = False Then
                ReDim Preserve Items(cnt)
                ReDim Preserve ItemData(cnt)
                Items(cnt) = Value
                ItemData(cnt) = Value
                cnt = cnt + 1
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' 専科担当かどうかを返す関数
    ''' </summary>
    ''' <param name="prmSubjectCd">教科コード</param>
    ''' <returns></returns>
    Public Function CheckSenkaSubject(ByVal prmSubjectCd As Integer) As Boolean
        ' True when the specialist list has an assignment with a non-empty TeacherId for the
        ' global G_Nen and the given subject.
        If String.IsNullOrEmpty(L_TC_SENKA.FindData(G_Nen, prmSubjectCd).TeacherId) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' 専科担当かどうかを返す関数
    ''' </summary>
    ''' <param name="prmNen"></param>
    ''' <param name="prmSubjectCd">教科コード</param>
    ''' <returns></returns>
    Public Function CheckSenkaSubject(ByVal prmNen As Integer, ByVal prmSubjectCd As Integer) As Boolean
        ' Same check with an explicit year instead of G_Nen.
        If String.IsNullOrEmpty(L_TC_SENKA.FindData(prmNen, prmSubjectCd).TeacherId) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' 専科担当かどうかを返す関数(学年関係なくチェック)
    ''' </summary>
    ''' <param name="prmSubjectCd">教科コード</param>
    ''' <returns></returns>
    Public Function CheckSenkaSubjectEx(ByVal prmSubjectCd As Integer) As Boolean
        ' Scans every assignment regardless of year and returns on the first one with the subject.
        ' An empty list gives False.
        For Each itm As TC_SENKA In L_TC_SENKA.LIST
            If itm.SubjectCd = prmSubjectCd Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' クラスが存在するか否か判定する。
    ''' </summary>
    ''' <param name="prmNen">学年</param>
    ''' <param name="prmClassKbn">クラス区分</param>
    ''' <returns>True : 存在する, False : 存在しない</returns>
    ''' <remarks>クラスが存在するかを判定する</remarks>
    Public Shared Function ExistKumi(ByVal prmDB As ComLib.DB.clsDB, ByVal prmNen As Integer, ByVal prmKumi As String, ByVal prmSubjectCd As Integer, ByVal prmClassKbn As ComShare.CS.clsCst.クラス区分) As Boolean
        ' Runs a SELECT on M_Class and reports whether any row matches. It is Shared, so it takes
        ' its connection as a parameter, but it still reads G_TeacherId.
        Dim ret As Boolean = False
        Dim dtbData As DataTable = Nothing
        Try
            Dim sb As New Text.StringBuilder
            sb.AppendLine(" SELECT ")
            sb.AppendLine("      A.ClassId ")
            sb.AppendLine(" FROM ")
            sb.AppendLine("     M_Class A ")
            ' A subject code of -1 means no subject: the M_SENKA_TANTO join and the SubjectCd
            ' condition are both left out.
            If prmSubjectCd <> -1 Then
                sb.AppendLine(" INNER JOIN ")
                sb.AppendLine("     M_SENKA_TANTO B ")
                sb.AppendLine(" ON ")
                sb.AppendLine("     A.TeacherId = B.TeacherId ")
                sb.AppendLine(" AND ")
                sb.AppendLine("     A.Nendo = B.Nendo ")
                sb.AppendLine(" AND ")
                sb.AppendLine("     A.Nen = B.Nen ")
            End If
            sb.AppendLine(" WHERE ")
            ' "0 = 0" lets every later condition start with AND, whichever optional parts are
            ' added.
            sb.AppendLine("     0 = 0 ")
            ' When a teacher is logged in, that teacher's own classes are excluded, so only
            ' clashes with other teachers count.
            If Not String.IsNullOrEmpty(G_TeacherId) Then
                sb.AppendLine(" AND ")
                sb.AppendLine("     A.TeacherId <> " & ComShare.clsUtil.gfncNullCnvStr(G_TeacherId))
            End If
            sb.AppendLine(" AND ")
            sb.AppendLine("     A.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            sb.AppendLine(" AND ")
            sb.AppendLine("     A.Kumi = " & ComShare.clsUtil.gfncNullCnvStr(prmKumi))
            If prmSubjectCd <> -1 Then
                sb.AppendLine(" AND ")
                sb.AppendLine("     B.SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(prmSubjectCd.ToString()))
            End If
            ' The three listed class kinds become ClassKbn 0, 1 and 2. Any other value adds no
            ' ClassKbn condition, so all kinds match.
            Select Case prmClassKbn
                Case ComShare.CS.clsCst.クラス区分.通常クラス
                    sb.AppendLine(" AND ")
                    sb.AppendLine("     A.ClassKbn = 0 ")
                Case ComShare.CS.clsCst.クラス区分.専科クラス
                    sb.AppendLine(" AND ")
                    sb.AppendLine("     A.ClassKbn = 1 ")
                Case ComShare.CS.clsCst.クラス区分.予備クラス
                    sb.AppendLine(" AND ")
                    sb.AppendLine("     A.ClassKbn = 2 ")
            End Select
            dtbData = prmDB.Fill(sb.ToString())
            If dtbData.Rows.Count > 0 Then ret = True
        Catch ex As Exception
            Throw
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' クラスが存在するか否か判定する。(新規登録の際に新規入力で登録しようとしているクラスが選択中の教科で存在するか否か検査する)
    ''' </summary>
    ''' <param name="prmNen">学年</param>
    ''' <param name="prmClassKbn">クラス区分</param>
    ''' <returns>True : 存在する, False : 存在しない</returns>
    ''' <remarks>クラスが存在するかを判定する</remarks>
    Public Shared Function ExistKumiSinki(ByVal prmDB As ComLib.DB.clsDB, ByVal prmNen As Integer, ByVal prmKumi As String, ByVal prmSubjectCd As Integer, ByVal prmClassKbn As ComShare.CS.clsCst.クラス区分) As Boolean
        ' Same query as ExistKumi except that the logged-in teacher's own classes are not
        ' excluded. A class the current teacher already has also makes it return True.
        Dim ret As Boolean = False
        Dim dtbData As DataTable = Nothing
        Try
            Dim sb As New Text.StringBuilder
            sb.AppendLine(" SELECT ")
            sb.AppendLine("      A.ClassId ")
            sb.AppendLine(" FROM ")
            sb.AppendLine("     M_Class A ")
            If prmSubjectCd <> -1 Then
                sb.AppendLine(" INNER JOIN ")
                sb.AppendLine("     M_SENKA_TANTO B ")
                sb.AppendLine(" ON ")
                sb.AppendLine("     A.TeacherId = B.TeacherId ")
                sb.AppendLine(" AND ")
                sb.AppendLine("     A.Nendo = B.Nendo ")
                sb.AppendLine(" AND ")
                sb.AppendLine("     A.Nen = B.Nen ")
            End If
            sb.AppendLine(" WHERE ")
            sb.AppendLine("     0 = 0 ")
            'ここの PHP Module_common.php function existKumiSinki と等しくすること
            sb.AppendLine(" AND ")
            sb.AppendLine("     A.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            sb.AppendLine(" AND ")
            sb.AppendLine("     A.Kumi = " & ComShare.clsUtil.gfncNullCnvStr(prmKumi))
            If prmSubjectCd <> -1 Then
                sb.AppendLine(" AND ")
                sb.AppendLine("     B.SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(prmSubjectCd.ToString()))
            End If
            Select Case prmClassKbn
                Case ComShare.CS.clsCst.クラス区分.通常クラス
                    sb.AppendLine(" AND ")
                    sb.AppendLine("     A.ClassKbn = 0 ")
                Case ComShare.CS.clsCst.クラス区分.専科クラス
                    sb.AppendLine(" AND ")
                    sb.AppendLine("     A.ClassKbn = 1 ")
                Case ComShare.CS.clsCst.クラス区分.予備クラス
                    sb.AppendLine(" AND ")
                    sb.AppendLine("     A.ClassKbn = 2 ")
            End Select
            ' Fill returns the matching rows. Only whether there is at least one matters.
            dtbData = prmDB.Fill(sb.ToString())
            If dtbData.Rows.Count > 0 Then ret = True
        Catch ex As Exception
            Throw
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' 出欠登録で指定された月が処理月の対象かを返す
    ''' </summary>
    ''' <param name="prmMonth">判定する月</param>
    ''' <returns>True:処理対象月</returns>
    Public Function SyuketsuMonthYuko(ByVal prmMonth As Integer) As Boolean
        ' The constants index Term: entries 0-1, 2-3 and 4-5 hold the start and end month
        ' positions of terms 1, 2 and 3.
        Const FMonth1 As Integer = 0
        Const TMonth1 As Integer = 1
        Const FMonth2 As Integer = 2
        Const TMonth2 As Integer = 3
        Const FMonth3 As Integer = 4
        Const TMonth3 As Integer = 5

        Dim ret As Boolean = False

        Dim Term(5) As Integer

        ' Gakisei is compared as an integer here, unlike the string comparison in SetMonthCombo. A
        ' term system not listed leaves ret False.
        Select Case D_TC_INFO.Gakisei
            Case CInt(InputCharTypeExtend.ToID(ComShare.CS.clsCst.学期制.年3学期制))
                ' Three-term defaults are 1-4, 6-9 and 10-12. With every F/T empty, prmMonth 5
                ' matches no range and gives False, while 6 gives True.
                If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(D_TC_INFO.F1)) Then
                    Term(FMonth1) = 1
                Else
                    ' A non-empty bound is assigned straight from D_TC_INFO, relying on implicit
                    ' conversion to Integer.
                    Term(FMonth1) = D_TC_INFO.F1
                End If
                If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(D_TC_INFO.T1)) Then
                    Term(TMonth1) = 4
                Else
                    Term(TMonth1) = D_TC_INFO.T1
                End If

                If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(D_TC_INFO.F2)) Then
                    Term(FMonth2) = 6
                Else
                    Term(FMonth2) = D_TC_INFO.F2
                End If
                If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(D_TC_INFO.T2)) Then
                    Term(TMonth2) = 9
                Else
                    Term(TMonth2) = D_TC_INFO.T2
                End If

                If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(D_TC_INFO.F3)) Then
                    Term(FMonth3) = 10
                Else
                    Term(FMonth3) = D_TC_INFO.F3
                End If
                If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(D_TC_INFO.T3)) Then
                    Term(TMonth3) = 12
                Else
                    Term(TMonth3) = D_TC_INFO.T3
                End If

                ' A month counts when it lies inclusively inside any term's range. The ranges are
                ' not checked for order or overlap.
                If (Term(FMonth1) <= prmMonth AndAlso prmMonth <= Term(TMonth1)) OrElse _
                   (Term(FMonth2) <= prmMonth AndAlso prmMonth <= Term(TMonth2)) OrElse _
                   (Term(FMonth3) <= prmMonth AndAlso prmMonth <= Term(TMonth3)) Then
                    ret = True
                End If

            ' Two-term and 前期前半後半 defaults are 1-4 and 5-12, which differ from the 1-6 and 7-12
            ' defaults in SetMonthCombo. Only Term(0) to Term(3) are used.
            Case CInt(InputCharTypeExtend.ToID(ComShare.CS.clsCst.学期制.前期前半後半制)), CInt(InputCharTypeExtend.ToID(ComShare.CS.clsCst.学期制.年2学期制))
                If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(D_TC_INFO.F1)) Then
                    Term(FMonth1) = 1
                Else
                    Term(FMonth1) = D_TC_INFO.F1
                End If
                If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(D_TC_INFO.T1)) Then
                    Term(TMonth1) = 4
                Else
                    Term(TMonth1) = D_TC_INFO.T1
                End If

                If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(D_TC_INFO.F2)) Then
                    Term(FMonth2) = 5
                Else
                    Term(FMonth2) = D_TC_INFO.F2
                End If
                If String.IsNullOrEmpty(ComShare.clsUtil.gfncEmptyCnvInt(D_TC_INFO.T2)) Then
                    Term(TMonth2) = 12
                Else
                    Term(TMonth2) = D_TC_INFO.T2
                End If

                If (Term(FMonth1) <= prmMonth AndAlso prmMonth <= Term(TMonth1)) OrElse _
                   (Term(FMonth2) <= prmMonth AndAlso prmMonth <= Term(TMonth2)) Then
                    ret = True
                End If

        End Select

        Return ret
    End Function

    ''' <summary>
    ''' M_TANGEN_MINIテーブル、M_KANTEN_MINIテーブル削除
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmMiniKbn"></param>
    ''' <remarks></remarks>
    Public Sub DeleteM_TANGEN_MINI(ByVal prmDB As ComLib.DB.clsDB, ByVal prmGaki As Integer, ByVal prmMiniKbn As Integer, ByVal prmSubjectCd As Integer)
        ' Deletes one set of mini test units (teacher, school year, year, term, mini kind,
        ' subject) together with their viewpoints. The teacher, school year and year come from the
        ' globals.
        Try
            Dim strSQL As New System.Text.StringBuilder
            '-----------------------------------
            'M_KANTEN_MINIテーブル削除
            '-----------------------------------
            strSQL = New System.Text.StringBuilder
            ' The viewpoints must go first. Their condition selects TangenCd through a subquery on
            ' M_TANGEN_MINI, which would find nothing once the units were deleted.
            strSQL.AppendLine(" DELETE FROM M_KANTEN_MINI ")
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TangenCd IN (")
            strSQL.AppendLine("         SELECT")
            strSQL.AppendLine("             TangenCd")
            strSQL.AppendLine("         FROM")
            strSQL.AppendLine("             M_TANGEN_MINI")
            strSQL.AppendLine("         WHERE ")
            strSQL.AppendLine("             0 = 0 ")
            strSQL.AppendLine("         AND ")
            strSQL.AppendLine("             TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(G_TeacherId))
            strSQL.AppendLine("         AND ")
            strSQL.AppendLine("             Nendo = " & ComShare.clsUtil.gfncNullCnvInt(G_Nendo.ToString()))
            strSQL.AppendLine("         AND ")
            strSQL.AppendLine("             Nen = " & ComShare.clsUtil.gfncNullCnvInt(G_Nen.ToString()))
            strSQL.AppendLine("         AND ")
            strSQL.AppendLine("             Gaki = " & ComShare.clsUtil.gfncNullCnvInt(prmGaki.ToString()))
            strSQL.AppendLine("         AND ")
            strSQL.AppendLine("             MiniKbn = " & ComShare.clsUtil.gfncNullCnvInt(prmMiniKbn.ToString()))
            strSQL.AppendLine("         AND ")
            strSQL.AppendLine("             SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(prmSubjectCd.ToString()))
            strSQL.AppendLine("     )")
            strSQL.AppendLine(" AND ")
            ' Beyond the subquery, the viewpoint delete is limited to the same teacher and school
            ' year.
            strSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(G_TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(G_Nendo.ToString()))
            prmDB.Execute(strSQL.ToString(), False)

            '-----------------------------------
            'M_TANGEN_MINIテーブル削除
            '-----------------------------------
            strSQL = New System.Text.StringBuilder
            strSQL.AppendLine(" DELETE FROM M_TANGEN_MINI ")
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(G_TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(G_Nendo.ToString()))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(G_Nen.ToString()))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Gaki = " & ComShare.clsUtil.gfncNullCnvInt(prmGaki.ToString()))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     MiniKbn = " & ComShare.clsUtil.gfncNullCnvInt(prmMiniKbn.ToString()))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(prmSubjectCd.ToString()))
            ' The two deletes are separate Execute calls with no transaction of their own. A
            ' failure in the second leaves the first applied unless the caller wraps them.
            prmDB.Execute(strSQL.ToString(), False)
            ' Both mini lists are rebuilt from the database for the global teacher, so memory
            ' reflects the deletion.
            L_TC_TANGEN_MINI = New LIST_TC_TANGEN_MINI(prmDB, Me, ComShare.GL.clsGlobal.G_TeacherId)
            L_TC_KANTEN_MINI = New LIST_TC_KANTEN_MINI(prmDB, Me, ComShare.GL.clsGlobal.G_TeacherId)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 習熟度確認テスト関連に子カギが存在するかを確認する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckAuthenticationTest() As Boolean
        ' The first entry of G_Authentication grants access outright. Otherwise
        ' G_AuthenticationFlag False denies it.
        If G_Authentication(0) = True Then
            Return True
        Else
            If G_AuthenticationFlag = False Then
                Return False
            Else
                '全科担当と専科は自動で使える
                If G_TeacherKbn.ToString = InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.全科) Then
                    Return True
                End If
                If CheckSenkaSubjectEx(CInt(InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.体育))) Then
                    Return True
                End If
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Sets up term 2 (and term 3) test data from a term-1 test choice, for each year the teacher
    ''' has classes in, then saves every changed list of prmTCN together.
    ''' </summary>
    Public Sub AutoCreateTestData(ByVal prmDB As ComLib.DB.clsDB, ByVal prmSY As ComSys.SY, ByVal prmTCN As TCN)
        Dim lstTargetNen As List(Of Integer) = L_TC_CLASS.GetGakunen

        ' A 全科 teacher covers every test subject of each year. Other teachers cover only the
        ' subjects L_TC_SENKA assigns them for that year.
        If G_TeacherKbn.ToString = InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.全科) Then
            For Each nenVal As Integer In lstTargetNen
                For Each subjectVal As ComSys.SY_SUBJECT In prmSY.L_SY_SUBJECT.GetTestSubject(False, nenVal)
                    Dim prmSAIYO As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(G_TeacherId, nenVal, 1, subjectVal.SubjectCd)
                    ' A subject is set up only when term 1 already has a test code and term 2 has
                    ' none. Setup writes a term-2 test code whenever a matching test exists, so a
                    ' later run skips that subject.
                    If String.IsNullOrEmpty(prmSAIYO.TestCd) Then
                        Continue For
                    End If
                    Dim sub2 As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(G_TeacherId, nenVal, 2, subjectVal.SubjectCd)
                    If Not String.IsNullOrEmpty(sub2.TestCd) Then
                        Continue For
                    End If
                    SetupTangenData(prmSAIYO, prmSY, prmTCN, subjectVal.SubjectCd)
                Next
            Next
        Else
            For Each nenVal As Integer In lstTargetNen
                Dim lstTantoSubject As List(Of Integer) = L_TC_SENKA.TantoSubject(nenVal)
                For Each subjectVal As Integer In lstTantoSubject
                    Dim prmSAIYO As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(G_TeacherId, nenVal, 1, subjectVal)
                    If String.IsNullOrEmpty(prmSAIYO.TestCd) Then
                        Continue For
                    End If
                    Dim sub2 As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(G_TeacherId, nenVal, 2, subjectVal)
                    If Not String.IsNullOrEmpty(sub2.TestCd) Then
                        Continue For
                    End If
                    SetupTangenData(prmSAIYO, prmSY, prmTCN, subjectVal)
                Next
            Next
        End If

        ' The setup above runs outside the Try. An exception there skips the database writes
        ' entirely, while a failure during the writes rolls them all back and rethrows.
        Try
            prmDB.BeginTransaction()
            ' The lists are written in this order: choices, units, viewpoints, auxiliary items,
            ' diagnosis.
            prmTCN.L_TC_SAIYO.updateM_SAIYO()
            prmTCN.L_TC_TANGEN.updateM_TANGEN()
            prmTCN.L_TC_KANTEN.updateM_KANTEN()
            prmTCN.L_TC_TANGEN_HOJO.updateM_TANGEN_HOJO()
            prmTCN.L_TC_SINDAN_KAN.updateM_SINDAN_KAN()
            prmDB.Commit()
        Catch ex As Exception
            prmDB.RollBack()
            Throw
        End Try
    End Sub


    Public Sub SetupTangenData(ByVal prmSAIYO As TC_SAIYO, ByVal prmSY As ComSys.SY, ByVal prmTCN As TCN, ByVal intSubjectcd As Integer)
        ' A separate connection to the fixed database loads the master data for the year and menu
        ' and is closed at once. After that, the method reads only FX's in-memory lists.
        Dim db As New ComLib.DB.clsDB
        db.Connect(ComShare.GL.Path.P_FixPass, False)
        Dim FX As New ComTangen.FX(db, prmSAIYO.Nen, ComShare.CS.clsCst.メニューNO.習熟度確認テスト)
        db.DisConnect(True)

        ' Finds the master record of the term-1 test by school year and test code. Its maker, term
        ' system, kind and basis codes select the later tests of the same series.
        Dim prmFX_TEST_SAIYO As ComTangen.FX_TEST = FX.L_FX_TEST.FindData(G_Nendo, prmSAIYO.TestCd)
        Dim lstCheckGaki() As Integer = Nothing
        Dim CheckGaki As Integer = 0
        ' Terms 2 and 3 are filled when the test series or the teacher uses three terms. Otherwise
        ' only term 2 is filled. CheckGaki holds the teacher's own term count.
        If prmFX_TEST_SAIYO.Gakisei = 3 OrElse D_TC_INFO.Gakisei.ToString = InputCharTypeExtend.ToID(ComShare.CS.clsCst.学期制.年3学期制) Then
            ReDim lstCheckGaki(1)
            lstCheckGaki(0) = 2
            lstCheckGaki(1) = 3
        Else
            ReDim lstCheckGaki(0)
            lstCheckGaki(0) = 2
        End If
        If D_TC_INFO.Gakisei.ToString = InputCharTypeExtend.ToID(ComShare.CS.clsCst.学期制.年3学期制) Then
            CheckGaki = 3
        Else
            CheckGaki = 2
        End If
        For Each vGakki As Integer In lstCheckGaki
            ' For each term, every master test of the same series and subject is processed. Units,
            ' viewpoints and auxiliary rows are added for each one.
            For Each data_FX_TEST As ComTangen.FX_TEST In FX.L_FX_TEST.FindList(G_Nendo, prmSAIYO.Nen, vGakki, prmFX_TEST_SAIYO.MakerCd, intSubjectcd, prmFX_TEST_SAIYO.Gakisei, prmFX_TEST_SAIYO.SyubetsuCd, prmFX_TEST_SAIYO.JunkyoCd)
                ' A test choice is recorded for term 2 always, and for term 3 only when the
                ' teacher has three terms. A three-term test series under a two-term teacher gets
                ' no term-3 choice.
                If vGakki <> 3 OrElse CheckGaki = 3 Then
                    Dim TC_SAIYO_Setup As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(G_TeacherId, prmSAIYO.Nen, vGakki, intSubjectcd)
                    ' An empty TeacherId means no choice exists for this term. Key fields and
                    ' settings are copied from the term-1 choice, while NyuryokuKbn and
                    ' HojoboGengo are reset to 0.
                    If String.IsNullOrEmpty(TC_SAIYO_Setup.TeacherId) Then
                        TC_SAIYO_Setup.TeacherId = G_TeacherId
                        TC_SAIYO_Setup.Nen = prmSAIYO.Nen
                        TC_SAIYO_Setup.Gaki = vGakki
                        TC_SAIYO_Setup.SubjectCd = intSubjectcd

                        TC_SAIYO_Setup.IchiritsuFlg = prmSAIYO.IchiritsuFlg
                        TC_SAIYO_Setup.PHanFlg = prmSAIYO.PHanFlg
                        TC_SAIYO_Setup.POmomiFlg = prmSAIYO.POmomiFlg
                        TC_SAIYO_Setup.POmomiRitsu = prmSAIYO.POmomiRitsu
                        TC_SAIYO_Setup.KanA = prmSAIYO.KanA
                        TC_SAIYO_Setup.KanB = prmSAIYO.KanB
                        TC_SAIYO_Setup.KanC = prmSAIYO.KanC
                        TC_SAIYO_Setup.Manten = prmSAIYO.Manten
                        TC_SAIYO_Setup.Omomi = prmSAIYO.Omomi
                        TC_SAIYO_Setup.VHanFlg = prmSAIYO.VHanFlg
                        TC_SAIYO_Setup.NyuryokuKbn = 0
                        TC_SAIYO_Setup.HojoboGengo = 0
                        TC_SAIYO_Setup.VOmomiFlg = prmSAIYO.VOmomiFlg
                        TC_SAIYO_Setup.VOmomiRitsu = prmSAIYO.VOmomiRitsu
                    End If
                    ' An existing choice keeps its settings and only gets the test code. If
                    ' several tests match, the last one processed wins.
                    TC_SAIYO_Setup.TestCd = data_FX_TEST.TestCd
                    prmTCN.L_TC_SAIYO.SetData(TC_SAIYO_Setup)
                End If

                ' Sort numbers restart at 1 for each test and follow the page order of
                ' FX.L_FX_PAGE.
                Dim cnt As Integer = 1
                For Each page As ComTangen.FX_PAGE In FX.L_FX_PAGE.FindList(G_Nendo, data_FX_TEST.TestCd)
                    Dim tngData As ComTangen.FX_TANGEN = FX.L_FX_TANGEN.FindData(G_Nendo, page.TangenCd)
                    Dim TangenCd As String = tngData.TangenCd
                    ' For maker "99" with an 11-character test code, a second code is built from
                    ' "09" plus characters 3-11. A unit there with the same name supplies the
                    ' TangenCd used only to look up viewpoints; the stored unit keeps its own
                    ' code.
                    If prmFX_TEST_SAIYO.MakerCd = "99" Then
                        If data_FX_TEST.TestCd.Length = 11 Then
                            For Each pagesage As ComTangen.FX_PAGE In FX.L_FX_PAGE.FindList(G_Nendo, "09" & data_FX_TEST.TestCd.Substring(2, 9))
                                Dim tngsage As ComTangen.FX_TANGEN = FX.L_FX_TANGEN.FindData(G_Nendo, pagesage.TangenCd)
                                If tngData.TangenNm = tngsage.TangenNm Then
                                    TangenCd = pagesage.TangenCd
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    ' Each unit row takes its code, name, kind, self-made flag and aim from the
                    ' master. It starts with Gengo 1, Status 0, weight 100, shown, not saved and
                    ' not held.
                    Dim cpl_prmTC_TANGEN As New TC_TANGEN
                    cpl_prmTC_TANGEN.TeacherId = G_TeacherId
                    cpl_prmTC_TANGEN.Nen = prmSAIYO.Nen
                    cpl_prmTC_TANGEN.Gaki = vGakki
                    cpl_prmTC_TANGEN.SubjectCd = intSubjectcd
                    cpl_prmTC_TANGEN.TangenCd = tngData.TangenCd
                    cpl_prmTC_TANGEN.TangenNm = tngData.TangenNm
                    cpl_prmTC_TANGEN.TangenKbn = tngData.TangenKbn
                    cpl_prmTC_TANGEN.Sort = cnt
                    cpl_prmTC_TANGEN.JisakuFlg = tngData.JisakuFlg
                    cpl_prmTC_TANGEN.Gengo = 1
                    cpl_prmTC_TANGEN.Status = 0
                    cpl_prmTC_TANGEN.Nerai = tngData.Nerai
                    cpl_prmTC_TANGEN.OmomiRitsu = 100
                    cpl_prmTC_TANGEN.HozonFlg = 0
                    cpl_prmTC_TANGEN.HyojiFlg = 1
                    cpl_prmTC_TANGEN.HoryuFlg = 0
                    Dim addNen As Integer = vGakki
                    ' A term-3 unit for a two-term teacher is stored with Gaki 0 and HoryuFlg 1.
                    ' Its viewpoint thresholds are read for term 9 instead of 3.
                    If vGakki = 3 AndAlso CheckGaki = 2 Then
                        cpl_prmTC_TANGEN.Gaki = 0
                        cpl_prmTC_TANGEN.HoryuFlg = 1
                        addNen = 9
                    End If
                    ' 思考 units take POmomiRitsu and 作業 units take VOmomiRitsu as their weight, but
                    ' only when the matching flag of the term-1 choice is 1. Otherwise the weight
                    ' stays 100.
                    If cpl_prmTC_TANGEN.TangenKbn.ToString = InputCharTypeExtend.ToID(ComShare.CS.clsCst.単元区分.思考) Then
                        If prmSAIYO.POmomiFlg = 1 Then
                            cpl_prmTC_TANGEN.OmomiRitsu = prmSAIYO.POmomiRitsu
                        End If
                    End If
                    If cpl_prmTC_TANGEN.TangenKbn.ToString = InputCharTypeExtend.ToID(ComShare.CS.clsCst.単元区分.作業) Then
                        If prmSAIYO.VOmomiFlg = 1 Then
                            cpl_prmTC_TANGEN.OmomiRitsu = prmSAIYO.VOmomiRitsu
                        End If
                    End If

                    ' 年間行事 and 配慮点 units are always stored as held, whatever the term.
                    If cpl_prmTC_TANGEN.TangenKbn = ComShare.CS.clsCst.単元区分.年間行事 OrElse _
                       cpl_prmTC_TANGEN.TangenKbn = ComShare.CS.clsCst.単元区分.配慮点 Then
                        cpl_prmTC_TANGEN.HoryuFlg = 1
                    End If
                    ' The attitude flag is copied from the master only for units that are not
                    ' self-made. Self-made units always get 0.
                    If tngData.JisakuFlg <> 1 Then
                        cpl_prmTC_TANGEN.TaidoFlg = tngData.TaidoFlg
                    Else
                        cpl_prmTC_TANGEN.TaidoFlg = 0
                    End If


                    prmTCN.L_TC_TANGEN.SetData(cpl_prmTC_TANGEN)

                    cnt = cnt + 1

                    ' These track the 国語 viewpoints 知技漢字 and 知技言葉. They are later combined into
                    ' one extra viewpoint row with codes 11/11.
                    Dim UseTotal As Boolean = False
                    Dim TotalNyujun As Integer = 0
                    Dim TotalHaiten As Integer = 0

                    For Each kntData As ComTangen.FX_KANTEN In FX.L_FX_KANTEN.FindList(G_Nendo, TangenCd)
                        Dim TC_SAIYOKANTEN1 As TC_SAIYOKANTEN = prmTCN.L_TC_SAIYOKANTEN.FindData(G_TeacherId, prmSAIYO.Nen, addNen, intSubjectcd, 1, kntData.PKantenCd)
                        Dim cpl_prmTC_KANTEN As New TC_KANTEN
                        cpl_prmTC_KANTEN.TeacherId = G_TeacherId
                        cpl_prmTC_KANTEN.TangenCd = cpl_prmTC_TANGEN.TangenCd
                        cpl_prmTC_KANTEN.Nyujun = kntData.Nyujun
                        If intSubjectcd.ToString = InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.国語) Then
                            ' The order of the first matching viewpoint is saved for the combined
                            ' row, and each matching row moves down by one. For 漢字 at order 2 with
                            ' 10 points and 言葉 at order 3 with 15 points, the rows become orders 3
                            ' and 4, and the combined row takes order 2 with 25 points.
                            If kntData.KantenCd = ComShare.CS.clsCst.C_知技漢字 OrElse kntData.KantenCd = ComShare.CS.clsCst.C_知技言葉 Then
                                If Not UseTotal Then
                                    TotalNyujun = kntData.Nyujun
                                End If
                                cpl_prmTC_KANTEN.Nyujun += 1
                                UseTotal = True
                                TotalHaiten += kntData.Haiten

                            End If
                        End If
                        cpl_prmTC_KANTEN.PKantenCd = kntData.PKantenCd
                        cpl_prmTC_KANTEN.CKantenCd = kntData.CKantenCd
                        cpl_prmTC_KANTEN.Haiten = kntData.Haiten
                        If prmSAIYO.IchiritsuFlg = 1 Then
                            ' When IchiritsuFlg is 1, the A and B thresholds use the rates stored
                            ' for this year, term, subject and viewpoint. Otherwise they are 80%
                            ' and 60%. For 25 points that gives 20 and 15, rounded to whole
                            ' numbers by ToHalfAdjust.
                            cpl_prmTC_KANTEN.HyokaA = CInt(ComShare.clsUtil.ToHalfAdjust(cpl_prmTC_KANTEN.Haiten * TC_SAIYOKANTEN1.RitsuA / 100, 0))
                            cpl_prmTC_KANTEN.HyokaB = CInt(ComShare.clsUtil.ToHalfAdjust(cpl_prmTC_KANTEN.Haiten * TC_SAIYOKANTEN1.RitsuB / 100, 0))
                        Else
                            cpl_prmTC_KANTEN.HyokaA = CInt(ComShare.clsUtil.ToHalfAdjust(cpl_prmTC_KANTEN.Haiten * 80 / 100, 0))
                            cpl_prmTC_KANTEN.HyokaB = CInt(ComShare.clsUtil.ToHalfAdjust(cpl_prmTC_KANTEN.Haiten * 60 / 100, 0))
                        End If
                        prmTCN.L_TC_KANTEN.SetData(cpl_prmTC_KANTEN)

                    Next
                    If UseTotal Then
                        ' The combined row takes its rates from the entry with viewpoint code 11
                        ' and uses the summed points. It is added only when a matching 国語
                        ' viewpoint was found.
                        Dim TC_SAIYOKANTEN1 As TC_SAIYOKANTEN = prmTCN.L_TC_SAIYOKANTEN.FindData(G_TeacherId, prmSAIYO.Nen, addNen, intSubjectcd, 1, 11)
                        Dim cpl_prmTC_KANTEN As New TC_KANTEN
                        cpl_prmTC_KANTEN.TeacherId = G_TeacherId
                        cpl_prmTC_KANTEN.TangenCd = cpl_prmTC_TANGEN.TangenCd
                        cpl_prmTC_KANTEN.Nyujun = TotalNyujun
                        cpl_prmTC_KANTEN.PKantenCd = 11
                        cpl_prmTC_KANTEN.CKantenCd = 11
                        cpl_prmTC_KANTEN.Haiten = TotalHaiten
                        If prmSAIYO.IchiritsuFlg = 1 Then
                            cpl_prmTC_KANTEN.HyokaA = CInt(ComShare.clsUtil.ToHalfAdjust(cpl_prmTC_KANTEN.Haiten * TC_SAIYOKANTEN1.RitsuA / 100, 0))
                            cpl_prmTC_KANTEN.HyokaB = CInt(ComShare.clsUtil.ToHalfAdjust(cpl_prmTC_KANTEN.Haiten * TC_SAIYOKANTEN1.RitsuB / 100, 0))
                        Else
                            cpl_prmTC_KANTEN.HyokaA = CInt(ComShare.clsUtil.ToHalfAdjust(cpl_prmTC_KANTEN.Haiten * 80 / 100, 0))
                            cpl_prmTC_KANTEN.HyokaB = CInt(ComShare.clsUtil.ToHalfAdjust(cpl_prmTC_KANTEN.Haiten * 60 / 100, 0))
                        End If
                        prmTCN.L_TC_KANTEN.SetData(cpl_prmTC_KANTEN)
                    End If

                    ' Three auxiliary rows are added for each unit, with RenNo and Sort 1-3. The
                    ' first is "テストの態度評価" under 13/51; "ノート" and "宿題" both sit under 13/52. Their
                    ' names come from prmSY's viewpoint list.
                    Dim add_prmTC_TANGEN_HOJO1 As New TC_TANGEN_HOJO()
                    add_prmTC_TANGEN_HOJO1.TeacherId = G_TeacherId
                    add_prmTC_TANGEN_HOJO1.Nen = prmSAIYO.Nen
                    add_prmTC_TANGEN_HOJO1.SubjectCd = intSubjectcd
                    add_prmTC_TANGEN_HOJO1.TangenCd = tngData.TangenCd
                    add_prmTC_TANGEN_HOJO1.PKantenCd = 13
                    add_prmTC_TANGEN_HOJO1.CKantenCd = 51
                    add_prmTC_TANGEN_HOJO1.RenNo = 1
                    add_prmTC_TANGEN_HOJO1.KantenNm = prmSY.L_SY_KANTEN.FindData(intSubjectcd, ComShare.clsUtil.GetKanten(13, 51)).KantenNm
                    add_prmTC_TANGEN_HOJO1.Komoku = "テストの態度評価"
                    add_prmTC_TANGEN_HOJO1.Gengo = 0
                    add_prmTC_TANGEN_HOJO1.Sort = 1
                    add_prmTC_TANGEN_HOJO1.DelFlg = 0
                    add_prmTC_TANGEN_HOJO1.UseTest = 0
                    add_prmTC_TANGEN_HOJO1.AddFlg = 1
                    ' Only the first auxiliary row can be marked as used in the test: the unit
                    ' must not be self-made, and its attitude flag must be 1.
                    If cpl_prmTC_TANGEN.JisakuFlg <> 1 AndAlso cpl_prmTC_TANGEN.TaidoFlg = 1 Then
                        add_prmTC_TANGEN_HOJO1.UseTest = 1
                    End If
                    prmTCN.L_TC_TANGEN_HOJO.SetData(add_prmTC_TANGEN_HOJO1)

                    Dim add_prmTC_TANGEN_HOJO2 As New TC_TANGEN_HOJO()
                    add_prmTC_TANGEN_HOJO2.TeacherId = G_TeacherId
                    add_prmTC_TANGEN_HOJO2.Nen = prmSAIYO.Nen
                    add_prmTC_TANGEN_HOJO2.SubjectCd = intSubjectcd
                    add_prmTC_TANGEN_HOJO2.TangenCd = tngData.TangenCd
                    add_prmTC_TANGEN_HOJO2.PKantenCd = 13
                    add_prmTC_TANGEN_HOJO2.CKantenCd = 52
                    add_prmTC_TANGEN_HOJO2.RenNo = 2
                    add_prmTC_TANGEN_HOJO2.KantenNm = prmSY.L_SY_KANTEN.FindData(intSubjectcd, ComShare.clsUtil.GetKanten(13, 52)).KantenNm
                    add_prmTC_TANGEN_HOJO2.Komoku = "ノート"
                    add_prmTC_TANGEN_HOJO2.Gengo = 0
                    add_prmTC_TANGEN_HOJO2.Sort = 2
                    add_prmTC_TANGEN_HOJO2.DelFlg = 0
                    add_prmTC_TANGEN_HOJO2.UseTest = 0
                    add_prmTC_TANGEN_HOJO2.AddFlg = 1
                    prmTCN.L_TC_TANGEN_HOJO.SetData(add_prmTC_TANGEN_HOJO2)

                    Dim add_prmTC_TANGEN_HOJO3 As New TC_TANGEN_HOJO()
                    add_prmTC_TANGEN_HOJO3.TeacherId = G_TeacherId
                    add_prmTC_TANGEN_HOJO3.Nen = prmSAIYO.Nen
                    add_prmTC_TANGEN_HOJO3.SubjectCd = intSubjectcd
                    add_prmTC_TANGEN_HOJO3.TangenCd = tngData.TangenCd
                    add_prmTC_TANGEN_HOJO3.PKantenCd = 13
                    add_prmTC_TANGEN_HOJO3.CKantenCd = 52
                    add_prmTC_TANGEN_HOJO3.RenNo = 3
                    add_prmTC_TANGEN_HOJO3.KantenNm = prmSY.L_SY_KANTEN.FindData(intSubjectcd, ComShare.clsUtil.GetKanten(13, 52)).KantenNm
                    add_prmTC_TANGEN_HOJO3.Komoku = "宿題"
                    add_prmTC_TANGEN_HOJO3.Gengo = 0
                    add_prmTC_TANGEN_HOJO3.Sort = 3
                    add_prmTC_TANGEN_HOJO3.DelFlg = 0
                    add_prmTC_TANGEN_HOJO3.UseTest = 0
                    add_prmTC_TANGEN_HOJO3.AddFlg = 1
                    prmTCN.L_TC_TANGEN_HOJO.SetData(add_prmTC_TANGEN_HOJO3)
                Next
            Next

        Next
        ' Once every unit is added, the diagnosis defaults are built for each filled term. The
        ' overload without a term is then called once for the year and subject.
        For Each chkGaki As Integer In lstCheckGaki
            prmTCN.L_TC_SINDAN_KAN.SetDefaultEx(prmTCN, FX.L_FX_TEST, FX.L_FX_SINDAN_KAN_ID, FX.L_FX_SINDAN_KAN_COMENT, prmSAIYO.Nen, chkGaki, intSubjectcd)
        Next
        prmTCN.L_TC_SINDAN_KAN.SetDefaultEx(prmTCN, FX.L_FX_TEST, FX.L_FX_SINDAN_KAN_ID, FX.L_FX_SINDAN_KAN_COMENT, prmSAIYO.Nen, intSubjectcd)
    End Sub

    ''' <summary>
    ''' 複式クラスか否か
    ''' </summary>
    ''' <returns>True:複式クラス</returns>
    ''' <remarks></remarks>
    Public Function Is複式() As Boolean
        ' Only 全科 teachers can count as 複式. Every other teacher kind returns False at once.
        If G_TeacherKbn.ToString <> InputCharTypeExtend.ToID(ComShare.CS.clsCst.先生区分.全科) Then
            Return False
        End If

        Dim TeacherCnt As Integer = 0

        ' Counts the 通常クラス entries in L_TC_CLASS. Two or more make the result True, so one class,
        ' or only specialist and spare classes, gives False.
        For Each itm As TC_CLASS In L_TC_CLASS.LIST
            If itm.ClassKbn.ToString = InputCharTypeExtend.ToID(ComShare.CS.clsCst.クラス区分.通常クラス) Then
                TeacherCnt += 1
            End If
        Next
        If TeacherCnt > 1 Then
            Return True
        End If
        Return False
    End Function

#End Region

End Class
