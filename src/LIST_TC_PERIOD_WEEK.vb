' Loads, searches and saves one teacher's week rows from the M_PERIOD_WEEK table, keeping them in
' memory as a List of TC_PERIOD_WEEK. The constructor or ReSelectList fills LIST through
' SelectData and SelectList, which turn the four date columns into eight-character yyyyMMdd
' strings so the lookup methods can compare dates as plain strings. FindList, FindData and SetData
' pass their criteria to the Find predicate through the shared _FindStructure field. Callers edit
' the list in memory with SetDeleteFlagAll and SetData. updateM_PERIOD_WEEK then writes each entry
' back with DELETE, UPDATE or INSERT, keyed on TeacherId, G_Nendo, Gaki and Week, and reloads the
' list.
Option Strict On
Option Explicit On

Imports System.Text
Imports ComLib.DB.clsDB
Imports ComShare
Imports ComShare.clsUtil
Imports ComShare.GL.clsGlobal

Public Class LIST_TC_PERIOD_WEEK

    ''' <summary>
    ''' The in-memory rows that every lookup and updateM_PERIOD_WEEK work on. SelectList replaces it
    ''' with a new List object on each load, so a reference a caller kept from before a reload no
    ''' longer tracks the class.
    ''' </summary>
    Public Property LIST As List(Of TC_PERIOD_WEEK) = Nothing

    ''' <summary>
    ''' The connection used by every query and statement in the class. The constructor and
    ''' ReSelectList set it before any SQL runs.
    ''' </summary>
    Public _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmListSelect"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB _
                  , ByVal prmTeacherId As String _
                  , Optional ByVal prmListSelect As Boolean = True)

        Try
            _DB = prmDB

            ' When prmListSelect is False, LIST starts empty and no query is run. When it is True,
            ' the rows are loaded at once. The inner test can only be True here.
            If prmListSelect = False Then
                LIST = New List(Of TC_PERIOD_WEEK)
            Else
                If prmListSelect = True Then
                    SelectList(prmTeacherId)
                End If
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' リストデータ取得
    ''' </summary>
    ''' <param name="prmTeacherId"></param>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String)
        Try
            ' The new list is assigned before the query runs, so if SelectData throws, LIST is
            ' left empty rather than holding the old rows.
            LIST = New List(Of TC_PERIOD_WEEK)

            Using dt As DataTable = SelectData(prmTeacherId)
                For Each dr As DataRow In dt.Rows

                    Dim TC007TM As New TC_PERIOD_WEEK
                    '内容を格納する
                    TC007TM.TeacherId = dr.Item("TeacherId").ToString
                    ' Gaki and Week pass through gfncNullDefInt, while the four date columns are
                    ' read as raw strings and reshaped below.
                    TC007TM.Gaki = gfncNullDefInt(dr.Item("Gaki").ToString)
                    TC007TM.Week = gfncNullDefInt(dr.Item("Week").ToString)
                    TC007TM.WeekF = dr.Item("WeekF").ToString
                    TC007TM.WeekT = dr.Item("WeekT").ToString
                    TC007TM.Monday = dr.Item("Monday").ToString
                    TC007TM.Sunday = dr.Item("Sunday").ToString

                    ' Outside the CE branch, a date column can come back as a longer text such as
                    ' "yyyy/MM/dd hh:mm:ss". Characters 0-3, 5-6 and 8-9 are kept, which gives
                    ' "yyyyMMdd". A value already eight characters long, as from the CONVERT style
                    ' 112 query, is left as it is. This relies on a four-digit year and one
                    ' separator at index 4 and at index 7.
                    If TC007TM.WeekF.Length > 8 Then
                        TC007TM.WeekF = TC007TM.WeekF.Substring(0, 4) _
                                        & TC007TM.WeekF.Substring(5, 2) & TC007TM.WeekF.Substring(8, 2)
                    End If
                    If TC007TM.WeekT.Length > 8 Then
                        TC007TM.WeekT = TC007TM.WeekT.Substring(0, 4) _
                                        & TC007TM.WeekT.Substring(5, 2) & TC007TM.WeekT.Substring(8, 2)
                    End If
                    If TC007TM.Monday.Length > 8 Then
                        TC007TM.Monday = TC007TM.Monday.Substring(0, 4) _
                                        & TC007TM.Monday.Substring(5, 2) & TC007TM.Monday.Substring(8, 2)
                    End If
                    If TC007TM.Sunday.Length > 8 Then
                        TC007TM.Sunday = TC007TM.Sunday.Substring(0, 4) _
                                        & TC007TM.Sunday.Substring(5, 2) & TC007TM.Sunday.Substring(8, 2)
                    End If

                    LIST.Add(TC007TM)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 講師IDのデータを取得する
    ''' </summary>
    ''' <param name="prmTeacherId"></param>
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable

        Try
            Dim DT As DataTable = Nothing

            Dim sql As New StringBuilder

            sql.AppendLine(" SELECT ")
            sql.AppendLine("      TeacherId ")
            sql.AppendLine("      ,Nendo ")
            sql.AppendLine("      ,Gaki ")
            sql.AppendLine("      ,Week ")
            ' On the CE database, CONVERT with style 112 returns the dates already as yyyyMMdd
            ' text. On the other path the raw column is returned and SelectList trims it.
            If _DB.IsCE() Then
                sql.AppendLine("      ,CONVERT(NVARCHAR,WeekF,112) AS WeekF ")
                sql.AppendLine("      ,CONVERT(NVARCHAR,WeekT,112) AS WeekT ")
                sql.AppendLine("      ,CONVERT(NVARCHAR,Monday,112) AS Monday ")
                sql.AppendLine("      ,CONVERT(NVARCHAR,Sunday,112) AS Sunday ")
            Else
                sql.AppendLine("      ,WeekF ")
                sql.AppendLine("      ,WeekT ")
                sql.AppendLine("      ,Monday ")
                sql.AppendLine("      ,Sunday ")
            End If
            sql.AppendLine(" FROM ")
            sql.AppendLine("     M_PERIOD_WEEK ")
            sql.AppendLine(" WHERE ")
            ' "0 = 0" is always true, so each optional condition can be added with a leading AND.
            sql.AppendLine("     0 = 0 ")
            ' With an empty or Nothing teacher ID, no TeacherId or Nendo filter is added, so every
            ' row in the table is loaded. Nendo is filtered only together with TeacherId, using
            ' the global G_Nendo.
            If Not String.IsNullOrEmpty(prmTeacherId) Then
                sql.AppendLine(" AND ")
                sql.AppendLine("     TeacherId = " & gfncNullCnvStr(prmTeacherId))
                sql.AppendLine(" AND ")
                sql.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            End If
            ' The Gaki, Week order is what the positional lookups rely on: FindWeek's fallbacks
            ' and BeforeWeek's "previous entry". Entries appended later by SetData sit at the end,
            ' outside this order, until the next reload.
            sql.AppendLine(" ORDER BY ")
            sql.AppendLine("      Gaki ")
            sql.AppendLine("     ,Week ")

            DT = _DB.Fill(sql.ToString)

            Return DT

        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' リストデータ再取得
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <param name="prmTeacherId"></param>
    ''' <remarks></remarks>
    Public Sub ReSelectList(ByVal prmDB As ComLib.DB.clsDB _
                  , ByVal prmTeacherId As String)
        Try
            ' Swaps in a new connection and reloads LIST from scratch, dropping any unsaved edits.
            _DB = prmDB
            SelectList(prmTeacherId)
        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' 指定された日付の週データを返す
    ''' </summary>
    ''' <param name="dt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindWeek(ByVal dt As Date) As TC_PERIOD_WEEK
        ' Converts the date to the same yyyyMMdd form as the stored columns, so the string
        ' comparisons below order dates correctly.
        Dim strDate As String = dt.ToString("yyyyMMdd")

        ' First pass: the week whose Monday-to-Sunday range, both ends included, contains the
        ' date.
        For Each datTC001 In LIST
            If strDate >= datTC001.Monday AndAlso _
               strDate <= datTC001.Sunday Then
                Return datTC001
            End If
        Next

        ' Second pass: the first week in list order whose Monday is on or after the date, for a
        ' date that falls in a gap or before the first week.
        For Each datTC001 In LIST
            If strDate <= datTC001.Monday Then
                Return datTC001
            End If
        Next
        ' Reached only when every Monday is before the date. A date on or after the last entry's
        ' Sunday returns that last entry. Anything else falls back to the first entry. On an empty
        ' LIST, both loops are skipped and LIST.Item(-1) throws ArgumentOutOfRangeException.
        If strDate >= LIST.Item(LIST.Count - 1).Sunday Then
            Return LIST.Item(LIST.Count - 1)
        End If

        Return LIST.Item(0)

    End Function
    ''' <summary>
    ''' 指定された週のデータを返す
    ''' </summary>
    ''' <param name="intGaki"></param>
    ''' <param name="strMonday"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindWeek(ByVal intGaki As Integer, strMonday As String) As TC_PERIOD_WEEK

        ' Needs an exact match on both Gaki and the yyyyMMdd Monday string. If nothing matches,
        ' the first entry is returned rather than Nothing, and an empty LIST throws.
        For Each datTC001 In LIST
            If strMonday = datTC001.Monday AndAlso _
               datTC001.Gaki = intGaki Then
                Return datTC001
            End If
        Next

        Return LIST.Item(0)

    End Function
    ''' <summary>
    ''' 指定された条件のリストを返す
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmMonday"></param>
    ''' <param name="prmSunday"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmGaki As Integer _
                             , Optional ByVal prmMonday As String = "" _
                             , Optional ByVal prmSunday As String = "") As List(Of TC_PERIOD_WEEK)

        Try
            ' Week -1 and the empty WeekF/WeekT switch those criteria off in Find. An empty
            ' prmMonday or prmSunday likewise switches off that bound.
            _FindStructure.Gaki = prmGaki
            _FindStructure.Week = -1
            _FindStructure.WeekF = String.Empty
            _FindStructure.WeekT = String.Empty
            _FindStructure.Monday = prmMonday
            _FindStructure.Sunday = prmSunday

            ' All six _FindStructure fields are set just above, because Find reads that shared
            ' field rather than taking its own parameters.
            Dim lstRet As List(Of TC_PERIOD_WEEK) = LIST.FindAll(AddressOf Find)

            Return lstRet
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' データ取得
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmWeek"></param>
    ''' <param name="prmWeekF"></param>
    ''' <param name="prmWeekT"></param>
    ''' <param name="prmMonday"></param>
    ''' <param name="prmSunday"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindData(Optional ByVal prmGaki As Integer = -1 _
                             , Optional ByVal prmWeek As Integer = -1 _
                             , Optional ByVal prmWeekF As String = "" _
                             , Optional ByVal prmWeekT As String = "" _
                             , Optional ByVal prmMonday As String = "" _
                             , Optional ByVal prmSunday As String = "") As TC_PERIOD_WEEK

        ' Each argument left at its default of -1 or "" is ignored by Find, so FindData with no
        ' arguments matches every row.
        Try
            _FindStructure.Gaki = prmGaki
            _FindStructure.Week = prmWeek
            _FindStructure.WeekF = prmWeekF
            _FindStructure.WeekT = prmWeekT
            _FindStructure.Monday = prmMonday
            _FindStructure.Sunday = prmSunday

            Dim lstSerch As List(Of TC_PERIOD_WEEK) = LIST.FindAll(AddressOf Find)

            Dim datTC009 As TC_PERIOD_WEEK
            ' With no match, a new, empty TC_PERIOD_WEEK is returned instead of Nothing. With
            ' several matches, the first in list order wins.
            If lstSerch.Count = 0 Then
                datTC009 = New TC_PERIOD_WEEK
            Else
                datTC009 = lstSerch.Item(0)
            End If
            Return datTC009
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Findメソッドの条件に使うデリゲート
    ''' </summary>
    ''' <param name="x"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Find(ByVal x As TC_PERIOD_WEEK) As Boolean
        Try
            ' An entry is rejected as soon as any active criterion fails. Gaki and Week must be
            ' equal. The entry's WeekF must be on or before the given WeekF, and its WeekT on or
            ' after the given WeekT. The same holds for Monday and Sunday. So the date criteria
            ' find entries whose span covers the given dates: a Monday of "20xx0408" matches an
            ' entry with Monday "20xx0401" but not one with Monday "20xx0415". String order
            ' matches date order only because all values are eight-digit yyyyMMdd.
            If x.Gaki <> _FindStructure.Gaki AndAlso _FindStructure.Gaki <> -1 _
              OrElse x.Week <> _FindStructure.Week AndAlso _FindStructure.Week <> -1 _
              OrElse x.WeekF > _FindStructure.WeekF AndAlso _FindStructure.WeekF <> String.Empty _
              OrElse x.WeekT < _FindStructure.WeekT AndAlso _FindStructure.WeekT <> String.Empty _
              OrElse x.Monday > _FindStructure.Monday AndAlso _FindStructure.Monday <> String.Empty _
              OrElse x.Sunday < _FindStructure.Sunday AndAlso _FindStructure.Sunday <> String.Empty Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Holds the current Find criteria. -1 or an empty string marks a field as "no condition".
    ''' </summary>
    Private Structure FindStructure

        Public Gaki As Integer
        Public Week As Integer
        Public WeekF As String
        Public WeekT As String
        Public Monday As String
        Public Sunday As String

    End Structure

    ''' <summary>
    ''' Shared between FindList, FindData, SetData and Find. Each caller overwrites all six fields
    ''' before calling LIST.FindAll.
    ''' </summary>
    Private _FindStructure As New FindStructure

    ''' <summary>
    ''' 指定された週の前の週を返す
    ''' </summary>
    ''' <param name="prmWeek"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BeforeWeek(prmWeek As Integer) As TC_PERIOD_WEEK

        ' Matches on Week alone, without Gaki, and takes the first entry in list order with that
        ' Week.
        For i As Integer = 0 To LIST.Count - 1

            If LIST.Item(i).Week = prmWeek Then

                ' The first entry has nothing before it, so it returns itself. If no entry has
                ' prmWeek, the result is Nothing.
                If i = 0 Then
                    Return LIST.Item(0)
                Else
                    Return LIST.Item(i - 1)
                End If

            End If
        Next

        Return Nothing
    End Function

#Region "セットデータ,更新"

    ''' <summary>
    ''' データセット
    ''' </summary>
    ''' <param name="prmDAT"></param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal prmDAT As TC_PERIOD_WEEK)

        ' Looks up the entry by Gaki and Week only, with the date criteria cleared, so an entry is
        ' found whatever its dates.
        _FindStructure.Gaki = prmDAT.Gaki
        _FindStructure.Week = prmDAT.Week
        _FindStructure.WeekF = String.Empty
        _FindStructure.WeekT = String.Empty
        _FindStructure.Monday = String.Empty
        _FindStructure.Sunday = String.Empty

        Dim lstSerch As List(Of TC_PERIOD_WEEK) = LIST.FindAll(AddressOf Find)

        ' With no entry for that Gaki and Week, prmDAT itself is appended, keeping its own DelFlg.
        ' Otherwise the four dates are copied onto the first match, and DelFlg is reset to 0 so
        ' the entry survives the next updateM_PERIOD_WEEK after SetDeleteFlagAll.
        If lstSerch.Count = 0 Then
            LIST.Add(prmDAT)
        Else
            lstSerch.Item(0).WeekF = prmDAT.WeekF
            lstSerch.Item(0).WeekT = prmDAT.WeekT
            lstSerch.Item(0).Monday = prmDAT.Monday
            lstSerch.Item(0).Sunday = prmDAT.Sunday
            lstSerch.Item(0).DelFlg = 0
        End If

    End Sub

    ''' <summary>
    ''' 更新処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub updateM_PERIOD_WEEK()

        Dim intLoop As Integer

        Try

            '---------------------------------------------------------------------------------------
            '   講師別期間マスタ更新 
            '---------------------------------------------------------------------------------------
            For intLoop = LIST.Count - 1 To 0 Step -1
                ' DelFlg 1 deletes the row in the table and removes it from LIST. Any other value
                ' is saved as an UPDATE when ExistData finds the key, or as an INSERT when it does
                ' not.
                If LIST.Item(intLoop).DelFlg = 1 Then
                    '----------
                    '削除
                    '----------
                    DeleteData(LIST.Item(intLoop))

                    'データ削除
                    LIST.RemoveAt(intLoop)
                Else
                    If ExistData(LIST.Item(intLoop)) Then
                        '----------
                        '更新
                        '----------
                        UpdateData(LIST.Item(intLoop))
                    Else
                        '----------
                        '新規登録
                        '----------
                        InsertData(LIST.Item(intLoop))
                    End If
                End If
            Next
        Catch ex As Exception
            ' An exception during the loop is rethrown without the reload below. Rows already
            ' deleted, updated or inserted stay as written, and LIST keeps only the removals done
            ' so far.
            Throw
        End Try

        ' Reloads from the table using the first remaining entry's TeacherId. When every entry was
        ' deleted, LIST stays empty and no reload happens.
        If LIST.Count > 0 Then
            Me.SelectList(LIST(0).TeacherId)
        End If

    End Sub

    ''' <summary>
    ''' リスト内のデータに削除フラグを立てる
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetDeleteFlagAll()

        Try
            ' Marks every entry for deletion. Together with SetData, which clears the flag on
            ' entries that are set again, this lets updateM_PERIOD_WEEK delete exactly the weeks
            ' not set again.
            For Each datTC009 In LIST
                datTC009.DelFlg = 1
            Next
        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "DBアクセス"

    ''' <summary>
    ''' 同じキーのデータが既にマスタに存在していればtrue
    ''' </summary>
    ''' <param name="prmDAT">更新対象レコード</param>
    ''' <remarks></remarks>
    Private Function ExistData(ByVal prmDAT As TC_PERIOD_WEEK) As Boolean
        ' Checks whether a row exists for the key TeacherId, G_Nendo, Gaki and Week. This is the
        ' same key that UpdateData and DeleteData use in their WHERE clauses.
        Dim blnRet As Boolean = False

        Dim strSQL As New StringBuilder

        strSQL.AppendLine(" SELECT ")
        strSQL.AppendLine("      TeacherId ")
        strSQL.AppendLine(" FROM ")
        strSQL.AppendLine("     M_PERIOD_WEEK ")
        strSQL.AppendLine(" WHERE ")
        strSQL.AppendLine("     0 = 0 ")
        strSQL.AppendLine(" AND ")
        strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(prmDAT.TeacherId))
        strSQL.AppendLine(" AND ")
        strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
        strSQL.AppendLine(" AND ")
        strSQL.AppendLine("     Gaki = " & gfncNullCnvInt(prmDAT.Gaki.ToString))
        strSQL.AppendLine(" AND ")
        strSQL.AppendLine("     Week = " & gfncNullCnvInt(prmDAT.Week.ToString))

        Using dt As DataTable = _DB.Fill(strSQL.ToString)
            If dt.Rows.Count > 0 Then blnRet = True
        End Using

        Return blnRet

    End Function

    ''' <summary>
    ''' 1行追加
    ''' </summary>
    ''' <param name="prmDAT">追加するレコード</param>
    ''' <remarks></remarks>
    Private Sub InsertData(ByVal prmDAT As TC_PERIOD_WEEK)
        Try
            Dim strSQL As New StringBuilder

            strSQL.AppendLine(" INSERT INTO M_PERIOD_WEEK ( ")
            strSQL.AppendLine("      TeacherId ")
            strSQL.AppendLine("      ,Nendo ")
            strSQL.AppendLine("      ,Gaki ")
            strSQL.AppendLine("      ,Week ")
            strSQL.AppendLine("      ,WeekF ")
            strSQL.AppendLine("      ,WeekT ")
            strSQL.AppendLine("      ,Monday ")
            strSQL.AppendLine("      ,Sunday ")
            strSQL.AppendLine(" ) VALUES ( ")
            strSQL.AppendLine("      " & gfncNullCnvStr(prmDAT.TeacherId))
            strSQL.AppendLine("     ," & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(prmDAT.Gaki.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(prmDAT.Week.ToString))

            ' The CE path stores the date strings as they are. The other path removes "/" first,
            ' so "yyyy/MM/dd" is stored as "yyyyMMdd".
            If _DB.IsCE() Then
                strSQL.AppendLine("     ," & gfncNullCnvStr(prmDAT.WeekF.ToString))
                strSQL.AppendLine("     ," & gfncNullCnvStr(prmDAT.WeekT.ToString))
                strSQL.AppendLine("     ," & gfncNullCnvStr(prmDAT.Monday.ToString))
                strSQL.AppendLine("     ," & gfncNullCnvStr(prmDAT.Sunday.ToString))
            Else
                strSQL.AppendLine("     ," & gfncNullCnvStr(prmDAT.WeekF.ToString.Replace("/", "")))
                strSQL.AppendLine("     ," & gfncNullCnvStr(prmDAT.WeekT.ToString.Replace("/", "")))
                strSQL.AppendLine("     ," & gfncNullCnvStr(prmDAT.Monday.ToString.Replace("/", "")))
                strSQL.AppendLine("     ," & gfncNullCnvStr(prmDAT.Sunday.ToString.Replace("/", "")))
            End If

            strSQL.AppendLine(" ) ")

            ' Nendo is taken from the global G_Nendo, not from prmDAT, so rows are always written
            ' for the current G_Nendo.
            _DB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' 1行更新
    ''' </summary>
    ''' <param name="prmDAT">更新するレコード</param>
    ''' <remarks></remarks>
    Private Sub UpdateData(ByVal prmDAT As TC_PERIOD_WEEK)
        Try
            Dim strSQL As New StringBuilder

            strSQL.AppendLine(" UPDATE M_PERIOD_WEEK")
            strSQL.AppendLine(" SET")
            ' Only the four date columns are changed. The key columns come from prmDAT in the
            ' WHERE clause below, so a change to Gaki or Week in memory shows up as a different
            ' row.
            If _DB.IsCE() Then
                strSQL.AppendLine("      WeekF = " & gfncNullCnvStr(prmDAT.WeekF.ToString))
                strSQL.AppendLine("     ,WeekT = " & gfncNullCnvStr(prmDAT.WeekT.ToString))
                strSQL.AppendLine("     ,Monday = " & gfncNullCnvStr(prmDAT.Monday.ToString))
                strSQL.AppendLine("     ,Sunday = " & gfncNullCnvStr(prmDAT.Sunday.ToString))
            Else
                strSQL.AppendLine("      WeekF = " & gfncNullCnvStr(prmDAT.WeekF.ToString.Replace("/", "")))
                strSQL.AppendLine("     ,WeekT = " & gfncNullCnvStr(prmDAT.WeekT.ToString.Replace("/", "")))
                strSQL.AppendLine("     ,Monday = " & gfncNullCnvStr(prmDAT.Monday.ToString.Replace("/", "")))
                strSQL.AppendLine("     ,Sunday = " & gfncNullCnvStr(prmDAT.Sunday.ToString.Replace("/", "")))
            End If
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(prmDAT.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Gaki = " & gfncNullCnvInt(prmDAT.Gaki.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Week = " & gfncNullCnvInt(prmDAT.Week.ToString))

            _DB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' 1行削除
    ''' </summary>
    ''' <param name="prmDAT"></param>
    ''' <remarks></remarks>
    Private Sub DeleteData(ByVal prmDAT As TC_PERIOD_WEEK)

        Try
            Dim strSQL As New StringBuilder

            strSQL.AppendLine(" DELETE FROM M_PERIOD_WEEK")
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(prmDAT.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Gaki = " & gfncNullCnvInt(prmDAT.Gaki.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Week = " & gfncNullCnvInt(prmDAT.Week.ToString))

            ' Deletes at most the row with this exact key. The matching LIST entry is removed by
            ' updateM_PERIOD_WEEK, not here.
            _DB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' 期間外の日付の場合trueを返す
    ''' </summary>
    ''' <param name="strDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Is期間外(strDate As String) As Boolean

        ' Compares strDate with each entry's WeekF to WeekT range, both ends included, as strings,
        ' so strDate must be in the same yyyyMMdd form. An empty LIST returns True for any date.
        For Each datTC009 In LIST
            If strDate >= datTC009.WeekF AndAlso _
               strDate <= datTC009.WeekT Then
                Return False
            End If
        Next

        Return True
    End Function

#End Region

End Class
