Imports ComTeacher
Imports Xunit
Imports G = ComShare.GL.clsGlobal

' Term dates and school weeks (M_PERIOD, M_PERIOD_WEEK, M_SYUUAN*), school days,
' the teacher's schedule (M_YOTEI) and the school-wide (ZENKO) schedule.
Public Class PeriodYoteiTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new class instance for each test, so every test gets its own TestDb. Dispose
    ''' below releases it when that test ends.
    ''' </summary>
    Private ReadOnly T As New TestDb

    ''' <summary>
    ''' xUnit calls this after each test because the class implements IDisposable.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    ''' <summary>The example: three terms of 2024.</summary>
    Private Shared Function ThreeTerms() As TC_PERIOD
        ' With Gakisei 1, all three periods are school terms: 1 Apr–19 Jul, 26 Aug–27 Dec and 7
        ' Jan–25 Mar. Every date here is a yyyyMMdd string.
        Return New TC_PERIOD With {.TeacherId = "T1", .Gakisei = 1,
            .Period1F = "20240401", .Period1T = "20240719", .Period2F = "20240826",
            .Period2T = "20241227", .Period3F = "20250107", .Period3T = "20250325"}
    End Function

    ''' <summary>
    ''' AddWeeks fills the in-memory week list from the terms, and updateM_PERIOD_WEEK writes that
    ''' list to M_PERIOD_WEEK. The same list object is returned, so a test can query exactly what
    ''' was saved.
    ''' </summary>
    Private Function SavedWeeks(p As TC_PERIOD) As LIST_TC_PERIOD_WEEK
        Dim weeks As New LIST_TC_PERIOD_WEEK(T.Db, "T1")
        p.AddWeeks(weeks, "T1")
        weeks.updateM_PERIOD_WEEK()
        Return weeks
    End Function

    Private Function Count(sql As String, ParamArray v() As Object) As Integer
        Return CInt(T.Scalar(sql, v))
    End Function

    ''' <summary>
    ''' Writes straight into M_YOTEI, bypassing LIST_TC_YOTEI, with an empty ClassId and Nendo 2024.
    ''' Nen 0 is the all-grades entry, and kyujitsu 1 marks the day off.
    ''' </summary>
    Private Sub AddYotei(id As String, ymd As String, nen As Integer, text As String, kyujitsu As Integer)
        T.Exec("INSERT INTO M_YOTEI (TeacherId, ClassId, Nendo, Nen, Date, Yotei, KyujitsuFlg) VALUES (@p0, '', 2024, @p1, @p2, @p3, @p4)", id, nen, ymd, text, kyujitsu)
    End Sub

    ''' <summary>
    ''' Seeds the M_SENSEI row for T1 with the given TeacherKbn and Gakisei 0. It then builds a TC
    ''' for T1 over the same database with an empty ComSys.SY.
    ''' </summary>
    Private Function NewTc(kbn As Integer) As TC
        T.Exec("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei) VALUES ('T1', '山田', @p0, 0)", kbn)
        Return New TC(T.Db, New ComSys.SY, "T1")
    End Function

    <Fact>
    Public Sub SaveTermsThenBuildWeeksAndTrimPlans()
        ' A 2023 row for the same teacher shows that saving the 2024 terms leaves other school
        ' years untouched.
        T.Exec("INSERT INTO M_PERIOD (TeacherId, Nendo, Gakisei) VALUES ('T1', 2023, 0)")
        Dim periods As New LIST_TC_PERIOD(T.Db, "T1")
        periods.SetData(ThreeTerms())
        ' updateM_PERIOD is handed the row that FindData returns after SetData. The counts below
        ' show it adds a 2024 row rather than replacing the 2023 one.
        periods.updateM_PERIOD(periods.FindData())
        Assert.Equal(1, Count("SELECT COUNT(*) FROM M_PERIOD WHERE TeacherId = 'T1' AND Nendo = 2024"))
        Assert.Equal(2, Count("SELECT COUNT(*) FROM M_PERIOD"))               ' the 2023 row stays
        Dim p As TC_PERIOD = periods.FindData()
        Assert.Equal("20240826", p.Period2F)

        Dim weeks As LIST_TC_PERIOD_WEEK = SavedWeeks(p)
        ' 46 weeks = 16 in term 1 (Mondays 1 Apr–15 Jul) + 18 in term 2 (Mondays 26 Aug–23 Dec) +
        ' 12 in term 3 (Mondays 6 Jan–24 Mar).
        Assert.Equal(46, Count("SELECT COUNT(*) FROM M_PERIOD_WEEK WHERE TeacherId = 'T1' AND Nendo = 2024"))
        Assert.Equal("20240401", weeks.FindData(1, 1).Monday)
        ' Term 2's first week is 17, straight after term 1's 16. The summer gap takes no week
        ' numbers.
        Assert.Equal(17, weeks.FindList(2)(0).Week)            ' numbers go on across terms
        ' Week 35 begins on Monday 6 January, but term 3 opens on the 7th. Monday keeps the
        ' calendar Monday while WeekF is clipped to the term.
        Assert.Equal("20250106", weeks.FindData(3, 35).Monday)
        Assert.Equal("20250107", weeks.FindData(3, 35).WeekF)  ' clipped to the term

        ' 5 Aug lies in the summer gap, 10 May inside term 1, and 19 Jul is term 1's last day.
        T.Exec("INSERT INTO M_SYUUAN (TeacherId, Nendo, Date) VALUES ('T1', 2024, '20240805'), ('T1', 2024, '20240510'), ('T1', 2024, '20240719')")
        ' The 5 Aug week falls wholly in the gap, while the 15 Jul week is term 1's last.
        T.Exec("INSERT INTO M_SYUUAN_SAVE (TeacherId, Nendo, Monday) VALUES ('T1', 2024, '20240805'), ('T1', 2024, '20240715')")
        ' 31 Mar 2025 comes after term 3 ends on 25 Mar.
        T.Exec("INSERT INTO M_SYUUAN_KOMA_JIDO (TeacherId, Nendo, Monday) VALUES ('T1', 2024, '20250331')")
        ' DeleteSYUUAN removes rows from these three tables whose Date or Monday lies outside the
        ' terms and keeps those inside, as the asserts below show.
        p.DeleteSYUUAN(T.Db, "T1")
        ' The ordered subquery fixes group_concat's order, so the string comparison is stable.
        Assert.Equal("20240510,20240719", T.Scalar("SELECT group_concat(Date) FROM (SELECT Date FROM M_SYUUAN ORDER BY Date)"))
        Assert.Equal("20240715", T.Scalar("SELECT group_concat(Monday) FROM M_SYUUAN_SAVE"))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM M_SYUUAN_KOMA_JIDO"))
    End Sub

    <Fact>
    Public Sub ShorterTermDropsItsStaleWeekRows()
        Dim p As TC_PERIOD = ThreeTerms()
        Dim weeks As LIST_TC_PERIOD_WEEK = SavedWeeks(p)
        ' Cutting term 3 to Friday 28 Feb leaves 8 of its weeks, so the total is 16 + 18 + 8 = 42.
        p.Period3T = "20250228"
        ' Rebuilding into the same list and saving drops weeks 43–46 from M_PERIOD_WEEK and from
        ' the list itself.
        p.AddWeeks(weeks, "T1")
        weeks.updateM_PERIOD_WEEK()
        Assert.Equal(42, Count("SELECT COUNT(*) FROM M_PERIOD_WEEK"))
        Assert.Equal(42, weeks.LIST.Count)
        ' Week 42 starts on Monday 24 Feb. Its WeekT stops at the term's last day instead of
        ' running on to Sunday.
        Assert.Equal("20250228", weeks.FindData(3, 42).WeekT)
    End Sub

    <Fact>
    Public Sub TwoTermsSkipWeeksInsideABreakAndTrimTheEdge()
        ' Gakisei 0: Period3 is a break from Wednesday 24 July to Sunday 25 August.
        Dim p As New TC_PERIOD With {.TeacherId = "T1", .Gakisei = 0,
            .Period1F = "20240401", .Period1T = "20240930", .Period2F = "20241001", .Period2T = "20250325",
            .Period3F = "20240724", .Period3T = "20240825", .Period4F = "20241228", .Period4T = "20250105"}
        ' Week 17 starts Monday 22 Jul, but the break beginning Wednesday 24 Jul ends it on
        ' Tuesday the 23rd. The Mondays 29 Jul and 5, 12 and 19 Aug all fall inside the break and
        ' are skipped, so week 18 is 26 Aug.
        Dim weeks As LIST_TC_PERIOD_WEEK = SavedWeeks(p)
        Assert.Equal("20240722", weeks.FindData(1, 17).Monday)
        Assert.Equal("20240723", weeks.FindData(1, 17).WeekT)   ' cut before the break
        Assert.Equal("20240826", weeks.FindData(1, 18).Monday)  ' 4 break weeks skipped, no gap
        ' A date inside a break counts as outside the terms, just like a date between terms.
        Assert.True(weeks.Is期間外("20240805"))

        ' 24 Jul is the break's first day and 26 Aug the first school day after it, so only 26 Aug
        ' survives DeleteSYUUAN.
        T.Exec("INSERT INTO M_SYUUAN (TeacherId, Nendo, Date) VALUES ('T1', 2024, '20240724'), ('T1', 2024, '20240826')")
        p.DeleteSYUUAN(T.Db, "T1")
        Assert.Equal("20240826", T.Scalar("SELECT group_concat(Date) FROM M_SYUUAN"))
    End Sub

    <Fact>
    Public Sub CopyFromZenkoTakesTheSchoolTermsAsTheTeachers()
        ' The ZENKO row carries the school-wide terms with ZenkoFlg 0.
        T.Exec("INSERT INTO M_PERIOD (TeacherId, Nendo, Gakisei, Period1F, Period1T, Period2F, Period2T, Period3F, Period3T, JidoSyuuan, ZenkoFlg, KanryoFlg) VALUES ('ZENKO', 2024, 1, '20240401', '20240719', '20240826', '20241227', '20250107', '20250325', 0, 0, 0)")
        T.Exec("INSERT INTO M_PERIOD_WEEK VALUES ('ZENKO', 2024, 1, 1, '20240401', '20240407', '20240401', '20240407')")
        ' CopyFromZenko fills the two list fields, so they are first set to empty lists for T1.
        Dim tcn As New TCN()
        tcn._L_TC_PERIOD = New LIST_TC_PERIOD(T.Db, "T1")
        tcn._L_TC_PERIOD_WEEK = New LIST_TC_PERIOD_WEEK(T.Db, "T1")
        tcn.CopyFromZenko(T.Db)

        ' The copied term row takes T1 as its teacher and gets ZenkoFlg 1, even though the ZENKO
        ' source had 0.
        Dim p As TC_PERIOD = tcn.L_TC_PERIOD.LIST(0)
        Assert.Equal("T1", p.TeacherId)
        Assert.Equal(1, p.ZenkoFlg)
        ' CopyFromZenko does not write to the database. These two update calls store the copied
        ' term row and its week.
        tcn.L_TC_PERIOD.updateM_PERIOD(p)
        tcn.L_TC_PERIOD_WEEK.updateM_PERIOD_WEEK()
        Assert.Equal(1, Count("SELECT COUNT(*) FROM M_PERIOD WHERE TeacherId = 'T1' AND ZenkoFlg = 1 AND Period3T = '20250325'"))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM M_PERIOD_WEEK WHERE TeacherId = 'T1' AND Monday = '20240401'"))
    End Sub

    <Fact>
    Public Sub FindWeeksAndCountSchoolDays()
        Dim weeks As LIST_TC_PERIOD_WEEK = SavedWeeks(ThreeTerms())
        ' 15 May 2024 is a Wednesday, so its week starts on Monday 13 May.
        Assert.Equal("20240513", weeks.FindWeek(#5/15/2024#).Monday)
        ' BeforeWeek(n) gives the week numbered n − 1.
        Assert.Equal(4, weeks.BeforeWeek(5).Week)
        ' 1 Aug falls between term 1 (to 19 Jul) and term 2 (from 26 Aug). A term's last day still
        ' counts as inside.
        Assert.True(weeks.Is期間外("20240801"))
        Assert.False(weeks.Is期間外("20240719"))
        ' ToString shows the week number and that week's Monday-to-Sunday span.
        Assert.Equal("(第 1週)  4月 1日～ 4月 7日", weeks.FindData(1, 1).ToString)
        ' Looking up 6 Jan in term 3 gives week 35, whose FromDate is the clipped 7 Jan as a Date.
        Assert.Equal(#1/7/2025#, weeks.FindWeek(3, "20250106").FromDate)

        Dim yotei As New LIST_TC_YOTEI(T.Db, "T1")
        ' With no schedule rows, only the weekday decides. May 2024 has 3 weekdays (1–3) plus 4
        ' full weeks (6–31), giving 3 + 20 = 23.
        Assert.Equal(23, ThreeTerms().日数取得(1, "202405", yotei))
        ' 2024 is a leap year, so "202402" has 29 days.
        Assert.Equal(29, TC_PERIOD.GetDaysInMonth("202402"))
        Assert.Equal(#3/25/2025#, TC_PERIOD.YYYYMMDDToDate("20250325"))
    End Sub

    <Fact>
    Public Sub DatesOutsideTheWeeksFallToTheNextOrLastWeek()
        Dim weeks As LIST_TC_PERIOD_WEEK = SavedWeeks(ThreeTerms())
        ' 1 Aug falls in the summer gap, so the next week, 17 (starting 26 Aug), is returned.
        Assert.Equal(17, weeks.FindWeek(#8/1/2024#).Week)          ' summer gap: next week
        Assert.Equal(1, weeks.FindWeek(#3/1/2024#).Week)           ' before the year: first week
        Assert.Equal(46, weeks.FindWeek(#4/10/2025#).Week)         ' after the year: last week
        ' "20240401" belongs to term 1, so searching term 2 falls back to week 1, not to term 2's
        ' first week, 17.
        Assert.Equal(1, weeks.FindWeek(2, "20240401").Week)        ' wrong term: first week
        ' With no earlier week, BeforeWeek(1) returns week 1 itself. An unknown number returns
        ' Nothing.
        Assert.Equal(1, weeks.BeforeWeek(1).Week)
        Assert.Null(weeks.BeforeWeek(99))
        ' A miss returns a blank row with Week −1 rather than Nothing.
        Assert.Equal(-1, weeks.FindData(1, 99).Week)               ' a miss is a blank row
        Assert.Equal(16, weeks.FindList(1).Count)
        ' The range 10 Apr–10 Apr touches only the week of Monday 8 Apr, which is week 2.
        Assert.Equal(2, weeks.FindList(1, "20240410", "20240410").Single.Week)
    End Sub

    <Fact>
    Public Sub EmptyWeeksAndBadDates()
        Dim weeks As New LIST_TC_PERIOD_WEEK(T.Db, "T1")
        ' An empty week list puts every date outside the terms. FindWeek throws instead of falling
        ' back to a first or last week.
        Assert.True(weeks.Is期間外("20240510"))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() weeks.FindWeek(#5/10/2024#))
        ' The failure message carries the rejected input in brackets.
        Dim ex = Assert.Throws(Of ArgumentException)(Function() TC_PERIOD.YYYYMMDDToDate(""))
        Assert.Equal("日付変換に失敗 []", ex.Message)
        ' Gakisei 1 with no term dates makes 日数取得 throw ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() (New TC_PERIOD With {.Gakisei = 1}).日数取得(1, "202405", New LIST_TC_YOTEI(T.Db)))
    End Sub

    <Fact>
    Public Sub SchoolDaysFollowTheScheduleAndTheBreaks()
        ' 10 May 2024 is a Friday marked as a day off, and 18 May is a Saturday marked as a school
        ' day.
        AddYotei("T1", "20240510", 0, "開校記念日", 1)   ' a Friday off
        AddYotei("T1", "20240518", 0, "授業参観", 0)     ' a Saturday school day
        Dim yotei As New LIST_TC_YOTEI(T.Db, "T1")
        ' The Friday off (−1) and the Saturday school day (+1) cancel out, leaving 23.
        Assert.Equal(23, ThreeTerms().日数取得(1, "202405", yotei))
        ' Term 1 ends on 19 Jul and term 2 starts on 26 Aug, so either month falls outside its
        ' term and counts 0.
        Assert.Equal(0, ThreeTerms().日数取得(1, "202408", yotei))     ' after the term
        Assert.Equal(0, ThreeTerms().日数取得(2, "202405", yotei))     ' before the term

        ' Gakisei 0 leaves out the days of Period3 and Period4.
        Dim two As New TC_PERIOD With {.Gakisei = 0, .Period1F = "20240401", .Period1T = "20240930",
            .Period3F = "20240513", .Period3T = "20240517", .Period4F = "20240520", .Period4T = "20240520"}
        ' Starting from 23: −1 for 10 May, +1 for 18 May, −5 for the break of 13–17 May and −1 for
        ' Monday 20 May gives 17.
        Assert.Equal(17, two.日数取得(1, "202405", yotei))
    End Sub

    <Fact>
    Public Sub TheTermsLastDayIsCounted()
        Dim p As TC_PERIOD = ThreeTerms()
        p.Period1F = "20240408"
        ' Term 1 ends Friday 19 Jul. July's weekdays 1–5, 8–12 and 15–19 give 15, so the term's
        ' last day is included.
        Assert.Equal(15, p.日数取得(1, "202407", New LIST_TC_YOTEI(T.Db, "T1")))   ' 1–19 July
    End Sub

    <Fact>
    Public Sub KeepTheTeachersSchedule()
        Dim y As New LIST_TC_YOTEI(T.Db, "T1")
        y.SetData(New TC_YOTEI With {.TeacherId = "T1", .datDate = "20240510", .Yotei = "遠足", .KyujitsuFlg = 0})
        y.updateM_YOTEI()
        ' The entry is stored under Nendo 2024.
        Assert.Equal(1, Count("SELECT COUNT(*) FROM M_YOTEI WHERE TeacherId = 'T1' AND Date = '20240510' AND Nendo = 2024"))

        y.Reload(T.Db, "T1")
        Assert.Equal("遠足", y.FindData("20240510").Yotei)
        ' LasyDay returns the latest entry's date as a Date.
        Assert.Equal(#5/10/2024#, y.LasyDay())
        ' SetDeleteFlag(5) marks the 10 May entry. The next update deletes it from M_YOTEI and
        ' from LIST.
        y.SetDeleteFlag(5)
        y.updateM_YOTEI()
        Assert.Equal(0, Count("SELECT COUNT(*) FROM M_YOTEI"))
        Assert.Empty(y.LIST)
    End Sub

    <Fact>
    Public Sub EntriesThatOnlyRepeatTheCalendarAreNotStored()
        Dim y As New LIST_TC_YOTEI(T.Db, "T1")
        ' 13 May is a Monday. A school day with no text adds nothing to the calendar, so it is not
        ' stored.
        y.SetData(New TC_YOTEI With {.TeacherId = "T1", .datDate = "20240513", .KyujitsuFlg = 0})   ' Monday, no text
        ' A Saturday is off by default, so marking it a school day is stored.
        y.SetData(New TC_YOTEI With {.TeacherId = "T1", .datDate = "20240518", .KyujitsuFlg = 0})   ' Saturday at school
        y.updateM_YOTEI()
        Assert.Equal("20240518", T.Scalar("SELECT group_concat(Date) FROM M_YOTEI"))
        Assert.Single(y.LIST)

        ' A second SetData for the same date replaces that entry: the text changes and the row
        ' count stays at 1.
        y.SetData(New TC_YOTEI With {.TeacherId = "T1", .datDate = "20240518", .Yotei = "参観", .KyujitsuFlg = 0})
        y.updateM_YOTEI()
        Assert.Equal("参観", T.Scalar("SELECT Yotei FROM M_YOTEI WHERE Date = '20240518'"))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM M_YOTEI"))

        ' A miss returns a blank entry with an empty TeacherId. IsHoliday then follows the
        ' weekday: Monday 3 Jun is a school day and Saturday 1 Jun is not.
        Dim miss As TC_YOTEI = y.FindData("20240603")
        Assert.Equal("", miss.TeacherId)
        Assert.False(miss.IsHoliday())
        Assert.True(y.FindData("20240601").IsHoliday())         ' a miss has no teacher: the weekday decides
    End Sub

    <Fact>
    Public Sub EmptyZenkoListIsSeededWithTheDefaultHolidays()
        ' The ZENKO list takes default holidays from the global ComDB.DBGlobal.G_SY. It is swapped
        ' for an SY holding one holiday, and Finally restores the old one however the constructor
        ' ends.
        Dim sy As New ComSys.SY
        sy.L_SY_DEFAULT_SAIJITSU.LIST.Add(New ComSys.SY_DEFAULT_SAIJITSU With {.SaijitsuDate = #5/3/2024#, .Yotei = "憲法記念日"})
        Dim old As ComSys.SY = ComDB.DBGlobal.G_SY
        ComDB.DBGlobal.G_SY = sy
        Dim y As LIST_TC_YOTEI
        Try
            y = New LIST_TC_YOTEI(T.Db, "ZENKO")
        Finally
            ComDB.DBGlobal.G_SY = old
        End Try
        ' There are two rows: the seeded holiday and a "00000000" row whose KyujitsuFlg 0 is the
        ' open flag. The counts below show both are also written to M_YOTEI.
        Assert.Equal(2, y.LIST.Count)
        Assert.Equal("憲法記念日", y.FindData("20240503").Yotei)
        Assert.True(y.FindData("20240503").IsHoliday())
        Assert.False(y.GetZenkoOpenFlag())
        Assert.Equal(1, Count("SELECT COUNT(*) FROM M_YOTEI WHERE TeacherId = 'ZENKO' AND Date = '20240503' AND KyujitsuFlg = 1"))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM M_YOTEI WHERE TeacherId = 'ZENKO' AND Date = '00000000' AND KyujitsuFlg = 0"))
    End Sub

    <Fact>
    Public Sub InstructorReadsOnlyItsClassRows()
        ' Two rows for T1 are tied to different classes, C1 and C2.
        T.Exec("INSERT INTO M_YOTEI (TeacherId, ClassId, Nendo, Nen, Date, Yotei, KyujitsuFlg) VALUES ('T1', 'C1', 2024, 0, '20240510', 'A', 0), ('T1', 'C2', 2024, 0, '20240511', 'B', 0)")
        ' With TeacherKbn 4, only the C1 row is loaded, and a new entry is saved under C1 as well.
        G.G_TeacherKbn = 4
        Dim y As New LIST_TC_YOTEI(T.Db, "T1")
        Assert.Equal("20240510", y.LIST.Single.datDate)
        y.SetData(New TC_YOTEI With {.TeacherId = "T1", .datDate = "20240512", .Yotei = "C", .KyujitsuFlg = 1})
        y.updateM_YOTEI()
        Assert.Equal("C1", T.Scalar("SELECT ClassId FROM M_YOTEI WHERE Date = '20240512'"))
    End Sub

    <Fact>
    Public Sub MergeTheSchoolScheduleAndPublishIt()
        AddYotei("ZENKO", "20240510", 0, "避難訓練", 0)
        AddYotei("ZENKO", "20240510", 2, "遠足", 0)
        AddYotei("ZENKO", "20240513", 0, "振替休日", 1)
        Dim y As New LIST_TC_YOTEI(T.Db, "ZENKO")
        ' FIndZenko gathers one date's ZENKO entries into per-grade slots.
        Dim day As LIST_TC_ZENKO_YOTEI = y.FIndZenko(#5/10/2024#)
        ' 連結 joins the texts with commas and prefixes a grade entry with [n年]. GetYoteiString
        ' gives the same result from a plain list.
        Assert.Equal("避難訓練,[2年]遠足", day.連結().Yotei)
        Assert.Equal("避難訓練,[2年]遠足", TC_YOTEI.GetYoteiString(#5/10/2024#, y.FindList("20240510")).Yotei)
        ' Passing a grade drops the prefix. Passing a list keeps only entries of those grades,
        ' prefixed, and leaves out the Nen 0 entry.
        Assert.Equal("避難訓練,遠足", day.連結(2).Yotei)
        Assert.Equal("[2年]遠足", day.連結(New List(Of Integer) From {2, 3}).Yotei)
        ' Grade 3 has no entry of its own, so the all-grades entry counts for it.
        Assert.True(day.HaveYotei(3))
        Assert.False(day.IsHoliday(3))
        ' The all-grades holiday on 13 May also holds for grade 3.
        Assert.True(y.FIndZenko(#5/13/2024#).IsHoliday(3))       ' the all-grades entry's holiday

        ' The open flag is the KyujitsuFlg of the ZENKO "00000000" row. SetZenkoOpenFlag only
        ' changes that row and inserts none when it is absent.
        Assert.False(LIST_TC_YOTEI.GetZenkoOpenFlag(T.Db))
        y.SetZenkoOpenFlag(T.Db, True)                           ' no "00000000" row: nothing
        Assert.Equal(0, Count("SELECT COUNT(*) FROM M_YOTEI WHERE Date = '00000000'"))
        AddYotei("ZENKO", "00000000", 0, "", 1)
        Assert.True(LIST_TC_YOTEI.GetZenkoOpenFlag(T.Db))
        ' After Reload, the instance also sees the row added directly to the table.
        y.Reload(T.Db, "ZENKO")
        Assert.True(y.GetZenkoOpenFlag())
        y.SetZenkoOpenFlag(T.Db, False)
        Assert.Equal(0, Count("SELECT KyujitsuFlg FROM M_YOTEI WHERE Date = '00000000'"))
        Assert.False(LIST_TC_YOTEI.GetZenkoOpenFlag(T.Db))
    End Sub

    <Fact>
    Public Sub DayEditedThroughTheZenkoSlotsIsSaved()
        AddYotei("ZENKO", "20240510", 0, "避難訓練", 0)
        Dim y As New LIST_TC_YOTEI(T.Db, "ZENKO")
        ' 11 May is a Saturday with no rows: there is no text, and the weekday makes it a day off.
        Dim day As LIST_TC_ZENKO_YOTEI = y.FIndZenko(#5/11/2024#)
        Assert.False(day.HaveYotei())
        Assert.True(day.IsHoliday(1))                           ' Saturday without rows
        ' Slot 4 is grade 4. Update saves it as a ZENKO row with Nen 4 for that date.
        day(4) = New TC_YOTEI With {.Yotei = "運動会", .KyujitsuFlg = 0}
        day.Update(T.Db)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM M_YOTEI WHERE TeacherId = 'ZENKO' AND Nen = 4 AND Date = '20240511' AND Yotei = '運動会'"))
        ' With no Nen 0 entry, the merged text is just the prefixed grade entry, and the Saturday
        ' gives KyujitsuFlg 1.
        Dim merged As TC_YOTEI = TC_YOTEI.GetYoteiString(#5/11/2024#, New List(Of TC_YOTEI) From {day(4)})
        Assert.Equal("[4年]運動会", merged.Yotei)
        Assert.Equal(1, merged.KyujitsuFlg)                     ' no Nen 0 entry: the weekday decides
    End Sub

    <Fact>
    Public Sub FromZenkoShowsTheRowsTheTeacherMaySee()
        AddYotei("ZENKO", "20240510", 0, "避難訓練", 0)
        AddYotei("ZENKO", "20240510", 3, "遠足", 1)
        AddYotei("ZENKO", "20240510", 5, "林間", 0)
        AddYotei("ZENKO", "20240610", 5, "水泳", 0)
        ' T1 is listed for grade 5, the grade whose entry it sees below.
        T.Exec("INSERT INTO M_SENKA_TANTO (TeacherId, Nendo, Nen, SubjectCd) VALUES ('T1', 2024, 5, 3)")
        Dim tc As TC = NewTc(2)
        Dim y As New LIST_TC_YOTEI(T.Db, "ZENKO")
        ' The argument 5 yields only the 10 May day, not 10 Jun. TeacherKbn 2 sees the all-grades
        ' entry and grade 5's prefixed entry, but not grade 3's holiday.
        Dim day As TC_YOTEI = y.FromZenko(tc, 5).Single
        Assert.Equal("避難訓練,[5年]林間", day.Yotei)
        Assert.Equal(0, day.KyujitsuFlg)

        G.G_TeacherKbn = 4                                      ' an instructor of grade 3
        ' With TeacherKbn 4, the grade-3 entry appears unprefixed, and its KyujitsuFlg 1 sets the
        ' day. June has only a grade-5 row, so the argument 6 gives nothing.
        day = y.FromZenko(tc, 5).Single
        Assert.Equal("避難訓練,遠足", day.Yotei)
        Assert.Equal(1, day.KyujitsuFlg)                        ' its own grade's flag wins
        Assert.Empty(y.FromZenko(tc, 6))
    End Sub
End Class
