' Loads one teacher's 単元小問 rows into an in-memory list, lets callers search and edit that list,
' and writes it back to the database. The constructor runs the query straight away, so LIST is
' filled as soon as an instance exists. Every search goes through one predicate that reads the
' shared _FindStructure key, which each search method sets just before calling List.FindAll. Edits
' made with SetData or SetDeleteFlag only mark entries; updateM_TANGEN_SYO then writes each entry,
' removes the ones marked for deletion and re-sorts the rest.
Imports System.Text
Imports ComLib.DB
''' <summary>
''' 単元小問情報クラス
''' </summary>
Public Class LIST_TC_TANGEN_SYO

    ''' <summary>
    ''' データリスト
    ''' </summary>
    Public Property LIST As List(Of TC_TANGEN_SYO) = Nothing
    
    ''' <summary>
    ''' Connection given to the constructor; it is used for the initial load and again when each
    ''' entry is written back.
    ''' </summary>
    Private _DB As clsDB = Nothing

    ''' <summary>
    ''' 検索キー
    ''' </summary>
    Private Structure FindStructure
        Dim Gaki As Integer
        Dim SubjectCd As Integer
        Dim TangenCd As String
        Dim RenNo As Integer
    End Structure
    ''' <summary>
    ''' Shared search key read by Find. A value of -1, or an empty TangenCd, means that field is not
    ''' checked. Values stay here between calls, so every search sets all four fields before calling
    ''' FindAll.
    ''' </summary>
    Private _FindStructure As New FindStructure

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmTeacherId">先生ID</param>
    ''' <param name="prmNen">年度</param>
    Public Sub New(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            _DB = prmDB
            ' Runs the query at once, so any database error surfaces from the constructor.
            SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' リスト選択DBアクセス
    ''' </summary>
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            ' Builds a new list, so a reload drops the earlier entries and their edit flags.
            LIST = New List(Of TC_TANGEN_SYO)
            Using dt As DataTable = SelectData(prmTeacherId, prmNen)
                For Each dr As DataRow In dt.Rows
                    Dim Data As New TC_TANGEN_SYO
                    Data.TeacherId = dr("TeacherId").ToString
                    Data.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    Data.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString)
                    Data.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString)
                    Data.TangenCd = dr("TangenCd").ToString
                    Data.RenNo = ComShare.clsUtil.gfncNullDefInt(dr("RenNo").ToString)
                    ' The query's KantenCd column goes to PKantenCd and RyoikiCd goes to
                    ' CKantenCd. Gaki is not a column of M_TANGEN_SYO; it comes from the joined
                    ' M_TANGEN row.
                    Data.PKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("KantenCd").ToString)
                    Data.CKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("RyoikiCd").ToString)
                    Data.Daisetsu = dr("Daisetsu").ToString
                    Data.Cyusetsu = dr("Cyusetsu").ToString
                    Data.Syosetsu = dr("Syosetsu").ToString
                    Data.Haiten = ComShare.clsUtil.gfncNullDefInt(dr("Haiten").ToString)
                    ' Zero on both flags marks the row as loaded and unchanged. SetData sets
                    ' AddFlg to 1 only for entries it appends.
                    Data.AddFlg = 0
                    Data.ModFlg = 0
                    LIST.Add(Data)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データ選択DBアクセス
    ''' </summary>
    ''' <param name="prmTeacherId">先生ＩＤ</param>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try
            SelectData = Nothing
            Dim Sql As New StringBuilder()
            Sql.AppendLine(" SELECT ")
            Sql.AppendLine("      A.TeacherId")
            Sql.AppendLine("     ,A.Nen")
            Sql.AppendLine("     ,B.Gaki ")
            Sql.AppendLine("     ,A.SubjectCd")
            Sql.AppendLine("     ,A.TangenCd")
            Sql.AppendLine("     ,A.RenNo")
            Sql.AppendLine("     ,A.KantenCd")
            Sql.AppendLine("     ,A.RyoikiCd")
            Sql.AppendLine("     ,A.Daisetsu")
            Sql.AppendLine("     ,A.Cyusetsu")
            Sql.AppendLine("     ,A.Syosetsu")
            Sql.AppendLine("     ,A.Haiten")
            Sql.AppendLine(" FROM ")
            Sql.AppendLine("     M_TANGEN_SYO A ")
            Sql.AppendLine(" INNER JOIN ")
            Sql.AppendLine("     M_TANGEN B ")
            Sql.AppendLine(" ON ")
            Sql.AppendLine("     A.TeacherId = B.TeacherId ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     A.Nendo = B.Nendo ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     A.Nen = B.Nen ")
            Sql.AppendLine(" AND ")
            Sql.AppendLine("     A.TangenCd = B.TangenCd ")
            Sql.AppendLine(" WHERE ")
            ' An always-true condition, so each optional filter below can simply start with AND.
            Sql.AppendLine("     0 = 0 ")
            ' When this setting is on, the Nendo filter is left out. The year is still passed to
            ' Fill, but the SQL has no @p0 to bind it to.
            If Not _DB.読込時に年度を無視 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     A.Nendo = @p0")
            End If
            If (Not String.IsNullOrEmpty(prmTeacherId)) Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     A.TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            End If
            ' Passing -1 as prmNen loads every Nen. An empty prmTeacherId likewise drops the
            ' teacher filter.
            If prmNen <> -1 Then
                Sql.AppendLine(" AND ")
                Sql.AppendLine("     A.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString))
            End If
            ' The list comes back in key order Gaki, SubjectCd, TangenCd, RenNo. FindData relies
            ' on this order when it takes the first match.
            Sql.AppendLine(" ORDER BY ")
            Sql.AppendLine("      B.Gaki ")
            Sql.AppendLine("     ,A.SubjectCd ")
            Sql.AppendLine("     ,A.TangenCd ")
            Sql.AppendLine("     ,A.RenNo")
            SelectData = _DB.Fill(Sql.ToString, ComShare.GL.clsGlobal.G_Nendo)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' リスト取出し
    ''' </summary>
    ''' <param name="prmGaki">学期</param>
    Public Function FindList(ByVal prmGaki As Integer) As List(Of TC_TANGEN_SYO)
        Try
            ' Sets SubjectCd to -1 and TangenCd to empty, so only Gaki is checked. For example,
            ' FindList(2) returns every entry with Gaki 2.
            Return FindList(prmGaki, -1, String.Empty)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' リスト取出し
    ''' </summary>
    ''' <param name="prmGaki">学期</param>
    ''' <param name="prmSubjectCd">教科</param>
    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of TC_TANGEN_SYO)
        Try
            Return FindList(prmGaki, prmSubjectCd, String.Empty)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' リスト取出し
    ''' </summary>
    ''' <param name="prmGaki">学期</param>
    ''' <param name="prmSubjectCd">教科</param>
    ''' <param name="prmTangenCd">単元コード</param>
    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As List(Of TC_TANGEN_SYO)
        Try
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd
            ' RenNo is always a wildcard here, so the result holds every 連番 under the given key.
            _FindStructure.RenNo = -1
            Return LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' データ取出し
    ''' </summary>
    ''' <param name="prmGaki">学期</param>
    ''' <param name="prmSubjectCd">教科</param>
    ''' <param name="prmTangenCd">単元コード</param>
    ''' <param name="prmRenNo">連番</param>
    Public Function FindData(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmRenNo As Integer) As TC_TANGEN_SYO
        Try
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd
            _FindStructure.RenNo = prmRenNo
            Dim ListData As List(Of TC_TANGEN_SYO) = LIST.FindAll(AddressOf Find)
            If ListData.Count = 0 Then
                ' When nothing matches, a new empty object is returned instead of Nothing, so
                ' callers can read its properties without a null check.
                Return New TC_TANGEN_SYO
            Else
                Return ListData(0)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 指定キーでのデータ取出し
    ''' </summary>
    ''' <param name="x">取出し検索キー</param>
    Private Function Find(ByVal x As TC_TANGEN_SYO) As Boolean
        Try
            ' An entry fails as soon as any checked field differs, and wildcard fields are
            ' skipped. For example, with key (-1, 3, "", -1), an entry (Gaki 1, SubjectCd 3)
            ' matches and an entry (Gaki 1, SubjectCd 4) does not.
            If _
                (x.Gaki <> _FindStructure.Gaki AndAlso _
                _FindStructure.Gaki <> -1) OrElse _
                (x.SubjectCd <> _FindStructure.SubjectCd AndAlso _
                _FindStructure.SubjectCd <> -1) OrElse _
                (x.TangenCd <> _FindStructure.TangenCd AndAlso _
                Not String.IsNullOrEmpty(_FindStructure.TangenCd)) OrElse _
                (x.RenNo <> _FindStructure.RenNo AndAlso _
                _FindStructure.RenNo <> -1) _
                Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' データセット
    ''' </summary>
    ''' <param name="prmDAT">単元小問情報クラス</param>
    Public Sub SetData(ByVal prmDAT As TC_TANGEN_SYO)
        ' Only TangenCd and RenNo identify the target. An entry in another Gaki or SubjectCd with
        ' the same pair counts as the same row.
        _FindStructure.Gaki = -1
        _FindStructure.SubjectCd = -1
        _FindStructure.TangenCd = prmDAT.TangenCd
        _FindStructure.RenNo = prmDAT.RenNo
        Dim ListData As List(Of TC_TANGEN_SYO) = LIST.FindAll(AddressOf Find)
        If ListData.Count = 0 Then
            ' Marks the appended entry as new. The list then holds the caller's object itself.
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            ' The existing entry stays in the list and takes its values from prmDAT through
            ' CopyProperty. When several entries match, only the first is changed.
            ListData(0).CopyProperty(prmDAT)
        End If
    End Sub

    ''' <summary>
    ''' 更新関数
    ''' </summary>
    Public Sub updateM_TANGEN_SYO()
        Try
            ' Runs from the end of the list so that RemoveAt does not shift entries not yet
            ' visited. For example, removing index 2 and then index 1 from three entries leaves
            ' index 0 untouched.
            For i As Integer = Me.LIST.Count - 1 To 0 Step -1
                'データ更新処理
                Me.LIST(i).updateM_TANGEN_SYO(_DB)
                ' The entry is written to the database first and then dropped from memory, so the
                ' list and the table stay in step.
                If Me.LIST(i).DelFlg = 1 Then
                    Me.LIST.RemoveAt(i)
                End If
            Next i
            ' Appended entries sit at the end of the list, so re-sorting restores key order for
            ' later FindData calls.
            Call Sort()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データソート
    ''' </summary>
    Private Sub Sort()
        ' Exchange sort that takes O(n²) comparisons. The order comes entirely from the > operator
        ' of TC_TANGEN_SYO. After pass i, position i holds the smallest remaining entry by that
        ' operator.
        For i As Integer = 0 To LIST.Count - 1
            For j As Integer = i + 1 To LIST.Count - 1
                Dim X = LIST(i)
                Dim Y = LIST(j)
                If X > Y Then
                    LIST(i) = Y
                    LIST(j) = X
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' 指定された学期に属する科目のデータに削除フラグを立てる
    ''' </summary>
    ''' <param name="blnGaki">対象の学期</param>
    ''' <param name="prmSubjectCd">科目コード</param>
    Public Sub SetDeleteFlag(ByVal blnGaki() As Boolean, ByVal prmSubjectCd As Integer)
        ' Passing -1 as the Gaki checks only SubjectCd, so every 学期 of the subject is visited.
        For Each Data As TC_TANGEN_SYO In FindList(-1, prmSubjectCd)
            ' Gaki 0 (held units) is always flagged. Otherwise Gaki 1 reads blnGaki(0), and a Gaki
            ' beyond the array throws. Entries are only flagged here; they leave the list in updateM_TANGEN_SYO.
            If Data.Gaki = 0 OrElse blnGaki(Data.Gaki - 1) Then
                Data.DelFlg = 1
            End If
        Next
    End Sub

End Class
