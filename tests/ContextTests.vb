Imports ComTeacher
Imports ComShare.CS.clsCst
Imports clsGlobal = ComShare.GL.clsGlobal
Imports Xunit

' Seeding shared by the test files of the teacher context, rights and tests.
Friend Module Seed
    ''' <summary>M_SENSEI row: teacher, name, kind, 学期制 code.</summary>
    Friend Sub Teacher(t As TestDb, id As String, nm As String, kbn As Integer, Optional gakisei As Integer = 0)
        ' The profile month bounds F1 to T3 are stored as -1, and with these the combo tests see
        ' each term's default months.
        t.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei, F1, T1, F2, T2, F3, T3) VALUES (@p0, @p1, @p2, @p3, -1, -1, -1, -1, -1, -1)", id, nm, kbn, gakisei)
    End Sub

    ''' <summary>M_CLASS row for G_Nendo 2024.</summary>
    Friend Sub [Class](t As TestDb, id As String, classId As String, nen As Integer, kumi As String, Optional classKbn As Integer = 0, Optional subj As Integer = 0)
        ' Every seeded class uses ClassNo 1 and OpenFlg 0.
        t.Exec("INSERT INTO M_CLASS (TeacherId, ClassId, Nendo, Nen, Kumi, ClassKbn, ClassNo, SubjectCd, OpenFlg) VALUES (@p0, @p1, 2024, @p2, @p3, @p4, 1, @p5, 0)", id, classId, nen, kumi, classKbn, subj)
    End Sub

    Friend Sub Senka(t As TestDb, id As String, nen As Integer, subj As Integer)
        t.Exec("INSERT INTO M_SENKA_TANTO (TeacherId, Nendo, Nen, SubjectCd) VALUES (@p0, 2024, @p1, @p2)", id, nen, subj)
    End Sub

    ''' <summary>The worked example: 山田 (全科, three terms) with classes 3-1 and 5-2.</summary>
    Friend Sub Yamada(t As TestDb)
        Teacher(t, "T1", "山田", 1)
        [Class](t, "T1", "C1", 3, "1")
        [Class](t, "T1", "C2", 5, "2")
    End Sub

    ''' <summary>
    ''' Term names for code 0 (three terms) and code 1 (two terms), plus eight subjects, all with
    ''' TestFlg set.
    ''' </summary>
    Friend Function Sy() As ComSys.SY
        Dim s As New ComSys.SY
        For Each g In {New ComSys.SY_GAKI With {.Gakisei = 0, .Gaki = 1, .NmGaki = "１学期"},
                       New ComSys.SY_GAKI With {.Gakisei = 0, .Gaki = 2, .NmGaki = "２学期"},
                       New ComSys.SY_GAKI With {.Gakisei = 0, .Gaki = 3, .NmGaki = "３学期"},
                       New ComSys.SY_GAKI With {.Gakisei = 1, .Gaki = 1, .NmGaki = "前期"},
                       New ComSys.SY_GAKI With {.Gakisei = 1, .Gaki = 2, .NmGaki = "後期"}}
            s.L_SY_GAKI.LIST.Add(g)
        Next
        For Each x In {(1, "国語"), (2, "社会"), (3, "算数"), (4, "理科"), (5, "生活"), (6, "音楽"), (9, "体育"), (10, "道徳")}
            s.L_SY_SUBJECT.LIST.Add(New ComSys.SY_SUBJECT With {.SubjectCd = x.Item1, .SubjectNm = x.Item2, .TestFlg = True})
        Next
        Return s
    End Function
End Module

' Log a teacher in / refresh; the teacher-less context.
Public Class ContextTests
    Implements IDisposable

    Private ReadOnly T As New TestDb

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    <Fact>
    Public Sub LoginLoadsTheTeachersLists()
        Yamada(T)
        Senka(T, "T1", 5, 9)
        T.Exec("INSERT INTO M_KOMOKU (TeacherId, RenNo, Gkatsu) VALUES ('T1', 1, '係')")
        Dim tc As New TC(T.Db, Sy(), "T1")

        Assert.Equal("山田", tc.D_TC_INFO.TeacherNm)
        Assert.Equal({3, 5}, tc.L_TC_NEN.LIST.Select(Function(n) n.Nen))
        ' A grade item shows as the number, a space and 年.
        Assert.Equal("3 年", tc.L_TC_NEN.LIST(0).ToString)
        Assert.Equal({"C1", "C2"}, tc.L_TC_CLASS.LIST.Select(Function(c) c.ClassId))
        Assert.Equal(9, tc.L_TC_SENKA.FindData(5, 9).SubjectCd)
        Assert.Equal(1, tc.L_TC_KOMOKU.LIST.Count)
        Assert.NotNull(tc.L_TC_FNC)
        Assert.NotNull(tc.L_TC_PRINT_DEFAULT)
        Assert.NotNull(tc.L_TC_TANGEN_MINI)
        Assert.NotNull(tc.L_TC_KANTEN_MINI)
        Assert.NotNull(tc.L_TC_SYOSIKI)
        Assert.NotNull(tc.L_TC_YOTEI)
        Assert.NotNull(tc.L_TC_PERIOD)
        Assert.NotNull(tc.L_TC_MENUOPTION)
        Assert.False(tc.全校管理アカウント)

        ' Adding a kind-3 teacher to the table makes T1's reloaded context report the school-wide
        ' flag, though T1 itself is kind 1.
        Teacher(T, "T9", "全校", 3)
        tc.Reload(T.Db, "T1")
        Assert.True(tc.全校管理アカウント)
        ' After the reload, the Shared global holds T1's kind, 1.
        Assert.Equal(1, clsGlobal.G_TeacherKbn)
    End Sub

    <Fact>
    Public Sub LoginByProfileRow()
        Yamada(T)
        ' Only the id is given, and the rest of the profile is read from the table.
        Dim tc As New TC(T.Db, Sy(), New TC_INFO With {.TeacherId = "T1"})
        Assert.Equal("山田", tc.D_TC_INFO.TeacherNm)
        Assert.Equal(2, tc.L_TC_CLASS.LIST.Count)
    End Sub

    <Fact>
    Public Sub UnknownTeacherOrNoProfileThrows()
        Yamada(T)
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() New TC(T.Db, Sy(), "NOPE"))
        Assert.Throws(Of NullReferenceException)(Function() New TC(T.Db, Sy(), CType(Nothing, TC_INFO)))
    End Sub

    <Fact>
    Public Sub ZenkoAccountGetsNoClassesAndZenkoSchedule()
        Teacher(T, "Z1", "管理", 3)
        ' A class of this kind-3 teacher is not loaded.
        [Class](T, "Z1", "CZ", 3, "1")
        T.Exec("INSERT INTO M_YOTEI (TeacherId, ClassId, Nendo, Nen, Date, Yotei, KyujitsuFlg) VALUES ('ZENKO', '', 2024, 0, '20240501', '遠足', 0)")
        T.Exec("INSERT INTO M_YOTEI (TeacherId, ClassId, Nendo, Nen, Date, Yotei, KyujitsuFlg) VALUES ('Z1', '', 2024, 0, '20240502', '自分', 0)")
        Dim tc As New TC(T.Db, Sy(), "Z1")
        Assert.Empty(tc.L_TC_CLASS.LIST)
        ' The schedule comes from the ZENKO rows, not from Z1's own row.
        Assert.Equal({"遠足"}, tc.L_TC_YOTEI.LIST.Select(Function(y) y.Yotei))
        Assert.True(tc.全校管理アカウント)
    End Sub

    <Fact>
    Public Sub MissingPeriodTableIsSkipped()
        Yamada(T)
        ' With these tables dropped, the matching lists stay Nothing and the login still succeeds.
        T.Exec("DROP TABLE M_PERIOD")
        T.Exec("DROP TABLE M_YOTEI")
        Dim tc As New TC(T.Db, Sy(), "T1")
        Assert.Null(tc.L_TC_PERIOD)
        Assert.Null(tc.L_TC_YOTEI)
    End Sub

    <Fact>
    Public Sub TeacherlessContextLoadsCommentListsLater()
        T.Exec("INSERT INTO M_SINDAN_BUNMATSU (TeacherId, Nendo, Nen, SubjectCd, Hyoka, Bunmatsu) VALUES ('T1', 2024, 3, 3, 'A', 'です。')")
        ' With no teacher, the comment lists start empty and no profile is loaded until LoadData
        ' runs.
        Dim tc As New TC(T.Db)
        Assert.Empty(tc.L_TC_SINDAN_BUNMATSU.LIST)
        Assert.Null(tc.D_TC_INFO)
        tc.LoadData(T.Db)
        Assert.Equal("です。", tc.L_TC_SINDAN_BUNMATSU.FindData(3, "A").Bunmatsu)
        ' The term combo needs the profile, which this context does not have.
        Assert.Throws(Of NullReferenceException)(Sub() tc.SetGakiCombo(New ComControl.ComClassicComboBox))
    End Sub
End Class
