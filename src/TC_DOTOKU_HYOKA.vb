''' <summary>
''' A[\bg(M_DOTOKU_HYOKA)ClX
''' </summary>
''' <remarks>
''' </remarks>
Public Class TC_DOTOKU_HYOKA

#Region "v[gCX^Ber"
    ''' <summary>
    ''' G[bZ[W󂯓nN饽
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub
#End Region

#Region "o[Zb^Aho[ReBu"
    ''' <summary>plgh</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TeacherId() As String = String.Empty

    ''' <summary>N</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Nen() As Integer = -1

    ''' <summary>sNo</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RenNo() As Integer = -1

    ''' <summary>]\</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HyokaNm() As String = String.Empty

    ''' <summary>INSERTSs֔Flg</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AddFlg() As Integer = 0

    ''' <summary>폜Flg</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DelFlg() As Integer = 0

#End Region

#Region " data insert vs of data "

    ''' <summary>
    ''' DB֓o^
    ''' </summary>
    ''' <param name="prmDB">DB:NVbvReSs֓nDB</param>
    ''' <remarks></remarks>
    Public Sub updateM_DOTOKU_HYOKA(ByVal prmDB As ComLib.DB.clsDB)

        '폜
        If Me.DelFlg = 1 Then
            ' DelFlg = 1 wins over AddFlg, so a row flagged for both is only deleted. Any other
            ' DelFlg value, including the default 0, falls through to insert or update. DelFlg is
            ' never cleared here, so calling again on the same object deletes again.
            Me.DeleteData(prmDB)

        Else
            'SOt
            If Me.AddFlg = 1 Then
                ' AddFlg = 1 selects insert. Every other value, including the default 0, selects
                ' update, so a new object needs AddFlg set to 1 or its row is never created.
                Me.InsertData(prmDB)
            Else
                ' The update matches on the key and changes only HyokaNm. Setting a different
                ' TeacherId, Nen or RenNo before this call therefore targets another row rather
                ' than changing the key.
                Me.UpdateData(prmDB)
            End If

        End If
        ' Clearing AddFlg makes the next call an update. For example, with DelFlg 0 and AddFlg 1,
        ' the first call inserts and a second call on the same object updates that row. If
        ' InsertData throws, this line is skipped and AddFlg stays 1, so a retry inserts again.
        Me.AddFlg = 0

    End Sub

    ''' <summary>
    ''' f[^o^
    ''' </summary>
    ''' <param name="prmDB">(in)DBRl[V</param>
    ''' <remarks></remarks>
    Private Sub InsertData(ByVal prmDB As ComLib.DB.clsDB)

        ' Nendo is not a property of this object. It is read from the shared
        ' ComShare.GL.clsGlobal.G_Nendo when the statement is built, so that value must be set
        ' before this runs, and every object written meanwhile gets the same Nendo.
        Try
            Dim strSql As New System.Text.StringBuilder
            ' The column list and the VALUES list are paired by position, so a column added to one
            ' must be added to the other at the same place.
            strSql.AppendLine(" INSERT INTO M_DOTOKU_HYOKA ( ")
            strSql.AppendLine("      TeacherId")
            strSql.AppendLine("     ,Nendo")
            strSql.AppendLine("     ,Nen")
            strSql.AppendLine("     ,RenNo")
            strSql.AppendLine("     ,HyokaNm")
            strSql.AppendLine(" ) VALUES ( ")
            strSql.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            strSql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            ' Nen and RenNo default to -1, so an object whose key was never set passes the text
            ' "-1" to gfncNullCnvInt.
            strSql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            strSql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString()))
            strSql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.HyokaNm))
            strSql.AppendLine(" ) ")

            prmDB.Execute(strSql.ToString, False)

        Catch ex As Exception
            ' Throw without an argument rethrows the same exception with its original stack trace,
            ' so failures reach the caller of updateM_DOTOKU_HYOKA.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' f[^X.
    ''' </summary>
    ''' <param name="prmDB">DBRl[V</param>
    ''' <remarks></remarks>
    Private Sub UpdateData(ByVal prmDB As ComLib.DB.clsDB)

        Try
            Dim strSql As New System.Text.StringBuilder

            strSql.AppendLine(" UPDATE M_DOTOKU_HYOKA ")
            strSql.AppendLine(" SET ")
            strSql.AppendLine("      HyokaNm = " & ComShare.clsUtil.gfncNullCnvStr(Me.HyokaNm))
            strSql.AppendLine(" WHERE ")
            ' 0 = 0 is always true, so each key condition that follows can begin with AND.
            strSql.AppendLine("     0 = 0 ")
            strSql.AppendLine(" AND ")
            strSql.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            strSql.AppendLine(" AND ")
            strSql.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            strSql.AppendLine(" AND ")
            strSql.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            strSql.AppendLine(" AND")
            strSql.AppendLine("     RenNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString()))

            prmDB.Execute(strSql.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' f[^폜.
    ''' </summary>
    ''' <param name="prmDB">DBRl[V</param>
    ''' <remarks></remarks>
    Private Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB)

        Try
            Dim strSql As New System.Text.StringBuilder

            strSql.AppendLine(" DELETE FROM M_DOTOKU_HYOKA ")
            strSql.AppendLine(" WHERE ")
            strSql.AppendLine("     0 = 0 ")
            strSql.AppendLine(" AND ")
            strSql.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            strSql.AppendLine(" AND ")
            strSql.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            strSql.AppendLine(" AND ")
            strSql.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            strSql.AppendLine(" AND")
            strSql.AppendLine("     RenNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString()))

            prmDB.Execute(strSql.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

End Class
