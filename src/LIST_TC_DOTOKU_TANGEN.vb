''' <summary>
''' Loads one teacher's rows of M_DOTOKU_TANGEN for a school year and the global grade G_Nen into
''' LIST, then lets callers edit that in-memory list before writing it back. SetData merges an item
''' into LIST by DotokuCd and KyozaiCd, or appends it with AddFlg = 1. SetDefaultData reads a
''' default set from the S_DOTOKU tables and passes each row through SetData. SetAllDeleteFlag only
''' flags items; updateM_DOTOKU_TANGEN saves every item through the item's own method, drops the
''' flagged ones and re-sorts. LIST is Nothing until the constructor has loaded it, and a Gaki of 9
''' stands for every term.
''' </summary>
Public Class LIST_TC_DOTOKU_TANGEN
    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   プロパティ LIST : TC_DOTOKU_TANGENクラスのリスト
    ''' </summary>
    '''-----------------------------------------------------------------------
    Public Property LIST As List(Of TC_DOTOKU_TANGEN) = Nothing

    ''' <summary>
    ''' Used only by SelectData during construction; the later write and default-load methods take
    ''' their own prmDB.
    ''' </summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' 0 means no year was passed, so SelectData filters on the global G_Nendo instead.
    ''' </summary>
    Private _Nendo As Integer = 0

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   メソッド New : コンストラクタ・DBよりデータを取得する
    ''' </summary>
    ''' <param name="prmDB">
    '''     DB
    ''' </param>
    ''' <param name="prmNendo">
    '''     年度
    ''' </param>
    '''-----------------------------------------------------------------------
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String,
                   Optional ByVal prmNendo As Integer = 0)

        Try
            _DB = prmDB
            _Nendo = prmNendo
            ' Every public method enumerates LIST, and LIST is only created inside SelectList, so
            ' the load has to happen here; a failed query is rethrown out of New.
            Call SelectList(prmTeacherId)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   メソッド SelectList : DBよりデータを取得する
    ''' </summary>
    '''-----------------------------------------------------------------------
    Private Sub SelectList(ByVal prmTeacherId As String)

        Try
            ' LIST is created before the query runs, so a query with no rows leaves LIST empty
            ' instead of Nothing.
            Me.LIST = New List(Of TC_DOTOKU_TANGEN)

            ' The DataTable is only needed while its rows are copied into items, so Using disposes
            ' it once the loop ends.
            Using dataTable As DataTable = SelectData(prmTeacherId)

                '取得したデータをデータクラスへ格納する
                For Each DBRow As DataRow In dataTable.Rows
                    Dim AddData As New TC_DOTOKU_TANGEN
                    With AddData
                        .TeacherId = DBRow.Item("TeacherId").ToString
                        ' Numeric columns go through ToString and then gfncNullDefInt, while text
                        ' columns keep ToString, which turns a DBNull into an empty string.
                        .Nen = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("Nen").ToString)
                        .Gaki = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("Gaki").ToString)
                        .DotokuCd = DBRow.Item("DotokuCd").ToString
                        .KyozaiCd = DBRow.Item("KyozaiCd").ToString
                        .KyozaiNm = DBRow.Item("KyozaiNm").ToString
                        .ShitenCd = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("ShitenCd").ToString)
                        .ShitenNm = DBRow.Item("ShitenNm").ToString
                        .NaiyoCd = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("NaiyoCd").ToString)
                        .NaiyoNm = DBRow.Item("NaiyoNm").ToString
                        .Nerai = DBRow.Item("Nerai").ToString
                        .JisakuFlg = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("JisakuFlg").ToString)
                        .HoryuFlg = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("HoryuFlg").ToString)
                        .SortNo = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("SortNo").ToString)
                        ' The loaded term and order are kept apart from Gaki and SortNo so that
                        ' ResetSortNo can later restore them after the user has moved items.
                        .OriginalGaki = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("OriginalGaki").ToString)
                        .OriginalSortNo = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("OriginalSortNo").ToString)
                    End With
                    '取得データをコレクションへADD
                    Me.LIST.Add(AddData)
                Next

            End Using

        Catch ex As Exception
            Throw
        End Try

    End Sub

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   メソッド SelectData : DBよりデータを取得する
    ''' </summary>
    '''-----------------------------------------------------------------------
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable

        Try
            Dim ret As DataTable = Nothing

            '構文作成
            Dim sbSQL As New System.Text.StringBuilder
            sbSQL.AppendLine(" SELECT ")
            sbSQL.AppendLine("      TeacherId ")
            sbSQL.AppendLine("     ,Nen ")
            sbSQL.AppendLine("     ,Gaki ")
            sbSQL.AppendLine("     ,DotokuCd ")
            sbSQL.AppendLine("     ,KyozaiCd ")
            sbSQL.AppendLine("     ,KyozaiNm ")
            sbSQL.AppendLine("     ,ShitenCd ")
            sbSQL.AppendLine("     ,ShitenNm ")
            sbSQL.AppendLine("     ,NaiyoCd ")
            sbSQL.AppendLine("     ,NaiyoNm ")
            sbSQL.AppendLine("     ,Nerai ")
            sbSQL.AppendLine("     ,JisakuFlg")
            sbSQL.AppendLine("     ,HoryuFlg")
            sbSQL.AppendLine("     ,SortNo")
            sbSQL.AppendLine("     ,OriginalGaki")
            sbSQL.AppendLine("     ,OriginalSortNo")
            sbSQL.AppendLine(" FROM ")
            sbSQL.AppendLine("     M_DOTOKU_TANGEN")
            sbSQL.AppendLine(" WHERE ")
            ' "0 = 0" is always true, so each later condition can start with AND whether or not
            ' the TeacherId filter is added.
            sbSQL.AppendLine("     0 = 0 ")

            ' When the teacher id is Nothing or empty, no teacher filter is added and rows of
            ' every teacher for that year and grade are returned.
            If Not String.IsNullOrEmpty(prmTeacherId) Then
                sbSQL.AppendLine(" AND ")
                sbSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            End If

            sbSQL.AppendLine(" AND ")
            If _Nendo = 0 Then
                sbSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            Else
                sbSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(_Nendo.ToString))
            End If

            sbSQL.AppendLine(" AND")
            ' The grade is always taken from the global G_Nen; the constructor has no parameter
            ' for it.
            sbSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nen.ToString))

            ' Sort uses the same first two keys, Gaki then SortNo, but it has no KyozaiCd
            ' tie-break, so ties may be ordered differently after a Sort call.
            sbSQL.AppendLine(" ORDER BY ")
            sbSQL.AppendLine("      Gaki ")
            sbSQL.AppendLine("     ,SortNo ")
            sbSQL.AppendLine("     ,KyozaiCd ")

            'SQL実行
            ret = _DB.Fill(sbSQL.ToString)

            Return ret

        Catch ex As Exception
            Throw
        End Try

    End Function

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   メソッド PickupByGaki : 学期指定でリストを取得する
    ''' </summary>
    ''' <param name="prmGaki">
    '''   学期
    ''' </param>
    ''' <returns>
    '''   取得リスト
    ''' </returns>
    '''-----------------------------------------------------------------------
    Public Function PickupByGaki(ByVal prmGaki As Integer) As List(Of TC_DOTOKU_TANGEN)

        Dim ret = New List(Of TC_DOTOKU_TANGEN)

        For Each dat As TC_DOTOKU_TANGEN In LIST
            ' 9 works as a wildcard: with prmGaki = 9, items of every term are returned. Any other
            ' value returns only items whose Gaki equals it.
            If (dat.Gaki = prmGaki OrElse prmGaki = 9) Then
                ret.Add(dat)
            End If
        Next

        Return ret
    End Function

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   メソッド SetData : リストにデータをセットする
    ''' </summary>
    ''' <param name="prmDAT">
    '''   データ
    ''' </param>
    '''-----------------------------------------------------------------------
    Public Sub SetData(ByVal prmDAT As TC_DOTOKU_TANGEN)

        Dim Match As Boolean = False

        For Each dat As TC_DOTOKU_TANGEN In LIST
            ' The match key is DotokuCd plus KyozaiCd. Exit For means only the first matching item
            ' is updated.
            If dat.DotokuCd = prmDAT.DotokuCd AndAlso
                dat.KyozaiCd = prmDAT.KyozaiCd Then
                ' TeacherId, Nen, KyozaiNm, AddFlg and the Original values of the matched item are
                ' left as they were; only the editable fields and DelFlg are copied.
                dat.Gaki = prmDAT.Gaki
                dat.ShitenCd = prmDAT.ShitenCd
                dat.ShitenNm = prmDAT.ShitenNm
                dat.NaiyoCd = prmDAT.NaiyoCd
                dat.NaiyoNm = prmDAT.NaiyoNm
                dat.Nerai = prmDAT.Nerai
                dat.HoryuFlg = prmDAT.HoryuFlg
                dat.JisakuFlg = prmDAT.JisakuFlg
                dat.SortNo = prmDAT.SortNo
                dat.DelFlg = prmDAT.DelFlg
                Match = True
                Exit For
            End If
        Next

        ' With no match, the passed object itself is marked with AddFlg = 1 and appended to the
        ' end of LIST, which leaves LIST out of order until Sort runs.
        If Not Match Then
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        End If

    End Sub

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   メソッド SetAllDeleteFlag : 指定した学期のデータをすべて削除対象とする
    ''' </summary>
    ''' <param name="prmGaki">
    '''   学期
    ''' </param>
    '''-----------------------------------------------------------------------
    Public Sub SetAllDeleteFlag(ByVal prmGaki As Integer)

        ' Because PickupByGaki is used, prmGaki = 9 flags every item. The items stay in LIST until
        ' updateM_DOTOKU_TANGEN removes them.
        For Each dat As TC_DOTOKU_TANGEN In PickupByGaki(prmGaki)
            dat.DelFlg = 1
        Next

    End Sub

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   メソッド SetDefaultData : データをセットする
    ''' </summary>
    '''-----------------------------------------------------------------------
    Public Sub SetDefaultData(ByVal prmDB As ComLib.DB.clsDB, ByVal prmDotokuCd As String,
                              ByVal prmGakisei As Integer, ByVal prmGaki As Integer)

        '構文作成
        Dim sbSQL As New System.Text.StringBuilder
        ' Joins S_DOTOKU_KOUSEI to the unit, viewpoint and content tables for one DotokuCd and
        ' Gakisei. A prmGaki of 9 leaves out the term filter. Ordering by Gaki and then RenNo sets
        ' the SortNo numbering in the loop below.
        With sbSQL
            .AppendLine(" SELECT")
            .AppendLine("     D.DotokuCd")
            .AppendLine("    ,D.Gaki")
            .AppendLine("    ,D.KyozaiCd")
            .AppendLine("    ,A.KyozaiNm")
            .AppendLine("    ,A.ShitenCd")
            .AppendLine("    ,B.ShitenNm")
            .AppendLine("    ,A.NaiyoCd")
            .AppendLine("    ,C.NaiyoNm")
            .AppendLine("    ,A.Nerai")
            .AppendLine("    ,A.JisakuFlg")
            .AppendLine(" FROM")
            .AppendLine("     S_DOTOKU_KOUSEI D")
            .AppendLine(" INNER JOIN")
            .AppendLine("     S_DOTOKU_TANGEN A")
            .AppendLine(" ON")
            .AppendLine("     D.Nendo = A.Nendo")
            .AppendLine(" AND")
            .AppendLine("     D.DotokuCd = A.DotokuCd")
            .AppendLine(" AND")
            .AppendLine("     D.KyozaiCd = A.KyozaiCd")
            .AppendLine(" INNER JOIN")
            .AppendLine("     S_DOTOKU_SHITEN B")
            .AppendLine(" ON")
            .AppendLine("     D.Nendo = B.Nendo")
            .AppendLine(" AND")
            .AppendLine("     D.DotokuCd = B.DotokuCd")
            .AppendLine(" AND")
            .AppendLine("     A.ShitenCd = B.ShitenCd")
            .AppendLine(" INNER JOIN")
            .AppendLine("     S_DOTOKU_NAIYO C")
            .AppendLine(" ON")
            .AppendLine("     D.Nendo = C.Nendo")
            .AppendLine(" AND")
            .AppendLine("     D.DotokuCd = C.DotokuCd")
            .AppendLine(" AND")
            .AppendLine("     A.ShitenCd = C.ShitenCd")
            .AppendLine(" AND")
            .AppendLine("     A.NaiyoCd = C.NaiyoCd")
            .AppendLine(" WHERE")
            ' The year comes from the global G_Nendo, not from the year passed to the constructor.
            .AppendLine("     D.Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            .AppendLine(" AND")
            .AppendLine("     D.DotokuCd = " & ComShare.clsUtil.gfncNullCnvStr(prmDotokuCd))
            .AppendLine(" AND")
            .AppendLine("     D.Gakisei = " & ComShare.clsUtil.gfncNullCnvInt(prmGakisei.ToString))
            If prmGaki <> 9 Then
                .AppendLine(" AND")
                .AppendLine("     D.Gaki = " & ComShare.clsUtil.gfncNullCnvInt(prmGaki.ToString))
            End If
            .AppendLine(" ORDER BY")
            .AppendLine("     D.Gaki")
            .AppendLine("    ,D.RenNo")
        End With

        ' SortNo restarts at 1 each time Gaki changes. For example, rows with Gaki 1, 1, 2 get
        ' SortNo 1, 2, 1. iGaki starts at 0, so a first row with Gaki 0 does not reset the
        ' counter, but the counter is already 1 at that point.
        Dim iSortNo = 1
        Dim iGaki = 0

        Using dt As DataTable = prmDB.Fill(sbSQL.ToString)
            For Each DBRow As DataRow In dt.Rows
                Dim dat As New TC_DOTOKU_TANGEN
                With dat
                    ' TeacherId and Nen come from the globals rather than from the query.
                    .TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                    .Nen = ComShare.GL.clsGlobal.G_Nen
                    .DotokuCd = DBRow.Item("DotokuCd").ToString
                    .Gaki = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("Gaki").ToString)
                    .KyozaiCd = DBRow.Item("KyozaiCd").ToString
                    .KyozaiNm = DBRow.Item("KyozaiNm").ToString
                    .ShitenCd = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("ShitenCd").ToString)
                    .ShitenNm = DBRow.Item("ShitenNm").ToString
                    .NaiyoCd = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("NaiyoCd").ToString)
                    .NaiyoNm = DBRow.Item("NaiyoNm").ToString
                    .Nerai = DBRow.Item("Nerai").ToString
                    .JisakuFlg = ComShare.clsUtil.gfncNullDefInt(DBRow.Item("JisakuFlg").ToString)
                    ' HoryuFlg and DelFlg are set to 0, so when SetData copies them onto an
                    ' existing match, that item loses any earlier SetAllDeleteFlag mark and a hold
                    ' flag it had.
                    .HoryuFlg = 0
                    If .Gaki <> iGaki Then
                        iSortNo = 1
                        iGaki = .Gaki
                    End If
                    .SortNo = iSortNo
                    .OriginalGaki = .Gaki
                    .OriginalSortNo = iSortNo
                    .DelFlg = 0
                End With
                ' For an existing match, SetData keeps that item's OriginalGaki and
                ' OriginalSortNo, so the numbers computed here only take effect for appended
                ' items.
                SetData(dat)
                iSortNo += 1
            Next
        End Using

    End Sub

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   メソッド updateM_DOTOKU_TANGEN : データを更新する
    ''' </summary>
    '''-----------------------------------------------------------------------
    Public Sub updateM_DOTOKU_TANGEN(ByVal prmDB As ComLib.DB.clsDB)

        ' The loop runs backward so that RemoveAt only shifts items that have already been
        ' visited. Each item's own update runs before its DelFlg is checked, so flagged items are
        ' also passed to the database before they are dropped from LIST.
        For iCnt As Integer = LIST.Count - 1 To 0 Step -1
            LIST(iCnt).updateM_DOTOKU_TANGEN(prmDB)
            If LIST(iCnt).DelFlg = 1 Then
                LIST.RemoveAt(iCnt)
            End If
        Next

        ' Items appended by SetData sit at the end of LIST, so the list is ordered again after the
        ' write.
        Call Sort()

    End Sub

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   メソッド Sort : ソート
    ''' </summary>
    '''-----------------------------------------------------------------------
    Public Sub Sort()

        ' Exchange sort on Gaki, then SortNo, that compares each position with every later one.
        ' For example, (Gaki, SortNo) values (2,1), (1,3), (1,2) become (1,2), (1,3), (2,1).
        For i As Integer = 0 To LIST.Count - 1
            For j As Integer = i + 1 To LIST.Count - 1
                ' Both items are read again on every pass because LIST(i) may have been swapped in
                ' an earlier step of the inner loop.
                Dim dat1 As TC_DOTOKU_TANGEN = LIST(i)
                Dim dat2 As TC_DOTOKU_TANGEN = LIST(j)
                If dat1.Gaki > dat2.Gaki Then
                    LIST(i) = dat2
                    LIST(j) = dat1
                ElseIf dat1.Gaki = dat2.Gaki Then
                    If dat1.SortNo > dat2.SortNo Then
                        LIST(i) = dat2
                        LIST(j) = dat1
                    End If
                End If
            Next
        Next

    End Sub

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   メソッド ResetSortNo : ソート順を初期化
    ''' </summary>
    '''-----------------------------------------------------------------------
    Public Sub ResetSortNo()

        ' Term and order are restored from the Original values. Self-made items (JisakuFlg = 1)
        ' get 10000 added, so an item with original 3 becomes 10003 and sorts after the standard
        ' items of its term while originals stay below 10000.
        For Each dat As TC_DOTOKU_TANGEN In LIST
            If dat.JisakuFlg <> 1 Then
                dat.SortNo = dat.OriginalSortNo
            Else
                dat.SortNo = dat.OriginalSortNo + 10000
            End If
            dat.Gaki = dat.OriginalGaki
        Next
        Call Sort()

    End Sub

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   メソッド GetJisakuKyozaiCd : 自作の最大値+1を返す
    ''' </summary>
    ''' <returns>
    '''   自作の最大値+1
    ''' </returns>
    '''-----------------------------------------------------------------------
    Public Function GetJisakuKyozaiCd() As Integer

        ' Returns the highest OriginalSortNo among self-made items plus 1, or 1 when there are
        ' none. For example, originals 1 and 4 give 5. Items flagged for deletion are still
        ' counted.
        Dim ret = 0

        For Each dat As TC_DOTOKU_TANGEN In LIST
            If dat.JisakuFlg <> 1 Then
                Continue For
            Else
                If dat.OriginalSortNo > ret Then
                    ret = dat.OriginalSortNo
                End If
            End If
        Next

        Return ret + 1
    End Function

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   メソッド CheckJisaku : 自作のみで構成されているかどうか
    ''' </summary>
    ''' <returns>
    '''   自作のみならTrue
    ''' </returns>
    '''-----------------------------------------------------------------------
    Public Function CheckJisaku() As Boolean

        ' An empty list returns False rather than counting as made up only of self-made items.
        If LIST.Count = 0 Then
            Return False
        End If

        For Each dat As TC_DOTOKU_TANGEN In LIST
            ' Flagged items are skipped, so any live item that is not self-made gives False. If
            ' every item is flagged, the result is True.
            If dat.DelFlg <> 1 AndAlso dat.JisakuFlg <> 1 Then
                Return False
            End If
        Next

        Return True
    End Function

End Class
