Imports ComTeacher
Imports Xunit

' Teacher accounts (M_SENSEI through TC_INFO and LIST_TC_INFO).
Public Class TeacherAccountTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own TestDb, and Dispose
    ''' deletes that database afterwards.
    ''' </summary>
    Private ReadOnly T As New TestDb

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    <Fact>
    Public Sub SavedTeacherIsReadBack()
        Dim info As New TC_INFO With {.TeacherId = "T1", .TeacherNm = "佐藤", .TeacherKbn = 1, .Gakisei = 0}
        info.updateM_SENSEI(T.Db)

        ' The row is read back through LIST_TC_INFO and FindData rather than taken from info, so
        ' the round trip goes through M_SENSEI.
        Dim read As TC_INFO = New LIST_TC_INFO(T.Db, "T1").FindData("T1")
        Assert.Equal("佐藤", read.TeacherNm)
        Assert.Equal(1, read.TeacherKbn)
        Assert.Equal(0, read.Gakisei)
        ' The same name is found under _一般教員 but not under _生徒, so ExistTeacherNm matches on the
        ' kind as well as the name.
        Assert.True(TC_INFO.ExistTeacherNm(T.Db, "佐藤", ComShare.CS.clsCst.先生区分._一般教員))
        Assert.False(TC_INFO.ExistTeacherNm(T.Db, "佐藤", ComShare.CS.clsCst.先生区分._生徒))
    End Sub
End Class
