' Loads rows from M_BUNREI into a list of TC_BUNREI and, when a KomokuId filter is given, also
' rows from S_DBUNREI in a database attached as fixdb from ComShare.GL.Path.P_FixPass. Rows from
' the attached database come back with Fix = 1 and TeacherId '0'; teacher rows have Fix = 0. The
' filtering constructor calls SelectList, which builds the items from the table that SelectData
' returns. SelectData attaches fixdb before its query and detaches it in Finally, so the alias is
' free for the next call. updateM_BUNREI writes back only the Fix = 0 items. The shared checks and
' GetNextId query for the logged-in teacher in ComShare.GL.clsGlobal.G_TeacherId.
Imports System.Text
Imports ComLib
Imports ComLib.DB
''-begin- テーブル 所見文例 DAO -begin-
Public Class LIST_TC_BUNREI

    ''' <summary>
    ''' Nothing until a constructor runs. The first constructor sets an empty list, and the second
    ''' one sets it through SelectList.
    ''' </summary>
    Public Property LIST As List(Of TC_BUNREI) = Nothing
    ''' <summary>
    ''' The connection that the instance methods use for both the SELECT and the write-back.
    ''' </summary>
    Private _DB As clsDB = Nothing

    Public Sub New(prmDB As clsDB)
        LIST = New List(Of TC_BUNREI)
        _DB = prmDB
    End Sub

    ''' <summary>
    ''' Filter sentinels: an empty teacher id, KomokuId -1, NEN 0, Point 0 and empty text each mean
    ''' "no filter". For example, ("T1", -1, 0, 0, "") loads every M_BUNREI row for T1 and no fixed
    ''' rows.
    ''' </summary>
    Public Sub New(prmDB As clsDB, prmTeacherId As String, prmKomokuId As Integer, prmNEN As Integer, prmPoint As Integer, prmText As String)
        Try
            _DB = prmDB
            SelectList(prmTeacherId, prmKomokuId, prmNEN, prmPoint, prmText)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub SelectList(prmTeacherId As String, prmKomokuId As Integer, prmNEN As Integer, prmPoint As Integer, prmText As String)
        Try
            ' Replaces the list rather than appending to it, so calling this again drops the
            ' earlier items.
            LIST = New List(Of TC_BUNREI)
            Using dt As DataTable = SelectData(prmTeacherId, prmKomokuId, prmNEN, prmPoint, prmText)
                For Each row As DataRow In dt.Rows
                    Dim item As New TC_BUNREI
                    ' Fix comes from the computed column in SelectData: 0 for M_BUNREI rows and 1
                    ' for fixdb.S_DBUNREI rows.
                    item.Fix = ComShare.clsUtil.gfncNullDefInt(row("Fix").ToString())
                    item.TeacherId = row("TeacherId").ToString()
                    item.KomokuId = ComShare.clsUtil.gfncNullDefInt(row("KomokuId").ToString())
                    item.NEN = ComShare.clsUtil.gfncNullDefInt(row("Nen").ToString())
                    item.Point = ComShare.clsUtil.gfncNullDefInt(row("Point").ToString())
                    item.Bunrei = row("Bunrei").ToString()
                    item.Id = ComShare.clsUtil.gfncNullDefInt(row("Id").ToString())
                    LIST.Add(item)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function SelectData(prmTeacherId As String, prmKomokuId As Integer, prmNEN As Integer, prmPoint As Integer, prmText As String) As DataTable
        Try
            ' The attach must come before the query because the UNION half names fixdb.S_DBUNREI.
            ' The Finally detaches it even when the query throws; otherwise a later ATTACH with
            ' the same alias on this connection would fail.
            _DB.Execute("ATTACH """ & ComShare.GL.Path.P_FixPass & """ AS fixdb", False)
            Dim dt As DataTable = Nothing
            Dim sb As New StringBuilder
            sb.AppendLine(" SELECT ")
            sb.AppendLine("      0 AS Fix")
            sb.AppendLine("     ,TeacherId ")
            sb.AppendLine("     ,KomokuId")
            sb.AppendLine("     ,NEN")
            sb.AppendLine("     ,Point")
            sb.AppendLine("     ,Bunrei")
            sb.AppendLine("     ,Id")
            ' Reverses the Id order for teacher rows. For example, Id 7 gives 999999992 and Id 5
            ' gives 999999994, so 7 sorts before 5. Fixed rows use Id directly and stay in
            ' ascending order.
            sb.AppendLine("     ,999999999 - Id AS SortNo")
            sb.AppendLine(" FROM ")
            sb.AppendLine("     M_BUNREI ")
            sb.AppendLine(" WHERE ")
            ' The always-true condition lets every optional filter below start with AND.
            sb.AppendLine("     0 = 0 ")
            ' The teacher filter applies only to the M_BUNREI half. The fixed half has no teacher
            ' condition.
            If Not String.IsNullOrEmpty(prmTeacherId) Then
                sb.AppendLine(" AND ")
                sb.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            End If
            ' KomokuId -1 means any item, and the same test at 84 also decides whether fixed rows
            ' are included.
            If prmKomokuId <> -1 Then
                sb.AppendLine(" AND ")
                sb.AppendLine("     KomokuId = " & ComShare.clsUtil.gfncNullCnvInt(prmKomokuId.ToString()))
            End If
            If prmNEN <> 0 Then
                sb.AppendLine(" AND ")
                sb.AppendLine("     NEN = " & ComShare.clsUtil.gfncNullCnvInt(prmNEN.ToString()))
            End If
            If prmPoint <> 0 Then
                sb.AppendLine(" AND ")
                sb.AppendLine("     Point = " & ComShare.clsUtil.gfncNullCnvInt(prmPoint.ToString()))
            End If
            If Not String.IsNullOrEmpty(prmText) Then
                sb.AppendLine(" AND ")
                ' Doubling the single quotes keeps the text inside the SQL literal. Any % or _ in
                ' prmText still acts as a LIKE wildcard.
                sb.AppendLine("     Bunrei LIKE '%" & prmText.Replace("'", "''") & "%'")
            End If
            ' Fixed rows are added only when a KomokuId is given. They use the same NEN, Point and
            ' text filters but no teacher filter.
            If prmKomokuId <> -1 Then
                sb.AppendLine("UNION ALL")
                sb.AppendLine(" SELECT ")
                sb.AppendLine("      1 AS Fix")
                sb.AppendLine("     ,'0' AS TeacherId ")
                sb.AppendLine("     ,KomokuId")
                sb.AppendLine("     ,NEN")
                sb.AppendLine("     ,Point")
                sb.AppendLine("     ,Bunrei")
                sb.AppendLine("     ,Id")
                sb.AppendLine("     ,Id AS SortNo")
                sb.AppendLine(" FROM ")
                sb.AppendLine("     fixdb.S_DBUNREI ")
                sb.AppendLine(" WHERE ")
                sb.AppendLine("     0 = 0 ")
                sb.AppendLine(" AND ")
                sb.AppendLine("     KomokuId = " & ComShare.clsUtil.gfncNullCnvInt(prmKomokuId.ToString()))
                If prmNEN <> 0 Then
                    sb.AppendLine(" AND ")
                    sb.AppendLine("     NEN = " & ComShare.clsUtil.gfncNullCnvInt(prmNEN.ToString()))
                End If
                If prmPoint <> 0 Then
                    sb.AppendLine(" AND ")
                    sb.AppendLine("     Point = " & ComShare.clsUtil.gfncNullCnvInt(prmPoint.ToString()))
                End If
                If Not String.IsNullOrEmpty(prmText) Then
                    sb.AppendLine(" AND ")
                    sb.AppendLine("     Bunrei LIKE '%" & prmText.Replace("'", "''") & "%'")
                End If
            End If
            ' The ORDER BY sorts the whole UNION. Fix comes first, so teacher rows (0) come before
            ' fixed rows (1), and SortNo orders rows within the same teacher, item, NEN and Point.
            sb.AppendLine(" ORDER BY ")
            sb.AppendLine("      Fix")
            sb.AppendLine("     ,TeacherId ")
            sb.AppendLine("     ,KomokuId")
            sb.AppendLine("     ,NEN ")
            sb.AppendLine("     ,Point ")
            sb.AppendLine("     ,SortNo ")
            ' The caller, SelectList, disposes this table through its Using block.
            dt = _DB.Fill(sb.ToString())
            Return dt
        Catch ex As Exception
            Throw
        Finally
            _DB.Execute("DETACH fixdb", False)
        End Try
    End Function

    ''' <summary>
    ''' Fix = 1 items are skipped, so rows loaded from fixdb are never written through the item's
    ''' updateM_BUNREI.
    ''' </summary>
    Public Sub updateM_BUNREI()
        Try
            For Each item As TC_BUNREI In LIST
                If item.Fix <> 1 Then
                    item.updateM_BUNREI(_DB)
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns False without touching the database when prmBunrei is empty. Otherwise it returns
    ''' True if either table has an exact Bunrei match for the same KomokuId, NEN and Point. The
    ''' teacher comes from G_TeacherId, not from a parameter.
    ''' </summary>
    Public Shared Function DuplicateCheck(prmDB As clsDB, prmKomokuId As Integer, prmNEN As Integer, prmPoint As Integer, prmBunrei As String) As Boolean
        If String.IsNullOrEmpty(prmBunrei) Then
            Return False
        Else
            Try
                ' Uses the same attach/detach pairing as SelectData, but on prmDB.
                prmDB.Execute("ATTACH """ & ComShare.GL.Path.P_FixPass & """ AS fixdb", False)
                Dim dt As DataTable = Nothing
                Dim sb As New StringBuilder
                sb.AppendLine(" SELECT ")
                sb.AppendLine("      0 AS Fix")
                sb.AppendLine("     ,KomokuId")
                sb.AppendLine("     ,NEN")
                sb.AppendLine("     ,Point")
                sb.AppendLine("     ,Bunrei")
                sb.AppendLine("     ,Id")
                sb.AppendLine(" FROM ")
                sb.AppendLine("     M_BUNREI ")
                sb.AppendLine(" WHERE ")
                sb.AppendLine("     0 = 0 ")
                sb.AppendLine(" AND ")
                sb.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(ComShare.GL.clsGlobal.G_TeacherId))
                sb.AppendLine(" AND ")
                sb.AppendLine("     KomokuId = " & ComShare.clsUtil.gfncNullCnvInt(prmKomokuId.ToString()))
                sb.AppendLine(" AND ")
                sb.AppendLine("     NEN = " & ComShare.clsUtil.gfncNullCnvInt(prmNEN.ToString()))
                sb.AppendLine(" AND ")
                sb.AppendLine("     Point = " & ComShare.clsUtil.gfncNullCnvInt(prmPoint.ToString()))
                sb.AppendLine(" AND ")
                sb.AppendLine("     Bunrei = '" & prmBunrei.Replace("'", "''") & "'")
                ' Unlike SelectData, both halves are always queried here, and the fixed half is
                ' matched on KomokuId, NEN and Point only.
                sb.AppendLine("UNION ALL")
                sb.AppendLine(" SELECT ")
                sb.AppendLine("      1 AS Fix")
                sb.AppendLine("     ,KomokuId")
                sb.AppendLine("     ,NEN")
                sb.AppendLine("     ,Point")
                sb.AppendLine("     ,Bunrei")
                sb.AppendLine("     ,Id")
                sb.AppendLine(" FROM ")
                sb.AppendLine("      fixdb.S_DBUNREI ")
                sb.AppendLine(" WHERE ")
                sb.AppendLine("     0 = 0 ")
                sb.AppendLine(" AND ")
                sb.AppendLine("     KomokuId = " & ComShare.clsUtil.gfncNullCnvInt(prmKomokuId.ToString()))
                sb.AppendLine(" AND ")
                sb.AppendLine("     NEN = " & ComShare.clsUtil.gfncNullCnvInt(prmNEN.ToString()))
                sb.AppendLine(" AND ")
                sb.AppendLine("     Point = " & ComShare.clsUtil.gfncNullCnvInt(prmPoint.ToString()))
                sb.AppendLine(" AND ")
                sb.AppendLine("     Bunrei = '" & prmBunrei.Replace("'", "''") & "'")
                dt = prmDB.Fill(sb.ToString())
                If dt.Rows.Count > 0 Then Return True
                Return False
            Catch ex As Exception
                Throw
            Finally
                prmDB.Execute("DETACH fixdb", False)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Searches only the items already loaded in LIST, so Fix = 1 rows count as duplicates too.
    ''' TeacherId and Id are ignored, and Bunrei is compared with case-sensitive string equality.
    ''' </summary>
    Public Function DuplicateCheck(prmDB As clsDB, prmADD As TC_BUNREI) As Boolean
        For Each item As TC_BUNREI In LIST
            If item.KomokuId = prmADD.KomokuId AndAlso item.NEN = prmADD.NEN AndAlso item.Point = prmADD.Point AndAlso item.Bunrei = prmADD.Bunrei Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns MAX(Id) + 1 for the logged-in teacher. For example, Ids 3 and 8 give 9. Ids are
    ''' counted per teacher, so two teachers can get the same value.
    ''' </summary>
    Public Shared Function GetNextId(prmDB As clsDB) As Integer
        Dim nextId As Integer
        Dim sb As New StringBuilder
        nextId = 1
        sb.AppendLine("SELECT MAX(Id) AS Id")
        sb.AppendLine("FROM ")
        sb.AppendLine("    M_BUNREI")
        sb.AppendLine("WHERE")
        sb.AppendLine("    TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(ComShare.GL.clsGlobal.G_TeacherId))
        Using dt As DataTable = prmDB.Fill(sb.ToString())
            If dt.Rows.Count > 0 Then
                ' With no rows for the teacher, MAX returns a single NULL row. Its ToString is
                ' empty, so nextId stays at 1.
                Dim maxId As String = dt.Rows(0)("Id").ToString()
                If Not String.IsNullOrEmpty(maxId) Then nextId = CInt(maxId) + 1
            End If
        End Using
        Return nextId
    End Function

End Class
''-end- テーブル 所見文例 DAO -end-
