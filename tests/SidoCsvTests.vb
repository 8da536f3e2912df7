Imports ComTeacher
Imports ComSys
Imports Xunit

' Guidance-record CSV columns (M_SIDO_CSV through LIST_TC_SIDO_CSV).
Public Class SidoCsvTests
    Implements IDisposable

    ''' <summary>
    ''' Each test has its own database, which Dispose releases.
    ''' </summary>
    Private ReadOnly T As New TestDb

    ''' <summary>
    ''' The list builds its columns from the shared global catalogue, which holds 3 subjects and 2
    ''' 国語 viewpoints here. Dispose sets it back to Nothing so it cannot leak into other tests.
    ''' </summary>
    Public Sub New()
        Dim sy As New SY
        sy.L_SY_SUBJECT.LIST.Add(New SY_SUBJECT With {.SubjectCd = 1, .SubjectNm = "国語"})
        sy.L_SY_SUBJECT.LIST.Add(New SY_SUBJECT With {.SubjectCd = 7, .SubjectNm = "図工"})
        sy.L_SY_SUBJECT.LIST.Add(New SY_SUBJECT With {.SubjectCd = 17, .SubjectNm = "特支"})
        sy.L_SY_KANTEN.LIST.Add(New SY_KANTEN With {.SubjectCd = 1, .KantenCd = 11000, .KantenNm = "知識・技能"})
        sy.L_SY_KANTEN.LIST.Add(New SY_KANTEN With {.SubjectCd = 1, .KantenCd = 12000, .KantenNm = "思考・判断・表現"})
        ComDB.DBGlobal.G_SY = sy
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ComDB.DBGlobal.G_SY = Nothing
        T.Dispose()
    End Sub

    <Fact>
    Public Sub DefaultColumnsAreInsertedInCatalogueOrderAndCleared()
        Dim csv As New LIST_TC_SIDO_CSV(T.Db, "T1", 3)
        ' A teacher with nothing saved has no rows, but the item catalogue still lists every
        ' possible column.
        Assert.Empty(csv.LIST)
        ' 5 fixed + 2 subjects x 2 viewpoints + 2 ratings + 3 + 4 + 10 + 4 + 2 + 2 foreign + moral 2 + 10 spare.
        Assert.Equal(48, csv.L_SIDO_ITEM.Count)

        csv.InsertDefaultData("T1", 3)
        Assert.Equal(48, csv.LIST.Count)
        Assert.Equal("国語　知識・技能", csv.FindData(6).HenshuNm)
        ' The formal name uses the full subject name, not the catalogue's short 図工.
        Assert.Equal("図画工作　評定", csv.FindData(11).SeisikiNm)
        Assert.Equal(8, csv.FindData(8).Retsu)
        ' The ten spare columns are held back (HoryuFlg 1) and listed last.
        Assert.Equal(39, csv.LIST(38).CsvId)
        Assert.Equal(1, csv.LIST(38).HoryuFlg)
        Assert.Equal(39, csv.GetMaxRetsu(False))
        ' Counting held columns as well raises the maximum by the ten spares, from 39 to 49.
        Assert.Equal(49, csv.GetMaxRetsu(True))
        Assert.Null(csv.FindCsvItem(9999))
        Assert.Equal(LIST_TC_SIDO_CSV.SIDO_CSV_ITEM.Enumデータ種別.外国語活動, csv.FindCsvItem(37).DataType)

        csv.SidoCsvClear()
        Assert.Empty(csv.LIST)
        Assert.Equal(0L, T.Scalar("SELECT COUNT(*) FROM M_SIDO_CSV"))
    End Sub

    ' Defaults go under the grade passed in, and neither they nor the clear touch the
    ' teacher's rows of an earlier year.
    <Fact>
    Public Sub DefaultsForAGradeAndTheClearKeepEarlierYears()
        ' These are the teacher's rows for 2023, for grade 3 and for grade 4.
        T.Exec("INSERT INTO M_SIDO_CSV (TeacherId, Nendo, Nen, CsvId, Retsu) VALUES ('T1', 2023, 3, 1, 1), ('T1', 2023, 4, 1, 1)")
        Dim csv As New LIST_TC_SIDO_CSV(T.Db, "T1", 4)
        csv.InsertDefaultData("T1", 4)
        Assert.Equal(48, csv.LIST.Count)
        csv.SidoCsvClear()
        Assert.Equal(2L, T.Scalar("SELECT COUNT(*) FROM M_SIDO_CSV WHERE Nendo = 2023"))
    End Sub

    <Fact>
    Public Sub EditedColumnsAreSavedSortedAndResetToDefaultNames()
        Dim csv As New LIST_TC_SIDO_CSV(T.Db, "T1", 3)
        csv.InsertDefaultData("T1", 3)

        Dim spare As TC_SIDO_CSV = csv.FindData(39)
        ' Spare column 39 is released (HoryuFlg 0) at column 0 with a new display name, and column
        ' 1 is marked for deletion, so updating leaves 47 rows.
        csv.SetData(New TC_SIDO_CSV With {.CsvId = 39, .Retsu = 0, .SeisikiNm = spare.SeisikiNm, .HenshuNm = "身長", .HoryuFlg = 0, .CsvKakidasi = 1})
        csv.SetData(New TC_SIDO_CSV With {.CsvId = 1, .Retsu = 1, .SeisikiNm = "年度", .HenshuNm = "年度", .DelFlg = 1})
        csv.updateM_SIDO_CSV()
        Assert.Equal(47, csv.LIST.Count)

        csv.Reload(T.Db, "T1", 3)
        ' A missing column comes back as a row with CsvId -1.
        Assert.Equal(-1, csv.FindData(1).CsvId)
        Assert.Equal("身長", csv.FindData(39).HenshuNm)
        ' RetsuSort orders by column number, so 39 at column 0 comes first, while LIST stays in
        ' CsvId order with 2 now second.
        Assert.Equal(39, csv.RetsuSort()(0).CsvId)
        Assert.Equal(2, csv.LIST(1).CsvId)

        ' Reading the defaults again restores the names: the spare's display name returns to
        ' empty.
        csv.ReadDefaultData()
        Assert.Equal("", csv.FindData(39).HenshuNm)
        Assert.Equal("国語　評定", csv.FindData(10).HenshuNm)
    End Sub
End Class
