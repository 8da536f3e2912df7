''' <summary>
''' Holds one M_SINDAN_BUNMATSU row and writes it back with one INSERT, UPDATE or DELETE. The row is
''' identified by TeacherId, the global Nendo, Nen, SubjectCd and Hyoka. Only Bunmatsu has change
''' tracking: its setter raises ModFlg when the text differs. CopyProperty passes through that
''' setter and also takes DelFlg. updateM_SINDAN_BUNMATSU chooses delete, insert or update from
''' DelFlg, AddFlg and ModFlg in that order, then clears AddFlg and ModFlg.
''' </summary>
Public Class TC_SINDAN_BUNMATSU

    Property TeacherId() As String = String.Empty
    Property Nen() As Integer = -1
    Property SubjectCd() As Integer = -1
    ''' <summary>
    ''' Hyoka has no change tracking and is part of the WHERE key for update and delete, so changing
    ''' it points those statements at a different row instead of marking a modification.
    ''' </summary>
    Property Hyoka() As String = String.Empty

    ''' <summary>
    ''' Starts as an empty string, so assigning an empty string to a fresh object raises no ModFlg.
    ''' </summary>
    Private _Bunmatsu As String = String.Empty

    ''' <summary>
    ''' AddFlg starts at 1, so a fresh object is inserted on its first update unless the caller sets
    ''' AddFlg to 0.
    ''' </summary>
    Property AddFlg() As Integer = 1
    Property ModFlg() As Integer = -1
    Property DelFlg() As Integer = -1

#Region "クラス変数分プロパティのコピー"
    ''' <summary>
    ''' 引数のクラスのPropertyをコピー
    ''' </summary>
    Sub CopyProperty(ByVal prmDAT As TC_SINDAN_BUNMATSU)

        ' Hyoka and the key properties are not copied; only the comment text and the delete flag
        ' move over, and ModFlg rises only if the text differs.
        Me.Bunmatsu = prmDAT.Bunmatsu
        Me.DelFlg = prmDAT.DelFlg
    End Sub
#End Region

#Region "アクセッサ(Set)"
    ''' <summary>
    ''' 文末表現コメント
    ''' </summary>
    Property Bunmatsu() As String
        Set(ByVal value As String)
            ' Visual Basic's string <> treats Nothing and an empty string as equal, so assigning
            ' Nothing over "" does not count as a change.
            If value <> _Bunmatsu Then
                _Bunmatsu = value
                Me.ModFlg = 1
            End If
        End Set
        Get
            Return _Bunmatsu
        End Get
    End Property
#End Region

#Region "M_SINDAN_BUNMATSU更新"
    ''' <summary>
    ''' M_SINDAN_BUNMATSU更新
    ''' </summary>
    Sub updateM_SINDAN_BUNMATSU(ByVal prmDB As ComLib.DB.clsDB)

        Try

            ' The same priority applies: DelFlg 1 always deletes, and an unsaved object with
            ' AddFlg 1 inserts even when ModFlg is also 1.
            If Me.DelFlg = 1 Then
                ' 削除フラグがたっている時
                Me.DeleteData(prmDB)
            ElseIf Me.AddFlg = 1 Then
                ' 追加フラグがたっている時
                Me.InsertData(prmDB)
            ElseIf Me.ModFlg = 1 Then
                ' 更新フラグがたっている時
                Me.UpdateData(prmDB)
            End If
            ' Skipped when a statement throws, so the flags survive for a retry. DelFlg is left
            ' set, and every later call deletes again.
            Me.AddFlg = 0
            Me.ModFlg = 0

        Catch ex As Exception
            'エラーをスロー
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' データの挿入
    ''' </summary>
    Private Sub InsertData(ByVal prmDB As ComLib.DB.clsDB)

        Try
            Dim _strSQL As New System.Text.StringBuilder

            _strSQL.AppendLine(" INSERT INTO M_SINDAN_BUNMATSU ( ")
            _strSQL.AppendLine("      TeacherId ")
            _strSQL.AppendLine("     ,Nendo ")
            _strSQL.AppendLine("     ,Nen ")
            _strSQL.AppendLine("     ,SubjectCd")
            _strSQL.AppendLine("     ,Hyoka")
            _strSQL.AppendLine("     ,Bunmatsu")
            _strSQL.AppendLine(" ) VALUES ( ")
            _strSQL.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            ' Nendo comes from the global G_Nendo at the moment of writing, not from this object.
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString()))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.Hyoka))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.Bunmatsu))
            _strSQL.AppendLine(" ) ")

            ' SQL実行
            prmDB.Execute(_strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' データの更新
    ''' </summary>
    Private Sub UpdateData(ByVal prmDB As ComLib.DB.clsDB)

        Try

            Dim _strSQL As New System.Text.StringBuilder

            _strSQL.AppendLine(" UPDATE M_SINDAN_BUNMATSU SET ")
            ' Only Bunmatsu is rewritten. Hyoka, which the insert stored as data, serves here as
            ' part of the row key.
            _strSQL.AppendLine("      Bunmatsu = " & ComShare.clsUtil.gfncNullCnvStr(Me.Bunmatsu))
            _strSQL.AppendLine(" WHERE ")
            _strSQL.AppendLine("     0 = 0 ")
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString()))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Hyoka = " & ComShare.clsUtil.gfncNullCnvStr(Me.Hyoka))

            ' SQL実行
            prmDB.Execute(_strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' データの削除
    ''' </summary>
    Private Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB)

        Try

            Dim _strSQL As New System.Text.StringBuilder

            ' Matches on the same five columns as UpdateData, including Hyoka, so each call
            ' deletes only the row for this evaluation value.
            _strSQL.AppendLine(" DELETE FROM M_SINDAN_BUNMATSU ")
            _strSQL.AppendLine(" WHERE ")
            _strSQL.AppendLine("     0 = 0 ")
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString()))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Hyoka = " & ComShare.clsUtil.gfncNullCnvStr(Me.Hyoka))

            ' SQL実行
            prmDB.Execute(_strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub
#End Region

End Class
