''' <summary>
''' Holds an in-memory list of per-year, per-term subject records and moves it between the database
''' and the caller. LoadDefault fills or partly refreshes the list from the default table, and
''' LoadData replaces it with the rows saved under one form name. Save writes the whole list back
''' under a form name by deleting and then reinserting. The search methods filter the list through
''' one private predicate that reads its criteria from a shared structure, where -1 in any criterion
''' matches every value. CopyPreviousGaki edits records found in the list, and Save later writes the
''' list as it then stands.
''' </summary>
Public Class LIST_TC_TOKUGAKU_YOSU_SUBJECT_SAVE

    ''' <summary>
    ''' Created empty by the constructor; the load methods clear and refill this same list object
    ''' rather than replacing it.
    ''' </summary>
    Public Property LIST() As List(Of TC_TOKUGAKU_YOSU_SUBJECT_SAVE)

    Private _DB As ComLib.DB.clsDB = Nothing

#Region "検索用構造体"
    ''' <summary>
    ''' 検索用構造体
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure FindStructure
        ''' <summary>
        ''' A value of -1 in any of these fields turns that criterion off in Find.
        ''' </summary>
        Dim Nen As Integer
        Dim Gaki As Integer
        Dim SubjectCd As Integer
    End Structure
    ''' <summary>
    ''' Criteria read by Find, which has no parameters for them; every search method sets all three
    ''' fields right before FindAll, because any field left over from an earlier search would still
    ''' filter the result.
    ''' </summary>
    Private _FindStructure As FindStructure
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Me.LIST = New List(Of TC_TOKUGAKU_YOSU_SUBJECT_SAVE)
    End Sub
#End Region

#Region "FindList(科目Cdを指定)"
    ''' <summary>
    ''' 学期を条件にデータを取得
    ''' </summary>
    ''' <param name="prmGaki">学期</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmGaki As Integer) As List(Of TC_TOKUGAKU_YOSU_SUBJECT_SAVE)
        Try
            ' Passing -1 as the subject code returns every subject of the term, and because the
            ' overload also sets the year to -1 it returns them for all years.
            Return FindList(prmGaki, -1)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 学期と科目コードを条件にデータを取得
    ''' </summary>
    ''' <param name="prmGaki">学期</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of TC_TOKUGAKU_YOSU_SUBJECT_SAVE)
        Try
            ' The year is fixed to -1, so for example FindList(2, 5) returns subject 5 of term 2
            ' for every year.
            _FindStructure.Nen = -1
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd

            Return Me.LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 年と学期を条件にデータを取得
    ''' </summary>
    ''' <param name="prmNen">年</param>
    ''' <param name="prmGaki">学期</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindListEx(ByVal prmNen As Integer, ByVal prmGaki As Integer) As List(Of TC_TOKUGAKU_YOSU_SUBJECT_SAVE)
        Try
            _FindStructure.Nen = prmNen
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = -1

            ' For example, FindListEx(3, 1) returns every subject of year 3, term 1, since the
            ' subject code is set to -1.
            Return Me.LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Find(データ取得)"
    ''' <summary>
    ''' データの取得
    ''' </summary>
    ''' <param name="prmNen">年</param>
    ''' <param name="prmGaki">学期</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As TC_TOKUGAKU_YOSU_SUBJECT_SAVE
        Try
            _FindStructure.Nen = prmNen
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd

            Dim uc As List(Of TC_TOKUGAKU_YOSU_SUBJECT_SAVE) = Me.LIST.FindAll(AddressOf Find)
            ' When nothing matches, a fresh record is returned instead of Nothing; LoadData and
            ' CopyPreviousGaki treat a result whose Nen is -1 as not found.
            If uc.Count = 0 Then
                Return New TC_TOKUGAKU_YOSU_SUBJECT_SAVE
            Else
                ' With several matches, only the first one in list order is returned.
                Return uc(0)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Find構文用"
    ''' <summary>
    ''' データパラメータ
    ''' </summary>
    ''' <param name="x"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Find(ByVal x As TC_TOKUGAKU_YOSU_SUBJECT_SAVE) As Boolean
        Try
            ' Each criterion passes when the record's value equals it or the criterion is -1; for
            ' example, criteria (-1, 2, -1) accept every record of term 2.
            If (x.Nen = _FindStructure.Nen OrElse _FindStructure.Nen = -1) _
                AndAlso (x.Gaki = _FindStructure.Gaki OrElse _FindStructure.Gaki = -1) _
                AndAlso (x.SubjectCd = _FindStructure.SubjectCd OrElse _FindStructure.SubjectCd = -1) Then Return True

            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "LoadDefault(DBから読み込み)"
    ''' <summary>
    ''' DBから読み込み
    ''' </summary>
    ''' <param name="DB"></param>
    ''' <remarks></remarks>
    Public Sub LoadDefault(ByVal DB As ComLib.DB.clsDB, Optional ByVal prmNen As Integer = -1, Optional ByVal prmGaki As Integer = -1)
        ' When a year or term is given, only the matching records are removed and reloaded, so
        ' other years and terms stay in the list; with both at -1 the list is emptied and fully
        ' reloaded. DeleteData and the WHERE clause below use the same -1 wildcard rule, so the
        ' removed set and the reloaded set cover the same year and term keys.
        If prmNen <> -1 OrElse prmGaki <> -1 Then
            DeleteData(prmNen, prmGaki)
        Else
            Me.LIST.Clear()
        End If

        Try
            Dim iUCData As TC_TOKUGAKU_YOSU_SUBJECT_SAVE

            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      Nen ")
            SQL.AppendLine("     ,Gaki ")
            SQL.AppendLine("     ,SubjectCd ")
            SQL.AppendLine("     ,SubjectNmDef ")
            SQL.AppendLine("     ,SubjectNm ")
            SQL.AppendLine("     ,Yobi1 ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     S_TOKUGAKU_YOSU_SUBJECT_DEFAULT")
            SQL.AppendLine(" WHERE ")
            ' The always-true condition lets each optional filter be appended with a leading AND.
            SQL.AppendLine("     0 = 0 ")
            If prmNen <> -1 Then
                SQL.AppendLine(" AND")
                ' The values are integers, so ToString yields plain digits.
                SQL.AppendLine("     Nen = " & prmNen.ToString)
            End If
            If prmGaki <> -1 Then
                SQL.AppendLine(" AND")
                SQL.AppendLine("     Gaki = " & prmGaki.ToString)
            End If
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      Nen ")
            SQL.AppendLine("     ,Gaki ")
            SQL.AppendLine("     ,SubjectCd ")

            ' Rows from a partial reload are appended at the end, after the records kept for other
            ' years or terms, so the list is not sorted overall after such a reload.
            Using dt As DataTable = DB.Fill(SQL.ToString)
                For Each dr As DataRow In dt.Rows
                    iUCData = New TC_TOKUGAKU_YOSU_SUBJECT_SAVE
                    iUCData.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    iUCData.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString)
                    iUCData.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString)
                    iUCData.SubjectNmDef = dr("SubjectNmDef").ToString
                    iUCData.SubjectNm = dr("SubjectNm").ToString
                    iUCData.Yobi1 = dr("Yobi1").ToString
                    Me.LIST.Add(iUCData)
                Next
            End Using

            Dim iData = FindData(1, 0, 16)

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "LoadData(DBから読み込み)"
    ''' <summary>
    ''' DBから読み込み
    ''' </summary>
    ''' <param name="DB"></param>
    ''' <remarks></remarks>
    Public Sub LoadData(ByVal DB As ComLib.DB.clsDB, ByVal strSyoshikiMei As String)
        ' Unlike LoadDefault, this always replaces the whole list.
        Me.LIST.Clear()

        Try
            Dim iUCData As TC_TOKUGAKU_YOSU_SUBJECT_SAVE

            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      Nen ")
            SQL.AppendLine("     ,Gaki ")
            SQL.AppendLine("     ,SubjectCd ")
            SQL.AppendLine("     ,SubjectNmDef ")
            SQL.AppendLine("     ,SubjectNm ")
            SQL.AppendLine("     ,Yobi1 ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_TOKUGAKU_YOSU_SUBJECT_SAVE")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND")
            ' Single quotes in the form name are doubled so the name stays inside one SQL string
            ' literal.
            SQL.AppendLine("     SyoshikiMei = '" & Replace(strSyoshikiMei, "'", "''") & "'")
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      Nen ")
            SQL.AppendLine("     ,Gaki ")
            SQL.AppendLine("     ,SubjectCd ")

            Using dt As DataTable = DB.Fill(SQL.ToString)
                For Each dr As DataRow In dt.Rows
                    iUCData = New TC_TOKUGAKU_YOSU_SUBJECT_SAVE
                    iUCData.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    iUCData.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString)
                    iUCData.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString)
                    iUCData.SubjectNmDef = dr("SubjectNmDef").ToString
                    iUCData.SubjectNm = dr("SubjectNm").ToString
                    iUCData.Yobi1 = dr("Yobi1").ToString
                    Me.LIST.Add(iUCData)
                Next
            End Using

            ' The lookup for year 1, term 1, subject 16 decides whether the saved data already has
            ' the three numbered extra slots; if it is missing, the block below converts the older
            ' saved data.
            Dim iData = FindData(1, 1, 16)
            If iData.Nen = -1 Then
                '初期データが存在しない場合
                For Each i As TC_TOKUGAKU_YOSU_SUBJECT_SAVE In LIST
                    ' Subject 15 gets the numbered first label as its default name, but SubjectNm
                    ' and Yobi1 change only when they still hold the plain label, so names the
                    ' user changed are kept.
                    If i.SubjectCd = 15 Then
                        i.SubjectNmDef = "その他１"
                        If i.SubjectNm = "その他" Then
                            i.SubjectNm = "その他１"
                        End If
                        If i.Yobi1 = "その他" Then
                            i.Yobi1 = "その他１"
                        End If
                    End If
                Next

                ' Adds subjects 16 and 17 for years 1 to 6 and terms 1 to 3, which is 6 × 3 × 2 =
                ' 36 new records, each with all three names set to its numbered label.
                For nen As Integer = 1 To 6
                    For gaki As Integer = 1 To 3
                        For i As Integer = 16 To 17
                            iUCData = New TC_TOKUGAKU_YOSU_SUBJECT_SAVE
                            iUCData.Nen = nen
                            iUCData.Gaki = gaki
                            iUCData.SubjectCd = i
                            If i = 16 Then
                                iUCData.SubjectNm = "その他２"
                                iUCData.SubjectNmDef = "その他２"
                                iUCData.Yobi1 = "その他２"
                            Else
                                iUCData.SubjectNm = "その他３"
                                iUCData.SubjectNmDef = "その他３"
                                iUCData.Yobi1 = "その他３"
                            End If
                            Me.LIST.Add(iUCData)
                        Next
                    Next
                Next
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "データの削除"
    ''' <summary>
    ''' データの削除
    ''' </summary>
    ''' <param name="prmNen"></param>
    ''' <param name="prmGaki"></param>
    ''' <remarks></remarks>
    Private Sub DeleteData(ByVal prmNen As Integer, ByVal prmGaki As Integer)
        ' Walks backwards so that RemoveAt does not shift the indices still to be visited.
        For i As Integer = Me.LIST.Count - 1 To 0 Step -1
            ' -1 works as a wildcard, as in Find; for example, (2, -1) removes every term of year
            ' 2.
            If (Me.LIST(i).Nen = prmNen OrElse prmNen = -1) AndAlso (Me.LIST(i).Gaki = prmGaki OrElse prmGaki = -1) Then
                Me.LIST.RemoveAt(i)
            End If
        Next
    End Sub
#End Region

#Region "前学期コピー"
    ''' <summary>
    ''' 前学期コピー
    ''' </summary>
    ''' <param name="prmNen"></param>
    ''' <param name="prmGaki"></param>
    ''' <remarks></remarks>
    Public Sub CopyPreviousGaki(ByVal prmNen As Integer, ByVal prmGaki As Integer)
        ' FindListEx sets the shared criteria and FindData inside the loop overwrites them, which
        ' does not disturb the loop because FindListEx has already returned its list.
        For Each iData As TC_TOKUGAKU_YOSU_SUBJECT_SAVE In FindListEx(prmNen, prmGaki)

            ' For term 1 this looks up term 0. When no row matches, FindData returns a new empty
            ' record with Nen -1, and the current SubjectNm is kept.
            Dim iDataPrevious As TC_TOKUGAKU_YOSU_SUBJECT_SAVE = FindData(prmNen, prmGaki - 1, iData.SubjectCd)

            ' Only SubjectNm is copied, while SubjectNmDef and Yobi1 keep their current values.
            If iDataPrevious.Nen <> -1 Then iData.SubjectNm = iDataPrevious.SubjectNm

        Next
    End Sub
#End Region

#Region "Save(データの保存)"
    ''' <summary>
    ''' データの保存
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub Save(ByVal prmDB As ComLib.DB.clsDB, ByVal strSyoshikiMei As String)
        Try
            Dim SQLDelete As New System.Text.StringBuilder
            With SQLDelete
                ' All rows for the form name are deleted first, and then every record in LIST is
                ' inserted, so the table ends up matching the list for that name.
                .AppendLine(" DELETE FROM M_TOKUGAKU_YOSU_SUBJECT_SAVE")
                .AppendLine(" WHERE")
                .AppendLine("     0 = 0")
                .AppendLine(" AND")
                .AppendLine("     SyoshikiMei = '" & Replace(strSyoshikiMei, "'", "''") & "'")
            End With
            ' The delete runs in its own Try before any insert, so an exception here stops Save
            ' before any insert starts.
            prmDB.Execute(SQLDelete.ToString, False)
        Catch ex As Exception
            Throw
        End Try

        Try
            For Each iData As TC_TOKUGAKU_YOSU_SUBJECT_SAVE In LIST
                ' One INSERT statement is built and executed per record, so an empty LIST leaves
                ' the form name with no rows.
                Dim strSQLInsert As New System.Text.StringBuilder
                With strSQLInsert
                    .AppendLine(" INSERT INTO M_TOKUGAKU_YOSU_SUBJECT_SAVE (")
                    .AppendLine("      SyoshikiMei")
                    .AppendLine("     ,Nen ")
                    .AppendLine("     ,Gaki ")
                    .AppendLine("     ,SubjectCd ")
                    .AppendLine("     ,SubjectNmDef ")
                    .AppendLine("     ,SubjectNm ")
                    .AppendLine("     ,Yobi1 ")
                    .AppendLine(") VALUES (")
                    ' Values go through the ComShare conversion helpers instead of the manual
                    ' quote doubling used in the DELETE.
                    .AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(strSyoshikiMei))
                    .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(iData.Nen.ToString))
                    .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(iData.Gaki.ToString))
                    .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(iData.SubjectCd.ToString))
                    .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(iData.SubjectNmDef))
                    .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(iData.SubjectNm))
                    .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(iData.Yobi1))
                    .AppendLine(" )")
                End With
                prmDB.Execute(strSQLInsert.ToString, False)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

End Class
