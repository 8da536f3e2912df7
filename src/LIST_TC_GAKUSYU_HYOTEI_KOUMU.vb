' Builds, for one teacher and year, the list of subject evaluation rows. Saved rows are read from
' M_GAKUSYU_YOSU_SAVE joined to its subject table. Then each subject code up to 9 that has no
' saved row for a term gets a placeholder row. The constructor and Reload both run SelectList,
' which calls SelectData for the query and then FindData to test which term and subject pairs
' already exist. FindList and FindData share the _FindStructure field with the Find predicate:
' each lookup writes its keys there and then runs List.FindAll, and -1 in a key matches anything.
' Because that field is shared, lookups on one instance must not overlap.
Option Explicit On

Imports System.Text

''' <summary>
''' TC_GAKUSYU_HYOTEIアクセス用SelectListクラス
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_GAKUSYU_HYOTEI_KOUMU

    ''' <summary>TC_GAKUSYU_HYOTEIディクショナリ</summary>
    Property LIST As List(Of TC_GAKUSYU_HYOTEI) = Nothing
    ''' <summary>DBオブジェクト</summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>検索を行うためのパラメータ</summary>
    Private _FindStructure As New FindStructure

    ''' <summary>検索を行うためのパラメータ</summary>
    Private Structure FindStructure
        ''' <summary>
        ''' Term key compared by Find; -1 matches every term.
        ''' </summary>
        Dim Gaki As Integer
        ''' <summary>
        ''' Subject key compared by Find; FindList sets it to -1 so every subject of the chosen term
        ''' matches.
        ''' </summary>
        Dim SubjectCd As Integer
    End Structure

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    ''' <remarks></remarks>
    Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmSY As ComSys.SY, ByVal prmTC As TC)
        Try
            _DB = prmDB
            ' The list is loaded at once, so the DB object must be usable when the instance is
            ' built. The Catch only rethrows, so any query or conversion error reaches the caller
            ' unchanged.
            SelectList(prmTeacherId, prmNen, prmSY, prmTC)
            Exit Sub
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 一覧を取得する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmSY As ComSys.SY, ByVal prmTC As TC)
        Try
            ' Taken from the first loaded row and copied into every placeholder; stays
            ' String.Empty when the query returns no rows.
            Dim kyokaMei As String = String.Empty
            ' Tracks the highest KyokaSort seen so that placeholders are numbered after it.
            ' Starting at -1 means the first placeholder gets 0 when nothing is loaded. With
            ' loaded sorts 1, 2 and 5, the first placeholder gets 6.
            Dim kyokaSort As Integer = -1

            ' A new list replaces the old one, so Reload discards earlier rows, placeholders
            ' included, instead of merging. Lists already handed out keep their old contents.
            LIST = New List(Of TC_GAKUSYU_HYOTEI)
            Using dt As DataTable = SelectData(prmTeacherId, prmNen)
                For Each dr As DataRow In dt.Rows
                    Dim temp As New TC_GAKUSYU_HYOTEI
                    ' The query aliases SyoshikiMei to TeacherId, so both fields hold the same
                    ' value for loaded rows.
                    temp.TeacherId = dr("TeacherId").ToString
                    temp.SyoshikiMei = dr("SyoshikiMei").ToString
                    temp.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    temp.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString)
                    temp.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString)
                    temp.SubjectNm = dr("SubjectNm").ToString
                    temp.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString)
                    temp.KyokaSort = ComShare.clsUtil.gfncNullDefInt(dr("KyokaSort").ToString)
                    temp.HyouteiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyouteiFlg").ToString)

                    If String.IsNullOrEmpty(kyokaMei) Then
                        kyokaMei = temp.SyoshikiMei
                    End If
                    If kyokaSort < temp.KyokaSort Then
                        kyokaSort = temp.KyokaSort
                    End If

                    LIST.Add(temp)
                Next
            End Using

            ' Fills gaps for each term that L_SY_GAKI returns for the teacher's Gakisei, crossed
            ' with each subject. Loaded rows must already be in LIST before this loop, because
            ' FindData searches LIST.
            For Each sygaki As ComSys.SY_GAKI In prmSY.L_SY_GAKI.FindList(prmTC.D_TC_INFO.Gakisei)
                For Each sysubject As ComSys.SY_SUBJECT In prmSY.L_SY_SUBJECT.LIST
                    ' Subject codes above 9 are skipped, so placeholders are created only for
                    ' codes up to 9.
                    If sysubject.SubjectCd > 9 Then
                        Continue For
                    End If
                    ' FindData returns a fresh object on a miss, so an empty or null TeacherId is
                    ' read as no row for this term and subject. Placeholders added earlier in
                    ' these loops also count as existing, which stops duplicates.
                    If String.IsNullOrEmpty(Me.FindData(sygaki.Gaki, sysubject.SubjectCd).TeacherId) Then
                        ' Incremented before use, so each placeholder gets the next unused sort
                        ' number in the order it is created.
                        kyokaSort += 1
                        Dim temp As New TC_GAKUSYU_HYOTEI
                        ' Placeholders take the global TeacherId, not prmTeacherId, and start with
                        ' both flags at 0.
                        temp.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                        temp.SyoshikiMei = kyokaMei
                        temp.Nen = prmNen
                        temp.Gaki = sygaki.Gaki
                        temp.SubjectCd = sysubject.SubjectCd
                        temp.SubjectNm = sysubject.SubjectNm
                        temp.HyojiFlg = 0
                        temp.KyokaSort = kyokaSort
                        temp.HyouteiFlg = 0

                        LIST.Add(temp)
                    End If
                Next
            Next

            ' Repeats the gap filling for term 9, whatever terms the loop above covered. If term 9
            ' was already handled there, FindData finds those rows and nothing is added twice.
            For Each sysubject As ComSys.SY_SUBJECT In prmSY.L_SY_SUBJECT.LIST
                If sysubject.SubjectCd > 9 Then
                    Continue For
                End If
                If String.IsNullOrEmpty(Me.FindData(9, sysubject.SubjectCd).TeacherId) Then
                    kyokaSort += 1
                    Dim temp As New TC_GAKUSYU_HYOTEI
                    temp.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                    temp.SyoshikiMei = kyokaMei
                    temp.Nen = prmNen
                    temp.Gaki = 9
                    temp.SubjectCd = sysubject.SubjectCd
                    temp.SubjectNm = sysubject.SubjectNm
                    temp.HyojiFlg = 0
                    temp.KyokaSort = kyokaSort
                    temp.HyouteiFlg = 0

                    LIST.Add(temp)
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データ取得を行った結果を返す
    ''' </summary>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmNen"></param>
    ''' <returns>取得結果</returns>
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try
            Dim result As DataTable = Nothing

            '取得用のクエリを生成
            Dim sql As New StringBuilder
            sql.AppendLine(" SELECT ")
            sql.AppendLine("      B.SyoshikiMei AS TeacherId ")
            sql.AppendLine("     ,B.SyoshikiMei AS SyoshikiMei ")
            sql.AppendLine("     ,B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.SubjectCd ")
            sql.AppendLine("     ,C.Yobi1 AS SubjectNm ")
            ' Rows are grouped so that duplicates of one term, subject, name and sort collapse
            ' into one. MAX over the CASE gives 1 if any grouped row has HyojiFlg 1, and 0
            ' otherwise, including when the stored value is null or another number.
            sql.AppendLine("     ,MAX(CASE WHEN B.HyojiFlg = 1 THEN 1 ELSE 0 END) AS HyojiFlg ")
            sql.AppendLine("     ,B.KyokaSort ")
            ' Same collapsing for HyouteiFlg, so a single row flagged 1 marks the whole group.
            sql.AppendLine("     ,MAX(CASE WHEN B.HyouteiFlg = 1 THEN 1 ELSE 0 END) AS HyouteiFlg ")
            sql.AppendLine(" FROM ")
            sql.AppendLine("     M_GAKUSYU_YOSU_SAVE B ")
            sql.AppendLine(" INNER JOIN ")
            sql.AppendLine("     M_GAKUSYU_YOSU_SUBJECT_SAVE C ")
            sql.AppendLine(" ON ")
            ' The inner join keeps only saved rows that have a matching subject row on all four
            ' keys. A subject without one is not loaded here and may then receive a placeholder in
            ' SelectList.
            sql.AppendLine("     B.SyoshikiMei = C.SyoshikiMei ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.Nen = C.Nen ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.Gaki = C.Gaki ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.SubjectCd = C.SubjectCd ")
            sql.AppendLine(" WHERE ")
            ' 0 = 0 lets each real condition be appended with a leading AND.
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            ' Filter values are written straight into the SQL text after passing through the
            ' ComShare conversion helpers.
            sql.AppendLine("     B.SyoshikiMei = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString))
            sql.AppendLine(" GROUP BY ")
            sql.AppendLine("      B.SyoshikiMei ")
            sql.AppendLine("     ,B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.SubjectCd ")
            sql.AppendLine("     ,C.Yobi1 ")
            sql.AppendLine("     ,B.KyokaSort ")
            ' This order becomes LIST order, which FindList and FindData results follow; within a
            ' term, rows come by KyokaSort and then SubjectCd.
            sql.AppendLine(" ORDER BY ")
            sql.AppendLine("      B.SyoshikiMei ")
            sql.AppendLine("     ,B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.KyokaSort ")
            sql.AppendLine("     ,B.SubjectCd ")

            result = _DB.Fill(sql.ToString)

            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 指定したKEYのListを返す
    ''' </summary>
    ''' <param name="prmGaki">検索キー</param>
    ''' <returns>取得できたList</returns>
    ''' <remarks></remarks>
    Function FindList(ByVal prmGaki As Integer) As List(Of TC_GAKUSYU_HYOTEI)

        Try
            ' Writes the keys that Find reads. SubjectCd -1 returns every row of the term, and
            ' prmGaki -1 returns the whole list. The result is a new list, empty when nothing
            ' matches.
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = -1

            Return LIST.FindAll(AddressOf Me.Find)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' 指定したKEYのデータを返す
    ''' </summary>
    ''' <param name="prmGaki">検索キー</param>
    ''' <param name="prmSubjectCd">検索キー</param>
    ''' <returns>取得できたデータ、条件を満たすデータがない場合は新しいインスタンス</returns>
    ''' <remarks></remarks>
    Function FindData(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As TC_GAKUSYU_HYOTEI

        Try
            ' Both keys are set before FindAll because Find reads them from the shared field, not
            ' from parameters.
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd

            Dim result As List(Of TC_GAKUSYU_HYOTEI) = LIST.FindAll(AddressOf Me.Find)
            ' On a miss, a new instance is returned instead of Nothing; SelectList relies on this
            ' when it tests TeacherId.
            If result.Count = 0 Then
                Return New TC_GAKUSYU_HYOTEI
            End If

            ' When several rows match, the first in LIST order is returned.
            Return result(0)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索を行う
    ''' </summary>
    ''' <param name="x">検証対象</param>
    ''' <returns>判定</returns>
    ''' <remarks></remarks>
    Private Function Find(ByVal x As TC_GAKUSYU_HYOTEI) As Boolean

        Try
            ' A key of -1 skips that comparison, and a row is rejected only if a non-wildcard key
            ' differs. Example: keys Gaki 2 and SubjectCd -1 accept every Gaki 2 row, whatever its
            ' subject.
            If (x.Gaki <> _FindStructure.Gaki AndAlso _FindStructure.Gaki <> -1) OrElse
                (x.SubjectCd <> _FindStructure.SubjectCd AndAlso _FindStructure.SubjectCd <> -1) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 一覧を再取得する
    ''' </summary>
    ''' <remarks></remarks>
    Sub Reload(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmSY As ComSys.SY, ByVal prmTC As TC)
        ' Replaces the DB object and rebuilds LIST the same way the constructor does, adding
        ' placeholders again for any gaps.
        _DB = prmDB
        SelectList(prmTeacherId, prmNen, prmSY, prmTC)
    End Sub

End Class
