''' <summary>
''' Holds one teacher's report-format name (M_SYOSIKI) for the current school year: at most one row.
''' </summary>
Public Class LIST_TC_SYOSIKI
    ''' <summary>
    ''' The list is non-Nothing after construction and holds at most the single row described above.
    ''' </summary>
    Public Property LIST() As Generic.List(Of TC_SYOSIKI)
    Private _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    ''' This is the only constructor, so creating the object always queries the database.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String)
        Try
            _DB = prmDB
            Call SelectList(prmTeacherId)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The list is rebuilt from scratch; a teacher with no format row for the year gives an empty
    ''' list.
    ''' </summary>
    Private Sub SelectList(ByVal prmTeacherId As String)
        Dim drwData As DataRow
        Dim Tmp As TC_SYOSIKI

        Try
            LIST = New List(Of TC_SYOSIKI)
            Using dtbData As DataTable = SelectData(prmTeacherId)
                For Each drwData In dtbData.Rows

                    Tmp = New TC_SYOSIKI()
                    Tmp.TeacherId = drwData("TeacherId").ToString
                    Tmp.SyoshikiMei = drwData("SyoshikiMei").ToString

                    ' The setter above marks the row modified; loaded rows start unflagged.
                    Tmp.AddFlg = 0
                    Tmp.ModFlg = 0

                    LIST.Add(Tmp)

                Next drwData
            End Using

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' There is no ORDER BY because at most one row is expected. The year is always G_Nendo.
    ''' </summary>
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable
        Try
            Dim ret As DataTable = Nothing
            Dim stbSQL As New System.Text.StringBuilder

            stbSQL.AppendLine(" SELECT ")
            stbSQL.AppendLine("      TeacherId")
            stbSQL.AppendLine("     ,SyoshikiMei")
            stbSQL.AppendLine(" FROM ")
            stbSQL.AppendLine("     M_SYOSIKI ")
            stbSQL.AppendLine(" WHERE ")
            stbSQL.AppendLine("     0 = 0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     TeacherId = @p0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     Nendo = @p1 ")

            ' The argument order matches @p0 and @p1: teacher id, then year.
            ret = _DB.Fill(stbSQL.ToString, prmTeacherId, ComShare.GL.clsGlobal.G_Nendo)
            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
