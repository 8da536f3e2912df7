' Holds textbook unit rows from D_KYOUKASHO_TANGEN as an in-memory list and moves them between the
' database and that list. Each load builds a filtered SELECT, and SetDataTable folds rows that
' share one unit key into a single item whose MeateList collects each row's RenNo, Meate and
' Comment. InsertData does the reverse and writes one database row per MeateList entry. The Copy
' methods and 地域版 build new rows from ComTangen.FX sources and insert them straight into the
' database, along with related rows kept by other list classes. The delete methods clear
' D_KYOKASHO_BUNRUI_KOMOKU and D_KYOKASHO_DOTOKU_NAIYO_KOMOKU before D_KYOUKASHO_TANGEN, because
' their subqueries read that table, and several filters depend on the shared globals G_TeacherKbn,
' G_TeacherId, G_Nendo and G_Nen.
Imports ComLib
Imports ComShare.GL
Imports ComShare.CS

''' <summary>
''' 教科書単元情報のリスト
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_KYOUKASHO_TANGEN
    Inherits List(Of TC_KYOUKASHO_TANGEN)

    ''' <summary>
    ''' 新しいインスタンスを初期化します 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Loads every row of D_KYOUKASHO_TANGEN with no teacher, year or SakujoFlg filter. It passes
    ''' String.Empty as the teacher ID, which is not "ZENKO", so rows are merged by SetDataTable;
    ''' the merge key includes TeacherId, so rows of different teachers stay separate.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB)
        Dim strSQL As New ComLib.StringBuilderEx

        With strSQL
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM")
            .AppendLine("    D_KYOUKASHO_TANGEN")
            .AppendLine("WHERE")
            ' The always-true 0 = 0 lets every optional filter that follows begin with AND,
            ' whether or not an earlier filter was added.
            .AppendLine("    0 = 0")

            ' This ordering sets the list order that every Find method and GetJunkyo walk when
            ' they return the first match. It also decides which row of a merge group becomes the
            ' kept item and the order in which Meate entries reach it.
            .AppendLine("ORDER BY")
            .AppendLine("    SubjectSeqNo ")
            .AppendLine("   ,Gaki")
            .AppendLine("   ,Sort")
        End With

        Using DT As DataTable = prmDB.Fill(strSQL.ToString)
            SetDataTable(DT, String.Empty)
        End Using
    End Sub
    ''' <summary>
    ''' 新しいインスタンスを初期化します 
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmClassId"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmClassId As String)
        ' Delegates to the three-argument Reload, which passes no Nen array, so the year filter
        ' falls back to the G_Nen rule.
        Reload(prmDB, prmTeacherId, prmClassId)
    End Sub
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmClassId As String, ByVal prmSubjectSeqNo As Integer)
        ' The argument order differs between the two calls: this constructor takes prmNen before
        ' prmClassId, while Reload takes prmClassId before prmNen. Because the list is still empty
        ' here, Reload's removal step finds nothing to remove.
        Reload(prmDB, prmTeacherId, prmClassId, prmNen, prmSubjectSeqNo)
    End Sub
    ''' <summary>
    ''' データの再読込み
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub Reload(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmClassId As String)
        ' Passing Nothing for the Nen array sends the main Reload into its G_Nen branch. Passing
        ' False for blnAppend clears the list first.
        Reload(prmDB, prmTeacherId, prmClassId, False, False, Nothing)
    End Sub
    ''' <summary>
    ''' Builds one SELECT from the optional filters and feeds the result to SetDataTable. With
    ''' blnAppend True the list is kept, and because FindMergeData searches the whole list, newly
    ''' read rows can merge into items that were loaded earlier.
    ''' </summary>
    Public Sub Reload(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmClassId As String, _
                      ByVal blnAppend As Boolean, ByVal blnInclude As Boolean, ByVal prmNen As Integer())
        '読み直し時に追加読み込み許可
        If blnAppend = False Then
            Clear()
        End If

        Dim strSQL As New ComLib.StringBuilderEx

        With strSQL
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM")
            .AppendLine("    D_KYOUKASHO_TANGEN")
            .AppendLine("WHERE")
            .AppendLine("    0 = 0")

            '先生ID
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                ' The teacher filter is skipped for a null or empty ID, so rows of every teacher
                ' are read.
                .AppendLine("AND TeacherId = {0}", prmTeacherId)
            End If

            ' A non-empty array chooses between IN and NOT IN. For example, prmNen {1, 2} with
            ' blnInclude False loads every Nen except 1 and 2. A Nothing or empty array falls to
            ' the else branch, where Nen is limited to G_Nen only under the teacher-category and
            ' "ZENKO" test.
            If Not prmNen Is Nothing AndAlso prmNen.Length > 0 Then
                If blnInclude Then
                    .AppendIn("AND Nen", prmNen)
                Else
                    .AppendNotIn("AND Nen", prmNen)
                End If
            Else
                '学内で全校以外
                If G_TeacherKbn.ToString() = InputCharTypeExtend.ToID(clsCst.先生区分.学内) AndAlso prmTeacherId <> "ZENKO" Then
                    '学年
                    .AppendLine("AND Nen = {0}", G_Nen)
                End If
            End If

            '教師の時はクラスを見る
            If G_TeacherKbn.ToString() = InputCharTypeExtend.ToID(clsCst.先生区分.学内) AndAlso String.IsNullOrEmpty(prmClassId) = False Then
                'クラスID
                .AppendLine("AND ClassId = {0}", prmClassId)
            End If

            ' For "ZENKO" the SakujoFlg filter is left out, so its loads include rows with
            ' SakujoFlg set. CopyFromZenko skips those rows itself.
            If prmTeacherId <> "ZENKO" Then
                .AppendLine("AND SakujoFlg = 0")
            End If

            .AppendLine("ORDER BY")
            .AppendLine("    SubjectSeqNo ")
            .AppendLine("   ,Gaki")
            .AppendLine("   ,Sort")
        End With

        ' The DataTable is disposed once SetDataTable has copied every row into list items, so the
        ' list holds no reference to it.
        Using DT As DataTable = prmDB.Fill(strSQL.ToString)
            SetDataTable(DT, prmTeacherId)
        End Using
    End Sub
    ''' <summary>
    ''' Replaces only one Nen and SubjectSeqNo slice of the list. Matching items are removed from
    ''' memory and then the slice is re-read and appended, so items of other years and subjects stay
    ''' untouched.
    ''' </summary>
    Public Sub Reload(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmClassId As String, ByVal prmNen As Integer, ByVal prmSubjectSeqNo As Integer)
        'まず既存のデータを削除する
        Dim i As Integer = 0
        Dim DAT As TC_KYOUKASHO_TANGEN

        ' Walking the indexes backwards keeps RemoveAt from shifting items that have not yet been
        ' visited.
        For i = Me.Count - 1 To 0 Step -1
            DAT = Me.Item(i)
            If DAT.Nen = prmNen AndAlso DAT.SubjectSeqNo = prmSubjectSeqNo Then
                Me.RemoveAt(i)
            End If
        Next

        Dim strSQL As New ComLib.StringBuilderEx

        With strSQL
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM")
            .AppendLine("    D_KYOUKASHO_TANGEN")
            .AppendLine("WHERE")
            .AppendLine("    0 = 0")

            '先生ID
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                .AppendLine("AND TeacherId = {0}", prmTeacherId)
            End If

            ' Nen and SubjectSeqNo are always filtered here, matching the removal loop above so
            ' the re-read rows replace the removed set.
            .AppendLine("AND Nen = {0}", prmNen)
            .AppendLine("AND SubjectSeqNo = {0}", prmSubjectSeqNo)

            '教師の時はクラスを見る
            If G_TeacherKbn.ToString() = InputCharTypeExtend.ToID(clsCst.先生区分.学内) Then
                'クラスID
                .AppendLine("AND ClassId = {0}", prmClassId)
            End If

            If prmTeacherId <> "ZENKO" Then
                .AppendLine("AND SakujoFlg = 0")
            End If

            .AppendLine("ORDER BY")
            .AppendLine("    SubjectSeqNo ")
            .AppendLine("   ,Gaki")
            .AppendLine("   ,Sort")
        End With

        Using DT As DataTable = prmDB.Fill(strSQL.ToString)
            SetDataTable(DT, prmTeacherId)
        End Using
    End Sub

    ''' <summary>
    ''' DataTableにセット
    ''' </summary>
    ''' <param name="dt"></param>
    ''' <remarks></remarks>
    Private Sub SetDataTable(ByVal dt As DataTable, ByVal prmTeacherId As String)
        ' Turns each DataRow into an item, fills in a missing subject name, and merges rows by
        ' unit key unless the teacher is "ZENKO". Rows arrive in the SELECT's order, so the first
        ' row of each key group decides the kept item's columns.
        For Each dr As DataRow In dt.Rows
            Dim DAT As New TC_KYOUKASHO_TANGEN

            ' Fills a fresh item from the current row, and its field values drive the checks
            ' below.
            DB.clsDB.SetDataValue(DAT, dt, dr)

            '教科名が設定されていないか
            If String.IsNullOrEmpty(DAT.SubjectNm) AndAlso DAT.JisakuFlg <> 1 Then
                ' For example, a row with an empty SubjectNm, JisakuFlg 0 and TangenNm "X" ends up
                ' with SubjectNm "X". A row with JisakuFlg 1 keeps its empty name.
                DAT.SubjectNm = DAT.TangenNm
            End If

            ' Rows of "ZENKO" are added one per database row without merging, so their MeateList
            ' stays empty. For every other teacher, rows that share teacher, year, grade, class, unit
            ' code, BunkatuNo and SubjectSeqNo are merged into the first item found.
            If prmTeacherId <> "ZENKO" Then
                Dim DAT2 As TC_KYOUKASHO_TANGEN
                '同じ単元のデータが既にあるか
                DAT2 = FindMergeData(DAT)
                ' No earlier item has this key, so this row becomes the kept item and is added to
                ' the list.
                If DAT2 Is Nothing Then
                    '新しい単元
                    Add(DAT)

                    ' RenNo 0 marks a row that carries no Meate entry. InsertData writes exactly
                    ' such a row for an item with an empty MeateList, so that item reloads with an
                    ' empty MeateList again.
                    If DAT.RenNo <> 0 Then
                        Dim MEATE As New TC_MEATE
                        MEATE.RenNo = DAT.RenNo
                        MEATE.Meate = DAT.Meate
                        MEATE.Comment = DAT.Comment

                        DAT.MeateList.Add(MEATE.RenNo, MEATE)
                    End If
                Else
                    'メモ欄を追加する
                    If DAT.RenNo <> 0 Then
                        ' For a later row of the same key, only its RenNo, Meate and Comment are
                        ' kept, as an entry in the first item's MeateList. Its other columns are
                        ' dropped. For example, three rows with RenNo 1, 2 and 3 become one item
                        ' whose MeateList holds keys 1, 2 and 3.
                        Dim MEATE As New TC_MEATE
                        MEATE.RenNo = DAT.RenNo
                        MEATE.Meate = DAT.Meate
                        MEATE.Comment = DAT.Comment

                        DAT2.MeateList.Add(MEATE.RenNo, MEATE)
                    End If
                End If
            Else
                ' For "ZENKO" each database row becomes its own item, even when several rows share
                ' a unit key.
                Add(DAT)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scans the whole list, including items from earlier appended loads, and returns the first
    ''' item that equals prmDAT in all seven key fields, or Nothing. The cost grows with the list
    ''' size for each row loaded.
    ''' </summary>
    Private Function FindMergeData(ByVal prmDAT As TC_KYOUKASHO_TANGEN) As TC_KYOUKASHO_TANGEN
        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If DAT.TeacherId = prmDAT.TeacherId AndAlso DAT.Nendo = prmDAT.Nendo AndAlso DAT.Nen = prmDAT.Nen AndAlso DAT.ClassId = prmDAT.ClassId AndAlso DAT.KyoukashoTangenCd = prmDAT.KyoukashoTangenCd AndAlso DAT.BunkatuNo = prmDAT.BunkatuNo AndAlso DAT.SubjectSeqNo = prmDAT.SubjectSeqNo Then
                Return DAT
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' 検索処理
    ''' </summary>
    ''' <param name="prmSubjectCd"></param>
    ''' <param name="prmTangenCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As TC_KYOUKASHO_TANGEN
        ' Returns the first item in list order with this SubjectCd and unit code, or Nothing.
        ' Other fields such as Nen or ClassId are not compared, so the first match may belong to
        ' any of them.
        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If DAT.SubjectCd = prmSubjectCd AndAlso DAT.KyoukashoTangenCd = prmTangenCd Then
                Return DAT
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' 検索
    ''' </summary>
    ''' <param name="prmNen"></param>
    ''' <param name="prmGaki"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmNen As Integer, ByVal prmGaki As Integer) As List(Of TC_KYOUKASHO_TANGEN)
        ' A value of -1 acts as a wildcard for its field. For example, FindList(3, -1) returns
        ' every item with Nen 3 in any Gaki, and FindList(-1, -1) returns the whole list. The
        ' returned list is new, but it holds the same item objects.
        Dim OUT As New List(Of TC_KYOUKASHO_TANGEN)

        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If (DAT.Nen = prmNen OrElse prmNen = -1) AndAlso (DAT.Gaki = prmGaki OrElse prmGaki = -1) Then
                OUT.Add(DAT)
            End If
        Next

        Return OUT
    End Function
    ''' <summary>
    ''' Same as the two-argument form with SubjectCd added as a third filter, where -1 again means
    ''' any value.
    ''' </summary>
    Public Function FindList(ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of TC_KYOUKASHO_TANGEN)
        Dim OUT As New List(Of TC_KYOUKASHO_TANGEN)

        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If (DAT.Nen = prmNen OrElse prmNen = -1) AndAlso (DAT.Gaki = prmGaki OrElse prmGaki = -1) AndAlso (DAT.SubjectCd = prmSubjectCd OrElse prmSubjectCd = -1) Then
                OUT.Add(DAT)
            End If
        Next

        Return OUT
    End Function
    ''' <summary>
    ''' Filters on SubjectSeqNo instead of SubjectCd; -1 means any value for each of the three
    ''' fields.
    ''' </summary>
    Public Function FindListEx(ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectSeqNo As Integer) As List(Of TC_KYOUKASHO_TANGEN)
        Dim OUT As New List(Of TC_KYOUKASHO_TANGEN)

        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If (DAT.Nen = prmNen OrElse prmNen = -1) AndAlso (DAT.Gaki = prmGaki OrElse prmGaki = -1) AndAlso (DAT.SubjectSeqNo = prmSubjectSeqNo OrElse prmSubjectSeqNo = -1) Then
                OUT.Add(DAT)
            End If
        Next

        Return OUT
    End Function
    ''' <summary>
    ''' JunkyoCd has no wildcard and must match exactly, while -1 still works for Nen, Gaki and
    ''' SubjectCd.
    ''' </summary>
    Public Function FindList(ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmJunkyoCd As String) As List(Of TC_KYOUKASHO_TANGEN)
        Dim OUT As New List(Of TC_KYOUKASHO_TANGEN)

        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If (DAT.Nen = prmNen OrElse prmNen = -1) AndAlso (DAT.Gaki = prmGaki OrElse prmGaki = -1) AndAlso (DAT.SubjectCd = prmSubjectCd OrElse prmSubjectCd = -1) AndAlso DAT.JunkyoCd = prmJunkyoCd Then
                OUT.Add(DAT)
            End If
        Next

        Return OUT
    End Function

    ''' <summary>
    ''' A null or empty prmSubjectNm matches every name. Because SetDataTable may have copied
    ''' TangenNm into SubjectNm, a search by name can also match units whose subject name was blank
    ''' in the database.
    ''' </summary>
    Public Function FindList(ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectNm As String) As List(Of TC_KYOUKASHO_TANGEN)
        Dim OUT As New List(Of TC_KYOUKASHO_TANGEN)

        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If (DAT.Nen = prmNen OrElse prmNen = -1) AndAlso (DAT.Gaki = prmGaki OrElse prmGaki = -1) AndAlso (DAT.SubjectNm = prmSubjectNm OrElse String.IsNullOrEmpty(prmSubjectNm)) Then
                OUT.Add(DAT)
            End If
        Next

        Return OUT
    End Function

    ''' <summary>
    ''' 検索処理
    ''' </summary>
    ''' <param name="prmTangenCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmTangenCd As String, ByVal prmBunkatuNo As Integer, ByVal prmSubjectSeqNo As Integer) As TC_KYOUKASHO_TANGEN
        ' Returns the first item with this unit code, BunkatuNo and SubjectSeqNo, or Nothing.
        ' ClassId and Nen are not compared.
        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If DAT.KyoukashoTangenCd = prmTangenCd AndAlso DAT.BunkatuNo = prmBunkatuNo AndAlso DAT.SubjectSeqNo = prmSubjectSeqNo Then
                Return DAT
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' 検索処理
    ''' </summary>
    ''' <param name="prmTangenCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmClassId As String, ByVal prmTangenCd As String, ByVal prmBunkatuNo As Integer, ByVal prmSubjectSeqNo As Integer) As TC_KYOUKASHO_TANGEN
        ' Same as the three-field FindData, with ClassId also required to match.
        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If DAT.ClassId = prmClassId AndAlso DAT.KyoukashoTangenCd = prmTangenCd AndAlso DAT.BunkatuNo = prmBunkatuNo AndAlso DAT.SubjectSeqNo = prmSubjectSeqNo Then
                Return DAT
            End If
        Next

        Return Nothing
    End Function

    '指定した科目の準拠コードを取得する。
    Public Function GetJunkyo(ByVal prmNen As Integer, ByVal prmSubjectCd As Integer) As String
        ' Returns the JunkyoCd of the first item with this Nen and SubjectCd, or String.Empty when
        ' there is none. A caller cannot tell a missing item apart from an item whose JunkyoCd is
        ' empty.
        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If DAT.Nen = prmNen AndAlso DAT.SubjectCd = prmSubjectCd Then
                Return DAT.JunkyoCd
            End If
        Next

        Return String.Empty
    End Function

    ''' <summary>
    ''' Same as GetJunkyo, but the subject is matched by SubjectSeqNo instead of SubjectCd.
    ''' </summary>
    Public Function GetJunkyoEx(ByVal prmNen As Integer, ByVal prmSubjectSeqNo As Integer) As String
        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If DAT.Nen = prmNen AndAlso DAT.SubjectSeqNo = prmSubjectSeqNo Then
                Return DAT.JunkyoCd
            End If
        Next

        Return String.Empty
    End Function

    ''' <summary>
    ''' データが存在するかを確認する
    ''' </summary>
    ''' <param name="DB"></param>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmNen"></param>
    ''' <param name="prmClassId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function HasData(ByVal DB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmClassId As String) As Boolean
        ' A Shared check that reads the matching rows in full and returns True when at least one
        ' row exists. Nen is always filtered, the teacher only when the ID is given, and SakujoFlg
        ' except for "ZENKO".
        Dim strSQL As New ComLib.StringBuilderEx

        With strSQL
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM")
            .AppendLine("    D_KYOUKASHO_TANGEN")
            .AppendLine("WHERE")
            .AppendLine("    0 = 0")

            '先生ID
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                .AppendLine("AND TeacherId = {0}", prmTeacherId)
            End If

            .AppendLine("AND Nen = {0}", prmNen)

            ' The class filter depends only on prmClassId being non-empty. The Reload methods
            ' instead also require the teacher category to match.
            If String.IsNullOrEmpty(prmClassId) = False Then
                'クラスID
                .AppendLine("AND ClassId = {0}", prmClassId)
            End If

            If prmTeacherId <> "ZENKO" Then
                .AppendLine("AND SakujoFlg = 0")
            End If
        End With

        Using DT As DataTable = DB.Fill(strSQL.ToString)
            If DT.Rows.Count > 0 Then
                Return True
            End If
        End Using

        Return False
    End Function

    ''' <summary>
    ''' データの更新
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <param name="prmTeacherId"></param>
    ''' <remarks></remarks>
    Public Sub UpdateEx(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        'DBいったん削除
        DeleteDataEx(prmDB, prmTeacherId, prmNen)
        'DB登録
        InsertAll(prmDB, prmTeacherId, prmNen)
    End Sub

    ''' <summary>
    ''' Saves each item through its own Update call. Unlike the three-argument UpdateEx, no rows are
    ''' deleted first and no items are split into one row per Meate entry here.
    ''' </summary>
    Public Sub UpdateEx(ByVal prmDB As ComLib.DB.clsDB)
        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            DAT.Update(prmDB)
        Next
    End Sub

    ''' <summary>
    ''' すべてのデータをDB登録
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub InsertAll(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        ' Only items whose Nen equals prmNen are inserted. prmTeacherId replaces each inserted
        ' item's TeacherId, so items loaded for another teacher are written under this one.
        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If DAT.Nen = prmNen Then
                InsertData(prmDB, prmTeacherId, DAT)
            End If
        Next
    End Sub

    ''' <summary>
    ''' データの登録
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub InsertData(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal DAT As TC_KYOUKASHO_TANGEN)
        '教科書単元情報格納
        If DAT.MeateList.Count > 0 Then
            'メモ欄ごとに行を登録
            For Each RenNo As Integer In DAT.MeateList.Keys
                ' One row is inserted per MeateList entry, which undoes the merge done by
                ' SetDataTable. A fresh SqlSupporter is made for each row so no values carry over
                ' from the previous insert.
                Dim SQL As New SqlSupporter

                DAT.TeacherId = prmTeacherId
                If String.IsNullOrEmpty(DAT.ClassId) Then
                    ' A null or empty ClassId is written as a single space. The item itself is
                    ' changed, so it keeps the space after the call.
                    DAT.ClassId = " "
                End If

                ' The item's RenNo, Meate and Comment are overwritten for each entry. After the
                ' loop the item holds the values of the last key visited.
                DAT.RenNo = RenNo
                DAT.Meate = DAT.MeateList(RenNo).Meate
                DAT.Comment = DAT.MeateList(RenNo).Comment

                ' Besides DAT, AddEx receives the names GakiRow, GakiNo and MeateList, the same
                ' three in both branches. The MeateList contents reach the table only through the
                ' RenNo, Meate and Comment fields set just above.
                SQL.AddEx(DAT, "GakiRow", "GakiNo", "MeateList")
                prmDB.Execute(SQL.InsertSql("D_KYOUKASHO_TANGEN"), False)
            Next
        Else
            ' With no Meate entries, a single row is written with RenNo 0 and empty Meate and
            ' Comment. SetDataTable reads this back as an item with no Meate entries.
            Dim SQL As New SqlSupporter

            DAT.TeacherId = prmTeacherId
            If String.IsNullOrEmpty(DAT.ClassId) Then
                DAT.ClassId = " "
            End If

            DAT.RenNo = 0
            DAT.Meate = String.Empty
            DAT.Comment = String.Empty

            SQL.AddEx(DAT, "GakiRow", "GakiNo", "MeateList")
            prmDB.Execute(SQL.InsertSql("D_KYOUKASHO_TANGEN"), False)
        End If
    End Sub
    ''' <summary>
    ''' データの削除
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmSubjectCd As Integer)
        Dim SQL As New SqlSupporter

        ' A prmNen of -1 drops the Nen condition, so rows of every Nen for this teacher and
        ' SubjectCd go from all three tables. These deletes filter each table directly, so their
        ' order does not affect what is removed.
        If prmNen <> -1 Then
            prmDB.Execute(SQL.DeleteSql("D_KYOUKASHO_TANGEN", StringBuilderEx.Format("TeacherId = {0} AND Nen = {1} AND SubjectCd = {2}", prmTeacherId, prmNen, prmSubjectCd)), False)
            prmDB.Execute(SQL.DeleteSql("D_KYOKASHO_BUNRUI_KOMOKU", StringBuilderEx.Format("TeacherId = {0} AND Nen = {1} AND SubjectCd = {2}", prmTeacherId, prmNen, prmSubjectCd)), False)
            prmDB.Execute(SQL.DeleteSql("D_KYOKASHO_DOTOKU_NAIYO_KOMOKU", StringBuilderEx.Format("TeacherId = {0} AND Nen = {1} AND SubjectCd = {2}", prmTeacherId, prmNen, prmSubjectCd)), False)
        Else
            prmDB.Execute(SQL.DeleteSql("D_KYOUKASHO_TANGEN", StringBuilderEx.Format("TeacherId = {0} AND SubjectCd = {1}", prmTeacherId, prmSubjectCd)), False)
            prmDB.Execute(SQL.DeleteSql("D_KYOKASHO_BUNRUI_KOMOKU", StringBuilderEx.Format("TeacherId = {0} AND SubjectCd = {1}", prmTeacherId, prmSubjectCd)), False)
            prmDB.Execute(SQL.DeleteSql("D_KYOKASHO_DOTOKU_NAIYO_KOMOKU", StringBuilderEx.Format("TeacherId = {0} AND SubjectCd = {1}", prmTeacherId, prmSubjectCd)), False)
        End If
    End Sub
    ''' <summary>
    ''' データの削除
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub DeleteDataEx(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        ' Deletes only from D_KYOUKASHO_TANGEN, and only by teacher and Nen. Rows in the two
        ' related tables are left in place. The three-argument UpdateEx runs this before InsertAll
        ' so that re-inserted rows do not duplicate the old ones.
        Dim SQL As New SqlSupporter

        prmDB.Execute(SQL.DeleteSql("D_KYOUKASHO_TANGEN", StringBuilderEx.Format("TeacherId = {0} AND Nen = {1}", prmTeacherId, prmNen)), False)
    End Sub
    ''' <summary>
    ''' Deletes through each item's own Delete method, one call per item in list order.
    ''' </summary>
    Public Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB)
        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            DAT.Delete(prmDB)
        Next
    End Sub
    ''' <summary>
    ''' データの削除
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmSubjectCd As Integer, ByVal prmSubjectSeqNo As Integer)
        ' The two child tables are cleared first because their IN subqueries select unit codes
        ' from D_KYOUKASHO_TANGEN. If the unit rows went first, those subqueries would find
        ' nothing and the child rows would stay.
        Dim strSQL As New ComLib.StringBuilderEx

        With strSQL
            .AppendLine("DELETE FROM D_KYOKASHO_BUNRUI_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND KyoukashoTangenCd IN (")
            .AppendLine("        SELECT KyoukashoTangenCd")
            .AppendLine("        FROM")
            .AppendLine("            D_KYOUKASHO_TANGEN")
            .AppendLine("        WHERE")
            .AppendLine("            TeacherId = {0}", prmTeacherId)
            .AppendLine("        AND Nen = {0}", prmNen)
            .AppendLine("        AND SubjectCd = {0}", prmSubjectCd)
            .AppendLine("        AND SubjectSeqNo = {0}", prmSubjectSeqNo)
            .AppendLine("        )")
        End With

        ' Executes the first DELETE before the builder is cleared and reused for the next
        ' statement.
        prmDB.Execute(strSQL.ToString, False)

        With strSQL
            .Clear()

            .AppendLine("DELETE FROM D_KYOKASHO_DOTOKU_NAIYO_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND KyoukashoTangenCd IN (")
            .AppendLine("        SELECT KyoukashoTangenCd")
            .AppendLine("        FROM")
            .AppendLine("            D_KYOUKASHO_TANGEN")
            .AppendLine("        WHERE")
            .AppendLine("            TeacherId = {0}", prmTeacherId)
            .AppendLine("        AND Nen = {0}", prmNen)
            .AppendLine("        AND SubjectCd = {0}", prmSubjectCd)
            .AppendLine("        AND SubjectSeqNo = {0}", prmSubjectSeqNo)
            .AppendLine("        )")

        End With

        prmDB.Execute(strSQL.ToString, False)

        With strSQL
            .Clear()

            .AppendLine("DELETE FROM D_KYOUKASHO_TANGEN")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND Nen = {0}", prmNen)
            .AppendLine("AND SubjectCd = {0}", prmSubjectCd)
            .AppendLine("AND SubjectSeqNo = {0}", prmSubjectSeqNo)

        End With

        ' The unit rows are deleted last, after both child deletes have read their codes.
        prmDB.Execute(strSQL.ToString, False)
    End Sub
    ''' <summary>
    ''' データの削除
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        ' Same three-step order as above, limited to SubjectSeqNo below 900 in every step, so rows
        ' with SubjectSeqNo 900 or above are kept.
        Dim strSQL As New ComLib.StringBuilderEx

        With strSQL
            .AppendLine("DELETE FROM D_KYOKASHO_BUNRUI_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND KyoukashoTangenCd IN (")
            .AppendLine("        SELECT KyoukashoTangenCd")
            .AppendLine("        FROM")
            .AppendLine("            D_KYOUKASHO_TANGEN")
            .AppendLine("        WHERE")
            .AppendLine("            TeacherId = {0}", prmTeacherId)
            .AppendLine("        AND Nen = {0}", prmNen)
            .AppendLine("        AND SubjectSeqNo < 900")
            .AppendLine("        )")
        End With

        prmDB.Execute(strSQL.ToString, False)

        With strSQL
            .Clear()

            .AppendLine("DELETE FROM D_KYOKASHO_DOTOKU_NAIYO_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND KyoukashoTangenCd IN (")
            .AppendLine("        SELECT KyoukashoTangenCd")
            .AppendLine("        FROM")
            .AppendLine("            D_KYOUKASHO_TANGEN")
            .AppendLine("        WHERE")
            .AppendLine("            TeacherId = {0}", prmTeacherId)
            .AppendLine("        AND Nen = {0}", prmNen)
            .AppendLine("        AND SubjectSeqNo < 900")
            .AppendLine("        )")

        End With

        prmDB.Execute(strSQL.ToString, False)

        With strSQL
            .Clear()


            .AppendLine("DELETE FROM D_KYOUKASHO_TANGEN")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND Nen = {0}", prmNen)
            .AppendLine("AND SubjectSeqNo < 900")

        End With

        prmDB.Execute(strSQL.ToString, False)
    End Sub
    ''' <summary>
    ''' データの削除
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Shared Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmClassId As String, ByVal prmSubjectCd As Integer, ByVal prmSubjectSeqNo As Integer)
        ' A Shared variant where -1 for SubjectCd or SubjectSeqNo drops that condition and an
        ' empty prmClassId drops the class condition. For the child tables, ClassId is checked
        ' both on the child row and inside the subquery. Children are deleted before
        ' D_KYOUKASHO_TANGEN for the same subquery reason as the other overloads.
        Dim strSQL As New ComLib.StringBuilderEx

        With strSQL
            .AppendLine("DELETE FROM D_KYOKASHO_BUNRUI_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            If String.IsNullOrEmpty(prmClassId) = False Then
                .AppendLine("AND ClassId = {0}", prmClassId)
            End If

            .AppendLine("AND KyoukashoTangenCd IN (")
            .AppendLine("        SELECT KyoukashoTangenCd")
            .AppendLine("        FROM")
            .AppendLine("            D_KYOUKASHO_TANGEN")
            .AppendLine("        WHERE")
            .AppendLine("            TeacherId = {0}", prmTeacherId)
            .AppendLine("        AND Nen = {0}", prmNen)
            If prmSubjectCd <> -1 Then
                .AppendLine("        AND SubjectCd = {0}", prmSubjectCd)
            End If
            If prmSubjectSeqNo <> -1 Then
                .AppendLine("        AND SubjectSeqNo = {0}", prmSubjectSeqNo)
            End If

            If String.IsNullOrEmpty(prmClassId) = False Then
                .AppendLine("        AND ClassId = {0}", prmClassId)
            End If

            .AppendLine("        )")
        End With

        prmDB.Execute(strSQL.ToString, False)

        With strSQL
            .Clear()

            .AppendLine("DELETE FROM D_KYOKASHO_DOTOKU_NAIYO_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            If String.IsNullOrEmpty(prmClassId) = False Then
                .AppendLine("AND ClassId = {0}", prmClassId)
            End If

            .AppendLine("AND KyoukashoTangenCd IN (")
            .AppendLine("        SELECT KyoukashoTangenCd")
            .AppendLine("        FROM")
            .AppendLine("            D_KYOUKASHO_TANGEN")
            .AppendLine("        WHERE")
            .AppendLine("            TeacherId = {0}", prmTeacherId)
            .AppendLine("        AND Nen = {0}", prmNen)
            If prmSubjectCd <> -1 Then
                .AppendLine("        AND SubjectCd = {0}", prmSubjectCd)
            End If
            If prmSubjectSeqNo <> -1 Then
                .AppendLine("        AND SubjectSeqNo = {0}", prmSubjectSeqNo)
            End If
            If String.IsNullOrEmpty(prmClassId) = False Then
                .AppendLine("        AND ClassId = {0}", prmClassId)
            End If
            .AppendLine("        )")

        End With

        prmDB.Execute(strSQL.ToString, False)

        With strSQL
            .Clear()

            ' The unit table gets the same optional SubjectCd, SubjectSeqNo and ClassId conditions
            ' that the subqueries used, so it loses the same set of unit rows.
            .AppendLine("DELETE FROM D_KYOUKASHO_TANGEN")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND Nen = {0}", prmNen)
            If prmSubjectCd <> -1 Then
                .AppendLine("        AND SubjectCd = {0}", prmSubjectCd)
            End If
            If prmSubjectSeqNo <> -1 Then
                .AppendLine("        AND SubjectSeqNo = {0}", prmSubjectSeqNo)
            End If
            If String.IsNullOrEmpty(prmClassId) = False Then
                .AppendLine("AND ClassId = {0}", prmClassId)
            End If

        End With

        prmDB.Execute(strSQL.ToString, False)
    End Sub

    Public Shared Sub DeleteMoveData(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmClassId As String, ByVal prmSubjectSeqNo As Integer)
        ' Removes the units recorded in D_KYOKASHO_MOVED for this teacher, Nen, class and
        ' OriginalSubjectSeqNo. Every step draws its unit codes from D_KYOKASHO_MOVED, so the two
        ' child tables and D_KYOUKASHO_TANGEN are cleared before the MOVED rows.
        Dim strSQL As New ComLib.StringBuilderEx

        With strSQL
            .AppendLine("DELETE FROM D_KYOKASHO_BUNRUI_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND ClassId = {0}", prmClassId)
            .AppendLine("AND KyoukashoTangenCd IN (")
            .AppendLine("        SELECT KyoukashoTangenCd")
            .AppendLine("        FROM")
            .AppendLine("            D_KYOKASHO_MOVED")
            .AppendLine("        WHERE")
            .AppendLine("            TeacherId = {0}", prmTeacherId)
            .AppendLine("        AND Nen = {0}", prmNen)
            .AppendLine("        AND OriginalSubjectSeqNo = {0}", prmSubjectSeqNo)
            .AppendLine("        AND ClassId = {0}", prmClassId)
            .AppendLine("        )")
        End With

        prmDB.Execute(strSQL.ToString, False)

        With strSQL
            .Clear()

            .AppendLine("DELETE FROM D_KYOKASHO_DOTOKU_NAIYO_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND ClassId = {0}", prmClassId)
            .AppendLine("AND KyoukashoTangenCd IN (")
            .AppendLine("        SELECT KyoukashoTangenCd")
            .AppendLine("        FROM")
            .AppendLine("            D_KYOKASHO_MOVED")
            .AppendLine("        WHERE")
            .AppendLine("            TeacherId = {0}", prmTeacherId)
            .AppendLine("        AND Nen = {0}", prmNen)
            .AppendLine("        AND OriginalSubjectSeqNo = {0}", prmSubjectSeqNo)
            .AppendLine("        AND ClassId = {0}", prmClassId)
            .AppendLine("        )")

        End With

        prmDB.Execute(strSQL.ToString, False)

        With strSQL
            .Clear()

            ' Only unit rows of this class whose codes are still listed in D_KYOKASHO_MOVED are
            ' deleted, not every row of the subject.
            .AppendLine("DELETE FROM D_KYOUKASHO_TANGEN")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND Nen = {0}", prmNen)
            .AppendLine("AND ClassId = {0}", prmClassId)
            .AppendLine("AND KyoukashoTangenCd IN (")
            .AppendLine("        SELECT KyoukashoTangenCd")
            .AppendLine("        FROM")
            .AppendLine("            D_KYOKASHO_MOVED")
            .AppendLine("        WHERE")
            .AppendLine("            TeacherId = {0}", prmTeacherId)
            .AppendLine("        AND Nen = {0}", prmNen)
            .AppendLine("        AND OriginalSubjectSeqNo = {0}", prmSubjectSeqNo)
            .AppendLine("        AND ClassId = {0}", prmClassId)
            .AppendLine("        )")

        End With

        prmDB.Execute(strSQL.ToString, False)


        '科目移動テーブルの情報を該当科目のデータを削除
        With strSQL
            .Clear()

            ' Runs last because all three earlier statements read their unit codes from
            ' D_KYOKASHO_MOVED.
            .AppendLine("DELETE FROM D_KYOKASHO_MOVED")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND Nen = {0}", prmNen)
            .AppendLine("AND ClassId = {0}", prmClassId)
            .AppendLine("AND OriginalSubjectSeqNo = {0}", prmSubjectSeqNo)
        End With

        prmDB.Execute(strSQL.ToString, False)
    End Sub

    ''' <summary>
    ''' メモ欄をセット
    ''' </summary>
    ''' <param name="prmFX"></param>
    ''' <remarks></remarks>
    Public Sub SetMeate(ByVal prmFX As ComTangen.FX)
        ' For each item whose unit code appears in the FX Meate dictionary, adds one entry per FX
        ' Meate in dictionary order, with RenNo counting from 1. Only Meate is copied, so each
        ' entry's Comment keeps its default. Items whose code is absent keep their MeateList as it
        ' was.
        Dim MEATE As TC_MEATE

        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If prmFX.L_FX_MEATE.MeateDic.ContainsKey(DAT.KyoukashoTangenCd) Then
                ' RenNo restarts at 1 for every item, so two items with the same unit code each
                ' get keys 1, 2 and so on.
                Dim RenNo As Integer = 1

                For Each FX_MEATE As ComTangen.FX_MEATE In prmFX.L_FX_MEATE.MeateDic(DAT.KyoukashoTangenCd)
                    MEATE = New TC_MEATE
                    MEATE.RenNo = RenNo
                    MEATE.Meate = FX_MEATE.Meate

                    DAT.MeateList.Add(MEATE.RenNo, MEATE)

                    RenNo = RenNo + 1
                Next
            Else
                '存在しない教科書単元コードなのでメモ欄なし
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copy From 全校データ
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub CopyFromZenko(ByVal prmDB As ComLib.DB.clsDB, ByVal prmFX As ComTangen.FX, ByVal Z_TC_KYOKASHO_TANGEN As LIST_TC_KYOUKASHO_TANGEN, ByVal prmNen As Integer, ByVal prmClassId As String, ByVal prmZenkoSubjectSeqNo As Integer, ByVal prmSubjectSeqNo As Integer)
        'Insert新規データ
        Dim DAT_TC_KYOUKASHO_TANGEN As TC_KYOUKASHO_TANGEN
        '教科書単元コード
        Dim wkTangenList As New Dictionary(Of String, List(Of TC_KYOUKASHO_TANGEN))
        ' wkDATList keeps the copied items in source-list order for insertion, while wkTangenList
        ' groups the same objects by unit code so Meate entries can be spread across the items
        ' that share a code.
        Dim wkDATList As New List(Of TC_KYOUKASHO_TANGEN)

        '単元並び替え
        For Each Z_DAT As TC_KYOUKASHO_TANGEN In Z_TC_KYOKASHO_TANGEN
            '対象学年・科目のデータのみコピー
            If Z_DAT.Nen <> prmNen OrElse Z_DAT.SubjectSeqNo <> prmZenkoSubjectSeqNo Then
                ' Only source items of the requested Nen and of the source SubjectSeqNo
                ' prmZenkoSubjectSeqNo are copied.
                Continue For
            End If
            If Z_DAT.SakujoFlg = 1 Then
                ' Source rows with SakujoFlg 1 are skipped. "ZENKO" loads do not filter them out
                ' in SQL.
                Continue For
            End If

            DAT_TC_KYOUKASHO_TANGEN = New TC_KYOUKASHO_TANGEN()
            ' The copy is owned by G_TeacherId and G_Nendo, not by the source item's teacher or
            ' year.
            DAT_TC_KYOUKASHO_TANGEN.TeacherId = G_TeacherId
            DAT_TC_KYOUKASHO_TANGEN.Nendo = G_Nendo
            DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd = Z_DAT.KyoukashoTangenCd
            DAT_TC_KYOUKASHO_TANGEN.TangenNm = Z_DAT.TangenNm
            DAT_TC_KYOUKASHO_TANGEN.Nen = prmNen
            DAT_TC_KYOUKASHO_TANGEN.ClassId = prmClassId
            ' An empty prmClassId is stored as a single space, the same rule InsertData applies.
            If String.IsNullOrEmpty(prmClassId) Then
                DAT_TC_KYOUKASHO_TANGEN.ClassId = " "
            End If
            DAT_TC_KYOUKASHO_TANGEN.SubjectCd = Z_DAT.SubjectCd
            DAT_TC_KYOUKASHO_TANGEN.SubjectNm = Z_DAT.SubjectNm
            ' The copy takes the target SubjectSeqNo, while SubjectCd and the remaining fields
            ' come from the source item.
            DAT_TC_KYOUKASHO_TANGEN.SubjectSeqNo = prmSubjectSeqNo
            DAT_TC_KYOUKASHO_TANGEN.JunkyoCd = Z_DAT.JunkyoCd
            DAT_TC_KYOUKASHO_TANGEN.Jisuu = Z_DAT.Jisuu
            DAT_TC_KYOUKASHO_TANGEN.JisakuFlg = Z_DAT.JisakuFlg
            DAT_TC_KYOUKASHO_TANGEN.SakujoFlg = 0
            DAT_TC_KYOUKASHO_TANGEN.Gaki = Z_DAT.Gaki
            DAT_TC_KYOUKASHO_TANGEN.Sort = Z_DAT.Sort
            DAT_TC_KYOUKASHO_TANGEN.BunkatuNo = Z_DAT.BunkatuNo

            ' Items with the same unit code share one list, so the Meate step below can treat them
            ' as one group.
            If wkTangenList.ContainsKey(DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd) Then
                Dim wkZenkoList As List(Of TC_KYOUKASHO_TANGEN) = wkTangenList(DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd)
                wkZenkoList.Add(DAT_TC_KYOUKASHO_TANGEN)
            Else
                Dim wkZenkoList As New List(Of TC_KYOUKASHO_TANGEN)
                wkZenkoList.Add(DAT_TC_KYOUKASHO_TANGEN)
                wkTangenList.Add(DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd, wkZenkoList)
            End If

            '登録するデータ
            wkDATList.Add(DAT_TC_KYOUKASHO_TANGEN)
        Next

        'メモ欄を設定する
        For Each strTangenCd As String In wkTangenList.Keys
            ' Unit codes with no FX Meate entries get none, and their items are inserted as single
            ' RenNo 0 rows.
            If prmFX.L_FX_MEATE.MeateDic.ContainsKey(strTangenCd) = False Then
                Continue For
            End If
            Dim List1 As List(Of ComTangen.FX_MEATE) = prmFX.L_FX_MEATE.MeateDic(strTangenCd)
            'コピーした単元データを取得
            Dim List2 As List(Of TC_KYOUKASHO_TANGEN) = wkTangenList(strTangenCd)
            ' renoNo indexes List1 across the whole group, so each FX Meate is used once while
            ' RenNo restarts at 1 for each item.
            Dim renoNo As Integer = 0

            For Each Z_DAT As TC_KYOUKASHO_TANGEN In List2
                ' Each item takes as many entries as its Jisuu. For example, with two items of
                ' Jisuu 2 and 1 and five FX Meate entries, the first item gets keys 1 and 2 from
                ' entries 0 and 1, and the second gets key 1 from entry 2.
                For intCount As Integer = 0 To Z_DAT.Jisuu - 1
                    If renoNo < List1.Count Then
                        Dim MEATE As New TC_MEATE
                        MEATE.RenNo = intCount + 1
                        MEATE.Meate = List1(renoNo).Meate
                        Z_DAT.MeateList.Add(MEATE.RenNo, MEATE)
                        renoNo = renoNo + 1
                    End If
                Next
            Next
            '割り当てられなかったメモ欄を最後の単元に追加する
            If renoNo < List1.Count Then
                ' Entries left over after every item has taken its Jisuu go to the last item of
                ' the group. In the example above, entries 3 and 4 become keys 2 and 3 on the
                ' second item.
                Dim Z_DAT As TC_KYOUKASHO_TANGEN = List2(List2.Count - 1)
                For intCount As Integer = renoNo To List1.Count - 1
                    Dim MEATE As New TC_MEATE
                    ' The key is the current entry count plus 1, which follows on from the
                    ' existing keys because they were numbered 1 upward without gaps.
                    MEATE.RenNo = Z_DAT.MeateList.Keys.Count + 1
                    MEATE.Meate = List1(intCount).Meate
                    Z_DAT.MeateList.Add(MEATE.RenNo, MEATE)
                Next
            End If
        Next

        ' The copies go straight to the database through InsertData. This list itself is not
        ' changed.
        For Each DAT As TC_KYOUKASHO_TANGEN In wkDATList
            InsertData(prmDB, G_TeacherId, DAT)
        Next

        '教科書分類項目登録
        LIST_TC_KYOKASHO_BUNRUI_KOMOKU.CopyFromZenko(prmDB, G_TeacherId, prmNen, prmClassId, prmZenkoSubjectSeqNo, prmSubjectSeqNo)

        '教科書特記事項取得
        LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU.CopyFromZenko(prmDB, G_TeacherId, prmNen, prmClassId, prmZenkoSubjectSeqNo, prmSubjectSeqNo)
    End Sub

    ''' <summary>
    ''' Copy From 定型
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub CopyFromFix(ByVal prmDB As ComLib.DB.clsDB, ByVal prmFX As ComTangen.FX, ByVal TCN As TCN, ByVal CL As ComClass.CL, ByVal blnZenko As Boolean, ByVal prmNen As Integer, ByVal prmClassId As String, ByVal prmSubjectCd As Integer, ByVal prmSubjectSeqNo As Integer, ByVal prmJunkyoCd As String)
        ' The JD_JISUU entry for this Nen and SubjectSeqNo is taken from CL, and LIST_TC_JISUU
        ' uses it to place each new unit in a Gaki.
        Dim JD_JISUU As ComClass.JD_JISUU = CL.L_JD_JISUU.FindDataEx(prmNen, prmSubjectSeqNo)
        Dim L_TC_JISUU As New LIST_TC_JISUU(TCN, JD_JISUU)

        'Insert新規データ
        Dim DAT_TC_KYOUKASHO_TANGEN As TC_KYOUKASHO_TANGEN
        For Each DAT_FX_KYOKASHO_TANGEN As ComTangen.FX_KYOKASHO_TANGEN In prmFX.L_FX_KYOKASHO
            ' Only FX units with the requested SubjectCd, Nen and JunkyoCd are copied.
            If DAT_FX_KYOKASHO_TANGEN.SubjectCd <> prmSubjectCd Then
                Continue For
            End If

            '対象学年のデータのみコピー
            If DAT_FX_KYOKASHO_TANGEN.Nen <> prmNen Then
                Continue For
            End If

            If DAT_FX_KYOKASHO_TANGEN.JunkyoCd <> prmJunkyoCd Then
                Continue For
            End If

            DAT_TC_KYOUKASHO_TANGEN = New TC_KYOUKASHO_TANGEN
            ' With blnZenko the rows are owned by "ZENKO" and get no Meate entries, so each one is
            ' inserted as a single RenNo 0 row.
            If blnZenko Then
                DAT_TC_KYOUKASHO_TANGEN.TeacherId = "ZENKO"
            Else
                DAT_TC_KYOUKASHO_TANGEN.TeacherId = G_TeacherId
            End If
            DAT_TC_KYOUKASHO_TANGEN.Nendo = G_Nendo
            DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd = DAT_FX_KYOKASHO_TANGEN.KyokashoTangenCd
            DAT_TC_KYOUKASHO_TANGEN.TangenNm = DAT_FX_KYOKASHO_TANGEN.TangenNm
            DAT_TC_KYOUKASHO_TANGEN.Nen = prmNen
            ' prmClassId is stored as given. InsertData turns an empty value into a space for the
            ' unit row, but SetDefaultData below receives the original value.
            DAT_TC_KYOUKASHO_TANGEN.ClassId = prmClassId
            DAT_TC_KYOUKASHO_TANGEN.SubjectCd = prmSubjectCd
            DAT_TC_KYOUKASHO_TANGEN.SubjectSeqNo = prmSubjectSeqNo
            DAT_TC_KYOUKASHO_TANGEN.JunkyoCd = prmJunkyoCd
            DAT_TC_KYOUKASHO_TANGEN.Jisuu = DAT_FX_KYOKASHO_TANGEN.DefaultJisuu
            DAT_TC_KYOUKASHO_TANGEN.JisakuFlg = 0
            DAT_TC_KYOUKASHO_TANGEN.SakujoFlg = 0
            DAT_TC_KYOUKASHO_TANGEN.Sort = DAT_FX_KYOKASHO_TANGEN.DefaultSort
            ' Gaki is reset to 0 before SetGaki assigns a value from the LIST_TC_JISUU built
            ' above.
            DAT_TC_KYOUKASHO_TANGEN.Gaki = 0
            '学期セット
            L_TC_JISUU.SetGaki(DAT_TC_KYOUKASHO_TANGEN)

            If blnZenko = False Then
                'メモ欄を設定する
                If prmFX.L_FX_MEATE.MeateDic.ContainsKey(DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd) Then
                    Dim RenNo As Integer = 1

                    ' Meate entries follow the FX dictionary order with RenNo counting from 1, so
                    ' InsertData writes one row per entry.
                    For Each FX_MEATE In prmFX.L_FX_MEATE.MeateDic(DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd)
                        Dim MEATE As New TC_MEATE
                        MEATE.RenNo = RenNo
                        MEATE.Meate = FX_MEATE.Meate

                        DAT_TC_KYOUKASHO_TANGEN.MeateList.Add(RenNo, MEATE)

                        RenNo += 1
                    Next
                Else
                    '存在しない教科書単元コードなのでメモ欄なし
                End If
            End If

            ' Each unit is inserted as soon as it is built, followed by the default rows returned
            ' by GetDotokuList for the same unit code.
            InsertData(prmDB, DAT_TC_KYOUKASHO_TANGEN.TeacherId, DAT_TC_KYOUKASHO_TANGEN)

            '特記事項のデフォルト値を登録する
            Dim wkGakujyutsuList As List(Of Integer) = DAT_FX_KYOKASHO_TANGEN.GetDotokuList()
            LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU.SetDefaultData(prmDB, DAT_TC_KYOUKASHO_TANGEN.TeacherId, prmNen, prmClassId, prmSubjectSeqNo, DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd, wkGakujyutsuList)
        Next
    End Sub

    ''' <summary>
    ''' Works like CopyFromFix for the current teacher only, and always adds Meate entries. The
    ''' difference is where the Gaki placement data comes from.
    ''' </summary>
    Public Sub CopyDefaultToSensei(ByVal prmDB As ComLib.DB.clsDB, ByVal prmFX As ComTangen.FX, ByVal TCN As TCN, ByVal prmNen As Integer, ByVal prmClassId As String, ByVal prmSubjectCd As Integer, ByVal prmSubjectSeqNo As Integer, ByVal prmJunkyoCd As String)
        Dim JD_JISUU As ComClass.JD_JISUU
        Dim L_TC_JISUU As LIST_TC_JISUU = Nothing

        ' When the teacher category matches, the JD_JISUU entry is read from a LIST_JD_JISUU
        ' loaded from the database for this teacher, Nen and class. Otherwise LIST_TC_JISUU is
        ' built from Nen and SubjectCd alone.
        If G_TeacherKbn.ToString() = InputCharTypeExtend.ToID(clsCst.先生区分.学内) Then
            Dim JD_JISUU_LIST As New ComClass.LIST_JD_JISUU(prmDB, G_TeacherId, ComClass.LIST_JD_JISUU.Enum週案種別.通常, prmNen, prmClassId)
            JD_JISUU = JD_JISUU_LIST.FindDataEx(prmNen, prmSubjectSeqNo)
            L_TC_JISUU = New LIST_TC_JISUU(TCN, JD_JISUU)
        Else
            L_TC_JISUU = New LIST_TC_JISUU(TCN, prmNen, prmSubjectCd)
        End If

        'Insert新規データ
        Dim DAT_TC_KYOUKASHO_TANGEN As TC_KYOUKASHO_TANGEN
        ' The same SubjectCd, Nen and JunkyoCd filters as CopyFromFix decide which FX units are
        ' copied.
        For Each DAT_FX_KYOKASHO_TANGEN As ComTangen.FX_KYOKASHO_TANGEN In prmFX.L_FX_KYOKASHO
            If DAT_FX_KYOKASHO_TANGEN.SubjectCd <> prmSubjectCd Then
                Continue For
            End If

            '対象学年のデータのみコピー
            If DAT_FX_KYOKASHO_TANGEN.Nen <> prmNen Then
                Continue For
            End If

            If DAT_FX_KYOKASHO_TANGEN.JunkyoCd <> prmJunkyoCd Then
                Continue For
            End If

            DAT_TC_KYOUKASHO_TANGEN = New TC_KYOUKASHO_TANGEN
            DAT_TC_KYOUKASHO_TANGEN.TeacherId = G_TeacherId
            DAT_TC_KYOUKASHO_TANGEN.Nendo = G_Nendo
            DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd = DAT_FX_KYOKASHO_TANGEN.KyokashoTangenCd
            DAT_TC_KYOUKASHO_TANGEN.TangenNm = DAT_FX_KYOKASHO_TANGEN.TangenNm
            DAT_TC_KYOUKASHO_TANGEN.Nen = prmNen
            DAT_TC_KYOUKASHO_TANGEN.ClassId = prmClassId
            DAT_TC_KYOUKASHO_TANGEN.SubjectCd = prmSubjectCd
            DAT_TC_KYOUKASHO_TANGEN.SubjectSeqNo = prmSubjectSeqNo
            DAT_TC_KYOUKASHO_TANGEN.JunkyoCd = prmJunkyoCd
            DAT_TC_KYOUKASHO_TANGEN.Jisuu = DAT_FX_KYOKASHO_TANGEN.DefaultJisuu
            DAT_TC_KYOUKASHO_TANGEN.JisakuFlg = 0
            DAT_TC_KYOUKASHO_TANGEN.SakujoFlg = 0
            DAT_TC_KYOUKASHO_TANGEN.Sort = DAT_FX_KYOKASHO_TANGEN.DefaultSort
            DAT_TC_KYOUKASHO_TANGEN.Gaki = 0
            '学期セット
            L_TC_JISUU.SetGaki(DAT_TC_KYOUKASHO_TANGEN)

            'メモ欄を設定する
            If prmFX.L_FX_MEATE.MeateDic.ContainsKey(DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd) Then
                Dim RenNo As Integer = 1

                For Each FX_MEATE In prmFX.L_FX_MEATE.MeateDic(DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd)
                    Dim MEATE As New TC_MEATE
                    MEATE.RenNo = RenNo
                    MEATE.Meate = FX_MEATE.Meate

                    DAT_TC_KYOUKASHO_TANGEN.MeateList.Add(RenNo, MEATE)

                    RenNo += 1
                Next
            Else
                '存在しない教科書単元コードなのでメモ欄なし
            End If

            InsertData(prmDB, DAT_TC_KYOUKASHO_TANGEN.TeacherId, DAT_TC_KYOUKASHO_TANGEN)

            '特記事項のデフォルト値を登録する
            Dim wkGakujyutsuList As List(Of Integer) = DAT_FX_KYOKASHO_TANGEN.GetDotokuList()
            LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU.SetDefaultData(prmDB, DAT_TC_KYOUKASHO_TANGEN.TeacherId, prmNen, prmClassId, prmSubjectSeqNo, DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd, wkGakujyutsuList)
        Next
    End Sub

    ''' <summary>
    ''' 学期振り分け（全校）
    ''' </summary>
    ''' <param name="TCN"></param>
    ''' <param name="CL"></param>
    ''' <remarks></remarks>
    Public Sub 学期振り分け全校(ByVal TCN As TCN, ByVal CL As ComClass.CL)
        ' Handles Nen 1 to 6 one at a time, so items with any other Nen keep their Gaki. The
        ' results are saved through UpdateEx on the global database connection.
        For intNen As Integer = 1 To 6
            ' The dictionary is keyed only by SubjectSeqNo, so it is rebuilt for each Nen to keep
            ' one year's placement data from being used for another.
            Dim dicTC_JISUU As New Dictionary(Of Integer, LIST_TC_JISUU)

            'すべての単元の科目を列挙する
            For Each DAT As TC_KYOUKASHO_TANGEN In Me
                If DAT.Nen <> intNen Then
                    Continue For
                End If
                If dicTC_JISUU.ContainsKey(DAT.SubjectSeqNo) = False Then
                    'コマ数管理情報取得
                    Dim JD_JISUU As ComClass.JD_JISUU = CL.L_JD_JISUU.FindDataEx(DAT.Nen, DAT.SubjectSeqNo)
                    Dim L_TC_JISUU As New LIST_TC_JISUU(TCN, JD_JISUU)

                    dicTC_JISUU.Add(DAT.SubjectSeqNo, L_TC_JISUU)
                End If
            Next

            ' The second pass needs the first to be complete, because every SubjectSeqNo of this
            ' Nen must already have its LIST_TC_JISUU in the dictionary.
            For Each DAT As TC_KYOUKASHO_TANGEN In Me
                If DAT.Nen <> intNen Then
                    Continue For
                End If
                '学期振り分け
                dicTC_JISUU(DAT.SubjectSeqNo).SetGaki(DAT)
            Next
        Next
        'DB登録
        UpdateEx(ComDB.DBGlobal.G_DB)
    End Sub

    ''' <summary>
    ''' 学期振り分け（学担）
    ''' </summary>
    ''' <param name="TCN"></param>
    ''' <param name="CL"></param>
    ''' <remarks></remarks>
    Public Sub 学期振り分け学担(ByVal TCN As TCN, ByVal CL As ComClass.CL)
        ' With no Nen loop, the placement data for each SubjectSeqNo comes from the Nen of the
        ' first item in list order with that number. Later items of another Nen reuse the same
        ' entry.
        Dim dicTC_JISUU As New Dictionary(Of Integer, LIST_TC_JISUU)

        'すべての単元の科目を列挙する
        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If dicTC_JISUU.ContainsKey(DAT.SubjectSeqNo) = False Then
                'コマ数管理情報取得
                Dim JD_JISUU As ComClass.JD_JISUU = CL.L_JD_JISUU.FindDataEx(DAT.Nen, DAT.SubjectSeqNo)
                Dim L_TC_JISUU As New LIST_TC_JISUU(TCN, JD_JISUU)

                dicTC_JISUU.Add(DAT.SubjectSeqNo, L_TC_JISUU)
            End If
        Next

        ' Every item is placed with its subject's shared LIST_TC_JISUU, and then the whole list is
        ' saved through UpdateEx.
        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            '学期振り分け
            dicTC_JISUU(DAT.SubjectSeqNo).SetGaki(DAT)
        Next

        'DB登録
        UpdateEx(ComDB.DBGlobal.G_DB)
    End Sub
    ''' <summary>
    ''' 地域版
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <param name="prmFX"></param>
    ''' <param name="prmJUN"></param>
    ''' <param name="prmGakisei"></param>
    ''' <param name="prmNen"></param>
    ''' <param name="prmClassId"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <param name="prmSubjectSeqNo"></param>
    ''' <remarks></remarks>
    Public Sub 地域版(ByVal prmDB As ComLib.DB.clsDB, ByVal prmFX As ComTangen.FX, ByVal prmJUN As ComClass.JD_SYUUAN_JUNKYO, _
               ByVal prmGakisei As Integer, ByVal prmNen As Integer, ByVal prmClassId As String, ByVal prmSubjectCd As Integer, ByVal prmSubjectSeqNo As Integer)
        ' Builds unit rows from FX tests, pages and units for one subject and inserts them
        ' directly. The number of test periods, Gaki, is 3 when prmGakisei is 1 and 2 otherwise.
        Dim Gaki As Integer = 0
        Dim DAT_FX_TEST As ComTangen.FX_TEST = Nothing
        Dim DAT_FX_TESTLIST As List(Of ComTangen.FX_TEST) = Nothing

        If prmGakisei = 1 Then
            Gaki = 3
        Else
            Gaki = 2
        End If

        'テスト管理
        DAT_FX_TESTLIST = prmFX.L_FX_TEST.FindList(G_Nendo, prmNen, -1, "", prmSubjectCd, Gaki, prmJUN.SyubetsuCd)
        ' If no tests are found for the chosen count, the search is repeated once with the other
        ' count. For example, prmGakisei 1 starts with 3 and falls back to 2, and Gaki keeps the
        ' fallback value.
        If DAT_FX_TESTLIST.Count = 0 Then
            If Gaki = 3 Then
                Gaki = 2
            Else
                Gaki = 3
            End If
            DAT_FX_TESTLIST = prmFX.L_FX_TEST.FindList(G_Nendo, prmNen, -1, "", prmSubjectCd, Gaki, prmJUN.SyubetsuCd)
        End If

        ' Three fixed slots, one per Gaki value 1 to 3, and each stays Nothing until a test fills
        ' it.
        Dim listTest As New List(Of ComTangen.FX_TEST)
        listTest.Add(Nothing)
        listTest.Add(Nothing)
        listTest.Add(Nothing)

        For Each DAT2 As ComTangen.FX_TEST In DAT_FX_TESTLIST
            ' Each test goes into the slot for its own Gaki, so a test's Gaki must lie between 1
            ' and 3. A later test with the same Gaki replaces an earlier one.
            listTest(DAT2.Gaki - 1) = DAT2
        Next

        DAT_FX_TEST = Nothing
        ' The first filled slot becomes the template for slots that have no test.
        For Each DAT3 As ComTangen.FX_TEST In listTest
            If DAT3 IsNot Nothing Then

                DAT_FX_TEST = DAT3
                Exit For
            End If
        Next

        '配列1から学期数まで
        For intGaki As Integer = 1 To Gaki
            ' Slots 1 to Gaki that are still empty get a test built from the template. When no
            ' test was found at all, every slot stays empty and nothing is inserted.
            If listTest(intGaki - 1) Is Nothing AndAlso DAT_FX_TEST IsNot Nothing Then
                Dim DAT As New ComTangen.FX_TEST
                ' A generated test keeps the template's TestCd as its JunkyoCd, and that value
                ' becomes the JunkyoCd of the units built from it.
                DAT.JunkyoCd = DAT_FX_TEST.TestCd
                DAT.Gaki = intGaki
                ' The new code keeps the template's first three characters and everything from
                ' index 4 onward, and puts the Gaki number in place of the character at index 3.
                ' This needs a TestCd at least four characters long.
                DAT.TestCd = DAT_FX_TEST.TestCd.Substring(0, 3) + intGaki.ToString() + DAT_FX_TEST.TestCd.Substring(4)

                listTest(intGaki - 1) = DAT
            End If
        Next

        ' intSort keeps counting across all tests and pages, so the inserted units are numbered 1,
        ' 2, 3 and so on in slot order, then page order.
        Dim intSort As Integer = 1
        Dim DAT_TC_KYOUKASHO_TANGEN As TC_KYOUKASHO_TANGEN
        For Each DAT_TEST As ComTangen.FX_TEST In listTest
            If DAT_TEST Is Nothing Then
                Continue For
            End If
            ' Each page of the test yields one unit row, built from the FX unit found for that
            ' page's TangenCd.
            For Each DAT_FX_PAGE As ComTangen.FX_PAGE In prmFX.L_FX_PAGE.FindList(G_Nendo, DAT_TEST.TestCd)
                Dim DAT_FX_TANGEN As ComTangen.FX_TANGEN = prmFX.L_FX_TANGEN.FindData(G_Nendo, DAT_FX_PAGE.TangenCd)

                DAT_TC_KYOUKASHO_TANGEN = New TC_KYOUKASHO_TANGEN
                DAT_TC_KYOUKASHO_TANGEN.TeacherId = G_TeacherId
                DAT_TC_KYOUKASHO_TANGEN.Nendo = G_Nendo
                DAT_TC_KYOUKASHO_TANGEN.KyoukashoTangenCd = DAT_FX_TANGEN.TangenCd
                DAT_TC_KYOUKASHO_TANGEN.TangenNm = DAT_FX_TANGEN.TangenNm
                DAT_TC_KYOUKASHO_TANGEN.Nen = prmNen
                If String.IsNullOrEmpty(prmClassId) = False Then
                    DAT_TC_KYOUKASHO_TANGEN.ClassId = prmClassId
                Else
                    DAT_TC_KYOUKASHO_TANGEN.ClassId = " "
                End If

                DAT_TC_KYOUKASHO_TANGEN.SubjectCd = prmSubjectCd
                DAT_TC_KYOUKASHO_TANGEN.SubjectSeqNo = prmSubjectSeqNo
                DAT_TC_KYOUKASHO_TANGEN.JunkyoCd = DAT_TEST.JunkyoCd
                DAT_TC_KYOUKASHO_TANGEN.Jisuu = DAT_FX_TANGEN.Jisuu
                DAT_TC_KYOUKASHO_TANGEN.JisakuFlg = 0
                DAT_TC_KYOUKASHO_TANGEN.SakujoFlg = 0
                DAT_TC_KYOUKASHO_TANGEN.Gaki = DAT_TEST.Gaki
                DAT_TC_KYOUKASHO_TANGEN.Sort = intSort
                ' A negative Jisuu from the FX unit is stored as 0.
                If DAT_TC_KYOUKASHO_TANGEN.Jisuu < 0 Then
                    DAT_TC_KYOUKASHO_TANGEN.Jisuu = 0
                End If

                'メモ欄を作成する
                Dim intRenNoCount As Integer = 1
                ' Meate entries come from the FX Meate list for this unit code and year, with
                ' RenNo counting from 1, so InsertData writes one row per entry.
                Dim DAT_TC_MEATE As TC_MEATE

                For Each DAT_FX_MEATE As ComTangen.FX_MEATE In prmFX.L_FX_MEATE.FindList(G_Nendo, DAT_FX_TANGEN.TangenCd)
                    DAT_TC_MEATE = New TC_MEATE
                    DAT_TC_MEATE.RenNo = intRenNoCount
                    DAT_TC_MEATE.Meate = DAT_FX_MEATE.Meate

                    DAT_TC_KYOUKASHO_TANGEN.MeateList.Add(intRenNoCount, DAT_TC_MEATE)

                    intRenNoCount += 1
                Next

                ' Rows are written straight to the database under G_TeacherId and are not added to
                ' this list.
                InsertData(prmDB, G_TeacherId, DAT_TC_KYOUKASHO_TANGEN)

                intSort += 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Removes items of one Nen from memory only, walking backwards so RemoveAt does not skip
    ''' items. Database rows stay.
    ''' </summary>
    Public Sub ClearByNen(ByVal intNen As Integer)
        For i As Integer = Me.Count - 1 To 0 Step -1
            If Me(i).Nen = intNen Then
                Me.RemoveAt(i)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes items that match both Nen and SubjectSeqNo from memory only. This is the same
    ''' removal that the five-argument Reload performs before it re-reads.
    ''' </summary>
    Public Sub ClearData(ByVal intNen As Integer, ByVal intSubjectSeqNo As Integer)
        For i As Integer = Me.Count - 1 To 0 Step -1
            If Me(i).Nen = intNen AndAlso Me(i).SubjectSeqNo = intSubjectSeqNo Then
                Me.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes items of one SubjectSeqNo across every Nen, from memory only.
    ''' </summary>
    Public Sub RemoveData(ByVal prmSubjectSeqNo As Integer)
        For i As Integer = Me.Count - 1 To 0 Step -1
            If Me(i).SubjectSeqNo = prmSubjectSeqNo Then
                Me.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' データの移動
    ''' </summary>
    ''' <param name="TARGET"></param>
    ''' <param name="intSourceSeqNo"></param>
    ''' <param name="intTargetSeqNo"></param>
    ''' <remarks></remarks>
    Public Sub MoveData(ByVal TARGET As LIST_TC_KYOUKASHO_TANGEN, ByVal intSourceSeqNo As Integer, ByVal prmClassId As String, ByVal intTargetSeqNo As Integer)
        ' Moves matching items into TARGET, setting them to the current teacher, the given class,
        ' the target SubjectSeqNo and G_Nendo. The same objects are moved, not copies. Because the
        ' loop runs backwards, TARGET receives them in reverse of their order here. Nothing is
        ' written to the database.
        For i As Integer = Me.Count - 1 To 0 Step -1
            Dim DAT As TC_KYOUKASHO_TANGEN = Me(i)

            '通し番号マッチ
            If DAT.SubjectSeqNo = intSourceSeqNo Then
                DAT.TeacherId = G_TeacherId
                DAT.ClassId = prmClassId
                DAT.SubjectSeqNo = intTargetSeqNo
                DAT.Nendo = G_Nendo

                TARGET.Add(DAT)
                Me.RemoveAt(i)
            End If
        Next
    End Sub
    ''' <summary>
    ''' データの移動
    ''' </summary>
    ''' <param name="TARGET"></param>
    ''' <param name="prmClassId"></param>
    ''' <remarks></remarks>
    Public Sub MoveData(ByVal TARGET As LIST_TC_KYOUKASHO_TANGEN, ByVal prmClassId As String)
        ' Moves every item into TARGET in reverse order and leaves this list empty. It rewrites
        ' TeacherId, ClassId and Nendo but keeps SubjectSeqNo.
        For i As Integer = Me.Count - 1 To 0 Step -1
            Dim DAT As TC_KYOUKASHO_TANGEN = Me(i)

            DAT.TeacherId = G_TeacherId
            DAT.ClassId = prmClassId
            DAT.Nendo = G_Nendo

            TARGET.Add(DAT)
            Me.RemoveAt(i)
        Next
    End Sub

    ''' <summary>
    ''' 通し番号入れ替え処理
    ''' </summary>
    ''' <param name="intFromSeqNo"></param>
    ''' <param name="intToSeqNo"></param>
    ''' <remarks></remarks>
    Public Sub ExchangeSubjectSeqNo(ByVal intFromSeqNo As Integer, ByVal intToSeqNo As Integer)
        ' Changes intFromSeqNo to intToSeqNo only in that direction. Items that already had
        ' intToSeqNo keep it, so afterwards both groups share intToSeqNo.
        For Each DAT As TC_KYOUKASHO_TANGEN In Me
            If DAT.SubjectSeqNo = intFromSeqNo Then
                DAT.SubjectSeqNo = intToSeqNo
            End If
        Next
    End Sub
End Class
