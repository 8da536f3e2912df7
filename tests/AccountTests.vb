Imports ComTeacher
Imports Xunit

' Teacher accounts, display preferences, special-activity items, publishing a class.
Public Class AccountTests
    Implements IDisposable

    Private ReadOnly T As New TestDb

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    ' A new ID is made, the teacher is saved through the list, found by name, and switching
    ' the loaded 3-term teacher to 2 terms drops the term-3 adoptions and parks the term-3 units.
    <Fact>
    Public Sub NewTeacherAndThreeToTwoTermSwitch()
        ' The generated ID is "T", twelve digits, then three uppercase letters or digits, as the
        ' pattern below checks.
        Dim id As String = TC_INFO.SbnTeacherId()
        Assert.Matches("^T\d{12}[A-Z0-9]{3}$", id)
        Dim lst As New LIST_TC_INFO(T.Db)
        lst.SetData(New TC_INFO With {.TeacherId = id, .TeacherNm = "佐藤", .TeacherKbn = 1, .Gakisei = 0})
        ' SetData only stages the teacher in the list; nothing reaches M_SENSEI until
        ' updateM_SENSEI runs.
        lst.updateM_SENSEI()
        Assert.Equal("佐藤", T.Scalar("SELECT TeacherNm FROM M_SENSEI WHERE TeacherId = @p0", id))
        ' The teacher saved with TeacherKbn 1 is found when the name is looked up under the 一般教員
        ' category.
        Assert.True(TC_INFO.ExistTeacherNm(T.Db, "佐藤", ComShare.CS.clsCst.先生区分._一般教員))

        ' Two adoptions are seeded, one for term 3 and one for term 1, so the switch must remove
        ' exactly one of them.
        T.Exec("INSERT INTO M_SAIYO (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestCd) VALUES (@p0, 2024, 3, 3, 3, 'T33'), (@p0, 2024, 3, 1, 3, 'T31')", id)
        T.Exec("INSERT INTO M_TANGEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TangenCd, HoryuFlg) VALUES (@p0, 2024, 3, 3, 3, 'U3', 0)", id)
        ' The teacher is loaded from the database, not reused from the list above, so UpdateData
        ' works on the stored state.
        Dim info As TC_INFO = New LIST_TC_INFO(T.Db, id).FindData(id)
        info.Gakisei = CInt(ComShare.CS.clsCst.学期制._2学期制)
        info.LockFlg = 1
        info.UpdateData(T.Db)

        ' After the switch only T31 is left: the term-3 adoption T33 is deleted and the term-1 row
        ' is kept.
        Assert.Equal(1L, CLng(T.Scalar("SELECT COUNT(*) FROM M_SAIYO WHERE TeacherId = @p0", id)))
        Assert.Equal(0L, CLng(T.Scalar("SELECT COUNT(*) FROM M_SAIYO WHERE Gaki = 3")))
        ' Unit U3 is not deleted; it moves from Gaki 3 to Gaki 0 and its HoryuFlg goes from 0 to
        ' 1.
        Assert.Equal("0,1", T.Scalar("SELECT Gaki || ',' || HoryuFlg FROM M_TANGEN WHERE TangenCd = 'U3'"))
        Assert.Equal("1,1", T.Scalar("SELECT Gakisei || ',' || LockFlg FROM M_SENSEI WHERE TeacherId = @p0", id))
    End Sub

    ' Blank find, the list's own switch (LIST_TC_INFO.updateM_SENSEI), SbnUpdate, delete.
    <Fact>
    Public Sub ListUpdateKeepsSbnUnlessAskedAndDeletes()
        T.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei, ClassIdSbn, JidoIdSbn) VALUES ('T1', '佐藤', 1, 0, 5, 6)")
        T.Exec("INSERT INTO M_SAIYO (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestCd) VALUES ('T1', 2024, 3, 3, 3, 'T33')")
        Dim lst As New LIST_TC_INFO(T.Db, "T1")
        ' A blank ID returns an empty TC_INFO whose TeacherId is "", not Nothing.
        Assert.Equal("", lst.FindData("").TeacherId)
        Dim info As TC_INFO = lst.FindData("T1")
        info.ClassIdSbn = 9
        info.Gakisei = CInt(ComShare.CS.clsCst.学期制._2学期制_後期)
        info.LockFlg = 1
        ' Without the second argument the ClassIdSbn of 9 on the object is ignored and the stored
        ' 5 stays, while LockFlg is written and the 2学期制_後期 switch still deletes the term-3
        ' adoption.
        lst.updateM_SENSEI(info)
        Assert.Equal("5,1", T.Scalar("SELECT ClassIdSbn || ',' || LockFlg FROM M_SENSEI"))
        Assert.Equal(0L, CLng(T.Scalar("SELECT COUNT(*) FROM M_SAIYO")))
        ' Passing True also writes the sequence column, so 9 replaces 5.
        lst.updateM_SENSEI(info, True)
        Assert.Equal(9, CInt(T.Scalar("SELECT ClassIdSbn FROM M_SENSEI")))

        info.NGaki = 2
        info.TeacherNm = "鈴木"
        ' updateM_SENSEI_NOW writes NGaki only; the changed TeacherNm stays unsaved and the stored
        ' name remains 佐藤.
        lst.updateM_SENSEI_NOW(info)
        Assert.Equal("佐藤,2", T.Scalar("SELECT TeacherNm || ',' || NGaki FROM M_SENSEI"))

        info.DelFlg = 1
        ' With DelFlg set to 1 the same update call deletes the teacher row instead of updating
        ' it.
        lst.updateM_SENSEI(info)
        Assert.Equal(0L, CLng(T.Scalar("SELECT COUNT(*) FROM M_SENSEI")))
    End Sub
    ' Radar-chart settings read back per grade, and a menu option saved for the year.
    <Fact>
    Public Sub RadarChartAndMenuOption()
        ' RaderSort1 gives the item order 3,1,2 and RaderDisp1 marks items 1 and 3 as shown.
        T.Exec("INSERT INTO M_SENSEI_FNC (TeacherId, Nendo, Nen, RaderSort1, RaderDisp1) VALUES ('T1', 2024, 3, '3,1,2', '1,3')")
        T.Exec("INSERT INTO M_MENUOPTION (TeacherId, Nendo, MenuNo, Menu1Flg) VALUES ('T1', 2023, 5, 1)")
        Dim fnc As TC_FNC = New LIST_TC_FNC(T.Db, "T1").FindData("T1", 3)
        ' Taking the sort order 3,1,2 and keeping only the shown items 1 and 3 gives {3, 1}, and
        ' so the count below is 2.
        Assert.Equal({3, 1}, fnc.GetRaderChartDisplay(1, True))
        Assert.Equal(2, fnc.GetDisplayKantemCount(1, True))

        Dim lst As New LIST_TC_MENUOPTION(T.Db, "T1")
        ' The only stored option is for 2023, while the list works on 2024, so the lookup misses
        ' and returns a blank option with MenuNo -1.
        Dim opt As TC_MENUOPTION = lst.FindData(5)
        Assert.Equal(-1, opt.MenuNo)
        opt.TeacherId = "T1"
        opt.MenuNo = 5
        opt.Menu1Flg = 1
        ' The blank object becomes the 2024 row once its key fields are filled in.
        lst.SetData(opt)
        lst.updateM_MENUOPTION()
        Assert.Equal(1, CInt(T.Scalar("SELECT Menu1Flg FROM M_MENUOPTION WHERE TeacherId = 'T1' AND Nendo = 2024 AND MenuNo = 5")))
        ' The list keeps this same object, so changing it and saving again turns the 2024 row to 0
        ' and leaves the 2023 row untouched.
        opt.Menu1Flg = 0
        lst.updateM_MENUOPTION()
        Assert.Equal("2023:1,2024:0", T.Scalar("SELECT group_concat(x) FROM (SELECT Nendo || ':' || Menu1Flg AS x FROM M_MENUOPTION ORDER BY Nendo)"))
    End Sub

    ' Blank defaults on a miss, a gap in the stored list, text matching of codes,
    ' and a second save of a loaded row through SetData becoming an UPDATE.
    <Fact>
    Public Sub RadarChartRules()
        Dim lst As New LIST_TC_FNC(T.Db, "T1")
        Dim blank As TC_FNC = lst.FindData("", 3)
        ' A miss returns defaults, with the sort order "1,2,3,4".
        Assert.Equal("1,2,3,4", blank.RaderSort1)
        blank.RaderSort4 = "1,,2"
        ' The empty element in "1,,2" cannot be converted to a number, so the sort read throws.
        Assert.Throws(Of InvalidCastException)(Sub() blank.GetRaderChartSort(9, True))
        blank.RaderDisp2 = "10"
        ' Codes are matched as text, so the stored "10" makes item 1 count as shown.
        Assert.True(blank.CheckRaderChartDisp(3, True, 1))

        lst.SetData(New TC_FNC With {.TeacherId = "T1", .Nen = 3, .RaderSort2 = "2,1"})
        lst.updateM_SENSEI_FNC()
        ' The second SetData with the same teacher and grade replaces the first one, so the second
        ' save updates the row and the reread returns 1,2.
        lst.SetData(New TC_FNC With {.TeacherId = "T1", .Nen = 3, .RaderSort2 = "1,2"})
        lst.updateM_SENSEI_FNC()
        Assert.Equal({1, 2}, New LIST_TC_FNC(T.Db, "T1").FindData("T1", 3).GetRaderChartSort(3, False))
    End Sub

    ' An item saved through the list shows in the teacher context's 係 choices.
    <Fact>
    Public Sub KomokuSavedAndOffered()
        T.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei) VALUES ('T1', '佐藤', 1, 0)")
        Dim lst As New LIST_TC_KOMOKU(T.Db, "T1")
        lst.SetData(New TC_KOMOKU With {.TeacherId = "T1", .RenNo = 4, .Gkatsu = "新聞係"})
        lst.updateM_KOMOKU()
        Dim again As New LIST_TC_KOMOKU(T.Db, "T1")
        ' The list built afresh reads back the item saved above.
        Assert.Equal("新聞係", again.FindData(-1).Gkatsu)
        ' A miss on RenNo 9 returns a blank item whose Gkatsu is "".
        Assert.Equal("", again.FindData("T1", 9).Gkatsu)

        Dim tc As New TC(T.Db, New ComSys.SY, "T1")
        Dim items() As String = Nothing, data() As String = Nothing
        ' The teacher context reads the items from M_KOMOKU into the combo arrays, which is why
        ' the M_SENSEI row is seeded first.
        tc.SetGkatsuCombo(items, data, "")
        Assert.Equal({"新聞係"}, items)
    End Sub

    ' Publishing a loaded class writes OpenFlg; ToString with and without the teacher name.
    <Fact>
    Public Sub PublishClass()
        T.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn) VALUES ('T1', '佐藤', 1)")
        ' OpenFlg starts at 0 so the write below can be seen.
        T.Exec("INSERT INTO M_CLASS (TeacherId, ClassId, Nendo, Nen, Kumi, ClassKbn, OpenFlg) VALUES ('T1', 'C1', 2024, 3, '1', 0, 0)")
        Dim cls As TC_CLASS = New LIST_TC_CLASS(T.Db, "T1").FindData("T1", "C1")
        cls.OpenFlg = 1
        cls.UpdateOpenFlg(T.Db)
        Assert.Equal(1, CInt(T.Scalar("SELECT OpenFlg FROM M_CLASS WHERE ClassId = 'C1'")))
        ' The text is built from Nen 3 and Kumi "1"; the teacher name and 先生 are added only when
        ' ZenkoSyuuan is True.
        Assert.Equal("3年1組", cls.ToString)
        cls.ZenkoSyuuan = True
        Assert.Equal("3年1組 佐藤 先生", cls.ToString)
    End Sub
End Class
