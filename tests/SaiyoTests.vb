Imports ComTeacher
Imports Xunit

' The adopted test per term and subject (M_SAIYO) and the A/B thresholds and weights
' per viewpoint (M_SAIYO_KANTEN).
Public Class SaiyoTests
    Implements IDisposable

    Private ReadOnly T As New TestDb

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    ' Adopt a test, read the diagnosis codes, then drop term 1 through SetDeleteFlag.
    <Fact>
    Public Sub AdoptTestAndDeleteByTerm()
        Dim lst As New LIST_TC_SAIYO(T.Db, "T1", 3)
        lst.SetData(New TC_SAIYO With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .SubjectCd = 3, .TestCd = "T31"})
        lst.updateM_SAIYO()
        Assert.Equal("T31", T.Scalar("SELECT TestCd FROM M_SAIYO WHERE TeacherId = 'T1' AND Nendo = 2024 AND Nen = 3 AND Gaki = 1 AND SubjectCd = 3"))

        Dim again As New LIST_TC_SAIYO(T.Db, "T1", 3)
        Assert.Equal("T31", again.GetSindanTestCd(1, 3))
        Assert.Equal("33", again.GetSindanTestCd(9, 3))
        Assert.Equal("033", again.GetSindanTestCd(0, 3))
        Assert.Equal("", again.GetSindanTestCd(9, 1))
        again.SetDeleteFlag({True, False, False}, 3)
        again.updateM_SAIYO()
        Assert.Empty(again.LIST)
        Assert.Equal(0L, CLng(T.Scalar("SELECT COUNT(*) FROM M_SAIYO")))
    End Sub

    ' A miss, a second choice for a loaded term replacing the first, SetDataHojobo
    ' finding a loaded row on a fresh list and clearing the test of a new row, Reset, and
    ' a too-short term array.
    <Fact>
    Public Sub FindSetResetRules()
        T.Exec("INSERT INTO M_SAIYO (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestCd, IchiritsuFlg) VALUES ('T1', 2024, 3, 3, 3, 'T33', 0)")
        Dim first As New LIST_TC_SAIYO(T.Db, "T1", 3)
        first.SetData(New TC_SAIYO With {.TeacherId = "T1", .Nen = 3, .Gaki = 3, .SubjectCd = 3, .TestCd = "T34", .IchiritsuFlg = 0})
        first.updateM_SAIYO()
        Assert.Equal("T34", T.Scalar("SELECT TestCd FROM M_SAIYO WHERE Gaki = 3"))

        Dim lst As New LIST_TC_SAIYO(T.Db, "T1", 3)
        lst.SetDataHojobo(New TC_SAIYO With {.TeacherId = "T1", .Nen = 3, .Gaki = 3, .SubjectCd = 3}, False, False)
        Assert.Single(lst.FindList(3))
        Assert.Equal("", lst.FindData(2, 3).TestCd)
        Assert.Equal("T34", lst.FindData("T1", 3, 3, 3).TestCd)
        lst.SetDataHojobo(New TC_SAIYO With {.TeacherId = "T1", .Nen = 3, .Gaki = 2, .SubjectCd = 3, .TestCd = "X"}, True, True)
        Assert.Equal("", lst.FindData(2, 3).TestCd)
        lst.FindData(3, 3).IchiritsuFlg = 1
        lst.Reset()
        Assert.Single(lst.LIST)
        Assert.Equal(0, lst.FindData(3, 3).IchiritsuFlg)
        Assert.Throws(Of IndexOutOfRangeException)(Sub() lst.SetDeleteFlag({True, False}, 3))
    End Sub

    ' GetJunkyo finds the first term of the term system with an adopted test, and the
    ' test's textbook code in the catalogue; a regional code sets ChiikiFlg.
    <Fact>
    Public Sub GetJunkyo()
        Dim fix As New ComLib.DB.clsDB
        fix.Connect(ComShare.GL.Path.P_FixPass, False)
        fix.Execute("INSERT INTO FX_TEST (Nendo, TestCd, Nen, Gaki, SubjectCd, SyubetsuCd, JunkyoCd) VALUES (2024, 'T32', 3, 2, 3, 'S1', '12345678901')")
        Dim fx As New ComTangen.FX(fix, 3, ComShare.CS.clsCst.メニューNO.クラス学習)
        fix.DisConnect(True)
        T.Exec("INSERT INTO M_SAIYO (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestCd) VALUES ('T1', 2024, 3, 2, 3, 'T32')")
        Dim sy As New ComSys.SY
        For g As Integer = 1 To 3
            sy.L_SY_GAKI.LIST.Add(New ComSys.SY_GAKI With {.Gakisei = 0, .Gaki = g})
        Next
        Dim before As ComSys.SY = ComDB.DBGlobal.G_SY
        ComDB.DBGlobal.G_SY = sy
        Try
            Dim lst As New LIST_TC_SAIYO(T.Db, "T1", 3)
            Dim jd As ComClass.JD_SYUUAN_JUNKYO = lst.GetJunkyo(fx, 0, 3, 3)
            Assert.Equal("12345678901|S1|1", jd.JunkyoCd & "|" & jd.SyubetsuCd & "|" & jd.ChiikiFlg)
            Assert.Null(lst.GetJunkyo(fx, 0, 3, 1))
        Finally
            ComDB.DBGlobal.G_SY = before
        End Try
    End Sub
    ' Default thresholds for two terms, an averaged threshold, and the test values copied
    ' to the supplementary-record rows.
    <Fact>
    Public Sub DefaultsAverageAndCopyToHojobo()
        Dim lst As New LIST_TC_SAIYOKANTEN(T.Db, "T1", 3)
        lst.SetDefault(New ComSys.SY, {True, True, False}, 3)
        lst.updateM_SAIYO_KANTEN()
        Assert.Equal("8|80|60|1|0.5", String.Join("|", T.Db.Fill("SELECT COUNT(*), MIN(RitsuA), MAX(RitsuB), MIN(TestOmomi), MAX(HojoOmomi) FROM M_SAIYO_KANTEN WHERE TeacherId = 'T1' AND Nendo = 2024 AND Nen = 3 AND Gaki IN (1, 2)").Rows(0).ItemArray.Select(Function(o) Convert.ToDecimal(o).ToString("0.##"))))

        lst.FindData(1, 3, 1, 12).RitsuA = 75
        lst.FindData(1, 3, 1, 12).RitsuB = 55
        Assert.Equal(78, lst.AverageKijun(1, 3, 1, New List(Of Integer) From {11, 12}).RitsuA)
        lst.CopyTestToHojobo(3)
        lst.updateM_SAIYO_KANTEN()
        Assert.Equal("75,55", T.Scalar("SELECT RitsuA || ',' || RitsuB FROM M_SAIYO_KANTEN WHERE Gaki = 1 AND TestKbn = 2 AND KantenCd = 12"))
    End Sub

    ' The threshold-only SetData on a loaded row, Reset, an empty average, and a
    ' term array that is too short.
    <Fact>
    Public Sub SetDataResetAndErrors()
        T.Exec("INSERT INTO M_SAIYO_KANTEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestKbn, KantenCd, RitsuA, RitsuB, TestOmomi, HojoOmomi) VALUES ('T1', 2024, 3, 1, 3, 1, 11, 80, 60, 1, 0.5)")
        Dim lst As New LIST_TC_SAIYOKANTEN(T.Db, "T1", 3)
        lst.SetData(New TC_SAIYOKANTEN With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .SubjectCd = 3, .TestKbn = 1, .KantenCd = 11, .RitsuA = 70, .RitsuB = 50, .TestOmomi = 2}, True, False)
        lst.updateM_SAIYO_KANTEN()
        Assert.Equal("70,50,1", T.Scalar("SELECT RitsuA || ',' || RitsuB || ',' || CAST(TestOmomi AS INT) FROM M_SAIYO_KANTEN"))

        lst.FindData(1, 3, 1, 11).RitsuA = 90
        lst.Reset()
        Assert.Equal(70, lst.FindData(1, 3, 1, 11).RitsuA)
        Assert.ThrowsAny(Of ArithmeticException)(Sub() lst.AverageKijun(1, 3, 1, New List(Of Integer)))
        Assert.Throws(Of IndexOutOfRangeException)(Sub() lst.SetDefault(New ComSys.SY, {False, False}, 3))
    End Sub
End Class
