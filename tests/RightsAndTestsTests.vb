Imports ComTeacher
Imports ComShare.CS.clsCst
Imports clsGlobal = ComShare.GL.clsGlobal
Imports Xunit

' What the teacher may do, grade/組 existence, clearing mini tests, building
' terms 2 and 3 from term 1's test.
Public Class RightsAndTestsTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own TestDb instance, released by Dispose.
    ''' </summary>
    Private ReadOnly T As New TestDb

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    <Fact>
    Public Sub SpecialistSubjectsCombinedClassAndLockedTestAccess()
        Seed.Yamada(T)
        ' T1 is the specialist for subject 9 in grade 5.
        Seed.Senka(T, "T1", 5, 9)
        Dim tc As New TC(T.Db, Seed.Sy(), "T1")
        ' The two-argument check needs both grade and subject to match.
        Assert.True(tc.CheckSenkaSubject(5, 9))
        Assert.False(tc.CheckSenkaSubject(4, 9))
        ' The one-argument form takes the grade from clsGlobal.G_Nen, so it fails until G_Nen is
        ' 5.
        Assert.False(tc.CheckSenkaSubject(9))
        clsGlobal.G_Nen = 5
        Assert.True(tc.CheckSenkaSubject(9))
        Assert.True(tc.CheckSenkaSubjectEx(9))
        Assert.False(tc.CheckSenkaSubjectEx(3))
        ' Is複式 holds for the seeded teacher and turns false once clsGlobal.G_TeacherKbn is 2.
        Assert.True(tc.Is複式())
        clsGlobal.G_TeacherKbn = 2
        Assert.False(tc.Is複式())
        ' The child-key globals stay locked, so access is refused even to a 体育 specialist.
        Assert.False(tc.CheckAuthenticationTest())
    End Sub

    <Fact>
    Public Sub OneOrdinaryClassIsNoCombinedClass()
        Seed.Teacher(T, "T1", "山田", 1)
        Seed.Class(T, "T1", "C1", 3, "1")
        Seed.Class(T, "T1", "C2", 3, "2", classKbn:=1)
        ' One ordinary class plus a ClassKbn 1 class in the same grade does not make a combined
        ' class.
        Assert.False(New TC(T.Db, Seed.Sy(), "T1").Is複式())
    End Sub

    <Fact>
    Public Sub OtherTeachersClassExists()
        Seed.Teacher(T, "T2", "鈴木", 1)
        Seed.Class(T, "T2", "C9", 3, "1")
        ' T2 owns class 3-1. A subject of -1 applies no subject filter.
        Assert.True(TC.ExistKumi(T.Db, 3, "1", -1, クラス区分.通常クラス))
        Assert.True(TC.ExistKumiSinki(T.Db, 3, "1", -1, クラス区分.通常クラス))
        ' ExistKumi skips the classes of clsGlobal.G_TeacherId, so with T2 as the current teacher
        ' 3-1 stops counting, while ExistKumiSinki still finds it. Clearing G_TeacherId restores
        ' ExistKumi.
        clsGlobal.G_TeacherId = "T2"
        Assert.False(TC.ExistKumi(T.Db, 3, "1", -1, クラス区分.通常クラス))
        Assert.True(TC.ExistKumiSinki(T.Db, 3, "1", -1, クラス区分.通常クラス))
        clsGlobal.G_TeacherId = ""
        Assert.True(TC.ExistKumi(T.Db, 3, "1", -1, クラス区分.通常クラス))
    End Sub

    <Fact>
    Public Sub SubjectJoinAndClassKindFilter()
        Seed.Class(T, "T2", "C9", 3, "1", classKbn:=1)
        Seed.Senka(T, "T2", 3, 9)
        ' A subject code other than -1 needs a specialist record for that subject in the grade: 9
        ' matches and 4 does not.
        Assert.True(TC.ExistKumi(T.Db, 3, "1", 9, クラス区分.専科クラス))
        Assert.False(TC.ExistKumi(T.Db, 3, "1", 4, クラス区分.専科クラス))
        ' ExistKumiSinki filters by class kind. This ClassKbn 1 class is found as IDクラス but not as
        ' 通常クラス or 予備クラス, and 組 "2" does not exist.
        Assert.False(TC.ExistKumiSinki(T.Db, 3, "1", 9, クラス区分.通常クラス))
        Assert.False(TC.ExistKumiSinki(T.Db, 3, "1", -1, クラス区分.予備クラス))
        Assert.True(TC.ExistKumiSinki(T.Db, 3, "1", -1, クラス区分.IDクラス))
        Assert.False(TC.ExistKumiSinki(T.Db, 3, "2", -1, クラス区分.IDクラス))
    End Sub

    <Fact>
    Public Sub ClearsTheTermsMiniUnitsOfTheCurrentGradeOnly()
        Seed.Yamada(T)
        For Each nen In {3, 5}
            ' Grades 3 and 5 each get a term-1 mini unit for subject 3, "M3" and "M5", each with
            ' one viewpoint row.
            T.Exec("INSERT INTO M_TANGEN_MINI (TeacherId, Nendo, Nen, Gaki, MiniKbn, SubjectCd, TangenCd, TangenNm, Sort, Gengo) VALUES ('T1', 2024, @p0, 1, 1, 3, @p1, 'ミニ', 1, 0)", nen, "M" & nen)
            T.Exec("INSERT INTO M_KANTEN_MINI (TeacherId, Nendo, MiniKbn, TangenCd, Nyujun, KantenCd, RyoikiCd, Haiten) VALUES ('T1', 2024, 1, @p0, 1, 11001, 0, 10)", "M" & nen)
        Next
        Dim tc As New TC(T.Db, Seed.Sy(), "T1")
        Assert.Single(tc.L_TC_TANGEN_MINI.FindList(3, 1, 1, 3))
        ' Only grade 3's unit and its viewpoint rows go, from the tables and from
        ' L_TC_TANGEN_MINI. Grade 5's are kept.
        tc.DeleteM_TANGEN_MINI(T.Db, 1, 1, 3)
        Assert.Equal("M5", T.Scalar("SELECT group_concat(TangenCd) FROM M_TANGEN_MINI"))
        Assert.Equal("M5", T.Scalar("SELECT group_concat(TangenCd) FROM M_KANTEN_MINI"))
        Assert.Empty(tc.L_TC_TANGEN_MINI.FindList(3, 1, 1, 3))
        Assert.Single(tc.L_TC_TANGEN_MINI.FindList(5, 1, 1, 3))
    End Sub

    ''' <summary>Runs SQL on the catalogue file.</summary>
    Private Shared Sub Fix(sql As String, ParamArray values() As Object)
        ' The catalogue is a separate database at ComShare.GL.Path.P_FixPass, so each call opens
        ' its own connection and closes it again.
        Dim fx As New ComLib.DB.clsDB
        fx.Connect(ComShare.GL.Path.P_FixPass, False)
        fx.Execute(sql, values)
        fx.DisConnect(True)
    End Sub

    ''' <summary>A 全科 teacher with class 3-1, term 1 of subject subj on test X1, and the
    ''' catalogue's three-term test set X1..X3 of that subject.</summary>
    Private Function SetupAdoptedTest(testCd As String, Optional subj As Integer = 3, Optional gakisei As Integer = 0, Optional ichiritsu As Integer = 0) As TC
        Seed.Teacher(T, "T1", "山田", 1, gakisei)
        Seed.Class(T, "T1", "C1", 3, "1")
        ' This is the term-1 adoption: testCd is term 1's test, and ichiritsu goes into
        ' IchiritsuFlg.
        T.Exec("INSERT INTO M_SAIYO (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestCd, IchiritsuFlg, PHanFlg, POmomiFlg, POmomiRitsu, NyuryokuKbn) VALUES ('T1', 2024, 3, 1, @p0, @p1, @p2, 0, 0, 0, 1)", subj, testCd, ichiritsu)
        For g As Integer = 1 To 3
            ' X1, X2 and X3 are the catalogue tests of terms 1–3 for grade 3 and subject subj.
            Fix("INSERT INTO FX_TEST VALUES (2024, @p0, 3, @p1, 3, '01', @p2, 'A', 'J1')", "X" & g, g, subj)
        Next
        Return New TC(T.Db, Seed.Sy(), "T1")
    End Function

    ''' <summary>A catalogue unit on the test, with viewpoints given as {P, C, Nyujun, Haiten}.</summary>
    Private Shared Sub FixUnit(testCd As String, unit As String, kind As Integer, ParamArray kanten()() As Integer)
        ' FX_PAGE ties the test to the unit, FX_TANGEN gives the unit its kind, and each array
        ' becomes one FX_KANTEN row.
        Fix("INSERT INTO FX_PAGE VALUES (2024, @p0, 1, @p1)", testCd, unit)
        Fix("INSERT INTO FX_TANGEN VALUES (2024, @p0, 'かけ算', @p1, 5, 0, 'ねらい', 1)", unit, kind)
        For Each k In kanten
            Fix("INSERT INTO FX_KANTEN VALUES (2024, @p0, @p1, @p2, @p3, @p4)", unit, k(0), k(1), k(2), k(3))
        Next
    End Sub

    <Fact>
    Public Sub Term2TestIsBuiltFromTheCatalogueOnce()
        Dim tc As TC = SetupAdoptedTest("X1")
        FixUnit("X2", "U2", 1, {11, 1, 1, 13})
        Dim tcn As New TCN(メニューNO.単元修正, T.Db, tc.SY, tc, "T1", -1, False, False)
        ' Term 1 adopted X1, so AutoCreateTestData adopts the catalogue's X2 for term 2 and copies
        ' its unit, viewpoints and helper items.
        tc.AutoCreateTestData(T.Db, tc.SY, tcn)

        Assert.Equal("X2|0", T.Scalar("SELECT TestCd || '|' || NyuryokuKbn FROM M_SAIYO WHERE Gaki = 2"))
        Assert.Equal("2|1|100", T.Scalar("SELECT Gaki || '|' || Sort || '|' || OmomiRitsu FROM M_TANGEN WHERE TangenCd = 'U2'"))
        Assert.Equal("13|10|8", T.Scalar("SELECT Haiten || '|' || HyokaA || '|' || HyokaB FROM M_KANTEN WHERE TangenCd = 'U2'"))
        ' The helper items come out in RenNo order.
        Assert.Equal("テストの態度評価,ノート,宿題", T.Scalar("SELECT group_concat(Komoku) FROM (SELECT Komoku FROM M_TANGEN_HOJO WHERE TangenCd = 'U2' ORDER BY RenNo)"))

        ' A second run changes no row counts, so an existing term-2 setup is not built again.
        Dim before As String = Counts()
        tc.AutoCreateTestData(T.Db, tc.SY, New TCN(メニューNO.単元修正, T.Db, tc.SY, tc, "T1", -1, False, False))
        Assert.Equal(before, Counts())
    End Sub

    <Fact>
    Public Sub BlankTerm1TestSkipsTheSubject()
        Dim tc As TC = SetupAdoptedTest("")
        FixUnit("X2", "U2", 1, {11, 1, 1, 13})
        tc.AutoCreateTestData(T.Db, tc.SY, New TCN(メニューNO.単元修正, T.Db, tc.SY, tc, "T1", -1, False, False))
        ' With a blank term-1 test, only the seeded M_SAIYO row exists afterwards.
        Assert.Equal("1,0,0,0,0", Counts())
    End Sub

    <Fact>
    Public Sub TwoTermTeacherHoldsTerm3AndJapaneseCombinesKanjiAndWords()
        Dim tc As TC = SetupAdoptedTest("X1", subj:=1, gakisei:=1, ichiritsu:=1)
        FixUnit("X2", "K2", 1, {11, 12, 3, 10}, {11, 13, 4, 15})
        FixUnit("X3", "K3", 8, {12, 1, 1, 20})
        For Each r In {(2, 11, 90), (2, 12, 70), (9, 12, 50)}
            ' Term 2 rates A at 90% for viewpoint 11 and 70% for viewpoint 12. A row for term 9
            ' gives 50%, and B is 40% throughout.
            T.Exec("INSERT INTO M_SAIYO_KANTEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestKbn, KantenCd, RitsuA, RitsuB) VALUES ('T1', 2024, 3, @p0, 1, 1, @p1, @p2, 40)", r.Item1, r.Item2, r.Item3)
        Next
        tc.AutoCreateTestData(T.Db, tc.SY, New TCN(メニューNO.単元修正, T.Db, tc.SY, tc, "T1", -1, False, False))

        ' Only terms 1 and 2 are adopted. Term 3's unit K3 is kept with Gaki 0 and HoryuFlg 1.
        Assert.Equal("1,2", T.Scalar("SELECT group_concat(Gaki) FROM (SELECT Gaki FROM M_SAIYO ORDER BY Gaki)"))
        Assert.Equal("2|0", T.Scalar("SELECT Gaki || '|' || HoryuFlg FROM M_TANGEN WHERE TangenCd = 'K2'"))
        Assert.Equal("0|1", T.Scalar("SELECT Gaki || '|' || HoryuFlg FROM M_TANGEN WHERE TangenCd = 'K3'"))
        ' K2 gains a combined row at Nyujun 3 for its two viewpoint-11 rows (10 + 15 = 25,
        ' RyoikiCd 11), and the originals shift to 4 and 5. At 90% and 40%: 25 gives 22.5 → 23 and
        ' 10, 10 gives 9 and 4, and 15 gives 13.5 → 14 and 6.
        Assert.Equal("3:11-11 25 23/10,4:11-12 10 9/4,5:11-13 15 14/6", T.Scalar(
            "SELECT group_concat(x) FROM (SELECT Nyujun || ':' || KantenCd || '-' || RyoikiCd || ' ' || Haiten || ' ' || HyokaA || '/' || HyokaB AS x FROM M_KANTEN WHERE TangenCd = 'K2' ORDER BY Nyujun)"))
        ' K3's 20 points give 10 and 8, which is 50% and 40%.
        Assert.Equal("20 10/8", T.Scalar("SELECT Haiten || ' ' || HyokaA || '/' || HyokaB FROM M_KANTEN WHERE TangenCd = 'K3'"))
    End Sub

    <Fact>
    Public Sub EachGradeGetsItsOwnTerm2Test()
        Seed.Yamada(T)   ' classes in grades 3 and 5
        ' Grade 3 adopts A1 and grade 5 adopts E1, each with its own catalogue tests and term-2
        ' unit.
        For Each r In {(3, "A"), (5, "E")}
            T.Exec("INSERT INTO M_SAIYO (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestCd, IchiritsuFlg, PHanFlg, POmomiFlg, POmomiRitsu, NyuryokuKbn) VALUES ('T1', 2024, @p0, 1, 3, @p1, 0, 0, 0, 0, 1)", r.Item1, r.Item2 & "1")
            For g As Integer = 1 To 2
                Fix("INSERT INTO FX_TEST VALUES (2024, @p0, @p1, @p2, 3, '01', 3, 'A', 'J1')", r.Item2 & g, r.Item1, g)
            Next
            FixUnit(r.Item2 & "2", "U" & r.Item1, 1, {11, 1, 1, 13})
        Next
        Dim tc As New TC(T.Db, Seed.Sy(), "T1")
        tc.AutoCreateTestData(T.Db, tc.SY, New TCN(メニューNO.単元修正, T.Db, tc.SY, tc, "T1", -1, False, False))
        ' Each grade gets the next test of its own series, A2 or E2.
        Assert.Equal("3|A2,5|E2", T.Scalar("SELECT group_concat(x) FROM (SELECT Nen || '|' || TestCd AS x FROM M_SAIYO WHERE Gaki = 2 ORDER BY Nen)"))
    End Sub

    Private Function Counts() As String
        ' Joins the row counts of the five tables into one string for before-and-after
        ' comparisons.
        Return String.Join(",", {"M_SAIYO", "M_TANGEN", "M_KANTEN", "M_TANGEN_HOJO", "M_SINDAN_KAN"}.Select(Function(tb) T.Scalar("SELECT COUNT(*) FROM " & tb).ToString))
    End Function
End Class
