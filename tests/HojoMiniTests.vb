Imports ComTeacher
Imports ComShare.CS
Imports Xunit

' Supplementary-record items per unit (M_TANGEN_HOJO) and mini tests
' (M_TANGEN_MINI, M_KANTEN_MINI, M_SAIYO_MINI).
Public Class HojoMiniTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own database and SY, and the SY lives across the NewTcn calls of
    ''' one test.
    ''' </summary>
    Private ReadOnly T As New TestDb
    Private ReadOnly Sy As New ComSys.SY

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    ''' <summary>A teacher T1, a TC for it and a TCN loaded for the menu, as the caller builds them.</summary>
    Private Function NewTcn(menu As clsCst.メニューNO, Optional nen As Integer = 3) As TCN
        ' The shared globals are pointed at this test's SY and database before anything is built.
        ComDB.DBGlobal.G_SY = Sy
        ComDB.DBGlobal.G_DB = T.Db
        ' The scalar is compared as text, and the teacher is inserted only when absent, so NewTcn
        ' can run more than once per test.
        If T.Scalar("SELECT COUNT(*) FROM M_SENSEI WHERE TeacherId = 'T1'").ToString = "0" Then
            T.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei) VALUES ('T1', '佐藤', 1, 0)")
        End If
        ' A fresh TC and TCN on each call, so a repeat call reads the current database.
        Dim tc As New TC(T.Db, Sy, "T1")
        Return New TCN(menu, T.Db, Sy, tc, "T1", nen, False, False)
    End Function

    ''' <summary>
    ''' One unit for T1 in 2024, grade 3, term and subject and unit code chosen by the caller, with
    ''' TangenKbn 1.
    ''' </summary>
    Private Sub SeedTangen(gaki As Integer, subj As Integer, cd As String)
        T.Exec("INSERT INTO M_TANGEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TangenCd, TangenNm, TangenKbn, Sort, HoryuFlg, HyojiFlg) " &
               "VALUES ('T1', 2024, 3, @p0, @p1, @p2, 'たし算', 1, 1, 0, 1)", gaki, subj, cd)
    End Sub

    <Fact>
    Public Sub ForeignLanguageDefaultsAreSavedAndDeletedByViewpoint()
        SeedTangen(1, 14, "U9")
        ' SY supplies the name of viewpoint 11011 for subject 14, which becomes item 1's KantenNm.
        Sy.L_SY_KANTEN.LIST.Add(New ComSys.SY_KANTEN With {.SubjectCd = 14, .KantenCd = 11011, .KantenNm = "聞くこと"})
        Dim tcn As TCN = NewTcn(clsCst.メニューNO.単元配置)
        Dim L As LIST_TC_TANGEN_HOJO = tcn.L_TC_TANGEN_HOJO
        ' The default set builds three items for U9 in memory; nothing reaches the table until
        ' updateM_TANGEN_HOJO runs.
        L.外国語補助簿デフォルト設定(Sy, "U9")
        L.外国語補助簿デフォルト設定(Sy, "U9")   ' a repeat call updates the same three items
        Assert.Equal(3, L.LIST.Count)
        L.updateM_TANGEN_HOJO()

        Dim dt As DataTable = T.Db.Fill("SELECT RenNo, KantenCd, RyoikiCd, KantenNm, Komoku, UseTest, Nendo FROM M_TANGEN_HOJO ORDER BY RenNo")
        Assert.Equal(3, dt.Rows.Count)
        ' Items 1 to 3 map to viewpoints 11/11, 12/12 and 13/13, with UseTest set only on item 1;
        ' Nendo 2024 is filled in on save.
        Assert.Equal({"1:11:11:1", "2:12:12:0", "3:13:13:0"},
                     dt.Rows.Cast(Of DataRow).Select(Function(r) $"{r!RenNo}:{r!KantenCd}:{r!RyoikiCd}:{r!UseTest}").ToArray)
        Assert.Equal("聞くこと", dt.Rows(0)!KantenNm)
        Assert.Equal("プリント", dt.Rows(2)!Komoku)
        Assert.Equal(2024, CInt(dt.Rows(0)!Nendo))

        ' Read back through the unit join, then delete viewpoint 12/12: saved at once.
        Dim reread As New LIST_TC_TANGEN_HOJO(T.Db, tcn, "T1", 3)
        Assert.Equal(3, reread.FindList(14, "U9").Count)
        ' DeleteData by packed viewpoint code removes item 2 from the table at once, with no
        ' update call, and from LIST.
        reread.DeleteData(14, {ComShare.clsUtil.GetKanten(12, 12)})
        Assert.Equal("1,3", String.Join(",", T.Db.Fill("SELECT RenNo FROM M_TANGEN_HOJO ORDER BY RenNo").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
        Assert.Equal(2, reread.LIST.Count)
    End Sub

    ' The template's item 1 of a subject other than the current one is saved with its
    ' text and test flag.
    <Fact>
    Public Sub DefaultSetSavesTheTemplatesFirstItem()
        ' Positional rows for the fixed FX_KANTEN_HOJO table: unit U9, items 1 and 2.
        SeedTangen(1, 14, "U9")
        Dim fix As New ComLib.DB.clsDB
        fix.Connect(ComShare.GL.Path.P_FixPass, False)
        fix.Execute("INSERT INTO FX_KANTEN_HOJO VALUES (2024, 'U9', 1, 'テスト', 1, 11, 11), (2024, 'U9', 2, '発表', 0, 12, 12)", Array.Empty(Of Object))
        Dim hojo As New ComTangen.LIST_FX_KANTEN_HOJO(fix)
        fix.DisConnect(True)
        ' DefaultSet writes straight to the table: the query that follows runs with no update call
        ' and finds both template items with their text and test flags.
        NewTcn(clsCst.メニューNO.単元配置).L_TC_TANGEN_HOJO.DefaultSet(hojo, 14, "U9")
        Assert.Equal("1:テスト:1,2:発表:0", T.Scalar("SELECT group_concat(x) FROM (SELECT RenNo || ':' || Komoku || ':' || UseTest AS x FROM M_TANGEN_HOJO ORDER BY RenNo)"))
    End Sub

    <Fact>
    Public Sub ItemsOfAUnitNotOfThisTeacherOrYearAreNotLoaded()
        SeedTangen(1, 14, "U9")
        ' Only the first row is loaded: the second names unit U8, which has no M_TANGEN row, and
        ' the third is from another year.
        T.Exec("INSERT INTO M_TANGEN_HOJO (TeacherId, Nendo, Nen, SubjectCd, TangenCd, KantenCd, RyoikiCd, RenNo, Komoku, Sort, UseTest) VALUES ('T1', 2024, 3, 14, 'U9', 11, 11, 1, 'a', 1, 1)")
        T.Exec("INSERT INTO M_TANGEN_HOJO (TeacherId, Nendo, Nen, SubjectCd, TangenCd, KantenCd, RyoikiCd, RenNo, Komoku, Sort, UseTest) VALUES ('T1', 2024, 3, 14, 'U8', 11, 11, 1, 'b', 1, 1)")
        T.Exec("INSERT INTO M_TANGEN_HOJO (TeacherId, Nendo, Nen, SubjectCd, TangenCd, KantenCd, RyoikiCd, RenNo, Komoku, Sort, UseTest) VALUES ('T1', 2023, 3, 14, 'U9', 12, 12, 2, 'c', 2, 0)")
        ' The list accepts Nothing in place of the TCN here.
        Dim L As New LIST_TC_TANGEN_HOJO(T.Db, Nothing, "T1", 3)
        Assert.Equal({"a"}, L.LIST.Select(Function(x) x.Komoku).ToArray)
        ' A miss returns a blank, unlisted item.
        Dim miss As TC_TANGEN_HOJO = L.FindData(14, "U9", -1, 7)
        Assert.Equal("", miss.TangenCd)
        Assert.DoesNotContain(miss, L.LIST)
    End Sub

    <Fact>
    Public Sub PickupKantenSkipsUnusedTestItemDeletedAndClearedItems()
        ' Items built in memory from the defaults; PickupKanten returns each usable item's packed
        ' code, such as 11011 for viewpoint 11 with child 11.
        Dim L As New LIST_TC_TANGEN_HOJO(T.Db, Nothing, "T1", 3)
        L.外国語補助簿デフォルト設定(Sy, "U9")
        Assert.Equal({11011, 12012, 13013}, L.PickupKanten(14, "U9").ToArray)
        ' Clearing UseTest, setting DelFlg or setting PKantenCd to -1 each drops an item from
        ' PickupKanten.
        L.FindData(14, "U9", -1, 1).UseTest = 0
        Assert.Equal({12012, 13013}, L.PickupKanten(14, "U9").ToArray)
        L.FindData(14, "U9", -1, 2).DelFlg = 1
        L.FindData(14, "U9", -1, 3).PKantenCd = -1
        Assert.Empty(L.PickupKanten(14, "U9"))
        ' Viewpoint 11/0 matches every child of parent 11; 0/12 any parent with child 12.
        Assert.Equal(1, L.FindList(14, "U9", ComShare.clsUtil.GetKanten(11, 0))(0).RenNo)
        ' FindList does not skip the DelFlg item: RenNo 2 is still found, and the empty unit code
        ' matched U9 here.
        Assert.Equal(2, L.FindList(14, "", ComShare.clsUtil.GetKanten(0, 12))(0).RenNo)
    End Sub

    Private Sub SeedMini(subj As Integer, haiten As Integer(), kanten As Integer())
        ' One mini unit M1 in term 1, one viewpoint row per points entry numbered from 1, and an
        ' adoption row with HaneiRitsu 20 for the subject.
        Dim tm As New TC_TANGEN_MINI With {.TeacherId = "T1", .Nen = 3, .MiniKbn = 1, .SubjectCd = subj, .TangenCd = "M1", .Gaki = 1, .TangenNm = "小テスト", .Sort = 1, .Gengo = 0}
        tm.updateM_TANGEN_MINI(T.Db)
        For i As Integer = 0 To haiten.Length - 1
            Dim km As New TC_KANTEN_MINI With {.TeacherId = "T1", .MiniKbn = 1, .TangenCd = "M1", .Nyujun = i + 1, .KantenCd = kanten(i), .Haiten = haiten(i)}
            km.updateM_KANTEN_MINI(T.Db)
        Next
        Dim sm As New TC_SAIYO_MINI With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .MiniKbn = 1, .SubjectCd = subj, .HaneiRitsu = 20, .HaneiFlg = 1, .PerA = 80, .PerB = 60}
        sm.updateM_SAIYO_MINI(T.Db)
    End Sub

    <Fact>
    Public Sub MiniTestUnitIsInsertedOnceAndPickedUp()
        ' G_Nen is global state, set to grade 2 to match the TCN built for grade 2.
        ComShare.GL.clsGlobal.G_Nen = 2
        Dim tcn As TCN = NewTcn(clsCst.メニューNO.ミニテスト学期区分, 2)
        Dim L As LIST_TC_TANGEN = tcn.L_TC_TANGEN
        ' InsertMiniTestTangen sets the unit's code, name and sort; a second call returns the same
        ' code rather than a second unit, as the single pickup and the single saved row show.
        Dim u As TC_TANGEN = L.InsertMiniTestTangen(1, clsCst.ミニテスト区分.プリント, 3)
        Assert.Equal("31231999999", u.TangenCd)
        Assert.Equal("プリント", u.TangenNm)
        Assert.Equal(98, u.Sort)
        Assert.Equal("31231999999", L.InsertMiniTestTangen(1, clsCst.ミニテスト区分.プリント, 3).TangenCd)
        Dim picked As List(Of TC_TANGEN) = L.PickupMiniTest(1, clsCst.ミニテスト区分.プリント, 3)
        Assert.Equal({"31231999999"}, picked.Select(Function(x) x.TangenCd).ToArray)
        ' Saving writes the unit as grade 2 with TangenKbn 5.
        L.updateM_TANGEN()
        Assert.Equal(1, CInt(T.Scalar("SELECT COUNT(*) FROM M_TANGEN WHERE TangenCd = '31231999999' AND Nen = 2 AND TangenKbn = 5")))
    End Sub

    <Fact>
    Public Sub WeightRateIsSpreadOverTheMiniViewpoints()
        SeedMini(3, {10, 10, 5, 5}, {11011, 11012, 12001, 12002})
        Dim tcn As TCN = NewTcn(clsCst.メニューNO.ミニテスト学期区分)
        ' SetOmomiRitu sets the weight on the adoption row; the test pins the resulting 500.
        tcn.L_TC_SAIYO_MINI.SetOmomiRitu()
        Assert.Equal(500.0, tcn.L_TC_SAIYO_MINI.FindData(1, 1, 3).OmomiRitu)

        Dim cnt, sum As Integer
        ' cnt and sum are filled by reference; an empty unit code with viewpoint -1 takes every
        ' row: 4 viewpoints, 10 + 10 + 5 + 5 = 30 points.
        tcn.TC.L_TC_KANTEN_MINI.GetHaitenTotal(tcn, 1, 1, 3, "", -1, cnt, sum)
        Assert.Equal({4, 30}, {cnt, sum})
        ' Narrowed to M1 and viewpoint 12001: one row of 5 points.
        tcn.TC.L_TC_KANTEN_MINI.GetHaitenTotal(tcn, 1, 1, 3, "M1", 12001, cnt, sum)
        Assert.Equal({1, 5}, {cnt, sum})
        ' Term 2 has no mini data, so cnt comes back as -1 and sum as 0.
        tcn.TC.L_TC_KANTEN_MINI.GetHaitenTotal(tcn, 2, 1, 3, "", -1, cnt, sum)
        Assert.Equal({-1, 0}, {cnt, sum})
    End Sub

    <Fact>
    Public Sub AllKantenGroupsByParentChildOrFullCode()
        SeedMini(3, {10, 10, 5}, {11011, 11012, 12001})
        Dim tc As TC = NewTcn(clsCst.メニューNO.ミニテスト学期区分).TC
        ' By parent, 11011 and 11012 fall under 11000 and 12001 under 12000.
        Assert.Equal({11000, 12000}, tc.L_TC_TANGEN_MINI.GetAllKanten(1, 1, 3, clsCst.Enum集計単位.Pkanten).ToArray)
        ' By child, the codes 11, 12 and 1 come back sorted as 1, 11, 12.
        Assert.Equal({1, 11, 12}, tc.L_TC_TANGEN_MINI.GetAllKanten(1, 1, 3, clsCst.Enum集計単位.Ckanten).ToArray)
        Assert.Equal({11011, 11012, 12001}, tc.L_TC_TANGEN_MINI.GetAllKanten(1, 1, 3, clsCst.Enum集計単位.項目).ToArray)
        ' Picking by parent sums each group's points, 10 + 10 = 20 for 11000 and 5 for 12000, in
        ' new rows, since LIST still shows 10.
        Dim p As List(Of TC_KANTEN_MINI) = tc.L_TC_KANTEN_MINI.PickupKanten(1, 1, 3, "M1", clsCst.Enum集計単位.Pkanten)
        Assert.Equal({20, 5}, p.Select(Function(k) k.Haiten).ToArray)
        Assert.Equal(10, tc.L_TC_KANTEN_MINI.LIST(0).Haiten)   ' the loaded rows stay unchanged
        ' No mini unit in term 2, so nothing comes back.
        Assert.Empty(tc.L_TC_TANGEN_MINI.GetAllKanten(2, 1, 3, clsCst.Enum集計単位.項目))
    End Sub

    <Fact>
    Public Sub SetDataMatchesTheRowsMiniKind()
        SeedMini(3, {10}, {11011})
        Dim L As LIST_TC_SAIYO_MINI = NewTcn(clsCst.メニューNO.単元修正).L_TC_SAIYO_MINI
        ' SetData matches an existing row by MiniKbn: kind 1 overwrites the seeded row's rate with
        ' 30, and kind 2 adds a new row with 40.
        L.SetData(New TC_SAIYO_MINI With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .MiniKbn = 1, .SubjectCd = 3, .HaneiRitsu = 30})
        L.FindList(1)
        L.SetData(New TC_SAIYO_MINI With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .MiniKbn = 2, .SubjectCd = 3, .HaneiRitsu = 40})
        L.updateM_SAIYO_MINI()
        Assert.Equal("1|30,2|40", T.Scalar("SELECT group_concat(x) FROM (SELECT MiniKbn || '|' || HaneiRitsu AS x FROM M_SAIYO_MINI ORDER BY MiniKbn)"))
    End Sub

    <Fact>
    Public Sub SetOmomiRituOnATcnWithoutTcThrows()
        SeedMini(3, {10}, {11011})
        ComDB.DBGlobal.G_SY = Sy
        ' The TCN is built with Nothing for its TC, and SetOmomiRitu then throws, so it needs a
        ' TCN constructed with a TC.
        Dim tcn As New TCN(T.Db, Sy, Nothing, "T1", 3)
        Assert.Throws(Of NullReferenceException)(Sub() tcn.L_TC_SAIYO_MINI.SetOmomiRitu())
    End Sub
End Class
