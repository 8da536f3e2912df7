' Holds one M_TANGEN_HYOKA row, identified by TeacherId, the shared G_Nendo, Nen, Gaki, SubjectCd
' and TangenCd, whose only editable value is KantenCd. The KantenCd setter raises ModFlg on a real
' change. updateM_TANGEN_HYOKA uses DelFlg, AddFlg and ModFlg to send at most one DELETE, INSERT
' or UPDATE, then records the saved code in OriginalKantenCd and clears AddFlg and ModFlg.
Option Strict On
Option Explicit On

Imports ComLib.DB
Imports ComShare
Imports ComShare.GL
Imports System.Text.StringBuilder

''' <summary>
''' 単元別評価
''' </summary>
''' <remarks>M_TANGEN_HYOKA</remarks>
Public Class TC_TANGEN_HYOKA

    Public Property TeacherId As String = String.Empty

    Public Property Nen As Integer = -1

    Public Property Gaki As Integer = -1

    Public Property SubjectCd As Integer = -1

    Public Property TangenCd As String = String.Empty

    ''' <summary>
    ''' Set to KantenCd at the end of updateM_TANGEN_HYOKA. It has no change tracking and is never
    ''' written to the database.
    ''' </summary>
    Public Property OriginalKantenCd As Integer = -1

    Private _KantenCd As Integer = -1
    Public Property KantenCd As Integer
        Get
            Return _KantenCd
        End Get
        Set(ByVal Value As Integer)
            ' An equal value leaves ModFlg as it is, so copying the same code does not cause an
            ' UPDATE.
            If Value <> _KantenCd Then
                _KantenCd = Value
                ModFlg = 1
            End If
        End Set
    End Property

    '追加フラグ 1:新規追加　0:追加なし
    Public Property AddFlg As Integer = 1

    '編集モード 0:編集で無い 1:編集モード
    Public Property ModFlg As Integer = -1

    Public Property DelFlg As Integer = -1

    ''' <summary>
    ''' プロパティをコピーする
    ''' </summary>
    Public Sub CopyProperty(ByVal prmDAT As TC_TANGEN_HYOKA)
        ' KantenCd goes through its setter and may raise ModFlg, while DelFlg is assigned
        ' directly. Key fields and AddFlg stay as they are on this instance.
        Me.KantenCd = prmDAT.KantenCd
        Me.DelFlg = prmDAT.DelFlg
    End Sub

    ''' <summary>
    ''' M_TANGEN_HYOKA更新
    ''' </summary>
    Public Sub updateM_TANGEN_HYOKA(ByVal prmDB As clsDB)

        Try
            ' DelFlg takes priority over AddFlg and ModFlg. Unlike TC_TANGEN_HOJO, there is no
            ' existence check, so AddFlg = 1 without DelFlg always leads to an INSERT.
            If Me.DelFlg = 1 Then
                Call DeleteData(prmDB)
            ElseIf Me.AddFlg = 1 Then
                Call InsertData(prmDB)
            ElseIf Me.ModFlg = 1 Then
                Call UpdateData(prmDB)
            End If

            ' Runs even when no statement was sent. It is skipped when a statement throws, so
            ' OriginalKantenCd, AddFlg and ModFlg then keep their earlier values.
            Me.OriginalKantenCd = Me.KantenCd

            Me.AddFlg = 0
            Me.ModFlg = 0

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' M_TANGEN_HYOKA追加
    ''' </summary>
    Private Sub InsertData(ByVal prmDB As clsDB)

        Try
            Dim strSQL As New Text.StringBuilder

            strSQL.AppendLine(" INSERT INTO M_TANGEN_HYOKA ( ")
            strSQL.AppendLine("      TeacherId ")
            strSQL.AppendLine("     ,Nendo ")
            strSQL.AppendLine("     ,Nen ")
            strSQL.AppendLine("     ,Gaki")
            strSQL.AppendLine("     ,SubjectCd")
            strSQL.AppendLine("     ,TangenCd")
            strSQL.AppendLine("     ,KantenCd")
            strSQL.AppendLine(" ) VALUES ( ")
            strSQL.AppendLine("      " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine("     ," & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Gaki.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.SubjectCd.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.TangenCd))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.KantenCd.ToString))
            strSQL.AppendLine(" ) ")
            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' M_TANGEN_HYOKAデータ更新
    ''' </summary>
    Private Sub UpdateData(ByVal prmDB As clsDB)

        Try
            Dim strSQL As New Text.StringBuilder

            strSQL.AppendLine(" UPDATE M_TANGEN_HYOKA SET ")
            ' Only KantenCd is written. The WHERE clause repeats the six key columns that
            ' InsertData fills and DeleteData matches.
            strSQL.AppendLine("      KantenCd = " & gfncNullCnvInt(Me.KantenCd.ToString))
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Gaki = " & gfncNullCnvInt(Me.Gaki.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     SubjectCd = " & gfncNullCnvInt(Me.SubjectCd.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TangenCd = " & gfncNullCnvStr(Me.TangenCd))
            prmDB.Execute(strSQL.ToString, False)


        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' M_TANGEN_HYOKA削除
    ''' </summary>
    Private Sub DeleteData(ByVal prmDB As clsDB)

        Try
            Dim cmd As New Text.StringBuilder
            ' Removes only this table's row; unlike TC_TANGEN_HOJO.DeleteData, no related rows in
            ' other tables are deleted.
            cmd.AppendLine(" DELETE FROM M_TANGEN_HYOKA ")
            cmd.AppendLine(" WHERE ")
            cmd.AppendLine("     0 = 0 ")
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     Gaki = " & gfncNullCnvInt(Me.Gaki.ToString))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     SubjectCd = " & gfncNullCnvInt(Me.SubjectCd.ToString))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     TangenCd = " & gfncNullCnvStr(Me.TangenCd))
            prmDB.Execute(cmd.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class
