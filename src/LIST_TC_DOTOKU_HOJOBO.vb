' Loads one teacher's M_DOTOKU_HOJOBO rows for the global Nendo and Nen into a list of
' TC_DOTOKU_HOJOBO entries, lets a screen edit that list one Gaki at a time, and writes it back.
' The constructor stores the clsDB and fills LIST through SelectList, which copies the DataTable
' built by SelectData. Edits use flags rather than removal. SetAllDeleteFlag marks a Gaki's
' entries with DelFlg 1. SetData, which SetDefaltData also uses, either clears that flag on a
' matching entry or appends a new one with AddFlg 1. updateM_DOTOKU_HOJOBO then lets every entry
' write itself, drops flagged entries and restores SortNo, RenNo order.
Imports ComShare.clsUtil
Imports ComShare.GL

Public Class LIST_TC_DOTOKU_HOJOBO
    ''' <summary>プロパティ</summary>
    Public Property LIST As List(Of TC_DOTOKU_HOJOBO)

    ''' <summary>プライベート変数</summary>
    Private _DB As ComLib.DB.clsDB = Nothing

#Region "初期処理"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param> 
    ''' <param name="prmTeacherId">担当者ID</param> 
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String)

        Try
            ' DBオブジェクトを保持する
            _DB = prmDB

            '特訓枠情報を取得
            SelectList(prmTeacherId)

        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace, and nothing is cleaned up on
            ' the way out.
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
            LIST = New List(Of TC_DOTOKU_HOJOBO)

            '特訓枠情報を取得
            Dim DT As DataTable
            ' SelectData returns a new table on each call, and the Using block below disposes it
            ' once its rows are copied into LIST.
            DT = SelectData(prmTeacherId)

            'TC_DOTOKU_HOJOBOへの転記
            Using DT
                For Each DR As DataRow In DT.Rows
                    Dim DAT As New TC_DOTOKU_HOJOBO
                    DAT.TeacherId = DR("TeacherId").ToString
                    ' Numeric columns are converted from their string form, where a DBNull value
                    ' has already become an empty string before gfncNullDefInt sees it.
                    DAT.Nen = gfncNullDefInt(DR("Nen").ToString)
                    DAT.Gaki = gfncNullDefInt(DR("Gaki").ToString)
                    DAT.RenNo = gfncNullDefInt(DR("RenNo").ToString)
                    DAT.HyokaNm = DR("HyokaNm").ToString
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
            SQL.AppendLine("     ,Gaki ")
            SQL.AppendLine("     ,RenNo ")
            SQL.AppendLine("     ,HyokaNm ")
            SQL.AppendLine("     ,SortNo ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_DOTOKU_HOJOBO")
            SQL.AppendLine(" WHERE ")
            ' 0 = 0 is always true, so each later condition can start with AND whether or not the
            ' TeacherId filter is added.
            SQL.AppendLine("     0 = 0 ")
            ' An empty or Nothing prmTeacherId skips the TeacherId filter, so rows for every
            ' teacher in the current Nendo and Nen are loaded.
            If Not String.IsNullOrEmpty(prmTeacherId) Then
                SQL.AppendLine(" AND ")
                SQL.AppendLine("     TeacherId = " & gfncNullCnvStr(prmTeacherId))
            End If
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & gfncNullCnvInt(clsGlobal.G_Nendo.ToString))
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
    Public Sub SetData(ByVal prmDAT As TC_DOTOKU_HOJOBO)

        '学期内にデータがあるか否かチェック
        Dim flgFind As Boolean = False
        ' The match key is Nen, Gaki and RenNo; TeacherId and SortNo are not compared, and only
        ' the first match is updated. Example: an entry with Nen 1, Gaki 2 and RenNo 3 that
        ' SetAllDeleteFlag set to DelFlg 1 gets the new HyokaNm and DelFlg 0, so the save keeps
        ' it.
        For Each DAT As TC_DOTOKU_HOJOBO In LIST
            '一致するﾃﾞｰﾀがある場合は、コントロールデータを更新する
            If DAT.Nen = prmDAT.Nen _
            AndAlso DAT.Gaki = prmDAT.Gaki _
            AndAlso DAT.RenNo = prmDAT.RenNo Then
                '名称セット
                DAT.HyokaNm = prmDAT.HyokaNm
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
            ' The passed object itself is appended, so later changes the caller makes to prmDAT
            ' also show in LIST.
            LIST.Add(prmDAT)
        End If

    End Sub
    ''' <summary>
    ''' 表示中のデータに削除フラグをセット
    ''' </summary>
    ''' <param name="prmGaki">学期</param> 
    ''' <remarks></remarks>
    Public Sub SetAllDeleteFlag(ByVal prmGaki As Integer)

        ' Entries are marked, not removed. Those a later SetData call matches lose the flag again,
        ' and the rest are removed by updateM_DOTOKU_HOJOBO.
        For Each DAT As TC_DOTOKU_HOJOBO In PickupByGaki(prmGaki)
            DAT.DelFlg = 1
        Next

    End Sub
    ''' <summary>
    ''' デフォルトデータのセット
    ''' </summary>
    ''' <param name="strDotokuCd">特訓コード</param> 
    ''' <param name="prmGaki">学期</param> 
    ''' <param name="prmSY">SYオブジェクト</param> 
    ''' <remarks></remarks>
    Public Sub SetDefaltData(ByVal strDotokuCd As String, ByVal prmGaki As Integer, ByVal prmSY As ComSys.SY)

        '特訓方法をセット
        For Each DAT As ComSys.SY_DOTOKU_HOJOBO In prmSY.L_SY_DOTOKU_HOJOBO.LIST
            ' Only SY entries for strDotokuCd are copied, limited to prmGaki unless prmGaki is 9,
            ' which takes every Gaki. Each copy keeps the Gaki of its SY entry.
            If DAT.DotokuCd = strDotokuCd _
            AndAlso (DAT.Gaki = prmGaki OrElse prmGaki = 9) Then
                '名称が空でない場合、転記
                If Not String.IsNullOrEmpty(DAT.HyokaNm) Then
                    ' Each copy goes through SetData, so an existing entry with the same Nen, Gaki
                    ' and RenNo is renamed and unflagged instead of duplicated. SortNo is not set
                    ' here.
                    Dim DT_DH As New TC_DOTOKU_HOJOBO
                    DT_DH.TeacherId = clsGlobal.G_TeacherId
                    DT_DH.Gaki = DAT.Gaki
                    DT_DH.Nen = clsGlobal.G_Nen
                    DT_DH.RenNo = DAT.RenNo
                    DT_DH.HyokaNm = DAT.HyokaNm
                    SetData(DT_DH)
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' データの抽出
    ''' </summary>
    ''' <param name="prmGaki">学期</param> 
    ''' <remarks></remarks>
    Public Function PickupByGaki(ByVal prmGaki As Integer) As List(Of TC_DOTOKU_HOJOBO)

        Dim RTN As New List(Of TC_DOTOKU_HOJOBO)
        For Each DAT As TC_DOTOKU_HOJOBO In LIST
            ' 9 matches every Gaki. The returned list is new, but its items are the same objects
            ' as in LIST, so changing them changes LIST.
            If (DAT.Gaki = prmGaki OrElse prmGaki = 9) Then
                RTN.Add(DAT)
            End If
        Next
        Return RTN

    End Function
#End Region

#Region "DB登録関連"
    ''' <summary>
    ''' 特訓方法を追加更新する
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param> 
    ''' <remarks></remarks>
    Public Sub updateM_DOTOKU_HOJOBO(ByVal prmDB As ComLib.DB.clsDB)

        'レコード単位でデータ更新
        For Index = LIST.Count - 1 To 0 Step -1
            ' Walking from the end means RemoveAt only shifts entries already visited, so no index
            ' is skipped. Each entry's own update runs before the DelFlg check, so flagged entries
            ' are passed to it before they leave LIST.
            LIST(Index).updateM_DOTOKU_HOJOBO(prmDB)

            '画面上で削除されているレコードをリストから削除
            If LIST(Index).DelFlg = 1 Then
                LIST.RemoveAt(Index)
            End If
        Next Index

        ' This swap sort puts the remaining entries back in ascending SortNo then RenNo order,
        ' the same order the load query uses. The cost grows with the square of the count.
        For i As Integer = 0 To LIST.Count - 1
            For j = i + 1 To LIST.Count - 1
                Dim dat1 As TC_DOTOKU_HOJOBO = LIST(i)
                Dim dat2 As TC_DOTOKU_HOJOBO = LIST(j)
                If dat1.SortNo > dat2.SortNo _
                OrElse (dat1.SortNo = dat2.SortNo AndAlso dat1.RenNo > dat2.RenNo) Then
                    ' Example: LIST(i) with SortNo 2 and LIST(j) with SortNo 1 are swapped; with
                    ' equal SortNo, RenNo 5 before RenNo 2 is also swapped, leaving RenNo 2 first.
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

        ' The result is one more than the largest RenNo among that Gaki's entries, or 1 when none
        ' is 1 or higher; flagged entries still count. Example: RenNo 1, 4 and 2 give 5.
        For Each DAT As TC_DOTOKU_HOJOBO In PickupByGaki(prmGaki)
            If DAT.RenNo >= RTN Then
                RTN = DAT.RenNo + 1
            End If
        Next

        Return RTN

    End Function
#End Region

End Class
