Imports ComTeacher
Imports ComShare.GL
Imports Xunit

' Category items per grade (M_BUNRUI_KOMOKU) and the tags of textbook units
' (D_KYOKASHO_BUNRUI_KOMOKU, D_KYOKASHO_DOTOKU_NAIYO_KOMOKU).
Public Class CategoryTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh database for each test instance, released in Dispose.
    ''' </summary>
    Private ReadOnly T As New TestDb

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    ''' <summary>SY defaults: ids 1..10 named N1..N10, except 2 = "A" and 5 = "B".</summary>
    Private Shared Function NewSy() As ComSys.SY
        Dim sy As New ComSys.SY
        For id As Integer = 1 To 10
            sy.L_SY_BUNRUI_KOMOKU.Add(New ComSys.SY_BUNRUI_KOMOKU With {.ID = id, .NAME = If(id = 2, "A", If(id = 5, "B", "N" & id))})
        Next
        Return sy
    End Function

    Private Sub Unit(cd As String)
        ' Inserts one 2024 unit for grade 3, class C1, subject seq 3 and term 1 under the given
        ' code, and the tests tag it by that code with BunkatuNo 0.
        T.Exec("INSERT INTO D_KYOUKASHO_TANGEN (TeacherId, Nendo, KyoukashoTangenCd, TangenNm, Nen, ClassId, SubjectSeqNo, SubjectCd, Gaki, Sort, Jisuu," &
               " JisakuFlg, SakujoFlg, RenNo, BunkatuNo) VALUES ('T1', 2024, @p0, 'x', 3, 'C1', 3, 3, 1, 1, 2, 0, 0, 0, 0)", cd)
    End Sub

    Private Function Count(table As String) As Integer
        Return CInt(T.Scalar("SELECT COUNT(*) FROM " & table))
    End Function

    <Fact>
    Public Sub DefaultsAreStoredAndRenamingATaggedIdIsRefused()
        Dim list As New LIST_TC_BUNRUI_KOMOKU(T.Db, "T1")
        ' With no grade-3 rows in the table, the ten SY items are written for grade 3.
        list.DefaultSetting(T.Db, NewSy(), "T1", 3)
        Assert.Equal(10, Count("M_BUNRUI_KOMOKU"))
        Assert.Equal(10, list.Pickup(3).Count)
        ' Names come out in the order of the ids given, 5 then 2, joined by the separator.
        Assert.Equal("B, A", list.GetNames(3, New List(Of Integer) From {5, 2}, ", "))

        ' A second copy is read from the table, and renaming id 2 changes only this copy, which
        ' CheckCategorySetting compares with the unit tags.
        Dim w As New LIST_TC_BUNRUI_KOMOKU(T.Db, "T1")
        w.Pickup(3, 2).NAME = "A2"
        Unit("K1")
        Dim tcn As New TCN With {.L_TC_BUNRUI_KOMOKU = list, .L_TC_KYOKASHO_BUNRUI_KOMOKU = New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(T.Db, "T1", "C1")}
        ' No unit carries a tag yet, so the rename is accepted.
        Assert.True(tcn.CheckCategorySetting(w, 3))
        T.Exec("INSERT INTO D_KYOKASHO_BUNRUI_KOMOKU (TeacherId, Nendo, Nen, ClassId, SubjectSeqNo, KyoukashoTangenCd, BunkatuNo, BunruiId) VALUES ('T1', 2024, 3, 'C1', 3, 'K1', 0, 5)")
        ' The list holds what was read when it loaded, so each newly inserted row needs a Reload.
        tcn.L_TC_KYOKASHO_BUNRUI_KOMOKU.Reload(T.Db, "T1", "C1")
        ' A tag on id 5 does not block renaming id 2.
        Assert.True(tcn.CheckCategorySetting(w, 3))
        T.Exec("INSERT INTO D_KYOKASHO_BUNRUI_KOMOKU (TeacherId, Nendo, Nen, ClassId, SubjectSeqNo, KyoukashoTangenCd, BunkatuNo, BunruiId) VALUES ('T1', 2024, 3, 'C1', 3, 'K1', 0, 2)")
        tcn.L_TC_KYOKASHO_BUNRUI_KOMOKU.Reload(T.Db, "T1", "C1")
        ' A unit is now tagged with the renamed id 2, so the check fails.
        Assert.False(tcn.CheckCategorySetting(w, 3))
        ' The class-subject overload looks only at the subject's (or its sub-subjects') slots.
        Dim kmk As New ComClass.JD_MSUBJECT With {.Nen = 3, .SubjectCd = 3, .SubjectSeqNo = 4}
        ' Subject seq 4 has no tags.
        Assert.True(tcn.CheckCategorySetting(w, kmk))
        kmk.SubKamoku.Add(New ComClass.JD_MSUBJECT With {.Nen = 3, .SubjectCd = 3, .SubjectSeqNo = 3})
        ' The sub-subject's seq 3 slot holds the id-2 tag, so the check fails.
        Assert.False(tcn.CheckCategorySetting(w, kmk))
    End Sub

    <Fact>
    Public Sub DefaultSettingIsSkippedForAGradeWithRows_AndUnknownIdGivesNothing()
        T.Exec("INSERT INTO M_BUNRUI_KOMOKU VALUES ('T1', 2024, 3, 1, '既存')")
        Dim list As New LIST_TC_BUNRUI_KOMOKU(T.Db, "T1")
        list.DefaultSetting(T.Db, NewSy(), "T1", 3)
        ' DefaultSetting writes nothing for a grade that already has rows.
        Assert.Equal(1, Count("M_BUNRUI_KOMOKU"))
        Assert.Null(list.Pickup(3, 99))
        ' The in-memory defaults (school-wide copy) cover grades 1..6 and write nothing.
        Dim zen As New LIST_TC_BUNRUI_KOMOKU(T.Db, "ZENKO")
        zen.DefaultSetting(NewSy())
        ' Six grades of ten items each.
        Assert.Equal(60, zen.Count)
        list.CopyFromZenko(T.Db, zen, "T1", 3)
        ' After the copy, grade 3 holds exactly ten rows, and COUNT comes back as a Long.
        Assert.Equal(10L, CLng(T.Scalar("SELECT COUNT(*) FROM M_BUNRUI_KOMOKU WHERE TeacherId = 'T1' AND NEN = 3")))
        ' A newly loaded list reads the copied name.
        Assert.Equal("A", New LIST_TC_BUNRUI_KOMOKU(T.Db, "T1").Pickup(3, 2).NAME)
    End Sub

    <Fact>
    Public Sub CategoryAndMoralTagsAreSetAndSaved()
        Unit("K1")
        Dim kyo As TC_KYOUKASHO_TANGEN = New LIST_TC_KYOUKASHO_TANGEN(T.Db, "T1", "C1").Item(0)
        Dim cats As New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(T.Db, "T1", "C1")
        cats.SetCategory(kyo, New List(Of Integer) From {2, 5})
        cats.UpdateEx(T.Db, "T1", 3, "C1")
        Assert.Equal(2, Count("D_KYOKASHO_BUNRUI_KOMOKU"))
        ' A fresh list reads both tags of K1 back.
        Assert.Equal({2, 5}, New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(T.Db, "T1", "C1").GetBunruiId("K1", 0).ToArray())

        Dim fix As New ComLib.DB.clsDB
        ' Seeds the fixed database with unit K1 and its moral items 4 and 1, builds FX from it,
        ' and then closes the connection.
        fix.Connect(Path.P_FixPass, False)
        fix.Execute("INSERT INTO FX_KYOKASHO_TANGEN VALUES ('K1', 3, 3, 'J1', 'たし算', 2, 1)")
        fix.Execute("INSERT INTO FX_KYOKASHO_DOTOKU VALUES ('K1', 4), ('K1', 1)")
        Dim fx As New ComTangen.FX(fix, 3, ComShare.CS.clsCst.メニューNO.年間指導計画入力)
        fix.DisConnect(True)
        ' The caller's way: the teacher logs in and the lesson-plan menu loads the lists.
        T.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei) VALUES ('T1', '山田', 1, 0)")
        T.Exec("INSERT INTO M_PERIOD (TeacherId, Nendo, Gakisei) VALUES ('T1', 2024, 1)")
        Dim sy As New ComSys.SY
        Dim tcn As New TCN
        tcn.ProcNew(ComShare.CS.clsCst.メニューNO.授業計画情報入力, T.Db, sy, New TC(T.Db, sy, "T1"), "T1", 3, False, False)
        tcn.SetDotoku(fx, 3, 3)
        ' The items come back as 1, 4 although they were inserted as 4, 1.
        Assert.Equal({1, 4}, tcn.L_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU.GetDotokuiId("K1", 0).ToArray())
        tcn.L_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU.UpdateEx(T.Db, "T1", 3, "C1")
        Assert.Equal(2, Count("D_KYOKASHO_DOTOKU_NAIYO_KOMOKU"))
    End Sub

    ' Saving the tags keeps the tag of an earlier year whose unit is still there.
    <Fact>
    Public Sub SavingKeepsTheTagsOfEarlierYears()
        T.Exec("INSERT INTO D_KYOUKASHO_TANGEN (TeacherId, Nendo, KyoukashoTangenCd, TangenNm, Nen, ClassId, SubjectSeqNo, SubjectCd, Gaki, Sort, Jisuu," &
               " JisakuFlg, SakujoFlg, RenNo, BunkatuNo) VALUES ('T1', 2023, 'K0', 'x', 3, 'C1', 3, 3, 1, 1, 2, 0, 0, 0, 0)")
        ' A 2023 tag, while the list saved below holds no tags in memory.
        T.Exec("INSERT INTO D_KYOKASHO_BUNRUI_KOMOKU (TeacherId, Nendo, Nen, ClassId, SubjectSeqNo, KyoukashoTangenCd, BunkatuNo, BunruiId) VALUES ('T1', 2023, 3, 'C1', 3, 'K0', 0, 4)")
        Dim cats As New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(T.Db, "T1", "C1")
        cats.UpdateEx(T.Db, "T1", 3, "C1")
        Assert.Equal(1, Count("D_KYOKASHO_BUNRUI_KOMOKU"))
    End Sub

    <Fact>
    Public Sub EmptyIdsRemoveEveryTag_AndTagsOfMissingUnitsAreNotSaved()
        Unit("K1")
        Dim kyo As TC_KYOUKASHO_TANGEN = New LIST_TC_KYOUKASHO_TANGEN(T.Db, "T1", "C1").Item(0)
        ' K9 has no row in D_KYOUKASHO_TANGEN.
        Dim ghost As New TC_KYOUKASHO_TANGEN With {.KyoukashoTangenCd = "K9", .Nen = 3, .ClassId = "C1", .SubjectSeqNo = 3}
        Dim cats As New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(T.Db, "T1", "C1")
        cats.SetCategory(kyo, New List(Of Integer) From {2, 5})
        cats.SetCategory(ghost, New List(Of Integer) From {1})
        cats.UpdateEx(T.Db, "T1", 3, "C1")
        ' Only K1's two tags are written, and K9's tag is not.
        Assert.Equal(2, Count("D_KYOKASHO_BUNRUI_KOMOKU"))
        Assert.True(cats.IsHas(3, 1))   ' kept in memory, not in the table

        cats.SetCategory(kyo, New List(Of Integer))
        Assert.Empty(cats.GetBunruiId("K1", 0))
        cats.UpdateEx(T.Db, "T1", 3, "C1")
        ' Saving after the ids were cleared deletes K1's rows.
        Assert.Equal(0, Count("D_KYOKASHO_BUNRUI_KOMOKU"))

        Dim moral As New LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU(T.Db, "T1", "C1")
        moral.SetDotoku(kyo, New List(Of Integer) From {3})
        ' An empty list removes the moral tag set just before.
        moral.SetDotoku(kyo, New List(Of Integer))
        Assert.Empty(moral)
    End Sub

    <Fact>
    Public Sub TagMovesRekeyItemsToTheTargetSlot()
        Unit("K1")
        ' A ZENKO tag for subject seq 8 with a blank class id.
        T.Exec("INSERT INTO D_KYOKASHO_BUNRUI_KOMOKU (TeacherId, Nendo, Nen, ClassId, SubjectSeqNo, KyoukashoTangenCd, BunkatuNo, BunruiId) VALUES ('ZENKO', 2024, 3, ' ', 8, 'K1', 0, 2)")
        ' MoveData stamps this Shared teacher id on the moved items, and the value stays set after
        ' the test.
        clsGlobal.G_TeacherId = "T2"
        Dim src As New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(T.Db, "ZENKO", "")
        Dim tgt As New LIST_TC_KYOKASHO_BUNRUI_KOMOKU(T.Db, "T2", "")
        ' Moves the seq-8 items into tgt under class C1 and subject seq 3, and this empties src.
        src.MoveData(tgt, 8, "C1", 3)
        Assert.Empty(src)
        Assert.Equal("T2/C1/3", tgt(0).TeacherId & "/" & tgt(0).ClassId & "/" & tgt(0).SubjectSeqNo)
        ' Re-keys the items stored under seq 3 to seq 4.
        tgt.ExchangeSubjectSeqNo(3, 4)
        Assert.Equal(4, tgt(0).SubjectSeqNo)
    End Sub
End Class
