' Holds the M_TANGEN_HOJO rows for one teacher and grade in memory, loads them at construction,
' and offers lookups, bulk edits and saving over them. Lookups copy their criteria into the shared
' _FindStructure and then run the private Find predicate through List.FindAll, where -1 or an
' empty unit code acts as a wildcard. Edits either flag rows with DelFlg or insert and merge them
' through SetData. Nothing reaches the database until updateM_TANGEN_HOJO calls each row's own
' updateM_TANGEN_HOJO with _DB and drops the deleted rows. DefaultSet, HyokaIkkatuSet and Import
' are built from these steps, and the PickupKanten overloads derive distinct kanten codes from the
' rows.
Imports ComShare

Public Class LIST_TC_TANGEN_HOJO
    ''' <summary>
    ''' Database handle that SelectData reads through and that is passed to each row's
    ''' updateM_TANGEN_HOJO when saving; its 読込時に年度を無視 flag also changes the load query.
    ''' </summary>
    Private _DB As ComLib.DB.clsDB
    ''' <summary>
    ''' Gives access to sibling lists (units, this row type, adoption data) for methods that work
    ''' per unit rather than per single row.
    ''' </summary>
    Private _TCN As TCN
    ''' <summary>
    ''' Working set that every lookup and edit reads; SelectList replaces it on load, and
    ''' updateM_TANGEN_HOJO removes rows flagged DelFlg = 1 after writing them.
    ''' </summary>
    Public Property LIST As List(Of TC_TANGEN_HOJO)
#Region " コンストラクタ処理 "
    ''' <summary>
    ''' Loads immediately, so the object needs no further call before use; errors from the query
    ''' propagate to the caller.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTCN As TCN, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            _DB = prmDB
            _TCN = prmTCN
            SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            ' A new list is created instead of clearing the old one, so a caller still holding the
            ' previous LIST reference keeps the old rows.
            LIST = New List(Of TC_TANGEN_HOJO)
            Using dt As DataTable = SelectData(prmTeacherId, prmNen)
                For Each dts As DataRow In dt.Rows
                    Dim DAT As New TC_TANGEN_HOJO
                    DAT.TeacherId = dts.Item("TeacherId").ToString
                    DAT.Nen = ComShare.clsUtil.gfncNullDefInt(dts.Item("Nen").ToString())
                    DAT.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dts.Item("SubjectCd").ToString())
                    DAT.TangenCd = dts.Item("TangenCd").ToString
                    ' The KantenCd column fills PKantenCd and the RyoikiCd column fills CKantenCd;
                    ' no KantenCd property is assigned here.
                    DAT.PKantenCd = ComShare.clsUtil.gfncNullDefInt(dts.Item("KantenCd").ToString)
                    DAT.CKantenCd = ComShare.clsUtil.gfncNullDefInt(dts.Item("RyoikiCd").ToString)
                    DAT.RenNo = ComShare.clsUtil.gfncNullDefInt(dts.Item("RenNo").ToString())
                    DAT.KantenNm = dts.Item("KantenNm").ToString
                    DAT.Komoku = dts.Item("Komoku").ToString
                    DAT.Gengo = ComShare.clsUtil.gfncNullDefInt(dts.Item("Gengo").ToString())
                    DAT.Sort = ComShare.clsUtil.gfncNullDefInt(dts.Item("Sort").ToString())
                    DAT.UseTest = ComShare.clsUtil.gfncNullDefInt(dts.Item("UseTest").ToString())
                    ' Loaded rows start with AddFlg and ModFlg at 0, whereas rows that SetData
                    ' inserts get AddFlg 1.
                    DAT.AddFlg = 0
                    DAT.ModFlg = 0
                    LIST.Add(DAT)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' With a teacher id, rows are limited to units in M_TANGEN owned by that teacher for the
    ''' global year and the given grade, and are ordered by that unit's Sort; without one, no join
    ''' is made and units are ordered by their code.
    ''' </summary>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try
            Dim dt As DataTable = Nothing
            Dim Sql As New System.Text.StringBuilder

            Sql.AppendLine(" SELECT ")
            Sql.AppendLine("      A.TeacherId")
            Sql.AppendLine("     ,A.Nen")
            Sql.AppendLine("     ,A.SubjectCd")
            Sql.AppendLine("     ,A.TangenCd")
            Sql.AppendLine("     ,A.KantenCd")
            Sql.AppendLine("     ,A.RyoikiCd")
            Sql.AppendLine("     ,A.RenNo")
            Sql.AppendLine("     ,A.KantenNm")
            Sql.AppendLine("     ,A.Komoku")
            Sql.AppendLine("     ,A.Gengo")
            Sql.AppendLine("     ,A.Sort")
            Sql.AppendLine("     ,A.UseTest")
            Sql.AppendLine(" FROM ")
            Sql.AppendLine("     M_TANGEN_HOJO A")
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                Sql.AppendLine(" INNER JOIN ")
                Sql.AppendLine("     M_TANGEN B ")
                Sql.AppendLine(" ON ")
                Sql.AppendLine("     A.TangenCd = B.TangenCd ")
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     B.TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
                Sql.AppendLine(" AND ")
                ' The join always filters M_TANGEN by the global year, even when the year filter
                ' on M_TANGEN_HOJO below is switched off.
                Sql.AppendLine("     B.Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     B.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            End If
            Sql.AppendLine(" WHERE ")
            ' The always-true condition lets every later filter start with AND, whatever
            ' combination is appended.
            Sql.AppendLine("     0 = 0 ")
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     A.TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            End If
            ' When the DB object's 読込時に年度を無視 flag is true, rows of every year are read from this
            ' table.
            If _DB.読込時に年度を無視 = False Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     A.Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            End If
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     A.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            Sql.AppendLine(" ORDER BY ")
            Sql.AppendLine("      A.SubjectCd ")
            ' B.Sort exists only when the join was added, so the second sort key must follow the
            ' same teacher-id test.
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                Sql.AppendLine("     ,B.Sort ")
            Else
                Sql.AppendLine("     ,A.TangenCd ")
            End If
            Sql.AppendLine("     ,A.Sort ")

            ' The returned table is disposed by SelectList's Using block after its rows are
            ' copied.
            dt = _DB.Fill(Sql.ToString())

            Return dt
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

    ''' <summary>
    ''' An empty unit code and -1 kanten make both of those criteria wildcards, so this returns
    ''' every row of the subject.
    ''' </summary>
    Public Function FindList(ByVal prmSubjectCd As Integer) As List(Of TC_TANGEN_HOJO)
        Try
            Return FindList(prmSubjectCd, String.Empty, -1)
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FindList(ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As List(Of TC_TANGEN_HOJO)
        Try
            Return FindList(prmSubjectCd, prmTangenCd, -1)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The criteria go into the shared _FindStructure because Find, passed as a FindAll predicate,
    ''' receives only the row. RenNo is forced to -1, so every serial number matches. FindAll
    ''' returns a new list, so callers may reorder or trim it without touching LIST.
    ''' </summary>
    Public Function FindList(ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmKantenCd As Integer) As List(Of TC_TANGEN_HOJO)
        Try
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd
            _FindStructure.KantenCd = prmKantenCd
            _FindStructure.RenNo = -1

            Return LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Unlike FindList, the subject must match exactly, and the kanten test compares PKantenCd with
    ''' the parent code that GetPKanten derives from the given code, with no wildcard for it. An
    ''' empty unit code still matches every unit.
    ''' </summary>
    Public Function FindListP(ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmKantenCd As Integer) As List(Of TC_TANGEN_HOJO)
        Try
            Dim ret As List(Of TC_TANGEN_HOJO) = New List(Of TC_TANGEN_HOJO)
            For Each dat As TC_TANGEN_HOJO In LIST
                If dat.SubjectCd = prmSubjectCd AndAlso
                 ((dat.TangenCd = prmTangenCd) OrElse (String.IsNullOrEmpty(prmTangenCd))) AndAlso
                 dat.PKantenCd = ComShare.clsUtil.GetPKanten(prmKantenCd) Then
                    ret.Add(dat)
                End If
            Next
            Return ret

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Criteria read by Find; -1 in SubjectCd, KantenCd or RenNo, or an empty TangenCd, means that
    ''' field is not tested.
    ''' </summary>
    Private Structure FindStructure
        Dim SubjectCd As Integer
        Dim TangenCd As String
        Dim KantenCd As Integer
        Dim RenNo As Integer
    End Structure
    ''' <summary>
    ''' Shared by all lookups and by SetData, so each caller must fill every field before FindAll;
    ''' otherwise values left by the previous search still apply.
    ''' </summary>
    Private _FindStructure As FindStructure
    ''' <summary>
    ''' Returns the first match in LIST order, or a new unsaved row when nothing matches. Callers
    ''' can therefore fill the result and hand it to SetData in either case without a null check.
    ''' </summary>
    Public Function FindData(ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmKantenCd As Integer, _
                             ByVal prmRenNo As Integer) As TC_TANGEN_HOJO
        Try
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd
            _FindStructure.KantenCd = prmKantenCd
            _FindStructure.RenNo = prmRenNo

            Dim wk As List(Of TC_TANGEN_HOJO) = LIST.FindAll(AddressOf Find)
            If wk.Count = 0 Then
                Return New TC_TANGEN_HOJO
            End If
            Return wk(0)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Subject, unit and serial number are tested first, and only rows that pass all three reach
    ''' the kanten test. That test is skipped for -1, handled specially for the GetKanten(11, 0)
    ''' code, and otherwise delegated to MatchKanten.
    ''' </summary>
    Private Function Find(ByVal x As TC_TANGEN_HOJO) As Boolean
        Try
            If (x.SubjectCd = _FindStructure.SubjectCd OrElse _FindStructure.SubjectCd = -1) AndAlso _
                ((x.TangenCd = _FindStructure.TangenCd) OrElse (String.IsNullOrEmpty(_FindStructure.TangenCd))) AndAlso _
                (x.RenNo = _FindStructure.RenNo OrElse _FindStructure.RenNo = -1) Then
                If _FindStructure.KantenCd = -1 Then
                    Return True
                ElseIf _FindStructure.KantenCd = ComShare.clsUtil.GetKanten(11, 0) Then
                    '態度の場合は、態度も特定（行動の態度と学習の態度の場合はそれも）
                    If ComShare.clsUtil.GetPKanten(x.KantenCd) = 11 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return ComShare.clsUtil.MatchKanten(_FindStructure.KantenCd, x.KantenCd)
                End If
            End If
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function
#Region " データセット処理 "
    ''' <summary>
    ''' Looks for an existing row with the same subject, unit, kanten and serial number. If there is
    ''' none, the row is inserted with AddFlg 1 and the list is resorted. Otherwise the first match
    ''' takes the given row's properties through CopyProperty, and the given object itself is not
    ''' stored.
    ''' </summary>
    Public Sub SetData(ByVal prmDAT As TC_TANGEN_HOJO)
        _FindStructure.SubjectCd = prmDAT.SubjectCd
        _FindStructure.TangenCd = prmDAT.TangenCd
        _FindStructure.KantenCd = prmDAT.KantenCd
        _FindStructure.RenNo = prmDAT.RenNo
        Dim wk As List(Of TC_TANGEN_HOJO) = LIST.FindAll(AddressOf Find)
        '挿入
        If wk.Count = 0 Then
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
            ' Keeps LIST in the order defined by the row type's > operator after each insert.
            Sort()
        Else
            '更新
            wk(0).CopyProperty(prmDAT)

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Saving runs in two passes: rows flagged DelFlg 1 are written first and removed from LIST,
    ''' then each remaining row is written. Both loops run from the end, so RemoveAt does not shift
    ''' rows not yet visited. Example: with three rows and only index 1 flagged, the first pass
    ''' writes and removes that row, and the second pass writes the two left.
    ''' </summary>
    Public Sub updateM_TANGEN_HOJO()
        Try
            For idx As Integer = LIST.Count - 1 To 0 Step -1
                If LIST(idx).DelFlg = 1 Then
                    LIST(idx).updateM_TANGEN_HOJO(_DB)
                    LIST.RemoveAt(idx)
                End If
            Next
            For idx As Integer = LIST.Count - 1 To 0 Step -1
                LIST(idx).updateM_TANGEN_HOJO(_DB)
            Next
            Sort()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Each code in prmKantenCd is matched across every unit of the subject. All flags are set
    ''' before a single save, and that save also drops the flagged rows from LIST.
    ''' </summary>
    Public Sub DeleteData(ByVal prmSubjectCd As Integer, ByVal prmKantenCd() As Integer)
        Try
            For Each KantenCd As Integer In prmKantenCd
                For Each dat As TC_TANGEN_HOJO In FindList(prmSubjectCd, String.Empty, KantenCd)
                    dat.DelFlg = 1
                Next
            Next
            updateM_TANGEN_HOJO()
        Catch ex As Exception
            Throw
        End Try
    End Sub
#Region " ソート処理 "
    ''' <summary>
    ''' Exchange sort by the row type's &gt; operator: each position is compared with every later
    ''' one and swapped when it is larger, which gives ascending order in about n²/2 comparisons.
    ''' </summary>
    Public Sub Sort()
        For idx1 As Integer = 0 To LIST.Count - 1
            For idx2 As Integer = idx1 + 1 To LIST.Count - 1
                Dim dat1 As TC_TANGEN_HOJO = LIST(idx1)
                Dim dat2 As TC_TANGEN_HOJO = LIST(idx2)
                If dat1 > dat2 Then
                    LIST(idx1) = dat2
                    LIST(idx2) = dat1
                End If
            Next
        Next
    End Sub
#End Region
    'デフォルトセットメソッド
    Public Sub 外国語補助簿デフォルト設定(ByVal prmSY As ComSys.SY, ByVal prmTangenCd As String)
        ' Creates or updates three default rows for one unit of the subject given by 教科コード.外国語.
        ' The rows get serial numbers 1 to 3, kanten pairs 11, 12 and 13, Sort equal to RenNo, and
        ' UseTest only on the first. FindData returns an existing row or a fresh one, and SetData
        ' then merges or inserts it.
        Dim TH As TC_TANGEN_HOJO
        TH = FindData(CInt(CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.外国語)), prmTangenCd, clsUtil.GetKanten(11, 11), 1)
        TH.TeacherId = GL.clsGlobal.G_TeacherId
        TH.Nen = GL.clsGlobal.G_Nen
        TH.SubjectCd = 14
        TH.TangenCd = prmTangenCd
        TH.PKantenCd = 11
        TH.CKantenCd = 11
        TH.RenNo = 1
        ' The kanten name comes from prmSY's kanten list, looked up with subject 14 and the row's
        ' KantenCd after PKantenCd and CKantenCd have been set.
        TH.KantenNm = prmSY.L_SY_KANTEN.FindData(TH.SubjectCd, TH.KantenCd).KantenNm
        TH.Komoku = "プリント"
        TH.Gengo = 0
        TH.Sort = 1
        TH.UseTest = 1
        TH.DelFlg = 0
        SetData(TH)

        TH = FindData(CInt(CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.外国語)), prmTangenCd, clsUtil.GetKanten(12, 12), 2)
        TH.TeacherId = GL.clsGlobal.G_TeacherId
        TH.Nen = GL.clsGlobal.G_Nen
        TH.SubjectCd = 14
        TH.TangenCd = prmTangenCd
        TH.PKantenCd = 12
        TH.CKantenCd = 12
        TH.RenNo = 2
        TH.KantenNm = prmSY.L_SY_KANTEN.FindData(TH.SubjectCd, TH.KantenCd).KantenNm
        TH.Komoku = "プリント"
        TH.Gengo = 0
        TH.Sort = 2
        TH.UseTest = 0
        TH.DelFlg = 0
        SetData(TH)

        TH = FindData(CInt(CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.外国語)), prmTangenCd, clsUtil.GetKanten(13, 13), 3)
        TH.TeacherId = GL.clsGlobal.G_TeacherId
        TH.Nen = GL.clsGlobal.G_Nen
        TH.SubjectCd = 14
        TH.TangenCd = prmTangenCd
        TH.PKantenCd = 13
        TH.CKantenCd = 13
        TH.RenNo = 3
        TH.KantenNm = prmSY.L_SY_KANTEN.FindData(TH.SubjectCd, TH.KantenCd).KantenNm
        TH.Komoku = "プリント"
        TH.Gengo = 0
        TH.Sort = 3
        TH.UseTest = 0
        TH.DelFlg = 0
        SetData(TH)


    End Sub

    ''' <summary>
    ''' Wraps a single unit in a list so both overloads share one aggregation.
    ''' </summary>
    Public Function PickupKanten(ByVal prmTC_TANGEN As TC_TANGEN, ByVal prmType As ComShare.CS.clsCst.Enum集計単位) As List(Of TC_TANGEN_HOJO)
        Dim L_TC_TANGEN As New List(Of TC_TANGEN)
        L_TC_TANGEN.Add(prmTC_TANGEN)
        Return PickupKanten(L_TC_TANGEN, prmType)
    End Function

    ''' <summary>
    ''' Collects one row per kanten key across the given units and skips kanten whose SY_KANTEN
    ''' entry has Is態度 false. The key is PKantenCd, CKantenCd or KantenCd according to prmType, and
    ''' the first row met for a key wins. Results come out in ascending key order because of the
    ''' SortedDictionary.
    ''' </summary>
    Public Function PickupKanten(ByVal prmL_TC_TANGEN As List(Of TC_TANGEN), ByVal prmType As ComShare.CS.clsCst.Enum集計単位) As List(Of TC_TANGEN_HOJO)
        Dim ret As New List(Of TC_TANGEN_HOJO)
        Dim sd As New SortedDictionary(Of Integer, TC_TANGEN_HOJO)
        For Each TC_TANGEN As TC_TANGEN In prmL_TC_TANGEN
            For Each TH As TC_TANGEN_HOJO In FindList(TC_TANGEN.SubjectCd, TC_TANGEN.TangenCd)
                Dim sy_kanten As ComSys.SY_KANTEN = ComDB.DBGlobal.G_SY.L_SY_KANTEN.FindData(TC_TANGEN.SubjectCd, TH.KantenCd)
                If sy_kanten.Is態度 = False Then Continue For

                ' A prmType outside the three cases leaves the key at 0, so all rows then collapse
                ' into one entry.
                Dim pKanten As Integer = 0
                Select Case prmType
                    Case ComShare.CS.clsCst.Enum集計単位.親観点
                        pKanten = TH.PKantenCd
                    Case ComShare.CS.clsCst.Enum集計単位.子観点
                        pKanten = TH.CKantenCd
                    Case ComShare.CS.clsCst.Enum集計単位.観点
                        pKanten = TH.KantenCd
                End Select
                If sd.ContainsKey(pKanten) = False Then
                    Dim TangenHojo As New TC_TANGEN_HOJO
                    ' Copies are returned, so callers can change them without altering LIST, and
                    ' for parent or child totals the unused level is zeroed. Example: rows with
                    ' PKantenCd 12, 11 and 12 under 親観点 give keys 11 and 12, returned as two
                    ' copies with CKantenCd 0, the 11 one first.
                    TangenHojo.CopyProperty(TH)
                    Select Case prmType
                        Case ComShare.CS.clsCst.Enum集計単位.親観点
                            TangenHojo.PKantenCd = pKanten
                            TangenHojo.CKantenCd = 0
                        Case ComShare.CS.clsCst.Enum集計単位.子観点
                            TangenHojo.PKantenCd = 0
                            TangenHojo.CKantenCd = pKanten
                    End Select
                    sd.Add(pKanten, TangenHojo)
                End If
            Next
        Next
        For Each KantenCd As Integer In sd.Keys
            ret.Add(sd(KantenCd))
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Returns the distinct kanten codes of one unit in the rows' Sort order. A row is skipped when
    ''' its KantenCd is -1, its DelFlg is 1, or it has RenNo 1 without UseTest 1. The sort acts on
    ''' the list FindList returned, not on LIST.
    ''' </summary>
    Public Function PickupKanten(ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As List(Of Integer)
        Dim L_TH As List(Of TC_TANGEN_HOJO) = FindList(prmSubjectCd, prmTangenCd)
        For idx1 As Integer = 0 To L_TH.Count - 2
            For idx2 As Integer = idx1 + 1 To L_TH.Count - 1
                Dim L_TH1 As TC_TANGEN_HOJO = L_TH(idx1)
                Dim L_TH2 As TC_TANGEN_HOJO = L_TH(idx2)
                If L_TH1.Sort > L_TH2.Sort Then
                    L_TH(idx1) = L_TH2
                    L_TH(idx2) = L_TH1
                End If
            Next
        Next
        Dim ret As New List(Of Integer)
        For Each TH As TC_TANGEN_HOJO In L_TH
            If TH.KantenCd = -1 OrElse TH.DelFlg = 1 Then Continue For
            If TH.RenNo = 1 AndAlso TH.UseTest <> 1 Then Continue For
            If ret.Contains(TH.KantenCd) = True Then Continue For
            ret.Add(TH.KantenCd)
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Merges the kanten codes of all units for the term and subject into an ascending distinct
    ''' list by flagging codes in a seven-slot array. Codes must lie in 0 to 6, and any other value
    ''' throws IndexOutOfRangeException. Example: units giving {3, 1} and {1, 2} produce {1, 2, 3}.
    ''' </summary>
    Public Function PickupKanten(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of Integer)
        Dim L_TC_TANGEN As List(Of TC_TANGEN) = _TCN.L_TC_TANGEN.FindList(prmGaki, prmSubjectCd)
        Dim wk As Boolean() = {False, False, False, False, False, False, False}
        For Each Tangen As TC_TANGEN In L_TC_TANGEN
            Dim L_Kanten As List(Of Integer) = PickupKanten(prmSubjectCd, Tangen.TangenCd)
            For Each Kanten As Integer In L_Kanten
                wk(Kanten) = True
            Next
        Next
        Dim ret As New List(Of Integer)
        For idx As Integer = 0 To wk.Length - 1
            If wk(idx) = True Then ret.Add(idx)
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Reads the list held by _TCN rather than LIST, and returns the distinct unit codes for the
    ''' subject and kanten in first-seen order.
    ''' </summary>
    Public Function PickupTangen(ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer) As List(Of String)
        Dim L_TH As List(Of TC_TANGEN_HOJO) = _TCN.L_TC_TANGEN_HOJO.FindList(prmSubjectCd, String.Empty, prmKantenCd)
        Dim ret As New List(Of String)
        For Each TH As TC_TANGEN_HOJO In L_TH
            If ret.Contains(TH.TangenCd) = False Then
                ret.Add(TH.TangenCd)
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Gives the same rows as FindList with the unit and kanten filters, minus rows whose Komoku is
    ''' empty; removal runs from the end so indexes stay valid.
    ''' </summary>
    Public Function PickupHojobo(ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmKantenCd As Integer) As List(Of TC_TANGEN_HOJO)

        Dim ret As List(Of TC_TANGEN_HOJO) = FindList(prmSubjectCd, prmTangenCd, prmKantenCd)

        For idx As Integer = ret.Count - 1 To 0 Step -1
            If String.IsNullOrEmpty(ret(idx).Komoku) Then ret.RemoveAt(idx)
        Next
        Return ret

    End Function

    ''' <summary>
    ''' Returns one more than the highest serial number among the unit's rows, or 1 when there are
    ''' none; DelFlg is not checked. Example: rows numbered 1 and 3 give 4.
    ''' </summary>
    Public Function GetMaxRenNo(ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As Integer
        Dim L_TC_TANGEN_HOJO As List(Of TC_TANGEN_HOJO) = FindList(prmSubjectCd, prmTangenCd)
        Dim RenNo As Integer = 1
        For Each TC_TANGEN_HOJO As TC_TANGEN_HOJO In L_TC_TANGEN_HOJO
            If TC_TANGEN_HOJO.RenNo >= RenNo Then
                RenNo = TC_TANGEN_HOJO.RenNo + 1
            End If
        Next
        Return RenNo
    End Function
    '単元補助簿クリア
    Public Sub TangenHojoClear(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String)
        ' With an empty unit code, every unit that PickupTangen picks for the term and subject is
        ' cleared; otherwise only the named unit is cleared.
        Dim L_T As List(Of TC_TANGEN)
        If String.IsNullOrEmpty(prmTangenCd) Then
            L_T = _TCN.L_TC_TANGEN.PickupTangen(_TCN, prmGaki, prmSubjectCd)
        Else
            L_T = New List(Of TC_TANGEN)
            L_T.Add(_TCN.L_TC_TANGEN.FindData(prmGaki, prmSubjectCd, prmTangenCd))
        End If
        For Each Tangen As TC_TANGEN In L_T
            Dim L_TH As List(Of TC_TANGEN_HOJO) = FindList(prmSubjectCd, Tangen.TangenCd)
            For idx As Integer = 0 To L_TH.Count - 1
                ' For subject 14 every row of the unit is cleared, while for other subjects the
                ' row with RenNo 1 is kept. Cleared rows get DelFlg 1, so the save that follows
                ' writes them and removes them from LIST.
                If prmSubjectCd = 14 OrElse L_TH(idx).RenNo <> 1 Then
                    L_TH(idx).PKantenCd = -1
                    L_TH(idx).CKantenCd = -1
                    L_TH(idx).Komoku = String.Empty
                    L_TH(idx).DelFlg = 1
                End If
            Next
            ' Saving once per unit also resorts LIST before the next unit is read.
            updateM_TANGEN_HOJO()
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds one unit's rows from the fixed template rows for the global year and that unit. The
    ''' unit is cleared first, the template with RenNo 1 updates or creates the first row, and every
    ''' other template becomes a new row numbered from 2 upward. Example: templates numbered 1, 5
    ''' and 7 end up as serial numbers 1, 2 and 3, with matching Sort.
    ''' </summary>
    Public Sub DefaultSet(ByVal prmLIST_FX_KANTEN_HOJO As ComTangen.LIST_FX_KANTEN_HOJO, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String)
        Dim TC_SAIYO As TC_SAIYO = _TCN.L_TC_SAIYO.FindData(1, prmSubjectCd)

        TangenHojoClear(-1, prmSubjectCd, prmTangenCd)

        Dim L_FX_KANTEN_HOJO As List(Of ComTangen.FX_KANTEN_HOJO) = prmLIST_FX_KANTEN_HOJO.FindList(ComShare.GL.clsGlobal.G_Nendo, prmTangenCd)
        Dim RenNo As Integer = 2
        For Each FX_KANTEN_HOJO As ComTangen.FX_KANTEN_HOJO In L_FX_KANTEN_HOJO
            If FX_KANTEN_HOJO.RenNo = 1 Then
                ' For subjects other than 14, TangenHojoClear leaves the RenNo 1 row in place, so
                ' this lookup can return it, and Komoku and UseTest are then set directly on the
                ' listed row. The key fields are filled and SetData is called only when LIST does
                ' not contain TH.
                Dim TH As TC_TANGEN_HOJO = FindData(prmSubjectCd, prmTangenCd, -1, 1)
                TH.Komoku = FX_KANTEN_HOJO.Komoku
                TH.UseTest = FX_KANTEN_HOJO.UseTest
                If LIST.Contains(TH) = False Then
                    TH.TeacherId = GL.clsGlobal.G_TeacherId
                    TH.Nen = GL.clsGlobal.G_Nen
                    TH.SubjectCd = prmSubjectCd
                    TH.TangenCd = prmTangenCd
                    TH.PKantenCd = FX_KANTEN_HOJO.PKantenCd
                    TH.CKantenCd = FX_KANTEN_HOJO.CKantenCd
                    TH.RenNo = 1
                    TH.Sort = 1
                    TH.Gengo = 0
                    TH.DelFlg = 0
                    SetData(TH)
                End If
            Else
                Dim TH As New TC_TANGEN_HOJO
                TH.TeacherId = GL.clsGlobal.G_TeacherId
                TH.Nen = GL.clsGlobal.G_Nen
                TH.SubjectCd = prmSubjectCd
                TH.TangenCd = prmTangenCd
                TH.PKantenCd = FX_KANTEN_HOJO.PKantenCd
                TH.CKantenCd = FX_KANTEN_HOJO.CKantenCd
                TH.Komoku = FX_KANTEN_HOJO.Komoku
                TH.RenNo = RenNo
                TH.Sort = RenNo
                TH.Gengo = 0
                TH.DelFlg = 0
                TH.UseTest = 0
                SetData(TH)
                RenNo += 1
            End If
        Next
        ' Nothing reaches the database until this save.
        updateM_TANGEN_HOJO()
    End Sub

    ''' <summary>
    ''' Applies the unit-level DefaultSet to each unit of the term and subject, so each unit is
    ''' cleared and saved separately.
    ''' </summary>
    Public Sub DefaultSet(ByVal prmLIST_FX_KANTEN_HOJO As ComTangen.LIST_FX_KANTEN_HOJO, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer)
        Dim L_TC_TANGEN As List(Of TC_TANGEN) = _TCN.L_TC_TANGEN.FindList(prmGaki, prmSubjectCd)

        For Each TC_TANGEN As TC_TANGEN In L_TC_TANGEN
            DefaultSet(prmLIST_FX_KANTEN_HOJO, prmSubjectCd, TC_TANGEN.TangenCd)
        Next
    End Sub

    ''' <summary>
    ''' For each kanten code, all matching rows are flagged deleted and then reused in order for the
    ''' items of prmKomoku, which revives them. Extra items get new rows added straight to LIST, and
    ''' rows left over stay flagged. Example: three rows and two items reuse the first two and
    ''' delete the third, while one row and three items reuse it and add two.
    ''' </summary>
    Public Sub HyokaIkkatuSet(ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmKantenCd() As Integer, ByVal prmKomoku() As String)

        For Each intKantenCd As Integer In prmKantenCd
            Dim l_th As List(Of TC_TANGEN_HOJO) = FindList(prmSubjectCd, prmTangenCd, intKantenCd)
            For Each th As TC_TANGEN_HOJO In l_th
                th.DelFlg = 1
            Next

            Dim intIndex As Integer = 0
            For Each strKomoku As String In prmKomoku
                Dim th As TC_TANGEN_HOJO = Nothing
                If intIndex < l_th.Count Then
                    th = l_th(intIndex)
                Else
                    th = New TC_TANGEN_HOJO
                    th.TeacherId = GL.clsGlobal.G_TeacherId
                    th.Nen = GL.clsGlobal.G_Nen
                    th.SubjectCd = prmSubjectCd
                    th.TangenCd = prmTangenCd
                    th.KantenCd = intKantenCd
                    ' New rows go in with Add rather than SetData, so AddFlg is not set here and
                    ' LIST is not resorted at this point.
                    LIST.Add(th)
                End If

                th.Komoku = strKomoku
                th.DelFlg = 0
                intIndex += 1
            Next
        Next
        ' Serial numbers and Sort are rewritten across the whole unit before saving, including
        ' rows still flagged for deletion.
        RenumberRenNo(prmSubjectCd, prmTangenCd)
        updateM_TANGEN_HOJO()
        ' After saving, LIST is reloaded with the global teacher id and grade rather than the
        ' constructor's arguments, and any unsaved edits elsewhere in LIST are lost.
        Me.LIST.Clear()
        SelectList(ComShare.GL.clsGlobal.G_TeacherId, ComShare.GL.clsGlobal.G_Nen)

    End Sub

    ''' <summary>
    ''' Runs the unit-level HyokaIkkatuSet only for units whose TangenKbn, as a string, equals the
    ''' ID of 総合 or 設定なし; each such call saves and reloads LIST.
    ''' </summary>
    Public Sub HyokaIkkatuSet(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmKantenCd() As Integer, ByVal prmKomoku() As String)
        Dim L_TC_TANGEN As List(Of TC_TANGEN) = _TCN.L_TC_TANGEN.FindList(prmGaki, prmSubjectCd)
        For Each TC_TANGEN As TC_TANGEN In L_TC_TANGEN
            If TC_TANGEN.TangenKbn.ToString() = ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.単元区分.総合) OrElse _
                TC_TANGEN.TangenKbn.ToString() = ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.単元区分.設定なし) Then
                HyokaIkkatuSet(prmSubjectCd, TC_TANGEN.TangenCd, prmKantenCd, prmKomoku)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Numbers every row of the unit 1, 2, 3 and so on in LIST order across all kanten, and copies
    ''' each number into Sort.
    ''' </summary>
    Private Sub RenumberRenNo(ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String)
        Dim rn As Integer
        Dim l_th As List(Of TC_TANGEN_HOJO) = FindList(prmSubjectCd, prmTangenCd)
        rn = 1
        For Each th As TC_TANGEN_HOJO In l_th
            th.RenNo = rn
            th.Sort = rn
            rn += 1
        Next
    End Sub

    'Import
    Public Function Import(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTCN As TCN, ByVal prmImportData As LIST_TC_TANGEN_HOJO, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As Boolean
        ' Copies rows from prmImportData into prmTCN's list, unit by unit, for the term and
        ' subject. Units for which HasTokutenData is true are left alone and make the result True,
        ' so the return tells whether any unit was skipped. No save is made here.
        Dim ret As Boolean = False
        For Each TC_TANGEN As TC_TANGEN In prmTCN.L_TC_TANGEN.FindList(prmGaki, prmSubjectCd)
            If ComClass.LIST_JD_TOKUTEN_HOJO.HasTokutenData(prmDB, prmSubjectCd, TC_TANGEN.TangenCd) Then
                ret = True
            Else
                Dim L_TH As List(Of TC_TANGEN_HOJO) = prmImportData.FindList(prmSubjectCd, TC_TANGEN.TangenCd)

                '一旦登録データの削除
                For Each ExportTangenHojo As TC_TANGEN_HOJO In prmTCN.L_TC_TANGEN_HOJO.FindList(prmSubjectCd, TC_TANGEN.TangenCd)
                    ' Existing rows are flagged only when the import holds rows for that unit, so
                    ' a unit absent from the import keeps its rows.
                    If L_TH.Count = 0 Then
                        Continue For
                    End If
                    ExportTangenHojo.DelFlg = 1
                Next
                '登録
                For Each TangenHojo As TC_TANGEN_HOJO In L_TH
                    ' Each imported row takes the global teacher id before SetData inserts it or
                    ' merges it into a row with the same keys.
                    TangenHojo.TeacherId = GL.clsGlobal.G_TeacherId
                    prmTCN.L_TC_TANGEN_HOJO.SetData(TangenHojo)
                Next
            End If

        Next
        Return ret

    End Function

    ''' <summary>
    ''' Returns the first row in LIST order with RenNo 1 and UseTest 1, or Nothing; unlike FindData,
    ''' a miss yields no new row.
    ''' </summary>
    Public Function FindUseTest(ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As TC_TANGEN_HOJO
        For Each TH As TC_TANGEN_HOJO In FindList(prmSubjectCd, prmTangenCd)
            If TH.RenNo = 1 AndAlso TH.UseTest = 1 Then Return TH
        Next

        Return Nothing

    End Function

End Class
