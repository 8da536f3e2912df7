' Loads rows of M_GAKUSYU_YOSU_SAVE, or of the S_ default tables, into a flat public list of
' TC_GAKUSYU_YOSU_SAVE entries. Callers query and edit that list, and Save writes it back under
' one SyoshikiMei. Lookups share one filter, _FindStructure, which each Find* method fills just
' before List.FindAll calls the Find predicate. LoadData and LoadDefault keep the list ordered by
' Nen, Gaki, KyokaSort and KantenSort, and record in POSITON_MAP the first and last index of each
' Nen/Gaki block; FindListEx uses that to skip the scan, and Sort needs it to find its range.
' SelectList and SelectListEx fill the list without touching that map.
Imports System.Text

Public Class LIST_TC_GAKUSYU_YOSU_SAVE
    ''' <summary>
    ''' Inclusive index range in LIST for one Nen/Gaki block. -1 marks an unset end; both ends are
    ''' set before an instance is added to POSITON_MAP.
    ''' </summary>
    Public Class POSITION
        Public Property StartIndex As Integer = -1
        Public Property EndIndex As Integer = -1
    End Class

    ''' <summary>
    ''' Public and replaceable: SelectList and SelectListEx assign a new list, while LoadData and
    ''' LoadDefault clear or edit this one in place. Any outside edit that reorders or resizes it
    ''' leaves POSITON_MAP ranges pointing at the wrong entries.
    ''' </summary>
    Public Property LIST As List(Of TC_GAKUSYU_YOSU_SAVE) = Nothing

    ''' <summary>
    ''' Only the teacher constructor sets this and only SelectData reads it; the other loaders take
    ''' their connection as a parameter.
    ''' </summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' Filter read by Find. It starts with all fields zero; every caller sets all four fields right
    ''' before each FindAll, and -1 in a field turns that comparison off.
    ''' </summary>
    Private _FindStructure As FindStructure = Nothing
    ''' <summary>
    ''' Key is Nen.ToString() followed by Gaki.ToString(), so Nen 2 with Gaki 3 gives "23"; the
    ''' value is a POSITION. Only LoadData and LoadDefault fill it, and its ranges hold only while
    ''' LIST keeps the order and length they were built for.
    ''' </summary>
    Private POSITON_MAP As Hashtable = New Hashtable

    Private Structure FindStructure
        Dim Nen As Integer
        Dim Gaki As Integer
        Dim SubjectCd As Integer
        Dim KantenCd As Integer
    End Structure


    ''' <summary>
    ''' Empty list and no connection; fill it with LoadData, LoadDefault or SelectListEx, which each
    ''' take their own connection.
    ''' </summary>
    Public Sub New()
        LIST = New List(Of TC_GAKUSYU_YOSU_SAVE)
    End Sub

    ''' <summary>
    ''' Keeps the connection for SelectData and loads the teacher's entries for one Nen. POSITON_MAP
    ''' stays empty, so FindListEx scans, and Sort cannot run until LoadData or LoadDefault has
    ''' built a range.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            _DB = prmDB
            SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            ' A new list replaces the old one, and POSITON_MAP is not touched.
            LIST = New List(Of TC_GAKUSYU_YOSU_SAVE)

            Using dt As DataTable = SelectData(prmTeacherId, prmNen)

                For Each dr As DataRow In dt.Rows

                    Dim Entity As New TC_GAKUSYU_YOSU_SAVE

                    Entity.TeacherId = dr("TeacherId").ToString()
                    Entity.SyoshikiMei = dr("SyoshikiMei").ToString()
                    Entity.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString())
                    Entity.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString())
                    Entity.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
                    ' The KantenCd column goes to PKantenCd and RyoikiCd goes to CKantenCd; Save
                    ' writes them back to those same columns.
                    Entity.PKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("KantenCd").ToString())
                    Entity.CKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("RyoikiCd").ToString())
                    ' Through the SQL aliases, SubjectNm carries C.Yobi1 and SubjectNmRenkei
                    ' carries C.SubjectNm.
                    Entity.SubjectNm = dr("SubjectNm").ToString()
                    Entity.SubjectNmRenkei = dr("SubjectNmRenkei").ToString()
                    Entity.KantenNm = dr("KantenNm").ToString()
                    Entity.Komoku = dr("Komoku").ToString()
                    Entity.FontSize = ComShare.clsUtil.gfncNullDefInt(dr("FontSize").ToString())
                    Entity.KantenFlg = ComShare.clsUtil.gfncNullDefInt(dr("KantenFlg").ToString())
                    Entity.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString())
                    Entity.KyokaSort = ComShare.clsUtil.gfncNullDefInt(dr("KyokaSort").ToString())
                    Entity.HyouteiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyouteiFlg").ToString())
                    Entity.KantenSort = ComShare.clsUtil.gfncNullDefInt(dr("KantenSort").ToString())

                    Me.LIST.Add(Entity)
                Next
            End Using
        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try

            Dim dt As DataTable = Nothing

            Dim SQL As New StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      A.TeacherId ")
            SQL.AppendLine("     ,A.SyoshikiMei ")
            SQL.AppendLine("     ,B.Nen ")
            SQL.AppendLine("     ,B.Gaki ")
            SQL.AppendLine("     ,B.SubjectCd ")
            SQL.AppendLine("     ,B.KantenCd ")
            SQL.AppendLine("     ,B.RyoikiCd ")
            SQL.AppendLine("     ,C.Yobi1 AS SubjectNm ")
            SQL.AppendLine("     ,C.SubjectNm AS SubjectNmRenkei ")
            SQL.AppendLine("     ,B.KantenNm ")
            SQL.AppendLine("     ,B.Komoku ")
            SQL.AppendLine("     ,B.FontSize")
            SQL.AppendLine("     ,B.KantenFlg ")
            SQL.AppendLine("     ,B.HyojiFlg ")
            SQL.AppendLine("     ,B.KyokaSort ")
            SQL.AppendLine("     ,B.HyouteiFlg ")
            SQL.AppendLine("     ,B.KantenSort ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_SYOSIKI A ")
            SQL.AppendLine(" INNER JOIN ")
            SQL.AppendLine("     M_GAKUSYU_YOSU_SAVE B ")
            SQL.AppendLine(" ON ")
            SQL.AppendLine("     A.SyoshikiMei = B.SyoshikiMei ")
            SQL.AppendLine(" INNER JOIN ")
            SQL.AppendLine("     M_GAKUSYU_YOSU_SUBJECT_SAVE C ")
            SQL.AppendLine(" ON ")
            SQL.AppendLine("     A.SyoshikiMei = C.SyoshikiMei ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.Nen = C.Nen ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.Gaki = C.Gaki ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.SubjectCd = C.SubjectCd ")
            SQL.AppendLine(" WHERE ")
            ' Always true, so each following condition can begin with AND.
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            ' Teacher and Nen come from the caller, but the school year comes from the global
            ' G_Nendo, so the result depends on that global at call time.
            SQL.AppendLine("     A.TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     A.Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            ' This order groups each Nen/Gaki together, but SelectList still records no ranges for
            ' those groups.
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      A.TeacherId ")
            SQL.AppendLine("     ,A.SyoshikiMei ")
            SQL.AppendLine("     ,B.Nen ")
            SQL.AppendLine("     ,B.Gaki ")
            SQL.AppendLine("     ,B.KyokaSort ")
            SQL.AppendLine("     ,B.KantenSort ")

            dt = _DB.Fill(SQL.ToString())

            Return dt

        Catch ex As Exception
            Throw

        End Try
    End Function



    ''' <summary>
    ''' Entries of one Gaki across every Nen and subject, found by a full scan.
    ''' </summary>
    Public Function FindList(prmGaki As Integer) As List(Of TC_GAKUSYU_YOSU_SAVE)
        Try

            Return FindList(prmGaki, -1)

        Catch ex As Exception
            Throw

        End Try
    End Function

    Public Function FindList(prmGaki As Integer, prmSubjectCd As Integer) As List(Of TC_GAKUSYU_YOSU_SAVE)
        Try
            ' Nen -1 leaves the year open, so LIST is always scanned whole here; -1 as
            ' prmSubjectCd matches every subject.
            _FindStructure.Nen = -1
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.KantenCd = -1

            Return LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindListEx(prmNen As Integer, prmGaki As Integer) As List(Of TC_GAKUSYU_YOSU_SAVE)
        Try
            ' Same key form as POSITON_MAP: Nen 1 with Gaki 2 gives "12".
            Dim key As String = prmNen.ToString() & prmGaki.ToString()

            ' Fast path: this Nen/Gaki's entries sit at StartIndex..EndIndex inclusive, so they
            ' are copied out in LIST order with no field checks. A range of 3..5 returns LIST(3),
            ' LIST(4) and LIST(5).
            If POSITON_MAP.ContainsKey(key) Then
                Dim Pos As POSITION = POSITON_MAP(key)

                ' ret is a new list, so adding to or removing from it leaves LIST unchanged.
                Dim ret As New List(Of TC_GAKUSYU_YOSU_SAVE)

                For intRow As Integer = Pos.StartIndex To Pos.EndIndex
                    Dim Entity As TC_GAKUSYU_YOSU_SAVE = LIST(intRow)
                    ret.Add(Entity)

                Next

                Return ret
            Else
                ' No range was recorded, as after SelectList or SelectListEx, so this falls back
                ' to scanning with the shared filter.
                _FindStructure.Nen = prmNen
                _FindStructure.Gaki = prmGaki
                _FindStructure.SubjectCd = -1
                _FindStructure.KantenCd = -1

                Return LIST.FindAll(AddressOf Find)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindListEx(prmNen As Integer, prmGaki As Integer, prmSubjectCd As Integer) As List(Of TC_GAKUSYU_YOSU_SAVE)
        Try
            Dim key As String = prmNen.ToString() & prmGaki.ToString()

            If POSITON_MAP.ContainsKey(key) Then
                Dim Pos As POSITION = POSITON_MAP(key)

                Dim ret As New List(Of TC_GAKUSYU_YOSU_SAVE)

                For intRow As Integer = Pos.StartIndex To Pos.EndIndex
                    Dim Entity As TC_GAKUSYU_YOSU_SAVE = LIST(intRow)

                    ' Inside the block only SubjectCd is left to check; Nen and Gaki follow from
                    ' the range.
                    If Entity.SubjectCd = prmSubjectCd Then
                        ret.Add(Entity)
                    End If
                Next

                Return ret
            Else
                _FindStructure.Nen = prmNen
                _FindStructure.Gaki = prmGaki
                _FindStructure.SubjectCd = prmSubjectCd
                _FindStructure.KantenCd = -1

                Return LIST.FindAll(AddressOf Find)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Finds one Gaki/subject/Kanten entry in any year. With several matches the first in LIST
    ''' order wins, and with none a fresh TC_GAKUSYU_YOSU_SAVE comes back instead of Nothing.
    ''' </summary>
    Public Function FindData(prmGaki As Integer, prmSubjectCd As Integer, prmKantenCd As Integer) As TC_GAKUSYU_YOSU_SAVE
        Try
            _FindStructure.Nen = -1
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.KantenCd = prmKantenCd

            Dim col As List(Of TC_GAKUSYU_YOSU_SAVE) = LIST.FindAll(AddressOf Find)

            Dim Entity As TC_GAKUSYU_YOSU_SAVE = Nothing

            If col.Count = 0 Then
                Entity = New TC_GAKUSYU_YOSU_SAVE
            Else
                Entity = col(0)
            End If

            Return Entity

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same as the three-argument FindData but limited to one Nen. It always scans, even when
    ''' POSITON_MAP holds a range for that Nen/Gaki.
    ''' </summary>
    Public Function FindData(prmNen As Integer, prmGaki As Integer, prmSubjectCd As Integer, prmKantenCd As Integer) As TC_GAKUSYU_YOSU_SAVE
        Try
            _FindStructure.Nen = prmNen
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.KantenCd = prmKantenCd

            Dim col As List(Of TC_GAKUSYU_YOSU_SAVE) = LIST.FindAll(AddressOf Find)

            Dim Entity As TC_GAKUSYU_YOSU_SAVE = Nothing

            If col.Count = 0 Then
                Entity = New TC_GAKUSYU_YOSU_SAVE
            Else
                Entity = col(0)
            End If

            Return Entity

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Predicate for List.FindAll that reads its criteria from _FindStructure, not from arguments.
    ''' It works on any list, and LoadDefault applies it to allList, but it depends on the caller
    ''' having set all four fields just before.
    ''' </summary>
    Private Function Find(x As TC_GAKUSYU_YOSU_SAVE) As Boolean
        Try
            ' AndAlso binds tighter than OrElse, so each clause reads "field differs and filter is
            ' set", and any true clause rejects x. With filter Nen -1, Gaki 2, SubjectCd 5,
            ' KantenCd -1, an entry with Nen 3, Gaki 2, SubjectCd 5 passes, and one with Gaki 1
            ' fails.
            If x.Nen <> _FindStructure.Nen AndAlso _FindStructure.Nen <> -1 OrElse x.Gaki <> _FindStructure.Gaki AndAlso _FindStructure.Gaki <> -1 OrElse x.SubjectCd <> _FindStructure.SubjectCd AndAlso _FindStructure.SubjectCd <> -1 OrElse x.KantenCd <> _FindStructure.KantenCd AndAlso _FindStructure.KantenCd <> -1 Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Removes the stored rows of one SyoshikiMei from both the item table and the subject table,
    ''' working only on the database and not on any LIST. Save clears only the first of these
    ''' tables.
    ''' </summary>
    Public Shared Sub DeleteData(prmDB As ComLib.DB.clsDB, SyoshikiMei As String)
        Try
            Dim SQL As New StringBuilder

            SQL.AppendLine(" DELETE FROM M_GAKUSYU_YOSU_SAVE ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     SyoshikiMei = " + ComShare.clsUtil.gfncNullCnvStr(SyoshikiMei))

            prmDB.ExecuteServer(SQL.ToString())

            SQL = New StringBuilder

            SQL.AppendLine(" DELETE FROM M_GAKUSYU_YOSU_SUBJECT_SAVE ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     SyoshikiMei = " + ComShare.clsUtil.gfncNullCnvStr(SyoshikiMei))

            prmDB.ExecuteServer(SQL.ToString())
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Replaces entries with rows from the default tables: all of LIST when prmNen and prmGaki are
    ''' both -1, otherwise only the matching Nen and/or Gaki. With blnKeep, the replaced entries'
    ''' HyouteiFlg and KakuteiFlg carry over to new entries with the same Nen, Gaki, SubjectCd and
    ''' KantenCd.
    ''' </summary>
    Public Sub LoadDefault(ByVal DB As ComLib.DB.clsDB, Optional prmNen As Integer = -1, Optional prmGaki As Integer = -1, Optional blnKeep As Boolean = False, Optional prmSyosikiNm As String = "")
        Dim allList As List(Of TC_GAKUSYU_YOSU_SAVE) = Nothing
        Dim blnAllData As Boolean = (prmNen = -1 AndAlso prmGaki = -1)

        If blnAllData Then
            ' Copy taken before Clear, so blnKeep can still look up the old values.
            allList = New List(Of TC_GAKUSYU_YOSU_SAVE)(LIST)
            LIST.Clear()
        Else
            ' FindListEx returns a separate list, so the old entries stay reachable after the
            ' removal from LIST that follows.
            allList = Me.FindListEx(prmNen, prmGaki)
            ' Resolves to the private Integer overload, so only in-memory entries and their
            ' POSITON_MAP keys are removed; the database is untouched.
            Me.DeleteData(prmNen, prmGaki)
        End If


        Try

            Dim SQL As New StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      A.Nen ")
            SQL.AppendLine("     ,A.Gaki ")
            SQL.AppendLine("     ,A.SubjectCd ")
            SQL.AppendLine("     ,A.KantenCd ")
            SQL.AppendLine("     ,A.RyoikiCd ")
            SQL.AppendLine("     ,B.Yobi1 AS SubjectNm ")
            SQL.AppendLine("     ,B.SubjectNm AS SubjectNmRenkei ")
            SQL.AppendLine("     ,A.KantenNm ")
            SQL.AppendLine("     ,A.Komoku ")
            SQL.AppendLine("     ,A.KantenFlg ")
            SQL.AppendLine("     ,A.HyojiFlg ")
            SQL.AppendLine("     ,A.KyokaSort ")
            SQL.AppendLine("     ,A.HyouteiFlg ")
            SQL.AppendLine("     ,A.KantenSort ")

            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     S_GAKUSYU_YOSU_DEFAULT A")
            SQL.AppendLine(" INNER JOIN ")
            SQL.AppendLine("     S_GAKUSYU_YOSU_SUBJECT_DEFAULT B ")
            SQL.AppendLine(" ON ")
            SQL.AppendLine("     A.Nen = B.Nen ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     A.Gaki = B.Gaki ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     A.SubjectCd = B.SubjectCd ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")

            ' -1 means no filter on that column, matching the blnAllData test above.
            If prmNen <> -1 Then
                SQL.AppendLine(" AND")
                SQL.AppendLine("     A.Nen = " + prmNen.ToString())
            End If

            If prmGaki <> -1 Then
                SQL.AppendLine(" AND")
                SQL.AppendLine("     A.Gaki = " + prmGaki.ToString())
            End If

            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      A.Nen ")
            SQL.AppendLine("     ,A.Gaki ")
            SQL.AppendLine("     ,A.KyokaSort ")
            SQL.AppendLine("     ,A.KantenSort ")

            Using dt As DataTable = DB.Fill(SQL.ToString())

                For Each dr As DataRow In dt.Rows

                    Dim Entity As New TC_GAKUSYU_YOSU_SAVE

                    ' Default rows carry no owner, so both TeacherId and SyoshikiMei take
                    ' prmSyosikiNm.
                    Entity.TeacherId = prmSyosikiNm
                    Entity.SyoshikiMei = prmSyosikiNm
                    Entity.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString())
                    Entity.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString())
                    Entity.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
                    Entity.PKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("KantenCd").ToString())
                    Entity.CKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("RyoikiCd").ToString())
                    Entity.SubjectNm = dr("SubjectNm").ToString()
                    Entity.SubjectNmRenkei = dr("SubjectNmRenkei").ToString()
                    Entity.KantenNm = dr("KantenNm").ToString()
                    ' KantenNmStd keeps the default name, the value LoadData reads as B.KantenNm
                    ' when it joins the default table.
                    Entity.KantenNmStd = Entity.KantenNm
                    Entity.Komoku = dr("Komoku").ToString()
                    ' The default query selects no FontSize, so every defaulted entry gets 8.
                    Entity.FontSize = 8
                    Entity.KantenFlg = ComShare.clsUtil.gfncNullDefInt(dr("KantenFlg").ToString())
                    Entity.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString())
                    Entity.KyokaSort = ComShare.clsUtil.gfncNullDefInt(dr("KyokaSort").ToString())

                    If blnKeep = True Then
                        ' All four filter fields come from the new entry, so an old entry must
                        ' match on Nen, Gaki, SubjectCd and KantenCd. The search covers only
                        ' allList, the entries this call removed.
                        _FindStructure.Nen = Entity.Nen
                        _FindStructure.Gaki = Entity.Gaki
                        _FindStructure.SubjectCd = Entity.SubjectCd
                        _FindStructure.KantenCd = Entity.KantenCd

                        Dim col As List(Of TC_GAKUSYU_YOSU_SAVE) = allList.FindAll(AddressOf Find)

                        ' No earlier entry: both HyouteiFlg and OriginalHyoteiFlg take the default
                        ' row's value, and KakuteiFlg keeps what a new TC_GAKUSYU_YOSU_SAVE starts
                        ' with.
                        If col.Count = 0 Then
                            Entity.HyouteiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyouteiFlg").ToString())

                            Entity.OriginalHyoteiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyouteiFlg").ToString())

                        Else
                            ' The first earlier match supplies the flag used as both current and
                            ' original value, and its KakuteiFlg carries over.
                            Entity.HyouteiFlg = col(0).HyouteiFlg
                            Entity.OriginalHyoteiFlg = col(0).HyouteiFlg

                            Entity.KakuteiFlg = col(0).KakuteiFlg
                        End If
                    Else
                        Entity.HyouteiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyouteiFlg").ToString())

                        Entity.OriginalHyoteiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyouteiFlg").ToString())
                    End If

                    Entity.KantenSort = ComShare.clsUtil.gfncNullDefInt(dr("KantenSort").ToString())


                    ' In the partial case new entries are appended after the untouched ones, so
                    ' LIST is out of order until the sort below.
                    LIST.Add(Entity)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try

        ' The map is rebuilt from scratch because the removals and appends shifted indices. If the
        ' query above threw, the rethrow skips this, and the map is left as DeleteData or the
        ' earlier load left it.
        POSITON_MAP.Clear()
        ' Exchange sort with O(n²) comparisons: each position ends up with the smallest remaining
        ' entry by Nen, then Gaki, then KyokaSort, then KantenSort, all ascending. For example,
        ' (Nen 1, Gaki 2) ahead of (Nen 1, Gaki 1) gets swapped because 2 > 1.
        For intRow As Integer = 0 To LIST.Count - 1
            For intRow2 As Integer = intRow + 1 To LIST.Count - 1
                Dim ent As TC_GAKUSYU_YOSU_SAVE = LIST(intRow)
                Dim ent2 As TC_GAKUSYU_YOSU_SAVE = LIST(intRow2)

                Dim blnChange As Boolean = False


                If ent.Nen > ent2.Nen Then
                    blnChange = True
                ElseIf ent.Nen = ent2.Nen Then
                    If ent.Gaki > ent2.Gaki Then
                        blnChange = True
                    ElseIf ent.Gaki = ent2.Gaki Then
                        If ent.KyokaSort > ent2.KyokaSort Then
                            blnChange = True
                        ElseIf ent.KyokaSort = ent2.KyokaSort Then
                            If ent.KantenSort > ent2.KantenSort Then
                                blnChange = True
                            End If
                        End If
                    End If
                End If

                If blnChange = True Then
                    LIST(intRow) = ent2
                    LIST(intRow2) = ent
                End If

            Next
        Next

        ' The list is now grouped by Nen and then Gaki, so each key's entries are contiguous and
        ' one pass is enough. For keys "11", "11", "12" in order, the map gets "11" at 0..1 and
        ' "12" at 2..2.
        For intRow As Integer = 0 To LIST.Count - 1
            Dim Entity As TC_GAKUSYU_YOSU_SAVE = LIST(intRow)
            Dim key As String = Entity.Nen.ToString() & Entity.Gaki.ToString()

            If POSITON_MAP.ContainsKey(key) = False Then
                Dim Pos As POSITION = New POSITION
                Pos.StartIndex = intRow
                Pos.EndIndex = intRow
                POSITON_MAP.Add(key, Pos)
            Else
                Dim Pos As POSITION = POSITON_MAP(key)

                Pos.EndIndex = intRow
            End If
        Next

    End Sub

    ''' <summary>
    ''' Removes from LIST the entries that match prmNen and prmGaki, with -1 matching any value, and
    ''' drops their POSITON_MAP keys. Other ranges keep their old indices, so LoadDefault rebuilds
    ''' the whole map after calling this.
    ''' </summary>
    Private Sub DeleteData(prmNen As Integer, prmGaki As Integer)
        ' Walks backwards so RemoveAt never shifts an index that has not yet been visited.
        For intRow As Integer = LIST.Count - 1 To 0 Step -1
            ' The Then branch is empty: the test picks the entries to keep, and Else removes the
            ' rest.
            If (LIST(intRow).Nen <> prmNen AndAlso prmNen <> -1) OrElse (LIST(intRow).Gaki <> prmGaki AndAlso prmGaki <> -1) Then
            Else
                LIST.RemoveAt(intRow)
            End If
        Next

        ' With Gaki open, the keys for Gaki 1 to 3 of that year are dropped, so Nen 2 removes
        ' "21", "22" and "23"; Hashtable.Remove ignores a missing key.
        If prmGaki = -1 Then
            For intGaki As Integer = 1 To 3
                Dim key As String = prmNen.ToString() & intGaki.ToString()
                POSITON_MAP.Remove(key)
            Next
        Else
            Dim key As String = prmNen.ToString() & prmGaki.ToString()
            POSITON_MAP.Remove(key)
        End If
    End Sub

    ''' <summary>
    ''' Replaces LIST with the stored rows of one SyoshikiMei and builds POSITON_MAP while reading.
    ''' With prmJoinDefault, KantenNmStd comes from the default table, and because that join is an
    ''' inner join, stored rows with no default row on all five keys are left out.
    ''' </summary>
    Public Sub LoadData(ByVal DB As ComLib.DB.clsDB, strSyoshikiMei As String, prmJoinDefault As Boolean)
        LIST.Clear()
        POSITON_MAP.Clear()

        Try
            Dim SQL As New StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      A.Nen ")
            SQL.AppendLine("     ,A.Gaki ")
            SQL.AppendLine("     ,A.SubjectCd ")
            SQL.AppendLine("     ,A.KantenCd ")
            SQL.AppendLine("     ,A.RyoikiCd ")
            SQL.AppendLine("     ,A.KantenNm ")
            SQL.AppendLine("     ,A.Komoku ")

            ' Tables without a FontSize column still load, with FontSize 0.
            If DB.IsExistColumn("M_GAKUSYU_YOSU_SAVE", "FontSize") Then
                SQL.AppendLine("     ,A.FontSize")
            Else
                SQL.AppendLine("     ,0 AS FontSize")
            End If

            SQL.AppendLine("     ,A.KantenFlg ")
            SQL.AppendLine("     ,A.HyojiFlg ")
            SQL.AppendLine("     ,A.KyokaSort ")
            SQL.AppendLine("     ,A.HyouteiFlg ")
            SQL.AppendLine("     ,A.KantenSort ")
            If prmJoinDefault = True Then

                SQL.AppendLine("     ,B.KantenNm AS KantenNmStd ")
            Else
                SQL.AppendLine("     ,'' AS KantenNmStd ")
            End If

            SQL.AppendLine(" FROM ")

            SQL.AppendLine("     M_GAKUSYU_YOSU_SAVE A")

            If prmJoinDefault = True Then
                SQL.AppendLine(" INNER JOIN")
                SQL.AppendLine("     S_GAKUSYU_YOSU_DEFAULT B")
                SQL.AppendLine(" ON")
                SQL.AppendLine("     A.Nen = B.Nen")
                SQL.AppendLine(" AND")
                SQL.AppendLine("     A.Gaki = B.Gaki")
                SQL.AppendLine(" AND")
                SQL.AppendLine("     A.SubjectCd = B.SubjectCd")
                SQL.AppendLine(" AND")
                SQL.AppendLine("     A.KantenCd = B.KantenCd")
                SQL.AppendLine(" AND")
                SQL.AppendLine("     A.RyoikiCd = B.RyoikiCd")
            End If

            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")

            SQL.AppendLine(" AND")
            ' Single quotes are doubled so the name stays one SQL string literal.
            SQL.AppendLine("     A.SyoshikiMei = '" + Replace(strSyoshikiMei, "'", "''") + "'")
            ' The map code below relies on this order: rows of one Nen/Gaki arrive together.
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      A.Nen ")
            SQL.AppendLine("     ,A.Gaki ")
            SQL.AppendLine("     ,A.KyokaSort ")
            SQL.AppendLine("     ,A.KantenSort ")

            Using dt As DataTable = DB.Fill(SQL.ToString())

                For Each dr As DataRow In dt.Rows

                    Dim Entity As New TC_GAKUSYU_YOSU_SAVE

                    ' No subject table is joined, so SubjectNm, SubjectNmRenkei, TeacherId and
                    ' SyoshikiMei keep the values a new entity starts with.
                    Entity.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString())
                    Entity.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString())
                    Entity.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
                    Entity.PKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("KantenCd").ToString())
                    Entity.CKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("RyoikiCd").ToString())
                    Entity.KantenNm = dr("KantenNm").ToString()
                    Entity.KantenNmStd = dr("KantenNmStd").ToString()
                    Entity.Komoku = dr("Komoku").ToString()
                    Entity.FontSize = ComShare.clsUtil.gfncNullDefInt(dr("FontSize").ToString())
                    Entity.KantenFlg = ComShare.clsUtil.gfncNullDefInt(dr("KantenFlg").ToString())
                    Entity.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString())
                    Entity.KyokaSort = ComShare.clsUtil.gfncNullDefInt(dr("KyokaSort").ToString())
                    Entity.HyouteiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyouteiFlg").ToString())
                    Entity.KantenSort = ComShare.clsUtil.gfncNullDefInt(dr("KantenSort").ToString())

                    Dim key As String = Entity.Nen.ToString() & Entity.Gaki.ToString()

                    ' LIST.Count before Add is the index this entity will take. The first row of a
                    ' key sets both ends, and later rows only move EndIndex.
                    If POSITON_MAP.ContainsKey(key) = False Then
                        Dim Pos As POSITION = New POSITION
                        Pos.StartIndex = LIST.Count
                        Pos.EndIndex = LIST.Count
                        POSITON_MAP.Add(key, Pos)
                    Else
                        Dim Pos As POSITION = POSITON_MAP(key)

                        Pos.EndIndex = LIST.Count
                    End If

                    LIST.Add(Entity)

                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads the stored entries of one SyoshikiMei and Nen, with subject names, into a new LIST.
    ''' POSITON_MAP is left as it was, so ranges from an earlier LoadData or LoadDefault remain and
    ''' FindListEx would read them against this list.
    ''' </summary>
    Public Sub SelectListEx(ByVal prmDB As ComLib.DB.clsDB, prmSyosikiNm As String, prmNen As Integer)
        Try
            LIST = New List(Of TC_GAKUSYU_YOSU_SAVE)

            Using dt As DataTable = SelectDataEx(prmDB, prmSyosikiNm, prmNen)

                For Each dr As DataRow In dt.Rows

                    Dim Entity As New TC_GAKUSYU_YOSU_SAVE

                    Entity.TeacherId = prmSyosikiNm
                    Entity.SyoshikiMei = prmSyosikiNm
                    Entity.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString())
                    Entity.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString())
                    Entity.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
                    Entity.PKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("KantenCd").ToString())
                    Entity.CKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("RyoikiCd").ToString())
                    Entity.SubjectNm = dr("SubjectNm").ToString()
                    Entity.SubjectNmRenkei = dr("SubjectNmRenkei").ToString()
                    Entity.KantenNm = dr("KantenNm").ToString()
                    Entity.Komoku = dr("Komoku").ToString()
                    Entity.FontSize = ComShare.clsUtil.gfncNullDefInt(dr("FontSize").ToString())
                    Entity.KantenFlg = ComShare.clsUtil.gfncNullDefInt(dr("KantenFlg").ToString())
                    Entity.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString())
                    Entity.KyokaSort = ComShare.clsUtil.gfncNullDefInt(dr("KyokaSort").ToString())
                    Entity.HyouteiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HyouteiFlg").ToString())
                    Entity.KantenSort = ComShare.clsUtil.gfncNullDefInt(dr("KantenSort").ToString())

                    Me.LIST.Add(Entity)
                Next
            End Using
        Catch ex As Exception
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Like SelectData but keyed by SyoshikiMei directly: there is no M_SYOSIKI join, so no teacher
    ''' or G_Nendo filter. The inner join with the subject table drops entries whose subject row is
    ''' missing.
    ''' </summary>
    Private Function SelectDataEx(prmDB As ComLib.DB.clsDB, prmSyosikiNm As String, prmNen As Integer) As DataTable
        Try

            Dim dt As DataTable = Nothing

            Dim SQL As New StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      B.Nen ")
            SQL.AppendLine("     ,B.Gaki ")
            SQL.AppendLine("     ,B.SubjectCd ")
            SQL.AppendLine("     ,B.KantenCd ")
            SQL.AppendLine("     ,B.RyoikiCd ")
            SQL.AppendLine("     ,C.Yobi1 AS SubjectNm ")
            SQL.AppendLine("     ,C.SubjectNm AS SubjectNmRenkei ")
            SQL.AppendLine("     ,B.KantenNm ")
            SQL.AppendLine("     ,B.Komoku ")
            SQL.AppendLine("     ,B.FontSize")
            SQL.AppendLine("     ,B.KantenFlg ")
            SQL.AppendLine("     ,B.HyojiFlg ")
            SQL.AppendLine("     ,B.KyokaSort ")
            SQL.AppendLine("     ,B.HyouteiFlg ")
            SQL.AppendLine("     ,B.KantenSort ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_GAKUSYU_YOSU_SAVE B ")
            SQL.AppendLine(" INNER JOIN ")
            SQL.AppendLine("     M_GAKUSYU_YOSU_SUBJECT_SAVE C ")
            SQL.AppendLine(" ON ")
            SQL.AppendLine("     B.SyoshikiMei = C.SyoshikiMei ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.Nen = C.Nen ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.Gaki = C.Gaki ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.SubjectCd = C.SubjectCd ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.SyoshikiMei = " & ComShare.clsUtil.gfncNullCnvStr(prmSyosikiNm))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      B.Nen ")
            SQL.AppendLine("     ,B.Gaki ")
            SQL.AppendLine("     ,B.KyokaSort ")
            SQL.AppendLine("     ,B.KantenSort ")

            dt = prmDB.Fill(SQL.ToString())

            Return dt

        Catch ex As Exception
            Throw

        End Try
    End Function

    ''' <summary>
    ''' For each entry of prmNen/prmGaki, copies display settings from the entry with the same
    ''' subject and Kanten in Gaki prmGaki - 1 of the same year; the codes and HyouteiFlg are not
    ''' copied. Sort then reorders the block by the copied sort keys.
    ''' </summary>
    Public Sub CopyPreviousGaki(prmNen As Integer, prmGaki As Integer)
        For Each Entity As TC_GAKUSYU_YOSU_SAVE In Me.FindListEx(prmNen, prmGaki)
            ' FindData never returns Nothing. For Gaki 1, which looks at term 0, or for any
            ' entry with no previous-term match, it returns a new TC_GAKUSYU_YOSU_SAVE with
            ' Nen -1, and the entry keeps its own values.
            Dim prevEntity As TC_GAKUSYU_YOSU_SAVE = Me.FindData(prmNen, prmGaki - 1, Entity.SubjectCd, Entity.KantenCd)
            If prevEntity.Nen = -1 Then Continue For

            Entity.HyojiFlg = prevEntity.HyojiFlg
            Entity.KantenNm = prevEntity.KantenNm
            Entity.Komoku = prevEntity.Komoku
            Entity.KyokaSort = prevEntity.KyokaSort
            Entity.KantenSort = prevEntity.KantenSort
            Entity.FontSize = prevEntity.FontSize
        Next

        ' Sort reads POSITON_MAP(key) directly; with no range recorded for this Nen/Gaki, Pos is
        ' Nothing and the call throws.
        Sort(prmNen, prmGaki)
    End Sub

    ''' <summary>
    ''' Counts the entries of one Nen/Gaki whose HyojiFlg is exactly 1. Any other value is not
    ''' counted, and an empty block gives 0.
    ''' </summary>
    Public Function GetDisplayCount(intNen As Integer, intGaki As Integer) As Integer
        Dim intRetCount As Integer = 0

        For Each Entity As TC_GAKUSYU_YOSU_SAVE In Me.FindListEx(intNen, intGaki)
            If Entity.HyojiFlg <> 1 Then
                Continue For
            End If

            intRetCount += 1
        Next

        Return intRetCount
    End Function


    ''' <summary>
    ''' Sets KyokaSort on each entry of one subject in the block but does not move them; call Sort
    ''' afterwards if LIST order should follow. Since positions are unchanged, POSITON_MAP stays
    ''' valid.
    ''' </summary>
    Public Sub SetSubjectSort(prmNen As Integer, prmGaki As Integer, prmSubjectCd As Integer, prmSortNo As Integer)
        For Each Entity As TC_GAKUSYU_YOSU_SAVE In Me.FindListEx(prmNen, prmGaki, prmSubjectCd)

            Entity.KyokaSort = prmSortNo
        Next
    End Sub


    ''' <summary>
    ''' Exchange sort limited to the block's inclusive range, ordered by the &gt; operator of
    ''' TC_GAKUSYU_YOSU_SAVE. Entries only swap inside the range, so the block's StartIndex and
    ''' EndIndex stay correct.
    ''' </summary>
    Public Sub Sort(prmNen As Integer, prmGaki As Integer)
        Dim key As String = prmNen.ToString() & prmGaki.ToString()
        Dim Pos As POSITION = POSITON_MAP(key)

        For intRow As Integer = Pos.StartIndex To Pos.EndIndex

            For intRow2 As Integer = intRow + 1 To Pos.EndIndex
                Dim ent As TC_GAKUSYU_YOSU_SAVE = LIST(intRow)
                Dim ent2 As TC_GAKUSYU_YOSU_SAVE = LIST(intRow2)

                If ent > ent2 Then
                    LIST(intRow) = ent2
                    LIST(intRow2) = ent
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Replaces the stored rows of strSyoshikiMei in M_GAKUSYU_YOSU_SAVE with one row per LIST
    ''' entry, in LIST order, whatever SyoshikiMei the entries hold. M_GAKUSYU_YOSU_SUBJECT_SAVE is
    ''' not written.
    ''' </summary>
    Public Sub Save(prmDB As ComLib.DB.clsDB, strSyoshikiMei As String)
        Dim SQL As StringBuilder

        Try
            SQL = New StringBuilder
            With SQL
                .AppendLine(" DELETE FROM M_GAKUSYU_YOSU_SAVE")
                .AppendLine(" WHERE")
                .AppendLine("     0 = 0")
                .AppendLine(" AND")
                .AppendLine("     SyoshikiMei = '" + Replace(strSyoshikiMei, "'", "''") + "'")
            End With

            ' Runs before any insert; if it throws, nothing is inserted.
            prmDB.Execute(SQL.ToString(), False)

        Catch ex As Exception
            Throw
        End Try


        Try
            For Each Entity As TC_GAKUSYU_YOSU_SAVE In LIST
                SQL = New StringBuilder
                With SQL

                    .AppendLine(" INSERT INTO M_GAKUSYU_YOSU_SAVE (")
                    .AppendLine("      SyoshikiMei")
                    .AppendLine("     ,Nen ")
                    .AppendLine("     ,Gaki ")
                    .AppendLine("     ,SubjectCd ")
                    .AppendLine("     ,KantenCd ")
                    .AppendLine("     ,RyoikiCd ")
                    .AppendLine("     ,KantenNm ")
                    .AppendLine("     ,Komoku ")
                    .AppendLine("     ,FontSize")
                    .AppendLine("     ,KantenFlg ")
                    .AppendLine("     ,HyojiFlg ")
                    .AppendLine("     ,KyokaSort ")
                    .AppendLine("     ,HyouteiFlg ")
                    .AppendLine("     ,KantenSort ")
                    .AppendLine(") VALUES (")
                    .AppendLine("      " + ComShare.clsUtil.gfncNullCnvStr(strSyoshikiMei))
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Entity.Nen.ToString()))
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Entity.Gaki.ToString()))
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Entity.SubjectCd.ToString()))
                    ' PKantenCd and CKantenCd go back to KantenCd and RyoikiCd, the columns the
                    ' loaders read them from.
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Entity.PKantenCd.ToString()))
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Entity.CKantenCd.ToString()))
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvStr(Entity.KantenNm))
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvStr(Entity.Komoku))
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Entity.FontSize.ToString()))
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Entity.KantenFlg.ToString()))
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Entity.HyojiFlg.ToString()))
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Entity.KyokaSort.ToString()))
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Entity.HyouteiFlg.ToString()))
                    .AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Entity.KantenSort.ToString()))
                    .AppendLine(" )")
                End With

                prmDB.Execute(SQL.ToString(), False)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Groups the displayed entries (HyojiFlg 1) of one Gaki by SubjectCd, scanning every Nen
    ''' through FindList. Each group keeps LIST order, and a subject with no displayed entry gets no
    ''' key.
    ''' </summary>
    Public Function GetSubjectList(intGaki As Integer) As Dictionary(Of Integer, List(Of TC_GAKUSYU_YOSU_SAVE))
        Dim retMap As New Dictionary(Of Integer, List(Of TC_GAKUSYU_YOSU_SAVE))

        For Each Entity As TC_GAKUSYU_YOSU_SAVE In FindList(intGaki)
            If Entity.HyojiFlg <> 1 Then
                Continue For
            End If

            Dim col As List(Of TC_GAKUSYU_YOSU_SAVE) = Nothing

            If Not retMap.ContainsKey(Entity.SubjectCd) Then
                col = New List(Of TC_GAKUSYU_YOSU_SAVE)
                retMap.Add(Entity.SubjectCd, col)
            Else
                col = retMap(Entity.SubjectCd)
            End If

            col.Add(Entity)
        Next

        Return retMap
    End Function
End Class
