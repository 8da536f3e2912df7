''' <summary>
''' Holds one M_SINDAN_KAN row and saves it through a clsDB connection, choosing delete, insert or
''' update from three integer flags. A new instance starts with AddFlg 1 and with ModFlg and DelFlg
''' at -1, so it is treated as an insert until it is saved, and changing Sindanbun sets ModFlg to 1.
''' updateM_SINDAN_KAN is the entry point: it first asks ExistData whether the keyed row is already
''' stored, then runs one of the three private SQL builders and clears AddFlg and ModFlg. In every
''' statement the Nendo column comes from the global G_Nendo, not from the instance. Compare and the
''' &gt; and &lt; operators order instances by TestCd, SubjectCd, KantenCd and Hyoka.
''' </summary>
Public Class TC_SINDAN_KAN
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property TestCd As String = String.Empty
    Public Property KantenCd As Integer = -1
    Public Property Hyoka As String = String.Empty
    Public Property SubjectCd As Integer = -1
    Dim _Sindanbun As String = String.Empty
    Public Property Sindanbun As String
        Get
            Return _Sindanbun
        End Get
        Set(value As String)
            ' Assigning the current value leaves ModFlg alone, so writing back unchanged text does
            ' not cause an UPDATE. In Visual Basic, Nothing compares equal to an empty string
            ' here, so assigning Nothing over the empty default is not a change either.
            If Not value = _Sindanbun Then
                _Sindanbun = value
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
    Public Sub CopyProperty(ByVal prmDAT As TC_SINDAN_KAN)
        ' Sindanbun goes through its setter, so ModFlg becomes 1 only if the copied text differs.
        ' DelFlg is copied as it is, and the key fields and AddFlg are left untouched.
        Me.Sindanbun = prmDAT.Sindanbun
        Me.DelFlg = prmDAT.DelFlg
    End Sub

    ''' <summary>
    ''' Result of Compare, which only the &gt; and &lt; operators read.
    ''' </summary>
    Private Enum 比較結果
        大きい = 0
        小さい = 1
        等しい = 2
    End Enum

    ''' <summary>
    ''' Checks TestCd, SubjectCd, KantenCd and Hyoka in that order and returns at the first field
    ''' that differs; TeacherId and Nen are not compared. Strings use the Visual Basic &lt; and &gt;
    ''' operators, so their order follows the Option Compare setting. Example: if the TestCd values
    ''' are equal and SubjectCd is 3 against 5, the result is 小さい before KantenCd is looked at.
    ''' </summary>
    Private Function Compare(ByVal DAT As TC_SINDAN_KAN) As 比較結果
        If Me.TestCd < DAT.TestCd Then
            Return 比較結果.小さい
        ElseIf Me.TestCd > DAT.TestCd Then
            Return 比較結果.大きい
        End If
        If Me.SubjectCd < DAT.SubjectCd Then
            Return 比較結果.小さい
        ElseIf Me.SubjectCd > DAT.SubjectCd Then
            Return 比較結果.大きい
        End If
        If Me.KantenCd < DAT.KantenCd Then
            Return 比較結果.小さい
        ElseIf Me.KantenCd > DAT.KantenCd Then
            Return 比較結果.大きい
        End If
        If Me.Hyoka < DAT.Hyoka Then
            Return 比較結果.小さい
        ElseIf Me.Hyoka > DAT.Hyoka Then
            Return 比較結果.大きい
        End If
        ' All four fields match, so both operators return False for this pair.
        Return 比較結果.等しい
    End Function

    ''' <summary>
    ''' Visual Basic requires &gt; and &lt; to be declared as a pair. Each one calls Compare on
    ''' DAT1, so DAT1 must not be Nothing.
    ''' </summary>
    Public Shared Operator >(ByVal DAT1 As TC_SINDAN_KAN, ByVal DAT2 As TC_SINDAN_KAN) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.大きい Then
            Return True
        Else
            Return False
        End If
    End Operator

    Public Shared Operator <(ByVal DAT1 As TC_SINDAN_KAN, ByVal DAT2 As TC_SINDAN_KAN) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.小さい Then
            Return True
        Else
            Return False
        End If
    End Operator

    ''' <summary>
    ''' データベース更新処理
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub updateM_SINDAN_KAN(ByVal prmDB As ComLib.DB.clsDB)
        Try
            ' Without a TestCd nothing is written and the flags keep their values, so the same
            ' pending change is attempted again on the next call.
            If String.IsNullOrEmpty(TestCd) Then Return

            ' An instance still marked for insert is checked against the table first. If the keyed
            ' row already exists, the instance is switched to the update path, so saving it again
            ' does not insert a second row.
            If Me.AddFlg = 1 Then
                If Me.ExistData(prmDB) Then
                    Me.AddFlg = 0
                    Me.ModFlg = 1
                End If
            End If
            ' Delete takes precedence over insert, and insert over update, so at most one
            ' statement runs per call.
            If Me.DelFlg = 1 Then
                Me.DeleteData(prmDB)
            ElseIf Me.AddFlg = 1 Then
                Me.InsertData(prmDB)
            ElseIf Me.ModFlg = 1 Then
                Me.UpdateData(prmDB)
            End If
            ' Reached only when the SQL succeeds. An exception skips these resets and is rethrown,
            ' so the flags still describe the pending change. DelFlg is never reset here.
            Me.AddFlg = 0
            Me.ModFlg = 0
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when at least one row matches TeacherId, Nendo, Nen, TestCd, SubjectCd,
    ''' KantenCd and Hyoka. UpdateData and DeleteData filter on the same seven columns.
    ''' </summary>
    Private Function ExistData(ByVal prmDB As ComLib.DB.clsDB) As Boolean

        Dim rtn As Boolean = False
        Try
            Dim sql As New System.Text.StringBuilder()
            sql.AppendLine(" SELECT")
            sql.AppendLine("     TeacherId")
            sql.AppendLine(" FROM")
            sql.AppendLine("     M_SINDAN_KAN ")
            sql.AppendLine(" WHERE ")
            ' This condition is always true, so every filter that follows can begin with AND.
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " + ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " + ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " + ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     TestCd = " + ComShare.clsUtil.gfncNullCnvStr(Me.TestCd))
            sql.AppendLine(" AND ")
            sql.AppendLine("     SubjectCd = " + ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     KantenCd = " + ComShare.clsUtil.gfncNullCnvInt(Me.KantenCd.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Hyoka = " + ComShare.clsUtil.gfncNullCnvStr(Me.Hyoka))
            ' Using disposes the DataTable once its row count has been read.
            Using DT As DataTable = prmDB.Fill(sql.ToString)
                If DT.Rows.Count > 0 Then
                    rtn = True
                End If
            End Using
        Catch ex As Exception
            Throw
        End Try

        Return rtn
    End Function

    ''' <summary>
    ''' Writes the seven key columns plus Sindanbun. Each value passes through the gfncNullCnvStr or
    ''' gfncNullCnvInt helper before it is joined into the SQL text.
    ''' </summary>
    Private Sub InsertData(ByVal prmDB As ComLib.DB.clsDB)

        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendLine(" INSERT INTO M_SINDAN_KAN ( ")
            sql.AppendLine("      TeacherId ")
            sql.AppendLine("     ,Nendo ")
            sql.AppendLine("     ,Nen ")
            sql.AppendLine("     ,SubjectCd")
            sql.AppendLine("     ,TestCd")
            sql.AppendLine("     ,KantenCd")
            sql.AppendLine("     ,Hyoka")
            sql.AppendLine("     ,Sindanbun")
            sql.AppendLine(" ) VALUES ( ")
            sql.AppendLine("      " + ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvStr(Me.TestCd))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvInt(Me.KantenCd.ToString))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvStr(Me.Hyoka))
            sql.AppendLine("     ," + ComShare.clsUtil.gfncNullCnvStr(Me.Sindanbun))
            sql.AppendLine(" ) ")
            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Sets SubjectCd and Sindanbun on the row whose seven key columns match this instance.
    ''' </summary>
    Private Sub UpdateData(ByVal prmDB As ComLib.DB.clsDB)

        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendLine(" UPDATE M_SINDAN_KAN SET ")
            sql.AppendLine("      SubjectCd = " + ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            sql.AppendLine("     ,Sindanbun = " + ComShare.clsUtil.gfncNullCnvStr(Me.Sindanbun))
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " + ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " + ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " + ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     TestCd = " + ComShare.clsUtil.gfncNullCnvStr(Me.TestCd))
            sql.AppendLine(" AND ")
            sql.AppendLine("     SubjectCd = " + ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     KantenCd = " + ComShare.clsUtil.gfncNullCnvInt(Me.KantenCd.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Hyoka = " + ComShare.clsUtil.gfncNullCnvStr(Me.Hyoka))
            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Removes the row matched by the same seven columns that ExistData checks.
    ''' </summary>
    Private Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB)

        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendLine(" DELETE FROM M_SINDAN_KAN ")
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " + ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " + ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " + ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     TestCd = " + ComShare.clsUtil.gfncNullCnvStr(Me.TestCd))
            sql.AppendLine(" AND ")
            sql.AppendLine("     SubjectCd = " + ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     KantenCd = " + ComShare.clsUtil.gfncNullCnvInt(Me.KantenCd.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Hyoka = " + ComShare.clsUtil.gfncNullCnvStr(Me.Hyoka))
            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class
