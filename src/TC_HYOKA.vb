' Holds one M_HYOKA row, keyed by teacher, year level, subject and viewpoint code. It tracks
' whether the row is new, changed or marked for deletion, and writes it back as a single SQL
' statement. Callers set the key fields and flags, may pull edited values in through CopyProperty,
' then call updateM_HYOKA with an open database. That method chooses delete, insert or update and
' then clears the add and modify flags. The Nendo column in every statement comes from the shared
' GL.clsGlobal.G_Nendo rather than from this object, so all rows written in one pass go to
' whatever year that global holds at the time.
Imports System.Text
Imports ComLib.DB
Imports ComShare

''' <summary>
''' M_HYOKA テーブルのクラス
''' </summary>
''' <remarks>
''' </remarks>
Public Class TC_HYOKA
#Region "Property"
    ''' <summary>教職員ID</summary>
    Public Property TeacherId As String = String.Empty
    ''' <summary>年次</summary>
    Public Property Nen As Integer = -1
    ''' <summary>教科コード</summary>
    Public Property SubjectCd As Integer = -1
    ''' <summary>観点コード</summary>
    Public Property KantenCd As Integer = -1
    ''' <summary>評価観点</summary>
    Private _HyokaKanten As String = String.Empty

    ''' <summary>
    ''' Only a real change of text raises ModFlg to 1, so assigning the same value again, as
    ''' CopyProperty does on every copy, does not mark the row as modified.
    ''' </summary>
    Public Property HyokaKanten As String
        Get
            Return Me._HyokaKanten
        End Get
        Set(ByVal value As String)
            If value <> _HyokaKanten Then
                _HyokaKanten = value
                ModFlg = 1
            End If
        End Set

    End Property
    ''' <summary>追加フラグ</summary>
    Public Property AddFlg As Integer = 1
    ''' <summary>変更フラグ</summary>
    Public Property ModFlg As Integer = -1
    ''' <summary>削除フラグ</summary>
    Public Property DelFlg As Integer = 0
#End Region

    ''' <summary>
    ''' プロパティのコピー
    ''' </summary>
    ''' <param name="prmDAT">取得データ</param>
    ''' <remarks></remarks>
    Public Sub CopyProperty(prmDAT As TC_HYOKA)
        '新旧比較項目
        Me.HyokaKanten = prmDAT.HyokaKanten

        'その他
        Me.DelFlg = prmDAT.DelFlg

    End Sub

    ''' <summary>
    ''' M_HYOKA に１レコード書き込む（行単位）
    ''' </summary>
    ''' <param name="prmDB">対象DB</param>
    ''' <remarks></remarks>
    Public Sub updateM_HYOKA(ByVal prmDB As ComLib.DB.clsDB)
        ' DelFlg = 1 wins over everything; otherwise AddFlg = 1 inserts even when ModFlg is also
        ' 1; otherwise an update runs only when ModFlg = 1, and with neither flag set nothing is
        ' executed. A fresh object has AddFlg 1, ModFlg -1 and DelFlg 0, so it is inserted.
        Try
            '更新
            If Me.DelFlg = 1 Then
                '削除
                DeleteData(prmDB)
            Else
                If Me.AddFlg = 1 Then
                    '新規
                    InsertData(prmDB)
                ElseIf Me.ModFlg = 1 Then
                    '更新
                    UpdateData(prmDB)
                End If
            End If
            'フラグの初期化
            Me.AddFlg = 0
            ' Clearing the flags after a write makes a repeat call a no-op unless HyokaKanten
            ' changes again. DelFlg is not cleared, so calling again after a delete sends another
            ' DELETE. If a statement throws, control skips these resets, leaving the flags set so
            ' the same call can be retried.
            Me.ModFlg = 0

        Catch ex As Exception
            ' A bare Throw passes the exception on with its original stack trace, so callers see
            ' the database error unchanged.
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' データの挿入
    ''' </summary>
    ''' <param name="prmDB">対象DB</param>
    ''' <remarks></remarks>
    Private Sub InsertData(ByVal prmDB As ComLib.DB.clsDB)

        Try

            Dim strSQL As StringBuilder

            'SQL文の作成
            strSQL = New StringBuilder
            ' The column list and the VALUES list below must stay in the same order, since values
            ' are matched to columns by position.
            strSQL.AppendLine(" INSERT INTO M_HYOKA ( ")
            strSQL.AppendLine("      TeacherId ")
            strSQL.AppendLine("     ,Nendo ")
            strSQL.AppendLine("     ,Nen ")
            strSQL.AppendLine("     ,SubjectCd")
            strSQL.AppendLine("     ,KantenCd")
            strSQL.AppendLine("     ,HyokaKanten")
            strSQL.AppendLine(" ) VALUES ( ")
            strSQL.AppendLine("      " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            ' Nendo is not a property of this class; it is read from the global value at the
            ' moment the SQL is built.
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.KantenCd.ToString))
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.HyokaKanten))
            strSQL.AppendLine(" ) ")

            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' データの更新
    ''' </summary>
    ''' <param name="prmDB">対象DB</param>
    ''' <remarks></remarks>
    Private Sub UpdateData(ByVal prmDB As ComLib.DB.clsDB)

        Try

            Dim strSQL As StringBuilder

            'SQL文の作成
            strSQL = New StringBuilder
            ' Only the description text is changed; the five key columns appear in the WHERE part
            ' and are never updated, so changing a key means deleting and inserting.
            strSQL.AppendLine(" UPDATE M_HYOKA SET ")

            'SET部
            strSQL.AppendLine("      HyokaKanten = " & clsUtil.gfncNullCnvStr(Me.HyokaKanten))

            'WHERE部
            strSQL.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets every real condition start with AND, so conditions can be
            ' added or removed without special handling for the first one.
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     SubjectCd = " & clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     KantenCd = " & clsUtil.gfncNullCnvInt(Me.KantenCd.ToString))
            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' データの削除
    ''' </summary>
    ''' <param name="prmDB">対象DB</param>
    ''' <remarks></remarks>
    Private Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB)

        Try
            Dim strSQL As StringBuilder

            'SQL文の作成
            strSQL = New StringBuilder
            ' Matches on the same five key columns as UpdateData, so at most the rows sharing this
            ' object's key for the current global year are removed.
            strSQL.AppendLine(" DELETE FROM M_HYOKA ")
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     SubjectCd = " & clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     KantenCd = " & clsUtil.gfncNullCnvInt(Me.KantenCd.ToString))
            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class
