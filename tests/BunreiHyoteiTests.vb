Imports ComTeacher
Imports ComLib.DB
Imports Xunit

' Comment sentence examples (M_BUNREI + fixdb.S_DBUNREI); rating thresholds and auto-rating.
Public Class BunreiHyoteiTests
    Implements IDisposable

    Private ReadOnly T As New TestDb

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    ''' <summary>
    ''' Phrases in the fixed database are written through their own connection to P_FixPass, not
    ''' through the test database T.
    ''' </summary>
    Private Shared Sub SeedFix(sql As String, ParamArray values() As Object)
        Dim fix As New clsDB
        fix.Connect(ComShare.GL.Path.P_FixPass, False)
        fix.Execute(sql, values)
        fix.DisConnect(True)
    End Sub

    <Fact>
    Public Sub PhraseIsSavedNumberedAndFoundAsDuplicate()
        Dim list As New LIST_TC_BUNREI(T.Db)
        ' An explicit Id of 0 is stored as given, and the next free Id becomes 1.
        list.LIST.Add(New TC_BUNREI With {.TeacherId = "T1", .KomokuId = 5, .NEN = 3, .Point = 2, .Id = 0, .Bunrei = "よく頑張りました"})
        list.updateM_BUNREI()

        Assert.Equal(0L, T.Scalar("SELECT Id FROM M_BUNREI WHERE TeacherId = 'T1' AND Bunrei = 'よく頑張りました'"))
        Assert.Equal(1, LIST_TC_BUNREI.GetNextId(T.Db))
        ' A duplicate must match KomokuId, NEN, Point and the text, so changing only Point from 2
        ' to 1 gives no match.
        Assert.True(LIST_TC_BUNREI.DuplicateCheck(T.Db, 5, 3, 2, "よく頑張りました"))
        Assert.False(LIST_TC_BUNREI.DuplicateCheck(T.Db, 5, 3, 1, "よく頑張りました"))
    End Sub

    <Fact>
    Public Sub FixedPhrasesJoinTheListButAreNeverWritten()
        SeedFix("INSERT INTO S_DBUNREI (KomokuId, NEN, Point, Bunrei, Id) VALUES (5, 3, 2, '進んで発表しました', 7)")
        T.Exec("INSERT INTO M_BUNREI (TeacherId, KomokuId, NEN, Point, Bunrei, Id) VALUES ('T1', 5, 3, 2, '自作の文', 4)")

        ' Filtering on KomokuId 5 and grade 3 brings in the fixed phrase. Personal phrases carry
        ' Fix 0 and come before fixed ones, which carry Fix 1.
        Dim list As New LIST_TC_BUNREI(T.Db, "T1", 5, 3, 0, "")
        Assert.Equal({"0:自作の文", "1:進んで発表しました"}, list.LIST.Select(Function(b) b.Fix & ":" & b.Bunrei).ToArray())
        ' The fixed phrase counts as a duplicate; fixdb is detached after each query, so it attaches again.
        Assert.True(LIST_TC_BUNREI.DuplicateCheck(T.Db, 5, 3, 2, "進んで発表しました"))
        ' The instance overload takes the key and text from the TC_BUNREI passed in, and it also
        ' counts the fixed phrase.
        Assert.True(list.DuplicateCheck(T.Db, New TC_BUNREI With {.KomokuId = 5, .NEN = 3, .Point = 2, .Bunrei = "進んで発表しました"}))

        ' Blanking a fixed phrase and saving writes nothing, so M_BUNREI still holds only the
        ' personal row.
        list.LIST(1).Bunrei = ""
        list.updateM_BUNREI()
        Assert.Equal(1L, T.Scalar("SELECT COUNT(*) FROM M_BUNREI"))
        ' Without a KomokuId filter the fixed phrases are left out.
        Assert.Single(New LIST_TC_BUNREI(T.Db, "T1", -1, 0, 0, "").LIST)
    End Sub

    <Fact>
    Public Sub SaveRules_EmptyTextDeletes_IdMinusOneUpdatesNothing_EmptyTextIsNoDuplicate()
        T.Exec("INSERT INTO M_BUNREI (TeacherId, KomokuId, NEN, Point, Bunrei, Id) VALUES ('T1', 5, 3, 2, 'A', 41)")
        T.Exec("INSERT INTO M_BUNREI (TeacherId, KomokuId, NEN, Point, Bunrei, Id) VALUES ('T1', 5, 3, 2, 'B', 3)")
        T.Exec("INSERT INTO M_BUNREI (TeacherId, KomokuId, NEN, Point, Bunrei, Id) VALUES ('T2', 5, 3, 2, 'C', 90)")
        ' The next Id is 42, one more than T1's highest Id of 41; the T2 row with Id 90 does not
        ' raise it.
        Assert.Equal(42, LIST_TC_BUNREI.GetNextId(T.Db))

        Dim list As New LIST_TC_BUNREI(T.Db, "T1", 5, 3, 2, "")
        ' Personal phrases come newest first.
        Assert.Equal({41, 3}, list.LIST.Select(Function(b) b.Id).ToArray())
        ' Blanking the text deletes the row with Id 41 on save, while the added phrase, left with
        ' its default Id, is not inserted.
        list.LIST(0).Bunrei = ""
        list.LIST.Add(New TC_BUNREI With {.TeacherId = "T1", .KomokuId = 5, .NEN = 3, .Point = 2, .Bunrei = "新しい文"})
        list.updateM_BUNREI()

        Assert.Equal(0L, T.Scalar("SELECT COUNT(*) FROM M_BUNREI WHERE Id = 41"))
        Assert.Equal(0L, T.Scalar("SELECT COUNT(*) FROM M_BUNREI WHERE Bunrei = '新しい文'"))
        ' Empty text never counts as a duplicate.
        Assert.False(LIST_TC_BUNREI.DuplicateCheck(T.Db, 5, 3, 2, ""))
    End Sub
    Private Function NewTcn() As TCN
        Dim info As New TC_INFO With {.TeacherId = "T1", .TeacherNm = "佐藤", .TeacherKbn = 1, .Gakisei = 0}
        ' The teacher row must exist before the TC context and TCN are built for menu 学習評定入力 and
        ' grade 3.
        info.updateM_SENSEI(T.Db)
        Dim sy As New ComSys.SY
        Dim tc As New TC(T.Db, sy, "T1")
        Dim result As New TCN
        result.ProcNew(ComShare.CS.clsCst.メニューNO.学習評定入力, T.Db, sy, tc, "T1", 3, False, False)
        Return result
    End Function

    <Fact>
    Public Sub AutoRatingFlagsFollowSavedRowsAndStageCounts()
        ' Only term 1 of subject 3 gets saved rows with AutoFlg 1, so term 2 has no row to set its
        ' flags.
        Dim ayumi As New TC_AYUMI_HYOTEI With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .SubjectCd = 3, .AutoFlg = 1, .HyoteiA = 80, .HyoteiB = 50}
        ayumi.updateM_AYUMI_HYOTEI(T.Db)
        Dim sido As New LIST_TC_SIDO_HYOTEI(T.Db, "T1", 3)
        sido.SetData(New TC_SIDO_HYOTEI With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .SubjectCd = 3, .AutoFlg = 1, .HyoteiA = 2.5D, .HyoteiB = 1.5D})
        sido.updateM_SIDO_HYOTEI()
        Call New TC_AYUMI_YOBI With {.TeacherId = "T1", .Nen = 3, .Yobi2Flg = 1, .KigoZ = "◎"}.updateM_AYUMI_YOBI(T.Db)
        Call New TC_AYUMI_HYOKANEN With {.TeacherId = "T1", .Nen = 3, .GSKbn = 0, .Gakisei = 1, .RenNo = 1, .Hyoka1 = "よい", .UseFlg = 1}.updateM_AYUMI_HYOKANEN(T.Db)

        Dim tcn As TCN = NewTcn()
        ' A flag is true only for a term that has a saved row with AutoFlg set: term 1 is true and
        ' term 2 is false.
        Assert.True(tcn.校務支援通知表評定自動設定フラグ(1))
        Assert.False(tcn.校務支援通知表評定自動設定フラグ(2))
        Assert.True(tcn.指導要録評定自動設定フラグ(1))
        Assert.False(tcn.指導要録評定自動設定フラグ(2))
        Assert.Equal(80D, tcn.L_TC_AYUMI_HYOTEI.FindList(1)(0).HyoteiA)
        Assert.Equal(2.5D, tcn.L_TC_SIDO_HYOTEI.FindData(1, 3).HyoteiA)
        Assert.Equal("◎", tcn.L_TC_AYUMI_YOBI.LIST(0).KigoZ)
        ' Index 2 yields 1, the same value as the seeded Yobi2Flg.
        Assert.Equal(1, tcn.L_TC_AYUMI_YOBI.LIST(0)(2))
        Assert.Equal("よい", tcn.L_TC_AYUMI_HYOKANEN.LIST(0).Hyoka1)
        Dim yobi As TC_AYUMI_YOBI = tcn.L_TC_AYUMI_YOBI.LIST(0)
        yobi.DelFlg = 1
        ' With DelFlg set to 1 the update deletes the row.
        yobi.updateM_AYUMI_YOBI(T.Db)
        Assert.Equal(0L, CLng(T.Scalar("SELECT COUNT(*) FROM M_AYUMI_YOBI")))

        ' Four evaluation stages for grade 3, term 1 turn the report-card auto-rating off.
        T.Exec("INSERT INTO M_PRINT_DEFAULT (TeacherId, Nendo, Title, S01, S02) VALUES ('T1', 2024, 'F_KantenSettei31', '4', '3')")
        ' Reload reads the teacher context again from the database, so the new print-default row
        ' reaches the flag check.
        tcn.TC.Reload(T.Db, "T1")
        Assert.False(tcn.校務支援通知表評定自動設定フラグ(1))
    End Sub

    <Fact>
    Public Sub SidoHyoteiSetDataUpdatesOrDeletesTheMatchingRow_MissIsBlank()
        Dim seed As New LIST_TC_SIDO_HYOTEI(T.Db, "T1", 3)
        seed.SetData(New TC_SIDO_HYOTEI With {.TeacherId = "T1", .Nen = 3, .Gaki = 1, .SubjectCd = 3, .AutoFlg = 0, .HyoteiA = 2})
        seed.SetData(New TC_SIDO_HYOTEI With {.TeacherId = "T1", .Nen = 3, .Gaki = 2, .SubjectCd = 3, .AutoFlg = 0, .HyoteiA = 2})
        seed.updateM_SIDO_HYOTEI()

        Dim list As New LIST_TC_SIDO_HYOTEI(T.Db, "T1", 3)
        ' These rows carry no TeacherId or Nen; they match the loaded rows by Gaki and SubjectCd,
        ' updating term 1 and marking term 2 for deletion.
        list.SetData(New TC_SIDO_HYOTEI With {.Gaki = 1, .SubjectCd = 3, .AutoFlg = 1, .HyoteiA = 3})
        list.SetData(New TC_SIDO_HYOTEI With {.Gaki = 2, .SubjectCd = 3, .DelFlg = 1})
        list.updateM_SIDO_HYOTEI()

        ' Saving also drops the deleted entry from the in-memory list.
        Assert.Single(list.LIST)
        Dim reread As New LIST_TC_SIDO_HYOTEI(T.Db, "T1", 3)
        Assert.Equal(1, reread.FindData(1, 3).AutoFlg)
        Assert.Equal(3D, reread.FindData(1, 3).HyoteiA)
        ' A miss returns a blank row with Gaki -1 and TeacherId "".
        Assert.Equal(-1, reread.FindData(2, 3).Gaki)
        Assert.Equal("", reread.FindData(2, 3).TeacherId)
        ' FindList(-1) returns only the one remaining row.
        Assert.Single(reread.FindList(-1))
    End Sub
End Class
