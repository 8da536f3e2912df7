''' <summary>
''' Holds one teacher's report-card evaluation texts per term (M_AYUMI_HYOKANEN) for the current
''' school year and one grade.
''' </summary>
Public Class LIST_TC_AYUMI_HYOKANEN
    ''' <summary>
    ''' Filled anew by SelectList on construction. The class has no lookup method, so callers read
    ''' it directly, in GSKbn, Gakisei, RenNo order.
    ''' </summary>
    Public Property LIST() As Generic.List(Of TC_AYUMI_HYOKANEN)
    Private _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    ''' Loads at once. The school year comes from ComShare.GL.clsGlobal.G_Nendo, not from a
    ''' parameter, so that global must be set before construction, or rows of another year (or none)
    ''' are read.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, _
                   ByVal prmTeacherId As String, _
                   ByVal prmNen As Integer _
                    )
        Try
            _DB = prmDB
            Call SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            ' Rethrows unchanged, so a failed read makes the constructor fail and no half-loaded
            ' object reaches the caller.
            Throw
        End Try
    End Sub

    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Dim drwData As DataRow
        Dim Tmp As TC_AYUMI_HYOKANEN

        Try
            ' A new list on every call, so rows are never appended to an earlier load; an empty
            ' result leaves it empty, not Nothing.
            LIST = New List(Of TC_AYUMI_HYOKANEN)
            ' The Using disposes the DataTable once its rows have been copied into
            ' TC_AYUMI_HYOKANEN objects.
            Using dtbData As DataTable = SelectData(prmTeacherId, prmNen)
                For Each drwData In dtbData.Rows

                    Tmp = New TC_AYUMI_HYOKANEN()
                    Tmp.TeacherId = drwData("TeacherId").ToString
                    Tmp.Nen = ComShare.clsUtil.gfncNullDefInt(drwData("Nen").ToString)
                    Tmp.GSKbn = ComShare.clsUtil.gfncNullDefInt(drwData("GSKbn").ToString)
                    Tmp.Gakisei = ComShare.clsUtil.gfncNullDefInt(drwData("Gakisei").ToString)
                    Tmp.RenNo = ComShare.clsUtil.gfncNullDefInt(drwData("RenNo").ToString)
                    ' The four evaluation texts are kept as strings, with no conversion.
                    Tmp.Hyoka1 = drwData("Hyoka1").ToString
                    Tmp.Hyoka2 = drwData("Hyoka2").ToString
                    Tmp.Hyoka3 = drwData("Hyoka3").ToString
                    Tmp.Hyoka9 = drwData("Hyoka9").ToString
                    Tmp.UseFlg = ComShare.clsUtil.gfncNullDefInt(drwData("UseFlg").ToString)

                    ' The setters above mark the row modified; loaded rows start unflagged.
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
    ''' Returns the rows of one teacher, year and grade; SelectList owns the returned table and
    ''' disposes it.
    ''' </summary>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try
            Dim ret As DataTable = Nothing
            Dim stbSQL As New System.Text.StringBuilder

            stbSQL.AppendLine(" SELECT ")
            stbSQL.AppendLine("      TeacherId")
            stbSQL.AppendLine("     ,Nen")
            stbSQL.AppendLine("     ,GSKbn")
            stbSQL.AppendLine("     ,Gakisei")
            stbSQL.AppendLine("     ,RenNo")
            stbSQL.AppendLine("     ,Hyoka1")
            stbSQL.AppendLine("     ,Hyoka2")
            stbSQL.AppendLine("     ,Hyoka3")
            stbSQL.AppendLine("     ,Hyoka9")
            stbSQL.AppendLine("     ,UseFlg")
            stbSQL.AppendLine(" FROM ")
            stbSQL.AppendLine("     M_AYUMI_HYOKANEN ")
            stbSQL.AppendLine(" WHERE ")
            ' Always true, so every real condition below can start with AND.
            stbSQL.AppendLine("     0 = 0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     TeacherId = @p0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     Nendo = @p1 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     Nen = @p2 ")
            stbSQL.AppendLine(" ORDER BY ")
            stbSQL.AppendLine("      GSKbn ")
            stbSQL.AppendLine("     ,Gakisei ")
            stbSQL.AppendLine("     ,RenNo ")

            ' Arguments are passed in placeholder order: teacher id for @p0, year for @p1, grade
            ' for @p2.
            ret = _DB.Fill(stbSQL.ToString, prmTeacherId, ComShare.GL.clsGlobal.G_Nendo, prmNen)
            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
