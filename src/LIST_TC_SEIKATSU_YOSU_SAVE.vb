' Keeps an in-memory list of TC_SEIKATSU_YOSU_SAVE items, loads it from M_SEIKATSU_YOSU_SAVE
' (optionally joined to M_SYOSIKI) or from S_SEIKATSU_YOSU_DEFAULT, lets callers filter, count,
' reorder and copy items, and writes it back by delete-then-insert. Some loaders assign a new list
' to LIST and others clear or trim the existing one before appending rows in the query's ORDER BY
' order. The search methods share the _FindStructure field: each one sets all three criteria and
' then runs LIST.FindAll with the Find predicate, which reads them. _DB is set only by the
' parameterized constructor and SelectKomu and is read only by SelectKomu and SelectData; every
' other database method takes the connection object as an argument.
Option Strict Off
Imports ComLib

Public Class LIST_TC_SEIKATSU_YOSU_SAVE
    ''' <summary>
    ''' Public so callers can read and edit items directly; SelectKomu, SelectList and SelectListEx
    ''' assign a new list, so a reference taken earlier stops reflecting LIST after those calls,
    ''' while LoadData and LoadDefault change the existing list in place.
    ''' </summary>
    Public Property LIST As List(Of TC_SEIKATSU_YOSU_SAVE)
    ''' <summary>
    ''' Connection kept for SelectData; stays Nothing after the parameterless constructor, so only
    ''' SelectKomu may run on such an instance before it is set.
    ''' </summary>
    Private _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    ''' Starts with an empty list so the Find, Load and count methods can run before anything is
    ''' loaded.
    ''' </summary>
    Public Sub New()
        LIST = New List(Of TC_SEIKATSU_YOSU_SAVE)
    End Sub

    ''' <summary>
    ''' Stores the connection first because SelectList reaches it through SelectData; any exception
    ''' is rethrown unchanged, so no partially built instance is returned.
    ''' </summary>
    Public Sub New(prmDB As ComLib.DB.clsDB, prmTeacherId As String, prmNen As Integer)
        Try
            _DB = prmDB
            SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Also stores prmDB in _DB, so a later SelectList path uses the same connection. The teacher
    ''' id argument fills the SyoshikiMei condition, and rows are mapped to objects by
    ''' ComLib.SqlSupporter.CreateObject instead of the field-by-field copying used by the other
    ''' loaders.
    ''' </summary>
    Public Sub SelectKomu(prmDB As ComLib.DB.clsDB, prmTeacherId As String, prmNen As Integer)
        _DB = prmDB

        LIST = New List(Of TC_SEIKATSU_YOSU_SAVE)
        Dim sql As New ComLib.StringBuilderEx
        With sql
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM")
            .AppendLine("    M_SEIKATSU_YOSU_SAVE")
            .AppendLine("WHERE")
            ' Values go through StringBuilderEx's {0} placeholder rather than being concatenated
            ' into the text, unlike the Text.StringBuilder queries below.
            .AppendLine("    SyoshikiMei = {0}", prmTeacherId)
            .AppendLine("AND Nen = {0}", prmNen)
            .AppendLine("ORDER BY")
            .AppendLine("    Gaki")
            .AppendLine("   ,Sort")
        End With

        Using dtTmp As DataTable = _DB.Fill(sql.ToString)
            For Each dr As DataRow In dtTmp.Rows
                Dim objVal = CType(ComLib.SqlSupporter.CreateObject(GetType(TC_SEIKATSU_YOSU_SAVE), dtTmp, dr), TC_SEIKATSU_YOSU_SAVE)
                LIST.Add(objVal)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Builds a new LIST from SelectData; numeric columns are read as text and passed through
    ''' gfncNullDefInt, while TeacherId and SyoshikiMei come from the M_SYOSIKI side of the join.
    ''' </summary>
    Private Sub SelectList(prmTeacherId As String, prmNen As Integer)
        Try
            'データ取得
            LIST = New List(Of TC_SEIKATSU_YOSU_SAVE)
            Using dtTmp As DataTable = SelectData(prmTeacherId, prmNen)
                For Each dr As DataRow In dtTmp.Rows
                    Dim objVal As New TC_SEIKATSU_YOSU_SAVE

                    objVal.TeacherId = dr("TeacherId").ToString
                    objVal.SyoshikiMei = dr("SyoshikiMei").ToString
                    objVal.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    objVal.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString)
                    objVal.RenNo = ComShare.clsUtil.gfncNullDefInt(dr("RenNo").ToString)
                    objVal.Komoku = dr("Komoku").ToString
                    objVal.FontSize = ComShare.clsUtil.gfncNullDefInt(dr("FontSize").ToString)
                    objVal.Yosu = dr("Yosu").ToString
                    objVal.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString)
                    objVal.Sort = ComShare.clsUtil.gfncNullDefInt(dr("Sort").ToString)

                    LIST.Add(objVal)
                Next
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The inner join keeps only save rows whose SyoshikiMei has an M_SYOSIKI row for this teacher
    ''' and Nendo; if several such M_SYOSIKI rows share one SyoshikiMei, each save row comes back
    ''' once per match.
    ''' </summary>
    Private Function SelectData(prmTeacherId As String, prmNen As Integer) As DataTable
        Try
            Dim dtTmp As DataTable = Nothing
            Dim sql As New Text.StringBuilder
            With sql
                .AppendLine(" SELECT ")
                .AppendLine("      A.TeacherId ")
                .AppendLine("     ,A.SyoshikiMei ")
                .AppendLine("     ,B.Nen ")
                .AppendLine("     ,B.Gaki ")
                .AppendLine("     ,B.RenNo ")
                .AppendLine("     ,B.Komoku ")
                .AppendLine("     ,B.FontSize")
                .AppendLine("     ,B.Yosu ")
                .AppendLine("     ,B.HyojiFlg ")
                .AppendLine("     ,B.Sort ")
                .AppendLine(" FROM ")
                .AppendLine("     M_SYOSIKI A ")
                .AppendLine(" INNER JOIN ")
                .AppendLine("     M_SEIKATSU_YOSU_SAVE B ")
                .AppendLine(" ON ")
                .AppendLine("     A.SyoshikiMei = B.SyoshikiMei ")
                .AppendLine(" WHERE ")
                ' The always-true 0 = 0 lets every real condition start with AND.
                .AppendLine("     0 = 0 ")
                .AppendLine(" AND ")
                .AppendLine("     A.TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
                .AppendLine(" AND ")
                ' Nendo is not a parameter but read from ComShare.GL.clsGlobal.G_Nendo, so the
                ' result depends on that global at call time.
                .AppendLine("     A.Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
                .AppendLine(" AND ")
                .AppendLine("     B.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString))
                .AppendLine(" ORDER BY ")
                .AppendLine("      A.TeacherId ")
                .AppendLine("     ,A.SyoshikiMei ")
                .AppendLine("     ,B.Nen ")
                .AppendLine("     ,B.Gaki ")
                .AppendLine("     ,B.Sort ")
                .AppendLine("     ,B.RenNo ")
            End With
            dtTmp = _DB.Fill(sql.ToString)
            Return dtTmp
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Search criteria read by Find; a member set to -1 matches any value of that field.
    ''' </summary>
    Private Structure FindStructure
        Public Nen As Integer
        Public Gaki As Integer
        Public RenNo As Integer
    End Structure
    ''' <summary>
    ''' Being a field rather than a Find argument, the criteria must all be set before each FindAll
    ''' call, which is why every search method assigns all three members even when unused.
    ''' </summary>
    Private _FindStructure As New FindStructure

    ''' <summary>
    ''' Nen and RenNo are set to -1, so only Gaki filters. Example: items (Nen 1, Gaki 2), (Nen 3,
    ''' Gaki 2), (Nen 1, Gaki 1) with prmGaki 2 return the first two in list order; prmGaki -1
    ''' returns every item.
    ''' </summary>
    Public Function FindList(prmGaki As Integer) As List(Of TC_SEIKATSU_YOSU_SAVE)
        Try
            ''nen判定無し
            _FindStructure.Nen = -1

            _FindStructure.Gaki = prmGaki

            _FindStructure.RenNo = -1

            Return LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns a new list holding the same item objects as LIST, so edits to the returned items
    ''' change LIST; CopyPreviousGaki and GetDisplayCount rely on this.
    ''' </summary>
    Public Function FindListEx(prmNen As Integer, prmGaki As Integer) As List(Of TC_SEIKATSU_YOSU_SAVE)
        Try
            _FindStructure.Nen = prmNen

            _FindStructure.Gaki = prmGaki

            _FindStructure.RenNo = -1

            Return LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Never returns Nothing: with no match a fresh object is returned, and with duplicate (Nen,
    ''' Gaki, RenNo) keys the one earliest in LIST wins.
    ''' </summary>
    Public Function FindData(prmNen As Integer, prmGaki As Integer, prmRenNo As Integer) As TC_SEIKATSU_YOSU_SAVE
        Try
            _FindStructure.Nen = prmNen

            _FindStructure.Gaki = prmGaki

            _FindStructure.RenNo = prmRenNo

            Dim lst = LIST.FindAll(AddressOf Find)
            If lst.Count = 0 Then
                Return New TC_SEIKATSU_YOSU_SAVE
            End If
            Return lst(0)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Nen is ignored, so the first item in LIST order with this Gaki and RenNo is returned,
    ''' whichever Nen it has.
    ''' </summary>
    Public Function FindData(prmGaki As Integer, prmRenNo As Integer) As TC_SEIKATSU_YOSU_SAVE
        Try
            ''nen判定無し
            _FindStructure.Nen = -1

            _FindStructure.Gaki = prmGaki

            _FindStructure.RenNo = prmRenNo

            Dim lst = LIST.FindAll(AddressOf Find)
            If lst.Count = 0 Then
                Return New TC_SEIKATSU_YOSU_SAVE
            End If
            Return lst(0)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each field passes when it equals the criterion or the criterion is -1. Example: criteria
    ''' (Nen -1, Gaki 2, RenNo 5) accept an item (3, 2, 5) and reject (3, 2, 4).
    ''' </summary>
    Private Function Find(ByVal x As TC_SEIKATSU_YOSU_SAVE) As Boolean
        Try
            If (x.Nen = _FindStructure.Nen OrElse _FindStructure.Nen = -1) AndAlso
               (x.Gaki = _FindStructure.Gaki OrElse _FindStructure.Gaki = -1) AndAlso
                (x.RenNo = _FindStructure.RenNo OrElse _FindStructure.RenNo = -1) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Shared, so it touches only the database: every stored row for the SyoshikiMei is removed
    ''' across all Nen, through ExecuteServer rather than the Execute used by Save, and LIST is left
    ''' unchanged.
    ''' </summary>
    Public Shared Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB, ByVal SyoshikiMei As String)
        Try
            Dim sqlDel As New Text.StringBuilder
            sqlDel.AppendLine(" DELETE FROM M_SEIKATSU_YOSU_SAVE ")
            sqlDel.AppendLine(" WHERE ")
            sqlDel.AppendLine("     0 = 0 ")
            sqlDel.AppendLine(" AND ")
            sqlDel.AppendLine("     SyoshikiMei = " & ComShare.clsUtil.gfncNullCnvStr(SyoshikiMei))

            prmDB.ExecuteServer(sqlDel.ToString)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' With both prmNen and prmGaki at -1, LIST is emptied and refilled with every default row.
    ''' Otherwise only items matching the given Nen/Gaki (-1 as wildcard) are removed and the
    ''' defaults for that scope are appended at the end. Example: (db, 2, 1, "X") drops items of Nen
    ''' 2 Gaki 1 and appends the Nen 2 Gaki 1 defaults, keeping all other items.
    ''' </summary>
    Public Sub LoadDefault(ByVal DB As ComLib.DB.clsDB, Optional prmNen As Integer = -1, Optional prmGaki As Integer = -1, Optional prmSyosikiNm As String = "")
        If prmNen = -1 AndAlso prmGaki = -1 Then
            LIST.Clear()
        Else
            ' Two Integer arguments select the private in-memory overload, not the shared database
            ' DeleteData.
            DeleteData(prmNen, prmGaki)
        End If


        Try
            Dim sql As New Text.StringBuilder
            sql.AppendLine(" SELECT ")
            sql.AppendLine("      Nen ")
            sql.AppendLine("     ,Gaki ")
            sql.AppendLine("     ,RenNo ")
            sql.AppendLine("     ,Komoku ")
            sql.AppendLine("     ,Yosu")
            sql.AppendLine("     ,HyojiFlg ")
            sql.AppendLine("     ,Sort ")
            sql.AppendLine(" FROM ")
            sql.AppendLine("     S_SEIKATSU_YOSU_DEFAULT")
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            ' Each filter is added only when its argument is not -1, matching the scope removed
            ' from LIST above.
            If prmNen <> -1 Then
                sql.AppendLine(" AND")
                sql.AppendLine("     Nen = " & prmNen.ToString)
            End If
            If prmGaki <> -1 Then
                sql.AppendLine(" AND")
                sql.AppendLine("     Gaki = " & prmGaki.ToString)
            End If
            sql.AppendLine(" ORDER BY ")
            sql.AppendLine("      Nen ")
            sql.AppendLine("     ,Gaki ")
            sql.AppendLine("     ,Sort ")
            sql.AppendLine("     ,RenNo ")

            Using dtTmp As DataTable = DB.Fill(sql.ToString)
                For Each dr As DataRow In dtTmp.Rows
                    Dim temp As New TC_SEIKATSU_YOSU_SAVE
                    ' The default table has no identity columns, so both TeacherId and SyoshikiMei
                    ' take the given name.
                    temp.TeacherId = prmSyosikiNm
                    temp.SyoshikiMei = prmSyosikiNm
                    temp.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    temp.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString)
                    temp.RenNo = ComShare.clsUtil.gfncNullDefInt(dr("RenNo").ToString)
                    temp.Komoku = dr("Komoku").ToString
                    ' The default query selects no FontSize column, so every default item gets 9.
                    temp.FontSize = 9
                    temp.Yosu = dr("Yosu").ToString
                    temp.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString)
                    temp.Sort = ComShare.clsUtil.gfncNullDefInt(dr("Sort").ToString)

                    LIST.Add(temp)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the contents of LIST with every Nen and Gaki stored for one SyoshikiMei; TeacherId
    ''' and SyoshikiMei are not read from the row and keep whatever a new TC_SEIKATSU_YOSU_SAVE
    ''' holds.
    ''' </summary>
    Public Sub LoadData(ByVal DB As ComLib.DB.clsDB, ByVal strSyoshikiMei As String)
        LIST.Clear()

        Try
            Dim sql As New Text.StringBuilder
            sql.AppendLine(" SELECT ")
            sql.AppendLine("      Nen ")
            sql.AppendLine("     ,Gaki ")
            sql.AppendLine("     ,RenNo ")
            sql.AppendLine("     ,Komoku ")
            ' Checking for the FontSize column lets this query run against a table without it; in
            ' that case every item gets FontSize 0.
            If DB.IsExistColumn("M_SEIKATSU_YOSU_SAVE", "FontSize") = True Then
                sql.AppendLine("     ,FontSize")
            Else
                sql.AppendLine("     ,0 AS FontSize")
            End If
            sql.AppendLine("     ,Yosu")
            sql.AppendLine("     ,HyojiFlg ")
            sql.AppendLine("     ,Sort ")
            sql.AppendLine(" FROM ")
            sql.AppendLine("     M_SEIKATSU_YOSU_SAVE")
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND")
            ' Single quotes are doubled so the name stays one SQL string literal.
            sql.AppendLine("     SyoshikiMei = '" & Replace(strSyoshikiMei, "'", "''") & "'")
            sql.AppendLine(" ORDER BY ")
            sql.AppendLine("      Nen ")
            sql.AppendLine("     ,Gaki ")
            sql.AppendLine("     ,Sort ")
            sql.AppendLine("     ,RenNo ")

            Using dtTmp As DataTable = DB.Fill(sql.ToString)
                For Each dr As DataRow In dtTmp.Rows
                    Dim temp As New TC_SEIKATSU_YOSU_SAVE
                    temp.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    temp.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString)
                    temp.RenNo = ComShare.clsUtil.gfncNullDefInt(dr("RenNo").ToString)
                    temp.Komoku = dr("Komoku").ToString
                    temp.FontSize = ComShare.clsUtil.gfncNullDefInt(dr("FontSize").ToString)
                    temp.Yosu = dr("Yosu").ToString
                    temp.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString)
                    temp.Sort = ComShare.clsUtil.gfncNullDefInt(dr("Sort").ToString)

                    LIST.Add(temp)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Like SelectList but filters M_SEIKATSU_YOSU_SAVE by SyoshikiMei directly with no M_SYOSIKI
    ''' join or Nendo condition, and sets both id fields to the given name.
    ''' </summary>
    Public Sub SelectListEx(prmDB As ComLib.DB.clsDB, prmSyosikiNm As String, prmNen As Integer)
        Try
            'データ取得
            LIST = New List(Of TC_SEIKATSU_YOSU_SAVE)
            Using dtTmp As DataTable = SelectDataEx(prmDB, prmSyosikiNm, prmNen)
                For Each dr As DataRow In dtTmp.Rows
                    Dim objVal As New TC_SEIKATSU_YOSU_SAVE

                    objVal.TeacherId = prmSyosikiNm
                    objVal.SyoshikiMei = prmSyosikiNm
                    objVal.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    objVal.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString)
                    objVal.RenNo = ComShare.clsUtil.gfncNullDefInt(dr("RenNo").ToString)
                    objVal.Komoku = dr("Komoku").ToString
                    objVal.FontSize = ComShare.clsUtil.gfncNullDefInt(dr("FontSize").ToString)
                    objVal.Yosu = dr("Yosu").ToString
                    objVal.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString)
                    objVal.Sort = ComShare.clsUtil.gfncNullDefInt(dr("Sort").ToString)

                    LIST.Add(objVal)
                Next
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Uses the passed connection, not _DB, so it works on an instance made with the parameterless
    ''' constructor.
    ''' </summary>
    Private Function SelectDataEx(prmDB As ComLib.DB.clsDB, prmSyosikiNm As String, prmNen As Integer) As DataTable
        Try
            Dim dtTmp As DataTable = Nothing
            Dim sql As New Text.StringBuilder
            With sql
                .AppendLine(" SELECT ")
                .AppendLine("      B.Nen ")
                .AppendLine("     ,B.Gaki ")
                .AppendLine("     ,B.RenNo ")
                .AppendLine("     ,B.Komoku ")
                .AppendLine("     ,B.FontSize ")
                .AppendLine("     ,B.Yosu ")
                .AppendLine("     ,B.HyojiFlg ")
                .AppendLine("     ,B.Sort ")
                .AppendLine(" FROM ")
                .AppendLine("     M_SEIKATSU_YOSU_SAVE B ")
                .AppendLine(" WHERE ")
                .AppendLine("     0 = 0 ")
                .AppendLine(" AND ")
                .AppendLine("     B.SyoshikiMei = " & ComShare.clsUtil.gfncNullCnvStr(prmSyosikiNm))
                .AppendLine(" AND ")
                .AppendLine("     B.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString))
                .AppendLine(" ORDER BY ")
                .AppendLine("      B.Nen ")
                .AppendLine("     ,B.Gaki ")
                .AppendLine("     ,B.Sort ")
                .AppendLine("     ,B.RenNo ")
            End With
            dtTmp = prmDB.Fill(sql.ToString)
            Return dtTmp
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Counts only items whose HyojiFlg is exactly 1. Example: three items of Nen 1, Gaki 2 with
    ''' HyojiFlg 1, 0, 1 give 2.
    ''' </summary>
    Public Function GetDisplayCount(intNen As Integer, intGaki As Integer) As Integer
        Dim intCnt As Integer = 0
        For Each work As TC_SEIKATSU_YOSU_SAVE In FindListEx(intNen, intGaki)
            If work.HyojiFlg = 1 Then
                intCnt += 1
            End If
        Next

        Return intCnt
    End Function

    ''' <summary>
    ''' Works only on LIST, never the database. Walking backwards keeps the indexes still to visit
    ''' valid after RemoveAt; going forward, the item after each removed one would shift into the
    ''' current index and be skipped.
    ''' </summary>
    Private Sub DeleteData(prmNen As Integer, prmGaki As Integer)
        For index As Integer = LIST.Count - 1 To 0 Step -1
            If (LIST(index).Nen = prmNen OrElse prmNen = -1) AndAlso (LIST(index).Gaki = prmGaki OrElse prmGaki = -1) Then
                LIST.RemoveAt(index)
            End If
        Next
    End Sub

    ''' <summary>
    ''' 前期コピー
    ''' </summary>
    Public Sub CopyPreviousGaki(prmNen As Integer, prmGaki As Integer)
        ' For each item of (prmNen, prmGaki), the item of the same Nen and RenNo in Gaki prmGaki -
        ' 1 supplies its values; for example (Nen 1, Gaki 2, RenNo 3) takes them from (1, 1, 3).
        ' The items are changed in place through the references FindListEx returns.
        For Each temp As TC_SEIKATSU_YOSU_SAVE In FindListEx(prmNen, prmGaki)
            Dim previous As TC_SEIKATSU_YOSU_SAVE = FindData(prmNen, prmGaki - 1, temp.RenNo)
            ' With no previous-term item, FindData returns a new one with Nen -1; the item keeps
            ' its own values.
            If previous.Nen = -1 Then Continue For

            ' Only these five fields are copied; Nen, Gaki, RenNo and the id fields keep their own
            ' values.
            temp.HyojiFlg = previous.HyojiFlg
            temp.Komoku = previous.Komoku
            temp.FontSize = previous.FontSize
            temp.Yosu = previous.Yosu
            temp.Sort = previous.Sort
        Next

        ' The copied Sort values can change the order, so the group is reordered afterwards.
        Sort(prmNen, prmGaki)
    End Sub

    ''' <summary>
    ''' Exchange sort by Sort limited to items of one Nen and Gaki; only positions those items hold
    ''' are swapped, so other items stay put. Example: positions 0 (group, Sort 3), 1 (other group),
    ''' 2 (group, Sort 1) end with Sort 1 at 0 and Sort 3 at 2, position 1 untouched.
    ''' </summary>
    Public Sub Sort(prmNen As Integer, prmGaki As Integer)
        For index As Integer = 0 To LIST.Count - 1
            If LIST(index).Nen <> prmNen OrElse LIST(index).Gaki <> prmGaki Then
                Continue For
            End If

            For index2 As Integer = index + 1 To LIST.Count - 1
                If LIST(index2).Nen <> prmNen OrElse LIST(index2).Gaki <> prmGaki Then
                    Continue For
                End If

                Dim temp = LIST(index)
                Dim temp2 = LIST(index2)

                If (temp.Sort > temp2.Sort) Then
                    LIST(index) = temp2
                    LIST(index2) = temp
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Deletes every stored row of strSyoshikiMei across all Nen, then inserts each LIST item under
    ''' strSyoshikiMei, whatever SyoshikiMei the item itself carries.
    ''' </summary>
    Public Sub Save(ByVal prmDB As ComLib.DB.clsDB, ByVal strSyoshikiMei As String)
        'delete and insert
        Try
            Dim sql As New Text.StringBuilder
            With sql
                .AppendLine(" DELETE FROM M_SEIKATSU_YOSU_SAVE")
                .AppendLine(" WHERE")
                .AppendLine("     0 = 0")
                .AppendLine(" AND")
                .AppendLine("     SyoshikiMei = '" & Replace(strSyoshikiMei, "'", "''") & "'")
            End With
            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try

        ' One INSERT per item; if one throws, the loop stops and later items are not inserted.
        For Each temp In LIST
            Dim sql As New Text.StringBuilder
            With sql
                .AppendLine(" INSERT INTO M_SEIKATSU_YOSU_SAVE (")
                .AppendLine("      SyoshikiMei")
                .AppendLine("     ,Nen ")
                .AppendLine("     ,Gaki ")
                .AppendLine("     ,RenNo ")
                .AppendLine("     ,Komoku ")
                .AppendLine("     ,FontSize")
                .AppendLine("     ,Yosu")
                .AppendLine("     ,HyojiFlg ")
                .AppendLine("     ,Sort ")
                .AppendLine(") VALUES (")
                .AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(strSyoshikiMei))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(temp.Nen.ToString))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(temp.Gaki.ToString))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(temp.RenNo.ToString))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(temp.Komoku))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(temp.FontSize.ToString))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(temp.Yosu))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(temp.HyojiFlg.ToString))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(temp.Sort.ToString))
                .AppendLine(" )")
            End With

            Try
                prmDB.Execute(sql.ToString, False)
            Catch ex As Exception
                Throw
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Deletes only rows of this SyoshikiMei and Nen yet inserts every LIST item whatever its Nen,
    ''' so LIST is expected to hold only intNen items, as SelectKomu or SelectListEx load for that
    ''' Nen.
    ''' </summary>
    Public Sub Save(ByVal prmDB As ComLib.DB.clsDB, ByVal strTeacherId As String, ByVal intNen As Integer)
        'delete and insert
        Try
            Dim sql As New ComLib.StringBuilderEx
            With sql
                .AppendLine("DELETE FROM M_SEIKATSU_YOSU_SAVE")
                .AppendLine("WHERE")
                .AppendLine("    SyoshikiMei = {0}", strTeacherId)
                .AppendLine("AND Nen = {0}", intNen)
            End With
            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try

        For Each temp In LIST
            Dim sql As New Text.StringBuilder
            With sql
                .AppendLine(" INSERT INTO M_SEIKATSU_YOSU_SAVE (")
                .AppendLine("      SyoshikiMei")
                .AppendLine("     ,Nen ")
                .AppendLine("     ,Gaki ")
                .AppendLine("     ,RenNo ")
                .AppendLine("     ,Komoku ")
                .AppendLine("     ,FontSize")
                .AppendLine("     ,Yosu")
                .AppendLine("     ,HyojiFlg ")
                .AppendLine("     ,Sort ")
                .AppendLine(") VALUES (")
                .AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(strTeacherId))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(temp.Nen.ToString))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(temp.Gaki.ToString))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(temp.RenNo.ToString))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(temp.Komoku))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(temp.FontSize.ToString))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(temp.Yosu))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(temp.HyojiFlg.ToString))
                .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(temp.Sort.ToString))
                .AppendLine(" )")
            End With

            Try
                prmDB.Execute(sql.ToString, False)
            Catch ex As Exception
                Throw
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Counts visible (HyojiFlg = 1) items of a Gaki across every Nen in LIST, unlike
    ''' GetDisplayCount, which also filters by Nen.
    ''' </summary>
    Public Function DisplayKomokuCount(ByVal intGaki As Integer) As Integer
        Dim cnt As Integer = 0
        For Each work As TC_SEIKATSU_YOSU_SAVE In LIST
            If work.Gaki = intGaki AndAlso work.HyojiFlg = 1 Then
                cnt += 1
            End If
        Next
        Return cnt
    End Function
End Class
