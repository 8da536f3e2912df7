' Holds one teacher's M_DOTOKU_HYOKA rows for the global Nendo and Nen as TC_DOTOKU_HYOKA entries
' matched by Nen and RenNo, with no Gaki or SortNo. The constructor stores the clsDB and fills
' LIST in RenNo order from SelectData. SetData renames and unflags a matching entry or appends a
' new one with AddFlg 1; SetDefaltData feeds every SY entry through it, and FindData looks an
' entry up by RenNo. updateM_DOTOKU_HYOKA lets each entry write itself, drops those with DelFlg 1
' and then reloads LIST from the database.
Imports ComShare.clsUtil
Imports ComShare.GL

Public Class LIST_TC_DOTOKU_HYOKA
    ''' <summary>プロパティ</summary>
    Public Property LIST As List(Of TC_DOTOKU_HYOKA)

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
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' リストデータ取得
    ''' </summary>
    ''' <param name="prmTeacherId">担当者ID</param>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String)

        ' SelectList always starts from a new List, so each reload replaces the LIST object and
        ' drops any unsaved entries.
        Try
            ' リストを初期化する
            LIST = New List(Of TC_DOTOKU_HYOKA)

            '特訓枠情報を取得
            Dim DT As DataTable
            DT = SelectData(prmTeacherId)

            'TC_DOTOKU_HYOKAへの転記
            Using DT
                For Each DR As DataRow In DT.Rows
                    Dim DAT As New TC_DOTOKU_HYOKA
                    DAT.TeacherId = DR("TeacherId").ToString
                    DAT.Nen = gfncNullDefInt(DR("Nen").ToString)
                    ' No Gaki or SortNo column is read for this table; a NULL Nen or RenNo reaches
                    ' gfncNullDefInt as an empty string.
                    DAT.RenNo = gfncNullDefInt(DR("RenNo").ToString)
                    DAT.HyokaNm = DR("HyokaNm").ToString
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
            SQL.AppendLine("     ,HyokaNm ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_DOTOKU_HYOKA")
            SQL.AppendLine(" WHERE ")
            ' 0 = 0 lets each condition begin with AND, and an empty prmTeacherId leaves TeacherId
            ' unfiltered.
            SQL.AppendLine("     0 = 0 ")
            If Not String.IsNullOrEmpty(prmTeacherId) Then
                SQL.AppendLine(" AND ")
                SQL.AppendLine("     TeacherId = " & gfncNullCnvStr(prmTeacherId))
            End If
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & gfncNullCnvInt(clsGlobal.G_Nendo.ToString))
            SQL.AppendLine(" AND")
            SQL.AppendLine("     Nen = " & gfncNullCnvInt(clsGlobal.G_Nen.ToString))
            ' Ordering only by RenNo gives LIST this order both after construction and after each
            ' save's reload.
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      RenNo ")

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
    ''' データの抽出
    ''' </summary>
    ''' <param name="prmRenNo">連番</param> 
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmRenNo As Integer) As TC_DOTOKU_HYOKA

        ' A linear scan returns the first entry with that RenNo, regardless of Nen or DelFlg. It
        ' returns Nothing when none matches, so callers must check the result before use.
        For Each DAT As TC_DOTOKU_HYOKA In LIST
            If (DAT.RenNo = prmRenNo) Then
                Return DAT
            End If
        Next
        Return Nothing

    End Function
    ''' <summary>
    ''' データのセット
    ''' </summary>
    ''' <param name="prmDAT">コマ情報データ</param> 
    ''' <remarks></remarks>
    Public Sub SetData(ByVal prmDAT As TC_DOTOKU_HYOKA)

        '学期内にデータがあるか否かチェック
        Dim flgFind As Boolean = False
        ' The match key is Nen and RenNo. A match has its HyokaNm replaced and DelFlg cleared;
        ' with no match, prmDAT itself is appended with AddFlg 1.
        For Each DAT As TC_DOTOKU_HYOKA In LIST
            '一致するﾃﾞｰﾀがある場合は、コントロールデータを更新する
            If DAT.Nen = prmDAT.Nen _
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
            LIST.Add(prmDAT)
        End If

    End Sub
    ''' <summary>
    ''' デフォルトデータのセット
    ''' </summary>
    ''' <param name="prmSY">SYオブジェクト</param> 
    ''' <remarks></remarks>
    Public Sub SetDefaltData(ByVal prmSY As ComSys.SY)

        ' Every SY entry is copied in list order, including any with an empty HyokaNm. All copies
        ' get the current global Nen, so RenNo alone decides whether SetData updates or appends.
        For Each DAT As ComSys.SY_DOTOKU_HYOKA In prmSY.L_SY_DOTOKU_HYOKA.LIST
            '特訓方法をセット
            Dim DT_DHOJO As New TC_DOTOKU_HYOKA
            DT_DHOJO.TeacherId = clsGlobal.G_TeacherId
            DT_DHOJO.Nen = clsGlobal.G_Nen
            DT_DHOJO.RenNo = DAT.RenNo
            DT_DHOJO.HyokaNm = DAT.HyokaNm
            SetData(DT_DHOJO)
        Next

    End Sub
#End Region

#Region "DB登録関連"
    ''' <summary>
    ''' 特訓方法を追加更新する
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param> 
    ''' <remarks></remarks>
    Public Sub updateM_DOTOKU_HYOKA(ByVal prmDB As ComLib.DB.clsDB)

        'レコード単位でデータ更新
        For Index = LIST.Count - 1 To 0 Step -1
            ' Iterating backward keeps indexes valid while RemoveAt shifts later entries, and each
            ' entry's update runs before its DelFlg is checked.
            LIST(Index).updateM_DOTOKU_HYOKA(prmDB)

            '画面上で削除されているレコードをリストから削除
            If LIST(Index).DelFlg = 1 Then
                LIST.RemoveAt(Index)
            End If
        Next Index

        'データの再読込み
        _DB = prmDB
        ' The reload replaces LIST with what the database now holds, in RenNo order. It filters by
        ' the global TeacherId rather than the constructor argument, and code still holding the
        ' old LIST or its entries keeps detached objects.
        SelectList(clsGlobal.G_TeacherId)

    End Sub
#End Region

End Class
