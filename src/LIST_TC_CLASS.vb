''' <summary>
''' Holds the classes (M_CLASS) of one teacher for the current school year, one row per class, with
''' the teacher's name and kind taken from M_SENSEI. In lookups, -1 and an empty string mean "any".
''' </summary>
Public Class LIST_TC_CLASS
    ''' <summary>
    ''' The query orders it by grade then class, and lookups return entries in this order, so
    ''' FindData yields the first match.
    ''' </summary>
    Public Property LIST() As Generic.List(Of TC_CLASS)
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' Criteria for Find, which as a Predicate sees only the item. FindList and FindData set every
    ''' field before each FindAll, so no value carries over from an earlier search.
    ''' </summary>
    Private _FindStructure As FindStructure = Nothing

    '// 構造体===>
    Private Structure FindStructure
        Dim TeacherId As String
        Dim ClassId As String
        Dim TeacherKbn As Integer
        Dim ClassKbn As Integer
        Dim Nen As Integer
        Dim SubjectCd As Integer
    End Structure

    ''' <summary>
    ''' Starts with an empty list and reads nothing from the database.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB)
        ' Set here because SelectList is not called; without it FindList, FindData and GetGakunen
        ' would fail on a null list.
        LIST = New Generic.List(Of TC_CLASS)
        _DB = prmDB
    End Sub

    ''' <summary>
    ''' The teacher id always filters, so an empty id (the 全校 account) gives no classes.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String)
        ' Reads at once for the year in clsGlobal.G_Nendo, which must be set before this call.
        Try
            _DB = prmDB
            Call SelectList(prmTeacherId)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub SelectList(ByVal prmTeacherId As String)
        Dim drwData As DataRow
        Dim Tmp As TC_CLASS

        Try
            ' A new list per load; no classes leave it empty, not Nothing.
            LIST = New List(Of TC_CLASS)
            Using dtbData As DataTable = SelectData(prmTeacherId)
                For Each drwData In dtbData.Rows

                    Tmp = New TC_CLASS()
                    Tmp.TeacherId = drwData("TeacherId").ToString
                    Tmp.ClassId = drwData("ClassId").ToString
                    ' TeacherNm and TeacherKbn come from the joined M_SENSEI row, so every entry
                    ' of one load repeats the same teacher data.
                    Tmp.TeacherNm = drwData("TeacherNm").ToString
                    Tmp.TeacherKbn = ComShare.clsUtil.gfncNullDefInt(drwData("TeacherKbn").ToString)
                    Tmp.ClassKbn = ComShare.clsUtil.gfncNullDefInt(drwData("ClassKbn").ToString)
                    Tmp.Nen = ComShare.clsUtil.gfncNullDefInt(drwData("Nen").ToString)
                    Tmp.Kumi = drwData("Kumi").ToString
                    Tmp.ClassNo = ComShare.clsUtil.gfncNullDefInt(drwData("ClassNo").ToString)
                    Tmp.SubjectCd = ComShare.clsUtil.gfncNullDefInt(drwData("SubjectCd").ToString)
                    Tmp.OpenFlg = ComShare.clsUtil.gfncNullDefInt(drwData("OpenFlg").ToString)

                    LIST.Add(Tmp)

                Next drwData
            End Using

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Joins M_CLASS to M_SENSEI; the inner join drops any class whose teacher has no M_SENSEI row.
    ''' </summary>
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable
        Try
            Dim ret As DataTable = Nothing
            Dim stbSQL As New System.Text.StringBuilder

            stbSQL.AppendLine(" SELECT ")
            stbSQL.AppendLine("      A.TeacherId")
            stbSQL.AppendLine("     ,A.ClassId")
            stbSQL.AppendLine("     ,B.TeacherNm")
            stbSQL.AppendLine("     ,B.TeacherKbn")
            stbSQL.AppendLine("     ,A.ClassKbn")
            stbSQL.AppendLine("     ,A.Nen")
            stbSQL.AppendLine("     ,A.Kumi")
            stbSQL.AppendLine("     ,A.ClassNo")
            stbSQL.AppendLine("     ,A.SubjectCd")
            stbSQL.AppendLine("     ,A.OpenFlg")
            stbSQL.AppendLine(" FROM ")
            stbSQL.AppendLine("     M_CLASS A ")
            stbSQL.AppendLine(" INNER JOIN ")
            stbSQL.AppendLine("     M_SENSEI B ")
            stbSQL.AppendLine(" ON ")
            stbSQL.AppendLine("     A.TeacherId = B.TeacherId ")
            stbSQL.AppendLine(" WHERE ")
            ' Always true, so each filter below can start with AND.
            stbSQL.AppendLine("     0 = 0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     A.TeacherId = @p0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     A.Nendo = @p1 ")
            ' Grade and class order, the order of the class combos.
            stbSQL.AppendLine(" ORDER BY ")
            stbSQL.AppendLine("      A.Nen ")
            stbSQL.AppendLine("     ,A.Kumi ")

            ' The teacher id binds to @p0 and the year to @p1.
            ret = _DB.Fill(stbSQL.ToString, prmTeacherId, ComShare.GL.clsGlobal.G_Nendo)
            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindList(ByVal prmTeacherKbn As Integer, ByVal prmClassKbn As Integer, ByVal prmNen As Integer) As Generic.List(Of TC_CLASS)
        Try
            ' Passes -1 for the subject, which Find treats as matching any subject.
            Return FindList(prmTeacherKbn, prmClassKbn, prmNen, -1)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Example: FindList(-1, 0, 3, -1) returns every class of grade 3 with ClassKbn 0, whatever the
    ''' teacher kind and subject. The ids are cleared here so they never narrow the search.
    ''' </summary>
    Public Function FindList(ByVal prmTeacherKbn As Integer, ByVal prmClassKbn As Integer, ByVal prmNen As Integer, ByVal prmSubjectCd As Integer) As Generic.List(Of TC_CLASS)
        Try
            '//メンバー設定
            _FindStructure.TeacherId = String.Empty
            _FindStructure.ClassId = String.Empty
            _FindStructure.TeacherKbn = prmTeacherKbn
            _FindStructure.ClassKbn = prmClassKbn
            _FindStructure.Nen = prmNen
            _FindStructure.SubjectCd = prmSubjectCd

            '//検索実行
            Return LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindData(ByVal prmTeacherId As String, ByVal prmClassId As String) As TC_CLASS
        Try
            '//メンバー設定
            _FindStructure.TeacherId = prmTeacherId
            _FindStructure.ClassId = prmClassId
            ' The other criteria are set to -1 so that only the two ids narrow the match. An empty
            ' id also matches any value, so FindData("", "") returns the first class in LIST.
            _FindStructure.TeacherKbn = -1
            _FindStructure.ClassKbn = -1
            _FindStructure.Nen = -1
            _FindStructure.SubjectCd = -1

            '//検索実行
            Dim lst As Generic.List(Of TC_CLASS) = LIST.FindAll(AddressOf Find)

            ' No match yields a fresh empty entry rather than Nothing.
            If lst.Count = 0 Then
                Return New TC_CLASS()
            Else
                ' With several matches, only the first in LIST order is returned.
                Return lst(0)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function Find(ByVal x As TC_CLASS) As Boolean
        Try
            ' A row fails when any criterion is set and differs. For the integers, -1 turns a
            ' criterion off; for the ids, a null or empty string does.
            If (x.TeacherId <> _FindStructure.TeacherId AndAlso Not String.IsNullOrEmpty(_FindStructure.TeacherId)) OrElse _
                (x.ClassId <> _FindStructure.ClassId AndAlso Not String.IsNullOrEmpty(_FindStructure.ClassId)) OrElse _
                (x.TeacherKbn <> _FindStructure.TeacherKbn AndAlso _FindStructure.TeacherKbn <> -1) OrElse _
                (x.ClassKbn <> _FindStructure.ClassKbn AndAlso _FindStructure.ClassKbn <> -1) OrElse _
                (x.Nen <> _FindStructure.Nen AndAlso _FindStructure.Nen <> -1) OrElse _
                (x.SubjectCd <> _FindStructure.SubjectCd AndAlso _FindStructure.SubjectCd <> -1) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The grades the teacher has classes in, each once, in ascending order.
    ''' </summary>
    Public Function GetGakunen() As Generic.List(Of Integer)
        ' Example: classes in grades 3, 1 and 3 give [1, 3]; an empty LIST gives an empty list.
        Try
            Dim lst As New Generic.List(Of Integer)
            For Each itm As TC_CLASS In LIST
                ' Contains keeps each grade once before the sort below orders them.
                If Not lst.Contains(itm.Nen) Then
                    lst.Add(itm.Nen)
                End If
            Next
            ' Sorting makes the result ascending whatever order LIST is in, since the property can
            ' be replaced from outside.
            lst.Sort()
            Return lst
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
