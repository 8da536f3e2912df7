Imports ComTeacher
Imports Xunit

' Learning summary per template (M_SYOSIKI, M_GAKUSYU_YOSU_SAVE / _SUBJECT_SAVE, S_ defaults);
' the teacher's own (校務) summary; which subjects get a rating each term.
Public Class GakusyuYosuTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own TestDb, seeded by this
    ''' constructor and released in Dispose.
    ''' </summary>
    Private ReadOnly T As New TestDb

    ''' <summary>
    ''' Each term gets the same three default viewpoint rows: 国語 with codes 11 and 12 and 算数 with
    ''' 11, so a one-term load yields three rows.
    ''' </summary>
    Public Sub New()
        ' Grade 3, terms 1-3: 国語 with two viewpoints, 算数 with one.
        For gaki As Integer = 1 To 3
            ' Yobi1 carries the kana reading, and the assertions below show that reading, not
            ' SubjectNm, coming back as a row's SubjectNm.
            T.Exec("INSERT INTO S_GAKUSYU_YOSU_SUBJECT_DEFAULT (Nen, Gaki, SubjectCd, SubjectNm, SubjectNmDef, Yobi1) VALUES (3, @p0, 1, '国語', '国語', 'こくご')", gaki)
            T.Exec("INSERT INTO S_GAKUSYU_YOSU_SUBJECT_DEFAULT (Nen, Gaki, SubjectCd, SubjectNm, SubjectNmDef, Yobi1) VALUES (3, @p0, 3, '算数', '算数', 'さんすう')", gaki)
            T.Exec("INSERT INTO S_GAKUSYU_YOSU_DEFAULT VALUES (3, @p0, 1, 11, 0, '知識', '', 1, 1, 1, 1, 1)", gaki)
            T.Exec("INSERT INTO S_GAKUSYU_YOSU_DEFAULT VALUES (3, @p0, 1, 12, 0, '思考', '', 1, 1, 1, 1, 2)", gaki)
            T.Exec("INSERT INTO S_GAKUSYU_YOSU_DEFAULT VALUES (3, @p0, 3, 11, 0, '知識', '', 1, 1, 2, 0, 1)", gaki)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    <Fact>
    Public Sub TemplateIsLoadedFromDefaultsSavedAndReadBackForTheLinkedTeacher()
        ' The item list and the subject list are separate objects, each loaded for grade 3, term 1
        ' and each saved on its own.
        Dim yosu As New LIST_TC_GAKUSYU_YOSU_SAVE()
        Dim subj As New LIST_TC_GAKUSYU_YOSU_SUBJECT_SAVE()
        yosu.LoadDefault(T.Db, 3, 1)
        subj.LoadDefault(T.Db, 3, 1)
        ' One row per seeded viewpoint, and every row comes back with FontSize 8.
        Assert.Equal(3, yosu.LIST.Count)
        Assert.All(yosu.LIST, Sub(e) Assert.Equal(8, e.FontSize))
        ' Viewpoint codes are looked up packed: viewpoint 12 with no child is found as 12000, and
        ' the name returned is the Yobi1 reading.
        Assert.Equal("こくご", yosu.FindData(1, 1, 12000).SubjectNm)
        ' All three term-1 rows are shown, so the display count equals the row count.
        Assert.Equal(3, yosu.GetDisplayCount(3, 1))

        ' Both lists are written under the template name 書式A, and reading back by that name
        ' returns the same three rows.
        yosu.Save(T.Db, "書式A")
        subj.Save(T.Db, "書式A")
        Dim loaded As New LIST_TC_GAKUSYU_YOSU_SAVE()
        loaded.LoadData(T.Db, "書式A", False)
        Assert.Equal(3, loaded.LIST.Count)

        ' Term 2 takes term 1's layout.
        yosu.FindData(3, 1, 1, 12000).HyojiFlg = 0
        yosu.FindData(3, 1, 1, 12000).KantenNm = "考える力"
        ' These term-1 edits live in memory only: 国語 viewpoint 12 is hidden and renamed, and 算数
        ' gets sort 0, ahead of 国語.
        yosu.FindData(3, 1, 3, 11000).KyokaSort = 0
        ' LoadDefault adds term 2's default rows, then CopyPreviousGaki overwrites them from term
        ' 1, so the hidden flag, the new name and 算数's sort all carry over: term 2 lists 算数 first
        ' and shows 2 of its 3 rows.
        yosu.LoadDefault(T.Db, 3, 2)
        yosu.CopyPreviousGaki(3, 2)
        Assert.Equal(0, yosu.FindData(3, 2, 1, 12000).HyojiFlg)
        Assert.Equal("考える力", yosu.FindData(3, 2, 1, 12000).KantenNm)
        Assert.Equal(3, yosu.FindListEx(3, 2)(0).SubjectCd)
        Assert.Equal(2, yosu.GetDisplayCount(3, 2))

        ' Linking teacher T1 to 書式A in M_SYOSIKI is what lets the constructors taking a teacher id
        ' and grade find the template's rows.
        Call New TC_SYOSIKI With {.TeacherId = "T1", .SyoshikiMei = "書式A"}.updateM_SYOSIKI(T.Db)
        Dim mine As New LIST_TC_GAKUSYU_YOSU_SAVE(T.Db, "T1", 3)
        Assert.Equal(3, mine.LIST.Count)
        Assert.Equal("書式A", mine.LIST(0).SyoshikiMei)
        Assert.Equal(3, New LIST_TC_GAKUSYU_YOSU_SUBJECT_SAVE(T.Db, "T1", 3).LIST.Count)
        ' The default list reads the S_ table, so term 2 still has its three rows despite the
        ' edits above.
        Assert.Equal(3, New LIST_TC_GAKUSYU_YOSU_DEFAULT(T.Db).FindList(3, 2).Count)

        ' After the template rows are deleted by name, a lookup through T1 yields an empty list.
        LIST_TC_GAKUSYU_YOSU_SAVE.DeleteData(T.Db, "書式A")
        Assert.Empty(New LIST_TC_GAKUSYU_YOSU_SAVE(T.Db, "T1", 3).LIST)
    End Sub

    <Fact>
    Public Sub SortWithoutRecordedRangeThrows_SubjectSortReordersOneTerm()
        Dim yosu As New LIST_TC_GAKUSYU_YOSU_SAVE()
        Assert.Throws(Of NullReferenceException)(Sub() yosu.Sort(3, 1))

        ' A term of -1 loads several terms at once: both term 1 and term 2 are filled here.
        yosu.LoadDefault(T.Db, 3, -1)
        ' SetSubjectSort gives subject 3 sort 0 in term 2 only; after Sort, term 2 lists 算数 before
        ' both 国語 rows while term 1 keeps 国語 first.
        yosu.SetSubjectSort(3, 2, 3, 0)
        yosu.Sort(3, 2)
        Assert.Equal({3, 1, 1}, yosu.FindListEx(3, 2).Select(Function(e) e.SubjectCd).ToArray())
        Assert.Equal({1, 1, 3}, yosu.FindListEx(3, 1).Select(Function(e) e.SubjectCd).ToArray())
        ' A miss is a blank row outside LIST.
        Assert.Equal(-1, yosu.FindData(3, 1, 9, 11000).Nen)
    End Sub
    <Fact>
    Public Sub KoumuDefaultsAreWrittenUnderTheTeacherIdAndCoded()
        ' A further 国語 viewpoint, 14, in term 1 only, so term 1 has four rows and terms 2 and 3
        ' have three.
        T.Exec("INSERT INTO S_GAKUSYU_YOSU_DEFAULT VALUES (3, 1, 1, 14, 0, '音読', '', 1, 1, 1, 1, 3)")
        Dim koumu As New LIST_TC_GAKUSYU_YOSU_KOUMU(T.Db, "T1", 3)
        ' Nothing is stored for T1 until InsertDefaultData runs.
        Assert.False(koumu.ExistData("T1"))

        ' With -1 for the term, every term is written; the True flag also writes M_PRINT_DEFAULT
        ' rows under T1, which the next test shows are absent when it is False.
        koumu.InsertDefaultData("T1", 3, -1, -1, True, False)
        Assert.True(koumu.ExistData("T1"))
        Assert.Equal(24L, T.Scalar("SELECT COUNT(*) FROM M_PRINT_DEFAULT WHERE TeacherId = 'T1' AND Title LIKE 'F_KantenSettei%'"))
        Assert.Equal("3", T.Scalar("SELECT S01 FROM M_PRINT_DEFAULT WHERE Title = 'F_KantenSettei31'"))

        koumu = New LIST_TC_GAKUSYU_YOSU_KOUMU(T.Db, "T1", 3)
        ' A new instance reads back what InsertDefaultData wrote: four rows for term 1, including
        ' 音読, plus three each for terms 2 and 3.
        Assert.Equal(10, koumu.LIST.Count)
        ' Subjects present in term 1, each listed once although 国語 has three rows.
        Assert.Equal({1, 3}, koumu.GetYukoSubjects(1).ToArray())
        ' SetSchoolEngineCode numbers term 1's rows, and the codes are pinned in FindList order.
        koumu.SetSchoolEngineCode(1)
        Assert.Equal({1, 2, 4, 1}, koumu.FindList(1).Select(Function(e) e.SECode).ToArray())
        ' GetSubject answers with Nothing for a subject it lacks, unlike FindData, which returns a
        ' blank row.
        Assert.Equal("こくご", koumu.GetSubject(1, 1).SubjectNm)
        Assert.Null(koumu.GetSubject(1, 9))
    End Sub

    <Fact>
    Public Sub TermResetKeepsSubjectOrder_PreviousTermCopy_RowEditsAreWritten()
        Dim koumu As New LIST_TC_GAKUSYU_YOSU_KOUMU(T.Db, "T1", 3)
        ' False here, so no print-default rows are written.
        koumu.InsertDefaultData("T1", 3, -1, -1, False, False)
        Assert.Equal(0L, T.Scalar("SELECT COUNT(*) FROM M_PRINT_DEFAULT"))
        ' Term 2's 算数 row is changed in the database directly, outside the list.
        T.Exec("UPDATE M_GAKUSYU_YOSU_SAVE SET KyokaSort = 0, KantenNm = '変更' WHERE Gaki = 2 AND SubjectCd = 3")

        ' A one-term reset brings back the default names but keeps the subject's saved order.
        koumu.InsertDefaultData("T1", 3, 2, -1, False, False)
        ' Reload re-reads T1's grade-3 rows so the assertions see what was written.
        koumu.Reload(T.Db, "T1", 3)
        Assert.Equal(0, koumu.FindData(2, 3, 11000).KyokaSort)
        Assert.Equal("知識", koumu.FindData(2, 3, 11000).KantenNm)

        ' Term 3 is rebuilt from term 2, keeping term 3's own subject order.
        T.Exec("UPDATE M_GAKUSYU_YOSU_SAVE SET KantenNm = '二学期' WHERE Gaki = 2 AND SubjectCd = 1 AND KantenCd = 12")
        ' InsertPreGakiData copies term 2's names into term 3, so the 二学期 name arrives while 算数
        ' keeps term 3's sort of 2 rather than term 2's 0.
        koumu.InsertPreGakiData("T1", 3, 3, -1)
        koumu.Reload(T.Db, "T1", 3)
        Assert.Equal("二学期", koumu.FindData(3, 1, 12000).KantenNm)
        Assert.Equal(2, koumu.FindData(3, 3, 11000).KyokaSort)

        ' The row is edited and passed to both update calls: the first writes Komoku, the second
        ' writes SubjectNmDef1, which reads back through GetSubject as SubjectNm.
        Dim row As TC_GAKUSYU_YOSU_SAVE = koumu.FindData(1, 1, 11000)
        row.Komoku = "項目"
        row.SubjectNmDef1 = "国語科"
        koumu.updateM_GAKUSYU_YOSU_SAVE(row)
        koumu.updateM_GAKUSYU_YOSU_SUBJECT_SAVE(row)
        koumu.Reload(T.Db, "T1", 3)
        Assert.Equal("項目", koumu.FindData(1, 1, 11000).Komoku)
        Assert.Equal("国語科", koumu.GetSubject(1, 1).SubjectNm)

        ' The default names come back for shown rows only.
        T.Exec("UPDATE M_GAKUSYU_YOSU_SAVE SET KantenNm = 'x', HyojiFlg = 0 WHERE Gaki = 1 AND KantenCd = 12")
        T.Exec("UPDATE M_GAKUSYU_YOSU_SAVE SET KantenNm = 'y' WHERE Gaki = 1 AND KantenCd = 11")
        koumu.UpdateDefaultData("T1", 3, 1, -1)
        koumu.Reload(T.Db, "T1", 3)
        ' The hidden row keeps 'x'; the shown 算数 row gets its default name back.
        Assert.Equal("x", koumu.FindData(1, 1, 12000).KantenNm)
        Assert.Equal("知識", koumu.FindData(1, 3, 11000).KantenNm)

        ' DeleteData clears all of T1's rows, so ExistData is false again.
        koumu.DeleteData("T1")
        Assert.False(koumu.ExistData("T1"))
    End Sub

    ''' <summary>
    ''' Registers T1 in M_SENSEI and fills the given SY with terms 1 to 3 and subjects 1, 3 and 10
    ''' before TC is built from them; subject 10 lies outside the seeded defaults.
    ''' </summary>
    Private Function NewTc(sy As ComSys.SY) As TC
        Call New TC_INFO With {.TeacherId = "T1", .TeacherNm = "佐藤", .TeacherKbn = 1, .Gakisei = 0}.updateM_SENSEI(T.Db)
        For gaki As Integer = 1 To 3
            sy.L_SY_GAKI.LIST.Add(New ComSys.SY_GAKI With {.Gakisei = 0, .Gaki = gaki, .NmGaki = gaki & "学期"})
        Next
        For Each cd As Integer In {1, 3, 10}
            sy.L_SY_SUBJECT.LIST.Add(New ComSys.SY_SUBJECT With {.SubjectCd = cd, .SubjectNm = "科目" & cd})
        Next
        Return New TC(T.Db, sy, "T1")
    End Function

    <Fact>
    Public Sub RatedSubjectsPerTermFromTemplateAndKoumu()
        Dim sy As New ComSys.SY
        Dim tc As TC = NewTc(sy)
        Dim yosu As New LIST_TC_GAKUSYU_YOSU_SAVE()
        Dim subj As New LIST_TC_GAKUSYU_YOSU_SUBJECT_SAVE()
        yosu.LoadDefault(T.Db, 3, 1)
        subj.LoadDefault(T.Db, 3, 1)
        yosu.Save(T.Db, "書式A")
        subj.Save(T.Db, "書式A")
        Call New TC_SYOSIKI With {.TeacherId = "T1", .SyoshikiMei = "書式A"}.updateM_SYOSIKI(T.Db)

        ' Built from T1's linked template, which holds only term 1: there 国語 is rated and 算数 is
        ' not, while the other terms are filled from the SY subjects.
        Dim hyotei As New LIST_TC_GAKUSYU_HYOTEI(T.Db, "T1", 3, sy, tc)
        Assert.Equal(1, hyotei.FindData(1, 1).HyouteiFlg)
        Assert.Equal(0, hyotei.FindData(1, 3).HyouteiFlg)
        Assert.Equal("こくご", hyotei.FindData(1, 1).SubjectNm)
        ' Missing subjects up to 9 are filled in for every term and for term 9, after the highest sort.
        Assert.Equal("科目3", hyotei.FindData(2, 3).SubjectNm)
        ' A filled-in subject is hidden and takes its name from the SY subject list.
        Assert.Equal(0, hyotei.FindData(2, 3).HyojiFlg)
        Assert.Equal(3, hyotei.FindData(2, 1).KyokaSort)
        Assert.Equal(2, hyotei.FindList(9).Count)
        ' A miss is a blank row.
        Assert.Equal("", hyotei.FindData(1, 10).TeacherId)

        ' Reading by template name fills the terms but not term 9.
        hyotei.SelectListEx(T.Db, "書式A", 3, sy, tc)
        ' Six rows: two subjects in each of three terms, with no term-9 rows.
        Assert.Equal(6, hyotei.LIST.Count)
        Assert.Empty(hyotei.FindList(9))
        ' A default reload of one term keeps that term's earlier rating flags.
        hyotei.FindData(1, 3).HyouteiFlg = 1
        ' Reloading term 1 from the template keeps the flag set to 1 above and adds no rows.
        hyotei.LoadDefault(T.Db, "書式A", 3, sy, tc, 1)
        Assert.Equal(1, hyotei.FindData(1, 3).HyouteiFlg)
        Assert.Equal(6, hyotei.LIST.Count)

        Dim koumu As New LIST_TC_GAKUSYU_YOSU_KOUMU(T.Db, "T1", 3)
        koumu.InsertDefaultData("T1", 3, -1, -1, False, False)
        ' T1's own defaults give eight rows: two subjects in terms 1 to 3 and in term 9, all under
        ' T1.
        Dim own As New LIST_TC_GAKUSYU_HYOTEI_KOUMU(T.Db, "T1", 3, sy, tc)
        Assert.Equal(1, own.FindData(2, 1).HyouteiFlg)
        Assert.Equal(8, own.LIST.Count)
        Assert.Equal("T1", own.FindData(9, 3).TeacherId)
    End Sub
End Class
