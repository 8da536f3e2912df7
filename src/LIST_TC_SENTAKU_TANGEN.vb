''' <summary>
''' Holds one teacher's unit selections (M_SENTAKUTANGEN) for the current school year and one grade.
''' In lookups, -1 for SubjectCd and an empty TangenCd mean "any".
''' </summary>
Public Class LIST_TC_SENTAKU_TANGEN
    ''' <summary>
    ''' Only SelectList assigns LIST, and the only constructor always calls it, so the list is
    ''' non-Nothing after construction.
    ''' </summary>
    Public Property LIST As List(Of TC_SENTAKU_TANGEN)
    Private _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    ''' Unlike the other list classes, there is no constructor that gives an empty list; creating
    ''' the object always reads the database.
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
    ''' The list is rebuilt from scratch, so its order is the query's SubjectCd, TangenCd order. No
    ''' rows gives an empty list.
    ''' </summary>
    Private Sub SelectList(prmTeacherId As String, prmNen As Integer)
        Try
            LIST = New List(Of TC_SENTAKU_TANGEN)
            Using tbl As DataTable = SelectData(prmTeacherId, prmNen)
                For Each row As DataRow In tbl.Rows
                    Dim dat As New TC_SENTAKU_TANGEN
                    dat.TeacherId = row.Item("TeacherId").ToString
                    dat.Nen = ComShare.clsUtil.gfncNullDefInt(row.Item("Nen").ToString)
                    dat.SubjectCd = ComShare.clsUtil.gfncNullDefInt(row.Item("SubjectCd").ToString)
                    dat.TangenCd = row.Item("TangenCd").ToString
                    ' The first assignment also fills OriginalSelectFlg.
                    dat.SelectFlg = ComShare.clsUtil.gfncNullDefInt(row.Item("SelectFlg").ToString)
                    ' Rows read from the database start as neither added nor modified.
                    dat.AddFlg = 0
                    dat.ModFlg = 0
                    LIST.Add(dat)
                Next
            End Using

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' The year is always G_Nendo; there is no per-instance year override here. All three filters
    ''' are required, so the list covers exactly one grade.
    ''' </summary>
    Private Function SelectData(prmTeacherId As String, prmNen As Integer) As DataTable

        Try
            Dim tbl As DataTable = Nothing
            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      TeacherId")
            SQL.AppendLine("     ,Nen")
            SQL.AppendLine("     ,SubjectCd")
            SQL.AppendLine("     ,TangenCd")
            SQL.AppendLine("     ,SelectFlg")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_SENTAKUTANGEN ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = @p0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = @p1 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = @p2 ")
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      SubjectCd ")
            SQL.AppendLine("     ,TangenCd ")

            ' The argument order matches @p0, @p1 and @p2: teacher id, year, then grade.
            tbl = _DB.Fill(SQL.ToString, prmTeacherId, ComShare.GL.clsGlobal.G_Nendo, prmNen)

            Return tbl

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' データを 1 件取り出す
    ''' </summary>
    Public Function FindData(prmSubjectCd As Integer, prmTangenCd As String) As TC_SENTAKU_TANGEN
        ' The criteria are written into the shared _FindStructure before FindAll reads them. For
        ' example, FindData(4, "") returns subject 4's unit with the lowest TangenCd, because of
        ' the load order.
        Try
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd
            Dim L_DAT As List(Of TC_SENTAKU_TANGEN) = LIST.FindAll(AddressOf Find)
            ' A miss returns a new blank entry (SelectFlg -1, so not selected), never Nothing.
            If L_DAT.Count = 0 Then
                Return New TC_SENTAKU_TANGEN
            Else
                Return L_DAT(0)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function Find(x As TC_SENTAKU_TANGEN) As Boolean
        Try
            ' A criterion of -1 for SubjectCd, or an empty or Nothing TangenCd, matches anything.
            ' VB string = also treats Nothing and "" as equal, so an entry with a Nothing code
            ' matches an empty criterion.
            If (((x.SubjectCd = _FindStructure.SubjectCd) OrElse (_FindStructure.SubjectCd = -1)) AndAlso _
                ((x.TangenCd = _FindStructure.TangenCd) OrElse String.IsNullOrEmpty(_FindStructure.TangenCd))) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' 検索用構造体
    ''' </summary>
    Private Structure FindStructure
        Dim SubjectCd As Integer
        Dim TangenCd As String
    End Structure
    ''' <summary>
    ''' This is shared between FindData and Find. TangenCd stays Nothing until the first FindData
    ''' call, which Find treats as "any".
    ''' </summary>
    Private _FindStructure As FindStructure
End Class
