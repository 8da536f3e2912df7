''' <summary>
''' Loads the M_FUKUNAME names for one teacher, one Nen and the school year in
''' ComShare.GL.clsGlobal.G_Nendo into TC_FUKUNAME items. Callers can look these up by Gaki,
''' SubjectCd and SyukeiCd, merge edits into them, write them back or undo their edits. The
''' constructor runs SelectList, which copies each row of SelectData's query and keeps a snapshot of
''' SyukeiNm in OriginalSyukeiNm. FindList, FindData and SetData store their criteria in the shared
''' _FindStructure before passing Find to List.FindAll, and -1 in any criterion means any value.
''' Reset uses AddFlg and the snapshot to return LIST to its loaded names, while updateM_FUKUNAME
''' writes each item through _DB.
''' </summary>
Public Class LIST_TC_FUKUNAME

    ''' <summary>LIST では</summary>
    Public Property LIST As List(Of TC_FUKUNAME)

    ''' <summary>DB情報</summary>
    Dim _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    '''　特定の教師の集計名を取得
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    ''' <param name="prmTeacherId">対象: 教師ID</param>
    ''' <param name="prmNen">対象: 学年</param>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)

        ' _DB is set before SelectList because SelectData queries through it. Teacher and Nen are
        ' fixed at construction, so the later lookups only narrow by Gaki, SubjectCd and SyukeiCd.
        Try

            '初期処理
            _DB = prmDB

            'データ取得
            SelectList(prmTeacherId, prmNen)

        Catch ex As Exception

            Throw

        End Try
    End Sub

    ''' <summary>
    '''　特定の教師の集計名を取得
    ''' </summary>
    ''' <param name="prmTeacherId">対象: 教師ID</param>
    ''' <param name="prmNen">対象: 学年</param>
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)

        Try

            'Listクリア
            LIST = New List(Of TC_FUKUNAME)

            'データの取得
            Using dt As DataTable = SelectData(prmTeacherId, prmNen)
                'データの反映
                For Each dr As DataRow In dt.Rows

                    Dim dat As New TC_FUKUNAME

                    '取得データのセット
                    dat.TeacherId = dr("TeacherId").ToString()
                    dat.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    dat.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString)
                    dat.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString)
                    dat.SyukeiCd = ComShare.clsUtil.gfncNullDefInt(dr("SyukeiCd").ToString)
                    dat.SyukeiNm = dr("SyukeiNm").ToString()

                    ' This snapshot of the loaded name is what Reset copies back into SyukeiNm.
                    dat.OriginalSyukeiNm = dat.SyukeiNm

                    ' Loaded rows start unflagged, so Reset keeps them and only restores their
                    ' name and clears their flags.
                    dat.AddFlg = 0
                    dat.ModFlg = 0

                    'リストに追加
                    LIST.Add(dat)

                Next
            End Using

        Catch ex As Exception

            Throw

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' 集計名を取得
    ''' </summary>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable

        Try
            Dim dt As DataTable = Nothing

            Dim sbSQL As New System.Text.StringBuilder()

            sbSQL.AppendLine(" SELECT ")
            sbSQL.AppendLine("      TeacherId")
            sbSQL.AppendLine("     ,Nen")
            sbSQL.AppendLine("     ,Gaki")
            sbSQL.AppendLine("     ,SubjectCd")
            sbSQL.AppendLine("     ,SyukeiCd")
            sbSQL.AppendLine("     ,SyukeiNm")
            sbSQL.AppendLine(" FROM ")
            sbSQL.AppendLine("     M_FUKUNAME ")
            sbSQL.AppendLine(" WHERE ")
            ' 0 = 0 is always true, so each filter below can start with AND.
            sbSQL.AppendLine("     0 = 0 ")
            sbSQL.AppendLine(" AND ")
            sbSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            sbSQL.AppendLine(" AND ")
            sbSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sbSQL.AppendLine(" AND ")
            sbSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString))
            ' FindAll keeps LIST's order, so this sort makes FindList return items by Gaki,
            ' SubjectCd and then SyukeiCd. Items later appended by SetData come after them.
            sbSQL.AppendLine(" ORDER BY ")
            sbSQL.AppendLine("      Gaki ")
            sbSQL.AppendLine("     ,SubjectCd ")
            sbSQL.AppendLine("     ,SyukeiCd ")
            dt = _DB.Fill(sbSQL.ToString)

            Return dt


        Catch ex As Exception

            Throw

        Finally

        End Try

    End Function

    ''' <summary>
    '''　特定の学期の集計名を取得
    ''' </summary>
    ''' <param name="prmGaki">対象: 学期</param>
    Public Function FindList(ByVal prmGaki As Integer) As List(Of TC_FUKUNAME)

        Try

            ' Passing -1 as SubjectCd makes Find accept every subject, so this returns all names
            ' for the Gaki; a prmGaki of -1 would widen it to every Gaki.
            Return FindList(prmGaki, -1)

        Catch ex As Exception

            Throw

        End Try
    End Function

    ''' <summary>
    '''　特定の学期・科目の集計名を取得
    ''' </summary>
    ''' <param name="prmGaki">対象: 学期</param>
    ''' <param name="prmSubjectCd">対象: 科目CD</param>
    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of TC_FUKUNAME)

        Try

            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            ' SyukeiCd -1 is the wildcard, so every SyukeiCd under the given Gaki and subject is
            ' returned.
            _FindStructure.SyukeiCd = -1
            Dim retLIST As List(Of TC_FUKUNAME) = LIST.FindAll(AddressOf Find)
            Return retLIST

        Catch ex As Exception

            Throw

        End Try
    End Function

    ''' <summary>
    '''　特定の学期・科目・集計CDの集計名を取得
    ''' </summary>
    ''' <param name="prmGaki">対象: 学期</param>
    ''' <param name="prmSubjectCd">対象: 科目CD</param>
    ''' <param name="prmSyukeiCd">対象: 集計CD</param>
    ''' <returns>条件に合致する最初のデータ</returns>
    Public Function FindData(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmSyukeiCd As Integer) As TC_FUKUNAME

        Try
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.SyukeiCd = prmSyukeiCd
            ' With items (Gaki 2, SubjectCd 5, SyukeiCd 3) and (2, 5, 4), FindData(2, 5, 3) keeps
            ' only the first. FindData(2, 5, 9) finds none and returns a new TC_FUKUNAME that is
            ' not in LIST.
            Dim retLIST As List(Of TC_FUKUNAME) = LIST.FindAll(AddressOf Find)
            If retLIST.Count = 0 Then
                Return New TC_FUKUNAME
            Else
                Return retLIST.Item(0)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>検索用構造体</summary>
    Private Structure FindStructure
        Public Gaki As Integer         '学期
        Public SubjectCd As Integer         '科目コード
        Public SyukeiCd As Integer         '集計コード

    End Structure

    ''' <summary>検索用構造体インスタンス</summary>
    Private _FindStructure As FindStructure

    ''' <summary>
    ''' 検索条件に合致するものを返す
    ''' </summary>
    ''' <param name="x">LIST(Of TC_FUKUNAME)</param>
    ''' <returns>合致するものを返す</returns>
    Private Function Find(ByVal x As TC_FUKUNAME) As Boolean
        Try
            ' Each level passes when the field equals the criterion or the criterion is -1. For
            ' example, criteria (2, -1, -1) accept an item (2, 5, 3) but reject (1, 5, 3) at the
            ' first test.
            If x.Gaki = _FindStructure.Gaki OrElse _FindStructure.Gaki = -1 Then
                If x.SubjectCd = _FindStructure.SubjectCd OrElse _FindStructure.SubjectCd = -1 Then
                    If x.SyukeiCd = _FindStructure.SyukeiCd OrElse _FindStructure.SyukeiCd = -1 Then
                        Return True
                    End If
                End If
            End If
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' データセット（追加・更新）
    ''' </summary>
    ''' <param name="prmDAT">TC_FUKUNAME</param>
    Public Sub SetData(ByVal prmDAT As TC_FUKUNAME)
        ' The key is Gaki, SubjectCd and SyukeiCd only, and TeacherId and Nen are not compared. A
        ' -1 in any of prmDAT's key fields acts as a wildcard and matches the first item that fits
        ' the rest.
        _FindStructure.Gaki = prmDAT.Gaki
        _FindStructure.SubjectCd = prmDAT.SubjectCd
        _FindStructure.SyukeiCd = prmDAT.SyukeiCd

        Dim prmLIST As List(Of TC_FUKUNAME) = LIST.FindAll(AddressOf Find)

        ' With no match, prmDAT itself is appended with AddFlg = 1, which Reset later removes.
        ' Otherwise CopyProperty is called on the first match with prmDAT.
        If prmLIST.Count = 0 Then
            '該当データがない場合は追加
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            prmLIST.Item(0).CopyProperty(prmDAT)
        End If

    End Sub

    ''' <summary>
    ''' 更新
    ''' </summary>
    Public Sub updateM_FUKUNAME()
        Try

            Dim i As Integer
            ' Walking backward keeps RemoveAt from shifting unvisited items. An item leaves LIST
            ' only if its DelFlg is 1 after its own update; a failure stops the loop with lower
            ' indexes unwritten.
            For i = LIST.Count - 1 To 0 Step -1
                LIST(i).updateM_FUKUNAME(_DB)
                If LIST(i).DelFlg = 1 Then
                    LIST.RemoveAt(i)
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 修正した項目をリセットする
    ''' </summary>
    Public Sub Reset()

        ' Walking backward lets added items be removed without skipping the next one. Only
        ' SyukeiNm is restored from the snapshot, and any other field changed through SetData
        ' keeps its edited value while ModFlg and DelFlg are cleared.
        For i As Integer = LIST.Count - 1 To 0 Step -1
            If LIST(i).AddFlg = 1 Then
                '追加された項目を削除
                LIST.RemoveAt(i)
            Else
                LIST(i).SyukeiNm = LIST(i).OriginalSyukeiNm
                LIST(i).ModFlg = 0
                LIST(i).DelFlg = 0
            End If
        Next


    End Sub

End Class
