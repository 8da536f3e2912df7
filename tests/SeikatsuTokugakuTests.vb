Imports ComTeacher
Imports Xunit

' Life and behaviour items (M_SEIKATSU_YOSU_SAVE); special subjects and activities
' (M_TOKUGAKU_YOSU_SAVE / _SUBJECT_SAVE).
Public Class SeikatsuTokugakuTests
    Implements IDisposable

    Private ReadOnly T As New TestDb

    ''' <summary>
    ''' Each test gets a new instance, so every test starts from these seeds: two life items and the
    ''' special-activity codes 11 and 12 with their subject names, for grade 3, terms 1 and 2.
    ''' </summary>
    Public Sub New()
        For gaki As Integer = 1 To 2
            ' @p0 is bound to the loop's term, so the same default rows exist for both terms.
            T.Exec("INSERT INTO S_SEIKATSU_YOSU_DEFAULT VALUES (3, @p0, 1, '基本的な生活習慣', 'あいさつ', 1, 2)", gaki)
            T.Exec("INSERT INTO S_SEIKATSU_YOSU_DEFAULT VALUES (3, @p0, 2, '責任感', '係活動', 1, 1)", gaki)
            T.Exec("INSERT INTO S_TOKUGAKU_YOSU_DEFAULT VALUES (3, @p0, 11, '学級活動', 1, 1)", gaki)
            T.Exec("INSERT INTO S_TOKUGAKU_YOSU_DEFAULT VALUES (3, @p0, 12, 'クラブ活動', 1, 2)", gaki)
            T.Exec("INSERT INTO S_TOKUGAKU_YOSU_SUBJECT_DEFAULT VALUES (3, @p0, 11, '学級活動', '学級活動', '学活')", gaki)
            T.Exec("INSERT INTO S_TOKUGAKU_YOSU_SUBJECT_DEFAULT VALUES (3, @p0, 12, 'クラブ活動', 'クラブ活動', 'クラブ')", gaki)
        Next
        ' Rows saved under the template name 書式A are later read back through the teacher id T1,
        ' and that lookup depends on this template row.
        Call New TC_SYOSIKI With {.TeacherId = "T1", .SyoshikiMei = "書式A"}.updateM_SYOSIKI(T.Db)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    <Fact>
    Public Sub LifeItemsPerTemplateAndPerTeacher()
        Dim items As New LIST_TC_SEIKATSU_YOSU_SAVE()
        ' Only term 1 is loaded, so two items come back, and each gets font size 9 even though the
        ' seed rows carry none.
        items.LoadDefault(T.Db, 3, 1, "書式A")
        Assert.Equal(2, items.LIST.Count)
        Assert.All(items.LIST, Sub(i) Assert.Equal(9, i.FontSize))
        items.Save(T.Db, "書式A")
        Assert.Equal(2, New LIST_TC_SEIKATSU_YOSU_SAVE(T.Db, "T1", 3).LIST.Count)
        Dim loaded As New LIST_TC_SEIKATSU_YOSU_SAVE()
        loaded.LoadData(T.Db, "書式A")
        Assert.Equal("あいさつ", loaded.FindData(3, 1, 1).Yosu)

        ' The 校務 copy is kept under the teacher id.
        Dim koumu As New LIST_TC_SEIKATSU_YOSU_SAVE()
        ' Before anything is saved under the teacher id itself, the 校務 lookup finds nothing, even
        ' though 書式A rows already exist.
        koumu.SelectKomu(T.Db, "T1", 3)
        Assert.Empty(koumu.LIST)
        ' Term -1 loads the defaults of every seeded term, so saving gives two terms × two items =
        ' 4 rows.
        koumu.LoadDefault(T.Db, 3, -1, "T1")
        koumu.Save(T.Db, "T1", 3)
        koumu.SelectKomu(T.Db, "T1", 3)
        Assert.Equal(4, koumu.LIST.Count)
        ' The first loaded item is 責任感, which was seeded as RenNo 2, so the 校務 list is not in
        ' RenNo order.
        Assert.Equal("責任感", koumu.LIST(0).Komoku)
        Assert.Equal(9, koumu.LIST(0).FontSize)
        Assert.Equal(2, koumu.DisplayKomokuCount(1))

        ' Deleting by template name is enough to empty the list built from teacher T1.
        LIST_TC_SEIKATSU_YOSU_SAVE.DeleteData(T.Db, "書式A")
        Assert.Empty(New LIST_TC_SEIKATSU_YOSU_SAVE(T.Db, "T1", 3).LIST)
    End Sub

    <Fact>
    Public Sub CopyPreviousTermTakesItsLayoutAndOrder()
        Dim items As New LIST_TC_SEIKATSU_YOSU_SAVE()
        items.LoadDefault(T.Db, 3, -1, "書式A")
        ' Item 1 of term 1 is hidden and given sort 0, so after the copy term 2 follows the same
        ' layout: one visible item and RenNo 1 placed first.
        items.FindData(3, 1, 1).HyojiFlg = 0
        items.FindData(3, 1, 1).Sort = 0
        items.FindData(3, 1, 1).Komoku = "生活"
        items.CopyPreviousGaki(3, 2)
        Assert.Equal({1, 2}, items.FindListEx(3, 2).Select(Function(i) i.RenNo).ToArray())
        Assert.Equal("生活", items.FindData(3, 2, 1).Komoku)
        Assert.Equal(1, items.GetDisplayCount(3, 2))
        ' A miss is a blank item.
        Assert.Equal(-1, items.FindData(3, 3, 1).Nen)
    End Sub

    ''' <summary>
    ''' Grade 3, term 1 is loaded, its names are checked through the teacher list, and the template
    ''' rows are saved, reloaded and deleted.
    ''' </summary>
    <Fact>
    Public Sub SpecialActivitiesSavedLoadedAndFilled()
        Dim yosu As New LIST_TC_TOKUGAKU_YOSU_SAVE()
        Dim subj As New LIST_TC_TOKUGAKU_YOSU_SUBJECT_SAVE()
        yosu.LoadDefault(T.Db, 3, 1)
        subj.LoadDefault(T.Db, 3, 1)
        Assert.Equal(2, yosu.LIST.Count)
        Assert.All(yosu.LIST, Sub(i)
                                  Assert.Equal(8, i.KomokuFontSize)
                                  Assert.Equal(150, i.HyokaMeyasu)
                              End Sub)
        yosu.Save(T.Db, "書式A")
        subj.Save(T.Db, "書式A")

        Dim mine As New LIST_TC_TOKUGAKU_YOSU_SAVE(T.Db, "T1", 3)
        Assert.Equal("学活", mine.FindData(1, 11).SubjectNm)
        Assert.Equal(2, mine.GetDisplayCount(3, 1))

        ' No year-1/term-1 code-16 row: 36 filler rows are added.
        Dim loaded As New LIST_TC_TOKUGAKU_YOSU_SAVE()
        loaded.LoadData(T.Db, "書式A")
        ' The 38 rows are the two saved ones plus the 36 fillers.
        Assert.Equal(38, loaded.LIST.Count)
        Assert.Equal(150, loaded.FindDataEx(3, 1, 12).KomokuMeyasu)
        ' Filler rows are built for grades and terms never seeded, such as grade 6, term 3, code
        ' 17, and each carries its own subject sort value.
        Assert.Equal(15, loaded.FindDataEx(6, 3, 17).KyokaSort)
        ' A missing code returns a blank row marked with Nen -1, not Nothing.
        Assert.Equal(-1, loaded.FindDataEx(3, 1, 99).Nen)
        Dim subjLoaded As New LIST_TC_TOKUGAKU_YOSU_SUBJECT_SAVE()
        subjLoaded.LoadData(T.Db, "書式A")
        Assert.Equal("クラブ", subjLoaded.FindData(3, 1, 12).Yobi1)

        LIST_TC_TOKUGAKU_YOSU_SAVE.DeleteData(T.Db, "書式A")
        Assert.Empty(New LIST_TC_TOKUGAKU_YOSU_SAVE(T.Db, "T1", 3).LIST)
    End Sub

    <Fact>
    Public Sub SubjectSortAndPreviousTermCopy()
        Dim yosu As New LIST_TC_TOKUGAKU_YOSU_SAVE()
        yosu.LoadDefault(T.Db, 3, -1)
        ' Giving code 12 the sort value 0 and then calling Sort moves it ahead of code 11.
        yosu.SetSubjectSort(3, 1, 12, 0)
        yosu.Sort(3, 1)
        Assert.Equal({12, 11}, yosu.FindListEx(3, 1).Select(Function(i) i.SubjectCd).ToArray())
        yosu.FindDataEx(3, 1, 11).Komoku = "学級"
        ' Copying term 1 to term 2 carries both the new order and the edited 項目 name.
        yosu.CopyPreviousGaki(3, 2)
        Assert.Equal({12, 11}, yosu.FindListEx(3, 2).Select(Function(i) i.SubjectCd).ToArray())
        Assert.Equal("学級", yosu.FindDataEx(3, 2, 11).Komoku)

        Dim subj As New LIST_TC_TOKUGAKU_YOSU_SUBJECT_SAVE()
        subj.LoadDefault(T.Db, 3, -1)
        subj.FindData(3, 1, 11).SubjectNm = "学級の時間"
        subj.CopyPreviousGaki(3, 2)
        Assert.Equal("学級の時間", subj.FindData(3, 2, 11).SubjectNm)

        ' Term 1 has no previous term, so it keeps its own values.
        subj.CopyPreviousGaki(3, 1)
        yosu.CopyPreviousGaki(3, 1)
        Assert.Equal("学級の時間", subj.FindData(3, 1, 11).SubjectNm)
        Assert.Equal("学級", yosu.FindDataEx(3, 1, 11).Komoku)
    End Sub
End Class
