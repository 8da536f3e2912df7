Imports ComShare.clsUtil
Imports ComShare.GL

''' <summary>
''' Holds one teacher's moral-education check points (M_DOTOKU_CHECKPOINT) for the current year and
''' grade.
''' </summary>
Public Class LIST_TC_DOTOKU_CHECKPOINT
    ''' <summary>プロパティ</summary>
    Public Property LIST As List(Of TC_DOTOKU_CHECKPOINT)

    ''' <summary>プライベート変数</summary>
    Private _DB As ComLib.DB.clsDB = Nothing

#Region "初期処理"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param> 
    ''' <param name="prmTeacherId">担当者ID</param> 
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String)

        ' Reads at construction. Year and grade come from clsGlobal.G_Nendo and clsGlobal.G_Nen,
        ' not from parameters, so both must be set first.
        Try
            ' DBオブジェクトを保持する
            _DB = prmDB

            SelectList(prmTeacherId)

        Catch ex As Exception
            ' Rethrown unchanged, so the caller sees the query or conversion error and gets no
            ' object.
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' リストデータ取得
    ''' </summary>
    ''' <param name="prmTeacherId">担当者ID</param>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String)

        Try
            ' リストを初期化する
            LIST = New List(Of TC_DOTOKU_CHECKPOINT)

            Dim DT As DataTable
            DT = SelectData(prmTeacherId)

            'TC_DOTOKU_CHECKPOINTへの転記
            Using DT
                ' Each row is copied into a new TC_DOTOKU_CHECKPOINT; the Using disposes DT once
                ' the loop ends.
                For Each DR As DataRow In DT.Rows
                    Dim DAT As New TC_DOTOKU_CHECKPOINT
                    DAT.TeacherId = DR("TeacherId").ToString
                    DAT.Nen = gfncNullDefInt(DR("Nen").ToString)
                    DAT.RenNo = gfncNullDefInt(DR("RenNo").ToString)
                    ' CPNm stays text; the numeric columns go through gfncNullDefInt.
                    DAT.CPNm = DR("CPNm").ToString
                    DAT.KeitouNo = gfncNullDefInt(DR("KeitouNo").ToString)
                    LIST.Add(DAT)
                Next
            End Using

        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' 登録済データ取得
    ''' </summary>
    ''' <param name="prmTeacherId">担当者ID</param> 
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable

        Try

            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      TeacherId ")
            SQL.AppendLine("     ,Nen ")
            SQL.AppendLine("     ,RenNo ")
            SQL.AppendLine("     ,CPNm ")
            SQL.AppendLine("     ,KeitouNo ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_DOTOKU_CHECKPOINT")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            ' The year and grade filters always apply; only the teacher filter is optional.
            SQL.AppendLine("     Nendo = @p0 ")
            SQL.AppendLine(" AND")
            SQL.AppendLine("     Nen = @p1 ")
            ' An empty teacher ID drops this filter, so all teachers for the year and grade
            ' are loaded.
            If Not String.IsNullOrEmpty(prmTeacherId) Then
                ' @p2 exists only in this branch, which matches the three-argument Fill below;
                ' with no teacher, the query has just @p0 and @p1.
                SQL.AppendLine(" AND ")
                SQL.AppendLine("     TeacherId = @p2 ")
            End If
            SQL.AppendLine(" ORDER BY ")
            ' Ordered by RenNo only, so when all teachers are loaded, rows of different teachers
            ' with the same RenNo follow no set order.
            SQL.AppendLine("      RenNo ")

            'SQL実行
            If String.IsNullOrEmpty(prmTeacherId) Then
                ' Only year and grade are passed, since the query has no @p2 here.
                Return _DB.Fill(SQL.ToString, clsGlobal.G_Nendo, clsGlobal.G_Nen)
            Else
                ' Year, grade and teacher id bind to @p0, @p1 and @p2 in turn.
                Return _DB.Fill(SQL.ToString, clsGlobal.G_Nendo, clsGlobal.G_Nen, prmTeacherId)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Function
#End Region

End Class
