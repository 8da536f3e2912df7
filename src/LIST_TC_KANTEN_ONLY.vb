' Loads one teacher's rows for one Nen value into memory and then answers lookups against them
' without touching the database again. The rows are grouped from M_KANTEN, M_TANGEN and S_KANTEN.
' The constructor stores the DB object and immediately calls SelectList, which runs SelectData's
' query and turns each DataRow into a TC_KANTEN_ONLY. FindList and FindData write their criteria
' into the shared _FindStructure and then hand the Find predicate to List.FindAll, where -1 in a
' criterion switches that test off. All searches share that one field, so a search must finish
' before another search starts on the same instance.
Option Strict On
Option Explicit On
Imports System.Text
Imports ComLib
Imports ComLib.clsConst
Imports ComShare.clsCom
Imports ComShare.clsUtil

''' <summary>
''' カンテン（ディリクトリ）リストクラス
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_KANTEN_ONLY
    ''' <summary>行リスト</summary>
    Public Property LIST As List(Of TC_KANTEN_ONLY) = Nothing
    ''' <summary>DB基本クラス</summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>検索データー</summary>
    Private _FindStructure As New FindStructure

    ''' <summary>
    ''' コンストラクター
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        ' Exceptions are rethrown unchanged, so a failed query makes construction itself fail
        ' instead of leaving an object with an empty list.
        Try
            ' データベースオープン
            _DB = prmDB

            ' クエリー発行
            SelectList(prmTeacherId, prmNen)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' クエリー発行－リスト返し
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        ' LIST is replaced before filling, so after a successful call it holds exactly this
        ' query's rows, in the query's Gaki, SubjectCd, KantenCd order.
        Try
            ' クエリー発行
            LIST = New List(Of TC_KANTEN_ONLY)
            Using dt As DataTable = SelectData(prmTeacherId, prmNen)
                For Each dr As DataRow In dt.Rows
                    Dim dat As New TC_KANTEN_ONLY
                    dat.TeacherId = dr("TeacherId").ToString
                    ' Numeric columns are read through their string form and converted by
                    ' gfncNullDefInt.
                    dat.Nen = gfncNullDefInt(dr("Nen").ToString)
                    dat.Gaki = gfncNullDefInt(dr("Gaki").ToString)
                    dat.SubjectCd = gfncNullDefInt(dr("SubjectCd").ToString)
                    dat.KantenCd = gfncNullDefInt(dr("KantenCd").ToString)
                    dat.KantenNm = dr("KantenNm").ToString
                    dat.PreTangenKbn = gfncNullDefInt(dr("PreTangenKbn").ToString)
                    dat.HoryuFlg = gfncNullDefInt(dr("HoryuFlg").ToString)
                    dat.PreHoryuFlg = gfncNullDefInt(dr("PreHoryuFlg").ToString)
                    LIST.Add(dat)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' クエリー発行－データテーブル返し
    ''' </summary>
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try
            Dim ret As DataTable = Nothing

            ' クエリー発行
            Dim strSQL As New StringBuilder()
            strSQL.AppendLine(" SELECT ")
            strSQL.AppendLine("      A.TeacherId ")
            strSQL.AppendLine("     ,B.Nen ")
            strSQL.AppendLine("     ,B.Gaki ")
            strSQL.AppendLine("     ,B.SubjectCd ")
            strSQL.AppendLine("     ,A.KantenCd ")
            strSQL.AppendLine("     ,C.KantenNm ")
            ' MIN gives 1 only when every joined M_TANGEN row in the group has TangenKbn '1'. For
            ' example, rows with TangenKbn 1, 1, 2 map to 1, 1, 0, so PreTangenKbn is 0.
            strSQL.AppendLine("     ,MIN(CASE WHEN B.TangenKbn = '1' THEN 1 ELSE 0 END) AS PreTangenKbn ")
            strSQL.AppendLine("     ,MIN(B.HoryuFlg) AS HoryuFlg ")
            ' Each row maps to 1 when HoryuFlg = 1 or TangenKbn = 1, and to 0 otherwise, so the
            ' group is 1 only if every row meets one of these. Rows (HoryuFlg 0, TangenKbn 1) and
            ' (1, 2) give 1 and 1, so the result is 1. Adding a row (0, 2) drops it to 0.
            strSQL.AppendLine("     ,MIN(CASE WHEN B.HoryuFlg = 1 THEN 1  ")
            strSQL.AppendLine("               ELSE CASE WHEN B.TangenKbn = 1 THEN 1 ELSE 0 END ")
            strSQL.AppendLine("          END ")
            strSQL.AppendLine("      )               AS PreHoryuFlg ")
            strSQL.AppendLine(" FROM ")
            ' Inner joins drop any M_KANTEN row that has no M_TANGEN row with the same TeacherId,
            ' Nendo and TangenCd, or no S_KANTEN row with the same SubjectCd and KantenCd.
            strSQL.AppendLine("     M_KANTEN A ")
            strSQL.AppendLine(" INNER JOIN ")
            strSQL.AppendLine("     M_TANGEN B ")
            strSQL.AppendLine(" ON ")
            strSQL.AppendLine("     A.TeacherId = B.TeacherId ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     A.Nendo = B.Nendo ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     A.TangenCd = B.TangenCd ")
            strSQL.AppendLine(" INNER JOIN ")
            strSQL.AppendLine("     S_KANTEN C ")
            strSQL.AppendLine(" ON ")
            strSQL.AppendLine("     B.SubjectCd = C.SubjectCd ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     A.KantenCd = C.KantenCd ")
            strSQL.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets every later condition begin with AND, whether or not the
            ' Nendo condition is added.
            strSQL.AppendLine("     0 = 0 ")

            ' When 読込時に年度を無視 is True the Nendo condition is left out, so rows of every Nendo are
            ' read. G_Nendo is still passed to Fill even though @p0 no longer appears in the SQL.
            If Not _DB.読込時に年度を無視 Then
                strSQL.AppendLine(" AND ")
                strSQL.AppendLine("     A.Nendo = @p0")
            End If
            ' 教師ID
            strSQL.AppendLine(" AND ")
            ' The teacher id is converted by gfncNullCnvStr and appended into the SQL text itself,
            ' while Nendo is bound through @p0.
            strSQL.AppendLine("     A.TeacherId = " & gfncNullCnvStr(prmTeacherId))

            ' 年
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     B.Nen = " & gfncNullCnvInt(prmNen.ToString))

            ' ソート順
            strSQL.AppendLine(" GROUP BY ")
            strSQL.AppendLine("      A.TeacherId ")
            strSQL.AppendLine("     ,B.Nen ")
            strSQL.AppendLine("     ,B.Gaki ")
            strSQL.AppendLine("     ,B.SubjectCd ")
            strSQL.AppendLine("     ,A.KantenCd ")
            strSQL.AppendLine("     ,C.KantenNm ")
            ' This order becomes the order of LIST, which decides the order FindList returns and
            ' which match FindData picks first.
            strSQL.AppendLine(" ORDER BY ")
            strSQL.AppendLine("      B.Gaki ")
            strSQL.AppendLine("     ,B.SubjectCd ")
            strSQL.AppendLine("     ,A.KantenCd ")

            ' 取得データーテーブル返し
            ret = _DB.Fill(strSQL.ToString, ComShare.GL.clsGlobal.G_Nendo)

            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索（スプレット用）
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmGaki As Integer) As List(Of TC_KANTEN_ONLY)
        Try
            ' A SubjectCd of -1 disables the subject test, so this returns every row with the
            ' given Gaki.
            Return FindList(prmGaki, -1)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索（スプレット用）
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of TC_KANTEN_ONLY)
        Try
            ' The criteria must be stored before FindAll, because Find reads them from the field.
            ' KantenCd -1 means any KantenCd, and passing -1 for prmGaki as well returns every
            ' row.
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.KantenCd = -1

            Return LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer) As TC_KANTEN_ONLY
        Try
            Dim ret As TC_KANTEN_ONLY

            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.KantenCd = prmKantenCd

            ' With all three criteria set, the first match in LIST order is returned.
            Dim lst As List(Of TC_KANTEN_ONLY) = LIST.FindAll(AddressOf Find)
            ' When nothing matches, a new blank TC_KANTEN_ONLY is returned instead of Nothing, so
            ' callers never receive a null.
            If lst.Count = 0 Then
                ret = New TC_KANTEN_ONLY
            Else
                ret = lst.Item(0)
            End If

            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索述語
    ''' </summary>
    ''' <remarks></remarks>
    Private Function Find(ByVal x As TC_KANTEN_ONLY) As Boolean
        Try
            ' An entry is rejected when any criterion that is not -1 differs from it. For example,
            ' with Gaki 2 and the others -1, a row with Gaki 2 and SubjectCd 5 passes, and a row
            ' with Gaki 3 fails.
            If (x.Gaki <> _FindStructure.Gaki AndAlso _FindStructure.Gaki <> -1) _
                OrElse (x.SubjectCd <> _FindStructure.SubjectCd AndAlso _FindStructure.SubjectCd <> -1) _
                OrElse (x.KantenCd <> _FindStructure.KantenCd AndAlso _FindStructure.KantenCd <> -1) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' _FindStructure is a field, not a property, so assigning its members changes the stored value
    ''' in place and Find sees the new criteria.
    ''' </summary>
    Private Structure FindStructure
        Public Gaki As Integer
        Public SubjectCd As Integer
        Public KantenCd As Integer
    End Structure

End Class
