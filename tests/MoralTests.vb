Imports ComTeacher
Imports ComShare.GL
Imports Xunit

' The moral-education (道徳) annual plan: adoption, lessons, viewpoints, aims,
' evaluation items, support entries and checkpoints.
Public Class MoralTests
    Implements IDisposable

    Private ReadOnly T As New TestDb

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    ''' <summary>
    ''' Counts every row of the table, with no condition.
    ''' </summary>
    Private Function Count(table As String) As Integer
        Return CInt(T.Scalar("SELECT COUNT(*) FROM " & table))
    End Function

    ''' <summary>Pupil P1 in class C1 of teacher T1, grade 3, as the pupil sub-selects read it.</summary>
    Private Sub SeedPupil()
        ' Class C1 belongs to T1 at grade 3 and pupil P1 is placed in it, linking P1's moral rows
        ' to T1's class.
        T.Exec("INSERT INTO M_CLASS (TeacherId, ClassId, Nendo, Nen) VALUES ('T1', 'C1', 2024, 3)")
        T.Exec("INSERT INTO D_JIDO VALUES ('C1', 'P1')")
        T.Exec("INSERT INTO D_JIDO_CLASS VALUES ('P1', 'C1', 'C1')")
    End Sub

    <Fact>
    Public Sub StandardLessonsReplaceTheTermsAndSortNoRestartsPerTerm()
        ' Each array holds term, order, lesson code, viewpoint number and content number.
        ' S_DOTOKU_KOUSEI places the lesson in a term and order, and S_DOTOKU_TANGEN links it to a
        ' viewpoint and content.
        For Each r In {New Object() {1, 1, "K1", 1, 1}, New Object() {1, 2, "K2", 1, 2}, New Object() {2, 1, "K3", 2, 1}}
            T.Exec("INSERT INTO S_DOTOKU_KOUSEI VALUES (2024, 'D1', 1, @p0, @p1, @p2)", r(0), r(1), r(2))
            T.Exec("INSERT INTO S_DOTOKU_TANGEN VALUES (2024, 'D1', @p0, @p1, @p2, @p3, 'ねらい', 0)", r(2), "教材" & r(2).ToString, r(3), r(4))
        Next
        T.Exec("INSERT INTO S_DOTOKU_SHITEN VALUES (2024, 'D1', 1, 'A 自分'), (2024, 'D1', 2, 'B 人')")
        ' Contents are keyed by viewpoint and number, so K1 (1,1) reads 善悪, K2 (1,2) reads 正直 and
        ' K3 (2,1) reads 親切.
        T.Exec("INSERT INTO S_DOTOKU_NAIYO VALUES (2024, 'D1', 1, 1, '善悪'), (2024, 'D1', 1, 2, '正直'), (2024, 'D1', 2, 1, '親切')")
        ' An existing lesson OLD under another textbook, with pupil rows that must be gone once
        ' the standard lessons replace it.
        T.Exec("INSERT INTO M_DOTOKU_TANGEN (TeacherId, Nendo, Nen, Gaki, DotokuCd, KyozaiCd, KyozaiNm, JisakuFlg, SortNo) VALUES ('T1', 2024, 3, 1, 'D0', 'OLD', '旧', 0, 1)")
        SeedPupil()
        T.Exec("INSERT INTO D_DOTOKU_HOJOBO VALUES ('P1', 2024, 1, 'OLD', 1)")
        T.Exec("INSERT INTO D_DOTOKU_MEMO VALUES ('P1', 2024, 'OLD')")

        ' The caller's way: T1 logs in and opens the moral annual-plan menu.
        T.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei) VALUES ('T1', '山田', 1, 0)")
        Dim sy As New ComSys.SY
        Dim tcn As New TCN
        tcn.ProcNew(ComShare.CS.clsCst.メニューNO.道徳_年間指導計画, T.Db, sy, New TC(T.Db, sy, "T1"), "T1", 3, False, False)
        Dim list As LIST_TC_DOTOKU_TANGEN = tcn.L_TC_DOTOKU_TANGEN
        Assert.Single(list.LIST)
        ' With only OLD, a non-self-made lesson, the next self-made code is 1.
        Assert.Equal(1, list.GetJisakuKyozaiCd())
        ' Every lesson is flagged deleted before the D1 standard set is loaded and saved.
        list.SetAllDeleteFlag(9)
        list.SetDefaultData(T.Db, "D1", 1, 9)
        list.updateM_DOTOKU_TANGEN(T.Db)

        Dim rows = T.Db.Fill("SELECT KyozaiCd || ':' || Gaki || ':' || SortNo || ':' || NaiyoNm FROM M_DOTOKU_TANGEN ORDER BY Gaki, SortNo").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray()
        ' Sort numbers restart in each term, so K3 is first in term 2.
        Assert.Equal({"K1:1:1:善悪", "K2:1:2:正直", "K3:2:1:親切"}, rows)
        Assert.Equal(0, Count("D_DOTOKU_HOJOBO"))
        Assert.Equal(0, Count("D_DOTOKU_MEMO"))
        Assert.Equal({"教材K1", "教材K2", "教材K3"}, New LIST_TC_DOTOKU_TANGEN(T.Db, "T1").LIST.Select(Function(x) x.ToString()).ToArray())
    End Sub

    <Fact>
    Public Sub SelfMadeLessonRules()
        ' An empty list gives False.
        Dim list As New LIST_TC_DOTOKU_TANGEN(T.Db, "T1")
        Assert.False(list.CheckJisaku())
        ' J2 is self-made, now in term 2 but originally term 1, sort 5. K1 is standard, now sort 4
        ' but originally sort 2. With both present the next self-made code is 6.
        list.SetData(New TC_DOTOKU_TANGEN With {.TeacherId = "T1", .Nen = 3, .Gaki = 2, .DotokuCd = "D1", .KyozaiCd = "J2", .JisakuFlg = 1, .SortNo = 1, .OriginalGaki = 1, .OriginalSortNo = 5})
        list.SetData(New TC_DOTOKU_TANGEN With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .DotokuCd = "D1", .KyozaiCd = "K1", .JisakuFlg = 0, .SortNo = 4, .OriginalGaki = 1, .OriginalSortNo = 2})
        Assert.Equal(6, list.GetJisakuKyozaiCd())
        Assert.False(list.CheckJisaku())
        ' ResetSortNo returns each lesson to its original term: K1 to sort 2, and J2 to term 1
        ' with sort 10005, after K1.
        list.ResetSortNo()
        Assert.Equal({"K1:1:2", "J2:1:10005"}, list.LIST.Select(Function(x) x.KyozaiCd & ":" & x.Gaki & ":" & x.SortNo).ToArray())
        ' Once K1, the only standard lesson, is flagged deleted, CheckJisaku turns True.
        list.LIST(0).DelFlg = 1
        Assert.True(list.CheckJisaku())
    End Sub

    <Fact>
    Public Sub AdoptionIsSavedOncePerGradeAndUpdatedInPlace()
        Dim saiyo As New LIST_TC_DOTOKU_SAIYO(T.Db, "T1", 3)
        ' With no row stored, FindData returns an item with Nen -1 rather than Nothing.
        Assert.Equal(-1, saiyo.FindData().Nen)
        saiyo.SetData(New TC_DOTOKU_SAIYO With {.TeacherId = "T1", .Nen = 3, .DotokuCd = "D1", .MakerCd = "M1", .GakiSei = 1})
        saiyo.updateM_DOTOKU_SAIYO()
        Dim again As New LIST_TC_DOTOKU_SAIYO(T.Db, "T1", 3)
        Assert.Equal("D1", again.FindData().DotokuCd)
        ' This SetData carries no TeacherId or Nen, yet the save updates the existing grade-3 row
        ' in place, leaving one row.
        again.SetData(New TC_DOTOKU_SAIYO With {.DotokuCd = "D2", .MakerCd = "M1", .GakiSei = 1})
        again.updateM_DOTOKU_SAIYO()
        Assert.Equal("D2", T.Scalar("SELECT DotokuCd FROM M_DOTOKU_SAIYO WHERE TeacherId = 'T1' AND Nen = 3"))
        Assert.Equal(1, Count("M_DOTOKU_SAIYO"))
        ' With a single adoption row, SameAllGaki is True.
        Assert.True(again.SameAllGaki())
    End Sub

    <Fact>
    Public Sub DefaultViewpointsKeepTheFirstThree_AndAimsArePickedUp()
        Dim fix As New ComLib.DB.clsDB
        fix.Connect(Path.P_FixPass, False)
        ' Five fixed viewpoints, with RenNo 3 absent.
        fix.Execute("INSERT INTO FX_DOTOKU_KANTEN VALUES (1, 'a'), (2, 'b'), (4, 'c'), (5, 'd'), (6, 'e')")
        Dim fxKanten As New ComTangen.LIST_FX_DOTOKU_KANTEN(fix)
        fix.DisConnect(True)

        Dim kanten As New LIST_TC_DOTOKU_KANTEN(T.Db, "T1")
        kanten.SetDefaltData(fxKanten)
        kanten.updateM_DOTOKU_KANTEN(T.Db)
        ' Only the first three by RenNo are kept. They are numbered 1 to 3 in SortNo while RenNo
        ' stays 1, 2 and 4.
        Assert.Equal({"1:a:1", "2:b:2", "4:c:3"}, New LIST_TC_DOTOKU_KANTEN(T.Db, "T1").LIST.Select(Function(x) x.RenNo & ":" & x.KantenNm & ":" & x.SortNo).ToArray())
        Assert.Equal(5, kanten.GetMaxRenNo(0))

        Dim nerai As New LIST_TC_DOTOKU_KANTEN_NERAI(T.Db, "T1")
        ' The aim with empty text is not saved, so Pickup returns Nothing for it, just as for an
        ' unknown lesson code.
        nerai.SetDefaltData("D1", "K1", 1, "思いやり")
        nerai.SetDefaltData("D1", "K1", 2, "")
        nerai.updateM_DOTOKU_KANTEN_NERAI(T.Db)
        Dim read As New LIST_TC_DOTOKU_KANTEN_NERAI(T.Db, "T1")
        Assert.Equal("思いやり", read.Pickup("K1", 1).Nerai)
        Assert.Null(read.Pickup("K1", 2))
        Assert.Null(read.Pickup("K9", 1))
    End Sub

    <Fact>
    Public Sub DeletingAViewpointAlsoDeletesItsAimsAndSupportEntries()
        SeedPupil()
        ' Two viewpoints, each with an aim and a pupil entry under the same RenNo.
        T.Exec("INSERT INTO M_DOTOKU_KANTEN VALUES ('T1', 2024, 3, 1, 'a', 1), ('T1', 2024, 3, 2, 'b', 2)")
        T.Exec("INSERT INTO M_DOTOKU_KANTEN_NERAI VALUES ('T1', 2024, 3, 'D1', 'K1', 1, 'x'), ('T1', 2024, 3, 'D1', 'K1', 2, 'y')")
        T.Exec("INSERT INTO D_DOTOKU_HOJOBO VALUES ('P1', 2024, 1, 'K1', 1), ('P1', 2024, 1, 'K1', 2)")
        Dim kanten As New LIST_TC_DOTOKU_KANTEN(T.Db, "T1")
        ' Everything is flagged deleted, then RenNo 2 is set again with a new name, so only RenNo
        ' 1 stays flagged.
        kanten.SetAllDeleteFlag()
        kanten.SetData(New TC_DOTOKU_KANTEN With {.TeacherId = "T1", .Nen = 3, .RenNo = 2, .KantenNm = "b2", .SortNo = 2})
        ' Saving deletes viewpoint 1 together with its aim and pupil entry and renames viewpoint
        ' 2; the list keeps that one item.
        kanten.updateM_DOTOKU_KANTEN(T.Db)
        Assert.Equal("b2", T.Scalar("SELECT KantenNm FROM M_DOTOKU_KANTEN"))
        Assert.Equal(2L, CLng(T.Scalar("SELECT RenNo FROM M_DOTOKU_KANTEN_NERAI")))
        Assert.Equal(2L, CLng(T.Scalar("SELECT RenNo FROM D_DOTOKU_HOJOBO")))
        Assert.Single(kanten.LIST)
    End Sub

    <Fact>
    Public Sub EvaluationDefaultsAreStoredAndSupportDefaultsSkipBlankNames()
        Dim sy As New ComSys.SY
        ' Two evaluation items, plus support entries for D1 in terms 1 and 2 (one with a blank
        ' name) and one for D2.
        sy.L_SY_DOTOKU_HYOKA.LIST.Add(New ComSys.SY_DOTOKU_HYOKA With {.RenNo = 1, .HyokaNm = "よく考えた"})
        sy.L_SY_DOTOKU_HYOKA.LIST.Add(New ComSys.SY_DOTOKU_HYOKA With {.RenNo = 2, .HyokaNm = "話し合った"})
        sy.L_SY_DOTOKU_HOJOBO.LIST.Add(New ComSys.SY_DOTOKU_HOJOBO With {.DotokuCd = "D1", .Gaki = 1, .RenNo = 1, .HyokaNm = "h1"})
        sy.L_SY_DOTOKU_HOJOBO.LIST.Add(New ComSys.SY_DOTOKU_HOJOBO With {.DotokuCd = "D1", .Gaki = 2, .RenNo = 1, .HyokaNm = "h2"})
        sy.L_SY_DOTOKU_HOJOBO.LIST.Add(New ComSys.SY_DOTOKU_HOJOBO With {.DotokuCd = "D1", .Gaki = 2, .RenNo = 2, .HyokaNm = ""})
        sy.L_SY_DOTOKU_HOJOBO.LIST.Add(New ComSys.SY_DOTOKU_HOJOBO With {.DotokuCd = "D2", .Gaki = 1, .RenNo = 3, .HyokaNm = "other"})

        Dim hyoka As New LIST_TC_DOTOKU_HYOKA(T.Db, "T1")
        ' Both items are stored, and FindData returns Nothing for an RenNo that is absent.
        hyoka.SetDefaltData(sy)
        hyoka.updateM_DOTOKU_HYOKA(T.Db)
        Assert.Equal(2, Count("M_DOTOKU_HYOKA"))
        Assert.Equal("よく考えた", hyoka.FindData(1).HyokaNm)
        Assert.Null(hyoka.FindData(9))

        Dim hojobo As New LIST_TC_DOTOKU_HOJOBO(T.Db, "T1")
        ' For D1 the named entries of terms 1 and 2 are kept, the blank-named one is skipped and
        ' D2's is ignored.
        hojobo.SetDefaltData("D1", 9, sy)
        hojobo.updateM_DOTOKU_HOJOBO(T.Db)
        Assert.Equal({"1:1:h1", "2:1:h2"}, New LIST_TC_DOTOKU_HOJOBO(T.Db, "T1").LIST.Select(Function(x) x.Gaki & ":" & x.RenNo & ":" & x.HyokaNm).OrderBy(Function(s) s).ToArray())
        hojobo.SetData(New TC_DOTOKU_HOJOBO With {.Nen = 3, .Gaki = 1, .RenNo = 5, .HyokaNm = "x"})
        hojobo.SetData(New TC_DOTOKU_HOJOBO With {.Nen = 3, .Gaki = 1, .RenNo = 2, .HyokaNm = "y"})
        ' GetMaxRenNo gives one more than the highest RenNo in the term: term 1 now reaches 5,
        ' giving 6, and term 2 has 1, giving 2.
        Assert.Equal(6, hojobo.GetMaxRenNo(1))
        Assert.Equal(2, hojobo.GetMaxRenNo(2))
    End Sub

    <Fact>
    Public Sub DeletingASupportEntryAlsoDeletesPupilEntries_AndCheckpointsAreSaved()
        SeedPupil()
        ' One support entry per term, and a pupil entry for each.
        T.Exec("INSERT INTO M_DOTOKU_HOJOBO VALUES ('T1', 2024, 3, 1, 1, 'h1', 1), ('T1', 2024, 3, 2, 1, 'h2', 2)")
        T.Exec("INSERT INTO D_DOTOKU_HOJOBO VALUES ('P1', 2024, 1, 'K1', 1), ('P1', 2024, 2, 'K1', 1)")
        Dim hojobo As New LIST_TC_DOTOKU_HOJOBO(T.Db, "T1")
        ' Flags the term-1 entry as deleted. Saving removes it and P1's term-1 entry, leaving only
        ' term 2 in both tables.
        hojobo.SetAllDeleteFlag(1)
        hojobo.updateM_DOTOKU_HOJOBO(T.Db)
        Assert.Equal(2L, CLng(T.Scalar("SELECT Gaki FROM M_DOTOKU_HOJOBO")))
        Assert.Equal(2L, CLng(T.Scalar("SELECT Gaki FROM D_DOTOKU_HOJOBO")))

        Dim cp As New TC_DOTOKU_CHECKPOINT With {.TeacherId = "T1", .Nen = 3, .RenNo = 1, .CPNm = "気づき", .KeitouNo = 2, .AddFlg = 1}
        ' The first save inserts because AddFlg is 1. The second changes the name in place,
        ' leaving a single row.
        cp.updateM_DOTOKU_CHECKPOINT(T.Db)
        cp.CPNm = "振り返り"
        cp.updateM_DOTOKU_CHECKPOINT(T.Db)
        Dim read As New LIST_TC_DOTOKU_CHECKPOINT(T.Db, "T1")
        Assert.Equal("振り返り/2", read.LIST.Single().CPNm & "/" & read.LIST.Single().KeitouNo)
        cp.DelFlg = 1
        ' With DelFlg 1 the save deletes the row.
        cp.updateM_DOTOKU_CHECKPOINT(T.Db)
        Assert.Equal(0, Count("M_DOTOKU_CHECKPOINT"))
    End Sub
End Class
