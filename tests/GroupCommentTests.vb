Imports ComTeacher
Imports ComShare.CS
Imports Xunit

' Aggregation groups, unit test points, units under a report viewpoint, elective
' units, viewpoint texts, diagnosis notes and sentence endings, comment-import status.
Public Class GroupCommentTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own database and SY; the SY lives across all NewTcn calls of one
    ''' test.
    ''' </summary>
    Private ReadOnly T As New TestDb
    Private ReadOnly Sy As New ComSys.SY

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    ''' <summary>
    ''' Points the shared G_SY and G_DB globals at this test's SY and database, then builds a TCN
    ''' for the menu over a fresh TC for T1, grade 3; calling it again re-reads whatever has been
    ''' written since.
    ''' </summary>
    Private Function NewTcn(menu As clsCst.メニューNO) As TCN
        ComDB.DBGlobal.G_SY = Sy
        ComDB.DBGlobal.G_DB = T.Db
        If Sy.L_SY_GAKI.LIST.Count = 0 Then   ' three terms, or ProcNew holds every unit
            For g As Integer = 1 To 3
                Sy.L_SY_GAKI.LIST.Add(New ComSys.SY_GAKI With {.Gakisei = 0, .Gaki = g})
            Next
        End If
        ' INSERT OR IGNORE lets NewTcn be called repeatedly within one test.
        T.Exec("INSERT OR IGNORE INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei) VALUES ('T1', '佐藤', 1, 0)")
        Return New TCN(menu, T.Db, Sy, New TC(T.Db, Sy, "T1"), "T1", 3, False, False)
    End Function

    ''' <summary>
    ''' One unit of subject 3 for T1 in 2024, grade 3; TangenKbn comes from the caller, so tests can
    ''' seed normal or other kinds of unit.
    ''' </summary>
    Private Sub SeedTangen(gaki As Integer, cd As String, kbn As Integer)
        T.Exec("INSERT INTO M_TANGEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TangenCd, TangenNm, TangenKbn, Sort, HoryuFlg, HyojiFlg) " &
               "VALUES ('T1', 2024, 3, @p0, 3, @p1, 'たし算', @p2, 1, 0, 1)", gaki, cd, kbn)
    End Sub

    ''' <summary>
    ''' One adopted test for subject 3; PHanFlg comes from the caller, and the normal-unit test
    ''' shows it decides whether such units count.
    ''' </summary>
    Private Sub SeedSaiyo(gaki As Integer, testCd As String, pHan As Integer)
        T.Exec("INSERT INTO M_SAIYO (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestCd, PHanFlg, VHanFlg, IchiritsuFlg) VALUES ('T1', 2024, 3, @p0, 3, @p1, @p2, 1, 0)", gaki, testCd, pHan)
    End Sub

    ''' <summary>
    ''' Joins unit codes with commas; an empty sequence gives the empty string, which the miss
    ''' assertions compare against.
    ''' </summary>
    Private Function Codes(l As IEnumerable(Of TC_TANGEN)) As String
        Return String.Join(",", l.Select(Function(x) x.TangenCd))
    End Function

    <Fact>
    Public Sub GroupsAreSavedAndPickedPerTermAndSubject()
        ' Kind 4 rather than normal, so the group is picked here with no adopted test at all.
        SeedTangen(1, "U9", 4)
        Dim tcn As TCN = NewTcn(clsCst.メニューNO.無学年_福留補助単元作成)
        ' Group 2 of term 1, subject 3 is named 計算 and unit U9 is placed in it; each list is saved
        ' by its own update call.
        tcn.L_TC_FUKUNAME.SetData(New TC_FUKUNAME With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .SubjectCd = 3, .SyukeiCd = 2, .SyukeiNm = "計算"})
        tcn.L_TC_FUKUNAME.updateM_FUKUNAME()
        tcn.L_TC_TANGEN_FUKU.SetData(New TC_TANGEN_FUKU With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .TangenCd = "U9", .SyukeiCd = 2})
        tcn.L_TC_TANGEN_FUKU.updateM_TANGEN_FUKU()

        ' A fresh TCN re-reads the saved groups and unit links.
        tcn = NewTcn(clsCst.メニューNO.無学年_福留補助単元作成)
        ' Only group 2 has a unit, so it is the only number returned, and group 1 picks no units.
        Assert.Equal({2}, tcn.L_TC_TANGEN_FUKU.PickupSyukeiNo(tcn, 1, 3).ToArray)
        Assert.Equal("U9", Codes(tcn.L_TC_TANGEN_FUKU.PickupTangen(tcn, 1, 3, 2)))
        Assert.Equal("", Codes(tcn.L_TC_TANGEN_FUKU.PickupTangen(tcn, 1, 3, 1)))
        Dim f As TC_FUKUNAME = tcn.L_TC_FUKUNAME.FindData(-1, -1, -1)   ' wildcards: the first row
        Assert.Equal("計算", f.SyukeiNm)
        f.SyukeiNm = "図形"
        ' After Reset, FindData returns the saved name 計算 again, so the rename never reached the
        ' database.
        tcn.L_TC_FUKUNAME.Reset()
        Assert.Equal("計算", tcn.L_TC_FUKUNAME.FindData(1, 3, 2).SyukeiNm)
        ' U9 belongs to term 1, so a term-2 lookup misses and returns a blank row.
        Assert.Equal("", tcn.L_TC_TANGEN_FUKU.FindData(2, "U9").TangenCd)
    End Sub

    <Fact>
    Public Sub NormalUnitCountsOnlyWhenTheAdoptedTestTakesThem()
        ' A normal unit linked to group 2 with an adopted test whose PHanFlg is 0: the group is
        ' not picked until PHanFlg becomes 1.
        SeedTangen(1, "U9", CInt(clsCst.単元区分.通常))
        T.Exec("INSERT INTO M_TANGEN_FUKU (TeacherId, Nendo, Nen, Gaki, TangenCd, SyukeiCd) VALUES ('T1', 2024, 3, 1, 'U9', 2)")
        SeedSaiyo(1, "T31", 0)
        Dim tcn As TCN = NewTcn(clsCst.メニューNO.無学年_福留補助単元作成)
        Assert.Empty(tcn.L_TC_TANGEN_FUKU.PickupSyukeiNo(tcn, 1, 3))
        T.Exec("UPDATE M_SAIYO SET PHanFlg = 1")
        tcn = NewTcn(clsCst.メニューNO.無学年_福留補助単元作成)
        Assert.Equal({2}, tcn.L_TC_TANGEN_FUKU.PickupSyukeiNo(tcn, 1, 3).ToArray)
        Assert.Empty(tcn.L_TC_TANGEN_FUKU.PickupSyukeiNo(tcn, 1, 4))   ' another subject
    End Sub

    <Fact>
    Public Sub UnitPointsAreInsertedThenUpdated()
        ' The first update inserts the row; after reloading, updating the found row with Haiten1
        ' 60 changes it in place, so the count stays 1, and Nendo 2024 is stored though the object
        ' never sets it.
        Dim L As New LIST_TC_TANGEN_HAI(T.Db, "T1", 3)
        L.SetData(New TC_TANGEN_HAI With {.TeacherId = "T1", .Nen = 3, .SubjectCd = 3, .TangenCd = "U9", .Haiten1 = 50, .Haiten2 = 30, .Haiten3 = 20})
        L.updateM_TANGEN_HAI()
        L = New LIST_TC_TANGEN_HAI(T.Db, "T1", 3)
        Dim h As TC_TANGEN_HAI = L.FindData("")   ' the first row
        Assert.Equal({50, 30, 20}, {h.Haiten1, h.Haiten2, h.Haiten3})
        h.Haiten1 = 60
        L.updateM_TANGEN_HAI(h)
        Assert.Equal("1:60", T.Db.Fill("SELECT COUNT(*) n, MAX(Haiten1) h FROM M_TANGEN_HAI WHERE Nendo = 2024").Rows.Cast(Of DataRow).Select(Function(r) $"{r!n}:{r!h}").First)
        ' A missing unit code returns a row whose points are -1.
        Assert.Equal(-1, L.FindData("U8").Haiten1)
    End Sub

    <Fact>
    Public Sub UnitsUnderAReportViewpoint()
        ' Unit U9 is tied to viewpoint 11 of term 1, subject 3, and only that viewpoint picks it.
        SeedTangen(1, "U9", 4)
        Dim tcn As TCN = NewTcn(clsCst.メニューNO.学習評定入力)
        tcn.L_TC_TANGEN_HYOKA.SetData(New TC_TANGEN_HYOKA With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .SubjectCd = 3, .TangenCd = "U9", .KantenCd = 11})
        tcn.L_TC_TANGEN_HYOKA.updateM_TANGEN_HYOKA()
        tcn = NewTcn(clsCst.メニューNO.学習評定入力)
        Dim L As LIST_TC_TANGEN_HYOKA = tcn.L_TC_TANGEN_HYOKA
        Assert.Equal("U9", Codes(L.PickupTangen(tcn, 1, 3, 11)))
        Assert.Equal("", Codes(L.PickupTangen(tcn, 1, 3, 12)))
        ' The found row is edited in memory; Reset brings the saved viewpoint 11 back, and a
        ' term-2 lookup misses with a blank row.
        L.FindData(1, 3, "U9").KantenCd = 12
        L.Reset()
        Assert.Equal(11, L.FindData(1, 3, "U9").KantenCd)
        Assert.Equal("", L.FindData(2, 3, "U9").TangenCd)
    End Sub

    <Fact>
    Public Sub OnlySelectedElectiveUnitsArePicked()
        ' Both units have adopted tests with PHanFlg 1, so the selection flag is the only
        ' difference: U9 is selected, U8 is not.
        SeedTangen(1, "U9", 4)
        SeedTangen(2, "U8", 4)
        SeedSaiyo(1, "T31", 1)
        SeedSaiyo(2, "T32", 1)
        Dim s As New TC_SENTAKU_TANGEN With {.TeacherId = "T1", .Nen = 3, .SubjectCd = 3, .TangenCd = "U9", .SelectFlg = 1}
        s.updateM_SENTAKU_TANGEN(T.Db)
        Dim s0 As New TC_SENTAKU_TANGEN With {.TeacherId = "T1", .Nen = 3, .SubjectCd = 3, .TangenCd = "U8", .SelectFlg = 0}
        s0.updateM_SENTAKU_TANGEN(T.Db)
        Dim tcn As TCN = NewTcn(clsCst.メニューNO.選択単元作成)
        Assert.Equal("U9", Codes(tcn.L_TC_TANGEN.PickupTangen(tcn, 3)))
        ' Clearing every selection flag in M_SENTAKUTANGEN leaves nothing to pick.
        T.Exec("UPDATE M_SENTAKUTANGEN SET SelectFlg = 0")
        tcn = NewTcn(clsCst.メニューNO.選択単元作成)
        Assert.Empty(tcn.L_TC_TANGEN.PickupTangen(tcn, 3))
    End Sub

    <Fact>
    Public Sub OwnViewpointTextOrTheCatalogueText()
        ' A catalogue row for viewpoint 12 goes into the fixed database; the list is loaded before
        ' the connection closes and is used afterwards without one.
        Dim fix As New ComLib.DB.clsDB
        fix.Connect(ComShare.GL.Path.P_FixPass, False)
        fix.Execute("INSERT INTO FX_HYOKA (Nen, SubjectCd, KantenCd, KantenNm) VALUES (3, 3, 12, '考えている')", Array.Empty(Of Object))
        Dim fx As New ComTangen.LIST_FX_HYOKA(fix)
        fix.DisConnect(True)

        Dim tcn As TCN = NewTcn(clsCst.メニューNO.単元問題評価入力)
        ' T1's own text covers viewpoint 11 only.
        tcn.L_TC_HYOKA.SetData(New TC_HYOKA With {.TeacherId = "T1", .Nen = 3, .SubjectCd = 3, .KantenCd = 11, .HyokaKanten = "よくできた"})
        tcn.L_TC_HYOKA.updateM_HYOKA()
        tcn = NewTcn(clsCst.メニューNO.単元問題評価入力)
        ' Viewpoint 11 uses T1's text; viewpoint 12 has none, so the catalogue text is returned
        ' instead.
        Assert.Equal("よくできた", tcn.L_TC_HYOKA.GetKantenHyoka(tcn, 3, 11, fx))
        Assert.Equal("考えている", tcn.L_TC_HYOKA.GetKantenHyoka(tcn, 3, 12, fx))
        Assert.Equal(-1, tcn.L_TC_HYOKA.FindData(3, 12).KantenCd)   ' the fallback adds nothing
    End Sub

    Private Function NewFx() As ComTangen.FX
        ' Fixed data: test T31 for 2024, term 1, subject 3, with mark-C diagnosis ids for
        ' viewpoints 11 and 12 but note text only for S1, so only viewpoint 11 can yield a note.
        Dim fix As New ComLib.DB.clsDB
        fix.Connect(ComShare.GL.Path.P_FixPass, False)
        fix.Execute("INSERT INTO FX_TEST (Nendo, TestCd, Nen, Gaki, Gakisei, SubjectCd) VALUES (2024, 'T31', 3, 1, 3, 3)", Array.Empty(Of Object))
        fix.Execute("INSERT INTO FX_SINDAN_KAN_ID (Nendo, TestCd, KantenCd, Hyoka, SindanId) VALUES (2024, 'T31', 11, 'C', 'S1')", Array.Empty(Of Object))
        fix.Execute("INSERT INTO FX_SINDAN_KAN_ID (Nendo, TestCd, KantenCd, Hyoka, SindanId) VALUES (2024, 'T31', 12, 'C', 'S9')", Array.Empty(Of Object))
        fix.Execute("INSERT INTO FX_SINDAN_KAN_COMENT (Nendo, SindanId, Sindanbun) VALUES (2024, 'S1', 'くり上がりに注意')", Array.Empty(Of Object))
        Dim fx As New ComTangen.FX(fix, 3, clsCst.メニューNO.診断登録)
        fix.DisConnect(True)
        Return fx
    End Function

    <Fact>
    Public Sub DefaultDiagnosisNoteIsWrittenAndFound()
        ' An adopted test with PHanFlg 1 in term 1 lets SetDefault build notes from T31.
        SeedSaiyo(1, "T31", 1)
        Dim fx As ComTangen.FX = NewFx()
        Dim tcn As TCN = NewTcn(clsCst.メニューNO.診断登録)
        ' SetDefault fills the notes for term 1, subject 3; the single saved row shows viewpoint
        ' 12 produced nothing without note text.
        tcn.L_TC_SINDAN_KAN.SetDefault(tcn, fx.L_FX_TEST, fx.L_FX_SINDAN_KAN_ID, fx.L_FX_SINDAN_KAN_COMENT, 1, 3)
        tcn.L_TC_SINDAN_KAN.updateM_SINDAN_KAN()
        Assert.Equal("T31:11:C:くり上がりに注意", T.Db.Fill("SELECT TestCd, KantenCd, Hyoka, Sindanbun FROM M_SINDAN_KAN WHERE Nendo = 2024").Rows.Cast(Of DataRow).
                     Select(Function(r) $"{r!TestCd}:{r!KantenCd}:{r!Hyoka}:{r!Sindanbun}").Single)

        ' The same test, viewpoint and mark under another subject is a row of its own.
        Call New TC_SINDAN_KAN With {.TeacherId = "T1", .Nen = 3, .SubjectCd = 4, .TestCd = "T31", .KantenCd = 11, .Hyoka = "C", .Sindanbun = "別"}.updateM_SINDAN_KAN(T.Db)
        ' The subject-4 note is added beside the subject-3 one instead of replacing it.
        Assert.Equal(2L, T.Scalar("SELECT COUNT(*) FROM M_SINDAN_KAN WHERE TestCd = 'T31' AND KantenCd = 11"))

        ' A fresh TCN re-reads the notes from the database.
        tcn = NewTcn(clsCst.メニューNO.診断登録)
        ' GetSindan takes the packed viewpoint code and looks the note up by its parent part.
        Assert.Equal("くり上がりに注意", tcn.L_TC_SINDAN_KAN.GetSindan(tcn, 1, 3, ComShare.clsUtil.GetKanten(11, 1), "C").Sindanbun)

        ' A sentence ending for mark A of subject 3 is saved, then read back by a new list.
        tcn.L_TC_SINDAN_BUNMATSU.SetData(New TC_SINDAN_BUNMATSU With {.TeacherId = "T1", .Nen = 3, .SubjectCd = 3, .Hyoka = "A", .Bunmatsu = "です。"})
        tcn.L_TC_SINDAN_BUNMATSU.updateM_SINDAN_BUNMATSU()
        Dim b As New LIST_TC_SINDAN_BUNMATSU(T.Db, "T1", 3)
        Assert.Equal("です。", b.FindData(3, "").Bunmatsu)   ' empty mark: the first entry
        ' A mark with no saved ending returns a blank entry.
        Assert.Equal("", b.FindData(3, "B").Bunmatsu)
    End Sub

    <Fact>
    Public Sub WithoutAnAdoptedTestOldNotesAreDeletedAndNothingIsFound()
        ' The adopted-test row has an empty TestCd, so T31 is not adopted.
        SeedSaiyo(1, "", 1)
        T.Exec("INSERT INTO M_SINDAN_KAN (TeacherId, Nendo, Nen, SubjectCd, TestCd, KantenCd, Hyoka, Sindanbun) VALUES ('T1', 2024, 3, 3, 'T31', 11, 'C', '古い')")
        Dim fx As ComTangen.FX = NewFx()
        Dim tcn As TCN = NewTcn(clsCst.メニューNO.診断登録)
        ' With no adopted test, SetDefault plus the update leaves the table empty, removing even
        ' the old note inserted above.
        tcn.L_TC_SINDAN_KAN.SetDefault(tcn, fx.L_FX_TEST, fx.L_FX_SINDAN_KAN_ID, fx.L_FX_SINDAN_KAN_COMENT, 1, 3)
        tcn.L_TC_SINDAN_KAN.updateM_SINDAN_KAN()
        Assert.Equal(0, CInt(T.Scalar("SELECT COUNT(*) FROM M_SINDAN_KAN")))
        ' The lookup misses and returns a blank note.
        Dim miss As TC_SINDAN_KAN = tcn.L_TC_SINDAN_KAN.GetSindan(tcn, 1, 3, 11000, "C")
        Assert.Equal("", miss.TestCd)
    End Sub

    <Fact>
    Public Sub ImportStatusIsWrittenAndLoadedByTc()
        ' Nendo is not set on the object, yet it is stored as 2024.
        Dim s As New TC_SYOSETSU_GAKUTORE With {.TeacherId = "T1", .Nen = 3, .SubjectCd = 3, .TangenCd = "U9", .Gengo = 0, .Status = 1}
        s.updateM_SYOSETSU_GAKUTORE(T.Db)
        Assert.Equal("2024:1", T.Db.Fill("SELECT Nendo, Status FROM M_SYOSETSU_GAKUTORE WHERE TeacherId = 'T1' AND TangenCd = 'U9'").Rows.Cast(Of DataRow).Select(Function(r) $"{r!Nendo}:{r!Status}").Single)
        ' The TC is built from the database alone; LoadData is what fills L_TC_SYOSETSU_GAKUTORE
        ' with the single saved status row.
        Dim tc As New TC(T.Db)
        tc.LoadData(T.Db)
        Dim row As TC_SYOSETSU_GAKUTORE = tc.L_TC_SYOSETSU_GAKUTORE.LIST.Single
        Assert.Equal({3, 3, 1}, {row.Nen, row.SubjectCd, row.Status})
        Assert.Equal("U9", row.TangenCd)
    End Sub
End Class
