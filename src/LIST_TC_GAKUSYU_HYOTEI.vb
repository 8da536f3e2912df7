''' <summary>
''' Builds and holds an in-memory list of per-term, per-subject rows (term, subject code and name,
''' display flag, sort order, evaluation flag), then fills gaps so that every term and subject code
''' up to 9 has a row. The list can be built three ways: the constructor loads a teacher's saved
''' rows through SelectData, SelectListEx loads a format's saved rows through SelectDataEx, and
''' LoadDefault rebuilds all terms or one term from the default tables. After loading, each builder
''' walks the SY term and subject lists and appends filler rows for missing pairs, with KyokaSort
''' numbers continuing after the highest one seen. FindList, FindData and the private predicate Find
''' share the _FindStructure field, which each caller sets immediately before running LIST.FindAll,
''' so the lookups are not safe to interleave.
''' </summary>
Public Class LIST_TC_GAKUSYU_HYOTEI

#Region "プロパティ"
    ''' <summary>
    ''' Nothing until the constructor or SelectListEx runs; each of those replaces it with a new
    ''' list, while LoadDefault edits the current list in place.
    ''' </summary>
    Public Property LIST As List(Of TC_GAKUSYU_HYOTEI) = Nothing
#End Region

#Region "メンバー定数"
#End Region

#Region "メンバー変数"
    ''' <summary>
    ''' Set only by the constructor and read only by SelectData; SelectListEx and LoadDefault use
    ''' the DB object passed to them instead.
    ''' </summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' Search criteria read by Find, where -1 in a field matches any value. Every caller writes
    ''' both fields right before FindAll, because values left from an earlier search would otherwise
    ''' narrow the result.
    ''' </summary>
    Private _FindStructure As FindStructure = Nothing
#End Region

#Region "メンバー構造体"
    ''' <summary>検索用変数を定義する構造体</summary>
    Private Structure FindStructure
        Public Gaki As Integer
        Public SubjectCd As Integer
    End Structure
#End Region

#Region "メンバーメソッド"

    ''' -----------------------------------------------------------------------
    ''' <summary>
    '''     データリストクラスのインスタンスを生成する </summary>
    ''' <param name="prmDB">        (INP)DBオブジェクト </param>
    ''' <param name="prmTeacherId ">(INP)講師ID</param>
    ''' <param name="prmNen">       (INP)年</param>
    ''' <param name="prmSY">       (INP)SYオブジェクト</param>
    ''' <param name="prmTC">       (INP)TCオブジェクト</param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmSY As ComSys.SY, ByVal prmTC As TC)

        Try

            'クラス内で保持

            _DB = prmDB

            'データを取得

            Call SelectList(prmTeacherId, prmNen, prmSY, prmTC)

        Catch ex As Exception
            ' Exceptions are rethrown unchanged with Throw, which keeps the original stack trace;
            ' the same pattern is used in every method here, and none of them recovers.
            Throw
        End Try

    End Sub

    ''' -----------------------------------------------------------------------
    ''' <summary>
    '''     一覧を取得します </summary>
    ''' <param name="prmTeacherId">(INP)講師ID</param>
    ''' <param name="prmNen">      (INP)年</param>
    ''' <param name="prmSY">       (INP)SYオブジェクト</param>
    ''' <param name="prmTC">       (INP)TCオブジェクト</param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmSY As ComSys.SY, ByVal prmTC As TC)

        Try

            ' Takes the format name from the first loaded row that has one, and reuses it for
            ' every filler row; if the query returns no rows it stays empty.
            Dim strSyoshikiMei As String = String.Empty
            ' Starting at -1 means that, with no saved rows, the first filler row gets KyokaSort
            ' 0; with saved sorts 0, 3 and 5 the first filler gets 6.
            Dim intKyokaSortMax As Integer = -1

            ' A fresh list is created, so anything loaded before is discarded.
            LIST = New List(Of TC_GAKUSYU_HYOTEI)

            '講師が登録済みのデータ取得
            Using dt As DataTable = SelectData(prmTeacherId, prmNen)

                For Each dr As DataRow In dt.Rows

                    Dim data As New TC_GAKUSYU_HYOTEI

                    data.TeacherId = dr("TeacherId").ToString()
                    data.SyoshikiMei = dr("SyoshikiMei").ToString()
                    data.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString())
                    data.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString())
                    data.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
                    data.SubjectNm = dr("SubjectNm").ToString()
                    data.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString())
                    data.KyokaSort = ComShare.clsUtil.gfncNullDefInt(dr("KyokaSort").ToString())
                    data.HyouteiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyouteiFlg").ToString())

                    If String.IsNullOrEmpty(strSyoshikiMei) Then
                        strSyoshikiMei = data.SyoshikiMei
                    End If

                    ' Tracks the highest KyokaSort among saved rows regardless of their term, so
                    ' filler rows for every term continue one shared sequence.
                    If intKyokaSortMax < data.KyokaSort Then
                        intKyokaSortMax = data.KyokaSort
                    End If

                    LIST.Add(data)

                Next

            End Using

            '講師未登録の場合の考慮

            '学期データ
            For Each objSY_GAKI In prmSY.L_SY_GAKI.FindList(prmTC.D_TC_INFO.Gakisei)

                '科目データ
                For Each objSY_SUBJECT In prmSY.L_SY_SUBJECT.LIST

                    ' Subject codes above 9 never get filler rows.
                    If objSY_SUBJECT.SubjectCd > 9 Then
                        Continue For
                    End If

                    ' FindData searches LIST, which already includes filler rows added earlier in
                    ' this loop, and an empty TeacherId marks the placeholder returned when no row
                    ' matches. A pair that exists, whether saved or just added, is therefore never
                    ' added twice.
                    If String.IsNullOrEmpty(FindData(objSY_GAKI.Gaki, objSY_SUBJECT.SubjectCd).TeacherId) Then

                        ' Each filler row gets the next number, e.g. with a max of 5 the next
                        ' three fillers get 6, 7 and 8, in term-then-subject order.
                        intKyokaSortMax = intKyokaSortMax + 1

                        Dim data As New TC_GAKUSYU_HYOTEI

                        ' Filler rows take the teacher ID from the global setting, not from
                        ' prmTeacherId; because it is filled in, later FindData calls treat the
                        ' row as present.
                        data.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                        data.SyoshikiMei = strSyoshikiMei
                        data.Nen = prmNen
                        data.Gaki = objSY_GAKI.Gaki
                        data.SubjectCd = objSY_SUBJECT.SubjectCd
                        data.SubjectNm = objSY_SUBJECT.SubjectNm
                        data.HyojiFlg = 0
                        data.KyokaSort = intKyokaSortMax
                        data.HyouteiFlg = 0

                        LIST.Add(data)

                    End If

                Next

            Next

            '科目Available

            '科目データ
            For Each objSY_SUBJECT In prmSY.L_SY_SUBJECT.LIST

                If objSY_SUBJECT.SubjectCd > 9 Then
                    Continue For
                End If

                ' A separate pass adds rows for term 9 whether or not the term list returned for
                ' Gakisei contains it; if the first pass already created them, FindData finds them
                ' and nothing is added.
                If String.IsNullOrEmpty(FindData(9, objSY_SUBJECT.SubjectCd).TeacherId) Then

                    intKyokaSortMax = intKyokaSortMax + 1

                    Dim data As New TC_GAKUSYU_HYOTEI

                    data.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                    data.SyoshikiMei = strSyoshikiMei
                    data.Nen = prmNen
                    data.Gaki = 9
                    data.SubjectCd = objSY_SUBJECT.SubjectCd
                    data.SubjectNm = objSY_SUBJECT.SubjectNm
                    data.HyojiFlg = 0
                    data.KyokaSort = intKyokaSortMax
                    data.HyouteiFlg = 0

                    LIST.Add(data)

                End If

            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' -----------------------------------------------------------------------
    ''' <summary>対象データを取得する</summary>
    ''' <param name="prmTeacherId">(INP)講師ID</param>
    ''' <param name="prmNen">      (INP)年</param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable

        Try

            Dim dt As DataTable = Nothing
            Dim sql As New System.Text.StringBuilder

            ' Joins the teacher's format master to the saved row table and the saved subject table
            ' on format name, year, term and subject code, limited to one teacher, the global
            ' school year and the given year.
            sql.AppendLine(" SELECT ")
            sql.AppendLine("      A.TeacherId ")
            sql.AppendLine("     ,A.SyoshikiMei ")
            sql.AppendLine("     ,B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.SubjectCd ")
            sql.AppendLine("     ,C.Yobi1 AS SubjectNm ")
            ' Grouping can merge several joined rows into one; MAX over the CASE gives 1 if any of
            ' them has flag 1, else 0, so the flags arrive only as 0 or 1, e.g. source flags 1 and
            ' 0 become 1.
            sql.AppendLine("     ,MAX(CASE WHEN B.HyojiFlg = 1 THEN 1 ELSE 0 END) AS HyojiFlg ")
            sql.AppendLine("     ,B.KyokaSort ")
            sql.AppendLine("     ,MAX(CASE WHEN B.HyouteiFlg = 1 THEN 1 ELSE 0 END) AS HyouteiFlg ")
            sql.AppendLine(" FROM ")
            sql.AppendLine("     M_SYOSIKI A ")
            sql.AppendLine(" INNER JOIN ")
            sql.AppendLine("     M_GAKUSYU_YOSU_SAVE B ")
            sql.AppendLine(" ON ")
            sql.AppendLine("     A.SyoshikiMei = B.SyoshikiMei ")
            sql.AppendLine(" INNER JOIN ")
            sql.AppendLine("     M_GAKUSYU_YOSU_SUBJECT_SAVE C ")
            sql.AppendLine(" ON ")
            sql.AppendLine("     A.SyoshikiMei = C.SyoshikiMei ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.Nen = C.Nen ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.Gaki = C.Gaki ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.SubjectCd = C.SubjectCd ")
            sql.AppendLine(" WHERE ")
            ' The always-true condition lets every real filter start with AND.
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     A.TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            sql.AppendLine(" AND ")
            ' The school year comes from the global setting, not from a parameter.
            sql.AppendLine("     A.Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            sql.AppendLine(" GROUP BY ")
            sql.AppendLine("      A.TeacherId ")
            sql.AppendLine("     ,A.SyoshikiMei ")
            sql.AppendLine("     ,B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.SubjectCd ")
            sql.AppendLine("     ,C.Yobi1 ")
            sql.AppendLine("     ,B.KyokaSort ")
            ' Ordering by term, then KyokaSort, makes LIST follow that display order before any
            ' filler rows are appended.
            sql.AppendLine(" ORDER BY ")
            sql.AppendLine("      A.TeacherId ")
            sql.AppendLine("     ,A.SyoshikiMei ")
            sql.AppendLine("     ,B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.KyokaSort ")

            ' Relies on _DB having been set by the constructor; the caller owns and disposes the
            ' returned table through its Using block.
            dt = _DB.Fill(sql.ToString())

            Return dt

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' -----------------------------------------------------------------------
    ''' <summary>
    '''     一覧を取得します </summary>
    ''' <param name="prmSyosikiNm">(INP)書式名</param>
    ''' <param name="prmNen">      (INP)年</param>
    ''' <param name="prmSY">       (INP)SYオブジェクト</param>
    ''' <param name="prmTC">       (INP)TCオブジェクト</param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------
    Public Sub SelectListEx(ByVal prmDB As ComLib.DB.clsDB, ByVal prmSyosikiNm As String, ByVal prmNen As Integer, ByVal prmSY As ComSys.SY, ByVal prmTC As TC)

        Try

            ' Rebuilds LIST from a format's saved rows using the passed DB object, so it works
            ' without the constructor's DB field; unlike SelectList it adds no separate term 9
            ' pass.
            LIST = New List(Of TC_GAKUSYU_HYOTEI)

            'available項目の最後のsort
            Dim intKyokaSortMax As Integer = -1

            '講師が登録済みのデータ取得
            Using dt As DataTable = SelectDataEx(prmDB, prmSyosikiNm, prmNen)

                For Each dr As DataRow In dt.Rows

                    Dim data As New TC_GAKUSYU_HYOTEI

                    ' Both TeacherId and SyoshikiMei are set to the format name, so with a
                    ' non-empty name FindData sees these rows as present.
                    data.TeacherId = prmSyosikiNm
                    data.SyoshikiMei = prmSyosikiNm
                    data.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString())
                    data.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString())
                    data.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
                    data.SubjectNm = dr("SubjectNm").ToString()
                    data.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString())
                    data.KyokaSort = ComShare.clsUtil.gfncNullDefInt(dr("KyokaSort").ToString())
                    data.HyouteiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyouteiFlg").ToString())

                    LIST.Add(data)

                    ' Same running maximum as in SelectList, so filler sort numbers continue after
                    ' the highest saved one.
                    If intKyokaSortMax < data.KyokaSort Then
                        intKyokaSortMax = data.KyokaSort
                    End If

                Next

            End Using

            '講師未登録の場合の考慮

            '学期データ
            For Each objSY_GAKI In prmSY.L_SY_GAKI.FindList(prmTC.D_TC_INFO.Gakisei)

                '科目データ
                For Each objSY_SUBJECT In prmSY.L_SY_SUBJECT.LIST

                    ' Subject codes above 9 are left out, matching the other builders.
                    If objSY_SUBJECT.SubjectCd > 9 Then
                        Continue For
                    End If

                    'dtに無い場合は推薦に入れる->但し9は除く
                    If String.IsNullOrEmpty(FindData(objSY_GAKI.Gaki, objSY_SUBJECT.SubjectCd).TeacherId) Then

                        ' Each missing pair gets the next sort number, starting at 0 if the query
                        ' returned no rows.
                        intKyokaSortMax = intKyokaSortMax + 1

                        Dim data As New TC_GAKUSYU_HYOTEI

                        data.TeacherId = prmSyosikiNm
                        data.SyoshikiMei = prmSyosikiNm
                        data.Nen = prmNen
                        data.Gaki = objSY_GAKI.Gaki
                        data.SubjectCd = objSY_SUBJECT.SubjectCd
                        data.SubjectNm = objSY_SUBJECT.SubjectNm
                        data.HyojiFlg = 0
                        data.KyokaSort = intKyokaSortMax
                        data.HyouteiFlg = 0

                        LIST.Add(data)

                    End If

                Next

            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' -----------------------------------------------------------------------
    ''' <summary>対象データを取得する</summary>
    ''' <param name="prmSyosikiNm">(INP)書式名</param>
    ''' <param name="prmNen">      (INP)年</param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------
    Private Function SelectDataEx(ByVal prmDB As ComLib.DB.clsDB, ByVal prmSyosikiNm As String, ByVal prmNen As Integer) As DataTable

        Try

            Dim dt As DataTable = Nothing
            Dim sql As New System.Text.StringBuilder

            ' Filters the saved row table directly by format name and year, without the teacher
            ' master join or the school-year filter used by SelectData.
            sql.AppendLine(" SELECT ")
            sql.AppendLine("      B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.SubjectCd ")
            sql.AppendLine("     ,C.Yobi1 AS SubjectNm ")
            sql.AppendLine("     ,MAX(CASE WHEN B.HyojiFlg = 1 THEN 1 ELSE 0 END) AS HyojiFlg ")
            sql.AppendLine("     ,B.KyokaSort ")
            sql.AppendLine("     ,MAX(CASE WHEN B.HyouteiFlg = 1 THEN 1 ELSE 0 END) AS HyouteiFlg ")
            sql.AppendLine(" FROM ")
            sql.AppendLine("     M_GAKUSYU_YOSU_SAVE B ")
            sql.AppendLine(" INNER JOIN ")
            sql.AppendLine("     M_GAKUSYU_YOSU_SUBJECT_SAVE C ")
            sql.AppendLine(" ON ")
            sql.AppendLine("     B.SyoshikiMei = C.SyoshikiMei ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.Nen = C.Nen ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.Gaki = C.Gaki ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.SubjectCd = C.SubjectCd ")
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.SyoshikiMei = " & ComShare.clsUtil.gfncNullCnvStr(prmSyosikiNm))
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            sql.AppendLine(" GROUP BY ")
            sql.AppendLine("      B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.SubjectCd ")
            sql.AppendLine("     ,C.Yobi1 ")
            sql.AppendLine("     ,B.KyokaSort ")
            sql.AppendLine(" ORDER BY ")
            sql.AppendLine("      B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.KyokaSort ")

            ' Uses the DB object passed in rather than the field, so this query can run on an
            ' instance created elsewhere.
            dt = prmDB.Fill(sql.ToString())

            Return dt

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' -----------------------------------------------------------------------
    ''' <summary>
    '''     指定した学期に該当するデータを取得する </summary>
    ''' <param name="prmGaki">(INP)学期</param>
    ''' -----------------------------------------------------------------------
    Public Function FindList(ByVal prmGaki As Integer) As List(Of TC_GAKUSYU_HYOTEI)

        Try

            ' SubjectCd -1 makes Find ignore the subject, so the result is every row of the term,
            ' e.g. term 2 returns all of its subjects in list order.
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = -1

            Return LIST.FindAll(AddressOf Find)

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' -----------------------------------------------------------------------
    ''' <summary>
    '''     指定した学期、科目コードに該当するデータを取得する </summary>
    ''' <param name="prmGaki">(INP)学期</param>
    ''' -----------------------------------------------------------------------
    Public Function FindData(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As TC_GAKUSYU_HYOTEI

        Try

            ' Both criteria are set, so only an exact term and subject pair matches.
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd

            ' All matches are collected and the first in list order is returned, so if a pair
            ' appears twice the earlier row wins.
            Dim data As List(Of TC_GAKUSYU_HYOTEI) = LIST.FindAll(AddressOf Find)

            ' With no match a new, unfilled object is returned instead of Nothing; callers test
            ' its TeacherId to detect this case.
            If data.Count = 0 Then
                '異常の場合、空を返す
                Return New TC_GAKUSYU_HYOTEI
            End If

            '1件を返す
            Return data(0)

        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' -----------------------------------------------------------------------
    ''' <summary>
    '''     既定条件をチェックする </summary>
    ''' <param name="x">(INP)チェックするデータクラス</param>
    ''' -----------------------------------------------------------------------
    Private Function Find(ByVal x As TC_GAKUSYU_HYOTEI) As Boolean

        Try

            ' A row passes when each field equals the criterion or the criterion is -1; e.g.
            ' criteria (3, -1) accepts any subject of term 3, while (3, 5) accepts only term 3,
            ' subject 5.
            If (x.Gaki = _FindStructure.Gaki OrElse _FindStructure.Gaki = -1) AndAlso
               (x.SubjectCd = _FindStructure.SubjectCd OrElse _FindStructure.SubjectCd = -1) Then

                Return True

            End If

            Return False

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' -----------------------------------------------------------------------
    ''' <summary>デフォルト科目にセットする</summary>
    ''' <param name="prmDB"        >(INP)DBオブジェクト</param>
    ''' <param name="prmSyosikiNm">(INP)書式名</param>
    ''' <param name="prmSY">       (INP)SYオブジェクト</param>
    ''' <param name="prmTC">       (INP)TCオブジェクト</param>
    ''' <param name="prmGaki">     (INP)学期</param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------
    Public Sub LoadDefault(ByVal prmDB As ComLib.DB.clsDB, ByVal prmSyosikiNm As String, ByVal prmNen As Integer, ByVal prmSY As ComSys.SY, ByVal prmTC As TC, Optional ByVal prmGaki As Integer = -1)

        ' Holds the rows being replaced so their HyouteiFlg values can be carried into the rebuilt
        ' rows.
        Dim lst As List(Of TC_GAKUSYU_HYOTEI)

        If prmGaki = -1 Then
            ' The copy is taken before Clear, since clearing LIST would also empty lst if both
            ' pointed to the same list.
            lst = New List(Of TC_GAKUSYU_HYOTEI)(LIST)
            LIST.Clear()
        Else
            ' FindList returns a new list, so the snapshot of this term's rows survives their
            ' removal from LIST below.
            lst = FindList(prmGaki)
            ' Removes from the end toward the start so that RemoveAt does not shift the indexes
            ' still to be visited; rows of other terms stay in LIST.
            For intIdx As Integer = LIST.Count - 1 To 0 Step -1
                If LIST(intIdx).Gaki = prmGaki OrElse prmGaki = -1 Then
                    LIST.RemoveAt(intIdx)
                End If
            Next
        End If

        ' Rows are removed before this block, so if the query fails, LIST is left without them.
        Try

            'デフォルトデータを取得
            Dim intKyokaSortMax As Integer = -1

            ' The maximum starts at -1 and is raised only by default rows, so when one term is
            ' reloaded, filler numbering ignores the sort numbers of the other terms still in
            ' LIST.
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine(" SELECT ")
            sb.AppendLine("      A.Nen ")
            sb.AppendLine("     ,A.Gaki ")
            sb.AppendLine("     ,A.SubjectCd ")
            sb.AppendLine("     ,B.Yobi1 AS SubjectNm ")
            sb.AppendLine("     ,MAX(CASE WHEN A.HyojiFlg = 1 THEN 1 ELSE 0 END) AS HyojiFlg ")
            sb.AppendLine("     ,A.KyokaSort ")
            sb.AppendLine("     ,MAX(CASE WHEN A.HyouteiFlg = 1 THEN 1 ELSE 0 END) AS HyouteiFlg ")
            sb.AppendLine(" FROM ")
            sb.AppendLine("     S_GAKUSYU_YOSU_DEFAULT A ")
            sb.AppendLine(" INNER JOIN ")
            sb.AppendLine("     S_GAKUSYU_YOSU_SUBJECT_DEFAULT B ")
            sb.AppendLine(" ON ")
            sb.AppendLine("     A.Nen = B.Nen ")
            sb.AppendLine(" AND ")
            sb.AppendLine("     A.Gaki = B.Gaki ")
            sb.AppendLine(" AND ")
            sb.AppendLine("     A.SubjectCd = B.SubjectCd ")
            sb.AppendLine(" WHERE ")
            sb.AppendLine("     0 = 0 ")
            sb.AppendLine(" AND ")
            ' The year and, when a single term is requested, the term become filters; with prmGaki
            ' -1 every term's defaults are loaded.
            sb.AppendLine("     A.Nen = " & prmNen.ToString())
            If prmGaki <> -1 Then
                sb.AppendLine(" AND ")
                sb.AppendLine("     A.Gaki = " & prmGaki.ToString())
            End If
            sb.AppendLine(" GROUP BY ")
            sb.AppendLine("      A.Nen ")
            sb.AppendLine("     ,A.Gaki ")
            sb.AppendLine("     ,A.SubjectCd ")
            sb.AppendLine("     ,B.Yobi1 ")
            sb.AppendLine("     ,A.KyokaSort ")
            sb.AppendLine(" ORDER BY ")
            sb.AppendLine("      A.Nen ")
            sb.AppendLine("     ,A.Gaki ")
            sb.AppendLine("     ,A.KyokaSort ")

            Using dtDef As DataTable = prmDB.Fill(sb.ToString())
                For Each dr As DataRow In dtDef.Rows

                    Dim data As New TC_GAKUSYU_HYOTEI

                    data.TeacherId = prmSyosikiNm
                    data.SyoshikiMei = prmSyosikiNm
                    data.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString())
                    data.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString())
                    data.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
                    data.SubjectNm = dr("SubjectNm").ToString()
                    data.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString())
                    data.KyokaSort = ComShare.clsUtil.gfncNullDefInt(dr("KyokaSort").ToString())

                    ' Points Find at this default row's term and subject so the search below runs
                    ' against the saved snapshot lst, not LIST.
                    With _FindStructure
                        .Gaki = data.Gaki
                        .SubjectCd = data.SubjectCd
                    End With

                    Dim dataTC As List(Of TC_GAKUSYU_HYOTEI) = lst.FindAll(AddressOf Find)
                    ' A default row with no earlier counterpart takes the default evaluation flag;
                    ' otherwise the earlier row's HyouteiFlg is kept, so reloading defaults does
                    ' not reset it.
                    If dataTC.Count = 0 Then
                        data.HyouteiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyouteiFlg").ToString())
                    Else
                        data.HyouteiFlg = dataTC(0).HyouteiFlg
                    End If

                    LIST.Add(data)

                    ' Tracks the highest default sort so that filler rows follow it.
                    If intKyokaSortMax < data.KyokaSort Then
                        intKyokaSortMax = data.KyokaSort
                    End If

                Next
            End Using

            '講師未登録の場合の考慮

            '学期データ
            For Each objSY_GAKI In prmSY.L_SY_GAKI.FindList(prmTC.D_TC_INFO.Gakisei)

                ' With one term requested, filler rows are added only for that term.
                If prmGaki <> -1 AndAlso objSY_GAKI.Gaki <> prmGaki Then
                    Continue For
                End If

                '科目データ
                For Each objSY_SUBJECT In prmSY.L_SY_SUBJECT.LIST

                    If objSY_SUBJECT.SubjectCd > 9 Then
                        Continue For
                    End If

                    ' FindData checks LIST, which now holds the default rows plus, for a
                    ' single-term reload, the rows of the other terms, so only pairs missing after
                    ' the reload are filled.
                    If String.IsNullOrEmpty(FindData(objSY_GAKI.Gaki, objSY_SUBJECT.SubjectCd).TeacherId) Then

                        intKyokaSortMax = intKyokaSortMax + 1

                        Dim data As New TC_GAKUSYU_HYOTEI

                        data.TeacherId = prmSyosikiNm
                        data.SyoshikiMei = prmSyosikiNm
                        data.Nen = prmNen
                        data.Gaki = objSY_GAKI.Gaki
                        data.SubjectCd = objSY_SUBJECT.SubjectCd
                        data.SubjectNm = objSY_SUBJECT.SubjectNm
                        data.HyojiFlg = 0
                        data.KyokaSort = intKyokaSortMax
                        data.HyouteiFlg = 0

                        LIST.Add(data)

                    End If

                Next

            Next

            '科目Available

            If prmGaki = -1 OrElse prmGaki = 9 Then
                '科目データ
                For Each objSY_SUBJECT In prmSY.L_SY_SUBJECT.LIST

                    ' This term 9 pass runs only when all terms are reloaded or term 9 itself is,
                    ' so reloading another term leaves term 9 rows as they were.
                    If objSY_SUBJECT.SubjectCd > 9 Then
                        Continue For
                    End If

                    ' As in the term loop, a pair already present in LIST is not added again.
                    If String.IsNullOrEmpty(FindData(9, objSY_SUBJECT.SubjectCd).TeacherId) Then

                        intKyokaSortMax = intKyokaSortMax + 1

                        Dim data As New TC_GAKUSYU_HYOTEI

                        data.TeacherId = prmSyosikiNm
                        data.SyoshikiMei = prmSyosikiNm
                        data.Nen = prmNen
                        data.Gaki = 9
                        data.SubjectCd = objSY_SUBJECT.SubjectCd
                        data.SubjectNm = objSY_SUBJECT.SubjectNm
                        data.HyojiFlg = 0
                        data.KyokaSort = intKyokaSortMax
                        data.HyouteiFlg = 0

                        LIST.Add(data)

                    End If

                Next
            End If

        Catch ex As Exception
            ' A failure here leaves LIST partly rebuilt, holding whatever rows were added before
            ' the error.
            Throw
        End Try

    End Sub

#End Region

End Class
