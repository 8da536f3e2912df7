''' <summary>
''' Holds one M_SYOSIKI row, keyed only by TeacherId and the global G_Nendo, whose single editable
''' value is SyoshikiMei. It uses the same flag scheme as the other row classes: a new instance has
''' AddFlg 1, and changing SyoshikiMei sets ModFlg to 1. updateM_SYOSIKI runs a delete, insert or
''' update in that order of priority, then clears AddFlg and ModFlg.
''' </summary>
Public Class TC_SYOSIKI
    Public Property TeacherId As String = String.Empty
    Dim _SyoshikiMei As String = String.Empty
    Public Property SyoshikiMei As String
        Get
            Return _SyoshikiMei
        End Get
        Set(value As String)
            ' Only a different value raises ModFlg. Assigning the current name, or Nothing over an
            ' empty one, leaves ModFlg unchanged.
            If Not value = _SyoshikiMei Then
                _SyoshikiMei = value
                ModFlg = 1
            End If
        End Set

    End Property
    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1
    Public Property DelFlg As Integer = -1

    ''' <summary>
    ''' 読込データコピー処理
    ''' </summary>
    ''' <param name="prmDAT"></param>
    ''' <remarks></remarks>
    Public Sub CopyProperty(ByVal prmDAT As TC_SYOSIKI)
        ' SyoshikiMei goes through its setter, so ModFlg follows a real change. DelFlg is copied
        ' directly, so a copied delete mark is acted on by the next save.
        Me.SyoshikiMei = prmDAT.SyoshikiMei
        Me.DelFlg = prmDAT.DelFlg
    End Sub

    ''' <summary>
    ''' データベース更新処理
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub updateM_SYOSIKI(ByVal prmDB As ComLib.DB.clsDB)
        Try
            ' No existence check runs here, so AddFlg has to be cleared for a row that is already
            ' stored; otherwise the insert is attempted again.
            If Me.DelFlg = 1 Then
                Me.DeleteData(prmDB)
            ElseIf Me.AddFlg = 1 Then
                Me.InsertData(prmDB)
            ElseIf Me.ModFlg = 1 Then
                Me.UpdateData(prmDB)
            End If
            ' Skipped if a statement throws, which leaves the flags in place for a retry. DelFlg
            ' keeps its value.
            Me.AddFlg = 0
            Me.ModFlg = 0
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub InsertData(ByVal prmDB As ComLib.DB.clsDB)
        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendLine(" INSERT INTO M_SYOSIKI ( ")
            sql.AppendLine("      TeacherId ")
            sql.AppendLine("     ,Nendo ")
            sql.AppendLine("     ,SyoshikiMei ")
            sql.AppendLine(" ) VALUES ( ")
            sql.AppendLine("      " + ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvStr(Me.SyoshikiMei))
            sql.AppendLine(" ) ")
            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub UpdateData(ByVal prmDB As ComLib.DB.clsDB)
        Try
            Dim sql As New System.Text.StringBuilder
            ' Only TeacherId and Nendo are in the WHERE clause, so every row for that pair
            ' receives the new SyoshikiMei.
            sql.AppendLine(" UPDATE M_SYOSIKI ")
            sql.AppendLine(" SET ")
            sql.AppendLine("      SyoshikiMei = " + ComShare.clsUtil.gfncNullCnvStr(Me.SyoshikiMei))
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " + ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " + ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every row for this TeacherId and the current G_Nendo.
    ''' </summary>
    Private Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB)
        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendLine(" DELETE FROM M_SYOSIKI ")
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " + ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " + ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
