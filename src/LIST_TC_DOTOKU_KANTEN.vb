' Holds one teacher's M_DOTOKU_KANTEN rows for the global Nen as TC_DOTOKU_KANTEN entries, loaded
' in SortNo, RenNo order and edited in memory before being written back. The Nendo used for
' loading is the constructor's optional prmNendo, or the global G_Nendo when that is 0.
' SetAllDeleteFlag marks every entry with DelFlg 1, and SetData unflags a matching entry or
' appends a new one with AddFlg 1. SetDefaltData replaces the whole list with up to three
' defaults. updateM_DOTOKU_KANTEN lets each entry write itself, drops flagged entries and re-sorts
' by SortNo.
Imports ComShare.clsUtil
Imports ComShare.GL

Public Class LIST_TC_DOTOKU_KANTEN
    ''' <summary>プロパティ</summary>
    Public Property LIST As List(Of TC_DOTOKU_KANTEN)

    ''' <summary>プライベート変数</summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' 0 means SelectData uses clsGlobal.G_Nendo; any other value is used as the Nendo directly.
    ''' </summary>
    Private _Nendo As Integer = 0

#Region "初期処理"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param> 
    ''' <param name="prmTeacherId">担当者ID</param> 
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, Optional ByVal prmNendo As Integer = 0)

        Try
            ' DBオブジェクトを保持する
            _DB = prmDB

            ' _Nendo must be set before SelectList runs, because SelectData reads it to build the
            ' Nendo condition.
            _Nendo = prmNendo
            '特訓枠情報を取得
            SelectList(prmTeacherId)

        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' リストデータ取得
    ''' </summary>
    ''' <param name="prmTeacherId">担当者ID</param>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String)

        Try
            ' リストを初期化する
            LIST = New List(Of TC_DOTOKU_KANTEN)

            '特訓枠情報を取得
            Dim DT As DataTable
            DT = SelectData(prmTeacherId)

            'TC_DOTOKU_KANTENへの転記
            Using DT
                For Each DR As DataRow In DT.Rows
                    Dim DAT As New TC_DOTOKU_KANTEN
                    DAT.TeacherId = DR("TeacherId").ToString
                    DAT.Nen = gfncNullDefInt(DR("Nen").ToString)
                    ' A NULL numeric column reaches gfncNullDefInt as an empty string, since
                    ' DBNull.ToString returns an empty string.
                    DAT.RenNo = gfncNullDefInt(DR("RenNo").ToString)
                    DAT.KantenNm = DR("KantenNm").ToString
                    DAT.SortNo = gfncNullDefInt(DR("SortNo").ToString)
                    LIST.Add(DAT)
                Next
            End Using

        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' 登録済データ取得
    ''' </summary>
    ''' <param name="prmTeacherId">担当者ID</param>
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable

        Try

            Dim DT As DataTable = Nothing

            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      TeacherId ")
            SQL.AppendLine("     ,Nen ")
            SQL.AppendLine("     ,RenNo ")
            SQL.AppendLine("     ,KantenNm ")
            SQL.AppendLine("     ,SortNo ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_DOTOKU_KANTEN")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            ' 0 = 0 lets each condition start with AND, and an empty prmTeacherId loads rows for
            ' every teacher.
            If Not String.IsNullOrEmpty(prmTeacherId) Then
                SQL.AppendLine(" AND ")
                SQL.AppendLine("     TeacherId = " & gfncNullCnvStr(prmTeacherId))
            End If
            SQL.AppendLine(" AND ")
            ' Example: built with prmNendo 0, the query uses the global G_Nendo; built with a
            ' nonzero prmNendo, it uses that value. Nen always comes from the global G_Nen.
            If _Nendo = 0 Then
                SQL.AppendLine("     Nendo = " & gfncNullCnvInt(clsGlobal.G_Nendo.ToString))
            Else
                SQL.AppendLine("     Nendo = " & gfncNullCnvInt(_Nendo.ToString))
            End If
            SQL.AppendLine(" AND")
            SQL.AppendLine("     Nen = " & gfncNullCnvInt(clsGlobal.G_Nen.ToString))
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      SortNo ")
            SQL.AppendLine("     ,RenNo ")

            'SQL実行
            DT = _DB.Fill(SQL.ToString)

            '戻り値セット
            Return DT

        Catch ex As Exception
            Throw
        End Try

    End Function
#End Region

#Region "レコード操作"
    ''' <summary>
    ''' データのセット
    ''' </summary>
    ''' <param name="prmDAT">コマ情報データ</param> 
    ''' <remarks></remarks>
    Public Sub SetData(ByVal prmDAT As TC_DOTOKU_KANTEN)

        '学期内にデータがあるか否かチェック
        Dim flgFind As Boolean = False
        ' The match key is Nen and RenNo. The first match gets the new KantenNm and DelFlg 0, and
        ' its SortNo is left unchanged.
        For Each DAT As TC_DOTOKU_KANTEN In LIST
            '一致するﾃﾞｰﾀがある場合は、コントロールデータを更新する
            If DAT.Nen = prmDAT.Nen _
            AndAlso DAT.RenNo = prmDAT.RenNo Then
                '名称セット
                DAT.KantenNm = prmDAT.KantenNm
                '削除フラグセット
                DAT.DelFlg = 0
                flgFind = True
                Exit For
            End If
        Next

        '一致するデータがない場合は、新規追加
        If flgFind = False Then
            '新規追加フラグセット
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        End If

    End Sub
    ''' <summary>
    ''' 表示中のデータに削除フラグをセット
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetAllDeleteFlag()

        ' Every entry is flagged. Those a later SetData call matches are unflagged, and the rest
        ' are removed by updateM_DOTOKU_KANTEN.
        For Each DAT As TC_DOTOKU_KANTEN In LIST
            DAT.DelFlg = 1
        Next

    End Sub
    ''' <summary>
    ''' デフォルトデータのセット
    ''' </summary>
    ''' <param name="prmFX_DOTOKU_KANTEN">FX_DOTOKU_KANTENオブジェクト</param> 
    ''' <remarks></remarks>
    Public Sub SetDefaltData(ByVal prmFX_DOTOKU_KANTEN As ComTangen.LIST_FX_DOTOKU_KANTEN)

        '新規に行う為クリアに換える。
        LIST.Clear()


        ' Because LIST was just cleared, loaded entries are discarded rather than flagged, so the
        ' save only sees these defaults. Sort numbers the copies 1, 2, 3 in source order, and Cnt
        ' stops after the third, so a five-entry source yields SortNo 1 to 3. SetData appends each
        ' copy unless an earlier copy already has the same RenNo.
        Dim Sort As Integer = 1
        Dim Cnt As Integer = 0
        For Each DAT As ComTangen.FX_DOTOKU_KANTEN In prmFX_DOTOKU_KANTEN.LIST
            '特訓方法をセット
            Dim DT_DKTN As New TC_DOTOKU_KANTEN
            DT_DKTN.TeacherId = clsGlobal.G_TeacherId
            DT_DKTN.Nen = clsGlobal.G_Nen
            DT_DKTN.RenNo = DAT.RenNo
            DT_DKTN.KantenNm = DAT.KantenNm
            DT_DKTN.SortNo = Sort
            SetData(DT_DKTN)
            Sort += 1
            '3件に達したらBreak
            Cnt += 1
            If Cnt = 3 Then
                Exit For
            End If
        Next

    End Sub
#End Region

#Region "DB登録関連"
    ''' <summary>
    ''' 特訓方法を追加更新する
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param> 
    ''' <remarks></remarks>
    Public Sub updateM_DOTOKU_KANTEN(ByVal prmDB As ComLib.DB.clsDB)

        'レコード単位でデータ更新
        For Index = LIST.Count - 1 To 0 Step -1
            ' Backward iteration keeps indexes valid across RemoveAt, and each entry's update runs
            ' before its DelFlg is checked.
            LIST(Index).updateM_DOTOKU_KANTEN(prmDB)

            '画面上で削除されているレコードをリストから削除
            If LIST(Index).DelFlg = 1 Then
                LIST.RemoveAt(Index)
            End If
        Next Index

        ' This exchange sort compares SortNo only, so ties are not broken by RenNo. Example:
        ' SortNo 3, 1, 2 becomes 1, 3, 2 after the first pass and 1, 2, 3 after the second.
        For i As Integer = 0 To LIST.Count - 1
            For j = i + 1 To LIST.Count - 1
                Dim dat1 As TC_DOTOKU_KANTEN = LIST(i)
                Dim dat2 As TC_DOTOKU_KANTEN = LIST(j)
                If dat1.SortNo > dat2.SortNo Then
                    LIST(i) = dat2
                    LIST(j) = dat1
                End If
            Next
        Next

    End Sub
#End Region

#Region "その他"
    ''' <summary>
    ''' RenNoの最大数を取得
    ''' </summary>
    ''' <param name="prmGaki">学期</param> 
    ''' <remarks></remarks>
    Public Function GetMaxRenNo(ByVal prmGaki As Integer) As Integer

        '返り値
        Dim RTN As Integer = 1

        ' Every entry in LIST is scanned. The result is one more than the largest RenNo, or 1 when
        ' none is 1 or higher. Example: RenNo 2 and 7 give 8.
        For Each DAT As TC_DOTOKU_KANTEN In LIST
            If DAT.RenNo >= RTN Then
                RTN = DAT.RenNo + 1
            End If
        Next

        Return RTN

    End Function
#End Region

End Class
