''' <summary>
''' Builds a fixed catalogue of CSV columns for a teacher's yearly records and keeps that teacher's
''' saved column settings from table M_SIDO_CSV in memory. The constructor first fills L_SIDO_ITEM
''' with one SIDO_CSV_ITEM per column, numbered by a running counter. It then stores the DB handle
''' and loads LIST for the given teacher, the global Nendo and the given Nen. InsertDefaultData
''' rewrites the table rows from the catalogue and reloads LIST, and ReadDefaultData copies
''' catalogue labels into LIST. SetData, updateM_SIDO_CSV, SidoCsvClear and Reload edit, persist,
''' wipe or refetch the list, while FindData and SetData share _FindStructure as the match criterion
''' for Find.
''' </summary>
Public Class LIST_TC_SIDO_CSV

    ''' <summary>
    ''' Holds the CsvId that Find compares against; FindData and SetData write it just before each
    ''' FindAll, so it is state shared between those calls and Find.
    ''' </summary>
    Private Structure FindStructure
        Dim CsvId As Integer
    End Structure
    ''' <summary>
    ''' Stays Nothing until SelectList runs; every member that walks LIST relies on the constructor
    ''' or Reload having loaded it first.
    ''' </summary>
    Public Property LIST As List(Of TC_SIDO_CSV) = Nothing

    ''' <summary>
    ''' The column catalogue, built once in the constructor in output order; InsertDefaultData,
    ''' FindCsvItem and ReadDefaultData read it, and Reload does not rebuild it.
    ''' </summary>
    Public Property L_SIDO_ITEM As List(Of SIDO_CSV_ITEM)

    ''' <summary>
    ''' Set in the constructor and in Reload; SelectData, InsertDefaultData, updateM_SIDO_CSV and
    ''' SidoCsvClear all issue their SQL through it.
    ''' </summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    Private _FindStructure As New FindStructure()

    '=========================================================
    'SIDO_CSV_ITEMクラス
    '=========================================================
    Public Class SIDO_CSV_ITEM
        ''' <summary>
        ''' These values classify an item and are not its DataId; DataId is the column number handed
        ''' out by the outer constructor, so adding subjects shifts DataIds but not DataType.
        ''' </summary>
        Enum Enumデータ種別
            年度 = 0
            年 = 1
            組 = 2
            出席番号 = 3
            名前 = 4
            評価 = 5
            評定 = 6
            総合的な学習_学習活動 = 7
            総合的な学習_観点 = 8
            総合的な学習_評価 = 9
            学級活動評価 = 10
            児童会活動評価 = 11
            クラブ活動評価 = 12
            学校行事評価 = 13
            年間行動1_基本的な生活習慣 = 14
            年間行動2_健康_体力の向上 = 15
            年間行動3_自主_自律 = 16
            年間行動4_責任感 = 17
            年間行動5_創意工夫 = 18
            年間行動6_思いやり_協力 = 19
            年間行動7_生命尊重_自然愛護 = 20
            年間行動8_勤労_奉仕 = 21
            年間行動9_公正_公平 = 22
            年間行動10_公共心_公徳心 = 23
            総合所見年間 = 24
            授業日数 = 25
            出停忌引 = 26
            欠席 = 27
            出席 = 28
            備考年間 = 29
            外国語活動 = 30
            道徳年間 = 31
            予備項目1 = 32
            予備項目2 = 33
            予備項目3 = 34
            予備項目4 = 35
            予備項目5 = 36
            予備項目6 = 37
            予備項目7 = 38
            予備項目8 = 39
            予備項目9 = 40
            予備項目10 = 41
        End Enum

        Public Property DataType As Enumデータ種別
        ''' <summary>
        ''' DataId, SubjectCd and KantenCd start at -1, so an item not built from a subject or
        ''' kanten keeps -1 in those fields.
        ''' </summary>
        Public Property DataId As Integer = -1
        Public Property SubjectCd As Integer = -1
        Public Property KantenCd As Integer = -1
        Public Property Text As String = String.Empty
        Public Property EditText As String = String.Empty
        ''' <summary>
        ''' 1 marks a reserve column; InsertDefaultData writes it to the HoryuFlg column, and
        ''' SelectData orders by it so these rows sort after the rest.
        ''' </summary>
        Public Property HoryuFlg As Integer = 0
        ''' <summary>
        ''' Constructor for fixed columns: Text is the caption and EditText starts as a copy of it.
        ''' </summary>
        Sub New(prmDataId As Integer, prmType As Enumデータ種別, prmText As String)
            Me.DataType = prmType
            Me.DataId = prmDataId
            Me.Text = prmText
            Me.EditText = Me.Text
            ' Only the ten 予備項目 types reach this branch; they get HoryuFlg 1 and an empty
            ' EditText, so ReadDefaultData gives them an empty HenshuNm while InsertDefaultData
            ' still stores Text in both name columns.
            If prmType = Enumデータ種別.予備項目1 OrElse
                        prmType = Enumデータ種別.予備項目2 OrElse
                        prmType = Enumデータ種別.予備項目3 OrElse
                        prmType = Enumデータ種別.予備項目4 OrElse
                        prmType = Enumデータ種別.予備項目5 OrElse
                        prmType = Enumデータ種別.予備項目6 OrElse
                        prmType = Enumデータ種別.予備項目7 OrElse
                        prmType = Enumデータ種別.予備項目8 OrElse
                        prmType = Enumデータ種別.予備項目9 OrElse
                        prmType = Enumデータ種別.予備項目10 Then
                Me.HoryuFlg = 1
                Me.EditText = String.Empty
            End If
        End Sub

        ''' <summary>
        ''' Builds an 評価 column for one subject and one kanten, captioned as the subject name, a
        ''' full-width space, then the kanten name.
        ''' </summary>
        Sub New(prmDataId As Integer, prmSubject As ComSys.SY_SUBJECT, prmKanten As ComSys.SY_KANTEN)

            Me.DataType = Enumデータ種別.評価
            Me.DataId = prmDataId
            Me.SubjectCd = prmSubject.SubjectCd
            Me.KantenCd = prmKanten.KantenCd
            Select Case prmSubject.SubjectCd
                ' When the subject code equals the ID of 図画工作, the caption uses that fixed text
                ' instead of SubjectNm; every other subject uses its own SubjectNm.
                Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.図画工作)
                    Me.Text = "図画工作" & "　" & prmKanten.KantenNm
                Case Else
                    Me.Text = prmSubject.SubjectNm & "　" & prmKanten.KantenNm
            End Select
            Me.EditText = Me.Text
        End Sub

        ''' <summary>
        ''' Builds the 評定 column for one subject; the caption rule matches the per-kanten
        ''' constructor, with 評定 in place of the kanten name.
        ''' </summary>
        Sub New(prmDataId As Integer, prmSubject As ComSys.SY_SUBJECT)

            Me.DataType = Enumデータ種別.評定
            Me.DataId = prmDataId
            Me.SubjectCd = prmSubject.SubjectCd
            Select Case prmSubject.SubjectCd
                Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.図画工作)
                    Me.Text = "図画工作" & "　" & "評定"
                Case Else
                    Me.Text = prmSubject.SubjectNm & "　" & "評定"
            End Select
            Me.EditText = Me.Text
        End Sub

        ''' <summary>
        ''' Builds a 外国語活動 column from a kanten, leaving SubjectCd at -1; any kanten passed here
        ''' gets DataType 外国語活動 and the 外国語活動 prefix in its caption.
        ''' </summary>
        Sub New(prmDataId As Integer, prmKanten As ComSys.SY_KANTEN)

            Me.DataType = Enumデータ種別.外国語活動
            Me.DataId = prmDataId
            Me.KantenCd = prmKanten.KantenCd
            Me.Text = "外国語活動" & "　" & prmKanten.KantenNm
            Me.EditText = Me.Text
        End Sub
    End Class

    ''' <summary>
    ''' Order matters: the catalogue is built first, then _DB is stored, and only then does
    ''' SelectList run, since SelectData reads _DB.
    ''' </summary>
    Public Sub New(prmDB As ComLib.DB.clsDB, prmTeacherId As String, prmNen As Integer)
        Dim cnt As Integer
        Try

            L_SIDO_ITEM = New List(Of SIDO_CSV_ITEM)
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(1, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.年度, "年度"))
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(2, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.年, "年"))
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(3, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.組, "組"))
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(4, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.出席番号, "出席番号"))
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(5, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.名前, "名前"))

            '教科まで追加
            cnt = 6
            ' Subject-by-kanten columns start at DataId 6, after the five fixed ones; e.g. with 2
            ' subjects kept and 3 kanten they take 6 to 11, the 評定 loop below then gives 12 and
            ' 13, and 総合的な学習 学習活動 gets 14.
            For Each tmpSub As ComSys.SY_SUBJECT In ComDB.DBGlobal.G_SY.L_SY_SUBJECT.LIST
                '特支学級の教科は出されない
                If tmpSub.SubjectCd > CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.知的教科)) Then
                    ' Subjects whose code exceeds the ID of 知的教科 are skipped here and in the 評定
                    ' loop, so both loops keep the same subjects in the same order.
                    Continue For
                End If

                '観点単位
                For Each tmpKan As ComSys.SY_KANTEN In ComDB.DBGlobal.G_SY.L_SY_KANTEN.GetKantenRyoiki(1, False)
                    ' Each pass adds one 評価 column and advances the counter; DataIds stay unique
                    ' and consecutive only because every Add in this constructor is followed by
                    ' cnt += 1.
                    L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, tmpSub, tmpKan))
                    cnt += 1
                Next
            Next

            '教科単位
            For Each tmpSub As ComSys.SY_SUBJECT In ComDB.DBGlobal.G_SY.L_SY_SUBJECT.LIST
                '特支学級の教科は出されない
                If tmpSub.SubjectCd > CInt(ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.知的教科)) Then
                    Continue For
                End If

                ' One 評定 column per kept subject, in L_SY_SUBJECT order, placed after all the
                ' per-kanten columns.
                L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, tmpSub))
                cnt += 1
            Next

            '総合的な学習
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.総合的な学習_学習活動, "総合的な学習　学習活動"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.総合的な学習_観点, "総合的な学習　観点"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.総合的な学習_評価, "総合的な学習　評価"))
            cnt += 1

            '学級活動評価
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.学級活動評価, "学級活動評価"))
            cnt += 1

            '児童会活動評価
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.児童会活動評価, "児童会活動評価"))
            cnt += 1

            'クラブ活動評価
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.クラブ活動評価, "クラブ活動評価"))
            cnt += 1

            '学校行事評価
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.学校行事評価, "学校行事評価"))
            cnt += 1

            '年間行動1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.年間行動1_基本的な生活習慣, "年間行動1　基本的な生活習慣"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.年間行動2_健康_体力の向上, "年間行動2　健康・体力の向上"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.年間行動3_自主_自律, "年間行動3　自主・自律"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.年間行動4_責任感, "年間行動4　責任感"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.年間行動5_創意工夫, "年間行動5　創意工夫"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.年間行動6_思いやり_協力, "年間行動6　思いやり・協力"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.年間行動7_生命尊重_自然愛護, "年間行動7　生命尊重・自然愛護"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.年間行動8_勤労_奉仕, "年間行動8　勤労・奉仕"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.年間行動9_公正_公平, "年間行動9　公正・公平"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.年間行動10_公共心_公徳心, "年間行動10　公共心・公徳心"))
            cnt += 1

            '授業日数
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.授業日数, "授業日数"))
            cnt += 1
            '出停忌引
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.出停忌引, "出停忌引"))
            cnt += 1
            '欠席(その他目的)
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.欠席, "欠席"))
            cnt += 1
            '出席(その他目的)
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.出席, "出席"))
            cnt += 1


            '総合所見
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.備考年間, "備考年間"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.総合所見年間, "総合所見年間"))
            cnt += 1

            '外国語活動
            For Each tmpKan As ComSys.SY_KANTEN In ComDB.DBGlobal.G_SY.L_SY_KANTEN.GetKantenRyoiki(1, False)
                ' Uses the same GetKantenRyoiki(1, False) list as the per-subject loop, so the
                ' number of 外国語活動 columns equals the number of kanten per subject.
                L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, tmpKan))
                cnt += 1
            Next

            '道徳観点
            Dim kan As New ComSys.SY_KANTEN
            kan.KantenCd = 99
            kan.KantenNm = "評価"
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, kan))
            cnt += 1
            '道徳
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.道徳年間, "道徳年間"))
            cnt += 1


            '予備項目
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.予備項目1, "予備項目1"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.予備項目2, "予備項目2"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.予備項目3, "予備項目3"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.予備項目4, "予備項目4"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.予備項目5, "予備項目5"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.予備項目6, "予備項目6"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.予備項目7, "予備項目7"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.予備項目8, "予備項目8"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.予備項目9, "予備項目9"))
            cnt += 1
            L_SIDO_ITEM.Add(New SIDO_CSV_ITEM(cnt, LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.予備項目10, "予備項目10"))
            cnt += 1

            _DB = prmDB
            SelectList(prmTeacherId, prmNen)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    '=========================================================
    '機能：一覧データを取得する
    '引数：教員ID、年
    '戻値：なし
    '=========================================================
    Private Sub SelectList(prmTeacherId As String, prmNen As Integer)
        Try
            ' LIST is replaced with a new list before querying, so a failing query leaves LIST
            ' empty rather than holding the previous contents.
            Me.LIST = New List(Of TC_SIDO_CSV)
            Dim dt As DataTable = SelectData(prmTeacherId, prmNen)

            Using (dt)
                For Each dr As DataRow In dt.Rows
                    Dim mdl = New TC_SIDO_CSV
                    mdl.TeacherId = dr("TeacherId").ToString
                    ' Nendo is not read into the model; the query already restricts rows to the
                    ' global Nendo.
                    mdl.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    mdl.CsvId = ComShare.clsUtil.gfncNullDefInt(dr("CsvId").ToString)
                    mdl.Retsu = ComShare.clsUtil.gfncNullDefInt(dr("Retsu").ToString)
                    mdl.SeisikiNm = dr("SeisikiNm").ToString
                    mdl.HenshuNm = dr("HenshuNm").ToString
                    mdl.HoryuFlg = ComShare.clsUtil.gfncNullDefInt(dr("HoryuFlg").ToString)
                    mdl.CsvKakidasi = ComShare.clsUtil.gfncNullDefInt(dr("CsvKakidasi").ToString)

                    ' Rows loaded from the table start with AddFlg and ModFlg 0, unlike entries
                    ' appended by SetData, which get AddFlg 1.
                    mdl.AddFlg = 0
                    mdl.ModFlg = 0
                    Me.LIST.Add(mdl)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    '=========================================================
    '機能：一覧データを取得する
    '引数：教員ID、年
    '戻値：DataTable
    '=========================================================
    Private Function SelectData(prmTeacherId As String, prmNen As Integer) As DataTable
        ' Rows come back ordered by HoryuFlg then Retsu, so LIST holds non-reserve columns first,
        ' each group in column order.
        Try
            Dim DT As DataTable = Nothing
            Dim SQL As New Text.StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      TeacherId")
            SQL.AppendLine("     ,Nen")
            SQL.AppendLine("     ,CsvId")
            SQL.AppendLine("     ,Retsu")
            SQL.AppendLine("     ,SeisikiNm")
            SQL.AppendLine("     ,HenshuNm")
            SQL.AppendLine("     ,HoryuFlg")
            SQL.AppendLine("     ,CsvKakidasi")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_SIDO_CSV ")
            SQL.AppendLine(" WHERE ")
            ' 0 = 0 lets every following condition start with AND whether or not the teacher
            ' filter is added.
            SQL.AppendLine("     0 = 0 ")
            ' With an empty or Nothing teacher ID the teacher condition is left out, so rows of
            ' every teacher for that Nendo and Nen are returned.
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                SQL.AppendLine(" AND ")
                SQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            End If
            SQL.AppendLine(" AND ")
            ' Nendo comes from the global G_Nendo, not from a parameter, so callers choose only
            ' the teacher and Nen.
            SQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      HoryuFlg")
            SQL.AppendLine("     ,Retsu ")

            DT = Me._DB.Fill(SQL.ToString)

            Return DT
        Catch ex As Exception
            Throw
        End Try
    End Function

    '=========================================================
    '機能：データを１件取得する
    '引数：CSV ID
    '戻値：データ
    '=========================================================
    Public Function FindData(prmCsvId As Integer) As TC_SIDO_CSV
        ' Returns the first LIST entry whose CsvId matches, or a new empty TC_SIDO_CSV when none
        ' does; a CsvId of -1 matches every entry and yields the first one.
        Try
            Me._FindStructure.CsvId = prmCsvId

            Dim curList As List(Of TC_SIDO_CSV) = Me.LIST.FindAll(AddressOf Find)
            If curList.Count = 0 Then
                Return New TC_SIDO_CSV()
            End If
            Return curList(0)
        Catch ex As Exception
            Throw
        End Try
    End Function

    '=========================================================
    '機能：一覧検索条件関数
    '引数：データ
    '戻値：Boolean
    '=========================================================
    Private Function Find(x As TC_SIDO_CSV) As Boolean
        Try
            ' The If branch is empty: a CsvId match, or a criterion of -1, falls through to Return
            ' True, and any other entry returns False.
            If x.CsvId = Me._FindStructure.CsvId OrElse
                            Me._FindStructure.CsvId = -1 Then
            Else
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    '=========================================================
    '機能：更新データを設定する
    '引数：DAT : データ
    '戻値：なし
    '=========================================================
    Public Sub SetData(prmDAT As TC_SIDO_CSV)
        ' Matches on prmDAT.CsvId; with no match the passed object itself is appended with AddFlg
        ' 1, otherwise the first match is updated by CopyProperty(prmDAT) and keeps its place in
        ' LIST.
        Me._FindStructure.CsvId = prmDAT.CsvId
        Dim curList As List(Of TC_SIDO_CSV) = Me.LIST.FindAll(AddressOf Find)
        If curList.Count = 0 Then
            prmDAT.AddFlg = 1
            Me.LIST.Add(prmDAT)
        Else
            curList(0).CopyProperty(prmDAT)
        End If
    End Sub

    '=========================================================
    '機能：指導マスタを更新する
    '引数：なし
    '戻値：なし
    '=========================================================
    Public Sub updateM_SIDO_CSV()
        Try
            '戻値は設定しない
            For cnt As Integer = Me.LIST.Count - 1 To 0 Step -1
                Me.LIST(cnt).updateM_SIDO_CSV(Me._DB)
                If Me.LIST(cnt).DelFlg = 1 Then
                    Me.LIST.RemoveAt(cnt)
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Replaces this teacher's rows for the global Nendo and the given Nen with one row per
    ''' catalogue item, then reloads LIST from the table; Retsu and CsvId both take DataId, both
    ''' name columns take Text, and CsvKakidasi starts at 0.
    ''' </summary>
    Public Sub InsertDefaultData(TeacherId As String, Nen As Integer)
        Try
            '削除
            Dim SQL As Text.StringBuilder = New Text.StringBuilder
            SQL.AppendLine(" DELETE FROM M_SIDO_CSV ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Nen.ToString()))

            ' The delete runs before the inserts, so rows from an earlier run are not kept
            ' alongside the new set.
            Me._DB.Execute(SQL.ToString, False)

            '作成
            For Each tmpItem As SIDO_CSV_ITEM In L_SIDO_ITEM

                SQL = New Text.StringBuilder
                SQL.AppendLine(" INSERT INTO M_SIDO_CSV ( ")
                SQL.AppendLine("      TeacherId ")
                SQL.AppendLine("     ,Nendo ")
                SQL.AppendLine("     ,Nen ")
                SQL.AppendLine("     ,CsvId ")
                SQL.AppendLine("     ,Retsu ")
                SQL.AppendLine("     ,SeisikiNm ")
                SQL.AppendLine("     ,HenshuNm ")
                SQL.AppendLine("     ,HoryuFlg ")
                SQL.AppendLine("     ,CsvKakidasi ")
                SQL.AppendLine(" ) VALUES ( ")
                SQL.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))
                SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
                SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Nen.ToString()))
                SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(tmpItem.DataId.ToString()))
                ' Retsu starts equal to CsvId, so the default column order is the catalogue order.
                SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(tmpItem.DataId.ToString()))
                SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(tmpItem.Text))
                ' HenshuNm is seeded from Text, not EditText, so reserve items store their caption
                ' here; ReadDefaultData later swaps in EditText, which is empty for them.
                SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(tmpItem.Text))
                SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(tmpItem.HoryuFlg.ToString()))
                SQL.AppendLine("     ,0 ")
                SQL.AppendLine(" ) ")

                Me._DB.Execute(SQL.ToString, False)
            Next

            ' Reloading replaces LIST, so any unsaved edits held in it are dropped.
            SelectList(TeacherId, Nen)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Linear search of the catalogue by DataId; returns Nothing when no item has that ID, e.g. an
    ''' ID beyond the last reserve column.
    ''' </summary>
    Public Function FindCsvItem(intId As Integer) As SIDO_CSV_ITEM
        For Each tmpItm As SIDO_CSV_ITEM In L_SIDO_ITEM
            If tmpItm.DataId = intId Then
                Return tmpItm
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Resets each LIST entry's HenshuNm to its catalogue EditText, matching CsvId to DataId;
    ''' entries with no catalogue item are left alone, and nothing is written to the table here.
    ''' </summary>
    Public Sub ReadDefaultData()
        Dim ItmDat As SIDO_CSV_ITEM
        Try

            For Each tmpDat As TC_SIDO_CSV In LIST
                ItmDat = FindCsvItem(tmpDat.CsvId)
                If ItmDat IsNot Nothing Then
                    tmpDat.HenshuNm = ItmDat.EditText
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns one past the highest Retsu among entries in the chosen group (HoryuFlg 1 when True,
    ''' 0 when False); e.g. Retsu 3 and 7 in the group give 8, and an empty group gives 1.
    ''' </summary>
    Public Function GetMaxRetsu(HoryuFlg As Boolean) As Integer
        Dim maxR As Integer = 0
        Try

            For Each tmpCsv As TC_SIDO_CSV In LIST
                If HoryuFlg = True Then
                    If tmpCsv.HoryuFlg = 1 Then
                        If maxR < tmpCsv.Retsu Then
                            maxR = tmpCsv.Retsu
                        End If
                    End If
                Else
                    If tmpCsv.HoryuFlg = 0 Then
                        If maxR < tmpCsv.Retsu Then
                            maxR = tmpCsv.Retsu
                        End If
                    End If
                End If
            Next
            Return maxR + 1
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sorts LIST in place by Retsu and returns that same list object; List.Sort is not stable, so
    ''' entries with equal Retsu may change order, and HoryuFlg is ignored.
    ''' </summary>
    Public Function RetsuSort() As List(Of TC_SIDO_CSV)
        Me.LIST.Sort(AddressOf Sort)
        Return LIST
    End Function

    Private Function Sort(ByVal a As TC_SIDO_CSV, ByVal b As TC_SIDO_CSV) As Integer
        If a.Retsu < b.Retsu Then
            Return -1
        ElseIf a.Retsu > b.Retsu Then
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Deletes the rows for the global teacher, Nendo and Nen, not for the teacher and Nen passed
    ''' at construction, then empties LIST; the catalogue in L_SIDO_ITEM is kept.
    ''' </summary>
    Public Sub SidoCsvClear()

        Dim SQL As New Text.StringBuilder

        SQL.AppendLine(" DELETE FROM M_SIDO_CSV ")
        SQL.AppendLine(" WHERE ")
        SQL.AppendLine("     0 = 0 ")
        SQL.AppendLine(" AND ")
        SQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(ComShare.GL.clsGlobal.G_TeacherId))
        SQL.AppendLine(" AND ")
        SQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
        SQL.AppendLine(" AND ")
        SQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nen.ToString()))

        Me._DB.Execute(SQL.ToString, False)
        Me.LIST.Clear()
    End Sub

    ''' <summary>
    ''' Swaps in a new DB handle and refetches LIST for the given teacher and Nen; L_SIDO_ITEM is
    ''' not rebuilt, so subject or kanten changes since construction do not reach the catalogue.
    ''' </summary>
    Public Sub Reload(prmDB As ComLib.DB.clsDB, prmTeacherId As String, prmNen As Integer)
        Try
            _DB = prmDB
            SelectList(prmTeacherId, prmNen)

        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
