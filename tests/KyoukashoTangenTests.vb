Imports ComTeacher
Imports ComShare.GL
Imports Xunit

' A teacher's textbook-unit plan (D_KYOUKASHO_TANGEN): load/save, seeding from the
' catalogue / the school-wide copy / a regional edition, term spreading, moves and cleanup.
Public Class KyoukashoTangenTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance of the class for each fact. Every fact therefore gets its own
    ''' TestDb, and rows seeded in one fact are never seen by another.
    ''' </summary>
    Private ReadOnly T As New TestDb

    ''' <summary>
    ''' xUnit calls this after each fact; it releases that fact's database.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    ''' <summary>
    ''' Seeds one plan row for year 2024, grade 3, subject code 3, term 1, sort 1, with the unit
    ''' named "単元" plus the code and an empty Comment. The optional arguments pick teacher, subject
    ''' slot, hours, delete flag, split number and class. Two calls with the same code and different
    ''' RenNo make two memo rows of one unit.
    ''' </summary>
    Private Sub Kyo(cd As String, renNo As Integer, meate As String, Optional teacher As String = "T1", Optional seq As Integer = 3,
                    Optional jisuu As Decimal = 5, Optional sakujo As Integer = 0, Optional bunkatu As Integer = 0, Optional classId As String = "C1")
        ' The @p placeholders are bound by position in the order of the trailing arguments:
        ' teacher, code, name, class, slot, hours, delete flag, RenNo, memo, split number.
        T.Exec("INSERT INTO D_KYOUKASHO_TANGEN (TeacherId, Nendo, KyoukashoTangenCd, TangenNm, Nen, ClassId, SubjectSeqNo, SubjectCd, SubjectNm, JunkyoCd," &
               " Gaki, Sort, Jisuu, JisakuFlg, SakujoFlg, RenNo, Meate, Comment, BunkatuNo, BunkatuMoto) VALUES" &
               " (@p0, 2024, @p1, @p2, 3, @p3, @p4, 3, '算数', 'J1', 1, 1, @p5, 0, @p6, @p7, @p8, '', @p9, '')",
               teacher, cd, "単元" & cd, classId, seq, jisuu, sakujo, renNo, meate, bunkatu)
    End Sub

    ''' <summary>
    ''' Joins the table name and condition into the statement; the default "1 = 1" counts every row.
    ''' </summary>
    Private Function Count(table As String, Optional where As String = "1 = 1") As Integer
        Return CInt(T.Scalar("SELECT COUNT(*) FROM " & table & " WHERE " & where))
    End Function

    ''' <summary>T1 logged in and a menu opened, as the caller does; M_PERIOD Gakisei 1 = three terms.</summary>
    Private Function NewTcn(Optional withPeriod As Boolean = True, Optional menu As ComShare.CS.clsCst.メニューNO = ComShare.CS.clsCst.メニューNO.授業計画情報入力) As TCN
        ' The teacher kind written is the current clsGlobal.G_TeacherKbn, so facts that change
        ' that global first get a matching M_SENSEI row.
        T.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei) VALUES ('T1', '山田', @p0, 0)", clsGlobal.G_TeacherKbn)
        ' Passing False leaves T1 with no M_PERIOD row, which TcnWithoutPeriodRowsThrows relies
        ' on.
        If withPeriod Then T.Exec("INSERT INTO M_PERIOD (TeacherId, Nendo, Gakisei) VALUES ('T1', 2024, 1)")
        Dim sy As New ComSys.SY
        Dim tcn As New TCN
        ' Opens the given menu for T1 at grade 3, so the TCN holds whatever lists that menu loads.
        tcn.ProcNew(menu, T.Db, sy, New TC(T.Db, sy, "T1"), "T1", 3, False, False)
        Return tcn
    End Function

    ''' <summary>
    ''' The three values fill the last three JD_JISUU columns for T1, grade 3, class C1. The facts
    ''' below read them as the free hours of terms 1, 2 and 3, so (0, 10, 8) leaves term 1 empty.
    ''' </summary>
    Private Function NewCl(d1 As Decimal, d2 As Decimal, d3 As Decimal) As ComClass.CL
        T.Exec("INSERT INTO JD_JISUU VALUES ('T1', 2024, 3, 'C1', 3, @p0, @p1, @p2)", d1, d2, d3)
        Return New ComClass.CL(New ComClass.LIST_JD_JISUU(T.Db, "T1", ComClass.LIST_JD_JISUU.Enum週案種別.通常, 3, "C1"), New ComClass.LIST_JD_MSUBJECT)
    End Function

    ''' <summary>
    ''' The fixed-database connection is closed in Finally whether or not the FX constructor throws,
    ''' and the returned FX is used after that close.
    ''' </summary>
    Private Function NewFx(Optional nen As Integer = 3) As ComTangen.FX
        Dim fix As New ComLib.DB.clsDB
        fix.Connect(Path.P_FixPass, False)
        Try
            Return New ComTangen.FX(fix, nen, ComShare.CS.clsCst.メニューNO.年間指導計画入力)
        Finally
            fix.DisConnect(True)
        End Try
    End Function

    ''' <summary>
    ''' Writes seed rows straight into the fixed catalogue database at Path.P_FixPass, binding
    ''' values by position.
    ''' </summary>
    Private Sub Fix(sql As String, ParamArray values() As Object)
        Dim fix As New ComLib.DB.clsDB
        fix.Connect(Path.P_FixPass, False)
        fix.Execute(sql, values)
        fix.DisConnect(True)
    End Sub

    ' Loading every row merges memo rows per teacher, so two teachers with the same
    ' unit and memo number give two items.
    <Fact>
    Public Sub AllRowsLoadKeepsEachTeachersUnitApart()
        Kyo("K1", 1, "A")
        Kyo("K1", 1, "B", teacher:="T2")
        ' The parameterless constructor reads the rows of every teacher, and these two rows differ
        ' only in teacher.
        Assert.Equal(2, New LIST_TC_KYOUKASHO_TANGEN(T.Db).Count)
    End Sub

    <Fact>
    Public Sub PlanLoadsOneItemPerUnitAndSavesItsMemoRows()
        ' Two memo rows (RenNo 1 and 2) of K1 for one teacher fold into a single item whose
        ' MeateList holds both.
        Kyo("K1", 1, "A")
        Kyo("K1", 2, "B")
        Dim list As New LIST_TC_KYOUKASHO_TANGEN(T.Db, "T1", "C1")
        Assert.Single(list)
        Dim k1 As TC_KYOUKASHO_TANGEN = list(0)
        Assert.Equal(2, k1.MeateList.Count)
        ' With Jisuu 5 from the seed, passing 3 yields the unit name followed by "(3/5)".
        Assert.Equal("単元K1(3/5)", k1.GetTangenName(3))

        ' RenNo 1 gets text that differs from its memo "A", and RenNo 2 gets its own memo back.
        ' After saving, the differing text is in Comment, while the unchanged entry leaves Comment
        ' empty and Meate as "B".
        k1.KeepInputedMeate(1, "自分で")
        k1.KeepInputedMeate(2, "B")
        ' The count staying at 2 after saving shows the memo rows are rewritten, not duplicated.
        list.UpdateEx(T.Db, "T1", 3)
        Assert.Equal(2, Count("D_KYOUKASHO_TANGEN", "TeacherId = 'T1'"))
        Assert.Equal("自分で", T.Scalar("SELECT Comment FROM D_KYOUKASHO_TANGEN WHERE RenNo = 1"))
        Assert.Equal("", T.Scalar("SELECT Comment FROM D_KYOUKASHO_TANGEN WHERE RenNo = 2"))
        Assert.Equal("B", T.Scalar("SELECT Meate FROM D_KYOUKASHO_TANGEN WHERE RenNo = 2"))
    End Sub

    <Fact>
    Public Sub DeletedRowsAreHiddenExceptForZenko_AndClassFilterOnlyFor学内()
        ' T1 in class C1 has K1 live and K2 deleted, ZENKO has the same pair, and K3 belongs to
        ' class C2.
        Kyo("K1", 0, "")
        Kyo("K2", 0, "", sakujo:=1)
        Kyo("K1", 0, "", teacher:="ZENKO")
        Kyo("K2", 0, "", teacher:="ZENKO", sakujo:=1)
        Kyo("K3", 0, "", classId:="C2")
        ' Under the teacher kind in force here the deleted K2 is dropped but K3 of class C2 is
        ' kept, so no class filter applies.
        Assert.Equal({"K1", "K3"}, New LIST_TC_KYOUKASHO_TANGEN(T.Db, "T1", "C1").Select(Function(x) x.KyoukashoTangenCd).ToArray())
        ' For ZENKO the deleted K2 is returned as well, giving both rows.
        Assert.Equal(2, New LIST_TC_KYOUKASHO_TANGEN(T.Db, "ZENKO", "").Count)
        Dim byNen As New LIST_TC_KYOUKASHO_TANGEN
        ' With both flags False nothing is loaded for grade 3; with both True two rows are.
        byNen.Reload(T.Db, "T1", "C1", False, False, {3})
        Assert.Empty(byNen)
        byNen.Reload(T.Db, "T1", "C1", True, True, {3})
        Assert.Equal(2, byNen.Count)
        clsGlobal.G_TeacherKbn = 5  ' 学内: grade G_Nen and the class
        ' K3 now drops out because its class C2 differs from the requested C1.
        Assert.Equal({"K1"}, New LIST_TC_KYOUKASHO_TANGEN(T.Db, "T1", "C1").Select(Function(x) x.KyoukashoTangenCd).ToArray())
        ' K3 makes grade 3 with class C2 true, and no row has grade 4.
        Assert.True(LIST_TC_KYOUKASHO_TANGEN.HasData(T.Db, "T1", 3, "C2"))
        Assert.False(LIST_TC_KYOUKASHO_TANGEN.HasData(T.Db, "T1", 4, "C1"))
    End Sub

    <Fact>
    Public Sub DeleteDataOfASubjectSlotAlsoRemovesItsTags()
        ' K1 sits in slot 3 and K2 in slot 4; both tag rows point at K1.
        Kyo("K1", 0, "")
        Kyo("K2", 0, "", seq:=4)
        T.Exec("INSERT INTO D_KYOKASHO_BUNRUI_KOMOKU (TeacherId, Nendo, Nen, ClassId, SubjectSeqNo, KyoukashoTangenCd, BunkatuNo, BunruiId) VALUES ('T1', 2024, 3, 'C1', 3, 'K1', 0, 2)")
        T.Exec("INSERT INTO D_KYOKASHO_DOTOKU_NAIYO_KOMOKU (TeacherId, Nendo, Nen, ClassId, SubjectSeqNo, KyoukashoTangenCd, BunkatuNo, DotokuId) VALUES ('T1', 2024, 3, 'C1', 3, 'K1', 0, 1)")
        ' Removes K1 and both of its tag rows, while K2 in slot 4 survives.
        Call New LIST_TC_KYOUKASHO_TANGEN().DeleteData(T.Db, "T1", 3, 3, 3)
        Assert.Equal(1, Count("D_KYOUKASHO_TANGEN"))
        Assert.Equal(0, Count("D_KYOKASHO_BUNRUI_KOMOKU"))
        Assert.Equal(0, Count("D_KYOKASHO_DOTOKU_NAIYO_KOMOKU"))
    End Sub

    <Fact>
    Public Sub CopyFromFixInsertsMemoRowsInFirstTermWithHoursAndDefaultMoralItems()
        ' Only K1 carries the J1 code requested below, so K9 (J2) must not be copied.
        Fix("INSERT INTO FX_KYOKASHO_TANGEN VALUES ('K1', 3, 3, 'J1', 'たし算', 4, 1)")
        Fix("INSERT INTO FX_KYOKASHO_TANGEN VALUES ('K9', 3, 3, 'J2', 'ひき算', 4, 2)")
        ' The two memos for K1 become two rows with RenNo 1 and 2, in memo order.
        Fix("INSERT INTO FX_MEATE VALUES (2024, 'K1', 1, 'm1'), (2024, 'K1', 2, 'm2')")
        ' Moral items 1 and 4 listed for K1 are stored as its tags under split 0.
        Fix("INSERT INTO FX_KYOKASHO_DOTOKU VALUES ('K1', 1), ('K1', 4)")
        Dim list As New LIST_TC_KYOUKASHO_TANGEN
        ' With term hours (0, 10, 8) term 1 has none, so the 4-hour K1 is placed in term 2, as the
        ' Gaki check shows.
        list.CopyFromFix(T.Db, NewFx(), NewTcn(), NewCl(0, 10, 8), False, 3, "C1", 3, 3, "J1")

        Dim dt As DataTable = T.Db.Fill("SELECT TeacherId, RenNo, Meate, Gaki, Jisuu FROM D_KYOUKASHO_TANGEN ORDER BY RenNo")
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal("T1", dt.Rows(0)("TeacherId"))
        Assert.Equal({"m1", "m2"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("Meate").ToString).ToArray())
        Assert.Equal(2L, CLng(dt.Rows(0)("Gaki")))
        Dim tags As New LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU(T.Db, "T1", "C1")
        Assert.Equal({1, 4}, tags.GetDotokuiId("K1", 0).ToArray())
    End Sub

    <Fact>
    Public Sub TcnWithoutPeriodRowsThrows()
        Dim list As New LIST_TC_KYOUKASHO_TANGEN
        Dim tcn As TCN = NewTcn(False)
        ' The TCN is built outside the lambda, so only the copy itself must raise
        ' ArgumentOutOfRangeException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() list.CopyFromFix(T.Db, NewFx(), tcn, NewCl(0, 10, 8), False, 3, "C1", 3, 3, "J1"))
    End Sub

    <Fact>
    Public Sub CopyFromZenkoSharesMemosOverSplitPiecesAndCopiesTags()
        ' ZENKO holds K1 in slot 2 as two split pieces of 2 hours each, plus a deleted K2 that
        ' does not appear in the copy.
        Kyo("K1", 0, "", teacher:="ZENKO", seq:=2, jisuu:=2)
        Kyo("K1", 0, "", teacher:="ZENKO", seq:=2, jisuu:=2, bunkatu:=1)
        Kyo("K2", 0, "", teacher:="ZENKO", seq:=2, sakujo:=1)
        ' ZENKO's tag uses class ' ' and slot 2; after the copy it appears under T1, class C1,
        ' slot 3.
        T.Exec("INSERT INTO D_KYOKASHO_BUNRUI_KOMOKU (TeacherId, Nendo, Nen, ClassId, SubjectSeqNo, KyoukashoTangenCd, BunkatuNo, BunruiId) VALUES ('ZENKO', 2024, 3, ' ', 2, 'K1', 0, 7)")
        ' The five memos are shared over the pieces: the first 2-hour piece takes a and b, and the
        ' last piece takes the remaining c, d and e.
        Fix("INSERT INTO FX_MEATE VALUES (2024, 'K1', 1, 'a'), (2024, 'K1', 2, 'b'), (2024, 'K1', 3, 'c'), (2024, 'K1', 4, 'd'), (2024, 'K1', 5, 'e')")

        Dim list As New LIST_TC_KYOUKASHO_TANGEN
        Dim tcn As TCN = NewTcn(menu:=ComShare.CS.clsCst.メニューNO.年間指導計画入力)   ' loads the "ZENKO" copy too
        list.CopyFromZenko(T.Db, NewFx(), tcn.Z_TC_KYOUKASHO_TANGEN, 3, "C1", 2, 3)

        Dim rows = T.Db.Fill("SELECT BunkatuNo, RenNo, Meate FROM D_KYOUKASHO_TANGEN WHERE TeacherId = 'T1' AND SubjectSeqNo = 3 ORDER BY BunkatuNo, RenNo").Rows.Cast(Of DataRow)
        Assert.Equal({"0/1/a", "0/2/b", "1/1/c", "1/2/d", "1/3/e"}, rows.Select(Function(r) r("BunkatuNo").ToString & "/" & r("RenNo").ToString & "/" & r("Meate").ToString).ToArray())
        Assert.Equal(7L, CLng(T.Scalar("SELECT BunruiId FROM D_KYOKASHO_BUNRUI_KOMOKU WHERE TeacherId = 'T1' AND ClassId = 'C1' AND SubjectSeqNo = 3")))
    End Sub

    <Fact>
    Public Sub CopyDefaultToSenseiTakesHoursFromSystemMasterForNon学内()
        clsGlobal.G_TeacherKbn = 2  ' 専科
        Dim sy As New ComSys.SY
        ' The defaults give term 1 two hours, term 2 none and term 3 nine; only grade 3, term
        ' system 1, subject 3 is listed.
        sy.L_SY_JISUU.LIST.Add(New ComSys.SY_JISUU With {.Nen = 3, .Gakisei = 1, .SubjectCd = 3, .Default1 = 2, .Default2 = 0, .Default3 = 9})
        ' Published through the global so the copy finds these defaults.
        ComDB.DBGlobal.G_SY = sy
        Fix("INSERT INTO FX_KYOKASHO_TANGEN VALUES ('K1', 3, 3, 'J1', 'たし算', 4, 1), ('K2', 3, 3, 'J1', 'ひき算', 4, 2)")
        Dim list As New LIST_TC_KYOUKASHO_TANGEN
        ' An empty class argument is stored as a single space, as the ClassId check shows.
        list.CopyDefaultToSensei(T.Db, NewFx(), NewTcn(), 3, "", 3, 3, "J1")
        ' K1 (4 h) starts in term 1 (2 h left) and spills 2 h into term 2 (0 - 2); K2 goes to term 3.
        Assert.Equal(1L, CLng(T.Scalar("SELECT Gaki FROM D_KYOUKASHO_TANGEN WHERE KyoukashoTangenCd = 'K1'")))
        Assert.Equal(3L, CLng(T.Scalar("SELECT Gaki FROM D_KYOUKASHO_TANGEN WHERE KyoukashoTangenCd = 'K2'")))
        Assert.Equal(" ", T.Scalar("SELECT ClassId FROM D_KYOUKASHO_TANGEN WHERE KyoukashoTangenCd = 'K2'"))
    End Sub

    <Fact>
    Public Sub 地域版FillsMissingTermsFromTheFirstTestFound()
        ' FX_PAGE maps the FX_TEST code to U1 and a second code to U2. U2 is still picked up and
        ' placed in term 2, after U1 in term 1.
        Fix("INSERT INTO FX_TEST VALUES (2024, 'AB1X0000001', 3, 1, 3, 'AB', 3, 'S1', 'J1')")
        Fix("INSERT INTO FX_PAGE VALUES (2024, 'AB1X0000001', 1, 'U1'), (2024, 'AB120000001', 1, 'U2')")
        ' U2's hours of -1 end up stored as 0. Its one memo 'g' gives it RenNo 1, while U1 has no
        ' memo and keeps RenNo 0.
        Fix("INSERT INTO FX_TANGEN (Nendo, TangenCd, TangenNm, Jisuu) VALUES (2024, 'U1', 'あ', 3), (2024, 'U2', 'い', -1)")
        Fix("INSERT INTO FX_MEATE VALUES (2024, 'U2', 1, 'g')")
        ' SyubetsuCd S1 matches the FX_TEST row, whose J1 is copied as JunkyoCd.
        Dim jun As New ComClass.JD_SYUUAN_JUNKYO With {.SyubetsuCd = "S1"}
        Dim list As New LIST_TC_KYOUKASHO_TANGEN
        list.地域版(T.Db, NewFx(), jun, 1, 3, "C1", 3, 3)

        Dim rows = T.Db.Fill("SELECT KyoukashoTangenCd, Gaki, Sort, Jisuu, RenNo, JunkyoCd FROM D_KYOUKASHO_TANGEN ORDER BY Sort").Rows.Cast(Of DataRow).ToArray()
        Assert.Equal(2, rows.Length)
        Assert.Equal("U1/1/1/3/0", String.Join("/", rows(0)("KyoukashoTangenCd"), rows(0)("Gaki"), rows(0)("Sort"), CDec(rows(0)("Jisuu")), rows(0)("RenNo")))
        Assert.Equal("U2/2/2/0/1", String.Join("/", rows(1)("KyoukashoTangenCd"), rows(1)("Gaki"), rows(1)("Sort"), CDec(rows(1)("Jisuu")), rows(1)("RenNo")))
        Assert.Equal("J1", rows(0)("JunkyoCd"))
    End Sub

    <Fact>
    Public Sub 学期振り分け学担SpreadsUnitsByHoursAndSavesThem()
        ' K1 has 12 hours and one memo, K2 has 7 hours and K3 has 1.
        Kyo("K1", 1, "A", jisuu:=12)
        Kyo("K2", 0, "", jisuu:=7)
        Kyo("K3", 0, "", jisuu:=1)
        ' The spread is written back to the database, so the global connection is pointed at this
        ' fact's database first.
        ComDB.DBGlobal.G_DB = T.Db
        Dim list As New LIST_TC_KYOUKASHO_TANGEN(T.Db, "T1", "C1")
        ' Sorting by code fixes the order K1, K2, K3 in which terms are handed out; the expected
        ' {2, 3, 3} relies on it.
        list.Sort(Function(a, b) a.KyoukashoTangenCd.CompareTo(b.KyoukashoTangenCd))
        list.学期振り分け学担(NewTcn(), NewCl(0, 10, 8))
        ' [0,10,8]: K1 (12) -> term 2, plan [0,0,6]; K2 (7) -> term 3, plan [0,0,0]; K3 -> last term.
        Assert.Equal({2, 3, 3}, list.Select(Function(x) x.Gaki).ToArray())
        ' K1's memo row keeps RenNo 1 and takes the new term, and the table still holds 3 rows.
        Assert.Equal(2L, CLng(T.Scalar("SELECT Gaki FROM D_KYOUKASHO_TANGEN WHERE KyoukashoTangenCd = 'K1' AND RenNo = 1")))
        Assert.Equal(3L, CLng(T.Scalar("SELECT Gaki FROM D_KYOUKASHO_TANGEN WHERE KyoukashoTangenCd = 'K3'")))
        Assert.Equal(3, Count("D_KYOUKASHO_TANGEN"))
    End Sub

    <Fact>
    Public Sub CleanupDeletesUnitsWithoutClassSubjectButKeepsDummySlots()
        clsGlobal.G_TeacherKbn = 2  ' 専科: not 教師
        ' K1 uses slot 5 and K9 slot 905. The class has no subjects, so K1 is deleted with both
        ' tag rows, while K9 in slot 905 is kept.
        Kyo("K1", 1, "A", seq:=5)
        Kyo("K9", 0, "", seq:=905)
        T.Exec("INSERT INTO D_KYOKASHO_BUNRUI_KOMOKU (TeacherId, Nendo, Nen, ClassId, SubjectSeqNo, KyoukashoTangenCd, BunkatuNo, BunruiId) VALUES ('T1', 2024, 3, 'C1', 5, 'K1', 0, 2)")
        T.Exec("INSERT INTO D_KYOKASHO_DOTOKU_NAIYO_KOMOKU (TeacherId, Nendo, Nen, ClassId, SubjectSeqNo, KyoukashoTangenCd, BunkatuNo, DotokuId) VALUES ('T1', 2024, 3, 'C1', 5, 'K1', 0, 1)")
        ' A bare TCN with only the plan list set is enough for the cleanup.
        Dim tcn As New TCN With {.L_TC_KYOUKASHO_TANGEN = New LIST_TC_KYOUKASHO_TANGEN(T.Db, "T1", "C1")}
        tcn.CleanupKyokashoTangen(T.Db, New ComClass.CL(Nothing, New ComClass.LIST_JD_MSUBJECT), "T1")
        Assert.Equal({"K9"}, T.Db.Fill("SELECT KyoukashoTangenCd FROM D_KYOUKASHO_TANGEN").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray())
        Assert.Equal(0, Count("D_KYOKASHO_BUNRUI_KOMOKU"))
        Assert.Equal(0, Count("D_KYOKASHO_DOTOKU_NAIYO_KOMOKU"))
    End Sub

    <Fact>
    Public Sub MovedUnitIsRecordedAndUndoRestoresItsSlot()
        Kyo("K1", 0, "", seq:=3)
        Dim src As New LIST_TC_KYOUKASHO_TANGEN(T.Db, "T1", "C1")
        Dim unit As TC_KYOUKASHO_TANGEN = src(0)
        ' With no move recorded, Undo returns False and leaves the row in slot 3.
        Assert.False(TC_KYOKASHO_MOVED.Undo(T.Db, unit, 7))
        Assert.Equal(3L, CLng(T.Scalar("SELECT SubjectSeqNo FROM D_KYOUKASHO_TANGEN")))

        Dim tgt As New LIST_TC_KYOUKASHO_TANGEN
        ' MoveData takes the unit out of src and into tgt; once saved it sits in slot 6.
        src.MoveData(tgt, 3, "C1", 6)
        Assert.Empty(src)
        ' Setting OldSubjectSeqNo to the previous slot lets the save record where the unit came
        ' from.
        unit.OldSubjectSeqNo = 3
        tgt.UpdateEx(T.Db)   ' 教員: the move is recorded, the row rewritten under slot 6
        Assert.Equal(6L, CLng(T.Scalar("SELECT SubjectSeqNo FROM D_KYOUKASHO_TANGEN")))
        ' The record keeps the first slot as OriginalSubjectSeqNo next to the current one.
        Dim moved As TC_KYOKASHO_MOVED = TC_KYOKASHO_MOVED.Find(T.Db, "T1", "K1", 3, "C1")
        Assert.Equal(3, moved.OriginalSubjectSeqNo)
        Assert.Equal(6, moved.SubjectSeqNo)

        unit.SubjectSeqNo = 8
        unit.OldSubjectSeqNo = 6
        unit.Update(T.Db)    ' a second move updates the record instead of adding one
        Assert.Equal("8/3", T.Db.Fill("SELECT SubjectSeqNo || '/' || OriginalSubjectSeqNo FROM D_KYOKASHO_MOVED").Rows.Cast(Of DataRow).Single()(0).ToString)
        ' FindEx for grade 3 finds the single record.
        Assert.Single(TC_KYOKASHO_MOVED.FindEx(T.Db, 3))

        ' Undo returns True and puts the unit back in slot 3 with the given sort 7.
        Assert.True(TC_KYOKASHO_MOVED.Undo(T.Db, unit, 7))
        Assert.Equal("3/7", T.Db.Fill("SELECT SubjectSeqNo || '/' || Sort FROM D_KYOUKASHO_TANGEN").Rows(0)(0).ToString)
        ' Removes both the move record and the unit row.
        LIST_TC_KYOUKASHO_TANGEN.DeleteMoveData(T.Db, "T1", 3, "C1", 3)
        Assert.Equal(0, Count("D_KYOKASHO_MOVED"))
        Assert.Equal(0, Count("D_KYOUKASHO_TANGEN"))
    End Sub

    <Fact>
    Public Sub CleanupFor教師UndoesAMovedUnitInsteadOfDeletingIt()
        Kyo("K1", 0, "", seq:=6)
        ' By column order, the record says K1 of grade 3, class C1 is now in slot 6 and was
        ' originally in slot 3.
        T.Exec("INSERT INTO D_KYOKASHO_MOVED VALUES ('T1', 2024, 'K1', 3, 'C1', 6, 3)")
        Dim subjects As New ComClass.LIST_JD_MSUBJECT
        ' The class has only subject slot 3, so K1 in slot 6 has no subject of its own.
        subjects.LIST.Add(New ComClass.JD_MSUBJECT With {.Nen = 3, .SubjectCd = 3, .SubjectSeqNo = 3})
        Dim tcn As New TCN With {.L_TC_KYOUKASHO_TANGEN = New LIST_TC_KYOUKASHO_TANGEN(T.Db, "T1", "C1")}
        ' Instead of being deleted, K1 goes back to slot 3 with Sort 2.
        tcn.CleanupKyokashoTangen(T.Db, New ComClass.CL(Nothing, subjects), "T1")
        Assert.Equal("3/2", T.Db.Fill("SELECT SubjectSeqNo || '/' || Sort FROM D_KYOUKASHO_TANGEN").Rows.Cast(Of DataRow).Single()(0).ToString)
    End Sub
End Class
