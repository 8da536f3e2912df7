' Keeps one teacher's M_TANGEN_HAI rows for the global G_Nendo and a given Nen in LIST; each row
' gives a subject, a unit code and three point values, Haiten1 to Haiten3. The constructor loads
' the list through SelectList and SelectData. FindData and SetData store the unit code in
' _FindStructure and then call LIST.FindAll with Find, so the code must be set before each search.
' The parameterless updateM_TANGEN_HAI writes every entry back. For each entry, the single-entry
' overload chooses INSERT or UPDATE by asking ExistData whether the key row is already stored.
Imports System.Text
Imports ComLib.DB
Imports ComLib.Util
Imports ComShare
Imports ComShare.GL
Imports ComShare.Sql

Public Class LIST_TC_TANGEN_HAI

    ''' <summary>
    ''' After loading, entries are in TangenCd order; SetData appends new codes at the end.
    ''' </summary>
    Public Property LIST() As List(Of TC_TANGEN_HAI)

    Private _DB As clsDB            'データベースアクセス用
    ''' <summary>
    ''' Unit code shared by the search methods and Find; a null or empty value matches every entry.
    ''' </summary>
    Private _FindStructure As FindStructure

    ''' <summary>
    ''' データアクセス用
    ''' </summary>
    ''' <param name="prmDB">データベースアクセス用</param>
    ''' <param name="prmTeacherId">教師ID</param>
    ''' <param name="prmNen">年</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            'DBの設定
            _DB = prmDB

            ' The list is filled during construction, and any query error propagates out of New.
            SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' 指定教師、指定学年でのリストを読込み
    ''' </summary>
    ''' <param name="prmTeacherId">教師ID</param>
    ''' <param name="prmNen">年</param>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            ' Each load starts from an empty list.
            LIST = New List(Of TC_TANGEN_HAI)

            Dim dt As DataTable = SelectData(prmTeacherId, prmNen)
            ' The DataTable is disposed after its rows are copied.
            Using dt
                For Each dr As DataRow In dt.Rows
                    Dim wkTANGEN_HAI As New TC_TANGEN_HAI

                    wkTANGEN_HAI.TeacherId = dr("TeacherId").ToString
                    wkTANGEN_HAI.Nen = gfncNullDefInt(dr("Nen").ToString)
                    wkTANGEN_HAI.SubjectCd = gfncNullDefInt(dr("SubjectCd").ToString)
                    wkTANGEN_HAI.TangenCd = dr("TangenCd").ToString
                    ' The point columns are read as strings and converted with gfncNullDefInt,
                    ' like the other numeric columns.
                    wkTANGEN_HAI.Haiten1 = gfncNullDefInt(dr("Haiten1").ToString)
                    wkTANGEN_HAI.Haiten2 = gfncNullDefInt(dr("Haiten2").ToString)
                    wkTANGEN_HAI.Haiten3 = gfncNullDefInt(dr("Haiten3").ToString)

                    LIST.Add(wkTANGEN_HAI)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 選択した教師、年に紐づく単元の読み込み
    ''' </summary>
    ''' <param name="prmTeacherId">教師ID</param>
    ''' <param name="prmNen">年</param>
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try
            Dim dt As DataTable = Nothing

            Dim sql As New StringBuilder

            sql.AppendLine(" SELECT ")
            sql.AppendLine("      TeacherId")
            sql.AppendLine("     ,Nen")
            sql.AppendLine("     ,SubjectCd")
            sql.AppendLine("     ,TangenCd")
            sql.AppendLine("     ,Haiten1")
            sql.AppendLine("     ,Haiten2")
            sql.AppendLine("     ,Haiten3")
            sql.AppendLine(" FROM ")
            sql.AppendLine("     M_TANGEN_HAI ")
            sql.AppendLine(" WHERE ")
            ' 0 = 0 lets each condition start with AND.
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " & gfncNullCnvStr(prmTeacherId))
            sql.AppendLine(" AND ")
            ' The year filter comes from the global G_Nendo, and the rows carry no Nendo column.
            ' InsertData and UpdateData read G_Nendo again, so a change to it between load and
            ' save writes the rows under the new year.
            sql.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " & gfncNullCnvInt(prmNen.ToString))
            sql.AppendLine(" ORDER BY ")
            ' Ordered by unit code only; SubjectCd is part of neither the sort nor the filter.
            sql.AppendLine("      TangenCd ")

            dt = _DB.Fill(sql.ToString)
            SelectData = dt
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 指定された単元コードのデータを抽出
    ''' </summary>
    ''' <param name="prmTangenCd">単元コード</param>
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmTangenCd As String) As TC_TANGEN_HAI
        Try
            _FindStructure.TangenCd = prmTangenCd

            ' With an empty or null code, every entry matches and the first is returned. With no
            ' match, a new empty TC_TANGEN_HAI is returned instead of Nothing.
            Dim alist As List(Of TC_TANGEN_HAI) = LIST.FindAll(AddressOf Find)
            If alist.Count = 0 Then
                FindData = New TC_TANGEN_HAI
            Else
                FindData = alist(0)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function Find(ByVal x As TC_TANGEN_HAI) As Boolean
        Try
            Dim rtn As Boolean
            ' Matching is by unit code alone. For example, "T01" keeps only entries whose TangenCd
            ' equals "T01", whatever their SubjectCd.
            If x.TangenCd = _FindStructure.TangenCd OrElse String.IsNullOrEmpty(_FindStructure.TangenCd) Then
                rtn = True
            Else
                rtn = False
            End If
            Return rtn
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' データのセット
    ''' </summary>
    ''' <param name="prmDAT">新規または更新データが入っているレコード</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal prmDAT As TC_TANGEN_HAI)
        ' Only the unit code is compared, so an entry with the same code but another SubjectCd
        ' counts as the same entry and is replaced.
        _FindStructure.TangenCd = prmDAT.TangenCd

        Dim aList As List(Of TC_TANGEN_HAI) = LIST.FindAll(AddressOf Find)
        If aList.Count = 0 Then
            ' New codes are appended without any added flag; the database write later decides
            ' between insert and update.
            LIST.Add(prmDAT)
        Else
            ' The list slot is replaced by prmDAT itself rather than having values copied into it,
            ' so a caller holding the old entry no longer sees what the list contains.
            LIST(LIST.IndexOf(aList(0))) = prmDAT
        End If
    End Sub

    ''' <summary>
    ''' LISTの内容からデータベースの内容を更新
    ''' </summary>
    ''' <remarks></remarks>
    ''' <see>単元 / テスト配点設定設定</see>
    Public Sub updateM_TANGEN_HAI()
        Try
            ' Every entry is written, changed or not, and afterwards the list is neither pruned
            ' nor reloaded.
            For Each wkTANGEN_HAI As TC_TANGEN_HAI In LIST
                updateM_TANGEN_HAI(wkTANGEN_HAI)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 要素をデータベースの内容を更新
    ''' </summary>
    ''' <param name="prmDAT">新規または更新データが入っているレコード</param>
    ''' <remarks></remarks>
    Public Sub updateM_TANGEN_HAI(ByVal prmDAT As TC_TANGEN_HAI)
        Try
            ' Each entry takes two round trips: a SELECT on the key, then an INSERT or an UPDATE.
            ' The key is TeacherId, G_Nendo, Nen and TangenCd.
            If ExistData(prmDAT) = False Then
                InsertData(prmDAT)
            Else
                UpdateData(prmDAT)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データが存在するかを調査する
    ''' </summary>
    ''' <param name="prmDAT">新規または更新データが入っているレコード</param>
    ''' <remarks></remarks>
    Private Function ExistData(ByVal prmDAT As TC_TANGEN_HAI) As Boolean
        Dim rtn As Boolean = False
        Try
            Dim sql As New StringBuilder
            sql.AppendLine(" SELECT ")
            sql.AppendLine("      TeacherId ")
            sql.AppendLine(" FROM ")
            sql.AppendLine("     M_TANGEN_HAI ")
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " & gfncNullCnvStr(prmDAT.TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " & gfncNullCnvInt(prmDAT.Nen.ToString))
            sql.AppendLine(" AND ")
            ' SubjectCd is not in the key, so an entry whose subject changed still finds and
            ' updates its stored row.
            sql.AppendLine("     TangenCd = " & gfncNullCnvStr(prmDAT.TangenCd))

            Using dt As DataTable = _DB.Fill(sql.ToString)
                ' Any row counts, so more than one row for the key also gives True.
                rtn = dt.Rows.Count > 0
            End Using
        Catch ex As Exception
            Throw
        End Try

        Return rtn
    End Function

    ''' <summary>
    ''' データの挿入
    ''' </summary>
    ''' <param name="prmDAT">新規または更新データが入っているレコード</param>
    ''' <remarks></remarks>
    Private Sub InsertData(ByVal prmDAT As TC_TANGEN_HAI)
        Try
            Dim sql As New StringBuilder
            sql.AppendLine(" INSERT INTO M_TANGEN_HAI ( ")
            sql.AppendLine("      TeacherId ")
            sql.AppendLine("     ,Nendo ")
            sql.AppendLine("     ,Nen ")
            sql.AppendLine("     ,SubjectCd")
            sql.AppendLine("     ,TangenCd")
            sql.AppendLine("     ,Haiten1")
            sql.AppendLine("     ,Haiten2")
            sql.AppendLine("     ,Haiten3")
            sql.AppendLine(" ) VALUES ( ")
            sql.AppendLine("      " & gfncNullCnvStr(prmDAT.TeacherId))
            ' Nendo is not held by the entry; it is taken from G_Nendo at write time.
            sql.AppendLine("     ," & gfncNullCnvInt(G_Nendo.ToString))
            sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.Nen.ToString))
            sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.SubjectCd.ToString))
            sql.AppendLine("     ," & gfncNullCnvStr(prmDAT.TangenCd))
            sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.Haiten1.ToString))
            sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.Haiten2.ToString))
            sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.Haiten3.ToString))
            sql.AppendLine(" ) ")
            _DB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データの更新
    ''' </summary>
    ''' <param name="prmDAT">新規または更新データが入っているレコード</param>
    ''' <remarks></remarks>
    Private Sub UpdateData(ByVal prmDAT As TC_TANGEN_HAI)
        Try
            Dim sql As New StringBuilder
            ' Only the subject and the three point values are overwritten; the key columns in the
            ' WHERE clause stay as they are.
            sql.AppendLine(" UPDATE M_TANGEN_HAI SET ")
            sql.AppendLine("      SubjectCd = " & gfncNullCnvInt(prmDAT.SubjectCd.ToString))
            sql.AppendLine("     ,Haiten1 = " & gfncNullCnvInt(prmDAT.Haiten1.ToString))
            sql.AppendLine("     ,Haiten2 = " & gfncNullCnvInt(prmDAT.Haiten2.ToString))
            sql.AppendLine("     ,Haiten3 = " & gfncNullCnvInt(prmDAT.Haiten3.ToString))
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " & gfncNullCnvStr(prmDAT.TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " & gfncNullCnvInt(prmDAT.Nen.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     TangenCd = " & gfncNullCnvStr(prmDAT.TangenCd))
            _DB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Held as a structure field, so setting TangenCd changes the instance that Find reads.
    ''' </summary>
    Private Structure FindStructure
        Public TangenCd As String
    End Structure
End Class
