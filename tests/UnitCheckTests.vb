Imports ComTeacher
Imports ComShare.CS
Imports Xunit

' Unit and elective-class combo boxes, unit checks before testing, the viewpoint
' columns to print (TCN).
Public Class UnitCheckTests
    Implements IDisposable

    Private ReadOnly T As New TestDb
    ''' <summary>
    ''' Sy is handed to MakeTc and then to TCN in Load; tests add system rows to it after Load.
    ''' </summary>
    Private Sy As ComSys.SY

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    ''' <summary>
    ''' The row is for T1, Nendo 2024 and Nen 3, matching TestDb's globals; subject 3 and Gaki 1 are
    ''' the defaults.
    ''' </summary>
    Private Sub Unit(cd As String, nm As String, kbn As Integer, Optional subj As Integer = 3, Optional gaki As Integer = 1)
        T.Exec("INSERT INTO M_TANGEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TangenCd, TangenNm, TangenKbn, HoryuFlg, Gengo) VALUES ('T1',2024,3,@p0,@p1,@p2,@p3,@p4,0,0)", gaki, subj, cd, nm, kbn)
    End Sub

    ''' <summary>
    ''' KantenCd and RyoikiCd go in separate columns. Later asserts read them back as
    ''' KantenCd*1000+RyoikiCd, so 11 and 1 become 11001.
    ''' </summary>
    Private Sub Kanten(cd As String, nyujun As Integer, p As Integer, c As Integer, haiten As Integer)
        T.Exec("INSERT INTO M_KANTEN (TeacherId, Nendo, TangenCd, Nyujun, KantenCd, RyoikiCd, Haiten) VALUES ('T1',2024,@p0,@p1,@p2,@p3,@p4)", cd, nyujun, p, c, haiten)
    End Sub

    ''' <summary>
    ''' RenNo numbers a question within the unit, and Haiten is that question's points.
    ''' </summary>
    Private Sub Syo(cd As String, renNo As Integer, p As Integer, c As Integer, haiten As Integer, Optional subj As Integer = 3)
        T.Exec("INSERT INTO M_TANGEN_SYO (TeacherId, Nendo, Nen, SubjectCd, TangenCd, RenNo, KantenCd, RyoikiCd, Haiten) VALUES ('T1',2024,3,@p0,@p1,@p2,@p3,@p4,@p5)", subj, cd, renNo, p, c, haiten)
    End Sub

    ''' <summary>
    ''' M_SENSEI is cleared after MakeTc and before TCN is built. Tests call Load again after
    ''' seeding, because results only change after a reload.
    ''' </summary>
    Private Function Load(Optional menu As clsCst.メニューNO = clsCst.メニューNO.単元修正) As TCN
        Dim tc As TC = MenuListTests.MakeTc(T, 0, Sy)
        T.Exec("DELETE FROM M_SENSEI")
        Return New TCN(menu, T.Db, Sy, tc, "T1", 3, False, False)
    End Function

    ''' <summary>
    ''' The asserts compare display text from GetItemText; stored values are checked separately
    ''' through SelectedValue.
    ''' </summary>
    Private Shared Function Items(cmb As ComControl.ComClassicComboBox) As List(Of String)
        Dim r As New List(Of String)
        For i As Integer = 0 To cmb.Items.Count - 1
            r.Add(cmb.GetItemText(cmb.Items(i)))
        Next
        Return r
    End Function

    <Fact>
    Public Sub UnitCombosListTheTermsUnits()
        Unit("U1", "たし算", clsCst.単元区分.通常)
        Unit("U2", "ふりかえり", clsCst.単元区分.振り返り)
        Unit("U3", "生活", clsCst.単元区分.生活補助単元)
        Dim n As TCN = Load()
        Using cmb As New ComControl.ComClassicComboBox
            n.SetTangenCombo(cmb, 1, 3)
            Assert.Equal({"たし算", "ふりかえり", "生活"}, Items(cmb))
            ' SetTangenComboSyo keeps only the 通常 unit, while SetTangenCombo lists all three
            ' kinds. Display is TangenNm and the value is TangenCd.
            n.SetTangenComboSyo(cmb, 1, 3)
            Assert.Equal({"たし算"}, Items(cmb))
            cmb.SelectedIndex = 0
            Assert.Equal("U1", cmb.SelectedValue)
            n.SetTangenCombo(cmb, 2, 3)
            Assert.Empty(Items(cmb))
        End Using
    End Sub

    <Fact>
    Public Sub ElectiveClassComboListsTheTeachersClassesOfTheSubject()
        T.Exec("INSERT INTO M_CLASS (TeacherId, ClassId, Nendo, Nen, Kumi, ClassKbn, ClassNo, SubjectCd) VALUES ('T1','C5',2024,3,'選択A',4,5,3)")
        T.Exec("INSERT INTO M_CLASS (TeacherId, ClassId, Nendo, Nen, Kumi, ClassKbn, ClassNo, SubjectCd) VALUES ('T1','C5b',2024,3,'選択A2',4,5,3)")
        T.Exec("INSERT INTO M_CLASS (TeacherId, ClassId, Nendo, Nen, Kumi, ClassKbn, ClassNo, SubjectCd) VALUES ('T1','C6',2024,3,'選択B',4,6,4)")
        T.Exec("INSERT INTO M_CLASS (TeacherId, ClassId, Nendo, Nen, Kumi, ClassKbn, ClassNo, SubjectCd) VALUES ('T1','C7',2024,3,'1組',0,7,3)")
        Dim n As TCN = Load()
        For Each no As Integer In {5, 6, 7}
            Sy.L_SY_CLASS_SENKA.LIST.Add(New ComSys.SY_CLASS_SENKA With {.Kbn = 2, .ClassRenNo = no})
        Next
        Using cmb As New ComControl.ComClassicComboBox
            ' Only C5 shows. C5b shares ClassNo 5 but adds no second entry. C6 (subject 4) and C7
            ' (ClassKbn 0) are left out even though their numbers are in the list.
            n.SetClassRenNoCombo(cmb)
            Assert.Equal({"選択A"}, Items(cmb))
            cmb.SelectedIndex = 0
            Assert.Equal("5", cmb.SelectedValue)
        End Using
    End Sub

    <Fact>
    Public Sub UnitsNeedAViewpointBeforeTesting()
        Unit("U1", "たし算", 1)
        Dim n As TCN = Load()
        ' Gaki 1 has a unit with no viewpoint, so it fails; Gaki 2 has no units at all, so it
        ' passes.
        Assert.False(n.TangenYukoCheck(1, 3))
        Assert.True(n.TangenYukoCheck(2, 3))
        Kanten("U1", 1, 11, 1, 30)
        n = Load()
        Assert.True(n.TangenYukoCheck(1, 3))
        Assert.True(n.TangenYukoCheck(1, 3, "U1"))
        ' When a unit code is given, only that unit is checked, and an unknown code such as U9
        ' fails.
        Assert.False(n.TangenYukoCheck(1, 3, "U9"))
    End Sub

    <Fact>
    Public Sub RepeatedTestViewpointFailsSyosetsuYukoCheck()
        Unit("U1", "たし算", 1)
        Kanten("U1", 1, 11, 1, 10)
        Kanten("U1", 2, 12, 1, 10)
        Dim n As TCN = Load()
        ' This marks 11001 (11 with 1) as a test viewpoint. The row is added again after the
        ' reload because Load builds a new TCN.
        n.SY.L_SY_KANTEN.LIST.Add(New ComSys.SY_KANTEN With {.SubjectCd = 3, .KantenCd = 11001, .TestFlg = True})
        Assert.True(n.SyosetsuYukoCheck(1, 3, "U1"))
        Kanten("U1", 3, 11, 1, 10)
        n = Load()
        n.SY.L_SY_KANTEN.LIST.Add(New ComSys.SY_KANTEN With {.SubjectCd = 3, .KantenCd = 11001, .TestFlg = True})
        ' A third row repeating 11 with 1 makes the check fail, whereas 11001 and 12001 together
        ' passed.
        Assert.False(n.SyosetsuYukoCheck(1, 3, "U1"))
    End Sub

    <Fact>
    Public Sub QuestionPointsMustAddUpToTheViewpointPoints()
        Unit("U1", "たし算", 1)
        Unit("U2", "ひき算", 1)
        Unit("K1", "漢字", 1, subj:=1)
        Unit("U0", "空", 1)
        Kanten("U1", 1, 11, 1, 30)
        Kanten("U2", 1, 11, 1, 30)
        Kanten("K1", 1, 11, 11, 30)
        Syo("U1", 1, 11, 1, 10)
        Syo("U1", 2, 11, 1, 20)
        Syo("U2", 1, 11, 1, 10)
        Syo("U2", 2, 11, 1, 15)
        Dim n As TCN = Load()
        ' U1's questions sum to 10+20 = 30, equal to its viewpoint's 30. U2's sum to 10+15 = 25,
        ' so it fails. U0 has neither viewpoints nor questions, so it passes.
        Assert.True(n.SyosetsuSetCheck(1, 3, "U1", 1, Nothing))
        Assert.False(n.SyosetsuSetCheck(1, 3, "U2", 1, Nothing))
        Assert.True(n.SyosetsuSetCheck(1, 3, "U0", 1, Nothing))
        ' 国語: a self-made unit skips the 知技知技 viewpoint.
        Assert.True(n.SyosetsuSetCheck(1, 1, "K1", 1, Nothing))

        ' A catalogue unit is checked against the catalogue's questions of the year.
        Dim fix As New ComLib.DB.clsDB
        fix.Connect(ComShare.GL.Path.P_FixPass, False)
        fix.Execute("INSERT INTO FX_SYOSETSUMON (Nendo, TangenCd, RenNo, KantenCd, Haiten) VALUES (2024,'U2',1,11001,30)", False)
        fix.Execute("INSERT INTO FX_SYOSETSUMON (Nendo, TangenCd, RenNo, KantenCd, Haiten) VALUES (2023,'U1',1,11001,30)", False)
        Dim fx As New ComTangen.LIST_FX_SYOSETSUMON(fix)
        ' The list is loaded in its constructor, since it is used after the connection closes.
        fix.DisConnect(True)
        ' U2's 2024 catalogue question of 30 matches its viewpoint, whatever its own 25. U1's
        ' catalogue row is for 2023, and K1 has none, so both fail.
        Assert.True(n.SyosetsuSetCheck(1, 3, "U2", 0, fx))
        Assert.False(n.SyosetsuSetCheck(1, 3, "U1", 0, fx))
        Assert.False(n.SyosetsuSetCheck(1, 1, "K1", 0, fx))
    End Sub

    <Fact>
    Public Sub TestInputMethodFlagsLanguageAndOtherUnits()
        Dim l0 As New TC_TANGEN With {.Gengo = 0}
        Dim l1 As New TC_TANGEN With {.Gengo = 1}
        ' The first flag follows whether a Gengo 0 unit is present; the second is False only for
        ' the empty list here.
        Assert.Equal({True, True}, TCN.テスト入力方法チェック(New List(Of TC_TANGEN) From {l0, l1}))
        Assert.Equal({False, True}, TCN.テスト入力方法チェック(New List(Of TC_TANGEN) From {l1}))
        Assert.Equal({False, False}, TCN.テスト入力方法チェック(New List(Of TC_TANGEN)))
    End Sub

    <Fact>
    Public Sub PrintViewpointsJoinUnitAndMiniTestViewpoints()
        T.Exec("INSERT INTO M_SAIYO (TeacherId, Nendo, Nen, Gaki, SubjectCd, PHanFlg, VHanFlg) VALUES ('T1',2024,3,1,3,1,0)")
        Unit("U1", "たし算", clsCst.単元区分.通常)
        Unit("S1", "選択", clsCst.単元区分.選択)
        Kanten("U1", 1, 11, 1, 10)
        Kanten("U1", 2, 12, 0, 10)
        Kanten("S1", 1, 14, 1, 10)
        T.Exec("INSERT INTO M_TANGEN_MINI (TeacherId, Nendo, Nen, Gaki, MiniKbn, SubjectCd, TangenCd, TangenNm) VALUES ('T1',2024,3,1,1,3,'M1','ミニ')")
        T.Exec("INSERT INTO M_KANTEN_MINI (TeacherId, Nendo, MiniKbn, TangenCd, Nyujun, KantenCd, RyoikiCd, Haiten) VALUES ('T1',2024,1,'M1',1,13,2,5)")
        T.Exec("INSERT INTO M_KANTEN_MINI (TeacherId, Nendo, MiniKbn, TangenCd, Nyujun, KantenCd, RyoikiCd, Haiten) VALUES ('T1',2024,1,'M1',2,11,3,5)")
        Dim n As TCN = Load()
        ' Pkanten rounds codes to thousands, merges duplicates and sorts them, mini tests included
        ' (13002 becomes 13000). The 選択 unit's 14 is never included.
        Assert.Equal({11000, 12000, 13000}, n.PickupPrintTestKanten(1, 1, 3, clsCst.Enum集計単位.Pkanten))
        ' Ckanten gives the remainders: 1 and 0 from U1, 2 and 3 from the mini test.
        Assert.Equal({0, 1, 2, 3}, n.PickupPrintTestKanten(1, 1, 3, clsCst.Enum集計単位.Ckanten))
        Assert.Equal({11001, 11003, 12000, 13002}, n.PickupPrintTestKanten(1, 1, 3, clsCst.Enum集計単位.観点))
        ' Only the mini tests.
        Assert.Equal({11000, 13000}, n.TC.L_TC_TANGEN_MINI.GetAllKanten(1, 1, 3, clsCst.Enum集計単位.Pkanten))
        Assert.Equal({11003, 13002}, n.TC.L_TC_TANGEN_MINI.GetAllKanten(1, 1, 3, clsCst.Enum集計単位.観点))
        ' Changing the first argument to 2 empties the result, because the mini unit is stored
        ' only under 1.
        Assert.Empty(n.TC.L_TC_TANGEN_MINI.GetAllKanten(2, 1, 3, clsCst.Enum集計単位.観点))
    End Sub
End Class
