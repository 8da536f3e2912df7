Imports ComLib.DB
Imports ComLib.DB.ClsDB
Imports System.Text
Imports System.Data.SqlClient
Imports ComShare.clsUtil


''' <summary>
''' Holds rows of M_GAKUSYU_YOSU_SAVE, each joined with its subject row from
''' M_GAKUSYU_YOSU_SUBJECT_SAVE, for one SyoshikiMei value and one Nen. Callers read and replace
''' items in LIST through FindList, FindData and SetData, then write them back through the insert
''' and update methods. The remaining public methods work on the tables directly with SQL,
''' rebuilding rows from the S_ default tables or from the previous Gaki. They do not refresh LIST,
''' so a caller must call Reload to see their effect.
''' </summary>
Public Class LIST_TC_GAKUSYU_YOSU_KOUMU

#Region "変数宣言"

    ''' <summary>
    ''' In-memory rows in the order given by the ORDER BY of SelectData, unless SetData has appended
    ''' items since. GetSubjects, SetSchoolEngineCode and GetSubjectList depend on that order. It is
    ''' Nothing only until a constructor or Reload has run.
    ''' </summary>
    Public Property LIST As List(Of TC_GAKUSYU_YOSU_SAVE) = Nothing
    ''' <summary>
    ''' Connection wrapper used for every query and statement. It is set by the constructors and
    ''' replaced by Reload.
    ''' </summary>
    Private _DB As clsDB = Nothing
    ''' <summary>
    ''' Shared filter criteria read by Find. Each FindList, FindData and SetData call overwrites all
    ''' three members before calling FindAll, so Find always sees the most recent call's criteria.
    ''' Because this is a structure, the field always holds a value, and its members can be assigned
    ''' without creating an instance first.
    ''' </summary>
    Private _FindStructure As FindStructure = Nothing

#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB">データベースオブジェクト</param>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmNen"></param>
    ''' <remarks>学習要素公校データオブジェクトを作成する為に使用する</remarks>
    Public Sub New(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        ' Every Catch in this class rethrows with a bare Throw, which keeps the original stack
        ' trace. Callers therefore see the exception raised by _DB or by the data conversion
        ' itself.
        Try
            _DB = prmDB

            ' This overload always loads with DefaultFlg True. Rows that have no matching
            ' S_GAKUSYU_YOSU_DEFAULT row are therefore left out of LIST.
            SelectList(prmTeacherId, prmNen, True)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB">データベースオブジェクト</param>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmNen"></param>
    ''' <remarks>学習要素公校データオブジェクトを作成する為に使用する</remarks>
    Public Sub New(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal DefaultFlg As Boolean)
        Try
            _DB = prmDB

            ' With DefaultFlg False the query skips the default-table join, so KantenNmStd repeats
            ' the row's own KantenNm. Rows without a default counterpart are kept.
            SelectList(prmTeacherId, prmNen, DefaultFlg)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub
#End Region

#Region "プロパティ処理"



#End Region

#Region "リスト取得処理"

    ''' <summary>
    ''' Rebuilds LIST from the database. LIST is replaced with a new empty list before the query
    ''' runs. If SelectData or a conversion throws, LIST is therefore left empty or partly filled,
    ''' not as it was before the call.
    ''' </summary>
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal DefaultFlg As Boolean)

        Try
            '初期化

            LIST = New List(Of TC_GAKUSYU_YOSU_SAVE)

            'データ取得
            Using dt As DataTable = SelectData(prmTeacherId, prmNen, DefaultFlg)

                ' A new object is created for each row, so no two entries in LIST share an
                ' instance.
                Dim DAT As TC_GAKUSYU_YOSU_SAVE

                For Each dr As DataRow In dt.Rows

                    DAT = New TC_GAKUSYU_YOSU_SAVE

                    ' Both TeacherId and SyoshikiMei come from the same column, because SelectData
                    ' aliases B.SyoshikiMei as TeacherId.
                    DAT.TeacherId = dr("TeacherId").ToString()
                    DAT.SyoshikiMei = dr("SyoshikiMei").ToString()
                    ' For a database NULL, DBNull.ToString yields an empty string, and that empty
                    ' string is what gfncNullDefInt receives.
                    DAT.Nen = gfncNullDefInt(dr("Nen").ToString())
                    DAT.Gaki = gfncNullDefInt(dr("Gaki").ToString())
                    DAT.SubjectCd = gfncNullDefInt(dr("SubjectCd").ToString())
                    ' The KantenCd column is stored in PKantenCd and RyoikiCd in CKantenCd.
                    ' InsertData1 and UpdateData1 map them back the same way, so keep all three
                    ' places in step.
                    DAT.PKantenCd = gfncNullDefInt(dr("KantenCd").ToString())
                    DAT.CKantenCd = gfncNullDefInt(dr("RyoikiCd").ToString())
                    ' These three names come from columns of the subject table under aliases:
                    ' SubjectNm as SubjectNmDef1, SubjectNmDef as SubjectNmDef2, and Yobi1 as
                    ' SubjectNm. InsertData2 writes them back under the same mapping.
                    DAT.SubjectNmDef1 = dr("SubjectNmDef1").ToString()
                    DAT.SubjectNmDef2 = dr("SubjectNmDef2").ToString()
                    DAT.SubjectNm = dr("SubjectNm").ToString()
                    DAT.KantenNm = dr("KantenNm").ToString()
                    DAT.KantenNmStd = dr("KantenNmStd").ToString()
                    DAT.Komoku = dr("Komoku").ToString()
                    DAT.KantenFlg = gfncNullDefInt(dr("KantenFlg").ToString())
                    DAT.HyojiFlg = gfncNullDefInt(dr("HyojiFlg").ToString())
                    DAT.KyokaSort = gfncNullDefInt(dr("KyokaSort").ToString())
                    DAT.HyouteiFlg = gfncNullDefInt(dr("HyouteiFlg").ToString())
                    DAT.KantenSort = gfncNullDefInt(dr("KantenSort").ToString())

                    ' Items are added in result order, so LIST keeps the sort from the query:
                    ' SyoshikiMei, Nen, Gaki, KyokaSort, SubjectCd, KantenSort.
                    LIST.Add(DAT)

                Next

            End Using

        Catch ex As Exception
            'װҲ
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' 学習要素一覧取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal DefaultFlg As Boolean) As DataTable
        ' Builds and runs the load query. The subject-table join is an inner join, so a
        ' learning-element row with no subject row for the same SyoshikiMei, Nen, Gaki and
        ' SubjectCd is not returned.
        Try

            Dim dt As DataTable
            Dim Sql As StringBuilder

            dt = Nothing

            Sql = New StringBuilder

            Sql.AppendLine(" SELECT ")
            ' The caller reads a column named TeacherId, but it holds SyoshikiMei. The column list
            ' here and the names read in SelectList must match exactly, or dr("...") throws.
            Sql.AppendLine("      B.SyoshikiMei AS TeacherId ")
            Sql.AppendLine("     ,B.SyoshikiMei ")
            Sql.AppendLine("     ,B.Nen ")
            Sql.AppendLine("     ,B.Gaki ")
            Sql.AppendLine("     ,B.SubjectCd ")
            Sql.AppendLine("     ,B.KantenCd ")
            Sql.AppendLine("     ,B.RyoikiCd ")
            Sql.AppendLine("     ,C.SubjectNm AS SubjectNmDef1 ")
            Sql.AppendLine("     ,C.SubjectNmDef AS SubjectNmDef2 ")
            Sql.AppendLine("     ,C.Yobi1 AS SubjectNm ")
            Sql.AppendLine("     ,B.KantenNm ")

            ' KantenNmStd switches source with DefaultFlg. It is the default table's name when
            ' that table is joined, and the row's own name otherwise. This keeps the column
            ' present in both cases.
            If DefaultFlg = True Then
                Sql.AppendLine("     ,D.KantenNm AS KantenNmStd ")
            Else
                Sql.AppendLine("     ,B.KantenNm AS KantenNmStd ")
            End If

            Sql.AppendLine("     ,B.Komoku ")
            Sql.AppendLine("     ,B.KantenFlg ")
            Sql.AppendLine("     ,B.HyojiFlg ")
            Sql.AppendLine("     ,B.KyokaSort ")
            Sql.AppendLine("     ,B.HyouteiFlg ")
            Sql.AppendLine("     ,B.KantenSort ")
            Sql.AppendLine(" FROM ")
            Sql.AppendLine("     M_GAKUSYU_YOSU_SAVE B ")
            Sql.AppendLine(" INNER JOIN ")
            Sql.AppendLine("     M_GAKUSYU_YOSU_SUBJECT_SAVE C ")
            Sql.AppendLine(" ON ")
            Sql.AppendLine("     B.SyoshikiMei = C.SyoshikiMei ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     B.Nen = C.Nen ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     B.Gaki = C.Gaki ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     B.SubjectCd = C.SubjectCd ")

            ' The default table is joined on all five key columns, including RyoikiCd. ExistData
            ' joins on four of them.
            If DefaultFlg = True Then
                Sql.AppendLine(" INNER JOIN ")
                Sql.AppendLine("     S_GAKUSYU_YOSU_DEFAULT D ")
                Sql.AppendLine(" ON ")
                Sql.AppendLine("     B.Nen = D.Nen ")
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     B.Gaki = D.Gaki ")
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     B.SubjectCd = D.SubjectCd ")
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     B.KantenCd = D.KantenCd ")
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     B.RyoikiCd = D.RyoikiCd ")
            End If

            ' WHERE 0 = 0 is always true, so each optional condition below can begin with AND
            ' whether or not an earlier one was added.
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            ' A null or empty teacher id adds no SyoshikiMei filter, so the query returns the
            ' given Nen for every SyoshikiMei value.
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     B.SyoshikiMei = " & gfncNullCnvStr(prmTeacherId))
            End If
            Sql.AppendLine(" AND ")
            ' The Nen filter is always applied. Unlike the -1 wildcard used elsewhere, prmNen = -1
            ' is not treated specially here.
            Sql.AppendLine("     B.Nen = " & gfncNullCnvInt(prmNen.ToString))
            ' This order fixes LIST's order. Sorting by KyokaSort before SubjectCd lets the stored
            ' KyokaSort decide the sequence of subjects within a Gaki.
            Sql.AppendLine(" ORDER BY ")
            Sql.AppendLine("      B.SyoshikiMei ")
            Sql.AppendLine("     ,B.Nen ")
            Sql.AppendLine("     ,B.Gaki ")
            Sql.AppendLine("     ,B.KyokaSort ")
            Sql.AppendLine("     ,B.SubjectCd ")
            Sql.AppendLine("     ,B.KantenSort ")

            ' The DataTable returned here is disposed by the Using block in SelectList.
            dt = _DB.Fill(Sql.ToString)

            Return dt

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Function

#End Region

#Region "Findの処理"

    ''' <summary>
    ''' 学習要素抽出処理
    ''' </summary>
    ''' <param name="prmGaki">学習情報</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmGaki As Integer) As List(Of TC_GAKUSYU_YOSU_SAVE)
        Try

            ' -1 is the wildcard value checked by Find. This overload therefore returns every item
            ' for the given Gaki, whatever its SubjectCd.
            Return FindList(prmGaki, -1)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 学習要素抽出処理
    ''' </summary>
    ''' <param name="prmGaki">学習情報</param>
    ''' <param name="prmSubjectCd">教科コード</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of TC_GAKUSYU_YOSU_SAVE)
        Try

            ' The criteria go into the shared field before FindAll runs, because the Find
            ' predicate takes only the item. KantenCd is forced to -1, so the filter uses Gaki and
            ' SubjectCd only.
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.KantenCd = -1

            ' FindAll returns a new list in LIST order, and it is empty rather than Nothing when
            ' nothing matches. Adding to or removing from the result does not change LIST.
            Return LIST.FindAll(AddressOf Find)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 学習要素１データ抽出
    ''' </summary>
    ''' <param name="prmGaki">学期</param>
    ''' <param name="prmSubjectCd">教科コード</param>
    ''' <param name="prmKantenCd">観点コード</param>
    ''' <returns>学習要素公校データオブジェクト</returns>
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer) As TC_GAKUSYU_YOSU_SAVE
        ' Looks up one item by Gaki, SubjectCd and KantenCd, any of which may be -1 as a wildcard.
        ' The result is never Nothing.
        Try

            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.KantenCd = prmKantenCd

            ' Every match is collected even though only the first is used. With duplicates, the
            ' item earliest in LIST order wins.
            Dim resultList As List(Of TC_GAKUSYU_YOSU_SAVE) = LIST.FindAll(AddressOf Find)
            Dim DAT As TC_GAKUSYU_YOSU_SAVE

            ' When nothing matches, a fresh empty TC_GAKUSYU_YOSU_SAVE is returned instead of
            ' Nothing. Callers cannot tell "missing" from "found" by a null check; they must
            ' inspect the fields.
            If resultList.Count = 0 Then
                DAT = New TC_GAKUSYU_YOSU_SAVE
            Else
                DAT = resultList.Item(0)
            End If

            Return DAT

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 学習要素抽出用関数
    ''' </summary>
    ''' <param name="x">学習要素データオブジェクト</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Find(ByVal x As TC_GAKUSYU_YOSU_SAVE) As Boolean
        ' Predicate for List.FindAll that matches items against _FindStructure. A criterion of -1
        ' matches any value.
        Try
            ' Each clause is true when the item's value equals the criterion or the criterion is
            ' -1. For example, criteria (Gaki 2, SubjectCd -1, KantenCd -1) match every item whose
            ' Gaki is 2. Or and And evaluate both sides here, which is harmless since every
            ' operand is a plain comparison.
            If ((x.Gaki = _FindStructure.Gaki Or _FindStructure.Gaki = -1) And
                (x.SubjectCd = _FindStructure.SubjectCd Or _FindStructure.SubjectCd = -1) And
                (x.KantenCd = _FindStructure.KantenCd Or _FindStructure.KantenCd = -1)) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            '例外が発生した時の処理
            Throw
        End Try
    End Function

#End Region

#Region "新規データの設定"

    ''' <summary>
    ''' 指定の学習要素データを設定
    ''' </summary>
    ''' <param name="prmDAT">学習要素データ</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal prmDAT As TC_GAKUSYU_YOSU_SAVE)

        ' Upserts into LIST only, not the database, keyed on the item's own Gaki, SubjectCd and
        ' KantenCd. If one of those is -1, it acts as a wildcard and can match an unrelated item.
        _FindStructure.Gaki = prmDAT.Gaki
        _FindStructure.SubjectCd = prmDAT.SubjectCd
        _FindStructure.KantenCd = prmDAT.KantenCd

        ' FindAll runs against the criteria set just above. A Find call from elsewhere must not
        ' interleave with this one, because the criteria live in a shared field.
        Dim resultList As List(Of TC_GAKUSYU_YOSU_SAVE) = LIST.FindAll(AddressOf Find)

        ' With no match the item is appended at the end of LIST, outside the query's sort order.
        ' Otherwise it replaces the first match at that match's position, so the order is kept.
        If resultList.Count = 0 Then
            LIST.Add(prmDAT)
        Else
            ' 更新
            LIST.Item(LIST.IndexOf(resultList.Item(0))) = prmDAT
        End If

    End Sub

#End Region

#Region "M_GAKUSYU_YOSU_SAVE TABLE Insert Update Delete"

    ''' <summary>
    ''' 学習要素データをDBに反映
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub insertM_GAKUSYU_YOSU_SAVE()

        Try

            ' Inserts every LIST item in LIST order. An exception stops the loop, and rows already
            ' inserted are not undone by this method.
            For Each DAT As TC_GAKUSYU_YOSU_SAVE In LIST
                insertM_GAKUSYU_YOSU_SAVE(DAT)
            Next

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 学習要素データをDBに反映
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub insertM_GAKUSYU_YOSU_SAVE(ByVal prmDAT As TC_GAKUSYU_YOSU_SAVE)

        Try

            ' The single-item public entry point delegates to the private builder, so callers
            ' never see the SQL.
            InsertData1(prmDAT)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes one item as a new M_GAKUSYU_YOSU_SAVE row. Unlike InsertData2, it does not first
    ''' check whether the row already exists.
    ''' </summary>
    Private Sub InsertData1(ByVal prmDAT As TC_GAKUSYU_YOSU_SAVE)
        Try
            Dim Sql As StringBuilder

            Sql = New StringBuilder

            Sql.AppendLine(" INSERT INTO M_GAKUSYU_YOSU_SAVE ( ")
            Sql.AppendLine("      SyoshikiMei ")
            Sql.AppendLine("     ,Nen ")
            Sql.AppendLine("     ,Gaki ")
            Sql.AppendLine("     ,SubjectCd ")
            Sql.AppendLine("     ,KantenCd ")
            Sql.AppendLine("     ,RyoikiCd ")
            Sql.AppendLine("     ,KantenNm ")
            Sql.AppendLine("     ,Komoku ")
            Sql.AppendLine("     ,KantenFlg ")
            Sql.AppendLine("     ,HyojiFlg ")
            Sql.AppendLine("     ,KyokaSort ")
            Sql.AppendLine("     ,HyouteiFlg ")
            Sql.AppendLine("     ,KantenSort ")
            Sql.AppendLine(" ) VALUES ( ")
            ' Each value is spliced into the statement text as returned by gfncNullCnvStr or
            ' gfncNullCnvInt. Numbers are passed to gfncNullCnvInt as their ToString text.
            Sql.AppendLine("      " & gfncNullCnvStr(prmDAT.SyoshikiMei))
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.Nen.ToString))
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.Gaki.ToString))
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.SubjectCd.ToString))
            ' The KantenCd column is written from PKantenCd and RyoikiCd from CKantenCd, matching
            ' how SelectList filled them.
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.PKantenCd.ToString))
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.CKantenCd.ToString))
            Sql.AppendLine("     ," & gfncNullCnvStr(prmDAT.KantenNm))
            Sql.AppendLine("     ," & gfncNullCnvStr(prmDAT.Komoku))
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.KantenFlg.ToString))
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.HyojiFlg.ToString))
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.KyokaSort.ToString))
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.HyouteiFlg.ToString))
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.KantenSort.ToString))
            Sql.AppendLine(" ) ")

            ' Each statement is sent with its own _DB.Execute call. No statement in this class
            ' groups several calls together.
            _DB.Execute(Sql.ToString, False)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 学習要素データをDBに反映
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub updateM_GAKUSYU_YOSU_SAVE()

        Try

            ' Updates every LIST item in LIST order. An item with no matching row changes nothing
            ' and raises no error, since an UPDATE that matches zero rows is not a failure.
            For Each DAT As TC_GAKUSYU_YOSU_SAVE In LIST
                updateM_GAKUSYU_YOSU_SAVE(DAT)
            Next

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 学習要素データをDBに反映
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub updateM_GAKUSYU_YOSU_SAVE(ByVal prmDAT As TC_GAKUSYU_YOSU_SAVE)
        Try

            UpdateData1(prmDAT)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Updates the non-key columns of one row, found by the six-column key SyoshikiMei, Nen, Gaki,
    ''' SubjectCd, KantenCd and RyoikiCd.
    ''' </summary>
    Private Sub UpdateData1(ByVal prmDAT As TC_GAKUSYU_YOSU_SAVE)
        Try
            Dim Sql As StringBuilder

            Sql = New StringBuilder

            ' KantenNm, Komoku, the three flags and both sort values are overwritten. The key
            ' columns cannot be changed through this method.
            Sql.AppendLine(" UPDATE M_GAKUSYU_YOSU_SAVE SET ")
            Sql.AppendLine("      KantenNm = " & gfncNullCnvStr(prmDAT.KantenNm))
            Sql.AppendLine("     ,Komoku = " & gfncNullCnvStr(prmDAT.Komoku))
            Sql.AppendLine("     ,KantenFlg = " & gfncNullCnvInt(prmDAT.KantenFlg.ToString))
            Sql.AppendLine("     ,HyojiFlg = " & gfncNullCnvInt(prmDAT.HyojiFlg.ToString))
            Sql.AppendLine("     ,KyokaSort = " & gfncNullCnvInt(prmDAT.KyokaSort.ToString))
            Sql.AppendLine("     ,HyouteiFlg = " & gfncNullCnvInt(prmDAT.HyouteiFlg.ToString))
            Sql.AppendLine("     ,KantenSort = " & gfncNullCnvInt(prmDAT.KantenSort.ToString))
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(prmDAT.SyoshikiMei))
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     Nen = " & gfncNullCnvInt(prmDAT.Nen.ToString))
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     Gaki = " & gfncNullCnvInt(prmDAT.Gaki.ToString))
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(prmDAT.SubjectCd.ToString))
            Sql.AppendLine(" AND ")
            ' The key matches on PKantenCd and CKantenCd, so an item whose codes were edited in
            ' memory no longer finds its original row.
            Sql.AppendLine("     KantenCd = " & gfncNullCnvInt(prmDAT.PKantenCd.ToString))
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     RyoikiCd = " & gfncNullCnvInt(prmDAT.CKantenCd.ToString))

            _DB.Execute(Sql.ToString, False)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

#End Region

#Region "M_GAKUSYU_YOSU_SUBJECT_SAVE TABLE Insert Update Delete"

    ''' <summary>
    ''' 学習要素データをDBに反映
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub insertM_GAKUSYU_YOSU_SUBJECT_SAVE()

        Try

            ' Many LIST items share one subject key, but InsertData2 skips keys that already
            ' exist. This loop therefore adds at most one subject row per SyoshikiMei, Nen, Gaki
            ' and SubjectCd.
            For Each DAT As TC_GAKUSYU_YOSU_SAVE In LIST
                insertM_GAKUSYU_YOSU_SUBJECT_SAVE(DAT)
            Next

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 学習要素データをDBに反映
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub insertM_GAKUSYU_YOSU_SUBJECT_SAVE(ByVal prmDAT As TC_GAKUSYU_YOSU_SAVE)

        Try

            InsertData2(prmDAT)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the subject row for one item unless a row with the same SyoshikiMei, Nen, Gaki and
    ''' SubjectCd already exists. For example, three items for subject 2 in Gaki 1 produce one
    ''' insert and two skips.
    ''' </summary>
    Private Sub InsertData2(ByVal prmDAT As TC_GAKUSYU_YOSU_SAVE)
        Try
            Dim Sql As StringBuilder

            Sql = New StringBuilder

            ' This existence check uses the same four key columns as UpdateData2.
            With Sql
                .AppendLine(" SELECT")
                .AppendLine("      SyoshikiMei ")
                .AppendLine(" FROM")
                .AppendLine("      M_GAKUSYU_YOSU_SUBJECT_SAVE")
                .AppendLine(" WHERE")
                .AppendLine("      0 = 0")
                .AppendLine(" AND")
                .AppendLine("      SyoshikiMei = " & gfncNullCnvStr(prmDAT.SyoshikiMei))
                .AppendLine(" AND")
                .AppendLine("      Nen = " & gfncNullCnvInt(prmDAT.Nen.ToString))
                .AppendLine(" AND")
                .AppendLine("      Gaki = " & gfncNullCnvInt(prmDAT.Gaki.ToString))
                .AppendLine(" AND")
                .AppendLine("      SubjectCd = " & gfncNullCnvInt(prmDAT.SubjectCd.ToString))
            End With

            Using dtTmp As DataTable = _DB.Fill(Sql.ToString)

                ' Any existing row ends the method before the INSERT is built. The Using block
                ' still disposes dtTmp on the way out.
                If dtTmp.Rows.Count > 0 Then
                    Exit Sub
                End If

            End Using

            ' A new builder is needed because Sql still holds the existence query.
            Sql = New StringBuilder

            Sql.AppendLine(" INSERT INTO M_GAKUSYU_YOSU_SUBJECT_SAVE ( ")
            Sql.AppendLine("      SyoshikiMei ")
            Sql.AppendLine("     ,Nen ")
            Sql.AppendLine("     ,Gaki ")
            Sql.AppendLine("     ,SubjectCd ")
            Sql.AppendLine("     ,SubjectNm ")
            Sql.AppendLine("     ,SubjectNmDef ")
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi2 ")
            Sql.AppendLine("     ,Yobi3 ")
            Sql.AppendLine(" ) VALUES ( ")
            Sql.AppendLine("      " & gfncNullCnvStr(prmDAT.SyoshikiMei))
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.Nen.ToString))
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.Gaki.ToString))
            Sql.AppendLine("     ," & gfncNullCnvInt(prmDAT.SubjectCd.ToString))
            ' These three values reverse the aliases from SelectData, so a loaded item saved back
            ' reproduces its subject row.
            Sql.AppendLine("     ," & gfncNullCnvStr(prmDAT.SubjectNmDef1))
            Sql.AppendLine("     ," & gfncNullCnvStr(prmDAT.SubjectNmDef2))
            Sql.AppendLine("     ," & gfncNullCnvStr(prmDAT.SubjectNm))
            ' Yobi2 and Yobi3 always receive the conversion of an empty string, not any value
            ' carried by the item.
            Sql.AppendLine("     ," & gfncNullCnvStr(String.Empty))
            Sql.AppendLine("     ," & gfncNullCnvStr(String.Empty))
            Sql.AppendLine(" ) ")

            _DB.Execute(Sql.ToString, False)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 学習要素データをDBに反映
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub updateM_GAKUSYU_YOSU_SUBJECT_SAVE()

        Try
            ' Updates run once per item, so a subject shared by several items is written several
            ' times. The last item for each subject in LIST order decides the final SubjectNm.
            For Each DAT As TC_GAKUSYU_YOSU_SAVE In LIST
                updateM_GAKUSYU_YOSU_SUBJECT_SAVE(DAT)
            Next

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 学習要素データをDBに反映
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub updateM_GAKUSYU_YOSU_SUBJECT_SAVE(ByVal prmDAT As TC_GAKUSYU_YOSU_SAVE)
        Try

            UpdateData2(prmDAT)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Only SubjectNm changes, taken from SubjectNmDef1. SubjectNmDef and Yobi1 are left as stored.
    ''' </summary>
    Private Sub UpdateData2(ByVal prmDAT As TC_GAKUSYU_YOSU_SAVE)
        Try
            Dim Sql As StringBuilder

            Sql = New StringBuilder

            Sql.AppendLine(" UPDATE M_GAKUSYU_YOSU_SUBJECT_SAVE SET ")
            Sql.AppendLine("      SubjectNm = " & gfncNullCnvStr(prmDAT.SubjectNmDef1))
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(prmDAT.SyoshikiMei))
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     Nen = " & gfncNullCnvInt(prmDAT.Nen.ToString))
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     Gaki = " & gfncNullCnvInt(prmDAT.Gaki.ToString))
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(prmDAT.SubjectCd.ToString))

            _DB.Execute(Sql.ToString, False)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

#End Region

#Region "初期データが存在するかチェック"

    ''' <summary>
    ''' Returns True when the teacher has at least one row that joins to both the subject table and
    ''' the default table. It ignores Nen and Gaki.
    ''' </summary>
    Public Function ExistData(ByVal prmTeacherId As String) As Boolean
        Try

            ExistData = False

            Dim sql As New StringBuilder

            sql.AppendLine(" SELECT ")
            sql.AppendLine("      B.SyoshikiMei ")
            sql.AppendLine("     ,B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.SubjectCd ")
            sql.AppendLine("     ,B.KantenCd ")
            sql.AppendLine("     ,C.Yobi1 AS SubjectNm ")
            sql.AppendLine("     ,B.KantenNm ")
            sql.AppendLine("     ,D.KantenNm AS KantenNmStd ")
            sql.AppendLine("     ,B.Komoku ")
            sql.AppendLine("     ,B.KantenFlg ")
            sql.AppendLine("     ,B.HyojiFlg ")
            sql.AppendLine("     ,B.KyokaSort ")
            sql.AppendLine("     ,B.HyouteiFlg ")
            sql.AppendLine("     ,B.KantenSort ")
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
            ' The default table is joined on Nen, Gaki, SubjectCd and KantenCd but not on
            ' RyoikiCd. One saved row can therefore pair with several default rows; this does not
            ' change the True or False result.
            sql.AppendLine(" INNER JOIN ")
            sql.AppendLine("     S_GAKUSYU_YOSU_DEFAULT D ")
            sql.AppendLine(" ON ")
            sql.AppendLine("     B.Nen = D.Nen ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.Gaki = D.Gaki ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.SubjectCd = D.SubjectCd ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.KantenCd = D.KantenCd ")
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.SyoshikiMei = " & gfncNullCnvStr(prmTeacherId))
            sql.AppendLine(" ORDER BY ")
            sql.AppendLine("      B.SyoshikiMei ")
            sql.AppendLine("     ,B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.KyokaSort ")
            sql.AppendLine("     ,B.KantenSort ")

            ' Only the row count is used. The selected columns and the ORDER BY do not affect the
            ' result.
            Using dt As DataTable = _DB.Fill(sql.ToString)

                If dt.Rows.Count > 0 Then
                    ExistData = True
                Else
                    ExistData = False
                End If

            End Using

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Function

#End Region

#Region "初期データの設定"

    ''' <summary>
    ''' 初期データの設定
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InsertDefaultData(ByVal TeacherId As String, ByVal Nen As Integer, ByVal Gaki As Integer, ByVal SubjectCd As Integer, ByVal SetPrint As Boolean, ByVal SetKomoku As Boolean)
        ' Replaces the teacher's learning-element rows and subject rows with copies from the
        ' default tables, optionally keeping each subject's existing KyokaSort. -1 in Nen, Gaki or
        ' SubjectCd means no filter on that column. The steps must run in this order: read the old
        ' KyokaSort, delete, insert, then rebuild the subject table, then optionally reset the
        ' print settings.
        Try
            Dim Sql As StringBuilder

            Sql = New StringBuilder

            ' Maps subject code to the KyokaSort to keep, where -1 means "use the default's
            ' KyokaSort".
            Dim DictionaryKyokaSort As New Dictionary(Of Integer, Integer)
            Dim KyokaCd As Integer

            ' Existing sort values are kept only when both Nen and Gaki are given. Otherwise the
            ' dictionary stays empty and every inserted row takes KyokaSort from the default
            ' table.
            If Nen <> -1 AndAlso Gaki <> -1 Then
                ' Each code from GetTestSubject starts at -1. Dictionary.Add throws if
                ' GetTestSubject yields the same code twice.
                For Each KyokaCd In GetTestSubject()
                    DictionaryKyokaSort.Add(KyokaCd, -1)
                Next

                ' Reads the current KyokaSort values. This must happen before the DELETE below,
                ' which removes the rows they come from.
                Sql.AppendLine(" SELECT ")
                Sql.AppendLine("      SubjectCd ")
                Sql.AppendLine("     ,KyokaSort ")
                Sql.AppendLine(" FROM ")
                Sql.AppendLine("     M_GAKUSYU_YOSU_SAVE ")
                Sql.AppendLine(" WHERE ")
                Sql.AppendLine("     0 = 0 ")
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
                If Nen <> -1 Then
                    Sql.AppendLine(" AND ")
                    Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
                End If
                If Gaki <> -1 Then
                    Sql.AppendLine(" AND ")
                    Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
                End If
                If SubjectCd <> -1 Then
                    Sql.AppendLine(" AND ")
                    Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
                End If
                ' Grouping by SubjectCd and KyokaSort gives one row per distinct pair. A subject
                ' stored with two different sort values yields two rows.
                Sql.AppendLine(" GROUP BY ")
                Sql.AppendLine("      SubjectCd ")
                Sql.AppendLine("     ,KyokaSort ")
                Sql.AppendLine(" ORDER BY ")
                Sql.AppendLine("      SubjectCd ")
                Sql.AppendLine("     ,KyokaSort ")

                Using dt As DataTable = _DB.Fill(Sql.ToString)

                    If dt.Rows.Count > 0 Then
                        Dim dr As DataRow

                        ' Rows arrive ordered by SubjectCd then KyokaSort, and later rows
                        ' overwrite earlier ones. For example, subject 2 stored with KyokaSort 3
                        ' and 5 ends with 5 in the dictionary.
                        For Each dr In dt.Rows
                            ' Subjects not returned by GetTestSubject are ignored, so their stored
                            ' sort is not kept.
                            If DictionaryKyokaSort.ContainsKey(gfncNullDefInt(dr("SubjectCd").ToString)) Then
                                DictionaryKyokaSort.Item(gfncNullDefInt(dr("SubjectCd").ToString)) = gfncNullDefInt(dr("KyokaSort").ToString)
                            End If
                        Next
                    End If

                End Using
            End If

            ' Removes the rows that the inserts below recreate. The WHERE uses the same optional
            ' filters, so the deleted and inserted sets cover the same Nen, Gaki and SubjectCd
            ' range.
            Sql = New StringBuilder

            Sql.AppendLine(" DELETE FROM M_GAKUSYU_YOSU_SAVE ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
            If Nen <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            End If
            If Gaki <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
            End If
            If SubjectCd <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
            End If

            _DB.Execute(Sql.ToString, False)

            ' Same condition as the KyokaSort read above. Per-subject inserts run only when both
            ' Nen and Gaki are given, so that the kept sort value can be substituted per subject.
            If Nen <> -1 AndAlso Gaki <> -1 Then
                For Each KyokaCd In GetTestSubject()
                    ' When SubjectCd is given, only that subject is copied. If SubjectCd is not
                    ' among the GetTestSubject codes, nothing is inserted, although the DELETE
                    ' above still ran.
                    If SubjectCd <> -1 AndAlso KyokaCd <> SubjectCd Then
                        Continue For
                    End If

                    Sql = New StringBuilder

                    Sql.AppendLine(" INSERT INTO M_GAKUSYU_YOSU_SAVE ( ")
                    Sql.AppendLine("      SyoshikiMei ")
                    Sql.AppendLine("     ,Nen ")
                    Sql.AppendLine("     ,Gaki ")
                    Sql.AppendLine("     ,SubjectCd ")
                    Sql.AppendLine("     ,KantenCd ")
                    Sql.AppendLine("     ,RyoikiCd ")
                    Sql.AppendLine("     ,KantenNm ")
                    ' Without SetKomoku, Komoku is left out of both the column list and the SELECT
                    ' list, so this statement supplies no value for it. The two lists must stay
                    ' the same length and order.
                    If SetKomoku = True Then
                        Sql.AppendLine("     ,Komoku ")
                    End If
                    Sql.AppendLine("     ,KantenFlg ")
                    Sql.AppendLine("     ,HyojiFlg ")
                    Sql.AppendLine("     ,KyokaSort ")
                    Sql.AppendLine("     ,HyouteiFlg ")
                    Sql.AppendLine("     ,KantenSort ")
                    Sql.AppendLine(" ) ")
                    Sql.AppendLine(" SELECT ")
                    Sql.AppendLine("      " & gfncNullCnvStr(TeacherId))
                    Sql.AppendLine("     ,Nen ")
                    Sql.AppendLine("     ,Gaki ")
                    Sql.AppendLine("     ,SubjectCd ")
                    Sql.AppendLine("     ,KantenCd ")
                    Sql.AppendLine("     ,RyoikiCd ")
                    Sql.AppendLine("     ,KantenNm ")
                    If SetKomoku = True Then
                        Sql.AppendLine("     ,Komoku ")
                    End If
                    Sql.AppendLine("     ,KantenFlg ")
                    Sql.AppendLine("     ,HyojiFlg ")
                    ' Substitutes the kept KyokaSort as a literal when one was found. For example,
                    ' dictionary entry 2 → 5 makes every inserted subject-2 row get KyokaSort 5
                    ' instead of the default's value.
                    If DictionaryKyokaSort.ContainsKey(KyokaCd) AndAlso DictionaryKyokaSort.Item(KyokaCd) <> -1 Then
                        Sql.AppendLine("     ," & gfncNullCnvInt(CStr(DictionaryKyokaSort.Item(KyokaCd))))
                    Else
                        ' Without a kept value, the default table's own KyokaSort column is
                        ' copied.
                        Sql.AppendLine("     ,KyokaSort ")
                    End If
                    Sql.AppendLine("     ,HyouteiFlg ")
                    Sql.AppendLine("     ,KantenSort ")
                    Sql.AppendLine(" FROM ")
                    Sql.AppendLine("     S_GAKUSYU_YOSU_DEFAULT ")
                    Sql.AppendLine(" WHERE ")
                    Sql.AppendLine("     0 = 0 ")
                    If Nen <> -1 Then
                        Sql.AppendLine(" AND ")
                        Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
                    End If
                    If Gaki <> -1 Then
                        Sql.AppendLine(" AND ")
                        Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
                    End If
                    Sql.AppendLine(" AND ")
                    Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(KyokaCd.ToString))

                    _DB.Execute(Sql.ToString, False)

                Next
            Else
                ' Fallback when Nen or Gaki is -1: one INSERT copies every default row matching
                ' the given filters. For example, Nen 1 with Gaki -1 copies Nen 1 rows for all
                ' terms, each with the default KyokaSort.
                Sql = New StringBuilder

                Sql.AppendLine(" INSERT INTO M_GAKUSYU_YOSU_SAVE ( ")
                Sql.AppendLine("      SyoshikiMei ")
                Sql.AppendLine("     ,Nen ")
                Sql.AppendLine("     ,Gaki ")
                Sql.AppendLine("     ,SubjectCd ")
                Sql.AppendLine("     ,KantenCd ")
                Sql.AppendLine("     ,RyoikiCd")
                Sql.AppendLine("     ,KantenNm ")
                If SetKomoku = True Then
                    Sql.AppendLine("     ,Komoku ")
                End If
                Sql.AppendLine("     ,KantenFlg ")
                Sql.AppendLine("     ,HyojiFlg ")
                Sql.AppendLine("     ,KyokaSort ")
                Sql.AppendLine("     ,HyouteiFlg ")
                Sql.AppendLine("     ,KantenSort ")
                Sql.AppendLine(" ) ")
                Sql.AppendLine(" SELECT ")
                Sql.AppendLine("      " & gfncNullCnvStr(TeacherId))
                Sql.AppendLine("     ,Nen ")
                Sql.AppendLine("     ,Gaki ")
                Sql.AppendLine("     ,SubjectCd ")
                Sql.AppendLine("     ,KantenCd ")
                Sql.AppendLine("     ,RyoikiCd")
                Sql.AppendLine("     ,KantenNm ")
                If SetKomoku = True Then
                    Sql.AppendLine("     ,Komoku ")
                End If
                Sql.AppendLine("     ,KantenFlg ")
                Sql.AppendLine("     ,HyojiFlg ")
                Sql.AppendLine("     ,KyokaSort ")
                Sql.AppendLine("     ,HyouteiFlg ")
                Sql.AppendLine("     ,KantenSort ")
                Sql.AppendLine(" FROM ")
                Sql.AppendLine("     S_GAKUSYU_YOSU_DEFAULT ")
                Sql.AppendLine(" WHERE ")
                Sql.AppendLine("     0 = 0 ")
                If Nen <> -1 Then
                    Sql.AppendLine(" AND ")
                    Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
                End If
                If Gaki <> -1 Then
                    Sql.AppendLine(" AND ")
                    Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
                End If
                If SubjectCd <> -1 Then
                    Sql.AppendLine(" AND ")
                    Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
                End If

                _DB.Execute(Sql.ToString, False)
            End If

            ' The subject table is rebuilt with the same delete-then-copy pattern and the same
            ' optional filters, regardless of which insert branch ran above.
            Sql = New StringBuilder

            Sql.AppendLine(" DELETE FROM M_GAKUSYU_YOSU_SUBJECT_SAVE ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
            If Nen <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            End If
            If Gaki <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
            End If
            If SubjectCd <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
            End If

            _DB.Execute(Sql.ToString, False)

            ' Copies subject rows from S_GAKUSYU_YOSU_SUBJECT_DEFAULT under the given teacher id.
            Sql = New StringBuilder

            Sql.AppendLine(" INSERT INTO M_GAKUSYU_YOSU_SUBJECT_SAVE ( ")
            Sql.AppendLine("      SyoshikiMei ")
            Sql.AppendLine("     ,Nen ")
            Sql.AppendLine("     ,Gaki ")
            Sql.AppendLine("     ,SubjectCd ")
            Sql.AppendLine("     ,SubjectNm ")
            Sql.AppendLine("     ,SubjectNmDef ")
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi2 ")
            Sql.AppendLine("     ,Yobi3 ")
            Sql.AppendLine(" ) ")
            Sql.AppendLine(" SELECT ")
            Sql.AppendLine("      " & gfncNullCnvStr(TeacherId))
            Sql.AppendLine("     ,Nen ")
            Sql.AppendLine("     ,Gaki ")
            Sql.AppendLine("     ,SubjectCd ")
            ' Yobi1 of the default table fills SubjectNm, SubjectNmDef and Yobi1. Yobi2 and Yobi3
            ' are copied across unchanged.
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi2 ")
            Sql.AppendLine("     ,Yobi3 ")
            Sql.AppendLine(" FROM ")
            Sql.AppendLine("     S_GAKUSYU_YOSU_SUBJECT_DEFAULT ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            If Nen <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            End If
            If Gaki <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
            End If
            If SubjectCd <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
            End If

            _DB.Execute(Sql.ToString, False)

            ' Print settings are reset only when SetPrint is True, and always for the year held in
            ' clsGlobal.G_Nendo.
            If SetPrint = True Then
                Sql = New StringBuilder

                ' This DELETE ignores Nen, Gaki and SubjectCd. It removes every row of this
                ' teacher and year whose Title starts with F_KantenSettei, even when only one
                ' subject was reset above.
                Sql.AppendLine(" DELETE FROM M_PRINT_DEFAULT ")
                Sql.AppendLine(" WHERE ")
                Sql.AppendLine("     0 = 0 ")
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     TeacherId = " & gfncNullCnvStr(TeacherId))
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Nendo = " & gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Title LIKE 'F_KantenSettei%' ")

                _DB.Execute(Sql.ToString, False)

                ' Writes 6 × 4 = 24 rows: Gaki 1–6, each with subject numbers 1, 2, 3 and 9.
                For iGaki As Integer = 1 To 6
                    For iSubject As Integer = 1 To 9
                        ' Subject numbers 4 through 8 are skipped, leaving 1, 2, 3 and 9.
                        If 4 <= iSubject AndAlso iSubject <= 8 Then
                            Continue For
                        End If
                        Sql = New StringBuilder

                        Sql.AppendLine(" INSERT INTO M_PRINT_DEFAULT ( ")
                        Sql.AppendLine("      TeacherId ")
                        Sql.AppendLine("     ,Nendo ")
                        Sql.AppendLine("     ,Title ")
                        Sql.AppendLine("     ,S01 ")
                        Sql.AppendLine("     ,S02 ")
                        Sql.AppendLine("     ,S11 ")
                        Sql.AppendLine("     ,S12 ")
                        Sql.AppendLine("     ,S13 ")
                        Sql.AppendLine("     ,S14 ")
                        Sql.AppendLine("     ,S15 ")
                        Sql.AppendLine("     ,S16 ")
                        Sql.AppendLine("     ,S17 ")
                        Sql.AppendLine("     ,S18 ")
                        Sql.AppendLine("     ,S19 ")
                        Sql.AppendLine("     ,S20 ")
                        Sql.AppendLine("     ,S21 ")
                        Sql.AppendLine(" ) VALUES ( ")
                        Sql.AppendLine("      " & gfncNullCnvStr(TeacherId))
                        Sql.AppendLine("     ," & gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
                        ' The title is the prefix followed by the Gaki digit and the subject
                        ' digit. For example, iGaki 2 and iSubject 9 give F_KantenSettei29, which
                        ' the LIKE pattern in the DELETE above matches.
                        Sql.AppendLine("     ,'F_KantenSettei" & iGaki.ToString & iSubject.ToString & "' ")
                        ' Every generated row gets the same fixed values in S01 through S21.
                        Sql.AppendLine("     ,'3' ")
                        Sql.AppendLine("     ,'3' ")
                        Sql.AppendLine("     ,'A' ")
                        Sql.AppendLine("     ,'B' ")
                        Sql.AppendLine("     ,'C' ")
                        Sql.AppendLine("     ,'D' ")
                        Sql.AppendLine("     ,'E' ")
                        Sql.AppendLine("     ,'5' ")
                        Sql.AppendLine("     ,'4' ")
                        Sql.AppendLine("     ,'3' ")
                        Sql.AppendLine("     ,'2' ")
                        Sql.AppendLine("     ,'1' ")
                        Sql.AppendLine("     ,'1' ")
                        Sql.AppendLine(" ) ")

                        _DB.Execute(Sql.ToString, False)

                    Next
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "教科内容の更新"

    ''' <summary>
    ''' 教科内容の更新
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateDefaultData(ByVal TeacherId As String, ByVal Nen As Integer, ByVal Gaki As Integer, ByVal SubjectCd As Integer)
        Try
            Dim Sql As StringBuilder

            Sql = New StringBuilder

            ' Resets names for subject codes 1 to 11, except 10. That is ten statements when
            ' SubjectCd is -1, one when SubjectCd is one of those codes, and none for any other
            ' value.
            For iCount As Integer = 1 To 11
                If iCount = 10 Then
                    Continue For
                End If

                ' A specific SubjectCd limits the loop to that single code.
                If SubjectCd <> -1 AndAlso iCount <> SubjectCd Then
                    Continue For
                End If

                Sql = New StringBuilder

                Sql.AppendLine(" UPDATE ")
                Sql.AppendLine("     M_GAKUSYU_YOSU_SAVE ")
                Sql.AppendLine(" SET ")
                ' Correlated subquery: each saved row takes KantenNm from the default row with the
                ' same Nen, Gaki, SubjectCd, KantenCd and RyoikiCd. With no such row the subquery
                ' returns NULL, so the column is set to NULL. It must return at most one row.
                Sql.AppendLine("    KantenNm = (")
                Sql.AppendLine("         SELECT ")
                Sql.AppendLine("              KantenNm")
                Sql.AppendLine("         FROM ")
                Sql.AppendLine("             S_GAKUSYU_YOSU_DEFAULT ")
                Sql.AppendLine("         WHERE ")
                Sql.AppendLine("             0 = 0 ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Nen = S_GAKUSYU_YOSU_DEFAULT.Nen ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Gaki = S_GAKUSYU_YOSU_DEFAULT.Gaki ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.SubjectCd = S_GAKUSYU_YOSU_DEFAULT.SubjectCd ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.KantenCd = S_GAKUSYU_YOSU_DEFAULT.KantenCd ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.RyoikiCd = S_GAKUSYU_YOSU_DEFAULT.RyoikiCd ")
                ' Komoku is reloaded by the same five-column match, so both text columns change
                ' together.
                Sql.AppendLine("     ) ")
                Sql.AppendLine("     ,Komoku = (")
                Sql.AppendLine("         SELECT ")
                Sql.AppendLine("              Komoku")
                Sql.AppendLine("         FROM ")
                Sql.AppendLine("             S_GAKUSYU_YOSU_DEFAULT ")
                Sql.AppendLine("         WHERE ")
                Sql.AppendLine("             0 = 0 ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Nen = S_GAKUSYU_YOSU_DEFAULT.Nen ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Gaki = S_GAKUSYU_YOSU_DEFAULT.Gaki ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.SubjectCd = S_GAKUSYU_YOSU_DEFAULT.SubjectCd ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.KantenCd = S_GAKUSYU_YOSU_DEFAULT.KantenCd ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.RyoikiCd = S_GAKUSYU_YOSU_DEFAULT.RyoikiCd ")
                Sql.AppendLine("     )")
                Sql.AppendLine(" WHERE ")
                Sql.AppendLine("     0 = 0 ")
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
                If Nen <> -1 Then
                    Sql.AppendLine(" AND ")
                    Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
                End If
                If Gaki <> -1 Then
                    Sql.AppendLine(" AND ")
                    Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
                End If
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(iCount.ToString))
                Sql.AppendLine(" AND ")
                ' Only rows with HyojiFlg = 1 are reset. Rows with any other flag keep their
                ' current KantenNm and Komoku.
                Sql.AppendLine("     HyojiFlg = 1")

                _DB.Execute(Sql.ToString, False)
            Next

            ' The subject table is rebuilt from the defaults exactly as in InsertDefaultData,
            ' using the caller's SubjectCd filter rather than the loop code.
            Sql = New StringBuilder

            Sql.AppendLine(" DELETE FROM M_GAKUSYU_YOSU_SUBJECT_SAVE ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
            If Nen <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            End If
            If Gaki <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
            End If
            If SubjectCd <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
            End If

            _DB.Execute(Sql.ToString, False)

            ' As in InsertDefaultData, Yobi1 from the default table fills the three name columns.
            Sql = New StringBuilder

            Sql.AppendLine(" INSERT INTO M_GAKUSYU_YOSU_SUBJECT_SAVE ( ")
            Sql.AppendLine("      SyoshikiMei ")
            Sql.AppendLine("     ,Nen ")
            Sql.AppendLine("     ,Gaki ")
            Sql.AppendLine("     ,SubjectCd ")
            Sql.AppendLine("     ,SubjectNm ")
            Sql.AppendLine("     ,SubjectNmDef ")
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi2 ")
            Sql.AppendLine("     ,Yobi3 ")
            Sql.AppendLine(" ) ")
            Sql.AppendLine(" SELECT ")
            Sql.AppendLine("      " & gfncNullCnvStr(TeacherId))
            Sql.AppendLine("     ,Nen ")
            Sql.AppendLine("     ,Gaki ")
            Sql.AppendLine("     ,SubjectCd ")
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi2 ")
            Sql.AppendLine("     ,Yobi3 ")
            Sql.AppendLine(" FROM ")
            Sql.AppendLine("     S_GAKUSYU_YOSU_SUBJECT_DEFAULT ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            If Nen <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            End If
            If Gaki <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
            End If
            If SubjectCd <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
            End If

            _DB.Execute(Sql.ToString, False)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

#End Region

#Region "前学期データの設定"

    ''' <summary>
    ''' 前学期データの設定
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InsertPreGakiData(ByVal TeacherId As String, ByVal Nen As Integer, ByVal Gaki As Integer, ByVal SubjectCd As Integer)
        ' Replaces the rows of the given Gaki with copies of the rows of Gaki − 1 for the same
        ' teacher and Nen, keeping each subject's current KyokaSort when one exists. For example,
        ' Gaki 2 deletes the term-2 rows and recreates them from the term-1 rows. For Gaki 1 the
        ' source is rows stored under Gaki 0.
        Try
            Dim Sql As StringBuilder

            Sql = New StringBuilder

            Dim DictionaryKyokaSort As New Dictionary(Of Integer, Integer)
            Dim KyokaCd As Integer

            ' Unlike InsertDefaultData, the kept KyokaSort values are collected without requiring
            ' Nen and Gaki.
            For Each KyokaCd In GetTestSubject()
                DictionaryKyokaSort.Add(KyokaCd, -1)
            Next

            ' The current term's KyokaSort is read before the DELETE below removes those rows.
            ' Later rows win when a subject has several values.
            Sql.AppendLine(" SELECT ")
            Sql.AppendLine("      SubjectCd ")
            Sql.AppendLine("     ,KyokaSort ")
            Sql.AppendLine(" FROM ")
            Sql.AppendLine("     M_GAKUSYU_YOSU_SAVE ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
            If Nen <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            End If
            If Gaki <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
            End If
            If SubjectCd <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
            End If
            Sql.AppendLine(" GROUP BY ")
            Sql.AppendLine("      SubjectCd ")
            Sql.AppendLine("     ,KyokaSort ")
            Sql.AppendLine(" ORDER BY ")
            Sql.AppendLine("      SubjectCd ")
            Sql.AppendLine("     ,KyokaSort ")

            Using dt As DataTable = _DB.Fill(Sql.ToString)

                If dt.Rows.Count > 0 Then
                    Dim dr As DataRow

                    For Each dr In dt.Rows
                        If DictionaryKyokaSort.ContainsKey(gfncNullDefInt(dr("SubjectCd").ToString)) Then
                            DictionaryKyokaSort.Item(gfncNullDefInt(dr("SubjectCd").ToString)) = gfncNullDefInt(dr("KyokaSort").ToString)
                        End If
                    Next
                End If

            End Using

            ' Deletes the target term's rows so that the copy below does not duplicate them.
            Sql = New StringBuilder

            Sql.AppendLine(" DELETE FROM M_GAKUSYU_YOSU_SAVE ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
            If Nen <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            End If
            If Gaki <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
            End If
            If SubjectCd <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
            End If

            _DB.Execute(Sql.ToString, False)

            ' Copies one subject at a time so that each subject's kept KyokaSort can be
            ' substituted. When SubjectCd is given, only that code is copied.
            For Each CurrentSubjectCd As Integer In GetTestSubject()

                If SubjectCd <> -1 AndAlso CurrentSubjectCd <> SubjectCd Then
                    Continue For
                End If

                Sql = New StringBuilder

                Sql.AppendLine(" INSERT INTO M_GAKUSYU_YOSU_SAVE ( ")
                Sql.AppendLine("      SyoshikiMei ")
                Sql.AppendLine("     ,Nen ")
                Sql.AppendLine("     ,Gaki ")
                Sql.AppendLine("     ,SubjectCd ")
                Sql.AppendLine("     ,KantenCd ")
                Sql.AppendLine("     ,RyoikiCd")
                Sql.AppendLine("     ,KantenNm ")
                Sql.AppendLine("     ,Komoku ")
                Sql.AppendLine("     ,KantenFlg ")
                Sql.AppendLine("     ,HyojiFlg ")
                Sql.AppendLine("     ,KyokaSort ")
                Sql.AppendLine("     ,HyouteiFlg ")
                Sql.AppendLine("     ,KantenSort ")
                Sql.AppendLine(" ) ")
                Sql.AppendLine(" SELECT ")
                Sql.AppendLine("      SyoshikiMei ")
                Sql.AppendLine("     ,Nen ")
                ' The target Gaki is written as a literal, while every other column is copied from
                ' the previous term's row.
                Sql.AppendLine("     ," & gfncNullCnvInt(Gaki.ToString))
                Sql.AppendLine("     ,SubjectCd ")
                Sql.AppendLine("     ,KantenCd ")
                Sql.AppendLine("     ,RyoikiCd")
                Sql.AppendLine("     ,KantenNm ")
                Sql.AppendLine("     ,Komoku ")
                Sql.AppendLine("     ,KantenFlg ")
                Sql.AppendLine("     ,HyojiFlg ")
                ' The kept KyokaSort, when one exists, replaces the previous term's value. For
                ' example, a current-term sort of 4 stays 4 even if the previous term stored 2.
                If DictionaryKyokaSort.ContainsKey(CurrentSubjectCd) AndAlso DictionaryKyokaSort.Item(CurrentSubjectCd) <> -1 Then
                    Sql.AppendLine("     ," & gfncNullCnvInt(CStr(DictionaryKyokaSort.Item(CurrentSubjectCd))))
                Else
                    Sql.AppendLine("     ,KyokaSort ")
                End If
                Sql.AppendLine("     ,HyouteiFlg ")
                Sql.AppendLine("     ,KantenSort ")
                ' Source and target are the same table. The target term's rows were deleted above,
                ' so the SELECT reads only the Gaki − 1 rows.
                Sql.AppendLine(" FROM ")
                Sql.AppendLine("     M_GAKUSYU_YOSU_SAVE ")
                Sql.AppendLine(" WHERE ")
                Sql.AppendLine("     0 = 0 ")
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
                If Nen <> -1 Then
                    Sql.AppendLine(" AND ")
                    Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
                End If
                If Gaki <> -1 Then
                    Sql.AppendLine(" AND ")
                    ' The source filter uses Gaki − 1. For example, Gaki 3 copies from Gaki 2.
                    Sql.AppendLine("     Gaki = " & gfncNullCnvInt((Gaki - 1).ToString))
                End If
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(CurrentSubjectCd.ToString))

                _DB.Execute(Sql.ToString, False)

            Next

            ' The subject rows for the target term are deleted and then copied from Gaki − 1 in
            ' the same way.
            Sql = New StringBuilder

            Sql.AppendLine(" DELETE FROM M_GAKUSYU_YOSU_SUBJECT_SAVE ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
            If Nen <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            End If
            If Gaki <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
            End If
            If SubjectCd <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
            End If

            _DB.Execute(Sql.ToString, False)

            Sql = New StringBuilder

            Sql.AppendLine(" INSERT INTO M_GAKUSYU_YOSU_SUBJECT_SAVE ( ")
            Sql.AppendLine("      SyoshikiMei ")
            Sql.AppendLine("     ,Nen ")
            Sql.AppendLine("     ,Gaki ")
            Sql.AppendLine("     ,SubjectCd ")
            Sql.AppendLine("     ,SubjectNm ")
            Sql.AppendLine("     ,SubjectNmDef ")
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi2 ")
            Sql.AppendLine("     ,Yobi3 ")
            Sql.AppendLine(" ) ")
            Sql.AppendLine(" SELECT ")
            Sql.AppendLine("      SyoshikiMei ")
            Sql.AppendLine("     ,Nen ")
            ' The target Gaki is a literal, and the names, including SubjectNm, are copied
            ' unchanged from the previous term.
            Sql.AppendLine("     ," & gfncNullCnvInt(Gaki.ToString))
            Sql.AppendLine("     ,SubjectCd ")
            Sql.AppendLine("     ,SubjectNm ")
            Sql.AppendLine("     ,SubjectNmDef ")
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi2 ")
            Sql.AppendLine("     ,Yobi3 ")
            Sql.AppendLine(" FROM ")
            Sql.AppendLine("     M_GAKUSYU_YOSU_SUBJECT_SAVE ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
            If Nen <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            End If
            If Gaki <> -1 Then
                Sql.AppendLine(" AND ")
                ' Reads subject rows from the previous term. For Gaki 1 this is Gaki 0.
                Sql.AppendLine("     Gaki = " & gfncNullCnvInt((Gaki - 1).ToString))
            End If
            If SubjectCd <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
            End If

            _DB.Execute(Sql.ToString, False)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

#End Region

#Region "前学期からのデータの更新"

    ''' <summary>
    ''' 前学期からのデータの更新
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdatePreGakiData(ByVal TeacherId As String, ByVal Nen As Integer, ByVal Gaki As Integer, ByVal SubjectCd As Integer)
        ' Overwrites KantenNm and Komoku of the given term's rows with those of the matching Gaki
        ' − 1 rows, then rebuilds the term's subject rows from Gaki − 1. Existing rows are updated
        ' in place; none are deleted.
        Try
            Dim Sql As StringBuilder

            Sql = New StringBuilder

            ' Same subject range as UpdateDefaultData: codes 1–9 and 11, or only SubjectCd when it
            ' is not -1.
            For iCount As Integer = 1 To 11
                If iCount = 10 Then
                    Continue For
                End If

                If SubjectCd <> -1 AndAlso iCount <> SubjectCd Then
                    Continue For
                End If

                Sql = New StringBuilder

                Sql.AppendLine(" UPDATE ")
                Sql.AppendLine("     M_GAKUSYU_YOSU_SAVE ")
                Sql.AppendLine(" SET ")
                ' The self-join alias PRE_GAKI picks the row one term earlier with the same
                ' SyoshikiMei, Nen, SubjectCd, KantenCd and RyoikiCd. A row with no such
                ' predecessor gets NULL.
                Sql.AppendLine("      KantenNm = (")
                Sql.AppendLine("         SELECT ")
                Sql.AppendLine("              KantenNm")
                Sql.AppendLine("         FROM ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE AS PRE_GAKI ")
                Sql.AppendLine("         WHERE ")
                Sql.AppendLine("             0 = 0 ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.SyoshikiMei = PRE_GAKI.SyoshikiMei ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Nen = PRE_GAKI.Nen ")
                Sql.AppendLine("         AND ")
                ' The Gaki - 1 match is computed per row, so this works even when the Gaki
                ' argument is -1 and no Gaki filter is applied.
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Gaki - 1 = PRE_GAKI.Gaki ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.SubjectCd = PRE_GAKI.SubjectCd ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.KantenCd = PRE_GAKI.KantenCd ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.RyoikiCd = PRE_GAKI.RyoikiCd ")
                Sql.AppendLine("     )")
                Sql.AppendLine("     ,Komoku = (")
                Sql.AppendLine("         SELECT ")
                Sql.AppendLine("              Komoku")
                Sql.AppendLine("         FROM ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE AS PRE_GAKI ")
                Sql.AppendLine("         WHERE ")
                Sql.AppendLine("             0 = 0 ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.SyoshikiMei = PRE_GAKI.SyoshikiMei ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Nen = PRE_GAKI.Nen ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Gaki - 1 = PRE_GAKI.Gaki ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.SubjectCd = PRE_GAKI.SubjectCd ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.KantenCd = PRE_GAKI.KantenCd ")
                Sql.AppendLine("         AND ")
                Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.RyoikiCd = PRE_GAKI.RyoikiCd ")
                Sql.AppendLine("     )")
                Sql.AppendLine(" WHERE ")
                Sql.AppendLine("     0 = 0 ")
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
                If Nen <> -1 Then
                    Sql.AppendLine(" AND ")
                    Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
                End If
                If Gaki <> -1 Then
                    Sql.AppendLine(" AND ")
                    Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
                End If
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(iCount.ToString))
                Sql.AppendLine(" AND ")
                ' Only rows with HyojiFlg = 1 take the previous term's text. Rows with other flags
                ' are left unchanged.
                Sql.AppendLine("     HyojiFlg = 1")

                _DB.Execute(Sql.ToString, False)
            Next

            ' The subject rows are deleted and recopied from the previous term, the same as at the
            ' end of InsertPreGakiData.
            Sql = New StringBuilder

            Sql.AppendLine(" DELETE FROM M_GAKUSYU_YOSU_SUBJECT_SAVE ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
            If Nen <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            End If
            If Gaki <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
            End If
            If SubjectCd <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
            End If

            _DB.Execute(Sql.ToString, False)

            ' The copy writes the target Gaki as a literal and keeps every name column from the
            ' Gaki − 1 row.
            Sql = New StringBuilder

            Sql.AppendLine(" INSERT INTO M_GAKUSYU_YOSU_SUBJECT_SAVE ( ")
            Sql.AppendLine("      SyoshikiMei ")
            Sql.AppendLine("     ,Nen ")
            Sql.AppendLine("     ,Gaki ")
            Sql.AppendLine("     ,SubjectCd ")
            Sql.AppendLine("     ,SubjectNm ")
            Sql.AppendLine("     ,SubjectNmDef ")
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi2 ")
            Sql.AppendLine("     ,Yobi3 ")
            Sql.AppendLine(" ) ")
            Sql.AppendLine(" SELECT ")
            Sql.AppendLine("      SyoshikiMei ")
            Sql.AppendLine("     ,Nen ")
            Sql.AppendLine("     ," & gfncNullCnvInt(Gaki.ToString))
            Sql.AppendLine("     ,SubjectCd ")
            Sql.AppendLine("     ,SubjectNm ")
            Sql.AppendLine("     ,SubjectNmDef ")
            Sql.AppendLine("     ,Yobi1 ")
            Sql.AppendLine("     ,Yobi2 ")
            Sql.AppendLine("     ,Yobi3 ")
            Sql.AppendLine(" FROM ")
            Sql.AppendLine("     M_GAKUSYU_YOSU_SUBJECT_SAVE ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
            If Nen <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            End If
            If Gaki <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     Gaki = " & gfncNullCnvInt((Gaki - 1).ToString))
            End If
            If SubjectCd <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     SubjectCd = " & gfncNullCnvInt(SubjectCd.ToString))
            End If

            _DB.Execute(Sql.ToString, False)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

#End Region

#Region "観点表示順のリセット"

    ''' <summary>
    ''' 観点表示順のリセット
    ''' </summary>
    ''' <param name="TeacherId">教員ID</param>
    ''' <remarks></remarks>
    Public Sub ResetHyojiSort(ByVal TeacherId As String)
        ' Restores HyojiFlg, KyokaSort and KantenSort of every row for this teacher from the
        ' default table, then forces one specific subject and KantenCd back to displayed. It does
        ' not filter by Nen, Gaki or SubjectCd.
        Try

            Dim Sql As StringBuilder

            Sql = New StringBuilder

            ' Each column is matched against the default table on the five-column key. Rows with
            ' no default counterpart receive NULL in all three columns.
            Sql.AppendLine(" UPDATE ")
            Sql.AppendLine("     M_GAKUSYU_YOSU_SAVE ")
            Sql.AppendLine(" SET ")
            Sql.AppendLine("      HyojiFlg = (")
            Sql.AppendLine("         SELECT ")
            Sql.AppendLine("              HyojiFlg")
            Sql.AppendLine("         FROM ")
            Sql.AppendLine("             S_GAKUSYU_YOSU_DEFAULT ")
            Sql.AppendLine("         WHERE ")
            Sql.AppendLine("             0 = 0 ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Nen = S_GAKUSYU_YOSU_DEFAULT.Nen ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Gaki = S_GAKUSYU_YOSU_DEFAULT.Gaki ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.SubjectCd = S_GAKUSYU_YOSU_DEFAULT.SubjectCd ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.KantenCd = S_GAKUSYU_YOSU_DEFAULT.KantenCd ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.RyoikiCd = S_GAKUSYU_YOSU_DEFAULT.RyoikiCd ")
            Sql.AppendLine("     )")
            Sql.AppendLine("     ,KyokaSort = (")
            Sql.AppendLine("         SELECT ")
            Sql.AppendLine("              KyokaSort")
            Sql.AppendLine("         FROM ")
            Sql.AppendLine("             S_GAKUSYU_YOSU_DEFAULT ")
            Sql.AppendLine("         WHERE ")
            Sql.AppendLine("             0 = 0 ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Nen = S_GAKUSYU_YOSU_DEFAULT.Nen ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Gaki = S_GAKUSYU_YOSU_DEFAULT.Gaki ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.SubjectCd = S_GAKUSYU_YOSU_DEFAULT.SubjectCd ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.KantenCd = S_GAKUSYU_YOSU_DEFAULT.KantenCd ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.RyoikiCd = S_GAKUSYU_YOSU_DEFAULT.RyoikiCd ")
            Sql.AppendLine("     )")
            Sql.AppendLine("     ,KantenSort = (")
            Sql.AppendLine("         SELECT ")
            Sql.AppendLine("              KantenSort")
            Sql.AppendLine("         FROM ")
            Sql.AppendLine("             S_GAKUSYU_YOSU_DEFAULT ")
            Sql.AppendLine("         WHERE ")
            Sql.AppendLine("             0 = 0 ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Nen = S_GAKUSYU_YOSU_DEFAULT.Nen ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.Gaki = S_GAKUSYU_YOSU_DEFAULT.Gaki ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.SubjectCd = S_GAKUSYU_YOSU_DEFAULT.SubjectCd ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.KantenCd = S_GAKUSYU_YOSU_DEFAULT.KantenCd ")
            Sql.AppendLine("         AND ")
            Sql.AppendLine("             M_GAKUSYU_YOSU_SAVE.RyoikiCd = S_GAKUSYU_YOSU_DEFAULT.RyoikiCd ")
            Sql.AppendLine("     )")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))

            _DB.Execute(Sql.ToString, False)

            ' This second UPDATE must run after the reset above; otherwise the reset would
            ' overwrite its HyojiFlg = 1.
            Sql = New StringBuilder

            Sql.AppendLine(" UPDATE ")
            Sql.AppendLine("     M_GAKUSYU_YOSU_SAVE ")
            Sql.AppendLine(" SET ")
            Sql.AppendLine("      HyojiFlg = 1")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(TeacherId))
            Sql.AppendLine(" AND ")
            ' The subject code is whatever ToID returns for enum value 8 of clsCst.教科コード. Only
            ' rows with that code and KantenCd 3 are set to displayed.
            Sql.AppendLine("     SubjectCd = " & ComShare.CS.InputCharTypeExtend.ToID(CType(8, ComShare.CS.clsCst.教科コード)))
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     KantenCd = 3")

            _DB.Execute(Sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "学習要素データを削除"

    ''' <summary>
    ''' Removes all rows for the given SyoshikiMei from both learning-element tables, across every
    ''' Nen and Gaki. LIST is not changed.
    ''' </summary>
    Public Sub DeleteData(ByVal SyoshikiMei As String)

        Try
            Dim Sql As StringBuilder

            Sql = New StringBuilder

            ' With no Nen or Gaki filter, this clears every term for the teacher.
            Sql.AppendLine(" DELETE FROM M_GAKUSYU_YOSU_SAVE ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(SyoshikiMei))

            _DB.Execute(Sql.ToString, False)

            Sql = New StringBuilder

            ' The subject rows are removed by the same single-column filter.
            Sql.AppendLine(" DELETE FROM M_GAKUSYU_YOSU_SUBJECT_SAVE ")
            Sql.AppendLine(" WHERE ")
            Sql.AppendLine("     0 = 0 ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     SyoshikiMei = " & gfncNullCnvStr(SyoshikiMei))

            _DB.Execute(Sql.ToString, False)

        Catch ex As Exception
            'װҲ
            Throw
        End Try
    End Sub

#End Region

#Region "データの再読み込み"

    ''' <summary>
    ''' Rebinds to the given connection and reloads LIST for the teacher and Nen. It always uses
    ''' DefaultFlg True, like the three-argument constructor.
    ''' </summary>
    Public Sub Reload(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        _DB = prmDB
        ' SelectList replaces LIST entirely. In-memory changes made through SetData and not yet
        ' written are lost.
        SelectList(prmTeacherId, prmNen, True)
    End Sub

#End Region

#Region "教科を取得"

    ''' <summary>
    ''' 学期ごとの教科を取得
    ''' </summary>
    ''' <param name="prmGaki">学期データオブジェクト</param>
    ''' <returns>教科データオブジェクト</returns>
    ''' <remarks></remarks>
    Public Function GetSubject(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As TC_GAKUSYU_YOSU_SUBJECT_SAVE
        ' Returns a new subject object built from the first item matching the Gaki and SubjectCd.
        ' A SubjectCd of -1 gives the first subject in LIST order for that term.
        Dim dat As TC_GAKUSYU_YOSU_SAVE
        Dim datSub As TC_GAKUSYU_YOSU_SUBJECT_SAVE

        ' The loop body returns on its first pass, so only the first match is used.
        For Each dat In FindList(prmGaki, prmSubjectCd)
            datSub = New TC_GAKUSYU_YOSU_SUBJECT_SAVE
            datSub.SubjectCd = dat.SubjectCd
            datSub.SubjectNm = dat.SubjectNmDef1
            Return datSub
        Next

        ' Returns Nothing when no item matches, unlike FindData, which returns an empty object.
        Return Nothing
    End Function

    ''' <summary>
    ''' 学期ごとの教科を取得
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSubjects(ByVal prmGaki As Integer) As List(Of Integer)
        ' Collects distinct subject codes for the term in LIST order, so subjects appear in
        ' KyokaSort order from the load query. List.Contains is a linear scan, which is acceptable
        ' for the small number of subjects per term.
        GetSubjects = New List(Of Integer)
        For Each dat In FindList(prmGaki)
            If Not GetSubjects.Contains(dat.SubjectCd) Then
                GetSubjects.Add(dat.SubjectCd)
            End If
        Next
    End Function

    ''' <summary>
    ''' Same as GetSubjects but counts only items with HyojiFlg = 1. A subject whose items all have
    ''' other flags is left out.
    ''' </summary>
    Public Function GetYukoSubjects(ByVal prmGaki As Integer) As List(Of Integer)
        GetYukoSubjects = New List(Of Integer)
        For Each dat In FindList(prmGaki)
            ' Any HyojiFlg value other than 1, including 0, hides the item here.
            If dat.HyojiFlg <> 1 Then
                Continue For
            End If
            If Not GetYukoSubjects.Contains(dat.SubjectCd) Then
                GetYukoSubjects.Add(dat.SubjectCd)
            End If
        Next
    End Function


#End Region

#Region "エンジン連動用校種コード設定"
    ''' <summary>
    ''' Assigns SECode to the displayed items of the given term. PKantenCd 11, 12 and 13 with
    ''' CKantenCd 0 get fixed codes 1, 2 and 3. All other displayed items are numbered from 4 within
    ''' each subject. Items are visited in LIST order.
    ''' </summary>
    Public Sub SetSchoolEngineCode(ByVal prmGaki As Integer)

        ' iPrevSubjectCd starts at -1 so that the first displayed item always counts as a new
        ' subject and resets the counter.
        Dim iPrevSubjectCd As Integer = -1
        Dim iSECode As Integer = 4

        For Each dat In FindList(prmGaki)

            If dat.HyojiFlg <> 1 Then
                Continue For
            End If

            ' The counter restarts at 4 whenever the subject differs from the previous displayed
            ' item. A subject whose items are not contiguous in LIST, such as one item appended by
            ' SetData, restarts its numbering.
            If iPrevSubjectCd <> dat.SubjectCd Then
                iSECode = 4
                iPrevSubjectCd = dat.SubjectCd
            End If

            ' Only the three PKantenCd values with CKantenCd 0 take a fixed code, and they do not
            ' advance the counter. For example, items (11,0), (12,0), (21,0), (22,1) of one
            ' subject get 1, 2, 4, 5.
            If (dat.PKantenCd = 11 OrElse dat.PKantenCd = 12 OrElse dat.PKantenCd = 13) AndAlso dat.CKantenCd = 0 Then
                Select Case dat.PKantenCd

                    Case 11
                        dat.SECode = 1

                    Case 12
                        dat.SECode = 2

                    ' Because of the enclosing condition, the Else case is reached only for
                    ' PKantenCd 13.
                    Case Else
                        dat.SECode = 3

                End Select
            Else
                ' Other items take the running counter, which then increases by one. For example,
                ' the second non-fixed item of a subject gets 5.
                dat.SECode = iSECode
                iSECode = iSECode + 1
            End If
        Next

    End Sub
#End Region

#Region "ダイアログ用科目一覧"
    ''' <summary>
    ''' Groups the term's displayed items by SubjectCd. Each list keeps LIST order, and subjects
    ''' with no displayed item have no key.
    ''' </summary>
    Public Function GetSubjectList(ByVal intGaki As Integer) As Dictionary(Of Integer, List(Of TC_GAKUSYU_YOSU_SAVE))
        Dim DictData As New Dictionary(Of Integer, List(Of TC_GAKUSYU_YOSU_SAVE))

        For Each dat In FindList(intGaki)
            If dat.HyojiFlg <> 1 Then
                Continue For
            End If

            ' The list is either newly created and registered, or fetched from the dictionary.
            ' Adding to it after registration still updates the dictionary's entry, since the
            ' dictionary holds the same list.
            Dim listData As List(Of TC_GAKUSYU_YOSU_SAVE) = Nothing

            ' The first displayed item of a subject creates that subject's list; later items reuse
            ' it.
            If Not DictData.ContainsKey(dat.SubjectCd) Then
                listData = New List(Of TC_GAKUSYU_YOSU_SAVE)
                DictData.Add(dat.SubjectCd, listData)
            Else
                listData = DictData(dat.SubjectCd)
            End If
            listData.Add(dat)
        Next
        ' Returns an empty dictionary when the term has no displayed items.
        Return DictData

    End Function
#End Region

#Region "抽出用構造体"

    ''' <summary>
    ''' Criteria read by Find. Each member is either a value to match or -1 for "any".
    ''' </summary>
    Private Structure FindStructure

        ''' <summary>
        ''' Gaki and SubjectCd come from the caller. KantenCd is -1 in FindList and set explicitly
        ''' in FindData and SetData.
        ''' </summary>
        Public Gaki As Integer
        Public SubjectCd As Integer
        Public KantenCd As Integer

    End Structure

#End Region

End Class
