' Keeps one teacher's records for the current school year in memory, loaded from M_SINDAN_KAN when
' the object is built and written back by updateM_SINDAN_KAN. FindList, FindData and SetData all
' fill the shared _FindStructure and then run Find as a FindAll predicate, so each search replaces
' the criteria of the one before. The SetDefault variants add records, or flag them for deletion,
' using the adopted test, the analysis IDs and their comments. A flagged record stays in LIST
' until updateM_SINDAN_KAN has passed it to its own update, then drops it and re-sorts the rest.
Option Explicit On

Imports ComLib.DB
Imports ComTangen

Public Class LIST_TC_SINDAN_KAN

    ''' <summary>
    ''' Filled by the constructor. Searches and FindData return the element objects themselves, so
    ''' editing a returned record edits the list.
    ''' </summary>
    Public Property LIST As List(Of TC_SINDAN_KAN)
    ''' <summary>
    ''' Kept after loading so that updateM_SINDAN_KAN writes through the same database object that
    ''' filled the list.
    ''' </summary>
    Private _DB As clsDB

    ''' <summary>
    ''' Loads at once, so a failing query surfaces from New. A prmNen of -1 loads every grade, and
    ''' the school year always comes from the global G_Nendo.
    ''' </summary>
    Public Sub New(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            _DB = prmDB
            SelectList(prmTeacherId, prmNen)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ' 生徒の解析結果に基づく指導者の記録（宿題、確認等）情報を取得する
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)

        Try
            ' A fresh list on each call, so any additions or flags not yet saved are dropped.
            LIST = New List(Of TC_SINDAN_KAN)

            Dim dtb As DataTable = SelectData(prmTeacherId, prmNen)

            ' Using disposes the DataTable once its rows have been copied into TC_SINDAN_KAN
            ' objects.
            Using dtb
                For Each dbrow As DataRow In dtb.Rows
                    Dim wkSql As New TC_SINDAN_KAN

                    wkSql.TeacherId = dbrow("TeacherId").ToString()
                    wkSql.Nen = ComShare.clsUtil.gfncNullDefInt(dbrow("Nen").ToString())
                    wkSql.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dbrow("SubjectCd").ToString())
                    wkSql.TestCd = dbrow("TestCd").ToString()
                    wkSql.KantenCd = ComShare.clsUtil.gfncNullDefInt(dbrow("KantenCd").ToString())
                    wkSql.Hyoka = dbrow("Hyoka").ToString()
                    wkSql.Sindanbun = dbrow("Sindanbun").ToString()
                    ' Loaded rows start with both flags at 0, marking them as already stored;
                    ' SetData sets AddFlg to 1 only on records it appends.
                    wkSql.AddFlg = 0
                    wkSql.ModFlg = 0

                    LIST.Add(wkSql)
                Next dbrow
            End Using


        Catch ex As Exception
            Throw

        End Try

    End Sub

    Private Function SelectData(ByVal prmTeacherId As String, prmNen As Integer) As DataTable
        Try
            Dim dtb As DataTable = Nothing
            Dim sql As New System.Text.StringBuilder()

            sql.AppendLine(" SELECT ")
            sql.AppendLine("      TeacherId")
            sql.AppendLine("     ,Nen")
            sql.AppendLine("     ,SubjectCd")
            sql.AppendLine("     ,TestCd")
            sql.AppendLine("     ,KantenCd")
            sql.AppendLine("     ,Hyoka")
            sql.AppendLine("     ,Sindanbun")
            sql.AppendLine(" FROM ")
            sql.AppendLine("     M_SINDAN_KAN ")
            sql.AppendLine(" WHERE ")
            ' 0 = 0 lets every condition that follows start with AND, including the optional Nen
            ' test.
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            ' Values are joined into the SQL text after passing through the ComShare.clsUtil
            ' conversion helpers; the query has no parameters.
            sql.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            ' -1 means no grade filter. prmNen 2 adds a Nen condition with the converted 2, while
            ' -1 returns every grade of the teacher for the year.
            If prmNen <> -1 Then
                sql.AppendLine(" AND ")
                sql.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            End If
            ' This order is the list order right after loading, and FindData returns the first
            ' match in it; after a save, Sort's > comparison decides the order instead.
            sql.AppendLine(" ORDER BY ")
            sql.AppendLine("      TestCd ")
            sql.AppendLine("     ,SubjectCd ")
            sql.AppendLine("     ,KantenCd ")
            sql.AppendLine("     ,Hyoka ")


            dtb = _DB.Fill(sql.ToString())

            Return dtb

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Criteria read by Find. Every public search overwrites all four fields before calling
    ''' FindAll, so Find is only meaningful after that setup, and searches on one instance share
    ''' these criteria.
    ''' </summary>
    Private _FindStructure As FindStructure

    ''' <summary>
    ''' FindList("X") returns every subject, view and mark of test X, because -1 and the cleared
    ''' Hyoka act as wildcards; an empty test code matches every test.
    ''' </summary>
    Public Function FindList(ByVal prmTestCd As String) As List(Of TC_SINDAN_KAN)
        Try

            Return FindList(prmTestCd, -1, -1)

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindList(ByVal prmTestCd As String, ByVal prmSubjectCd As Integer) As List(Of TC_SINDAN_KAN)
        Try

            Return FindList(prmTestCd, prmSubjectCd, -1)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Hyoka is always cleared here, so one key can return several marks. When nothing matches, an
    ''' empty list comes back, not Nothing.
    ''' </summary>
    Public Function FindList(ByVal prmTestCd As String, ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer) As List(Of TC_SINDAN_KAN)
        Try
            _FindStructure.TestCd = prmTestCd
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.KantenCd = prmKantenCd
            _FindStructure.Hyoka = String.Empty

            Dim wkSql As List(Of TC_SINDAN_KAN) = LIST.FindAll(AddressOf Find)

            Return wkSql

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the first match. When there is none, it returns a new blank TC_SINDAN_KAN that is
    ''' not in LIST, and callers such as SetDefault tell the two apart by its empty TeacherId. An
    ''' empty prmHyoka matches any mark, so it yields the first record of that key.
    ''' </summary>
    Public Function FindData(ByVal prmTestCd As String, ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer, ByVal prmHyoka As String) As TC_SINDAN_KAN
        Try
            _FindStructure.TestCd = prmTestCd
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.KantenCd = prmKantenCd
            _FindStructure.Hyoka = prmHyoka

            Dim wkSql As List(Of TC_SINDAN_KAN) = LIST.FindAll(AddressOf Find)

            If wkSql.Count = 0 Then
                FindData = New TC_SINDAN_KAN()
            Else
                FindData = wkSql.Item(0)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Empty TestCd or Hyoka and SubjectCd or KantenCd of -1 act as wildcards, so FindList, which
    ''' sets Hyoka to String.Empty, matches every mark.
    ''' </summary>
    Private Function Find(ByVal x As TC_SINDAN_KAN) As Boolean
        Try

            If (x.TestCd <> _FindStructure.TestCd AndAlso Not String.IsNullOrEmpty(_FindStructure.TestCd)) Then Return False
            If (x.SubjectCd <> _FindStructure.SubjectCd AndAlso _FindStructure.SubjectCd <> -1) Then Return False
            If (x.KantenCd <> _FindStructure.KantenCd AndAlso _FindStructure.KantenCd <> -1) Then Return False
            If (x.Hyoka <> _FindStructure.Hyoka AndAlso Not String.IsNullOrEmpty(_FindStructure.Hyoka)) Then Return False


            Return True

        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Upsert keyed on test, subject, view and mark. Without a match, prmDAT itself is appended
    ''' with AddFlg 1; with one, CopyProperty is called on the first match with prmDAT. Because
    ''' matching goes through Find, an empty TestCd or Hyoka, or a -1 code, widens the match to the
    ''' first record that fits.
    ''' </summary>
    Public Sub SetData(ByVal prmDAT As TC_SINDAN_KAN)
        Dim wkSql As List(Of TC_SINDAN_KAN)

        _FindStructure.TestCd = prmDAT.TestCd
        _FindStructure.SubjectCd = prmDAT.SubjectCd
        _FindStructure.KantenCd = prmDAT.KantenCd
        _FindStructure.Hyoka = prmDAT.Hyoka

        wkSql = LIST.FindAll(AddressOf Find)

        If wkSql.Count = 0 Then
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            wkSql(0).CopyProperty(prmDAT)
        End If

    End Sub


    Public Sub updateM_SINDAN_KAN()
        Dim i As Integer

        Try
            ' Walks from the end so that RemoveAt does not shift items not yet visited. Each item
            ' runs its own updateM_SINDAN_KAN through _DB first, and is dropped from memory
            ' afterwards only when DelFlg is 1. So a record flagged by SetDefault still reaches
            ' its update before it leaves the list.
            For i = LIST.Count - 1 To 0 Step -1
                LIST(i).updateM_SINDAN_KAN(_DB)
                If LIST(i).DelFlg = 1 Then
                    LIST.RemoveAt(i)
                End If
            Next i

            ' Re-sorts because SetData appends new records at the end and removals leave the rest
            ' in scan order.
            Call Sort()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Exchange sort. After pass i, position i holds a record that no later record is less than
    ''' under TC_SINDAN_KAN's &gt; operator, and equal records are never swapped. Cost grows with
    ''' the square of the count.
    ''' </summary>
    Private Sub Sort()
        Dim i As Integer
        Dim j As Integer

        For i = 0 To LIST.Count - 1
            For j = i + 1 To LIST.Count - 1
                If LIST.Item(i) > LIST.Item(j) Then
                    Dim swp As TC_SINDAN_KAN = LIST.Item(i)
                    LIST.Item(i) = LIST.Item(j)
                    LIST.Item(j) = swp
                End If
            Next j
        Next i

    End Sub

    ' ***************************************************************************************
    '	機能　：	生徒指導記録をデフォルト設定を行う
    '	機能説明：	・生徒指導記録に既に存在する項目はそのまま画面に表示する。
    '				  生徒指導記録はテストごとなので、宿題は１件とは限らない。
    '			  ・設定済テスト情報に実施したテストコードがなければデフォルト設定の処理は行わない
    '				  ※実施したテスト情報はテスト実施情報にて判別できるので実施されていないテストコードを
    '					入力を促すような処理はここでは行わない
    '			  ・実施したテスト情報に分析結果があればデフォルト値として自動表示を行う
    '				  ※複数テスト実施している場合は実施場所等で重複しないテストの選別が必要かも
    '					しれないが初期リリース時はしない
    '	備考　：	　なにもしていない記録があるのに分析がされていた場合にデフォルト設定する
    ' ***************************************************************************************
    Public Sub SetDefault(ByVal prmTCN As TCN, ByVal prmTEST As LIST_FX_TEST, ByVal prmID As LIST_FX_SINDAN_KAN_ID, ByVal prmCOMMENT As LIST_FX_SINDAN_KAN_COMENT, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer)
        ' The adopted test for this term and subject. A result with DelFlg 1 or an empty TestCd
        ' counts as no test, which makes the first loop flag every record of the subject in this
        ' term.
        Dim wkSaiyou As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(prmGaki, prmSubjectCd)

        Dim wkSindanKan As TC_SINDAN_KAN
        Dim wkComent As FX_SINDAN_KAN_COMENT
        Dim wkId As FX_SINDAN_KAN_ID
        Dim wkSindanKan_add As TC_SINDAN_KAN

        '-----------------------------------------------------------------------
        ' 現在の学期でテストが定義されていない場合、宿題・確認等削除する
        For Each wkSindanKan In FindList(String.Empty, prmSubjectCd)
            ' Only records whose test belongs to prmGaki in the current year are touched, and
            ' within that term every record whose test is not the adopted one gets DelFlg 1. This
            ' loop edits this instance's LIST, while the loop below works through
            ' prmTCN.L_TC_SINDAN_KAN.
            If prmGaki = prmTEST.FindData(ComShare.GL.clsGlobal.G_Nendo, wkSindanKan.TestCd).Gaki Then
                If wkSaiyou.DelFlg <> 1 AndAlso Not String.IsNullOrEmpty(wkSaiyou.TestCd) AndAlso wkSaiyou.TestCd = wkSindanKan.TestCd Then
                    'なにもしない
                Else
                    wkSindanKan.DelFlg = 1
                End If
            End If
        Next
        '-----------------------------------------------------------------------

        ' テストコードが空ならなにもしない
        If wkSaiyou.DelFlg = 1 OrElse String.IsNullOrEmpty(wkSaiyou.TestCd) Then Exit Sub

        '-----------------------------------------------------------------------
        ' テストに定義された分析対応に基づきデフォルト診断・個別に基づき設定を行う
        For Each wkId In prmID.FindList(ComShare.GL.clsGlobal.G_Nendo, wkSaiyou.TestCd)
            wkComent = prmCOMMENT.FindData(ComShare.GL.clsGlobal.G_Nendo, wkId.SindanId)
            If Not String.IsNullOrEmpty(wkComent.SindanId) Then

                ' A blank result (empty TeacherId) gets its key fields filled; an existing record
                ' is edited in place. If wkId.Hyoka is empty, the lookup takes the first record of
                ' that view whatever its mark.
                wkSindanKan_add = prmTCN.L_TC_SINDAN_KAN.FindData(wkSaiyou.TestCd, prmSubjectCd, wkId.KantenCd, wkId.Hyoka)

                If String.IsNullOrEmpty(wkSindanKan_add.TeacherId) Then
                    wkSindanKan_add.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                    wkSindanKan_add.Nen = ComShare.GL.clsGlobal.G_Nen
                    wkSindanKan_add.SubjectCd = prmSubjectCd
                    wkSindanKan_add.TestCd = wkId.TestCd
                    wkSindanKan_add.KantenCd = wkId.KantenCd
                    wkSindanKan_add.Hyoka = wkId.Hyoka
                End If

                ' An existing record's Sindanbun is overwritten with the comment text too, and any
                ' deletion flag set by the first loop is cleared, so the adopted test's records
                ' survive the next save.
                wkSindanKan_add.Sindanbun = wkComent.Sindanbun
                wkSindanKan_add.DelFlg = 0
                ' A blank record is appended here with AddFlg 1; a found record is already in the
                ' list and is passed to CopyProperty instead.
                prmTCN.L_TC_SINDAN_KAN.SetData(wkSindanKan_add)
            End If
        Next
        '-----------------------------------------------------------------------
    End Sub


    ''' <summary>
    ''' (専用画面）宿題・確認等を学年と学期に基づき行う
    ''' </summary>
    ''' <param name="prmTCN"><c>TCN</c>クラス</param>
    ''' <param name="prmTEST">テスト情報</param>
    ''' <param name="prmID">分析対応IDリスト</param>
    ''' <param name="prmCOMMENT">コメント情報リスト</param>
    ''' <param name="prmNen">学年</param>
    ''' <param name="prmGaki">学期</param>
    ''' <param name="prmSubjectCd">科目コード</param>
    ''' <remarks>
    ''' 以下の情報に基づき生徒指導記録をデフォルト設定を行う
    ''' <list type="bullet">
    '''     <item>現在の学期にテスト定義がなければ宿題・確認等を削除する</item>
    '''     <item>テストコードがなければ処理を終了する</item>
    '''     <item>テストに定義された分析対応に基づきデフォルト診断・個別に基づき設定を行う</item>
    ''' </list>
    ''' </remarks>
    Public Sub SetDefaultEx(ByVal prmTCN As TCN, ByVal prmTEST As LIST_FX_TEST, ByVal prmID As LIST_FX_SINDAN_KAN_ID, ByVal prmCOMMENT As LIST_FX_SINDAN_KAN_COMENT, ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer)
        ' Same steps as SetDefault by term, except for two points. The adopted test is looked up
        ' by the global teacher, prmNen, the term and the subject. New records take prmNen instead
        ' of the global G_Nen.
        Dim wkSaiyou As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(ComShare.GL.clsGlobal.G_TeacherId, prmNen, prmGaki, prmSubjectCd)

        Dim wkSindanKan As TC_SINDAN_KAN
        Dim wkComent As FX_SINDAN_KAN_COMENT
        Dim wkId As FX_SINDAN_KAN_ID
        Dim wkSindanKan_add As TC_SINDAN_KAN

        '-----------------------------------------------------------------------
        ' 現在の学期でテストが定義されていない場合、宿題・確認等削除する
        For Each wkSindanKan In FindList(String.Empty, prmSubjectCd)
            ' Same term filter and deletion flagging as SetDefault, applied to this instance's
            ' LIST.
            If prmGaki = prmTEST.FindData(ComShare.GL.clsGlobal.G_Nendo, wkSindanKan.TestCd).Gaki Then
                If wkSaiyou.DelFlg <> 1 AndAlso Not String.IsNullOrEmpty(wkSaiyou.TestCd) AndAlso wkSaiyou.TestCd = wkSindanKan.TestCd Then
                    'なにもしない
                Else
                    wkSindanKan.DelFlg = 1
                End If
            End If
        Next
        '-----------------------------------------------------------------------

        ' テストコードが空ならなにもしない
        If wkSaiyou.DelFlg = 1 OrElse String.IsNullOrEmpty(wkSaiyou.TestCd) Then Exit Sub

        '-----------------------------------------------------------------------
        ' テストに定義された分析対応に基づきデフォルト診断・個別に基づき設定を行う
        For Each wkId In prmID.FindList(ComShare.GL.clsGlobal.G_Nendo, wkSaiyou.TestCd)
            wkComent = prmCOMMENT.FindData(ComShare.GL.clsGlobal.G_Nendo, wkId.SindanId)
            If Not String.IsNullOrEmpty(wkComent.SindanId) Then

                wkSindanKan_add = prmTCN.L_TC_SINDAN_KAN.FindData(wkSaiyou.TestCd, prmSubjectCd, wkId.KantenCd, wkId.Hyoka)

                If String.IsNullOrEmpty(wkSindanKan_add.TeacherId) Then
                    wkSindanKan_add.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                    wkSindanKan_add.Nen = prmNen
                    wkSindanKan_add.SubjectCd = prmSubjectCd
                    wkSindanKan_add.TestCd = wkId.TestCd
                    wkSindanKan_add.KantenCd = wkId.KantenCd
                    wkSindanKan_add.Hyoka = wkId.Hyoka
                End If

                ' As in SetDefault, the comment text replaces Sindanbun and clears DelFlg even on
                ' records that already existed.
                wkSindanKan_add.Sindanbun = wkComent.Sindanbun
                wkSindanKan_add.DelFlg = 0
                prmTCN.L_TC_SINDAN_KAN.SetData(wkSindanKan_add)
            End If
        Next
        '-----------------------------------------------------------------------
    End Sub


    ''' <summary>
    ''' Builds the test code from grade and subject rather than from the adopted test. It runs only
    ''' when at least one of terms 1 to 3 has a live adopted test for the subject, and never changes
    ''' records that already exist.
    ''' </summary>
    Public Sub SetDefault(ByVal prmTCN As TCN, ByVal prmTEST As LIST_FX_TEST, ByVal prmID As LIST_FX_SINDAN_KAN_ID, ByVal prmCOMMENT As LIST_FX_SINDAN_KAN_COMENT, ByVal prmSubjectCd As Integer)
        '-----------------------------------------------------------------------
        ' 当日程の命令で:"診断・完成"をテストコードで取得する
        '-----------------------------------------------------------------------
        Dim wkGaki As Boolean = False
        ' The first term with a live adopted test ends the scan; only the fact that one exists is
        ' used below, not its code.
        For gaki As Integer = 1 To 3
            Dim WkSaiyou As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(gaki, prmSubjectCd)
            If WkSaiyou.DelFlg <> 1 AndAlso Not String.IsNullOrEmpty(WkSaiyou.TestCd) Then
                wkGaki = True
                Exit For
            End If
        Next

        If wkGaki = False Then Exit Sub

        '-----------------------------------------------------------------------
        ' テストに定義された分析対応に基づきデフォルト診断・個別に基づき設定を行う
        '-----------------------------------------------------------------------
        Dim wkTestCd As String = ComShare.GL.clsGlobal.G_Nen.ToString + prmSubjectCd.ToString
        ' Both codes are plain string joins: G_Nen 2 and subject 3 give "23" and "023". Analysis
        ' IDs are read for the first code only and applied to both.
        Dim wkTestCd0 As String = "0" + ComShare.GL.clsGlobal.G_Nen.ToString + prmSubjectCd.ToString

        Dim wkComent As FX_SINDAN_KAN_COMENT

        For Each wkId In prmID.FindList(ComShare.GL.clsGlobal.G_Nendo, wkTestCd)
            wkComent = prmCOMMENT.FindData(ComShare.GL.clsGlobal.G_Nendo, wkId.SindanId)
            If Not String.IsNullOrEmpty(wkComent.SindanId) Then
                ' FindData searches this instance, and a record is built only when the lookup came
                ' back blank. Since SetData then uses the same criteria, it appends the record
                ' rather than copying it into an existing one.
                Dim wkSindanKan As TC_SINDAN_KAN = FindData(wkTestCd, prmSubjectCd, wkId.KantenCd, wkId.Hyoka)
                If String.IsNullOrEmpty(wkSindanKan.TeacherId) Then
                    wkSindanKan.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                    wkSindanKan.Nen = ComShare.GL.clsGlobal.G_Nen
                    wkSindanKan.SubjectCd = prmSubjectCd
                    wkSindanKan.TestCd = wkTestCd
                    wkSindanKan.KantenCd = wkId.KantenCd
                    wkSindanKan.Hyoka = wkId.Hyoka
                    wkSindanKan.Sindanbun = wkComent.Sindanbun
                    wkSindanKan.DelFlg = 0
                    SetData(wkSindanKan)

                End If

                ' The "0"-prefixed code is checked and filled independently, so one code can gain
                ' a record while the other already has one.
                Dim wkSindanKan0 As TC_SINDAN_KAN = FindData(wkTestCd0, prmSubjectCd, wkId.KantenCd, wkId.Hyoka)
                If String.IsNullOrEmpty(wkSindanKan0.TeacherId) Then
                    wkSindanKan0.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                    wkSindanKan0.Nen = ComShare.GL.clsGlobal.G_Nen
                    wkSindanKan0.SubjectCd = prmSubjectCd
                    wkSindanKan0.TestCd = wkTestCd0
                    wkSindanKan0.KantenCd = wkId.KantenCd
                    wkSindanKan0.Hyoka = wkId.Hyoka
                    wkSindanKan0.Sindanbun = wkComent.Sindanbun
                    wkSindanKan0.DelFlg = 0
                    SetData(wkSindanKan0)
                End If

            End If
        Next
        '-----------------------------------------------------------------------
    End Sub


    ''' <summary>
    ''' 現在の授業に定義された表題に関連する診断・完成を設定する（当日程の命令で）
    ''' </summary>
    ''' <param name="prmTCN">TCNクラス</param>
    ''' <param name="prmTEST">テストクラス</param>
    ''' <param name="prmID">分析対応関連クラス</param>
    ''' <param name="prmCOMMENT">コメントテストクラス</param>
    ''' <param name="prmNen">学年</param>
    ''' <param name="prmSubjectCd">科目コード</param>
    ''' <remarks>
    ''' 以下の条件を設定する
    ''' <list type="bullet">
    '''     <item>現在の授業に定義された「診断・完成」を取得する</item>
    '''     <item>上記で合格している場合にデフォルト設定行う</item>
    '''     <item>設定値は表題に関する「診断・完成」</item>
    ''' </list>
    ''' </remarks>
    Public Sub SetDefaultEx(ByVal prmTCN As TCN, ByVal prmTEST As LIST_FX_TEST, ByVal prmID As LIST_FX_SINDAN_KAN_ID, ByVal prmCOMMENT As LIST_FX_SINDAN_KAN_COMENT, ByVal prmNen As Integer, ByVal prmSubjectCd As Integer)
        '-----------------------------------------------------------------------
        ' 当日程の命令で:"診断・完成"をテストコードで取得する
        '-----------------------------------------------------------------------
        Dim wkGaki As Boolean = False
        For gaki As Integer = 1 To 3
            ' Same as the five-argument SetDefault, except that the adopted test is looked up per
            ' teacher and prmNen. prmNen also replaces G_Nen in the test codes and in new records.
            Dim WkSaiyou As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(ComShare.GL.clsGlobal.G_TeacherId, prmNen, gaki, prmSubjectCd)
            If WkSaiyou.DelFlg <> 1 AndAlso Not String.IsNullOrEmpty(WkSaiyou.TestCd) Then
                wkGaki = True
                Exit For
            End If
        Next

        If wkGaki = False Then Exit Sub

        '-----------------------------------------------------------------------
        ' テストに定義された分析対応に基づきデフォルト診断・個別に基づき設定を行う
        '-----------------------------------------------------------------------
        Dim wkTestCd As String = prmNen.ToString + prmSubjectCd.ToString
        ' With prmNen 3 and subject 12, the codes are "312" and "0312".
        Dim wkTestCd0 As String = "0" + prmNen.ToString + prmSubjectCd.ToString

        Dim wkComent As FX_SINDAN_KAN_COMENT

        For Each wkId In prmID.FindList(ComShare.GL.clsGlobal.G_Nendo, wkTestCd)
            wkComent = prmCOMMENT.FindData(ComShare.GL.clsGlobal.G_Nendo, wkId.SindanId)
            If Not String.IsNullOrEmpty(wkComent.SindanId) Then

                Dim wkSindanKan As TC_SINDAN_KAN = FindData(wkTestCd, prmSubjectCd, wkId.KantenCd, wkId.Hyoka)
                If String.IsNullOrEmpty(wkSindanKan.TeacherId) Then
                    wkSindanKan.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                    wkSindanKan.Nen = prmNen
                    wkSindanKan.SubjectCd = prmSubjectCd
                    wkSindanKan.TestCd = wkTestCd
                    wkSindanKan.KantenCd = wkId.KantenCd
                    wkSindanKan.Hyoka = wkId.Hyoka
                    wkSindanKan.Sindanbun = wkComent.Sindanbun
                    wkSindanKan.DelFlg = 0
                    SetData(wkSindanKan)

                End If

                Dim wkSindanKan0 As TC_SINDAN_KAN = FindData(wkTestCd0, prmSubjectCd, wkId.KantenCd, wkId.Hyoka)
                If String.IsNullOrEmpty(wkSindanKan0.TeacherId) Then
                    wkSindanKan0.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                    wkSindanKan0.Nen = prmNen
                    wkSindanKan0.SubjectCd = prmSubjectCd
                    wkSindanKan0.TestCd = wkTestCd0
                    wkSindanKan0.KantenCd = wkId.KantenCd
                    wkSindanKan0.Hyoka = wkId.Hyoka
                    wkSindanKan0.Sindanbun = wkComent.Sindanbun
                    wkSindanKan0.DelFlg = 0
                    SetData(wkSindanKan0)
                End If

            End If
        Next
        '-----------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Resolves the test code for the term and subject through L_TC_SAIYO.GetSindanTestCd, and
    ''' returns a blank record when there is none. Otherwise it returns the first record in
    ''' prmTCN.L_TC_SINDAN_KAN matching the view code from GetPKanten and the mark, or a blank
    ''' record when nothing matches.
    ''' </summary>
    Public Function GetSindan(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer, ByVal prmHyoka As String) As TC_SINDAN_KAN
        Dim wkTestCd As String = prmTCN.L_TC_SAIYO.GetSindanTestCd(prmGaki, prmSubjectCd)
        If String.IsNullOrEmpty(wkTestCd) Then Return New TC_SINDAN_KAN()

        Dim wkSindan As TC_SINDAN_KAN = prmTCN.L_TC_SINDAN_KAN.FindData(wkTestCd, prmSubjectCd, ComShare.clsUtil.GetPKanten(prmKantenCd), prmHyoka)
        Return wkSindan

    End Function


    ''' <summary>
    ''' A value type held in a field, so assigning its members changes _FindStructure in place. Find
    ''' ignores a String member that is empty and an Integer member that is -1.
    ''' </summary>
    Private Structure FindStructure
        Public TestCd As String
        Public SubjectCd As Integer
        Public KantenCd As Integer
        Public Hyoka As String

    End Structure

End Class ' LIST_TC_SINDAN_KAN
