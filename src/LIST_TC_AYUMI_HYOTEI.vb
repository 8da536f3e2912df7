''' <summary>
''' Holds one teacher's report-card grading thresholds (M_AYUMI_HYOTEI) for the current school year
''' and one grade. In FindList, -1 for Gaki means "any".
''' </summary>
Public Class LIST_TC_AYUMI_HYOTEI
    ''' <summary>
    ''' The query sorts it by Gaki then SubjectCd, and FindList keeps that order because FindAll
    ''' preserves list order.
    ''' </summary>
    Public Property LIST() As Generic.List(Of TC_AYUMI_HYOTEI)
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' Holds the criterion for Find, which as a Predicate receives only the item; FindList writes
    ''' it just before each search.
    ''' </summary>
    Private _FindStructure As FindStructure = Nothing

    '// 構造体===>
    Private Structure FindStructure
        Dim Gaki As Integer
    End Structure

    ''' <summary>
    ''' Reads at construction for the year in clsGlobal.G_Nendo, which must already be set; prmNen
    ''' chooses the grade.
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

    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Dim drwData As DataRow
        Dim Tmp As TC_AYUMI_HYOTEI

        Try
            ' Replaced on each load; with no matching rows the list is empty rather than Nothing.
            LIST = New List(Of TC_AYUMI_HYOTEI)
            Using dtbData As DataTable = SelectData(prmTeacherId, prmNen)
                For Each drwData In dtbData.Rows

                    Tmp = New TC_AYUMI_HYOTEI()
                    Tmp.TeacherId = drwData("TeacherId").ToString
                    Tmp.Nen = ComShare.clsUtil.gfncNullDefInt(drwData("Nen").ToString)
                    Tmp.Gaki = ComShare.clsUtil.gfncNullDefInt(drwData("Gaki").ToString)
                    Tmp.SubjectCd = ComShare.clsUtil.gfncNullDefInt(drwData("SubjectCd").ToString)
                    Tmp.AutoFlg = ComShare.clsUtil.gfncNullDefInt(drwData("AutoFlg").ToString)
                    ' The four thresholds are read as decimals, unlike the integer keys above.
                    Tmp.HyoteiA = ComShare.clsUtil.gfncNullDefDec(drwData("HyoteiA").ToString)
                    Tmp.HyoteiB = ComShare.clsUtil.gfncNullDefDec(drwData("HyoteiB").ToString)
                    Tmp.Hyotei4 = ComShare.clsUtil.gfncNullDefDec(drwData("Hyotei4").ToString)
                    Tmp.Hyotei5 = ComShare.clsUtil.gfncNullDefDec(drwData("Hyotei5").ToString)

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
    ''' Builds the query for one teacher, year and grade; SelectList disposes the returned table.
    ''' </summary>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try
            Dim ret As DataTable = Nothing
            Dim stbSQL As New System.Text.StringBuilder

            stbSQL.AppendLine(" SELECT ")
            stbSQL.AppendLine("      TeacherId")
            stbSQL.AppendLine("     ,Nen")
            stbSQL.AppendLine("     ,Gaki")
            stbSQL.AppendLine("     ,SubjectCd")
            stbSQL.AppendLine("     ,AutoFlg")
            stbSQL.AppendLine("     ,HyoteiA")
            stbSQL.AppendLine("     ,HyoteiB")
            stbSQL.AppendLine("     ,Hyotei4")
            stbSQL.AppendLine("     ,Hyotei5")
            stbSQL.AppendLine(" FROM ")
            stbSQL.AppendLine("     M_AYUMI_HYOTEI ")
            stbSQL.AppendLine(" WHERE ")
            ' Always true, so each filter below can begin with AND.
            stbSQL.AppendLine("     0 = 0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     TeacherId = @p0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     Nendo = @p1 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     Nen = @p2 ")
            stbSQL.AppendLine(" ORDER BY ")
            stbSQL.AppendLine("      Gaki ")
            stbSQL.AppendLine("     ,SubjectCd ")

            ' Values bind in order to @p0 (teacher), @p1 (year) and @p2 (grade).
            ret = _DB.Fill(stbSQL.ToString, prmTeacherId, ComShare.GL.clsGlobal.G_Nendo, prmNen)
            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Every subject for the given Gaki. A prmGaki of -1 returns all entries.
    ''' </summary>
    Public Function FindList(ByVal prmGaki As Integer) As Generic.List(Of TC_AYUMI_HYOTEI)
        ' Example: with rows of Gaki 1, 1 and 2, FindList(2) returns the one Gaki-2 row,
        ' FindList(-1) all three, and FindList(3) an empty list, never Nothing.
        Try
            '//メンバー設定
            _FindStructure.Gaki = prmGaki

            '//検索実行
            Dim lst As Generic.List(Of TC_AYUMI_HYOTEI) = _
                    LIST.FindAll(AddressOf Find)

            ' A new list holding the matching entries, so adding to or removing from it leaves
            ' LIST as it was.
            Return lst
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function Find(ByVal x As TC_AYUMI_HYOTEI) As Boolean
        Try
            ' A row is rejected only when its Gaki differs and the criterion is not the -1
            ' wildcard, so -1 accepts every row.
            If x.Gaki <> _FindStructure.Gaki AndAlso _FindStructure.Gaki <> -1 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
