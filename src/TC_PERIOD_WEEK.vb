' Holds one teacher's week within a school year and term, keeping its start and end dates as
' yyyyMMdd strings. ToString turns those strings into a fixed-width Japanese label. FromDate and
' ToDate parse the same strings into Date values through clsUtil.StringToDate on every read.
Imports ComShare
Public Class TC_PERIOD_WEEK
    ''' <summary>
    ''' 教職員ID
    ''' </summary>
    Public Property TeacherId As String = String.Empty
    ''' <summary>
    ''' 年度
    ''' </summary>
    Public Property Nendo As Integer = -1
    ''' <summary>
    ''' 学期
    ''' </summary>
    Public Property Gaki As Integer = -1
    ''' <summary>
    ''' 週
    ''' </summary>
    Public Property Week As Integer = -1
    ''' <summary>
    ''' 開始日付
    ''' </summary>
    Public Property WeekF As String = String.Empty
    ''' <summary>
    ''' 終端日付
    ''' </summary>
    Public Property WeekT As String = String.Empty
    ''' <summary>
    ''' 月曜日付
    ''' </summary>
    Public Property Monday As String = String.Empty
    ''' <summary>
    ''' 日曜日付
    ''' </summary>
    Public Property Sunday As String = String.Empty
    ''' <summary>
    ''' 削除フラグ
    ''' </summary>
    Public Property DelFlg As Integer = 0

    Public Overrides Function ToString() As String
        '(第 1週)  4月 9日～ 4月15日
        Dim dtFrom As Date
        Dim dtTo As Date
        Dim sWeek, sMonthF, sDayF, sMonthT, sDayT As String

        ' WeekF and WeekT are read with the yyyyMMdd pattern. The year is parsed but left out of
        ' the label, so a week across New Year shows only months and days.
        dtFrom = clsUtil.StringToDate(WeekF, "yyyyMMdd")
        dtTo = clsUtil.StringToDate(WeekT, "yyyyMMdd")
        sWeek = Week.ToString()
        sMonthF = dtFrom.Month.ToString()
        sDayF = dtFrom.Day.ToString()
        sMonthT = dtTo.Month.ToString()
        sDayT = dtTo.Day.ToString()

        ' A leading space pads each single-digit part to width two; e.g. week 12 from Dec 28 to
        ' Jan 3 gives "(第12週) 12月28日～ 1月 3日".
        If sWeek.Length = 1 Then sWeek = " " & sWeek
        If sMonthF.Length = 1 Then sMonthF = " " & sMonthF
        If sDayF.Length = 1 Then sDayF = " " & sDayF

        If sMonthT.Length = 1 Then sMonthT = " " & sMonthT
        If sDayT.Length = 1 Then sDayT = " " & sDayT
        Return "(第" & sWeek & "週) " & sMonthF & "月" & sDayF & "日～" _
            & sMonthT & "月" & sDayT & "日"

    End Function

    ''' <summary>
    ''' Nothing is cached, so a change to WeekF shows on the next read.
    ''' </summary>
    Public ReadOnly Property FromDate As Date
        Get
            Return clsUtil.StringToDate(WeekF, "yyyyMMdd")
        End Get
    End Property

    Public ReadOnly Property ToDate As Date
        Get
            Return clsUtil.StringToDate(WeekT, "yyyyMMdd")
        End Get
    End Property
End Class
