' Holds one M_TANGEN_FUKU row in memory and writes it back to the database. The row is keyed by
' TeacherId, the global G_Nendo, Nen, Gaki and TangenCd. Callers set properties, and the SyukeiCd
' setter raises ModFlg when the value changes. AddFlg and DelFlg are set directly.
' updateM_TANGEN_FUKU then reads the flags to choose exactly one of DELETE, INSERT or UPDATE, or
' none, and clears the add and modify state afterwards.
Imports System.Text
Imports ComLib.DB
Imports ComShare.clsUtil
Imports ComShare.GL.clsGlobal

Public Class TC_TANGEN_FUKU

#Region "プロパティ"
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property Gaki As Integer = -1
    Public Property TangenCd As String = String.Empty
    ''' <summary>
    ''' Stays -1 until the first SyukeiCd assignment captures that value, and is re-synchronised
    ''' after each save.
    ''' </summary>
    Public Property OriginalSyukeiCd As Integer = -1
    Private _SyukeiCd As Integer = -1
    Public Property SyukeiCd As Integer
        Get
            Return _SyukeiCd
        End Get
        Set(ByVal value As Integer)
            ' 変更前集計コードに変更前を設定
            If OriginalSyukeiCd = -1 Then
                OriginalSyukeiCd = value
            End If

            ' Only a differing value marks the row modified: on a fresh object (backing value -1),
            ' assigning 5 sets OriginalSyukeiCd to 5 and ModFlg to 1, and assigning 5 again
            ' changes nothing.
            If Not value = _SyukeiCd Then
                _SyukeiCd = value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 1, so a new object inserts on its first save unless the caller sets it to 0 for
    ''' a row that already exists.
    ''' </summary>
    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1
    Public Property DelFlg As Integer = -1
#End Region

#Region "メソッド"
    ''' <summary>
    ''' SyukeiCd goes through its setter, so ModFlg is raised only when the copied value differs;
    ''' key fields are left as they are.
    ''' </summary>
    Public Sub CopyProperty(ByVal prmDAT As TC_TANGEN_FUKU)
        Me.SyukeiCd = prmDAT.SyukeiCd
        Me.DelFlg = prmDAT.DelFlg
    End Sub

    ''' <summary>
    ''' Deletion takes priority over insertion, and insertion over update.
    ''' </summary>
    Public Sub updateM_TANGEN_FUKU(ByVal prmDB As clsDB)
        Try
            '削除フラグが1ならば物理削除
            If Me.DelFlg = 1 Then
                DeleteData(prmDB)
            Else
                'レコード追加
                If Me.AddFlg = 1 Then
                    InsertData(prmDB)

                    '項目に変更があれば更新
                ElseIf Me.ModFlg = 1 Then
                    UpdateData(prmDB)
                End If
            End If
            ' Reached on every path, including when nothing was written, so a second call does
            ' nothing until a property changes again; DelFlg is not cleared here.
            Me.OriginalSyukeiCd = Me.SyukeiCd

            Me.AddFlg = 0
            Me.ModFlg = 0
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Sub InsertData(ByVal prmDB As clsDB)
        Try
            Dim sb As New StringBuilder

            sb.AppendLine(" INSERT INTO M_TANGEN_FUKU ( ")
            sb.AppendLine("      TeacherId ")
            sb.AppendLine("     ,Nendo ")
            sb.AppendLine("     ,Nen ")
            sb.AppendLine("     ,Gaki")
            sb.AppendLine("     ,TangenCd")
            sb.AppendLine("     ,SyukeiCd")
            sb.AppendLine(" ) VALUES ( ")
            sb.AppendLine("      " & gfncNullCnvStr(Me.TeacherId))
            ' Nendo comes from the global G_Nendo rather than a property, so it takes whatever
            ' value the global holds when the save runs.
            sb.AppendLine("     ," & gfncNullCnvInt(G_Nendo.ToString))
            sb.AppendLine("     ," & gfncNullCnvInt(Me.Nen.ToString))
            sb.AppendLine("     ," & gfncNullCnvInt(Me.Gaki.ToString))
            sb.AppendLine("     ," & gfncNullCnvStr(Me.TangenCd))
            sb.AppendLine("     ," & gfncNullCnvInt(Me.SyukeiCd.ToString))
            sb.AppendLine(" ) ")

            prmDB.Execute(sb.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub UpdateData(ByVal prmDB As clsDB)
        Try
            Dim sb As New StringBuilder

            sb.AppendLine(" UPDATE M_TANGEN_FUKU SET ")
            ' The WHERE clause matches on the current Gaki, so this assignment leaves Gaki as it
            ' is; in effect only SyukeiCd changes.
            sb.AppendLine("      Gaki = " & gfncNullCnvInt(Me.Gaki.ToString))
            sb.AppendLine("     ,SyukeiCd = " & gfncNullCnvInt(Me.SyukeiCd.ToString))
            sb.AppendLine(" WHERE ")
            ' Always true, which lets every real condition below begin with AND.
            sb.AppendLine("     0 = 0 ")
            sb.AppendLine(" AND ")
            sb.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Gaki = " & gfncNullCnvInt(Me.Gaki.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     TangenCd = " & gfncNullCnvStr(Me.TangenCd))

            prmDB.Execute(sb.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same five-column key as UpdateData, so it removes exactly the row that an update
    ''' would target.
    ''' </summary>
    Private Sub DeleteData(ByVal prmDB As clsDB)
        Try
            Dim sb As New StringBuilder

            sb.AppendLine(" DELETE FROM M_TANGEN_FUKU")
            sb.AppendLine(" WHERE ")
            sb.AppendLine("     0 = 0 ")
            sb.AppendLine(" AND ")
            sb.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Gaki = " & gfncNullCnvInt(Me.Gaki.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     TangenCd = " & gfncNullCnvStr(Me.TangenCd))

            prmDB.Execute(sb.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

End Class
