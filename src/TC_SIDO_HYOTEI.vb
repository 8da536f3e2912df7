''' <summary>
''' Holds one M_SIDO_HYOTEI row and writes it back with one INSERT, UPDATE or DELETE. The row is
''' keyed by TeacherId, the global Nendo, Nen, Gaki and SubjectCd. The setters of AutoFlg, HyoteiA
''' and HyoteiB raise ModFlg only when the stored value really changes, and CopyProperty goes
''' through those setters, so copying identical values marks nothing. updateM_SIDO_HYOTEI picks the
''' statement from DelFlg first, then AddFlg, then ModFlg. After a successful write it clears AddFlg
''' and ModFlg, so a later call writes only newer changes.
''' </summary>
Public Class TC_SIDO_HYOTEI

    Property TeacherId() As String = String.Empty
    Property Nen() As Integer = -1
    Property Gaki() As Integer = -1
    Property SubjectCd() As Integer = -1
    ''' <summary>
    ''' Backing fields start at -1, so assigning -1 to a fresh object counts as no change and leaves
    ''' ModFlg as it was.
    ''' </summary>
    Private _AutoFlg As Integer = -1
    Private _HyoteiA As Decimal = -1
    Private _HyoteiB As Decimal = -1
    ''' <summary>
    ''' AddFlg starts at 1, so a newly built object is inserted on its first update; an object
    ''' standing for an existing row needs AddFlg set to 0 or that first update runs an INSERT.
    ''' </summary>
    Property AddFlg() As Integer = 1
    Property ModFlg() As Integer = -1
    ''' <summary>
    ''' DelFlg is never cleared by updateM_SIDO_HYOTEI, so once it is 1 every later call issues the
    ''' DELETE again.
    ''' </summary>
    Property DelFlg() As Integer = -1

#Region "アクセッサ(Set)"
    ''' <summary>
    '''  自動編成優先設定値
    ''' </summary>
    Property AutoFlg() As Integer
        Set(ByVal value As Integer)
            ' Comparing before assigning makes only a real change count: writing 3 over a stored 3
            ' leaves ModFlg alone, while writing 4 over 3 sets it to 1.
            If value <> _AutoFlg Then
                _AutoFlg = value
                Me.ModFlg = 1
            End If
        End Set
        Get
            Return _AutoFlg
        End Get
    End Property

    Property HyoteiA() As Decimal
        Set(ByVal value As Decimal)
            If value <> _HyoteiA Then
                _HyoteiA = value
                Me.ModFlg = 1
            End If
        End Set
        Get
            Return _HyoteiA
        End Get
    End Property

    Property HyoteiB() As Decimal
        Set(ByVal value As Decimal)
            If value <> _HyoteiB Then
                _HyoteiB = value
                Me.ModFlg = 1
            End If
        End Set
        Get
            Return _HyoteiB
        End Get
    End Property
#End Region

#Region "クラス変数分プロパティのコピー"
    ''' <summary>
    ''' 引数のクラスのPropertyをコピー
    ''' </summary>
    Sub CopyProperty(ByVal prmDAT As TC_SIDO_HYOTEI)

        ' Only the three data values and DelFlg are copied; TeacherId, Nen, Gaki and SubjectCd
        ' stay this object's own, so the copied values land on this object's row, and ModFlg
        ' becomes 1 only if at least one of the three values differs.
        Me.AutoFlg = prmDAT.AutoFlg
        Me.HyoteiA = prmDAT.HyoteiA
        Me.HyoteiB = prmDAT.HyoteiB
        Me.DelFlg = prmDAT.DelFlg
    End Sub
#End Region

#Region "M_SIDO_HYOTEI更新"
    ''' <summary>
    ''' M_SIDO_HYOTEI更新
    ''' </summary>
    Sub updateM_SIDO_HYOTEI(ByVal prmDB As ComLib.DB.clsDB)

        Try

            ' Deletion wins over insertion, and ModFlg is looked at only when neither DelFlg nor
            ' AddFlg is 1; a fresh object whose HyoteiA was changed still takes the INSERT, which
            ' already carries the new value.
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
            ' Reached only after the statement ran without an exception; if one is thrown, the
            ' rethrow skips this reset, the flags keep their values and a retry runs the same
            ' statement again.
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

            _strSQL.AppendLine(" INSERT INTO M_SIDO_HYOTEI ( ")
            _strSQL.AppendLine("      TeacherId ")
            _strSQL.AppendLine("     ,Nendo ")
            _strSQL.AppendLine("     ,Nen ")
            _strSQL.AppendLine("     ,Gaki")
            _strSQL.AppendLine("     ,SubjectCd")
            _strSQL.AppendLine("     ,AutoFlg")
            _strSQL.AppendLine("     ,HyoteiA")
            _strSQL.AppendLine("     ,HyoteiB")
            _strSQL.AppendLine(" ) VALUES ( ")
            _strSQL.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            ' Nendo is not stored on the object but read from the global G_Nendo when the
            ' statement is built, so the year written is whatever is current at update time.
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Gaki.ToString()))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString()))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.AutoFlg.ToString()))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.HyoteiA.ToString()))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.HyoteiB.ToString()))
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

            ' Only the three data columns are set; the key in the WHERE matches the columns the
            ' insert wrote, with Nendo again taken from G_Nendo.
            _strSQL.AppendLine(" UPDATE M_SIDO_HYOTEI SET ")
            _strSQL.AppendLine("      AutoFlg = " & ComShare.clsUtil.gfncNullCnvInt(Me.AutoFlg.ToString()))
            _strSQL.AppendLine("     ,HyoteiA = " & ComShare.clsUtil.gfncNullCnvInt(Me.HyoteiA.ToString()))
            _strSQL.AppendLine("     ,HyoteiB = " & ComShare.clsUtil.gfncNullCnvInt(Me.HyoteiB.ToString()))
            _strSQL.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets every key condition after it begin with AND.
            _strSQL.AppendLine("     0 = 0 ")
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Gaki = " & ComShare.clsUtil.gfncNullCnvInt(Me.Gaki.ToString()))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString()))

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

            ' Uses the same five-column key as UpdateData; this code does not check how many rows
            ' the statement affected, so a key matching no row passes without notice.
            _strSQL.AppendLine(" DELETE FROM M_SIDO_HYOTEI ")
            _strSQL.AppendLine(" WHERE ")
            _strSQL.AppendLine("     0 = 0 ")
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Gaki = " & ComShare.clsUtil.gfncNullCnvInt(Me.Gaki.ToString()))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString()))

            ' SQL実行
            prmDB.Execute(_strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub
#End Region

End Class
