Imports ComTeacher
Imports ComShare.CS
Imports Xunit

' The working lists each menu loads (TCN.ProcNew and the TCN constructors).
Public Class MenuListTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh TestDb per instance, which xUnit disposes after each test.
    ''' </summary>
    Private ReadOnly T As New TestDb

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    ''' <summary>Teacher T1 (kind 1) under the given term system; SY knows 3 terms for the
    ''' three-term system and 2 for the two-term one.</summary>
    Friend Shared Function MakeTc(t As TestDb, gakisei As Integer, ByRef sy As ComSys.SY, Optional kbn As Integer = 1) As TC
        t.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei, F1, T1, F2, T2, F3, T3) VALUES (@p0,'山田',@p1,@p2,-1,-1,-1,-1,-1,-1)", "T1", kbn, gakisei)
        sy = New ComSys.SY
        For Each g As Integer In {1, 2, 3}
            ' Term system 0 gets terms 1 to 3, while system 1 gets only 前期 and 後期, so a term-3
            ' unit has no term there.
            sy.L_SY_GAKI.LIST.Add(New ComSys.SY_GAKI With {.Gakisei = 0, .Gaki = g, .NmGaki = g & "学期"})
        Next
        For Each g As Integer In {1, 2}
            sy.L_SY_GAKI.LIST.Add(New ComSys.SY_GAKI With {.Gakisei = 1, .Gaki = g, .NmGaki = If(g = 1, "前期", "後期")})
        Next
        ComDB.DBGlobal.G_SY = sy
        ComDB.DBGlobal.G_DB = t.Db
        Return New TC(t.Db, sy, "T1")
    End Function

    Public Shared ReadOnly Property AllMenus As IEnumerable(Of Object())
        Get
            ' Each enum value is wrapped in a one-element Object array, the row shape MemberData
            ' needs, so the theory runs once per menu.
            Return [Enum].GetValues(GetType(clsCst.メニューNO)).Cast(Of Object).Select(Function(m) New Object() {m})
        End Get
    End Property

    <Theory, MemberData(NameOf(AllMenus))>
    Public Sub EveryMenuLoadsItsLists(menu As clsCst.メニューNO)
        ' Seeds one unit U1 with one viewpoint of Haiten 30 and HyokaA 24, plus one mini-test
        ' adoption of 30 with its unit and viewpoint.
        T.Exec("INSERT INTO M_TANGEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TangenCd, TangenNm, TangenKbn, HoryuFlg, OmomiRitsu) VALUES ('T1',2024,3,1,3,'U1','たし算',1,0,100)")
        T.Exec("INSERT INTO M_KANTEN (TeacherId, Nendo, TangenCd, Nyujun, KantenCd, RyoikiCd, Haiten, HyokaA, HyokaB) VALUES ('T1',2024,'U1',1,11,1,30,24,12)")
        T.Exec("INSERT INTO M_SAIYO_MINI (TeacherId, Nendo, Nen, Gaki, MiniKbn, SubjectCd, HaneiRitsu) VALUES ('T1',2024,3,1,1,3,30)")
        T.Exec("INSERT INTO M_TANGEN_MINI (TeacherId, Nendo, Nen, Gaki, MiniKbn, SubjectCd, TangenCd, TangenNm) VALUES ('T1',2024,3,1,1,3,'M1','ミニ')")
        T.Exec("INSERT INTO M_KANTEN_MINI (TeacherId, Nendo, MiniKbn, TangenCd, Nyujun, KantenCd, RyoikiCd, Haiten) VALUES ('T1',2024,1,'M1',1,13,2,5)")
        Dim sy As ComSys.SY = Nothing
        Dim tc As TC = MakeTc(T, 0, sy)
        Dim n As New TCN(menu, T.Db, sy, tc, "T1", 3, False, False)
        Dim loaded As New List(Of Object) From {
            n.L_TC_TANGEN, n.L_TC_SYOSETSU_GAKUTORE, n.L_TC_PERIOD, n.L_TC_GAKUSYU_HYOTEI, n.L_TC_TOKUGAKU_YOSU_SAVE,
            n.L_TC_DOTOKU_TANGEN, n.L_TC_GAKUSYU_YOSU_KOUMU, n.L_TC_KYOUKASHO_TANGEN}
        ' The three menus listed load none of the eight lists; any other menu loads at least one.
        Select Case menu
            Case clsCst.メニューNO.観点マスタ, clsCst.メニューNO.単元マスタ, clsCst.メニューNO.習熟度確認テスト
                Assert.All(loaded, Sub(x) Assert.Null(x))
            Case Else
                Assert.Contains(loaded, Function(x) x IsNot Nothing)
        End Select
        ' FindList(-1) returns the single seeded unit.
        If n.L_TC_TANGEN IsNot Nothing Then Assert.Single(n.L_TC_TANGEN.FindList(-1))
        ' The unit's viewpoint totals and the mini tests' weights are worked out after loading.
        If n.L_TC_KANTEN IsNot Nothing Then Assert.Equal({30, 80}, {n.L_TC_TANGEN.FindList(-1)(0).HaitenGoukei, n.L_TC_TANGEN.FindList(-1)(0).HyokaARitu})
        ' The HaneiRitsu of 30 appears as OmomiRitu 3000.0.
        If n.L_TC_SAIYO_MINI IsNot Nothing Then Assert.Equal(3000.0, n.L_TC_SAIYO_MINI.LIST(0).OmomiRitu)
    End Sub

    <Fact>
    Public Sub UnitOfUnknownTermIsHeldInMemory()
        ' A two-term teacher with a unit of term 3.
        Dim sy As ComSys.SY = Nothing
        ' Term system 1 knows only terms 1 and 2, and the unit is seeded in term 3.
        Dim tc As TC = MakeTc(T, 1, sy)
        T.Exec("INSERT INTO M_TANGEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TangenCd, TangenNm, TangenKbn, HoryuFlg) VALUES ('T1',2024,3,3,3,'U1','たし算',1,0)")
        Dim n As New TCN(clsCst.メニューNO.単元配置, T.Db, sy, tc, "T1", 3, False, False)
        Dim units = n.L_TC_TANGEN.FindList(-1)
        Assert.Single(units)
        ' The loaded unit carries HoryuFlg 1 while the stored row keeps 0, so loading does not
        ' write the flag back.
        Assert.Equal(1, units(0).HoryuFlg)
        ' This menu loads the unit-section list but not the evaluation list.
        Assert.Null(n.L_TC_HYOKA)
        Assert.NotNull(n.L_TC_TANGEN_SYO)
        Assert.Equal(0, CInt(T.Scalar("SELECT HoryuFlg FROM M_TANGEN")))
    End Sub

    <Fact>
    Public Sub ClassBaseMenusReadZenkoRowsAndFillDefaultCategories()
        Dim sy As ComSys.SY = Nothing
        Dim tc As TC = MakeTc(T, 0, sy)
        sy.L_SY_BUNRUI_KOMOKU.Add(New ComSys.SY_BUNRUI_KOMOKU With {.ID = 1, .NAME = "話す"})
        T.Exec("INSERT INTO M_PERIOD (TeacherId, Nendo, Gakisei, Period1F, Period1T) VALUES ('ZENKO',2024,1,'20240401','20240719')")
        T.Exec("INSERT INTO M_PERIOD (TeacherId, Nendo, Gakisei, Period1F, Period1T) VALUES ('T1',2024,1,'20240402','20240720')")
        ' ZENKO's period, starting a day earlier, wins over T1's own. The category list is filled
        ' from SY without writing any M_BUNRUI_KOMOKU row.
        Dim n As New TCN(clsCst.メニューNO.ClassBase_時間割, T.Db, sy, tc, "T1", 3, False, False)
        Assert.Equal("20240401", n.L_TC_PERIOD.FindData.Period1F)
        Assert.True(n.L_TC_BUNRUI_KOMOKU.Count > 0)
        Assert.Equal(0, CInt(T.Scalar("SELECT COUNT(*) FROM M_BUNRUI_KOMOKU")))
    End Sub

    <Fact>
    Public Sub SchoolWideTeacherReadsTheZenkoSchedule()
        T.Exec("INSERT INTO M_YOTEI (TeacherId, ClassId, Nendo, Nen, Date, Yotei, KyujitsuFlg) VALUES ('ZENKO','',2024,0,'20240510','開校記念日',1)")
        T.Exec("INSERT INTO M_YOTEI (TeacherId, ClassId, Nendo, Nen, Date, Yotei, KyujitsuFlg) VALUES ('T1','',2024,0,'20240511','参観',0)")
        Dim sy As ComSys.SY = Nothing
        Dim tc As TC = MakeTc(T, 0, sy, kbn:=clsCst.先生区分.全校)
        ' Cleared so the TCN constructor has to load the schedule itself.
        tc.L_TC_YOTEI = Nothing
        Dim n As New TCN(clsCst.メニューNO.時間割, T.Db, sy, tc, "T1", 3, False, False)
        ' The ZENKO holiday is found, while T1's own entry for the next day comes back with an
        ' empty Yotei.
        Assert.Equal("開校記念日", tc.L_TC_YOTEI.FindData("20240510").Yotei)
        Assert.Equal("", tc.L_TC_YOTEI.FindData("20240511").Yotei)
        ' After construction the global teacher kind reads 1, although T1 was seeded with the 全校
        ' kind.
        Assert.Equal(1, ComShare.GL.clsGlobal.G_TeacherKbn)
    End Sub

    <Fact>
    Public Sub TokuiMenuInsertsDefaultLayoutOnce()
        Dim sy As ComSys.SY = Nothing
        Dim tc As TC = MakeTc(T, 0, sy)
        ' One default viewpoint row and one default subject row for grade 3, term 1, subject 3.
        T.Exec("INSERT INTO S_GAKUSYU_YOSU_DEFAULT (Nen, Gaki, SubjectCd, KantenCd, RyoikiCd, KantenNm, KantenFlg, HyojiFlg, KyokaSort, HyouteiFlg, KantenSort) VALUES (3,1,3,11000,0,'知識',1,1,1,0,1)")
        T.Exec("INSERT INTO S_GAKUSYU_YOSU_SUBJECT_DEFAULT (Nen, Gaki, SubjectCd, SubjectNm, SubjectNmDef, Yobi1) VALUES (3,1,3,'算数','算数','算数')")
        Dim n As New TCN(clsCst.メニューNO.得意な教科を_比較的さわやかな態度で発表する, T.Db, sy, tc, "T1", 3, False, False)
        ' Opening the menu copies each default row once under the layout name T1 and adds 24
        ' print-default rows whose Title starts with F_KantenSettei.
        Assert.Equal(1, CInt(T.Scalar("SELECT COUNT(*) FROM M_GAKUSYU_YOSU_SAVE WHERE SyoshikiMei = 'T1'")))
        Assert.Equal(1, CInt(T.Scalar("SELECT COUNT(*) FROM M_GAKUSYU_YOSU_SUBJECT_SAVE WHERE SyoshikiMei = 'T1'")))
        Assert.Equal(24, CInt(T.Scalar("SELECT COUNT(*) FROM M_PRINT_DEFAULT WHERE TeacherId = 'T1' AND Title LIKE 'F_KantenSettei%'")))
        Assert.Single(n.L_TC_GAKUSYU_YOSU_KOUMU.LIST)
        ' With rows present nothing is written again.
        T.Exec("UPDATE M_GAKUSYU_YOSU_SAVE SET KantenNm = '自分'")
        ' Reopening with rows present keeps the edited name in the table and loads it into the
        ' list.
        n.ProcNew(clsCst.メニューNO.得意な教科を_比較的さわやかな態度で発表する, T.Db, sy, tc, "T1", 3, False, False)
        Assert.Equal("自分", T.Scalar("SELECT KantenNm FROM M_GAKUSYU_YOSU_SAVE"))
        Assert.Equal("自分", n.L_TC_GAKUSYU_YOSU_KOUMU.LIST(0).KantenNm)
    End Sub

    <Fact>
    Public Sub AnnualPlanMenuLoadsZenkoCopies()
        Dim sy As ComSys.SY = Nothing
        Dim tc As TC = MakeTc(T, 0, sy)
        T.Exec("INSERT INTO M_PERIOD (TeacherId, Nendo, Gakisei, Period1F, Period1T) VALUES ('ZENKO',2024,1,'20240401','20240719')")
        Dim n As New TCN(clsCst.メニューNO.年間指導計画入力, T.Db, sy, tc, "T1", 3, False, False)
        ' T1 has no period row, so its own list is empty and the ZENKO copy holds the period.
        Assert.Equal(0, n.L_TC_PERIOD.LIST.Count)
        Assert.Equal("20240401", n.Z_TC_PERIOD.FindData.Period1F)
        Assert.NotNull(n.Z_TC_KYOUKASHO_TANGEN)
        Assert.NotNull(n.Z_TC_BUNRUI_KOMOKU)
        Assert.NotNull(n.L_TC_PLANS)
    End Sub

    <Fact>
    Public Sub MenuLessConstructorsAndMisuse()
        Dim sy As ComSys.SY = Nothing
        Dim tc As TC = MakeTc(T, 0, sy)
        T.Exec("INSERT INTO M_TANGEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TangenCd, TangenNm, TangenKbn, HoryuFlg) VALUES ('T1',2024,3,1,3,'U1','たし算',1,0)")
        ' The menu-less constructor loads units and the SIDO_HYOTEI list but leaves SY and TC
        ' unset.
        Dim n As New TCN(T.Db, sy, tc, "T1", 3)
        Assert.Single(n.L_TC_TANGEN.FindList(-1))
        Assert.NotNull(n.L_TC_SIDO_HYOTEI)
        Assert.Null(n.SY)
        Assert.Null(n.TC)
        ' With TC unset, PickupPrintTestKanten raises NullReferenceException.
        Assert.Throws(Of NullReferenceException)(Function() n.PickupPrintTestKanten(1, 1, 3, clsCst.Enum集計単位.Pkanten))
        Dim bare As New TCN()
        ' A TCN from the parameterless constructor raises NullReferenceException in LoadZenko, and
        ' so does the menu constructor given no TC.
        Assert.Throws(Of NullReferenceException)(Sub() bare.LoadZenko())
        Assert.Throws(Of NullReferenceException)(Function() New TCN(clsCst.メニューNO.単元配置, T.Db, sy, Nothing, "T1", 3, False, False))
    End Sub
End Class
