''' <summary>
''' Holds one teacher's study-training comment states (M_SYOSETSU_GAKUTORE) for the current school
''' year, for one grade or, with -1, for every grade.
''' </summary>
Public Class LIST_TC_SYOSETSU_GAKUTORE
    ''' <summary>
    ''' Both constructors leave LIST non-Nothing. The loading constructor fills it from the database
    ''' at once.
    ''' </summary>
    Public Property LIST() As Generic.List(Of TC_SYOSETSU_GAKUTORE)
    Private _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    ''' Starts with an empty list and reads nothing from the database.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB)
        LIST = New Generic.List(Of TC_SYOSETSU_GAKUTORE)
        _DB = prmDB
    End Sub

    ''' <summary>
    ''' The object loads immediately. A prmNen of -1 loads every grade of the year; any other value
    ''' loads that grade only.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, _
                   ByVal prmTeacherId As String, _
                   ByVal prmNen As Integer _
                    )
        Try
            _DB = prmDB
            Call SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The list is rebuilt from scratch in the query's Nen, SubjectCd, TangenCd order. No rows
    ''' gives an empty list.
    ''' </summary>
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Dim drwData As DataRow
        Dim Tmp As TC_SYOSETSU_GAKUTORE

        Try
            LIST = New List(Of TC_SYOSETSU_GAKUTORE)
            Using dtbData As DataTable = SelectData(prmTeacherId, prmNen)
                For Each drwData In dtbData.Rows

                    Tmp = New TC_SYOSETSU_GAKUTORE()
                    Tmp.TeacherId = drwData("TeacherId").ToString
                    Tmp.Nen = ComShare.clsUtil.gfncNullDefInt(drwData("Nen").ToString)
                    Tmp.SubjectCd = ComShare.clsUtil.gfncNullDefInt(drwData("SubjectCd").ToString)
                    Tmp.TangenCd = drwData("TangenCd").ToString
                    Tmp.Gengo = ComShare.clsUtil.gfncNullDefInt(drwData("Gengo").ToString)
                    ' The first assignment also fills OriginalStatus.
                    Tmp.Status = ComShare.clsUtil.gfncNullDefInt(drwData("Status").ToString)

                    ' These two flags are set after all data fields, so whatever the earlier
                    ' assignments did, a loaded row starts unflagged.
                    Tmp.AddFlg = 0                         '//修正時に使用予定
                    Tmp.ModFlg = 0                         '//修正時に使用予定

                    LIST.Add(Tmp)

                Next drwData
            End Using

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' The year always comes from G_Nendo. The SQL text and the argument list both depend on
    ''' prmNen, and they must stay in step.
    ''' </summary>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try
            Dim ret As DataTable = Nothing
            Dim stbSQL As New System.Text.StringBuilder

            stbSQL.AppendLine(" SELECT ")
            stbSQL.AppendLine("      TeacherId")
            stbSQL.AppendLine("     ,Nen")
            stbSQL.AppendLine("     ,SubjectCd")
            stbSQL.AppendLine("     ,TangenCd")
            stbSQL.AppendLine("     ,Gengo")
            stbSQL.AppendLine("     ,Status")
            stbSQL.AppendLine(" FROM ")
            stbSQL.AppendLine("     M_SYOSETSU_GAKUTORE ")
            stbSQL.AppendLine(" WHERE ")
            stbSQL.AppendLine("     0 = 0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     TeacherId = @p0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     Nendo = @p1 ")

            ' A prmNen of -1 drops the grade filter, so the list then holds every grade of the year.
            If prmNen <> -1 Then
                stbSQL.AppendLine(" AND ")
                stbSQL.AppendLine("     Nen = @p2 ")
            End If

            ' Sorting by Nen first keeps the grades grouped when a -1 load brings in several
            ' grades.
            stbSQL.AppendLine(" ORDER BY ")
            stbSQL.AppendLine("      Nen ")
            stbSQL.AppendLine("     ,SubjectCd ")
            stbSQL.AppendLine("     ,TangenCd ")

            ' The arguments must match the placeholders. With prmNen -1 the SQL has only @p0 and
            ' @p1, so the grade is not passed.
            If prmNen <> -1 Then
                ret = _DB.Fill(stbSQL.ToString, prmTeacherId, ComShare.GL.clsGlobal.G_Nendo, prmNen)
            Else
                ret = _DB.Fill(stbSQL.ToString, prmTeacherId, ComShare.GL.clsGlobal.G_Nendo)
            End If
            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
