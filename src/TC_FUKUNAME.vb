' Holds one M_FUKUNAME row keyed by TeacherId, Nendo, Nen, Gaki, SubjectCd and SyukeiCd, tracks
' whether it is new, edited or marked for deletion, and writes that change through a clsDB.
' Assigning a different SyukeiNm raises ModFlg. updateM_FUKUNAME then runs exactly one of
' DeleteData, InsertData or UpdateData from the flags and clears AddFlg and ModFlg on success.
' Nendo is not held on the object; it is read from ComShare.GL.clsGlobal.G_Nendo each time SQL is
' built.
Imports ComLib.DB

''' <summary>
''' M_FUKUNAMEのデータクラス
''' </summary>
Public Class TC_FUKUNAME
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property Gaki As Integer = -1
    Public Property SubjectCd As Integer = -1
    Public Property SyukeiCd As Integer = -1
    Public Property OriginalSyukeiNm As String = String.Empty
    Private _SyukeiNm As String = String.Empty
    Public Property SyukeiNm As String
        Get
            Return _SyukeiNm
        End Get
        Set(value As String)
            ' Only a real change marks the row modified: assigning the same text leaves ModFlg
            ' alone, while changing "A" to "B" sets it to 1. Because _SyukeiNm starts empty,
            ' loading a non-empty name through this setter also sets ModFlg.
            If value <> _SyukeiNm Then
                _SyukeiNm = value
                ModFlg = 1 '修正フラグをオン
            End If
        End Set
    End Property
    ''' <summary>
    ''' A fresh object counts as a row to insert (AddFlg 1) and as neither edited nor deleted (-1).
    ''' updateM_FUKUNAME treats only the value 1 as set and writes 0 to AddFlg and ModFlg once the
    ''' row is stored.
    ''' </summary>
    Public Property AddFlg As Integer = 1         '追加フラグ
    Public Property ModFlg As Integer = -1        '修正フラグ
    Public Property DelFlg As Integer = -1        '削除フラグ

    ''' <summary>
    ''' プロパティのコピー
    ''' </summary>
    Public Sub CopyProperty(prmDAT As TC_FUKUNAME)
        ' Goes through the SyukeiNm setter, so copying a different name also sets ModFlg to 1. Key
        ' fields and AddFlg are not copied, so the target keeps its own identity and insert state.
        SyukeiNm = prmDAT.SyukeiNm
        DelFlg = prmDAT.DelFlg
    End Sub

#Region "編集系メソッド"
    ''' <summary>
    ''' M_FUKUNAMEデータを追加・修正・削除する
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    Public Sub updateM_FUKUNAME(prmDB As clsDB)
        Try
            ' Delete takes priority over every other flag, so a row that is both new and marked
            ' deleted issues a DELETE. Otherwise insert beats update, and with neither AddFlg nor
            ' ModFlg equal to 1 no SQL runs.
            If DelFlg = 1 Then
                DeleteData(prmDB)
            Else
                If AddFlg = 1 Then
                    ' INSERT文
                    InsertData(prmDB)
                Else
                    If ModFlg = 1 Then
                        ' UPDATE文
                        UpdateData(prmDB)
                    End If
                End If
            End If
            ' Reached only if the chosen statement did not throw, so after a failure the flags are
            ' unchanged and a retry repeats the same action. DelFlg is not reset, so calling again
            ' on a deleted row issues another DELETE.
            OriginalSyukeiNm = SyukeiNm
            AddFlg = 0
            ModFlg = 0
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' M_FUKUNAMEデータを登録する
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    Private Sub InsertData(prmDB As clsDB)
        Dim sb As System.Text.StringBuilder
        Try
            sb = New System.Text.StringBuilder
            sb.AppendLine(" INSERT INTO M_FUKUNAME ( ")
            sb.AppendLine("      TeacherId ")
            sb.AppendLine("     ,Nendo ")
            sb.AppendLine("     ,Nen ")
            sb.AppendLine("     ,Gaki")
            sb.AppendLine("     ,SubjectCd")
            sb.AppendLine("     ,SyukeiCd")
            sb.AppendLine("     ,SyukeiNm")
            sb.AppendLine(" ) VALUES ( ")
            sb.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))
            ' Nendo comes from the global year, so the inserted row gets whatever G_Nendo holds at
            ' this moment.
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Nen.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Gaki.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(SubjectCd.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(SyukeiCd.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(SyukeiNm))
            sb.AppendLine(" ) ")
            prmDB.Execute(sb.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' M_FUKUNAMEデータを更新する
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    Private Sub UpdateData(prmDB As clsDB)
        Dim sb As System.Text.StringBuilder
        Try
            sb = New System.Text.StringBuilder
            sb.AppendLine(" UPDATE M_FUKUNAME SET ")
            ' Only SyukeiNm changes. The six key columns below must match the values the row was
            ' inserted with, including the current G_Nendo, or no row is updated.
            sb.AppendLine("      SyukeiNm = " & ComShare.clsUtil.gfncNullCnvStr(SyukeiNm))
            sb.AppendLine(" WHERE ")
            ' 0 = 0 is always true, so each key condition after it can begin with AND in the same
            ' way.
            sb.AppendLine("     0 = 0 ")
            sb.AppendLine(" AND ")
            sb.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Nen.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Gaki = " & ComShare.clsUtil.gfncNullCnvInt(Gaki.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(SubjectCd.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     SyukeiCd = " & ComShare.clsUtil.gfncNullCnvInt(SyukeiCd.ToString))
            prmDB.Execute(sb.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' M_FUKUNAMEデータを削除する
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    Private Sub DeleteData(prmDB As clsDB)
        Dim sb As System.Text.StringBuilder
        Try
            sb = New System.Text.StringBuilder
            sb.AppendLine(" DELETE FROM M_FUKUNAME ")
            sb.AppendLine(" WHERE ")
            sb.AppendLine("     0 = 0 ")
            sb.AppendLine(" AND ")
            sb.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Nen.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Gaki = " & ComShare.clsUtil.gfncNullCnvInt(Gaki.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(SubjectCd.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     SyukeiCd = " & ComShare.clsUtil.gfncNullCnvInt(SyukeiCd.ToString))
            prmDB.Execute(sb.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

End Class
