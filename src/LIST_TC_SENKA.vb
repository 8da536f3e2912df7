''' <summary>
''' Holds one teacher's specialist-subject assignments (M_SENKA_TANTO) for a school year, across all
''' grades. In lookups, -1 for Nen or SubjectCd means "any".
''' </summary>
Public Class LIST_TC_SENKA
    ''' <summary>
    ''' Both constructors leave LIST as a non-Nothing list. FindData and TantoSubject call FindAll
    ''' on it directly, so setting it to Nothing makes them throw.
    ''' </summary>
    Public Property LIST() As Generic.List(Of TC_SENKA)
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' These are the criteria shared between the public lookups and the Find predicate. Each lookup
    ''' writes Nen and SubjectCd here before calling FindAll, and Find reads them back, so two
    ''' lookups on one instance must not run at the same time.
    ''' </summary>
    Private _FindStructure As FindStructure = Nothing
    ''' <summary>
    ''' 0 means the global school year is used when loading.
    ''' </summary>
    Private _Nendo As Integer = 0

    '// 構造体===>
    Private Structure FindStructure
        Dim Nen As Integer
        Dim SubjectCd As Integer
    End Structure

    ''' <summary>
    ''' Starts with an empty list and reads nothing from the database.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB)
        LIST = New Generic.List(Of TC_SENKA)
        _DB = prmDB
    End Sub

    ''' <summary>
    ''' prmNendo is stored before SelectList runs because SelectData reads _Nendo to choose the
    ''' year. If the query throws, the exception is rethrown and the object is never returned.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, _
                   ByVal prmTeacherId As String, _
                   Optional ByVal prmNendo As Integer = 0 _
                    )
        Try
            _DB = prmDB
            _Nendo = prmNendo
            Call SelectList(prmTeacherId)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds LIST from scratch, so the list keeps the query's Nen, SubjectCd order. A teacher
    ''' with no rows for the year gives an empty list, not Nothing.
    ''' </summary>
    Private Sub SelectList(ByVal prmTeacherId As String)
        Dim drwData As DataRow
        Dim Tmp As TC_SENKA

        Try
            LIST = New List(Of TC_SENKA)
            ' The Using block disposes the table once its rows have been copied into TC_SENKA
            ' entries, so nothing keeps a reference to it.
            Using dtbData As DataTable = SelectData(prmTeacherId)
                For Each drwData In dtbData.Rows

                    Tmp = New TC_SENKA()
                    Tmp.TeacherId = drwData("TeacherId").ToString
                    Tmp.Nen = ComShare.clsUtil.gfncNullDefInt(drwData("Nen").ToString)
                    Tmp.SubjectCd = ComShare.clsUtil.gfncNullDefInt(drwData("SubjectCd").ToString)

                    LIST.Add(Tmp)

                Next drwData
            End Using

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Function SelectData(ByVal prmTeacherId As String) As DataTable
        Try
            Dim ret As DataTable = Nothing
            Dim stbSQL As New System.Text.StringBuilder
            Dim intNendo As Integer = _Nendo

            ' A stored year of 0 falls back to G_Nendo. For example, New(db, id) queries the
            ' global year, while New(db, id, 5) queries year 5 whatever G_Nendo holds.
            If intNendo = 0 Then
                intNendo = ComShare.GL.clsGlobal.G_Nendo
            End If

            stbSQL.AppendLine(" SELECT ")
            stbSQL.AppendLine("      TeacherId")
            stbSQL.AppendLine("     ,Nen")
            stbSQL.AppendLine("     ,SubjectCd")
            stbSQL.AppendLine(" FROM ")
            stbSQL.AppendLine("     M_SENKA_TANTO ")
            stbSQL.AppendLine(" WHERE ")
            ' 0 = 0 is always true, so every real condition after it can start with AND.
            stbSQL.AppendLine("     0 = 0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     TeacherId = @p0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     Nendo = @p1 ")
            ' Every grade is loaded; the lookups narrow by Nen.
            stbSQL.AppendLine(" ORDER BY ")
            stbSQL.AppendLine("      Nen ")
            stbSQL.AppendLine("     ,SubjectCd ")

            ' intNendo is passed rather than _Nendo, so the 0 fallback reaches the query without
            ' changing the stored value.
            ret = _DB.Fill(stbSQL.ToString, prmTeacherId, intNendo)
            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the first match in load order; -1 in either argument matches any value. For example,
    ''' FindData(-1, 5) returns the lowest-grade row with SubjectCd 5, because rows are sorted by
    ''' Nen first.
    ''' </summary>
    Public Function FindData(ByVal prmNen As Integer, ByVal prmSubjectCd As Integer) As TC_SENKA
        Try
            '//メンバー設定
            _FindStructure.Nen = prmNen
            _FindStructure.SubjectCd = prmSubjectCd

            '//検索実行
            Dim lst As Generic.List(Of TC_SENKA) = _
                    LIST.FindAll(AddressOf Find)

            ' No match yields a fresh entry with an empty TeacherId, which callers read as "not
            ' assigned".
            If lst.Count = 0 Then
                Return New TC_SENKA()
            Else
                Return lst(0)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The subjects assigned in the given grade, each once, in load order.
    ''' </summary>
    Public Function TantoSubject(ByVal prmNen As Integer) As Generic.List(Of Integer)
        ' The SubjectCd criterion is forced to -1, so every subject in the grade passes. A prmNen
        ' of -1 collects subjects across all grades.
        Try
            '//メンバー設定
            _FindStructure.Nen = prmNen
            _FindStructure.SubjectCd = -1

            Dim lst As New Generic.List(Of Integer)
            For Each itm As TC_SENKA In LIST.FindAll(AddressOf Find)
                ' Contains keeps only the first occurrence of each code. For example, rows (Nen 1,
                ' Sub 3), (2, 3), (2, 5) with prmNen -1 give {3, 5}.
                If Not lst.Contains(itm.SubjectCd) Then
                    lst.Add(itm.SubjectCd)
                End If
            Next
            Return lst
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' An entry fails only when a criterion is set, meaning not -1, and differs from the entry.
    ''' With criteria (2, -1), an entry with Nen 3 is rejected, while Nen 2 with any SubjectCd is
    ''' accepted.
    ''' </summary>
    Private Function Find(ByVal x As TC_SENKA) As Boolean
        Try
            If (x.Nen <> _FindStructure.Nen AndAlso _FindStructure.Nen <> -1) OrElse _
                (x.SubjectCd <> _FindStructure.SubjectCd AndAlso _FindStructure.SubjectCd <> -1) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
