' Holds the default records from S_GAKUSYU_YOSU_DEFAULT joined with its subject table, one object
' per row, loaded once when built with a DB object. SelectData runs an unfiltered query,
' SelectList maps each row into LIST, and the FindList overloads and FindData look rows up through
' the Find predicate. Lookups pass their keys through the shared _FindStructure field, where -1
' means any value, so lookups on one instance must not overlap. The parameterless constructor
' gives an empty list with no DB object and no way to load it from this class.
Option Explicit On

Imports System.Text

''' <summary>
''' TC_GAKUSYU_YOSU_SAVEアクセス用SelectListクラス
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_GAKUSYU_YOSU_DEFAULT

    ''' <summary>TC_GAKUSYU_YOSU_SAVEディクショナリ</summary>
    Property LIST As List(Of TC_GAKUSYU_YOSU_SAVE) = Nothing
    ''' <summary>DBオブジェクト</summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>検索を行うためのパラメータ</summary>
    Private _FindStructure As New FindStructure

    ''' <summary>検索を行うためのパラメータ</summary>
    Private Structure FindStructure
        ''' <summary>
        ''' Keys read by Find; any key set to -1 is not compared.
        ''' </summary>
        Dim Nen As Integer
        Dim Gaki As Integer
        Dim SubjectCd As Integer
        ''' <summary>
        ''' FindList always sets this to -1, so only FindData filters on it.
        ''' </summary>
        Dim KantenCd As Integer
    End Structure

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        ' No DB object is kept, so LIST stays empty until a caller fills it through the LIST
        ' property.
        LIST = New List(Of TC_GAKUSYU_YOSU_SAVE)
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    ''' <remarks></remarks>
    Sub New(ByVal prmDB As ComLib.DB.clsDB)
        Try
            _DB = prmDB
            ' Loading happens here; errors from the query or row conversion are rethrown
            ' unchanged.
            SelectList()
            Exit Sub
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 一覧を取得する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectList()
        Try
            ' A fresh list is created before reading, so LIST is not Nothing after a successful
            ' load, even when no rows come back.
            LIST = New List(Of TC_GAKUSYU_YOSU_SAVE)
            Using dt As DataTable = SelectData()
                For Each dr As DataRow In dt.Rows
                    Dim temp As New TC_GAKUSYU_YOSU_SAVE
                    temp.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    temp.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString)
                    temp.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString)
                    ' The KantenCd column goes to PKantenCd and the RyoikiCd column goes to
                    ' CKantenCd.
                    temp.PKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("KantenCd").ToString)
                    temp.CKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("RyoikiCd").ToString)
                    ' SubjectNm comes from the subject table's Yobi1 column and SubjectNmRenkei
                    ' from its SubjectNm column, following the SQL aliases.
                    temp.SubjectNm = dr("SubjectNm").ToString
                    temp.SubjectNmRenkei = dr("SubjectNmRenkei").ToString
                    temp.KantenNm = dr("KantenNm").ToString
                    temp.Komoku = dr("Komoku").ToString
                    temp.KantenFlg = ComShare.clsUtil.gfncNullDefInt(dr("KantenFlg").ToString)
                    temp.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString)
                    temp.KyokaSort = ComShare.clsUtil.gfncNullDefInt(dr("KyokaSort").ToString)
                    temp.HyouteiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyouteiFlg").ToString)
                    temp.KantenSort = ComShare.clsUtil.gfncNullDefInt(dr("KantenSort").ToString)
                    LIST.Add(temp)
                Next
            End Using

            Exit Sub
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データ取得を行った結果を返す
    ''' </summary>
    ''' <returns>取得結果</returns>
    ''' <remarks></remarks>
    Private Function SelectData() As DataTable
        Try
            Dim result As DataTable = Nothing

            '取得用のクエリを生成
            Dim sql As New StringBuilder
            sql.AppendLine(" SELECT ")
            sql.AppendLine("      B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.SubjectCd ")
            sql.AppendLine("     ,B.KantenCd ")
            sql.AppendLine("     ,B.RyoikiCd ")
            sql.AppendLine("     ,C.Yobi1 AS SubjectNm ")
            sql.AppendLine("     ,C.SubjectNm AS SubjectNmRenkei ")
            sql.AppendLine("     ,B.KantenNm ")
            sql.AppendLine("     ,B.Komoku ")
            sql.AppendLine("     ,B.KantenFlg ")
            sql.AppendLine("     ,B.HyojiFlg ")
            sql.AppendLine("     ,B.KyokaSort ")
            sql.AppendLine("     ,B.HyouteiFlg ")
            sql.AppendLine("     ,B.KantenSort ")
            sql.AppendLine(" FROM ")
            sql.AppendLine("     S_GAKUSYU_YOSU_DEFAULT B ")
            sql.AppendLine(" INNER JOIN ")
            sql.AppendLine("     S_GAKUSYU_YOSU_SUBJECT_DEFAULT C ")
            sql.AppendLine(" ON ")
            ' The join uses year, term and subject only. If the subject table has more than one
            ' row for a key, each default row repeats once per match.
            sql.AppendLine("     B.Nen = C.Nen ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.Gaki = C.Gaki ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     B.SubjectCd = C.SubjectCd ")
            sql.AppendLine(" WHERE ")
            ' 0 = 0 keeps the WHERE clause valid with no real conditions, so every default row is
            ' loaded.
            sql.AppendLine("     0 = 0 ")
            ' This order fixes LIST order, and so decides which row FindData returns first.
            sql.AppendLine(" ORDER BY ")
            sql.AppendLine("      B.Nen ")
            sql.AppendLine("     ,B.Gaki ")
            sql.AppendLine("     ,B.KyokaSort ")
            sql.AppendLine("     ,B.KantenSort ")

            'SQL実行
            result = _DB.Fill(sql.ToString)

            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 指定したKEYのListを返す
    ''' </summary>
    ''' <param name="prmNen">検索キー</param>
    ''' <returns>取得できたList</returns>
    ''' <remarks></remarks>
    Function FindList(ByVal prmNen As Integer) As List(Of TC_GAKUSYU_YOSU_SAVE)

        Try
            ' Delegates with -1 for term and subject, which returns every row of the year.
            Return FindList(prmNen, -1, -1)
            Exit Function
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' 指定したKEYのListを返す
    ''' </summary>
    ''' <param name="prmNen">検索キー</param>
    ''' <param name="prmGaki">検索キー</param>
    ''' <returns>取得できたList</returns>
    ''' <remarks></remarks>
    Function FindList(ByVal prmNen As Integer, ByVal prmGaki As Integer) As List(Of TC_GAKUSYU_YOSU_SAVE)

        Try
            ' -1 for subject returns all subjects of the given year and term.
            Return FindList(prmNen, prmGaki, -1)
            Exit Function
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' 指定したKEYのListを返す
    ''' </summary>
    ''' <param name="prmNen">検索キー</param>
    ''' <param name="prmGaki">検索キー</param>
    ''' <param name="prmSubjectCd">検索キー</param>
    ''' <returns>取得できたList</returns>
    ''' <remarks></remarks>
    Function FindList(ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of TC_GAKUSYU_YOSU_SAVE)

        Try
            _FindStructure.Nen = prmNen
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            ' KantenCd is always a wildcard here; only FindData narrows on it.
            _FindStructure.KantenCd = -1

            Return LIST.FindAll(AddressOf Me.Find)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' 指定したKEYのデータを返す
    ''' </summary>
    ''' <param name="prmNen">検索キー</param>
    ''' <param name="prmGaki">検索キー</param>
    ''' <param name="prmSubjectCd">検索キー</param>
    ''' <param name="prmKantenCd">検索キー</param>
    ''' <returns>取得できたデータ、条件を満たすデータがない場合は新しいインスタンス</returns>
    ''' <remarks></remarks>
    Function FindData(ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer) As TC_GAKUSYU_YOSU_SAVE

        Try
            _FindStructure.Nen = prmNen
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.KantenCd = prmKantenCd

            Dim result As List(Of TC_GAKUSYU_YOSU_SAVE) = LIST.FindAll(AddressOf Me.Find)
            ' A miss returns a new instance instead of Nothing, so callers can read its fields
            ' without a null check.
            If result.Count = 0 Then
                Return New TC_GAKUSYU_YOSU_SAVE
            End If

            ' Returns the first match in LIST order, that is by Nen, Gaki, KyokaSort and then
            ' KantenSort.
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
    Private Function Find(ByVal x As TC_GAKUSYU_YOSU_SAVE) As Boolean

        Try
            ' Each clause rejects a row only when its key is not -1 and differs. Example: keys 3,
            ' 1, -1, -1 accept every row with Nen 3 and Gaki 1, whatever its SubjectCd or
            ' KantenCd.
            If (x.Nen <> _FindStructure.Nen AndAlso _FindStructure.Nen <> -1) OrElse
                (x.Gaki <> _FindStructure.Gaki AndAlso _FindStructure.Gaki <> -1) OrElse
                (x.SubjectCd <> _FindStructure.SubjectCd AndAlso _FindStructure.SubjectCd <> -1) OrElse
                (x.KantenCd <> _FindStructure.KantenCd AndAlso _FindStructure.KantenCd <> -1) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
