' Holds one teacher's term calendar for a school year as yyyyMMdd strings, and uses it to count a
' month's school days within a term, to build the list of teaching weeks, and to delete
' weekly-plan rows outside the terms. When Gakisei is 1, AddWeeks and DeleteSYUUAN treat Period1
' to Period3 as three terms. For any other value they treat Period1 and Period2 as terms and
' Period3 and Period4 as ranges cut out of them; 日数取得 cuts those ranges only when Gakisei is
' exactly 0. 日数取得 reads per-day flags from a LIST_TC_YOTEI, AddWeeks fills a LIST_TC_PERIOD_WEEK,
' and DeleteSYUUAN sends DELETE statements through a clsDB. Week building and row deletion key on
' the global G_Nendo rather than this object's Nendo, and every method parses the Period strings
' it uses, so those must hold valid dates first.
Option Explicit On
Imports System.Globalization
Imports ComLib
Imports ComLib.DB
Imports ComShare.GL

Public Class TC_PERIOD
    Public Sub New()

    End Sub
    Property TeacherId As String = String.Empty
    Property Nendo As Integer = -1
    ''' <summary>
    ''' Only the values 1 and 0 change behaviour. 1 selects the three-term paths in AddWeeks and
    ''' DeleteSYUUAN, and 0 turns on range exclusion in 日数取得. The default -1 therefore takes the
    ''' two-term paths there and skips exclusion in 日数取得.
    ''' </summary>
    Property Gakisei As Integer = -1
    ''' <summary>
    ''' Each PeriodNF/PeriodNT pair is an inclusive start and end date in yyyyMMdd form. The methods
    ''' below parse these strings each time they run and keep no parsed copy.
    ''' </summary>
    Property Period1F As String = String.Empty
    Property Period1T As String = String.Empty
    Property Period2F As String = String.Empty
    Property Period2T As String = String.Empty
    Property Period3F As String = String.Empty
    Property Period3T As String = String.Empty
    Property Period4F As String = String.Empty
    Property Period4T As String = String.Empty
    Property JidoSyuuan As Integer = 0
    Property ZenkoFlg As Integer = 0
    Property KanryoFlg As Integer = 0


    ''' <summary>
    ''' Counts the days of month strYM (yyyyMM) that fall inside term intGaki and are not marked as
    ''' holidays. intGaki 1 to 3 picks the matching Period pair as the bounds. Any other value
    ''' leaves F and T at Now, time of day included.
    ''' </summary>
    Public Function 日数取得(ByVal intGaki As Integer, ByVal strYM As String, ByVal L_TC_YOTEI As LIST_TC_YOTEI) As Integer
        Dim F As Date = Now
        Dim T As Date = Now
        Select Case intGaki
            Case 1
                F = YYYYMMDDToDate(Period1F)
                T = YYYYMMDDToDate(Period1T)
            Case 2
                F = YYYYMMDDToDate(Period2F)
                T = YYYYMMDDToDate(Period2T)
            Case 3
                F = YYYYMMDDToDate(Period3F)
                T = YYYYMMDDToDate(Period3T)
        End Select

        ' The month's last day is built by appending its length to strYM; e.g. 202402 with 29 days
        ' gives 20240229.
        Dim Fymd As Date = YYYYMMDDToDate(strYM & "01")
        Dim Tymd As Date = YYYYMMDDToDate(strYM & CStr(GetDaysInMonth(strYM)))

        ' A month starting after the term end has no overlap. A month ending before the term start
        ' needs no early exit: the clamped Fymd then lies past Tymd, so the loop counts nothing.
        If Fymd > T Then
            Return 0
        End If

        ' Clamps the month to the term. E.g. term 20240408-20240920 with strYM 202404 leaves
        ' 20240408-20240430, which is 23 days to examine.
        If Fymd < F Then
            Fymd = F
        End If

        If Tymd > T Then
            Tymd = T
        End If

        Dim intdays As Integer = 0
        ' Walks inclusively from the clamped start to the clamped end. Every path through the body
        ' advances Fymd by one day, so the walk always reaches Tymd.
        Do While Fymd <= Tymd
            Dim strYMD As String = Fymd.ToString("yyyyMMdd")
            ' Each day is looked up by its yyyyMMdd key, but the result is only read after the
            ' exclusion checks below.
            Dim D_TC_YOTEI As TC_YOTEI = L_TC_YOTEI.FindData(strYMD)

            ' With Gakisei 0, days inside the Period3 or Period4 range (inclusive at both ends)
            ' are passed over uncounted. Both strings are parsed again for every day, so they must
            ' be valid dates even when the month never meets those ranges.
            If Gakisei = 0 Then
                If (Fymd >= YYYYMMDDToDate(Period3F) AndAlso Fymd <= YYYYMMDDToDate(Period3T)) = True Then
                    Fymd = Fymd.AddDays(1)
                    Continue Do
                End If
                If (Fymd >= YYYYMMDDToDate(Period4F) AndAlso Fymd <= YYYYMMDDToDate(Period4T)) = True Then
                    Fymd = Fymd.AddDays(1)
                    Continue Do
                End If
            End If

            ' KyujitsuFlg 1 never counts, and 0 always counts, weekends included. Any other value
            ' counts the day only from Monday to Friday.
            If D_TC_YOTEI.KyujitsuFlg <> 1 Then
                If D_TC_YOTEI.KyujitsuFlg = 0 Then
                    intdays += 1
                Else
                    If (Fymd.DayOfWeek <> DayOfWeek.Saturday AndAlso Fymd.DayOfWeek <> DayOfWeek.Sunday) = True Then
                        intdays += 1
                    End If
                End If
            End If

            Fymd = Fymd.AddDays(1)
        Loop


        Return intdays
    End Function

    ''' <summary>
    ''' Accepts only an exact yyyyMMdd string, parsed with the invariant culture. Anything else,
    ''' such as 2024-04-01 or 20240431, throws an ArgumentException that carries the input instead
    ''' of returning a default date.
    ''' </summary>
    Public Shared Function YYYYMMDDToDate(ByVal strValue As String) As Date
        Dim ret As Date
        If Date.TryParseExact(strValue, "yyyyMMdd", DateTimeFormatInfo.InvariantInfo, DateTimeStyles.None, ret) = True Then
            Return ret
        End If
        Throw New ArgumentException("日付変換に失敗 [" & strValue & "]")
    End Function

    ''' <summary>
    ''' Takes the year from the first four characters and the month from the next two, so strYM
    ''' needs at least six leading digits. E.g. 202402 gives 29 and 202302 gives 28.
    ''' </summary>
    Public Shared Function GetDaysInMonth(ByVal strYM As String) As Integer
        Dim intYear As Integer = CInt(strYM.Substring(0, 4))
        Dim intMonth As Integer = CInt(strYM.Substring(4, 2))
        Return DateTime.DaysInMonth(intYear, intMonth)
    End Function
    ''' <summary>
    ''' Rebuilds the week list for strTeacherId. Every existing entry is flagged by SetDeleteFlagAll
    ''' before either builder adds weeks through SetData. Gakisei 1 builds three-term weeks; every
    ''' other value, the default -1 included, builds two-term weeks with the Period3/4 ranges cut
    ''' out.
    ''' </summary>
    Public Sub AddWeeks(ByVal L_TC_PERIOD_WEEK As LIST_TC_PERIOD_WEEK, ByVal strTeacherId As String)
        L_TC_PERIOD_WEEK.SetDeleteFlagAll()
        If Gakisei = 1 Then
            AddWeeks3Gaki(L_TC_PERIOD_WEEK, strTeacherId)
        Else
            AddWeeks2Gaki(L_TC_PERIOD_WEEK, strTeacherId)
        End If
    End Sub

    ''' <summary>
    ''' Emits one TC_PERIOD_WEEK per calendar week that overlaps each of the three terms. It starts
    ''' from the Monday that GetMonday returns for the term start, then steps seven days while that
    ''' Monday is on or before the term end.
    ''' </summary>
    Public Sub AddWeeks3Gaki(ByVal L_TC_PERIOD_WEEK As LIST_TC_PERIOD_WEEK, ByVal strTeacherId As String)
        Dim GakiF() As Date = {
            ComShare.clsUtil.StringToDate(Period1F, "yyyyMMdd"),
            ComShare.clsUtil.StringToDate(Period2F, "yyyyMMdd"),
            ComShare.clsUtil.StringToDate(Period3F, "yyyyMMdd")}

        Dim GakiT() As Date = {
            ComShare.clsUtil.StringToDate(Period1T, "yyyyMMdd"),
            ComShare.clsUtil.StringToDate(Period2T, "yyyyMMdd"),
            ComShare.clsUtil.StringToDate(Period3T, "yyyyMMdd")}

        ' Week numbers run on across all terms instead of restarting, so term 2's first week
        ' follows term 1's last. A week that straddles two terms is emitted once per term, with a
        ' different number each time.
        Dim intWeek As Integer = 1

        Dim Ymd As Date
        For intGakiIdx As Integer = 0 To 2
            Ymd = ComShare.clsUtil.GetMonday(GakiF(intGakiIdx))

            Do While Ymd <= GakiT(intGakiIdx)
                Dim D_TC_PERIOD_WEEK As TC_PERIOD_WEEK
                Dim SunDay As Date = Ymd.AddDays(6)

                D_TC_PERIOD_WEEK = New TC_PERIOD_WEEK
                D_TC_PERIOD_WEEK.TeacherId = strTeacherId
                ' Nendo comes from the global G_Nendo, not from this object's Nendo property.
                D_TC_PERIOD_WEEK.Nendo = G_Nendo
                D_TC_PERIOD_WEEK.Gaki = intGakiIdx + 1
                D_TC_PERIOD_WEEK.Week = intWeek
                ' WeekF/WeekT clip the week to the term, while Monday/Sunday keep the full week.
                ' E.g. term 20240410-20240920 gives a first week of 20240410-20240414 (Monday
                ' 20240408). Its last week is 20240916-20240920 (Sunday 20240922).
                If Ymd < GakiF(intGakiIdx) Then
                    D_TC_PERIOD_WEEK.WeekF = GakiF(intGakiIdx).ToString("yyyyMMdd")
                Else
                    D_TC_PERIOD_WEEK.WeekF = Ymd.ToString("yyyyMMdd")
                End If
                If SunDay > GakiT(intGakiIdx) Then
                    D_TC_PERIOD_WEEK.WeekT = GakiT(intGakiIdx).ToString("yyyyMMdd")
                Else
                    D_TC_PERIOD_WEEK.WeekT = SunDay.ToString("yyyyMMdd")
                End If

                D_TC_PERIOD_WEEK.Monday = Ymd.ToString("yyyyMMdd")
                D_TC_PERIOD_WEEK.Sunday = Ymd.AddDays(6).ToString("yyyyMMdd")
                L_TC_PERIOD_WEEK.SetData(D_TC_PERIOD_WEEK)

                intWeek += 1
                Ymd = Ymd.AddDays(7)
            Loop
        Next
    End Sub
    ''' <summary>
    ''' Builds weeks for terms 1 and 2 only, with the same Monday stepping and term clipping as
    ''' AddWeeks3Gaki. It then drops or trims the parts of those weeks that fall inside the Period3
    ''' and Period4 ranges.
    ''' </summary>
    Public Sub AddWeeks2Gaki(ByVal L_TC_PERIOD_WEEK As LIST_TC_PERIOD_WEEK, ByVal strTeacherId As String)
        Dim F_3gaki, T_3Gaki As Date
        Dim F_4gaki, T_4Gaki As Date

        Dim GakiF() As Date = {
            ComShare.clsUtil.StringToDate(Period1F, "yyyyMMdd"),
            ComShare.clsUtil.StringToDate(Period2F, "yyyyMMdd")}

        Dim GakiT() As Date = {
            ComShare.clsUtil.StringToDate(Period1T, "yyyyMMdd"),
            ComShare.clsUtil.StringToDate(Period2T, "yyyyMMdd")}


        ' Period3 and Period4 serve here only as inclusive ranges to exclude; they never receive
        ' weeks of their own.
        F_3gaki = ComShare.clsUtil.StringToDate(Period3F, "yyyyMMdd")
        T_3Gaki = ComShare.clsUtil.StringToDate(Period3T, "yyyyMMdd")
        F_4gaki = ComShare.clsUtil.StringToDate(Period4F, "yyyyMMdd")
        T_4Gaki = ComShare.clsUtil.StringToDate(Period4T, "yyyyMMdd")

        Dim intWeek As Integer = 1

        Dim Ymd As Date
        For intGakiIdx As Integer = 0 To 1
            Ymd = ComShare.clsUtil.GetMonday(GakiF(intGakiIdx))

            Do While Ymd <= GakiT(intGakiIdx)
                Dim D_TC_PERIOD_WEEK As TC_PERIOD_WEEK
                Dim SunDay As Date = Ymd.AddDays(6)
                Dim Ws As Date
                Dim We As Date

                D_TC_PERIOD_WEEK = New TC_PERIOD_WEEK
                D_TC_PERIOD_WEEK.TeacherId = strTeacherId
                D_TC_PERIOD_WEEK.Nendo = G_Nendo
                D_TC_PERIOD_WEEK.Gaki = intGakiIdx + 1
                D_TC_PERIOD_WEEK.Week = intWeek
                If Ymd < GakiF(intGakiIdx) Then
                    Ws = GakiF(intGakiIdx)
                Else
                    Ws = Ymd
                End If
                If SunDay > GakiT(intGakiIdx) Then
                    We = GakiT(intGakiIdx)
                Else
                    We = SunDay
                End If

                D_TC_PERIOD_WEEK.Monday = Ymd.ToString("yyyyMMdd")
                D_TC_PERIOD_WEEK.Sunday = Ymd.AddDays(6).ToString("yyyyMMdd")
                ' 学期範囲内か
                If (Ws >= F_3gaki AndAlso We <= T_3Gaki) OrElse (Ws >= F_4gaki AndAlso We <= T_4Gaki) Then
                    ' The clipped week lies wholly inside one excluded range, so it is dropped.
                    ' intWeek is not advanced, which keeps week numbers consecutive across the
                    ' gap.
                    Ymd = Ymd.AddDays(7)
                    Continue Do
                End If

                ' 学期実施日を除く
                ' 指定開始日が期間内で終了日が期間よりも以降の場合
                If Ws >= F_3gaki AndAlso Ws <= T_3Gaki AndAlso We > T_3Gaki Then Ws = T_3Gaki.AddDays(1)
                If Ws >= F_4gaki AndAlso Ws <= T_4Gaki AndAlso We > T_4Gaki Then Ws = T_4Gaki.AddDays(1)
                ' 指定終了日が期間内で開始日が期間よりも以前の場合
                If We >= F_3gaki AndAlso We <= T_3Gaki AndAlso Ws < F_3gaki Then We = F_3gaki.AddDays(-1)
                If We >= F_4gaki AndAlso We <= T_4Gaki AndAlso Ws < F_4gaki Then We = F_4gaki.AddDays(-1)

                ' Ws/We were trimmed just above, the start before the end. A start inside a range
                ' moves to the day after the range, and an end inside a range moves to the day
                ' before it. E.g. range 20240724-20240831 turns week 20240722-20240728 into
                ' 20240722-20240723, and week 20240826-20240901 into 20240901-20240901. A range
                ' lying strictly inside the week moves neither bound.
                D_TC_PERIOD_WEEK.WeekF = Ws.ToString("yyyyMMdd")
                D_TC_PERIOD_WEEK.WeekT = We.ToString("yyyyMMdd")

                L_TC_PERIOD_WEEK.SetData(D_TC_PERIOD_WEEK)

                intWeek += 1
                Ymd = Ymd.AddDays(7)
            Loop
        Next
    End Sub

    ''' <summary>
    ''' Deletes prmTeacherId's rows for year G_Nendo that fall outside the terms, in three table
    ''' families, each with a _JIDO twin that gets identical conditions. The day-keyed tables are
    ''' filtered on Date against the raw Period strings. The week-keyed tables are filtered on
    ''' Monday against the Monday of each boundary date.
    ''' </summary>
    Public Sub DeleteSYUUAN(ByVal prmDB As clsDB, ByVal prmTeacherId As String)
        ' One builder is cleared before every statement, so each Execute receives exactly one
        ' DELETE.
        Dim SB As New StringBuilderEx
        '3学期制 --------------------------------------------------------------------------------------------------
        If Gakisei = 1 Then
            '主テーブル-----------------------------------------------------------
            ' 前期開始日より前の週を削除
            Dim strTable As String
            ' Three-term layout, day-keyed tables: rows before term 1, in each gap between terms
            ' and after term 3 are deleted. Gap bounds are exclusive, so a term's last day and the
            ' next term's first day stay.
            For Each strTable In {"M_SYUUAN", "M_SYUUAN_JIDO"}
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Date      < {0}", Period1F)
                End With
                prmDB.Execute(SB.ToString, False)
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Date      > {0}", Period1T)
                    .AppendLine("AND Date      < {0}", Period2F)
                End With
                prmDB.Execute(SB.ToString, False)
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Date      > {0}", Period2T)
                    .AppendLine("AND Date      < {0}", Period3F)
                End With
                prmDB.Execute(SB.ToString, False)
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Date      > {0}", Period3T)
                End With
                prmDB.Execute(SB.ToString, False)
            Next
            '保存テーブル-----------------------------------------------------------
            ' 前期開始日より前の週を削除
            Dim strSavTable As String
            ' Week-keyed tables compare Monday strictly with boundary Mondays, so a week that
            ' contains a term's first or last day survives. E.g. term 1 ends Friday 20240920
            ' (Monday 20240916) and term 2 starts Tuesday 20241001 (Monday 20240930). Only the
            ' week of Monday 20240923 is deleted.
            For Each strSavTable In {"M_SYUUAN_SAVE", "M_SYUUAN_SAVE_JIDO"}
                Dim Wf As Date

                Dim Gf As Date
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period1F, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strSavTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday     < {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                Wf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period1T, "yyyyMMdd"))
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period2F, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strSavTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday     > {0}", Wf.ToString("yyyyMMdd"))
                    .AppendLine("AND Monday     < {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                Wf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period2T, "yyyyMMdd"))
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period3F, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strSavTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday    > {0}", Wf.ToString("yyyyMMdd"))
                    .AppendLine("AND Monday    < {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                ' Only weeks whose Monday is later than the Monday of term 3's last day go, so the
                ' final partial week stays.
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period3T, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strSavTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday    > {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)
            Next

            'コマテーブル-----------------------------------------------------------
            ' 前期開始日より前の週を削除
            Dim strKomaTable As String
            ' Applies the same boundary-Monday deletions as the save tables, this time to the KOMA
            ' tables.
            For Each strKomaTable In {"M_SYUUAN_KOMA", "M_SYUUAN_KOMA_JIDO"}
                Dim Wf As Date

                Dim Gf As Date
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period1F, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strKomaTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday    < {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                Wf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period1T, "yyyyMMdd"))
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period2F, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strKomaTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday    > {0}", Wf.ToString("yyyyMMdd"))
                    .AppendLine("AND Monday    < {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                Wf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period2T, "yyyyMMdd"))
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period3F, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strKomaTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday    > {0}", Wf.ToString("yyyyMMdd"))
                    .AppendLine("AND Monday    < {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period3T, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strKomaTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday    > {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)
            Next
            '2学期制 --------------------------------------------------------------------------------------------------
        Else
            '主テーブル-----------------------------------------------------------
            ' 前期開始日より前の週を削除
            Dim strTable As String
            ' Two-term layout, day-keyed tables: rows before term 1, between the terms and after
            ' term 2 are deleted. Then the Period3 and Period4 ranges are removed as well.
            For Each strTable In {"M_SYUUAN", "M_SYUUAN_JIDO"}
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Date      < {0}", Period1F)
                End With
                prmDB.Execute(SB.ToString, False)

                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Date      > {0}", Period1T)
                    .AppendLine("AND Date      < {0}", Period2F)
                End With
                prmDB.Execute(SB.ToString, False)

                ' 2学期制
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Date      > {0}", Period2T)
                End With
                prmDB.Execute(SB.ToString, False)

                ' The excluded ranges use >= and <=, so their first and last days are deleted too.
                ' The term gaps above, by contrast, keep their boundary days.
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId =  {0}", prmTeacherId)
                    .AppendLine("AND Nendo     =  {0}", G_Nendo)
                    .AppendLine("AND Date      >= {0}", Period3F)
                    .AppendLine("AND Date      <= {0}", Period3T)
                End With
                prmDB.Execute(SB.ToString, False)

                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId =  {0}", prmTeacherId)
                    .AppendLine("AND Nendo     =  {0}", G_Nendo)
                    .AppendLine("AND Date      >= {0}", Period4F)
                    .AppendLine("AND Date      <= {0}", Period4T)
                End With
                prmDB.Execute(SB.ToString, False)
            Next

            '保存テーブル-----------------------------------------------------------
            ' 前期開始日より前の週を削除
            Dim strSavTable As String
            ' Two-term layout, week-keyed save tables: weeks outside the terms go as in the
            ' three-term case. Within each excluded range, only weeks whose Monday lies strictly
            ' between the Mondays of the range's start and end are removed.
            For Each strSavTable In {"M_SYUUAN_SAVE", "M_SYUUAN_SAVE_JIDO"}
                Dim Wf As Date
                Dim Gf As Date
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period1F, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strSavTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday    < {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                Wf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period1T, "yyyyMMdd"))
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period2F, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strSavTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday    > {0}", Wf.ToString("yyyyMMdd"))
                    .AppendLine("AND Monday    < {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                ' 2学期制
                ' 後期終了日より後の週を削除
                Wf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period2T, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strSavTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday    > {0}", Wf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                ' E.g. range 20240724-20240831 has boundary Mondays 20240722 and 20240826. Only
                ' the weeks of Mondays 20240729 to 20240819 go, and both edge weeks stay.
                Wf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period3F, "yyyyMMdd"))
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period3T, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strSavTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId =  {0}", prmTeacherId)
                    .AppendLine("AND Nendo     =  {0}", G_Nendo)
                    .AppendLine("AND Monday    >  {0}", Wf.ToString("yyyyMMdd"))
                    .AppendLine("AND Monday    <  {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                Wf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period4F, "yyyyMMdd"))
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period4T, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strSavTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId =  {0}", prmTeacherId)
                    .AppendLine("AND Nendo     =  {0}", G_Nendo)
                    .AppendLine("AND Monday    >  {0}", Wf.ToString("yyyyMMdd"))
                    .AppendLine("AND Monday    <  {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)
            Next


            'コマテーブル-----------------------------------------------------------
            ' 前期開始日より前の週を削除
            Dim strKomaTable As String
            ' The KOMA tables repeat the two-term save-table conditions, boundary Mondays and
            ' strict comparisons included.
            For Each strKomaTable In {"M_SYUUAN_KOMA", "M_SYUUAN_KOMA_JIDO"}
                Dim Wf As Date

                Dim Gf As Date
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period1F, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strKomaTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday    < {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                Wf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period1T, "yyyyMMdd"))
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period2F, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strKomaTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday    > {0}", Wf.ToString("yyyyMMdd"))
                    .AppendLine("AND Monday    < {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                ' 2学期制
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period2T, "yyyyMMdd"))
                ' Weeks whose Monday is after the Monday of term 2's last day go, so the week that
                ' contains that day stays.
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strKomaTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", prmTeacherId)
                    .AppendLine("AND Nendo     = {0}", G_Nendo)
                    .AppendLine("AND Monday    > {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                Wf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period3F, "yyyyMMdd"))
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period3T, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strKomaTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId =  {0}", prmTeacherId)
                    .AppendLine("AND Nendo     =  {0}", G_Nendo)
                    .AppendLine("AND Monday    >  {0}", Wf.ToString("yyyyMMdd"))
                    .AppendLine("AND Monday    <  {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)

                Wf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period4F, "yyyyMMdd"))
                Gf = ComShare.clsUtil.GetMonday(ComShare.clsUtil.StringToDate(Period4T, "yyyyMMdd"))
                With SB
                    .Clear()
                    .AppendLine("DELETE FROM {V0}", strKomaTable)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId =  {0}", prmTeacherId)
                    .AppendLine("AND Nendo     =  {0}", G_Nendo)
                    .AppendLine("AND Monday    >  {0}", Wf.ToString("yyyyMMdd"))
                    .AppendLine("AND Monday    <  {0}", Gf.ToString("yyyyMMdd"))
                End With
                prmDB.Execute(SB.ToString, False)
            Next
        End If

    End Sub
End Class
