''' <summary>
''' A[\bg(M_DOTOKU_KANTEN)ClX
''' </summary>
''' <remarks>
''' </remarks>
Public Class TC_DOTOKU_KANTEN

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

    ''' <summary></summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property KantenNm() As String = String.Empty

    ''' <summary>\[gNo</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SortNo() As Integer = -1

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
    Public Sub updateM_DOTOKU_KANTEN(ByVal prmDB As ComLib.DB.clsDB)

        '폜
        If Me.DelFlg = 1 Then
            ' Delete has priority over AddFlg, and DelFlg is not reset. An object left with DelFlg
            ' = 1 therefore repeats all three deletes in DeleteData on each call.
            Me.DeleteData(prmDB)

        Else
            'SOt
            If Me.AddFlg = 1 Then
                ' Any AddFlg other than 1 leads to UpdateData, which never creates a row.
                Me.InsertData(prmDB)
            Else
                Me.UpdateData(prmDB)
            End If

        End If
        ' Resetting AddFlg after the write means the same object updates on its next call. When
        ' InsertData throws, this line is not reached and AddFlg keeps the value 1.
        Me.AddFlg = 0

    End Sub

    ''' <summary>
    ''' f[^o^
    ''' </summary>
    ''' <param name="prmDB">(in)DBRl[V</param>
    ''' <remarks></remarks>
    Private Sub InsertData(ByVal prmDB As ComLib.DB.clsDB)

        Try
            Dim strSql As New System.Text.StringBuilder
            ' Nendo is taken from ComShare.GL.clsGlobal.G_Nendo rather than from this object. The
            ' six columns and the six values must stay in the same order.
            strSql.AppendLine(" INSERT INTO M_DOTOKU_KANTEN ( ")
            strSql.AppendLine("      TeacherId")
            strSql.AppendLine("     ,Nendo")
            strSql.AppendLine("     ,Nen")
            strSql.AppendLine("     ,RenNo")
            strSql.AppendLine("     ,KantenNm")
            strSql.AppendLine("     ,SortNo")
            strSql.AppendLine(" ) VALUES ( ")
            strSql.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            strSql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            strSql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            strSql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString()))
            strSql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.KantenNm))
            ' SortNo defaults to -1 like Nen and RenNo, so an unset SortNo is written as the text
            ' "-1" handed to gfncNullCnvInt.
            strSql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.SortNo.ToString()))
            strSql.AppendLine(" ) ")

            prmDB.Execute(strSql.ToString, False)

        Catch ex As Exception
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

            ' KantenNm and SortNo are the only columns changed, while TeacherId, Nendo, Nen and
            ' RenNo select the row. This method does not check how many rows were affected, so a
            ' key that matches nothing passes unnoticed here.
            strSql.AppendLine(" UPDATE M_DOTOKU_KANTEN ")
            strSql.AppendLine(" SET ")
            strSql.AppendLine("      KantenNm = " & ComShare.clsUtil.gfncNullCnvStr(Me.KantenNm))
            strSql.AppendLine("     ,SortNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.SortNo.ToString()))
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

    ''' <summary>
    ''' f[^폜.
    ''' </summary>
    ''' <param name="prmDB">DBRl[V</param>
    ''' <remarks></remarks>
    Private Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB)

        Try
            'KSe[u
            Dim strSql As New System.Text.StringBuilder

            ' DeleteData runs three separate statements in order: this row, then its
            ' M_DOTOKU_KANTEN_NERAI rows, then D_DOTOKU_HOJOBO rows. Nothing in this method groups
            ' them, so if one Execute throws, the later statements are not run, while the earlier
            ' ones were already sent to prmDB.
            strSql.AppendLine(" DELETE FROM M_DOTOKU_KANTEN ")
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


            'JeS[u
            strSql = New System.Text.StringBuilder
            ' A new StringBuilder is needed here, since appending to the old one would send the
            ' first DELETE again, joined to this one. This statement matches only TeacherId,
            ' Nendo, Nen and RenNo. It therefore removes every M_DOTOKU_KANTEN_NERAI row for this
            ' RenNo whatever its DotokuCd and KyozaiCd, unlike the delete in
            ' TC_DOTOKU_KANTEN_NERAI, which also needs both codes.
            strSql.AppendLine(" DELETE FROM M_DOTOKU_KANTEN_NERAI ")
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


            'vœϔ\an폜
            strSql = New System.Text.StringBuilder
            ' This delete is keyed differently from the two above. It uses this object's RenNo and
            ' G_Nendo, but the teacher and Nen come from ComShare.GL.clsGlobal.G_TeacherId and
            ' G_Nen inside the subquery, not from TeacherId and Nen on this object.
            strSql.AppendLine(" DELETE FROM D_DOTOKU_HOJOBO ")
            strSql.AppendLine(" WHERE ")
            strSql.AppendLine("     0 = 0 ")
            strSql.AppendLine(" AND ")
            strSql.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            strSql.AppendLine(" AND ")
            strSql.AppendLine("     RenNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString()))
            strSql.AppendLine(" AND ")
            ' The subquery collects JidoId values from D_JIDO_CLASS, joined to D_JIDO on class and
            ' JidoId, and to the M_CLASS row of that class for the global teacher and Nen. Only
            ' D_DOTOKU_HOJOBO rows for those JidoIds, this Nendo and this RenNo are removed. If
            ' the subquery finds none, IN matches nothing and no row is deleted.
            strSql.AppendLine("     JidoId IN (")
            strSql.AppendLine("         SELECT A.JidoId")
            strSql.AppendLine("         FROM ")
            strSql.AppendLine("             D_JIDO_CLASS A ")
            strSql.AppendLine("         INNER JOIN ")
            strSql.AppendLine("             D_JIDO B ")
            strSql.AppendLine("         ON ")
            strSql.AppendLine("             A.ClassIdJido = B.ClassId ")
            strSql.AppendLine("         AND ")
            strSql.AppendLine("             A.JidoId = B.JidoId ")
            strSql.AppendLine("         INNER JOIN ")
            strSql.AppendLine("             M_CLASS C ")
            strSql.AppendLine("         ON ")
            strSql.AppendLine("             B.ClassId = C.ClassId ")
            strSql.AppendLine("         AND")
            strSql.AppendLine("             C.TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(ComShare.GL.clsGlobal.G_TeacherId))
            strSql.AppendLine("         AND")
            strSql.AppendLine("             C.Nen = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nen.ToString))
            strSql.AppendLine("         WHERE ")
            strSql.AppendLine("             0 = 0")
            strSql.AppendLine("         AND")
            ' Only D_JIDO_CLASS rows whose ClassIdJido equals their ClassId take part, so rows
            ' where the two class columns differ add no JidoId.
            strSql.AppendLine("             A.ClassIdJido = A.ClassId")
            strSql.AppendLine("     )")

            prmDB.Execute(strSql.ToString, False)


        Catch ex As Exception
            ' A bare Throw passes the exception on unchanged, with any earlier deletes from this
            ' method already sent to prmDB.
            Throw
        End Try

    End Sub

#End Region

End Class
