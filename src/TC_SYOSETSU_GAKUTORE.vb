''' <summary>
''' Holds one M_SYOSETSU_GAKUTORE row keyed by TeacherId, Nendo, Nen, SubjectCd and TangenCd, and
''' saves it with one delete, insert or update chosen from AddFlg, DelFlg and ModFlg. Changing Gengo
''' or Status sets ModFlg to 1, and the Status setter also records the first value it receives in
''' OriginalStatus. updateM_SYOSETSU_GAKUTORE runs the chosen statement, then makes OriginalStatus
''' equal to Status and clears AddFlg and ModFlg. In every statement the Nendo column comes from the
''' global G_Nendo.
''' </summary>
Public Class TC_SYOSETSU_GAKUTORE
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property SubjectCd As Integer = -1
    Public Property TangenCd As String = String.Empty
    Public Property OriginalStatus As Integer = -1
    ''' <summary>
    ''' Starts at -1, so the first assignment of any other value, for example when a loaded row is
    ''' copied in, already sets ModFlg to 1.
    ''' </summary>
    Dim _Gengo As Integer = -1
    Public Property Gengo As Integer
        Get
            Return _Gengo
        End Get
        Set(value As Integer)
            If Not value = _Gengo Then
                _Gengo = value
                ModFlg = 1
            End If
        End Set

    End Property
    Dim _Status As Integer = -1
    Public Property Status As Integer
        Get
            Return _Status
        End Get
        Set(value As Integer)
            ' OriginalStatus is filled only while it is still -1, so it keeps the first Status
            ' assigned. Example: a fresh instance set to 2 and then to 3 has OriginalStatus 2 and
            ' Status 3 until the next save. Assigning -1 leaves OriginalStatus at -1.
            If Me.OriginalStatus = -1 Then Me.OriginalStatus = value
            If Not value = _Status Then
                _Status = value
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
    Public Sub CopyProperty(ByVal prmDAT As TC_SYOSETSU_GAKUTORE)
        ' Both values go through their setters, so ModFlg is raised only when a value changes.
        ' DelFlg, AddFlg and the key fields are not copied.
        Me.Gengo = prmDAT.Gengo
        Me.Status = prmDAT.Status
    End Sub

    ''' <summary>
    ''' データベース更新処理
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub updateM_SYOSETSU_GAKUTORE(ByVal prmDB As ComLib.DB.clsDB)
        Try
            ' No existence check runs here. An instance left at the default AddFlg of 1 is
            ' inserted even if its keyed row is already in the table.
            If Me.DelFlg = 1 Then
                Me.DeleteData(prmDB)
            ElseIf Me.AddFlg = 1 Then
                Me.InsertData(prmDB)
            ElseIf Me.ModFlg = 1 Then
                Me.UpdateData(prmDB)
            End If
            ' Makes the saved Status the new baseline. Like the flag resets, this step is skipped
            ' when the SQL throws.
            Me.OriginalStatus = Me.Status
            Me.AddFlg = 0
            Me.ModFlg = 0
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the five key columns together with Gengo and Status, passing each value through the
    ''' clsUtil helpers before it is joined into the SQL text.
    ''' </summary>
    Private Sub InsertData(ByVal prmDB As ComLib.DB.clsDB)
        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendLine(" INSERT INTO M_SYOSETSU_GAKUTORE ( ")
            sql.AppendLine("      TeacherId ")
            sql.AppendLine("     ,Nendo ")
            sql.AppendLine("     ,Nen ")
            sql.AppendLine("     ,SubjectCd ")
            sql.AppendLine("     ,TangenCd")
            sql.AppendLine("     ,Gengo ")
            sql.AppendLine("     ,Status ")
            sql.AppendLine(" ) VALUES ( ")
            sql.AppendLine("      " + ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvStr(Me.TangenCd))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Me.Gengo.ToString))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Me.Status.ToString))
            sql.AppendLine(" ) ")
            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Only Gengo and Status are rewritten. The WHERE clause uses the same five key columns as
    ''' DeleteData.
    ''' </summary>
    Private Sub UpdateData(ByVal prmDB As ComLib.DB.clsDB)
        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendLine(" UPDATE M_SYOSETSU_GAKUTORE SET ")
            sql.AppendLine("      Gengo = " + ComShare.clsUtil.gfncNullCnvInt(Me.Gengo.ToString))
            sql.AppendLine("     ,Status = " + ComShare.clsUtil.gfncNullCnvInt(Me.Status.ToString))
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " + ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " + ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " + ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     SubjectCd = " + ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     TangenCd = " + ComShare.clsUtil.gfncNullCnvStr(Me.TangenCd))
            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB)
        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendLine(" DELETE FROM M_SYOSETSU_GAKUTORE ")
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " + ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " + ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " + ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     SubjectCd = " + ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     TangenCd = " + ComShare.clsUtil.gfncNullCnvStr(Me.TangenCd))
            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
