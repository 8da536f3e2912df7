' Loads one teacher's saved print and screen settings from the M_PRINT_DEFAULT table into LIST. It
' serves each setting by its Title string, fills in defaults when a title has no stored row, and
' writes LIST back row by row. Construction or Reload runs SelectList, which replaces LIST with
' SelectData's query result; the FindData overloads and the named accessors then read it, while
' SetData and several accessors add rows to it. Title lookups go through the shared _FindStructure
' field, which must be set right before each List.FindAll call that uses Find as its predicate. An
' empty TeacherId is what the accessors treat as "nothing stored", and whether an accessor adds
' its default to LIST decides whether updateM_PRINT_DEFAULT will pass that row on.
Imports ComShare.CS

Public Class LIST_TC_PRINT_DEFAULT

#Region "Member定義"
    'データ保持リスト
    Public Property LIST As List(Of TC_PRINT_DEFAULT) = Nothing
    ''' <summary>
    ''' Used by SelectData and updateM_PRINT_DEFAULT; Reload replaces it before re-reading, and the
    ''' writing 科目設定済フラグ overloads use their own DB argument instead.
    ''' </summary>
    Private _DB As ComLib.DB.clsDB = Nothing    'DB変数

    '検索文字用の構造体を定義
    Private _FindStructure As FindStructure = New FindStructure

    '構造体にはコレクションのキーとなる項目だけを定義
    Private Structure FindStructure
        ''' <summary>
        ''' The title Find compares against; Nothing or an empty string makes Find accept every row.
        ''' </summary>
        Public Title As String
    End Structure
#End Region

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, prmTeacherId As String)
        Try

            _DB = prmDB
            ' The rows loaded depend on the global G_Nendo value at the moment of construction.
            SelectList(prmTeacherId, ComShare.GL.clsGlobal.G_Nendo)

        Catch ex As Exception
            ' The exception reaches the caller of New, so a failed load produces no object.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, prmTeacherId As String, prmNendo As Integer)
        Try

            _DB = prmDB
            ' Passing -1 as prmNendo drops the year condition in SelectData and loads rows of
            ' every year; an empty prmTeacherId likewise drops the teacher condition.
            SelectList(prmTeacherId, prmNendo)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データを取得し、コレクションにセットする
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectList(prmTeacherId As String, prmNendo As Integer)

        Try
            ' A fresh list replaces any earlier one, so a Reload discards rows and changes held
            ' only in the old LIST.
            LIST = New List(Of TC_PRINT_DEFAULT)

            Using dt As DataTable = Me.SelectData(prmTeacherId, prmNendo)
                For Each dr As DataRow In dt.Rows
                    Dim DAT As TC_PRINT_DEFAULT = New TC_PRINT_DEFAULT
                    ' ToString turns a NULL column (DBNull) into an empty string, so every S
                    ' column arrives as text and a NULL TeacherId reads like a missing row to the
                    ' accessors' IsNullOrEmpty checks.
                    DAT.TeacherId = dr("TeacherId").ToString
                    DAT.Title = dr("Title").ToString
                    DAT.S01 = dr("S01").ToString
                    DAT.S02 = dr("S02").ToString
                    DAT.S03 = dr("S03").ToString
                    DAT.S04 = dr("S04").ToString
                    DAT.S05 = dr("S05").ToString
                    DAT.S06 = dr("S06").ToString
                    DAT.S07 = dr("S07").ToString
                    DAT.S08 = dr("S08").ToString
                    DAT.S09 = dr("S09").ToString
                    DAT.S10 = dr("S10").ToString
                    DAT.S11 = dr("S11").ToString
                    DAT.S12 = dr("S12").ToString
                    DAT.S13 = dr("S13").ToString
                    DAT.S14 = dr("S14").ToString
                    DAT.S15 = dr("S15").ToString
                    DAT.S16 = dr("S16").ToString
                    DAT.S17 = dr("S17").ToString
                    DAT.S18 = dr("S18").ToString
                    DAT.S19 = dr("S19").ToString
                    DAT.S20 = dr("S20").ToString
                    DAT.S21 = dr("S21").ToString
                    DAT.S22 = dr("S22").ToString
                    DAT.S23 = dr("S23").ToString
                    DAT.S24 = dr("S24").ToString
                    DAT.S25 = dr("S25").ToString
                    DAT.S26 = dr("S26").ToString
                    DAT.S27 = dr("S27").ToString
                    DAT.S28 = dr("S28").ToString
                    DAT.S29 = dr("S29").ToString
                    DAT.S30 = dr("S30").ToString
                    DAT.S31 = dr("S31").ToString
                    DAT.S32 = dr("S32").ToString
                    DAT.S33 = dr("S33").ToString
                    DAT.S34 = dr("S34").ToString
                    DAT.S35 = dr("S35").ToString
                    DAT.S36 = dr("S36").ToString
                    DAT.S37 = dr("S37").ToString
                    DAT.S38 = dr("S38").ToString
                    DAT.S39 = dr("S39").ToString
                    DAT.S40 = dr("S40").ToString
                    DAT.S41 = dr("S41").ToString
                    DAT.S42 = dr("S42").ToString
                    DAT.S43 = dr("S43").ToString
                    DAT.S44 = dr("S44").ToString
                    DAT.S45 = dr("S45").ToString
                    DAT.S46 = dr("S46").ToString
                    DAT.S47 = dr("S47").ToString
                    DAT.S48 = dr("S48").ToString
                    DAT.S49 = dr("S49").ToString
                    DAT.S50 = dr("S50").ToString
                    ' Loaded rows start with AddFlg and ModFlg at 0; the code below sets AddFlg to
                    ' 1 on the rows it creates.
                    DAT.AddFlg = 0
                    DAT.ModFlg = 0
                    LIST.Add(DAT)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データを取得する
    ''' </summary>
    ''' <returns>Datatable</returns>
    ''' <remarks></remarks>
    Private Function SelectData(prmTeacherId As String, prmNendo As Integer) As DataTable

        Try
            SelectData = Nothing
            Dim sbSQL As New System.Text.StringBuilder

            sbSQL.AppendLine(" SELECT ")
            sbSQL.AppendLine("      TeacherId")
            sbSQL.AppendLine("     ,Title")
            sbSQL.AppendLine("     ,S01")
            sbSQL.AppendLine("     ,S02")
            sbSQL.AppendLine("     ,S03")
            sbSQL.AppendLine("     ,S04")
            sbSQL.AppendLine("     ,S05")
            sbSQL.AppendLine("     ,S06")
            sbSQL.AppendLine("     ,S07")
            sbSQL.AppendLine("     ,S08")
            sbSQL.AppendLine("     ,S09")

            sbSQL.AppendLine("     ,S10")
            sbSQL.AppendLine("     ,S11")
            sbSQL.AppendLine("     ,S12")
            sbSQL.AppendLine("     ,S13")
            sbSQL.AppendLine("     ,S14")
            sbSQL.AppendLine("     ,S15")
            sbSQL.AppendLine("     ,S16")
            sbSQL.AppendLine("     ,S17")
            sbSQL.AppendLine("     ,S18")
            sbSQL.AppendLine("     ,S19")

            sbSQL.AppendLine("     ,S20")
            sbSQL.AppendLine("     ,S21")
            sbSQL.AppendLine("     ,S22")
            sbSQL.AppendLine("     ,S23")
            sbSQL.AppendLine("     ,S24")
            sbSQL.AppendLine("     ,S25")
            sbSQL.AppendLine("     ,S26")
            sbSQL.AppendLine("     ,S27")
            sbSQL.AppendLine("     ,S28")
            sbSQL.AppendLine("     ,S29")

            sbSQL.AppendLine("     ,S30")
            sbSQL.AppendLine("     ,S31")
            sbSQL.AppendLine("     ,S32")
            sbSQL.AppendLine("     ,S33")
            sbSQL.AppendLine("     ,S34")
            sbSQL.AppendLine("     ,S35")
            sbSQL.AppendLine("     ,S36")
            sbSQL.AppendLine("     ,S37")
            sbSQL.AppendLine("     ,S38")
            sbSQL.AppendLine("     ,S39")

            sbSQL.AppendLine("     ,S40")
            sbSQL.AppendLine("     ,S41")
            sbSQL.AppendLine("     ,S42")
            sbSQL.AppendLine("     ,S43")
            sbSQL.AppendLine("     ,S44")
            sbSQL.AppendLine("     ,S45")
            sbSQL.AppendLine("     ,S46")
            sbSQL.AppendLine("     ,S47")
            sbSQL.AppendLine("     ,S48")
            sbSQL.AppendLine("     ,S49")

            sbSQL.AppendLine("     ,S50")
            sbSQL.AppendLine(" FROM ")
            sbSQL.AppendLine("     M_PRINT_DEFAULT ")
            sbSQL.AppendLine(" WHERE ")
            ' This always-true condition lets each optional filter below begin with AND, whether
            ' or not the other filter was added.
            sbSQL.AppendLine("     0 = 0 ")
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                sbSQL.AppendLine(" AND ")
                ' Matches the teacher's own rows plus the shared rows stored under '0000000000',
                ' the same id that 年間指導計画データ looks for.
                sbSQL.AppendLine("     (TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId) & " OR TeacherId = '0000000000')")
            End If
            ' -1 is the value that means no year filter.
            If prmNendo <> -1 Then
                sbSQL.AppendLine(" AND ")
                sbSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(prmNendo.ToString))
            End If
            ' Title order decides which row FindData returns when several share a title, for
            ' example a teacher row and a '0000000000' row; rows with equal titles have no set
            ' order between them.
            sbSQL.AppendLine(" ORDER BY ")
            sbSQL.AppendLine("      Title ")

            SelectData = _DB.Fill(sbSQL.ToString)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 指定された条件に一致するデータを返す
    ''' </summary>
    ''' <param name="prmTitle">件名</param>
    ''' <returns>DTO</returns>
    ''' <remarks>データがない場合、新しいデータを返す。</remarks>
    Public Function FindData(prmTitle As String) As TC_PRINT_DEFAULT

        Try
            '検索したい項目を構造体に設定する
            _FindStructure.Title = prmTitle

            ' Find reads the title from _FindStructure, so the assignment above must come first;
            ' FindAll scans the whole list in order.
            Dim findCollection As List(Of TC_PRINT_DEFAULT) = LIST.FindAll(AddressOf Find)

            ' With no match, a new DTO comes back and LIST is left unchanged; callers detect this
            ' case by its empty TeacherId. An empty prmTitle matches every row, so the first row
            ' of LIST is returned.
            If findCollection.Count = 0 Then
                FindData = New TC_PRINT_DEFAULT
            Else
                FindData = findCollection(0)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' 構造体に設定されている項目とコレクションアイテムの比較確認を行う
    ''' </summary>
    ''' <param name="x"></param>
    ''' <returns></returns>
    ''' <remarks>比較したい項目を追加する</remarks>
    Private Function Find(ByVal x As TC_PRINT_DEFAULT) As Boolean

        Try
            ' A row is rejected only when the titles differ and a search title is set; equal
            ' titles, or a Nothing or empty search title, accept it. Teacher id is not compared,
            ' so a shared '0000000000' row can match.
            If x.Title <> _FindStructure.Title _
                AndAlso (String.IsNullOrEmpty(_FindStructure.Title) = False) Then
            Else
                Return True
            End If

            Return False

        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' <summary>
    ''' 指定された条件に一致するデータを返す
    ''' </summary>
    ''' <param name="prmGaki">学期</param>
    ''' <param name="prmSubjectCd">科目ID</param>
    ''' <param name="prmPKantenCd">記録ID</param>
    ''' <returns>DTO</returns>
    ''' <remarks>データがない場合、初期値を設定した新しいデータを返す。</remarks>
    Public Function FindData(prmGaki As Integer, prmSubjectCd As Integer, prmPKantenCd As Integer) As TC_PRINT_DEFAULT

        ' The title joins the three numbers with underscores; for example, 2, 15, 3 gives
        ' 'F_SidoKansan_2_15_3'.
        FindData = FindData("F_SidoKansan_" & prmGaki.ToString & "_" & prmSubjectCd.ToString & "_" & prmPKantenCd.ToString)
        ' The defaults S01 '2.5' and S02 '1.5' go onto the new DTO only; it is not added to LIST,
        ' so updateM_PRINT_DEFAULT does not reach it unless it is passed through SetData.
        If String.IsNullOrEmpty(FindData.TeacherId) Then
            FindData.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            FindData.Title = "F_SidoKansan_" & prmGaki.ToString & "_" & prmSubjectCd.ToString & "_" & prmPKantenCd.ToString

            FindData.S01 = "2.5"
            FindData.S02 = "1.5"
        End If

    End Function


    '' <summary>
    '' 年間指導計画参照科目
    '' </summary>
    '' <param name=""></param>
    '' <returns>DTO</returns>
    '' <remarks></remarks>
    Public Function 年間指導計画読込() As TC_PRINT_DEFAULT
        年間指導計画読込 = FindData("F_NenkanRead")
        ' The default gets S01 '0' and AddFlg 1 but stays outside LIST, so each call on a missing
        ' title builds a new one. The same holds for 週案参照単元, the three 外国語活動形式 accessors and
        ' 単元バージョンアップアナウンス.
        If String.IsNullOrEmpty(年間指導計画読込.TeacherId) Then
            年間指導計画読込.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            年間指導計画読込.Title = "F_NenkanRead"
            年間指導計画読込.S01 = "0"
            年間指導計画読込.AddFlg = 1
        End If
    End Function

    ''' <summary>
    ''' 週案参照単元
    ''' </summary>
    ''' <param name=""></param>
    ''' <returns>DTO</returns>
    ''' <remarks></remarks>
    Public Function 週案参照単元() As TC_PRINT_DEFAULT
        ' Teachers whose kind matches the class-teacher id read one 'F_WeekPlan' row; every other
        ' teacher gets a row per class, titled 'F_WeekPlan_' plus G_ClassId. Both branches default
        ' S01 to '2'.
        If ComShare.GL.clsGlobal.G_TeacherKbn.ToString = ComShare.CS.clsCst.先生区分.IDクラス担任.ToID Then
            週案参照単元 = FindData("F_WeekPlan")
            If String.IsNullOrEmpty(週案参照単元.TeacherId) Then
                週案参照単元.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                週案参照単元.Title = "F_WeekPlan"
                週案参照単元.S01 = "2"
                週案参照単元.AddFlg = 1
            End If
        Else
            週案参照単元 = FindData("F_WeekPlan_" & ComShare.GL.clsGlobal.G_ClassId)
            If String.IsNullOrEmpty(週案参照単元.TeacherId) Then
                週案参照単元.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                週案参照単元.Title = "F_WeekPlan_" & ComShare.GL.clsGlobal.G_ClassId
                週案参照単元.S01 = "2"
                週案参照単元.AddFlg = 1
            End If
        End If
    End Function

    ''' <summary>
    ''' 外国語活動形式
    ''' </summary>
    ''' <param name=""></param>
    ''' <returns>DTO</returns>
    ''' <remarks></remarks>
    Public Function 外国語活動形式() As TC_PRINT_DEFAULT
        外国語活動形式 = FindData("F_GaikokugoKatudo")
        If String.IsNullOrEmpty(外国語活動形式.TeacherId) Then
            外国語活動形式.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            外国語活動形式.Title = "F_GaikokugoKatudo"
            外国語活動形式.S01 = "0"
            外国語活動形式.AddFlg = 1
        End If
    End Function

    ''' <summary>
    ''' 外国語活動形式(校務の通知表)
    ''' </summary>
    ''' <param name=""></param>
    ''' <returns>DTO</returns>
    ''' <remarks></remarks>
    Public Function 外国語活動形式校務通知表() As TC_PRINT_DEFAULT
        外国語活動形式校務通知表 = FindData("F_GaikokugoKomuAyumi")
        ' Defaults S01 to '1', the value 校務通知表外国語活動３観点 tests for.
        If String.IsNullOrEmpty(外国語活動形式校務通知表.TeacherId) Then
            外国語活動形式校務通知表.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            外国語活動形式校務通知表.Title = "F_GaikokugoKomuAyumi"
            外国語活動形式校務通知表.S01 = "1"
            外国語活動形式校務通知表.AddFlg = 1
        End If
    End Function

    ''' <summary>
    ''' True only when S01 is '1'; because 外国語活動形式校務通知表 defaults S01 to '1', a teacher with no
    ''' stored row also gets True.
    ''' </summary>
    Public Function 校務通知表外国語活動３観点() As Boolean

        Dim objTC_PRINT_DEFAULT As TC_PRINT_DEFAULT = 外国語活動形式校務通知表()

        If objTC_PRINT_DEFAULT.S01 = "1" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' 外国語活動形式(校務の指導要録)
    ''' </summary>
    ''' <param name=""></param>
    ''' <returns>DTO</returns>
    ''' <remarks></remarks>
    Public Function 外国語活動形式校務指導要録() As TC_PRINT_DEFAULT
        外国語活動形式校務指導要録 = FindData("F_GaikokugoKomuSido")
        If String.IsNullOrEmpty(外国語活動形式校務指導要録.TeacherId) Then
            外国語活動形式校務指導要録.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            外国語活動形式校務指導要録.Title = "F_GaikokugoKomuSido"
            外国語活動形式校務指導要録.S01 = "1"
            外国語活動形式校務指導要録.AddFlg = 1
        End If
    End Function

    ''' <summary>
    ''' 単元バージョンアップアナウンス
    ''' </summary>
    ''' <param name=""></param>
    ''' <returns>DTO</returns>
    ''' <remarks></remarks>
    Public Function 単元バージョンアップアナウンス() As TC_PRINT_DEFAULT
        単元バージョンアップアナウンス = FindData("G_AnnounceTangen")
        If String.IsNullOrEmpty(単元バージョンアップアナウンス.TeacherId) Then
            単元バージョンアップアナウンス.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            単元バージョンアップアナウンス.Title = "G_AnnounceTangen"
            単元バージョンアップアナウンス.S01 = "0"
            単元バージョンアップアナウンス.AddFlg = 1
        End If
        ' Besides returning the DTO, this publishes the setting globally: S01 '0' sets
        ' G_AnnounceTangen to 0, and any other value, empty included, sets it to 1. A missing row
        ' defaults to '0'.
        If 単元バージョンアップアナウンス.S01 = "0" Then
            ComShare.GL.clsGlobal.G_AnnounceTangen = 0
        Else
            ComShare.GL.clsGlobal.G_AnnounceTangen = 1
        End If
    End Function

    ''' <summary>
    ''' 週案支援　授業時数の呼び出し
    ''' </summary>
    ''' <returns>DTO</returns>
    ''' <remarks></remarks>

    Public Function 週案時数表() As TC_PRINT_DEFAULT

        週案時数表 = FindData("F_SyuuanJisuu")
        If String.IsNullOrEmpty(週案時数表.TeacherId) Then

            ' --2017.06.07----------------------
            週案時数表.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            週案時数表.Title = "F_SyuuanJisuu"
            週案時数表.S01 = "0"    'F_SyuuanJisuu_改行：-Begin
            週案時数表.S02 = "0"    'F_SyuuanJisuu_合計文字：-Begin
            週案時数表.S05 = "45"   'F_SyuuanJisuu_開き：-Begin
            ' --2017.06.07----------------------

            週案時数表.AddFlg = 1
            ' Unlike the accessors above, this default is added to LIST, so the next call finds it
            ' and updateM_PRINT_DEFAULT passes it on with AddFlg 1.
            LIST.Add(週案時数表)

        End If

    End Function

    '年間指導計画同士の科目上限設定
    Public Function 年間指導計画データ() As TC_PRINT_DEFAULT

        ' Scans LIST directly instead of using FindData because the match also requires the shared
        ' teacher id '0000000000', not only the title.
        For Each DAT In LIST
            If DAT.TeacherId = "0000000000" _
                AndAlso DAT.Title = "NenkanSido" Then

                年間指導計画データ = DAT

                ' Exit Function keeps the found row as the result; falling through yields a new
                ' shared row with AddFlg 1 that is not added to LIST.
                Exit Function
            End If
        Next

        年間指導計画データ = New TC_PRINT_DEFAULT
        年間指導計画データ.TeacherId = "0000000000"
        年間指導計画データ.Title = "NenkanSido"
        年間指導計画データ.AddFlg = 1
    End Function

    ''' <summary>
    ''' Gathers the four rows 週案印刷, 週案組名, 学級通信 and 月別単元配当表 into one TC_週案印刷情報 and fills defaults for
    ''' any that are missing. The 週案組名 title is 'F_SyuuanPrintKumi' followed directly by G_ClassId,
    ''' with no separator.
    ''' </summary>
    Public Function 週案印刷情報(prmTC As TC) As TC_週案印刷情報

        週案印刷情報 = New TC_週案印刷情報

        週案印刷情報.週案印刷 = FindData("F_SyuuanPrint")
        週案印刷情報.週案組名 = FindData("F_SyuuanPrintKumi" & ComShare.GL.clsGlobal.G_ClassId)

        週案印刷情報.学級通信 = FindData("F_SyuuanPrint2") '学級通信は横幅Aに固定
        週案印刷情報.月別単元配当表 = FindData("F_SyuuanPrint3")

        Dim 初期化 As Boolean = False

        ' This runs before any defaults are written, on values read through the rows just found. A
        ' font size of 0 forces all four blocks below to rewrite their defaults, even for rows
        ' that exist.
        If 週案印刷情報.週案フォントサイズ = 0 Then
            初期化 = True
        End If

        ' When 初期化 is True, a row that was already found is reset to defaults in place and
        ' flagged AddFlg = 1, which the row's save turns into an update when the row exists. It
        ' is added to LIST only when it was not found. The same holds for the three blocks below.
        If String.IsNullOrEmpty(週案印刷情報.週案印刷.TeacherId) = False AndAlso 初期化 = False Then

        Else

            週案印刷情報.週案印刷.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            週案印刷情報.週案印刷.Title = "F_SyuuanPrint"

            週案印刷情報.用紙サイズ１ = 0
            週案印刷情報.用紙サイズ２ = 0
            週案印刷情報.用紙サイズ３ = 0
            週案印刷情報.用紙サイズ４ = 0
            週案印刷情報.週案メモ欄サイズ = 0
            週案印刷情報.週案フォントサイズ = 7.5

            週案印刷情報.メモフォントサイズ = 10

            週案印刷情報.用紙向き = 0
            週案印刷情報.用紙向き３ = 0   ' 学級通信

            週案印刷情報.先生名 = prmTC.D_TC_INFO.TeacherNm
            週案印刷情報.週案予定 = "週案（予定）"
            週案印刷情報.週案実施 = "週案（実施）"
            週案印刷情報.時数予定 = "時数（予定）"
            週案印刷情報.時数実施 = "時数（実施）"

            週案印刷情報.メモ = True
            週案印刷情報.メモタイトル = "メモ"

            週案印刷情報.ミニコマ = True
            週案印刷情報.めあて = True

            週案印刷情報.配当分数 = False
            週案印刷情報.行事 = True

            週案印刷情報.土曜 = False
            週案印刷情報.日曜 = False

            週案印刷情報.オプション出力 = False
            週案印刷情報.オプション種類 = 0

            週案印刷情報.検印欄 = True
            週案印刷情報.検印欄１ = True
            週案印刷情報.検印欄１内容 = "検印1"
            週案印刷情報.検印欄２ = True
            週案印刷情報.検印欄２内容 = "検印2"

            週案印刷情報.検印欄３ = False
            週案印刷情報.検印欄３内容 = String.Empty
            週案印刷情報.検印欄４ = False
            週案印刷情報.検印欄４内容 = String.Empty
            週案印刷情報.検印欄５ = False
            週案印刷情報.検印欄５内容 = String.Empty

            週案印刷情報.時数単位 = 0
            週案印刷情報.残時数_達成率 = 0
            週案印刷情報.色分け = False
            週案印刷情報.メモ掲載ページ = 0

            週案印刷情報.検印週案表示 = True
            週案印刷情報.検印時数表示 = True

            週案印刷情報.予定_標準時数 = 0
            週案印刷情報.沖縄 = 0 '画面で設定するのも怖い

            週案印刷情報.月別単元配当表_出力日 = True
            週案印刷情報.月別単元配当表_道徳内容項目 = True
            週案印刷情報.月別単元配当表_カテゴリー色付け = True

            週案印刷情報.反省録学期 = 0
            週案印刷情報.反省録出力 = True
            週案印刷情報.学習指導実施時数表出力 = True

            週案印刷情報.週案印刷.AddFlg = 1
            ' Contains keeps a found row that was reset from being added to the list a second
            ' time.
            If LIST.Contains(週案印刷情報.週案印刷) = False Then
                LIST.Add(週案印刷情報.週案印刷)
            End If

        End If

        If String.IsNullOrEmpty(週案印刷情報.学級通信.TeacherId) = False AndAlso 初期化 = False Then
        Else

            週案印刷情報.学級通信.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            週案印刷情報.学級通信.Title = "F_SyuuanPrint2"
            週案印刷情報.学級通信.AddFlg = 1

            週案印刷情報.通信出力形式 = 1
            週案印刷情報.通信行事予定 = 1

            週案印刷情報.通信タイトル１ = True
            週案印刷情報.通信タイトル２ = True
            週案印刷情報.通信タイトル３ = True

            週案印刷情報.通信タイトル内容１ = "行事予定表"
            週案印刷情報.通信タイトル内容２ = "週の学習予定表"
            週案印刷情報.通信タイトル内容３ = "月の学習予定表"

            週案印刷情報.通信行事１ = True
            週案印刷情報.通信行事２ = True

            週案印刷情報.通信土曜１ = False
            週案印刷情報.通信日曜１ = False
            週案印刷情報.通信土曜２ = False
            週案印刷情報.通信日曜２ = False

            週案印刷情報.通信朝学習２ = True

            週案印刷情報.通信持ち物２ = True
            週案印刷情報.通信持ち物３ = True

            週案印刷情報.通信持ち物内容２ = "持ち物"
            週案印刷情報.通信持ち物内容３ = "持ち物"

            週案印刷情報.通信下校時間２ = True

            週案印刷情報.通信区切り２ = True
            週案印刷情報.通信区切り３ = True

            週案印刷情報.通信区切り記号２ = 0
            週案印刷情報.通信区切り記号３ = 0

            週案印刷情報.通信予備欄２ = False
            週案印刷情報.通信予備欄３ = False

            If LIST.Contains(週案印刷情報.学級通信) = False Then
                LIST.Add(週案印刷情報.学級通信)
            End If

        End If

        If String.IsNullOrEmpty(週案印刷情報.月別単元配当表.TeacherId) = False AndAlso 初期化 = False Then
        Else

            週案印刷情報.月別単元配当表.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            週案印刷情報.月別単元配当表.Title = "F_SyuuanPrint3"
            週案印刷情報.月別単元配当表.AddFlg = 1

            ' All 41 Value slots of the 月別単元配当表 row start at '1'.
            For i = 1 To 41
                週案印刷情報.月別単元配当表.Value(i) = "1"
            Next

            If LIST.Contains(週案印刷情報.月別単元配当表) = False Then
                LIST.Add(週案印刷情報.月別単元配当表)
            End If

        End If

        ' 組名 is taken from the teacher's class entry for G_ClassId through
        ' prmTC.L_TC_CLASS.FindData.
        If String.IsNullOrEmpty(週案印刷情報.週案組名.TeacherId) = False AndAlso 初期化 = False Then
        Else

            週案印刷情報.週案組名.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            週案印刷情報.週案組名.Title = "F_SyuuanPrintKumi" & ComShare.GL.clsGlobal.G_ClassId
            週案印刷情報.週案組名.AddFlg = 1

            週案印刷情報.組名 = prmTC.L_TC_CLASS.FindData(prmTC.D_TC_INFO.TeacherId, ComShare.GL.clsGlobal.G_ClassId).Kumi

            If LIST.Contains(週案印刷情報.週案組名) = False Then
                LIST.Add(週案印刷情報.週案組名)
            End If

        End If

    End Function

    ''' <summary>
    ''' 週案支援　単元貼付け情報の呼び出し
    ''' </summary>
    ''' <returns>DTO</returns>
    ''' <remarks></remarks>

    Public Function 週案貼付け情報() As TC_PRINT_DEFAULT

        週案貼付け情報 = FindData("F_SyuuanTangenPaste")
        If String.IsNullOrEmpty(週案貼付け情報.TeacherId) Then

            ' --2017.06.07----------------------
            週案貼付け情報.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            週案貼付け情報.Title = "F_SyuuanTangenPaste"

            ' ON、OFF
            週案貼付け情報.S01 = "1"
            週案貼付け情報.S02 = "1"
            週案貼付け情報.S03 = "0"

            ' checked状態（デフォルトはON）
            週案貼付け情報.S11 = "1"
            週案貼付け情報.S12 = "1"
            週案貼付け情報.S13 = "1"
            週案貼付け情報.S14 = "1"

            週案貼付け情報.S15 = "1"
            週案貼付け情報.S16 = "1"
            週案貼付け情報.S17 = "1"
            週案貼付け情報.S18 = "1"
            週案貼付け情報.S19 = "1"

            週案貼付け情報.S20 = "1"
            週案貼付け情報.S21 = "1"
            週案貼付け情報.S22 = "1"
            週案貼付け情報.S23 = "1"
            週案貼付け情報.S24 = "1"
            ' --2017.06.07----------------------

            週案貼付け情報.AddFlg = 1
            ' Added to LIST like 週案時数表, so updateM_PRINT_DEFAULT passes the defaults to the row's
            ' own update.
            LIST.Add(週案貼付け情報)

        End If

    End Function

    ''' <summary>
    ''' Reads the 'F_SyuuanPrintOther' row; when it is missing, it creates a default with S01 to S07
    ''' all '0' and adds it to LIST.
    ''' </summary>
    Public Function 週案印刷情報その他() As TC_PRINT_DEFAULT

        週案印刷情報その他 = FindData("F_SyuuanPrintOther")

        If String.IsNullOrEmpty(週案印刷情報その他.TeacherId) = False Then

        Else

            週案印刷情報その他.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            週案印刷情報その他.Title = "F_SyuuanPrintOther"

            週案印刷情報その他.S01 = "0"
            週案印刷情報その他.S02 = "0"
            週案印刷情報その他.S03 = "0"
            週案印刷情報その他.S04 = "0"  '電子印鑑
            週案印刷情報その他.S05 = "0"
            週案印刷情報その他.S06 = "0"
            週案印刷情報その他.S07 = "0"

            週案印刷情報その他.AddFlg = 1
            LIST.Add(週案印刷情報その他)

        End If

    End Function

    ''' <summary>
    ''' Both rows are keyed by grade; for example, intNen 3 reads 'F_NenkanSidoPrint3' and
    ''' 'F_NenkanSidoKamoku3'.
    ''' </summary>
    Public Function 年間指導計画印刷情報(prmTC As TC, intNen As Integer) As TC_年間指導計画印刷情報

        年間指導計画印刷情報 = New TC_年間指導計画印刷情報

        年間指導計画印刷情報.印刷情報 = FindData("F_NenkanSidoPrint" & intNen.ToString)
        年間指導計画印刷情報.科目情報 = FindData("F_NenkanSidoKamoku" & intNen.ToString)

        ' Only the 印刷情報 row decides. When it is missing, both rows get defaults and both are added
        ' to LIST, whether or not 科目情報 was found. When it exists, 科目情報 is returned as found, or as
        ' an unlisted new DTO.
        If String.IsNullOrEmpty(年間指導計画印刷情報.印刷情報.TeacherId) = False Then

        Else

            年間指導計画印刷情報.印刷情報.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            年間指導計画印刷情報.印刷情報.Title = "F_NenkanSidoPrint" & intNen.ToString
            年間指導計画印刷情報.印刷日 = True
            年間指導計画印刷情報.道徳内容項目 = True
            年間指導計画印刷情報.カテゴリー色付け = True
            年間指導計画印刷情報.開始月 = 0
            年間指導計画印刷情報.終了月 = 11

            年間指導計画印刷情報.科目情報.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            年間指導計画印刷情報.科目情報.Title = "F_NenkanSidoKamoku" & intNen.ToString

            ' The 40 Value slots of the 科目情報 row start at '1'.
            For i = 1 To 40
                年間指導計画印刷情報.科目情報.Value(i) = "1"
            Next

            年間指導計画印刷情報.印刷情報.AddFlg = 1
            年間指導計画印刷情報.科目情報.AddFlg = 1

            LIST.Add(年間指導計画印刷情報.印刷情報)
            LIST.Add(年間指導計画印刷情報.科目情報)

        End If

    End Function

    ''' <summary>
    ''' データをセットする
    ''' </summary>
    ''' <param name="prmDAT"></param>
    ''' <remarks></remarks>
    Public Sub SetData(prmDAT As TC_PRINT_DEFAULT)

        '検索したい項目を構造体に設定する
        _FindStructure.Title = prmDAT.Title

        ' Matching is by Title alone through the shared _FindStructure, so a shared '0000000000'
        ' row with the same title counts as existing, and no separate teacher row is added.
        Dim findCollection As List(Of TC_PRINT_DEFAULT) = LIST.FindAll(AddressOf Find)

        'コレクションにデータが存在しない場合、データを追加しフラグを設定する
        'データが存在する場合、情報を更新するだけ

        If findCollection.Count = 0 Then
            ' For a new title, prmDAT itself becomes the list entry, flagged AddFlg 1.
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            ' For an existing title, the first match receives prmDAT through CopyProperty and
            ' stays the list entry; prmDAT itself is not stored.
            findCollection(0).CopyProperty(prmDAT)
        End If

    End Sub

    ''' <summary>
    ''' データベース登録処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub updateM_PRINT_DEFAULT()

        Try
            Dim DAT As TC_PRINT_DEFAULT
            ' Each row writes itself through _DB. An exception ends the loop before it is
            ' rethrown, so rows after the failing one are not written.
            For Each DAT In LIST
                DAT.updateM_PRINT_DEFAULT(_DB)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the DB object and re-reads for the global teacher and year; rows that callers still
    ''' hold from before no longer belong to LIST.
    ''' </summary>
    Public Sub Reload(prmDB As ComLib.DB.clsDB)

        _DB = prmDB
        SelectList(ComShare.GL.clsGlobal.G_TeacherId, ComShare.GL.clsGlobal.G_Nendo)

    End Sub

    ''' <summary>
    ''' 科目設定連動済フラグ
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>

    Public Function 科目設定済フラグ(prmClassId As String) As Boolean

        Dim DAT As TC_PRINT_DEFAULT = FindData("KamokuLoadFlag" & "_" & prmClassId)

        ' True only for a stored 'KamokuLoadFlag_' plus class id row whose S01 is '1'.
        If String.IsNullOrEmpty(DAT.TeacherId) = False AndAlso DAT.S01 = "1" Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Sub 科目設定済フラグ(DB As ComLib.DB.clsDB, TC As TC, intNen As Integer, intFlag As Integer)

        ' Only class-type entries of the given grade are flagged. Each flagged entry triggers its
        ' own write.
        For Each row As TC_CLASS In TC.L_TC_CLASS.LIST
            If row.ClassKbn.ToString = ComShare.CS.clsCst.クラス区分.IDクラス.ToID AndAlso row.Nen = intNen Then
                科目設定済フラグ(DB, row.ClassId, intFlag)
            End If
        Next

    End Sub

    Public Sub 科目設定済フラグ(DB As ComLib.DB.clsDB, prmClassId As String, intFlag As Integer)

        Dim DAT As TC_PRINT_DEFAULT = FindData("KamokuLoadFlag" & "_" & prmClassId)

        If String.IsNullOrEmpty(DAT.TeacherId) Then
            DAT.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            DAT.Title = "KamokuLoadFlag" & "_" & prmClassId
            LIST.Add(DAT)
        End If

        ' intFlag is stored as text, so 1 becomes '1', the value the Boolean overload tests for.
        DAT.S01 = intFlag.ToString

        ' Writes this single row at once through the DB argument rather than _DB, separately from
        ' updateM_PRINT_DEFAULT.
        DAT.updateM_PRINT_DEFAULT(DB)

        ' A new row is added to LIST above, so it can be found without reloading.

    End Sub

    Public Function 校務支援通知表評価段階(intGaki As Integer) As Integer

        ' There is no separator between grade and term; for example, G_Nen 3 and intGaki 2 give
        ' 'F_KantenSettei32'.
        Dim DAT As TC_PRINT_DEFAULT = FindData("F_KantenSettei" & ComShare.GL.clsGlobal.G_Nen.ToString() & intGaki.ToString)

        ' A missing row gives 3; otherwise CInt converts S01 and throws InvalidCastException when
        ' S01 is empty or not numeric.
        If String.IsNullOrEmpty(DAT.TeacherId) Then
            Return 3
        Else
            Return CInt(DAT.S01)
        End If

    End Function

    Public Function 校務支援通知表評定段階(intGaki As Integer) As Integer

        Dim DAT As TC_PRINT_DEFAULT = FindData("F_KantenSettei" & ComShare.GL.clsGlobal.G_Nen.ToString() & intGaki.ToString)

        ' Reads the same row as 校務支援通知表評価段階 but uses S02, also defaulting to 3 when the row is
        ' missing.
        If String.IsNullOrEmpty(DAT.TeacherId) Then
            Return 3
        Else
            Return CInt(DAT.S02)
        End If

    End Function

    Public Function 校務支援通知表Is観点名(intGaki As Integer) As Boolean

        Dim DAT As TC_PRINT_DEFAULT = FindData("F_KantenSettei" & ComShare.GL.clsGlobal.G_Nen.ToString() & intGaki.ToString)

        ' There is no existence check: only S21 '2' gives False, and every other value gives True.
        If DAT.S21 = "2" Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function 校務支援通知表評定の表示() As Boolean

        Dim DAT As TC_PRINT_DEFAULT = FindData("F_KoumuAyumiL")

        ' S04 '1' hides the 評定 display, and any other value shows it.
        If DAT.S04 = "1" Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function 校務支援指導要録評定の表示() As Boolean

        Dim DAT As TC_PRINT_DEFAULT = FindData("F_KoumuSidoL")

        ' Applies the same S04 rule to the 'F_KoumuSidoL' row.
        If DAT.S04 = "1" Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function 校務支援生活のようす評価記号() As TC_PRINT_DEFAULT

        ' The grade-independent row is looked up first but only matters when the grade's own row
        ' (for example 'KoumuSeikatuYosuKigo_4' for G_Nen 4) is missing, where it seeds the new
        ' row.
        Dim DAT0 As TC_PRINT_DEFAULT = FindData("KoumuSeikatuYosuKigo")

        校務支援生活のようす評価記号 = FindData("KoumuSeikatuYosuKigo" & "_" & ComShare.GL.clsGlobal.G_Nen.ToString())

        If String.IsNullOrEmpty(校務支援生活のようす評価記号.TeacherId) Then
            校務支援生活のようす評価記号.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            校務支援生活のようす評価記号.Title = "KoumuSeikatuYosuKigo" & "_" & ComShare.GL.clsGlobal.G_Nen.ToString()

            校務支援生活のようす評価記号.AddFlg = 1
            LIST.Add(校務支援生活のようす評価記号)


            ' Without a grade-independent row, the built-in symbols ◎, 〇 and △ are used, with S04
            ' to S06 set to '0'; otherwise its S01 to S06 are copied. The new row is already in
            ' LIST, so these are the values updateM_PRINT_DEFAULT passes on.
            If String.IsNullOrEmpty(DAT0.TeacherId) Then

                校務支援生活のようす評価記号.S01 = "◎"
                校務支援生活のようす評価記号.S02 = "〇"
                校務支援生活のようす評価記号.S03 = "△"

                校務支援生活のようす評価記号.S04 = "0"
                校務支援生活のようす評価記号.S05 = "0"
                校務支援生活のようす評価記号.S06 = "0"

            Else
                校務支援生活のようす評価記号.S01 = DAT0.S01
                校務支援生活のようす評価記号.S02 = DAT0.S02
                校務支援生活のようす評価記号.S03 = DAT0.S03

                校務支援生活のようす評価記号.S04 = DAT0.S04
                校務支援生活のようす評価記号.S05 = DAT0.S05
                校務支援生活のようす評価記号.S06 = DAT0.S06

            End If

        End If

    End Function

End Class
