Imports ComTeacher
Imports Xunit
Imports G = ComShare.GL.clsGlobal

' Print-settings rows by title (M_PRINT_DEFAULT), feature switches, school-affairs
' options, the weekly-plan and annual-plan print settings, and the annual-plan header (M_PLANS).
Public Class PrintPlansTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own TestDb instance, released by Dispose.
    ''' </summary>
    Private ReadOnly T As New TestDb

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    Private Sub Row(id As String, nendo As Integer, title As String, ParamArray slots() As String)
        Dim cols As String = String.Join("", Enumerable.Range(1, slots.Length).Select(Function(i) ", S" & i.ToString("00")))
        Dim vals As String = String.Join("", Enumerable.Range(1, slots.Length).Select(Function(i) ", @p" & (i + 2)))
        T.Exec("INSERT INTO M_PRINT_DEFAULT (TeacherId, Nendo, Title" & cols & ") VALUES (@p0, @p1, @p2" & vals & ")",
               New Object() {id, nendo, title}.Concat(slots).ToArray())
    End Sub

    Private Function Count(sql As String) As Integer
        Return CInt(T.Scalar(sql))
    End Function

    ''' <summary>
    ''' Seeds T1 and three classes: C1 (grade 3, 組 "1", ClassKbn 0), C7 (grade 3, ClassKbn 3) and C8
    ''' (grade 4, ClassKbn 3). sy defaults to an empty ComSys.SY.
    ''' </summary>
    Private Function NewTc(kbn As Integer, Optional sy As ComSys.SY = Nothing) As TC
        T.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei) VALUES ('T1', '山田', @p0, 0)", kbn)
        T.Exec("INSERT INTO M_CLASS (TeacherId, ClassId, Nendo, Nen, Kumi, ClassKbn, ClassNo, SubjectCd, OpenFlg) VALUES ('T1', 'C1', 2024, 3, '1', 0, 1, 0, 0), ('T1', 'C7', 2024, 3, 'ID', 3, 2, 0, 0), ('T1', 'C8', 2024, 4, 'ID', 3, 3, 0, 0)")
        Return New TC(T.Db, If(sy, New ComSys.SY), "T1")
    End Function

    <Fact>
    Public Sub StoreAndLoadARowByTitle()
        Dim pd As New LIST_TC_PRINT_DEFAULT(T.Db, "T1")
        pd.SetData(New TC_PRINT_DEFAULT With {.TeacherId = "T1", .Title = "X", .S01 = "7"})
        pd.updateM_PRINT_DEFAULT()
        pd.Reload(T.Db)
        ' After saving and Reload, slot "7" parses back to 7, stored under Nendo 2024.
        Assert.Equal(7, pd.FindData("X").GetIntValue("S01", 0))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM M_PRINT_DEFAULT WHERE TeacherId = 'T1' AND Nendo = 2024 AND Title = 'X'"))

        ' FindData(1, 3, 2) returns an F_SidoKansan_1_3_2 row with the defaults 2.5 and 1.5,
        ' although no such row was stored.
        Dim kansan As TC_PRINT_DEFAULT = pd.FindData(1, 3, 2)
        Assert.Equal("2.5", kansan.S01)
        Assert.Equal("1.5", kansan.S02)
        Assert.Equal("F_SidoKansan_1_3_2", kansan.Title)
    End Sub

    <Fact>
    Public Sub SetDataOverwritesTheLoadedRowAndSavesOnlyChanges()
        Row("T1", 2024, "X", "1", "2")
        Row("0000000000", 2024, "Shared", "9")
        Row("0000000000", 2023, "Old", "9")
        Dim pd As New LIST_TC_PRINT_DEFAULT(T.Db, "T1")
        ' The shared "0000000000" rows join the teacher's own, but only for the same year, so the
        ' 2023 shared row is left out.
        Assert.Equal(2, pd.LIST.Count)                           ' own rows plus the year's shared rows
        Dim x As TC_PRINT_DEFAULT = pd.FindData("X")
        ' SetData for a loaded title copies every slot into the existing object and keeps its
        ' TeacherId. The save therefore goes to T1, not T9.
        pd.SetData(New TC_PRINT_DEFAULT With {.TeacherId = "T9", .Title = "X", .S01 = "5"})
        Assert.Same(x, pd.FindData("X"))
        Assert.Equal("", x.S02)                                  ' every slot is copied
        pd.updateM_PRINT_DEFAULT()
        Assert.Equal("5", T.Scalar("SELECT S01 FROM M_PRINT_DEFAULT WHERE TeacherId = 'T1' AND Title = 'X'"))
        ' Passing 2023 loads that year's shared rows instead.
        Assert.Equal("9", New LIST_TC_PRINT_DEFAULT(T.Db, "T1", 2023).FindData("Old").S01)

        ' The typed properties read and write slots: 標準１時数の分数 is S05 and 時数表記分数 is S02.
        x.表示モード達成率 = True
        x.標準１時数の分数 = 50
        pd.updateM_PRINT_DEFAULT()
        pd.Reload(T.Db)
        Assert.True(pd.FindData("X").表示モード達成率)
        Assert.Equal(50, pd.FindData("X").標準１時数の分数)
        Assert.False(pd.FindData("X").時数表記分数)                 ' S02 "" reads as False
    End Sub

    <Fact>
    Public Sub TitleWildcardAndIntSlots()
        Row("T1", 2024, "B", "x")
        Row("T1", 2024, "A", "")
        Dim pd As New LIST_TC_PRINT_DEFAULT(T.Db, "T1")
        ' "" matches every title, so the first row by Title, "A", comes back. An unknown title
        ' gives a blank row with an empty TeacherId.
        Assert.Equal("A", pd.FindData("").Title)                ' "" matches every row: the first by Title
        Assert.Equal("", pd.FindData("C").TeacherId)
        Dim a As TC_PRINT_DEFAULT = pd.FindData("A")
        Assert.Equal(5, a.GetIntValue("NoSuch", 5))
        ' GetIntValue falls back to the default for an unknown slot name or an empty slot. Text
        ' that is not a number, like "x" below, throws InvalidCastException instead.
        Assert.Equal(4, a.GetIntValue("S01", 4))                ' empty slot: the default
        a.SetIntValue("S03", 45)
        ' Index 3 is slot S03.
        Assert.Equal("45", a(3))
        Assert.Equal(45, a.標準１時数の分数)                     ' empty S05 reads as 45
        Assert.Throws(Of InvalidCastException)(Function() pd.FindData("B").GetIntValue("S01", 0))
    End Sub

    <Fact>
    Public Sub SwitchesAreCreatedOnFirstUse()
        Dim pd As New LIST_TC_PRINT_DEFAULT(T.Db, "T1")
        ' Asking for a switch that has no row creates one with its defaults, here S05 "45", and
        ' adds it to LIST.
        Dim jisuu As TC_PRINT_DEFAULT = pd.週案時数表()
        Assert.Equal("45", jisuu.S05)
        Assert.Contains(jisuu, pd.LIST)
        ' With no stored row, the announcement global is reset to 0.
        G.G_AnnounceTangen = 1
        pd.単元バージョンアップアナウンス()
        Assert.Equal(0, G.G_AnnounceTangen)
        Assert.Equal("0", pd.年間指導計画読込().S01)
        Assert.True(pd.校務通知表外国語活動３観点())
        ' Of the switches used, only F_SyuuanJisuu reaches the table. The 年間指導計画読込 default is
        ' returned without being added to LIST.
        pd.updateM_PRINT_DEFAULT()
        Assert.Equal("F_SyuuanJisuu", T.Scalar("SELECT group_concat(Title) FROM M_PRINT_DEFAULT"))

        ' This overload writes the KamokuLoadFlag_ row for the class straight to the database,
        ' with no updateM_PRINT_DEFAULT call.
        pd.科目設定済フラグ(T.Db, "C1", 1)
        Assert.Equal("1", T.Scalar("SELECT S01 FROM M_PRINT_DEFAULT WHERE TeacherId = 'T1' AND Title = 'KamokuLoadFlag_C1'"))
        Assert.True(pd.科目設定済フラグ("C1"))
        Assert.False(pd.科目設定済フラグ("C2"))
    End Sub

    <Fact>
    Public Sub DefaultsSavedOnlyWhenPassedToSetDataAndStoredValuesWin()
        Row("T1", 2024, "G_AnnounceTangen", "2")
        Row("0000000000", 2024, "NenkanSido", "8")
        Row("T1", 2024, "NenkanSido", "1")
        Dim pd As New LIST_TC_PRINT_DEFAULT(T.Db, "T1")
        G.G_AnnounceTangen = 0
        pd.単元バージョンアップアナウンス()
        ' A stored G_AnnounceTangen row sets the global, here to 1.
        Assert.Equal(1, G.G_AnnounceTangen)
        ' The shared NenkanSido row's "8" is used, and the teacher's own "1" is ignored.
        Assert.Equal("8", pd.年間指導計画データ().S01)          ' only the shared row is used

        ' The default row is returned, but it is saved only once SetData puts it into the list.
        Dim read As TC_PRINT_DEFAULT = pd.年間指導計画読込()
        pd.updateM_PRINT_DEFAULT()
        Assert.Equal(0, Count("SELECT COUNT(*) FROM M_PRINT_DEFAULT WHERE Title = 'F_NenkanRead'"))
        pd.SetData(read)
        pd.updateM_PRINT_DEFAULT()
        Assert.Equal(1, Count("SELECT COUNT(*) FROM M_PRINT_DEFAULT WHERE Title = 'F_NenkanRead' AND S01 = '0'"))

        ' Before the TeacherKbn change the title carries the class C1. With TeacherKbn 6 it is the
        ' plain F_WeekPlan.
        Assert.Equal("F_WeekPlan_C1", pd.週案参照単元().Title)
        G.G_TeacherKbn = 6
        Assert.Equal("F_WeekPlan", pd.週案参照単元().Title)
    End Sub

    <Fact>
    Public Sub SubjectFlagForTheIdClassesOfAGrade()
        Dim tc As TC = NewTc(1)
        ' Only grade 3's ID-type class gets the flag. That is C7, since C1 is an ordinary class
        ' and C8 belongs to grade 4.
        tc.L_TC_PRINT_DEFAULT.科目設定済フラグ(T.Db, tc, 3, 1)
        Assert.Equal("KamokuLoadFlag_C7", T.Scalar("SELECT group_concat(Title) FROM M_PRINT_DEFAULT"))
        Assert.True(tc.L_TC_PRINT_DEFAULT.科目設定済フラグ("C7"))
        Assert.False(tc.L_TC_PRINT_DEFAULT.科目設定済フラグ("C8"))
    End Sub

    <Fact>
    Public Sub SchoolAffairsOptions()
        Dim pd As New LIST_TC_PRINT_DEFAULT(T.Db, "T1")
        ' With no rows, these options take their defaults: 3 evaluation levels, viewpoint names
        ' shown and ratings shown.
        Assert.Equal(3, pd.校務支援通知表評価段階(1))
        Assert.True(pd.校務支援通知表Is観点名(1))
        Assert.True(pd.校務支援通知表評定の表示())

        ' F_KantenSettei31 holds S01 4, S02 5 and S21 2. F_KantenSettei32 has one empty slot, and
        ' F_KoumuAyumiL has S04 "1".
        Row("T1", 2024, "F_KantenSettei31", "4", "5")
        Row("T1", 2024, "F_KantenSettei32", "")
        Row("T1", 2024, "F_KoumuAyumiL", "", "", "", "1")
        T.Exec("UPDATE M_PRINT_DEFAULT SET S21 = '2' WHERE Title = 'F_KantenSettei31'")
        pd.Reload(T.Db)
        ' After Reload, grade 1 gives 4 evaluation and 5 rating levels. Viewpoint names and report
        ' ratings turn off, while the record's ratings turn on.
        Assert.Equal(4, pd.校務支援通知表評価段階(1))
        Assert.Equal(5, pd.校務支援通知表評定段階(1))
        Assert.False(pd.校務支援通知表Is観点名(1))
        Assert.False(pd.校務支援通知表評定の表示())
        Assert.True(pd.校務支援指導要録評定の表示())
        ' Grade 2 reads F_KantenSettei32, whose empty slot throws InvalidCastException instead of
        ' giving a default.
        Assert.Throws(Of InvalidCastException)(Function() pd.校務支援通知表評価段階(2))

        ' The grade-3 symbol row maps A to ◎ and C to △. Any other letter, such as D, gives an
        ' empty string.
        Dim kigo As TC_PRINT_DEFAULT = pd.校務支援生活のようす評価記号()
        Assert.Equal("KoumuSeikatuYosuKigo_3", kigo.Title)
        Assert.Equal("◎", kigo.校務支援生活_記号変換("A"))
        Assert.Equal("△", kigo.校務支援生活_記号変換("C"))
        Assert.Equal("", kigo.校務支援生活_記号変換("D"))
        pd.updateM_PRINT_DEFAULT()
        ' The created row sits in LIST, so the save stores its default "〇" in S02.
        Assert.Equal("〇", T.Scalar("SELECT S02 FROM M_PRINT_DEFAULT WHERE Title = 'KoumuSeikatuYosuKigo_3'"))
    End Sub

    <Fact>
    Public Sub GradeSymbolsCopyTheBaseRow()
        ' A base KoumuSeikatuYosuKigo row exists, so the grade-3 row copies its slots: A maps to
        ' "A" and S04 is "1".
        Row("T1", 2024, "KoumuSeikatuYosuKigo", "A", "B", "C", "1", "0", "0")
        Dim pd As New LIST_TC_PRINT_DEFAULT(T.Db, "T1")
        Assert.Equal("A", pd.校務支援生活のようす評価記号().校務支援生活_記号変換("A"))
        Assert.Equal("1", pd.FindData("KoumuSeikatuYosuKigo_3").S04)
    End Sub

    <Fact>
    Public Sub RecordColumnNamesFromTheSavedRows()
        Dim sy As New ComSys.SY
        ' Subject 1 has two viewpoints: 11000 (関心) and 14000 (書く).
        sy.L_SY_SUBJECT.LIST.Add(New ComSys.SY_SUBJECT With {.SubjectCd = 1, .SubjectNm = "国語", .TestFlg = True})
        sy.L_SY_KANTEN.LIST.Add(New ComSys.SY_KANTEN With {.SubjectCd = 1, .KantenCd = 11000, .PKantenCd = 11, .KantenSeiNmKoumu = "関心"})
        sy.L_SY_KANTEN.LIST.Add(New ComSys.SY_KANTEN With {.SubjectCd = 1, .KantenCd = 14000, .PKantenCd = 14, .KantenSeiNmKoumu = "書く"})
        T.Exec("INSERT INTO M_SENKA_TANTO (TeacherId, Nendo, Nen, SubjectCd) VALUES ('T1', 2024, 3, 1)")
        Row("T1", 2024, "F_SidoSubject", "こくご")
        Row("T1", 2024, "F_SidoSettei", "話す力")
        Dim tcn As New TCN With {.TC = NewTc(1, sy), .SY = sy}
        ' The result is keyed by subject code. Saved rows override the names: F_SidoSubject
        ' renames the subject and F_SidoSettei the first viewpoint, while the second keeps 書く and
        ' its KantenCd.
        Dim cols As Dictionary(Of Integer, List(Of TC_GAKUSYU_YOSU_SAVE)) = tcn.GetKoumuSidoKanten()
        Assert.Equal({1}, cols.Keys.ToArray())                   ' a 担任 sees its own subjects only
        Assert.Equal("こくご", cols(1)(0).SubjectNm)
        Assert.Equal({"話す力", "書く"}, cols(1).Select(Function(c) c.KantenNm).ToArray())
        Assert.Equal(14000, cols(1)(1).KantenCd)
    End Sub

    <Fact>
    Public Sub WeeklyPlanPrintSettings()
        Dim tc As TC = NewTc(1)
        Dim pd As LIST_TC_PRINT_DEFAULT = tc.L_TC_PRINT_DEFAULT
        ' 週案印刷情報 builds four settings rows in LIST from defaults. It takes the teacher's name from
        ' M_SENSEI and 組 "1" from class C1.
        Dim info As TC_週案印刷情報 = pd.週案印刷情報(tc)
        Assert.Equal(4, pd.LIST.Count)
        Assert.Equal(7.5F, info.週案フォントサイズ)
        Assert.Equal("山田", info.先生名)
        Assert.Equal("1", info.組名)
        ' Checked seals are listed from the highest number down.
        Assert.Equal({"検印2", "検印1"}, info.検印欄リスト().ToArray())
        Assert.True(info(41))
        Assert.False(info(42))
        Assert.Equal("行事予定表", info.通信タイトル内容１)
        ' Turning on the third seal with a text puts 校長 at the head of the list after saving and
        ' reloading.
        info.検印欄３ = True
        info.検印欄３内容 = "校長"
        pd.updateM_PRINT_DEFAULT()
        Assert.Equal(4, Count("SELECT COUNT(*) FROM M_PRINT_DEFAULT WHERE TeacherId = 'T1' AND Nendo = 2024"))

        ' Reloading and rebuilding finds the four saved rows instead of adding more.
        pd.Reload(T.Db)
        Dim again As TC_週案印刷情報 = pd.週案印刷情報(tc)
        Assert.Equal(4, pd.LIST.Count)
        Assert.Equal({"校長", "検印2", "検印1"}, again.検印欄リスト().ToArray())
    End Sub

    <Fact>
    Public Sub FontSizeZeroResetsEveryRow()
        ' A stored F_SyuuanPrint row carries another name in S05 and zeros in other slots.
        Row("T1", 2024, "F_SyuuanPrint", "1", "0", "10", "0", "佐藤")
        Dim tc As TC = NewTc(1)
        Dim pd As LIST_TC_PRINT_DEFAULT = tc.L_TC_PRINT_DEFAULT
        Dim info As TC_週案印刷情報 = pd.週案印刷情報(tc)
        Assert.Equal(4, pd.LIST.Count)                           ' the found row is not appended again
        ' The row is reset: the name comes back from M_SENSEI, and the save overwrites S05 in the
        ' same single row.
        Assert.Equal("山田", info.先生名)
        Assert.Equal(0, info.用紙サイズ１)
        pd.updateM_PRINT_DEFAULT()
        Assert.Equal("山田", T.Scalar("SELECT S05 FROM M_PRINT_DEFAULT WHERE Title = 'F_SyuuanPrint'"))
        Assert.Equal(4, Count("SELECT COUNT(*) FROM M_PRINT_DEFAULT"))
    End Sub

    <Fact>
    Public Sub AnnualPlanPrintSettings()
        Dim tc As TC = NewTc(1)
        ' The grade-3 defaults are: print date on, months 0 to 11, switches 1–40 on and 41 off.
        Dim info As TC_年間指導計画印刷情報 = tc.L_TC_PRINT_DEFAULT.年間指導計画印刷情報(tc, 3)
        Assert.True(info.印刷日)
        Assert.Equal(0, info.開始月)
        Assert.Equal(11, info.終了月)
        Assert.True(Enumerable.Range(1, 40).All(Function(i) info(i)))
        Assert.False(info(41))
        ' Update writes its two rows directly, each suffixed with grade 3.
        info.Update(T.Db)
        Assert.Equal("F_NenkanSidoKamoku3,F_NenkanSidoPrint3", T.Scalar("SELECT group_concat(Title) FROM (SELECT Title FROM M_PRINT_DEFAULT ORDER BY Title)"))

        ' Changes persist through Update, and a fresh list reads them back. The untouched 重点課題3
        ' stays empty.
        info.開始月 = 2
        info(5) = False
        info.重点課題4 = "読書"
        info.Update(T.Db)
        Dim read As TC_年間指導計画印刷情報 = New LIST_TC_PRINT_DEFAULT(T.Db, "T1").年間指導計画印刷情報(tc, 3)
        Assert.Equal(2, read.開始月)
        Assert.Equal(11, read.終了月)
        Assert.False(read(5))
        Assert.Equal("読書", read.重点課題4)
        Assert.Equal("", read.重点課題3)
    End Sub

    <Fact>
    Public Sub AnnualPlanHeader()
        Dim plans As New LIST_TC_PLANS(T.Db, "T1")
        ' On an empty list, FindData returns a blank header.
        Assert.Equal("", plans.FindData().TeacherId)
        ' SetDefault appends a default header with Kenin 3 and seal texts such as "検印5".
        plans.SetDefault("T1", "山田")
        Dim d As TC_PLANS = plans.FindData()
        Assert.Equal(3, d.Kenin)
        Assert.Equal("検印5", d.Kenin5)
        ' insertUpdateM_PLANS inserts on the first call and updates the same row on the second, so
        ' Memo appears only once.
        plans.insertUpdateM_PLANS(d)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM M_PLANS WHERE TeacherId = 'T1' AND Nendo = 2024 AND Kenin1 = '検印1'"))

        d.Memo = "変更"
        plans.insertUpdateM_PLANS(d)
        Assert.Equal("変更", T.Scalar("SELECT group_concat(Memo) FROM M_PLANS"))

        Dim loaded As New LIST_TC_PLANS(T.Db, "T1")
        Assert.Equal("山田", loaded.FindData().TeacherNm)
        Assert.Equal(1, loaded.FindData().GyoujiFlg)
        loaded.SetDefault("T1", "別名")
        ' SetDefault appends even when a header was loaded, and FindData keeps returning the
        ' loaded header.
        Assert.Equal(2, loaded.LIST.Count)                       ' appended even though a row exists
        Assert.Equal("変更", loaded.FindData().Memo)
        ' A False third argument leaves the list empty.
        Assert.Empty(New LIST_TC_PLANS(T.Db, "T1", False).LIST)
    End Sub
End Class
