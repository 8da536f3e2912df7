' Holds one textbook unit row for a teacher, class and subject sequence, together with its Meate
' entries keyed by number, and writes it to D_KYOUKASHO_TANGEN. KeepInputedMeate fills MeateList
' from input, and Update then replaces the stored rows. Update deletes the rows matching the
' current key, may record a sequence change through TC_KYOKASHO_MOVED, and inserts one row per
' MeateList entry, or one blank row when the list is empty. Delete removes the unit rows and the
' matching rows in two related tables.
Imports ComLib.DB
Imports ComShare
Imports ComShare.CS
Imports ComShare.GL.clsGlobal

Public Class TC_KYOUKASHO_TANGEN
    ''' <summary> 教師ID </summary>
    Public Property TeacherId As String
    ''' <summary> 年度 </summary>
    Public Property Nendo As Integer
    ''' <summary> 教科書単元コード </summary>
    Public Property KyoukashoTangenCd As String
    ''' <summary> 教科書単元名 </summary>
    Public Property TangenNm As String
    ''' <summary> 学年 </summary>
    Public Property Nen As Integer
    ''' <summary> クラスID </summary>
    Public Property ClassId As String
    ''' <summary> 教科中単元連番 </summary>
    Public Property SubjectSeqNo As Integer
    ''' <summary> 教科コード </summary>
    Public Property SubjectCd As Integer
    ''' <summary> 教科名 </summary>
    Public Property SubjectNm As String
    ''' <summary> 授業区分コード </summary>
    Public Property JunkyoCd As String
    ''' <summary> 学期（0=学年 1=１学期 2=２学期 3=３学期） </summary>
    Public Property Gaki As Integer
    ''' <summary> 並び順 </summary>
    Public Property Sort As Integer
    ''' <summary> 時数 </summary>
    Public Property Jisuu As Decimal
    ''' <summary> 時間削除Flg フラグ(1=削除 他=そのまま </summary>
    Public Property JisakuFlg As Integer
    ''' <summary> 削除フラグ </summary>
    Public Property SakujoFlg As Integer
    ''' <summary> 教材連番 </summary>
    Public Property RenNo As Integer
    ''' <summary> 目当て </summary>
    Public Property Meate As String
    ''' <summary> コメント </summary>
    Public Property Comment As String

    '2015追加
    ''' <summary>
    ''' 目当て③のリスト
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MeateList As New SortedList(Of Integer, TC_MEATE)
    ''' <summary>
    ''' 分割データの場合１、複数行に分割されている行の２行目
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BunkatuNo As Integer = 0
    ''' <summary>
    ''' 分割元の単元コード
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BunkatuMoto As String = String.Empty
    ''' <summary>
    ''' １７年度より後期は別行で表示する場合Trueをセットする
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property GakiRow As Boolean = False
    ''' <summary>
    ''' 学期連番
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property GakiNo As Integer = 0


    ''' <summary>
    ''' -1 means no previous sequence number. When it is set, Update deletes the rows stored under
    ''' this old number and inserts them under SubjectSeqNo, which moves the unit.
    ''' </summary>
    Public OldSubjectSeqNo As Integer = -1
    '※空は０
    Public Sub Update(ByVal prmDB As clsDB)
        Dim sql As New ComLib.StringBuilderEx
        '既存のデータを削除
        With sql
            .AppendLine("DELETE FROM D_KYOUKASHO_TANGEN")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", Me.TeacherId)
            ' The year condition uses the global G_Nendo, not this object's Nendo property.
            .AppendLine("AND Nendo = {0}", G_Nendo)
            .AppendLine("AND KyoukashoTangenCd = {0}", KyoukashoTangenCd)
            .AppendLine("AND ClassId = {0}", ClassId)
            If OldSubjectSeqNo = -1 Then
                .AppendLine("AND SubjectSeqNo = {0}", Me.SubjectSeqNo)
            Else
                .AppendLine("AND SubjectSeqNo = {0}", Me.OldSubjectSeqNo)
            End If

            .AppendLine("AND BunkatuNo = {0}", Me.BunkatuNo)
        End With
        prmDB.Execute(sql.ToString, False)

        '帳票用のデータを作る
        '教員の場合データがペア（SubjectSeqNo=0）の場合
        Dim matomeCheck As Integer
        ' matomeCheck becomes 1 only when the global teacher kind is 教員, JisakuFlg is not 1 and
        ' OldSubjectSeqNo is set. For example, 教員 with JisakuFlg 0 and OldSubjectSeqNo 2 gives 1,
        ' while JisakuFlg 1 gives 0.
        If G_TeacherKbn.ToString <> clsCst.先生区分.教員.ToID OrElse Me.JisakuFlg = 1 OrElse Me.OldSubjectSeqNo = -1 Then
            matomeCheck = 0
        Else
            matomeCheck = 1
        End If
        If matomeCheck = 1 Then
            Dim datmoved As TC_KYOKASHO_MOVED
            ' The lookup uses the global teacher id, unit code, grade and class. With no match,
            ' both the new and the old sequence numbers are inserted; otherwise the existing
            ' record only receives the new one.
            datmoved = TC_KYOKASHO_MOVED.Find(prmDB, G_TeacherId, KyoukashoTangenCd, Nen, ClassId)
            If datmoved Is Nothing Then
                TC_KYOKASHO_MOVED.Insert(prmDB, Me, Me.SubjectSeqNo, Me.OldSubjectSeqNo)
            Else
                datmoved.Update(prmDB, Me.SubjectSeqNo)
            End If

        End If

        ' Rows are inserted in ascending key order because MeateList is a SortedList. Each pass
        ' copies its entry into this object's RenNo, Meate and Comment, so after the loop they
        ' hold the last entry's values.
        If MeateList.Count > 0 Then
            For Each RenNo As Integer In MeateList.Keys
                Dim sqlMeate As New ComLib.SqlSupporter
                ' An empty or Nothing ClassId is stored on this object as a single space, so the
                ' change outlives this call.
                If String.IsNullOrEmpty(ClassId) Then
                    ClassId = " "
                End If
                Me.RenNo = RenNo
                Me.Meate = MeateList(RenNo).Meate
                Me.Comment = MeateList(RenNo).Comment
                sqlMeate.AddEx(Me, "GakiRow", "GakiNo", "MeateList")

                prmDB.Execute(sqlMeate.InsertSql("D_KYOUKASHO_TANGEN"), False)
            Next


        Else
            ' Even with no Meate entries, one row is still written with RenNo 0 and empty Meate
            ' and Comment, so the unit itself stays stored.
            Dim sqlMeate As New ComLib.SqlSupporter
            If String.IsNullOrEmpty(ClassId) Then
                ClassId = " "
            End If
            Me.RenNo = 0
            Me.Meate = String.Empty
            Me.Comment = String.Empty
            sqlMeate.AddEx(Me, "GakiRow", "GakiNo", "MeateList")

            prmDB.Execute(sqlMeate.InsertSql("D_KYOUKASHO_TANGEN"), False)

        End If

    End Sub

    Public Sub Delete(ByVal prmDB As clsDB)
        Dim sql As New ComLib.StringBuilderEx

        With sql
            .AppendLine("DELETE FROM D_KYOUKASHO_TANGEN")
            .AppendLine("WHERE")
            ' This uses the global G_TeacherId, not the TeacherId property that Update's delete
            ' uses.
            .AppendLine("    TeacherId = {0}", G_TeacherId)
            .AppendLine("AND Nendo = {0}", G_Nendo)
            .AppendLine("AND KyoukashoTangenCd = {0}", KyoukashoTangenCd)
            .AppendLine("AND ClassId = {0}", ClassId)
            .AppendLine("AND SubjectSeqNo = {0}", SubjectSeqNo)
            .AppendLine("AND BunkatuNo = {0}", BunkatuNo)
        End With
        prmDB.Execute(sql.ToString, False)

        With sql
            .Clear()
            ' The two related tables are cleared by teacher, class and unit code only, so their
            ' rows go regardless of subject sequence, BunkatuNo or year.
            .AppendLine("DELETE FROM D_KYOKASHO_BUNRUI_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", G_TeacherId)
            .AppendLine("AND ClassId = {0}", ClassId)
            .AppendLine("AND KyoukashoTangenCd = {0}", KyoukashoTangenCd)
        End With
        prmDB.Execute(sql.ToString, False)
        With sql
            .Clear()
            .AppendLine("DELETE FROM D_KYOKASHO_DOTOKU_NAIYO_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", G_TeacherId)
            .AppendLine("AND ClassId = {0}", ClassId)
            .AppendLine("AND KyoukashoTangenCd = {0}", KyoukashoTangenCd)
        End With
        prmDB.Execute(sql.ToString, False)
    End Sub

    ''' <summary>
    ''' For TangenNm "A", intKaisuu 2 and Jisuu 4, the result is "A(2/4)".
    ''' </summary>
    Public Function GetTangenName(ByVal intKaisuu As Integer) As String
        Return Me.TangenNm & "(" & intKaisuu.ToString & "/" & Me.Jisuu.ToString & ")"
    End Function

    ''' <summary>
    ''' Entries are keyed by prmKaisu. For an existing entry, the comment is cleared when it equals
    ''' that entry's Meate, so only text that differs is kept; for example, Meate "A" with input "A"
    ''' stores an empty Comment. A new entry gets only RenNo and Comment, and its Meate stays
    ''' Nothing.
    ''' </summary>
    Public Sub KeepInputedMeate(ByVal prmKaisu As Integer, ByVal prmComment As String)
        Dim dat As TC_MEATE
        Dim datOLD As TC_MEATE

        If MeateList.ContainsKey(prmKaisu) = True Then
            '既存データを変更する
            datOLD = MeateList(prmKaisu)
            If datOLD.Meate = prmComment Then
                '一致の場合
                datOLD.Comment = String.Empty
            Else
                datOLD.Comment = prmComment
            End If
        Else
            dat = New TC_MEATE
            dat.RenNo = prmKaisu
            dat.Comment = prmComment
            MeateList.Add(prmKaisu, dat)
        End If

    End Sub
End Class

''' <summary>
''' One Meate entry. When it is added through KeepInputedMeate, RenNo equals its key in MeateList.
''' </summary>
Public Class TC_MEATE
    ''' <summary> 教材連番 </summary>
    Public Property RenNo As Integer
    ''' <summary> 目当て </summary>
    Public Property Meate As String
    ''' <summary> コメント </summary>
    Public Property Comment As String
End Class
