''' <summary>
''' Holds one teacher's report-card spare settings (M_AYUMI_YOBI) for the current school year and one
''' grade: at most one row.
''' </summary>
Public Class LIST_TC_AYUMI_YOBI
    ''' <summary>
    ''' There is no lookup method: callers take the row, if any, straight from the list, and must
    ''' handle an empty list when the teacher has no settings.
    ''' </summary>
    Public Property LIST() As Generic.List(Of TC_AYUMI_YOBI)
    Private _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    ''' Loads immediately for the year in clsGlobal.G_Nendo, so that global must be set first;
    ''' prmNen chooses the grade.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, _
                   ByVal prmTeacherId As String, _
                   ByVal prmNen As Integer _
                    )
        Try
            _DB = prmDB
            Call SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            ' Rethrown as is; a failed query means no object is built.
            Throw
        End Try
    End Sub

    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Dim drwData As DataRow
        Dim Tmp As TC_AYUMI_YOBI

        Try
            ' A fresh list per load; no rows leave it empty, not Nothing.
            LIST = New List(Of TC_AYUMI_YOBI)
            ' The Using disposes the DataTable after its rows are copied.
            Using dtbData As DataTable = SelectData(prmTeacherId, prmNen)
                For Each drwData In dtbData.Rows

                    ' Each row becomes a new TC_AYUMI_YOBI, with fields set one by one from the
                    ' same-named columns.
                    Tmp = New TC_AYUMI_YOBI()
                    Tmp.TeacherId = drwData("TeacherId").ToString
                    Tmp.Nen = ComShare.clsUtil.gfncNullDefInt(drwData("Nen").ToString)
                    ' The ten flags and YobiLong are read as integers; KigoZ, KigoX and KigoC
                    ' below stay as text.
                    Tmp.Yobi1Flg = ComShare.clsUtil.gfncNullDefInt(drwData("Yobi1Flg").ToString)
                    Tmp.Yobi2Flg = ComShare.clsUtil.gfncNullDefInt(drwData("Yobi2Flg").ToString)
                    Tmp.Yobi3Flg = ComShare.clsUtil.gfncNullDefInt(drwData("Yobi3Flg").ToString)
                    Tmp.Yobi4Flg = ComShare.clsUtil.gfncNullDefInt(drwData("Yobi4Flg").ToString)
                    Tmp.Yobi5Flg = ComShare.clsUtil.gfncNullDefInt(drwData("Yobi5Flg").ToString)
                    Tmp.Yobi6Flg = ComShare.clsUtil.gfncNullDefInt(drwData("Yobi6Flg").ToString)
                    Tmp.Yobi7Flg = ComShare.clsUtil.gfncNullDefInt(drwData("Yobi7Flg").ToString)
                    Tmp.Yobi8Flg = ComShare.clsUtil.gfncNullDefInt(drwData("Yobi8Flg").ToString)
                    Tmp.Yobi9Flg = ComShare.clsUtil.gfncNullDefInt(drwData("Yobi9Flg").ToString)
                    Tmp.Yobi10Flg = ComShare.clsUtil.gfncNullDefInt(drwData("Yobi10Flg").ToString)
                    Tmp.YobiLong = ComShare.clsUtil.gfncNullDefInt(drwData("YobiLong").ToString)
                    Tmp.KigoZ = drwData("KigoZ").ToString
                    Tmp.KigoX = drwData("KigoX").ToString
                    Tmp.KigoC = drwData("KigoC").ToString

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
    ''' The query has no ORDER BY, so if several rows match, their order in LIST depends on the
    ''' database.
    ''' </summary>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try
            Dim ret As DataTable = Nothing
            Dim stbSQL As New System.Text.StringBuilder

            stbSQL.AppendLine(" SELECT ")
            stbSQL.AppendLine("      TeacherId")
            stbSQL.AppendLine("     ,Nen")
            stbSQL.AppendLine("     ,Yobi1Flg")
            stbSQL.AppendLine("     ,Yobi2Flg")
            stbSQL.AppendLine("     ,Yobi3Flg")
            stbSQL.AppendLine("     ,Yobi4Flg")
            stbSQL.AppendLine("     ,Yobi5Flg")
            stbSQL.AppendLine("     ,Yobi6Flg")
            stbSQL.AppendLine("     ,Yobi7Flg")
            stbSQL.AppendLine("     ,Yobi8Flg")
            stbSQL.AppendLine("     ,Yobi9Flg")
            stbSQL.AppendLine("     ,Yobi10Flg")
            stbSQL.AppendLine("     ,YobiLong")
            stbSQL.AppendLine("     ,KigoZ")
            stbSQL.AppendLine("     ,KigoX")
            stbSQL.AppendLine("     ,KigoC")
            stbSQL.AppendLine(" FROM ")
            stbSQL.AppendLine("     M_AYUMI_YOBI ")
            stbSQL.AppendLine(" WHERE ")
            ' Always true, letting every filter start with AND.
            stbSQL.AppendLine("     0 = 0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     TeacherId = @p0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     Nendo = @p1 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     Nen = @p2 ")

            ' The arguments fill @p0, @p1 and @p2 in turn: teacher id, year, grade.
            ret = _DB.Fill(stbSQL.ToString, prmTeacherId, ComShare.GL.clsGlobal.G_Nendo, prmNen)
            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
