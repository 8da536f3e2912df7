' Holds one day's schedule entry (date string, text and holiday flag) together with add, modify
' and delete flags, and writes it to the M_YOTEI table. Setting Yotei or KyujitsuFlg raises
' ModFlg, then updateM_YOTEI turns the flags into exactly one DELETE, INSERT or UPDATE and clears
' AddFlg and ModFlg. IsHoliday and 有効 judge the day from the date and flag. GetYoteiString merges
' a list of entries for one date into a single display entry. Every SQL statement takes the school
' year from the shared G_Nendo, not from the Nendo property.
Imports ComLib
Imports ComLib.DB
Imports ComShare
Imports ComShare.GL

Public Class TC_YOTEI

#Region " 変数定義 "
    Public Property TeacherId As String = String.Empty
    Public Property ClassId As String = String.Empty
    Public Property Nendo As Integer = -1
    Public Property Nen As Integer = 0
    Public Property datDate As String = String.Empty
    ''' <summary>
    ''' ModFlg is set only when the new text differs, so assigning the same value again does not
    ''' mark the entry changed.
    ''' </summary>
    Public Property Yotei As String
        Get
            Return _Yotei
        End Get
        Set(value As String)
            If value <> _Yotei Then
                _Yotei = value
                ModFlg = 1
            End If
        End Set
    End Property
    Private _Yotei As String = String.Empty
    ''' <summary>
    ''' The backing field starts at -1, so the first assignment of 0 or 1 always sets ModFlg.
    ''' </summary>
    Public Property KyujitsuFlg As Integer
        Get
            Return _KyujitsuFlg
        End Get
        Set(value As Integer)
            If value <> _KyujitsuFlg Then
                _KyujitsuFlg = value
                ModFlg = 1
            End If
        End Set
    End Property
    Private _KyujitsuFlg As Integer = -1
    ''' <summary>
    ''' A new object counts as an insert candidate until updateM_YOTEI finds an existing row.
    ''' </summary>
    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1
    Public Property DelFlg As Integer = -1
#End Region

#Region " 判定 "
    ''' <summary>
    ''' 休日判定
    ''' </summary>
    ''' <returns>True:休日</returns>
    Public Function IsHoliday() As Boolean
        ' With no TeacherId, only the weekday decides (Saturday or Sunday is a holiday); with a
        ' TeacherId, only KyujitsuFlg = 1 counts. An empty date is never a holiday.
        IsHoliday = False
        If String.IsNullOrEmpty(datDate) Then Return False
        If String.IsNullOrEmpty(TeacherId) Then
            Dim dt As Date = ComShare.clsUtil.StringToDate(datDate, "yyyyMMdd")
            If dt.DayOfWeek = DayOfWeek.Saturday OrElse dt.DayOfWeek = DayOfWeek.Sunday Then
                IsHoliday = True
            End If
        Else
            If KyujitsuFlg = 1 Then
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns False only when the text is empty and the flag matches the weekday default (weekend
    ''' with flag 1, or weekday with flag 0), meaning the entry adds nothing to the plain calendar.
    ''' </summary>
    Public Function 有効() As Boolean
        Dim dt As Date = ComShare.clsUtil.StringToDate(datDate, "yyyyMMdd")
        If String.IsNullOrEmpty(Yotei) Then
            If dt.DayOfWeek = DayOfWeek.Saturday OrElse dt.DayOfWeek = DayOfWeek.Sunday Then
                If KyujitsuFlg = 1 Then
                    Return False
                End If
            Else
                If KyujitsuFlg = 0 Then
                    Return False
                End If
            End If
        End If
        Return True
    End Function
#End Region

#Region " データベース操作 "
    Public Sub updateM_YOTEI(prmDB As DB.clsDB)
        Try
            ' Uses the same rule as 有効 to mark an empty, default-matching entry for deletion. The
            ' date "00000000" skips this check.
            If datDate <> "00000000" Then
                Dim dt As Date = ComShare.clsUtil.StringToDate(datDate, "yyyyMMdd")
                If String.IsNullOrEmpty(Yotei) Then
                    If dt.DayOfWeek = DayOfWeek.Saturday OrElse dt.DayOfWeek = DayOfWeek.Sunday Then
                        If KyujitsuFlg = 1 Then
                            AddFlg = 0
                            ModFlg = 0
                            DelFlg = 1
                        End If
                    Else
                        If KyujitsuFlg = 0 Then
                            AddFlg = 0
                            ModFlg = 0
                            DelFlg = 1
                        End If
                    End If
                End If
            End If
            ' Turns an insert into an update when a row with the same key already exists, so no
            ' duplicate row is inserted.
            If AddFlg = 1 Then
                If ExistData(prmDB) Then
                    AddFlg = 0
                    ModFlg = 1
                End If
            End If
            ' Delete wins over insert, and insert wins over update.
            If DelFlg = 1 Then
                DeleteData(prmDB)
            ElseIf AddFlg = 1 Then
                InsertData(prmDB)
            ElseIf ModFlg = 1 Then
                UpdateData(prmDB)
            End If
            ' Only AddFlg and ModFlg are cleared; DelFlg keeps its value for later calls.
            AddFlg = 0
            ModFlg = 0
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Builds the same key as UpdateData and DeleteData: Nen only for "ZENKO", and ClassId only
    ''' when it is non-empty. Returns True if any row matches.
    ''' </summary>
    Private Function ExistData(prmDB As DB.clsDB) As Boolean
        ExistData = False
        Try
            Dim stb As New StringBuilderEx
            With stb
                .AppendLine("SELECT")
                .AppendLine("    TeacherId")
                .AppendLine("FROM")
                .AppendLine("    M_YOTEI")
                .AppendLine("WHERE")
                .AppendLine("    TeacherId = {0}", TeacherId)
                .AppendLine("AND Nendo = {0}", G_Nendo)
                If TeacherId = "ZENKO" Then
                    .AppendLine("AND Nen = {0}", Nen)
                End If
                ' Removing "/" lets a "yyyy/MM/dd" value match the stored "yyyyMMdd" form.
                .AppendLine("AND Date = {0}", datDate.Replace("/", ""))
                If Not String.IsNullOrEmpty(ClassId) Then
                    .AppendLine("AND ClassId = {0}", ClassId)
                End If
            End With
            Using dt As DataTable = prmDB.Fill(stb.ToString)
                If dt.Rows.Count > 0 Then
                    ExistData = True
                End If
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' ClassId is written even when empty. Teachers other than "ZENKO" get Nen 0, which is the row
    ''' GetYoteiString reads as the base entry.
    ''' </summary>
    Private Sub InsertData(prmDB As DB.clsDB)
        Try
            With New SqlSupporter
                .Add("TeacherId", TeacherId)
                .Add("ClassId", ClassId)
                .Add("Nendo", G_Nendo)
                If TeacherId = "ZENKO" Then
                    .Add("Nen", Nen)
                Else
                    .Add("Nen", 0)
                End If
                .Add("Date", datDate.Replace("/", ""))
                .Add("Yotei", Yotei)
                .Add("KyujitsuFlg", KyujitsuFlg)
                prmDB.Execute(.InsertSql("M_YOTEI"))
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Only Yotei and KyujitsuFlg are changed; the key columns in wCon select the row.
    ''' </summary>
    Private Sub UpdateData(prmDB As DB.clsDB)
        Try
            Dim wCon As New SqlSupporter
            Dim wSql As New SqlSupporter
            wCon.Add("TeacherId", TeacherId)
            wCon.Add("Nendo", G_Nendo)
            wCon.Add("Date", datDate.Replace("/", ""))
            If TeacherId = "ZENKO" Then
                wCon.Add("Nen", Nen)
            End If
            If Not String.IsNullOrEmpty(ClassId) Then
                wCon.Add("ClassId", ClassId)
            End If
            wSql.Add("Yotei", Yotei)
            wSql.Add("KyujitsuFlg", KyujitsuFlg)
            prmDB.Execute(wSql.UpdateSql("M_YOTEI", wCon.Where()))
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Removes every row matching the same key that ExistData checks.
    ''' </summary>
    Private Sub DeleteData(prmDB As DB.clsDB)
        Try
            Dim stb As New StringBuilderEx
            With stb
                .AppendLine("DELETE FROM M_YOTEI")
                .AppendLine("WHERE")
                .AppendLine("    TeacherId = {0}", TeacherId)
                .AppendLine("AND Nendo = {0}", G_Nendo)
                .AppendLine("AND Date = {0}", datDate.Replace("/", ""))
                If TeacherId = "ZENKO" Then
                    .AppendLine("AND Nen = {0}", Nen)
                End If
                If Not String.IsNullOrEmpty(ClassId) Then
                    .AppendLine("AND ClassId = {0}", ClassId)
                End If
            End With
            prmDB.Execute(stb.ToString)
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region " 関数 "
    ''' <summary>
    ''' The first entry with Nen 0 supplies the base text and flag; without one, the flag falls back
    ''' to 1 on weekends and 0 otherwise. Then, for Nen 1 to 6, the first matching entry is appended
    ''' as "[n年]" or "[n年休日]" plus its text, comma-separated. Example: Nen 0 "A" and Nen 2 with flag
    ''' 1 and text "B" give "A,[2年休日]B". Entries with other Nen values are ignored.
    ''' </summary>
    Public Shared Function GetYoteiString(dt As Date, lst As List(Of TC_YOTEI)) As TC_YOTEI
        Dim msg As String = String.Empty
        Dim ky As Integer = -1
        For i = 0 To lst.Count - 1
            If lst(i).Nen = 0 Then
                ky = lst(i).KyujitsuFlg
                msg = lst(i).Yotei
                Exit For
            End If
        Next
        If ky = -1 Then
            If dt.DayOfWeek = DayOfWeek.Saturday OrElse dt.DayOfWeek = DayOfWeek.Sunday Then
                ky = 1
            Else
                ky = 0
            End If
        End If
        For ny = 1 To 6
            For i = 0 To lst.Count - 1
                If lst(i).Nen = ny Then
                    If Not String.IsNullOrEmpty(msg) Then msg &= ","
                    msg &= "[" & ny.ToString & "年"
                    If lst(i).KyujitsuFlg = 1 Then
                        msg &= "休日"
                    End If
                    msg = msg & "]" & lst(i).Yotei
                    Exit For
                End If
            Next
        Next

        ' ky is never -1 here, so the initializer always sets ModFlg to 1. TeacherId stays empty,
        ' so IsHoliday on the result uses the weekday rule.
        Dim obj As New TC_YOTEI With {
            .datDate = dt.ToString("yyyyMMdd"),
            .KyujitsuFlg = ky,
            .Yotei = msg
        }

        Return obj
    End Function
#End Region

End Class
