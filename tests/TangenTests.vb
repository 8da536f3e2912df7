Imports ComTeacher
Imports Xunit

' Units, their viewpoints and sub-questions; scoring units and picking units and
' viewpoints for reports.
Public Class TangenTests
    Implements IDisposable

    Private ReadOnly T As New TestDb

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    Private Sub SeedUnit(cd As String, gaki As Integer, kbn As Integer, Optional horyu As Integer = 0, Optional subj As Integer = 3)
        T.Exec("INSERT INTO M_TANGEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TangenCd, TangenNm, TangenKbn, Sort, HoryuFlg, OmomiRitsu, Gengo) VALUES ('T1', 2024, 3, @p0, @p4, @p1, @p1, @p2, 1, @p3, 100, 0)", gaki, cd, kbn, horyu, subj)
    End Sub

    Private Sub SeedKanten(cd As String, nyujun As Integer, p As Integer, c As Integer, haiten As Integer, a As Integer, b As Integer)
        T.Exec("INSERT INTO M_KANTEN (TeacherId, Nendo, TangenCd, Nyujun, KantenCd, RyoikiCd, Haiten, HyokaA, HyokaB) VALUES ('T1', 2024, @p0, @p1, @p2, @p3, @p4, @p5, @p6)", cd, nyujun, p, c, haiten, a, b)
    End Sub

    ' A unit and its viewpoint are saved through the lists; the viewpoint's parent and child
    ' codes go to KantenCd and RyoikiCd, and the loaded list finds it again.
    <Fact>
    Public Sub SaveUnitAndViewpoint()
        Dim tan As New LIST_TC_TANGEN(T.Db, "T1", 3)
        tan.SetData(New TC_TANGEN With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .SubjectCd = 3, .TangenCd = "U9", .TangenNm = "たし算", .Sort = 1, .TangenKbn = 1, .HoryuFlg = 0})
        tan.updateM_TANGEN()
        Assert.Equal("たし算", T.Scalar("SELECT TangenNm FROM M_TANGEN WHERE TeacherId = 'T1' AND Nendo = 2024 AND Nen = 3 AND Gaki = 1 AND SubjectCd = 3 AND TangenCd = 'U9'"))

        Dim kan As New LIST_TC_KANTEN(T.Db, "T1", 3)
        kan.SetData(New TC_KANTEN With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .SubjectCd = 3, .TangenCd = "U9", .Nyujun = 1, .PKantenCd = 11, .CKantenCd = 1, .Haiten = 20})
        kan.updateM_KANTEN()
        Assert.Equal("11,1,20", T.Scalar("SELECT KantenCd || ',' || RyoikiCd || ',' || Haiten FROM M_KANTEN WHERE TangenCd = 'U9' AND Nyujun = 1"))
        Assert.Equal(20, New LIST_TC_KANTEN(T.Db, "T1", 3).FindData(1, 3, "U9", 11, 1).Haiten)
    End Sub

    ' Misses, held and mini-test units hidden, the data-less constructor, the ★ mark.
    <Fact>
    Public Sub HiddenUnitsAndMisses()
        SeedUnit("U1", 1, 1)
        SeedUnit("UH", 1, 1, horyu:=1)
        SeedUnit("UM", 1, CInt(ComShare.CS.clsCst.単元区分.ミニテスト))
        Dim lst As New LIST_TC_TANGEN(T.Db, "T1", 3)
        Assert.Equal({"U1"}, lst.FindList(1, 3).Select(Function(x) x.TangenCd))
        Assert.Equal("", lst.FindData(1, 3, "UM").TangenCd)
        lst.MiniTestMode = True
        Assert.Equal(2, lst.FindList(1, 3).Count)
        Assert.Equal({"U1", "UH"}, New LIST_TC_TANGEN(T.Db, "T1", 3, True).FindList(-1).Select(Function(x) x.TangenCd))
        Assert.Throws(Of NullReferenceException)(Sub() Call New LIST_TC_TANGEN(T.Db).FindList(1))

        Dim u As TC_TANGEN = lst.FindData(1, 3, "U1")
        u.UseMark = True
        u.DataExist = True
        Assert.Equal("★U1", u.ToString)
    End Sub

    ' A loaded viewpoint set again through SetData is replaced (no second row, an
    ' UPDATE); deleting a viewpoint of a teacher sub-unit also drops its sub-questions and scores.
    <Fact>
    Public Sub ViewpointReplaceAndCascadeDelete()
        SeedUnit("US", 1, CInt(ComShare.CS.clsCst.単元区分.ティーチャー小単元))
        SeedKanten("US", 1, 11, 1, 20, 16, 12)
        T.Exec("INSERT INTO M_TANGEN_SYO (TeacherId, Nendo, Nen, SubjectCd, TangenCd, RenNo, KantenCd, RyoikiCd, Haiten) VALUES ('T1', 2024, 3, 3, 'US', 1, 11, 1, 5), ('T1', 2024, 3, 3, 'US', 2, 12, 1, 5)")
        T.Exec("INSERT INTO D_TOKUTEN_SYO (JidoId, Nendo, TGKbn, TangenCd, KantenCd, RyoikiCd) VALUES ('T1-001', 2024, 1, 'US', 11, 1), ('T2-001', 2024, 1, 'US', 11, 1)")

        Dim kan As New LIST_TC_KANTEN(T.Db, "T1", 3)
        kan.SetData(New TC_KANTEN With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .SubjectCd = 3, .TangenCd = "US", .Nyujun = 1, .PKantenCd = 11, .CKantenCd = 1, .Haiten = 30, .HyokaA = 24, .HyokaB = 18})
        Assert.Single(kan.FindList(1, 3, "US"))
        kan.updateM_KANTEN()
        Assert.Equal(30, CInt(T.Scalar("SELECT Haiten FROM M_KANTEN")))

        Dim syo As New LIST_TC_TANGEN_SYO(T.Db, "T1", 3)
        Assert.Equal(2, syo.FindList(1, 3, "US").Count)
        Assert.Equal(-1, syo.FindData(1, 3, "US", 9).RenNo)

        Dim row As TC_KANTEN = kan.FindData(1, 3, "US", 1)
        row.DelFlg = 1
        kan.updateM_KANTEN()
        Assert.Empty(kan.FindList(1, 3, "US"))
        Assert.Equal("2", T.Scalar("SELECT group_concat(RenNo) FROM M_TANGEN_SYO"))
        Assert.Equal("T2-001", T.Scalar("SELECT group_concat(JidoId) FROM D_TOKUTEN_SYO"))
    End Sub

    ' Sub-questions are saved, replaced by key, and dropped for the checked terms.
    <Fact>
    Public Sub SubQuestions()
        SeedUnit("US", 1, CInt(ComShare.CS.clsCst.単元区分.ティーチャー小単元))
        Dim syo As New LIST_TC_TANGEN_SYO(T.Db, "T1", 3)
        syo.SetData(New TC_TANGEN_SYO With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .SubjectCd = 3, .TangenCd = "US", .RenNo = 1, .PKantenCd = 11, .CKantenCd = 1, .Haiten = 5})
        syo.updateM_TANGEN_SYO()
        syo.SetData(New TC_TANGEN_SYO With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .SubjectCd = 3, .TangenCd = "US", .RenNo = 1, .PKantenCd = 11, .CKantenCd = 1, .Haiten = 8})
        syo.updateM_TANGEN_SYO()
        Assert.Equal("1|8", String.Join("|", T.Db.Fill("SELECT COUNT(*), MAX(Haiten) FROM M_TANGEN_SYO").Rows(0).ItemArray))

        ' A held unit (Gaki 0) has its sub-questions deleted with the checked terms.
        SeedUnit("UH", 0, CInt(ComShare.CS.clsCst.単元区分.ティーチャー小単元), 1)
        syo.SetData(New TC_TANGEN_SYO With {.TeacherId = "T1", .Nen = 3, .Gaki = 0, .SubjectCd = 3, .TangenCd = "UH", .RenNo = 1, .PKantenCd = 11, .CKantenCd = 1, .Haiten = 4})
        syo.updateM_TANGEN_SYO()

        Dim again As New LIST_TC_TANGEN_SYO(T.Db, "T1", 3)
        again.SetDeleteFlag({True, False, False}, 3)
        again.updateM_TANGEN_SYO()
        Assert.Equal(0L, CLng(T.Scalar("SELECT COUNT(*) FROM M_TANGEN_SYO")))
    End Sub
    ' Units U9 (通常: viewpoints 30 and 50 points) and U8 (選択: 10 points), both of term 1 算数,
    ' the adoption row with the given flags, and a TCN for the diagnosis menu as the caller
    ' builds it.
    Private Function ScoredTcn(pHan As Integer, vHan As Integer) As TCN
        T.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei) VALUES ('T1', '佐藤', 1, 0)")
        SeedUnit("U9", 1, CInt(ComShare.CS.clsCst.単元区分.通常))
        SeedUnit("U8", 1, CInt(ComShare.CS.clsCst.単元区分.選択))
        SeedKanten("U9", 1, 11, 1, 30, 24, 18)
        SeedKanten("U9", 2, 12, 1, 50, 40, 30)
        SeedKanten("U8", 1, 11, 1, 10, 8, 6)
        T.Exec("INSERT INTO M_SAIYO (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestCd, IchiritsuFlg, PHanFlg, VHanFlg) VALUES ('T1', 2024, 3, 1, 3, 'T31', 0, @p0, @p1)", pHan, vHan)
        T.Exec("INSERT INTO M_SENTAKUTANGEN (TeacherId, Nendo, Nen, SubjectCd, TangenCd, SelectFlg) VALUES ('T1', 2024, 3, 3, 'U8', 1)")
        Dim sy As New ComSys.SY
        For g As Integer = 1 To 3
            sy.L_SY_GAKI.LIST.Add(New ComSys.SY_GAKI With {.Gakisei = 0, .Gaki = g})
        Next
        Dim tc As New TC(T.Db, sy, "T1")
        Return New TCN(ComShare.CS.clsCst.メニューNO.診断登録, T.Db, sy, tc, "T1", 3, False, False)
    End Function

    ' After loading, the unit carries its point total and A rate; with 通常 units adopted
    ' the report picks U9 and its viewpoints, and the totals count them.
    <Fact>
    Public Sub ScoreAndPickForReports()
        Dim tcn As TCN = ScoredTcn(1, 0)
        Dim u9 As TC_TANGEN = tcn.L_TC_TANGEN.FindData(1, 3, "U9")
        Assert.Equal("80|80|60", u9.HaitenGoukei & "|" & u9.HyokaARitu & "|" & u9.HyokaBRitu)
        Assert.Equal(80, u9.GetTangenHaiten(tcn))
        Assert.True(u9.ExistKanten(tcn, 1, 3, 12001))

        Assert.Equal({"U9"}, tcn.L_TC_TANGEN.PickupTangen(tcn, 1, 3).Select(Function(x) x.TangenCd))
        Assert.Equal({"U9"}, tcn.L_TC_TANGEN.PickupTangen(tcn, 1, 3, 12000).Select(Function(x) x.TangenCd))
        Assert.Equal({11001, 12001}, tcn.L_TC_KANTEN.PickupTangen(tcn, 1, 3, -1).Select(Function(x) x.KantenCd))
        Assert.Equal(80, tcn.L_TC_KANTEN.HaitenTotal(tcn, 1, 3, -1, True))
        Assert.Equal(50, tcn.L_TC_KANTEN.HaitenTotalEx(tcn, 1, 3, 12000))
        Assert.Equal(30, tcn.L_TC_KANTEN.HaitenTotal(u9, 11001))
    End Sub

    ' With only 選択 units adopted, U9 drops out and U8 stays (also as a chosen
    ' elective); viewpoints merge across units and per parent code.
    <Fact>
    Public Sub AdoptionFlagsAndMerging()
        Dim tcn As TCN = ScoredTcn(0, 1)
        Assert.Equal({"U8"}, tcn.L_TC_TANGEN.PickupTangen(tcn, 1, 3).Select(Function(x) x.TangenCd))
        Assert.Equal({"U8"}, tcn.L_TC_TANGEN.PickupTangen(tcn, 3).Select(Function(x) x.TangenCd))
        Assert.Equal(10, tcn.L_TC_KANTEN.HaitenKantenTotal(tcn, 1, 3, -1))

        Dim both As List(Of TC_TANGEN) = tcn.L_TC_TANGEN.FindList(1, 3)
        Dim merged As List(Of TC_KANTEN) = tcn.L_TC_KANTEN.PickupKanten(both)
        Assert.Equal("11001:40,12001:50", String.Join(",", merged.Select(Function(k) k.KantenCd & ":" & k.Haiten)))
        Dim byParent As List(Of TC_KANTEN) = tcn.L_TC_KANTEN.PickupKanten(both, ComShare.CS.clsCst.Enum集計単位.大分類)
        Assert.Equal("11:40,12:50", String.Join(",", byParent.Select(Function(k) k.PKantenCd & ":" & k.Haiten)))
        Assert.Equal(90, tcn.L_TC_KANTEN.HaitenTotal(both))
    End Sub

    ' The unit summary sums U9's viewpoints on a copy, so a second call gives the same
    ' total and the stored row keeps its own points.
    <Fact>
    Public Sub UnitSummaryLeavesTheStoredRows()
        Dim tcn As TCN = ScoredTcn(1, 0)
        Assert.Equal(80, tcn.L_TC_KANTEN.PickupTangenSummary(tcn, 1, 3, -1).Single.Haiten)
        Assert.Equal(80, tcn.L_TC_KANTEN.PickupTangenSummary(tcn, 1, 3, -1).Single.Haiten)
        Assert.Equal(30, tcn.L_TC_KANTEN.FindData(1, 3, "U9", 11, 1).Haiten)
    End Sub

    ' A 国語 unit without language weighting whose only viewpoint is 知技漢字 gets the
    ' rates -1; LIST_TC_KANTEN_ONLY gives one row per viewpoint, held only if all units are.
    <Fact>
    Public Sub FilteredUnitAndViewpointOnlyList()
        T.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei) VALUES ('T1', '佐藤', 1, 0)")
        SeedUnit("K1", 1, 1, subj:=1)
        SeedKanten("K1", 1, 11, 12, 20, 16, 12)
        SeedUnit("U1", 1, 1)
        SeedUnit("UH", 1, 1, horyu:=1)
        SeedUnit("UG", 2, 1, horyu:=1)
        SeedKanten("U1", 1, 11, 1, 10, 8, 6)
        SeedKanten("UH", 1, 11, 1, 10, 8, 6)
        SeedKanten("UG", 1, 12, 1, 10, 8, 6)
        T.Exec("INSERT INTO S_KANTEN (SubjectCd, KantenCd, KantenNm) VALUES (3, 11, '知識・技能'), (3, 12, '思考・判断・表現')")
        Dim sy As New ComSys.SY
        sy.L_SY_GAKI.LIST.Add(New ComSys.SY_GAKI With {.Gakisei = 0, .Gaki = 1})
        sy.L_SY_GAKI.LIST.Add(New ComSys.SY_GAKI With {.Gakisei = 0, .Gaki = 2})
        Dim tcn As New TCN(ComShare.CS.clsCst.メニューNO.単元配置, T.Db, sy, New TC(T.Db, sy, "T1"), "T1", 3, False, False)
        Assert.Equal(-1, tcn.L_TC_TANGEN.FindData(1, 1, "K1").HyokaARitu)

        Dim only As New LIST_TC_KANTEN_ONLY(T.Db, "T1", 3)
        Dim term1 As List(Of TC_KANTEN_ONLY) = only.FindList(1, 3)
        Assert.Equal("11:知識・技能:0", String.Join(",", term1.Select(Function(k) k.KantenCd & ":" & k.KantenNm & ":" & k.HoryuFlg)))
        Assert.Equal(1, only.FindData(2, 3, 12).HoryuFlg)
        Assert.Equal(-1, only.FindData(3, 3, 12).KantenCd)
    End Sub

    ' Last year's unit of the same code, with its viewpoint, sub-question and thresholds,
    ' stays out of this year's lists.
    <Fact>
    Public Sub ListsLoadOnlyTheCurrentYear()
        SeedUnit("U1", 1, 1)
        SeedKanten("U1", 1, 11, 1, 10, 8, 6)
        T.Exec("INSERT INTO S_KANTEN (SubjectCd, KantenCd, KantenNm) VALUES (3, 11, '知識・技能'), (3, 12, '思考・判断・表現')")
        T.Exec("INSERT INTO M_TANGEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TangenCd, TangenKbn, HoryuFlg) VALUES ('T1', 2023, 3, 1, 3, 'U1', 1, 0)")
        T.Exec("INSERT INTO M_KANTEN (TeacherId, Nendo, TangenCd, Nyujun, KantenCd, RyoikiCd, Haiten) VALUES ('T1', 2023, 'U1', 2, 12, 1, 30)")
        T.Exec("INSERT INTO M_TANGEN_SYO (TeacherId, Nendo, Nen, SubjectCd, TangenCd, RenNo, KantenCd, RyoikiCd, Haiten) VALUES ('T1', 2023, 3, 3, 'U1', 1, 12, 1, 9)")
        T.Exec("INSERT INTO M_SAIYO_KANTEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestKbn, KantenCd, RitsuA) VALUES ('T1', 2023, 3, 1, 3, 1, 12, 90)")
        Assert.Equal(10, New LIST_TC_KANTEN(T.Db, "T1", 3).FindList(1).Single.Haiten)
        Assert.Equal(11, New LIST_TC_KANTEN_ONLY(T.Db, "T1", 3).LIST.Single.KantenCd)
        Assert.Empty(New LIST_TC_TANGEN_SYO(T.Db, "T1", 3).LIST)
        Assert.Empty(New LIST_TC_SAIYOKANTEN(T.Db, "T1", 3).LIST)
    End Sub
End Class
