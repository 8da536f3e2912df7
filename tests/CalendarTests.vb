Imports System.Globalization
Imports System.Threading
Imports ComTeacher
Imports ComShare.CS
Imports Xunit

' The term and holiday status of a date, terms and months, carrying term and holiday
' changes into the attendance book and the profile (TCN).
Public Class CalendarTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a fresh database, and Dispose
    ''' releases it.
    ''' </summary>
    Private ReadOnly T As New TestDb
    ''' <summary>
    ''' Field initializers run before the constructor body, so this holds the thread's culture from
    ''' before the switch to ja-JP.
    ''' </summary>
    Private ReadOnly _Culture As CultureInfo = Thread.CurrentThread.CurrentCulture
    ''' <summary>
    ''' Tc is set by Load, so tests that read the profile through Tc must call Load first.
    ''' </summary>
    Private Tc As TC

    Public Sub New()
        ' GetKyujitsuFlg finds weekends by the Japanese day names.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("ja-JP")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose puts back the culture saved at construction, even when a test switched it again
        ' as HolidayByWeeksTable does.
        Thread.CurrentThread.CurrentCulture = _Culture
        T.Dispose()
    End Sub

    ''' <summary>Periods: three terms (M_PERIOD Gakisei 1), teacher on the three-term
    ''' system; loads the menu that reads M_PERIOD and M_PERIOD_WEEK.</summary>
    Private Function Load(Optional seedPeriod As Boolean = True) As TCN
        ' Pass False to reload once the period row is already in the table, or to supply other
        ' period rows or none at all.
        If seedPeriod Then
            ' Term 1 runs 1 April to 19 July, term 2 runs 26 August to 27 December and term 3 runs
            ' 7 January to 25 March, all as yyyyMMdd text.
            T.Exec("INSERT INTO M_PERIOD (TeacherId, Nendo, Gakisei, Period1F, Period1T, Period2F, Period2T, Period3F, Period3T) VALUES ('T1',2024,1,'20240401','20240719','20240826','20241227','20250107','20250325')")
        End If
        Dim sy As ComSys.SY = Nothing
        ' The built context is kept in Tc so the tests can check the profile and the term names
        ' against it.
        Tc = MenuListTests.MakeTc(T, 0, sy)
        T.Exec("DELETE FROM M_SENSEI")
        Return New TCN(clsCst.メニューNO.時間割, T.Db, sy, Tc, "T1", 3, False, False)
    End Function

    <Fact>
    Public Sub TermAndHolidayOfADate()
        Dim n As TCN = Load()
        Assert.Equal(1, n.GetGaki("2024/05/10"))
        ' 1 August falls between the end of term 1 (19 July) and the start of term 2 (26 August),
        ' so it has no term.
        Assert.Equal(-1, n.GetGaki("2024/08/01"))
        ' The last day of a term counts as inside that term.
        Assert.Equal(3, n.GetGaki("2025/03/25"))
        Assert.True(n.GetKyujitsuFlg("2024/08/01"))
        ' 11 May 2024 is a Saturday, while 10 May is a Friday and a school day.
        Assert.True(n.GetKyujitsuFlg("2024/05/11"))
        Assert.False(n.GetKyujitsuFlg("2024/05/10"))
        Assert.Equal(1, n.GetGakiEx("20240510"))
        ' GetGakiEx compares the text as given: a slashed date falls before every term.
        Assert.Equal(-1, n.GetGakiEx("2024/05/10"))
        ' Text that is not a date fails its conversion with InvalidCastException rather than
        ' giving -1.
        Assert.Throws(Of InvalidCastException)(Function() n.GetGaki("abc"))

        ' A schedule entry turns the Saturday into a school day and the Friday into a holiday.
        T.Exec("INSERT INTO M_YOTEI (TeacherId, ClassId, Nendo, Nen, Date, Yotei, KyujitsuFlg) VALUES ('T1','',2024,0,'20240511','授業参観',0)")
        T.Exec("INSERT INTO M_YOTEI (TeacherId, ClassId, Nendo, Nen, Date, Yotei, KyujitsuFlg) VALUES ('T1','',2024,0,'20240510','開校記念日',1)")
        ' This row is for grade 3 (Nen 3), and as the last assertion shows, it does not make 9 May
        ' a holiday for this context.
        T.Exec("INSERT INTO M_YOTEI (TeacherId, ClassId, Nendo, Nen, Date, Yotei, KyujitsuFlg) VALUES ('T1','',2024,3,'20240509','学年行事',1)")
        ' Reloading reads the new M_YOTEI rows, while the period row from the first Load stays in
        ' the table.
        n = Load(False)
        Assert.False(n.GetKyujitsuFlg("2024/05/11"))
        Assert.True(n.GetKyujitsuFlg("2024/05/10"))
        Assert.False(n.GetKyujitsuFlg("2024/05/09"))
    End Sub

    <Fact>
    Public Sub HolidayByWeeksTable()
        ' Week 6 of term 1 runs from Monday 6 May to Sunday 12 May 2024.
        T.Exec("INSERT INTO M_PERIOD_WEEK (TeacherId, Nendo, Gaki, Week, WeekF, WeekT, Monday, Sunday) VALUES ('T1',2024,1,6,'20240506','20240512','20240506','20240512')")
        T.Exec("INSERT INTO M_YOTEI (TeacherId, ClassId, Nendo, Nen, Date, Yotei, KyujitsuFlg) VALUES ('T1','',2024,0,'20240511','授業参観',0)")
        T.Exec("INSERT INTO M_YOTEI (TeacherId, ClassId, Nendo, Nen, Date, Yotei, KyujitsuFlg) VALUES ('T1','',2024,0,'20240508','遠足',1)")
        Dim n As TCN = Load()
        ' The checks below run under the invariant culture, so they hold only if GetKyujitsuFlgEx
        ' does not depend on Japanese day names.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Assert.False(n.GetKyujitsuFlgEx("20240507"))
        Assert.True(n.GetKyujitsuFlgEx("20240508"))
        ' Saturday 11 May has an entry with KyujitsuFlg 0, which makes it a school day.
        Assert.False(n.GetKyujitsuFlgEx("20240511"))
        ' 12 May is the week's Sunday and has no entry.
        Assert.True(n.GetKyujitsuFlgEx("20240512"))
        ' Outside the weeks table: not a holiday.
        Assert.False(n.GetKyujitsuFlgEx("20240519"))
    End Sub

    <Fact>
    Public Sub TwoTermBreakRangesHaveNoTerm()
        ' Periods 1 and 2 are the terms (1 April to 11 October, 15 October to 25 March), and
        ' periods 3 and 4 are the breaks (20 July to 31 August, 24 December to 7 January).
        T.Exec("INSERT INTO M_PERIOD (TeacherId, Nendo, Gakisei, Period1F, Period1T, Period2F, Period2T, Period3F, Period3T, Period4F, Period4T) VALUES ('T1',2024,0,'20240401','20241011','20241015','20250325','20240720','20240831','20241224','20250107')")
        Dim n As TCN = Load(False)
        Assert.Equal(1, n.GetGaki("2024/07/19"))
        ' 1 August lies inside term 1's dates but also inside the summer break, and the break
        ' wins.
        Assert.Equal(-1, n.GetGaki("2024/08/01"))
        Assert.Equal(-1, n.GetGakiEx("20241230"))
        ' 8 January is the first day after the winter break.
        Assert.Equal(2, n.GetGakiEx("20250108"))
        Assert.Equal({1, 2}, n.GakiList)
        ' August lies wholly in the summer break.
        Assert.Equal({4, 5, 6, 7, 9, 10}, n.MonthDictionary(1))
        Assert.False(n.MonthDictionary.ContainsKey(3))
        ' A three-term teacher under two-term periods gets the two-term names.
        Assert.Equal("前期", n.SyuuanGaki(Tc, 1).NmGaki)
        Assert.Equal("", n.SyuuanGaki(Tc, 3).NmGaki)
        ' GetGaki with Tc takes a calendar month, and December falls only in the second term.
        Assert.Equal("後期", n.GetGaki(Tc, 12).Single().NmGaki)
    End Sub

    <Fact>
    Public Sub TermsAndMonths()
        Dim n As TCN = Load()
        Assert.Equal({1, 2, 3}, n.GakiList)
        ' MonthDictionary holds calendar months: term 1 covers April to July, term 2 August to
        ' December, and term 3 January to March.
        Assert.Equal({4, 5, 6, 7}, n.MonthDictionary(1))
        Assert.Equal({8, 9, 10, 11, 12}, n.MonthDictionary(2))
        Assert.Equal({1, 2, 3}, n.MonthDictionary(3))
        ' StartMonth and EndMonth count months from April as 1, so term 1 covers 1 to 4 and term 3
        ' covers 10 to 12.
        Assert.Equal(1, n.StartMonth(1))
        Assert.Equal(4, n.EndMonth(1))
        Assert.Equal(10, n.StartMonth(3))
        Assert.Equal(12, n.EndMonth(3))
        Assert.Equal("年　間", n.SyuuanGaki(Tc, 9).NmGaki)
        Assert.Equal("2学期", n.SyuuanGaki(Tc, 2).NmGaki)
        Dim aug = n.GetGaki(Tc, 8)
        Assert.Single(aug)
        Assert.Equal(2, aug(0).Gaki)
        ' July belongs only to term 1 and August only to term 2, so together they give terms 1 and
        ' 2.
        Assert.Equal({1, 2}, n.GetGaki(Tc, 7).Concat(n.GetGaki(Tc, 8)).Select(Function(g) g.Gaki).Distinct())
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() n.GetGaki(Tc, 13))

        ' The month table is cached until SetSyuketsuBoGakiMonthInfo rebuilds it.
        n.L_TC_PERIOD.FindData.Period1T = "20240831"
        Assert.Equal({4, 5, 6, 7}, n.MonthDictionary(1))
        n.SetSyuketsuBoGakiMonthInfo()
        ' After the rebuild, term 1 ends on 31 August, so August joins it.
        Assert.Equal({4, 5, 6, 7, 8}, n.MonthDictionary(1))

        ' The profile's own month ranges (unset: the defaults).
        Assert.False(Tc.SyuketsuMonthYuko(5))
        Assert.True(Tc.SyuketsuMonthYuko(6))
        ' With the profile unset, term 2 still reports months 5 to 9, counted from April, which
        ' are August to December.
        Assert.Equal(5, Tc.D_TC_INFO(2))
        Assert.Equal(9, Tc.D_TC_INFO.EndMonth(2))
        Tc.D_TC_INFO.F2 = 5
        Assert.True(Tc.SyuketsuMonthYuko(5))
    End Sub

    <Fact>
    Public Sub WithoutPeriodRowsTermsComeFromTheSystemList()
        Dim n As TCN = Load(False)
        Assert.Equal({1, 2, 3}, n.GakiList)
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() n.StartMonth(1))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() n.EndMonth(1))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() n.SyuuanGaki(Tc, 1))
    End Sub

    ''' <summary>
    ''' Builds one attendance row, where Month counts from April as 1, so 5 is August.
    ''' </summary>
    Private Shared Function Row(jido As String, gaki As Integer, month As Integer, day As Integer, jnichi As Integer, byouki As Integer) As ComClass.JD_SYUSSEKI_D
        Return New ComClass.JD_SYUSSEKI_D With {.JidoId = jido, .Gaki = gaki, .Month = month, .Day = day, .Jnichi = jnichi, .Byouki = byouki}
    End Function

    <Fact>
    Public Sub TermChangeRefilesTheAttendanceBook()
        T.Exec("INSERT INTO M_YOTEI (TeacherId, ClassId, Nendo, Nen, Date, Yotei, KyujitsuFlg) VALUES ('T1','',2024,0,'20240827','台風',1)")
        Dim n As TCN = Load()
        Dim pupils As New ComClass.LIST_JD_BASE
        pupils.LIST.Add(New ComClass.JD_BASE With {.JidoId = "S1", .ClassId = "C1"})
        ' S9 belongs to class C9, not C1, and so gets no rows.
        pupils.LIST.Add(New ComClass.JD_BASE With {.JidoId = "S9", .ClassId = "C9"})
        Dim d As New ComClass.LIST_JD_SYUSSEKI_D
        d.LIST.Add(Row("S1", 1, 5, 26, 1, 1))   ' 26 August, now in term 2
        d.LIST.Add(Row("S1", 1, 5, 1, 1, 0))    ' 1 August, in no term
        d.LIST.Add(Row("S1", 2, 5, 28, 1, 1))   ' already in its term
        ' Refiles the C1 rows whose date belongs to a term other than the one they are stored
        ' under.
        n.HanneiGakkiToSyussekiBo("C1", pupils, New ComClass.LIST_JD_INFO, d, New ComClass.LIST_JD_SYUSSEKI_M, New ComClass.LIST_JD_SYUSSEKI_S)

        ' A row filed under the wrong term is flagged deleted instead of being removed from the
        ' list.
        Assert.Equal(1, d.FindData("S1", 1, 5, 26).DelFlg)
        Assert.Equal(1, d.FindData("S1", 1, 5, 1).DelFlg)
        Assert.Empty(d.FindList("S1", 2, 5).Where(Function(x) x.Day < 26))
        Dim moved = d.FindData("S1", 2, 5, 26)
        ' The moved row keeps its counts and is flagged as updated.
        Assert.Equal({1, 1, 1, 0}, {moved.Byouki, moved.Jnichi, moved.UpdFlg, moved.DelFlg})
        ' A term-2 row is created for each day from the term's start on 26 August to the end of
        ' the month.
        Assert.Equal(6, d.FindList("S1", 2, 5).Count)                 ' 26 to 31 August
        Assert.Equal(1, d.FindData("S1", 2, 5, 28).Byouki)            ' left as it was
        Assert.Equal(0, d.FindData("S1", 2, 5, 27).Jnichi)            ' holiday
        Assert.Equal(0, d.FindData("S1", 2, 5, 31).Jnichi)            ' Saturday
        Assert.Equal(1, d.FindData("S1", 2, 5, 30).Jnichi)
        Assert.Empty(d.FindList("S9", -1, -1))
        Assert.Empty(d.FindList("", -1, 6))                           ' months with no rows are skipped

        ' The holiday added later zeroes that day's saved counts.
        Dim r27 = d.FindData("S1", 2, 5, 27)
        ' Gives the holiday saved counts and clears UpdFlg, so the changes made by the next call
        ' can be seen.
        r27.Jnichi = 1 : r27.Byouki = 1 : r27.UpdFlg = 0
        Dim r29 = d.FindData("S1", 2, 5, 29)
        r29.Jnichi = 0 : r29.UpdFlg = 0
        Dim r30 = d.FindData("S1", 2, 5, 30)
        r30.Jiko = 1 : r30.UpdFlg = 0
        ' Reapplies the schedule to the term-2 rows that already exist.
        n.HanneiGyoujiyoteiToSyussekiBo("C1", pupils, New ComClass.LIST_JD_INFO, d, New ComClass.LIST_JD_SYUSSEKI_M, New ComClass.LIST_JD_SYUSSEKI_S)
        Assert.Equal({0, 0, 1}, {r27.Jnichi, r27.Byouki, r27.UpdFlg})
        Assert.Equal({1, 1}, {r29.Jnichi, r29.UpdFlg})                ' school day reset
        Assert.Equal({1, 0}, {r30.Jiko, r30.UpdFlg})                  ' recorded day kept
    End Sub

    <Fact>
    Public Sub TermMonthsAreWrittenIntoTheProfile()
        Dim n As TCN = Load()
        ' Writes each term's month range, counted from April as 1, into the profile.
        n.HanneiGakkiToTcInfo(Tc)
        Dim i As TC_INFO = Tc.D_TC_INFO
        ' Term 1 (April to July) gives 1 to 4, term 2 (August to December) gives 5 to 9, and term
        ' 3 (January to March) gives 10 to 12.
        Assert.Equal({1, 4, 5, 9, 10, 12}, {i.F1, i.T1, i.F2, i.T2, i.F3, i.T3})
        Assert.True(Tc.SyuketsuMonthYuko(5))
    End Sub
End Class
