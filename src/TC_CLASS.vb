Option Strict On

Imports ComLib.DB
Imports ComLib.StringBuilderEx
Imports ComShare
Imports ComShare.CS

Imports System.Text

''' <summary>
''' Holds one class row for a teacher, with numeric properties starting at -1 and string properties
''' at an empty string until a caller fills them in. ToString turns the row into display text, and
''' UpdateOpenFlg writes OpenFlg back to the database.
''' </summary>
Public Class TC_CLASS

    ''' <summary>
    '''  TeacherId
    ''' </summary>
    Public Property TeacherId As String = String.Empty

    ''' <summary>
    '''  ClassId
    ''' </summary>
    Public Property ClassId As String = String.Empty

    ''' <summary>
    '''  Teacher名
    ''' </summary>
    Public Property TeacherNm As String = String.Empty

    ''' <summary>
    '''  Teacher区分
    ''' </summary>
    Public Property TeacherKbn As Integer = -1

    ''' <summary>
    '''  クラス区分
    ''' </summary>
    Public Property ClassKbn As Integer = -1

    ''' <summary>
    '''  年
    ''' </summary>
    Public Property Nen As Integer = -1

    ''' <summary>
    '''  組
    ''' </summary>
    Public Property Kumi As String = String.Empty

    ''' <summary>
    '''  ClassNo
    ''' </summary>
    Public Property ClassNo As Integer = -1

    ''' <summary>
    '''  教科コード
    ''' </summary>
    Public Property SubjectCd As Integer = -1

    ''' <summary>
    '''  公開フラグ
    ''' </summary>
    Public Property OpenFlg As Integer = -1

    ''' <summary>
    '''  人数
    ''' </summary>
    Public Property Ninzu As Integer = -1

    ''' <summary>
    '''  DelFlg
    ''' </summary>
    Public Property DelFlg As Integer = -1

    ''' <summary>
    ''' When ZenkoSyuuan is True and JD_BASE is set, ToString returns JD_BASE.Name ahead of any
    ''' teacher or class text. When ZenkoSyuuan is False, ToString ignores both JD_BASE and the
    ''' teacher.
    ''' </summary>
    Public Property JD_BASE As ComClass.JD_BASE = Nothing
    Public Property ZenkoSyuuan As Boolean = False

    ''' <summary>
    ''' The result depends on ZenkoSyuuan and TeacherKbn. For example, with Nen 3 and Kumi "2",
    ''' ZenkoSyuuan False gives "3年2組". ZenkoSyuuan True, with no JD_BASE and a non-専科 teacher,
    ''' gives "3年2組 " plus TeacherNm plus " 先生".
    ''' </summary>
    Public Overrides Function ToString() As String
        If Me.ZenkoSyuuan = True Then
            If JD_BASE IsNot Nothing Then Return JD_BASE.Name
            ' The 専科 enum value is turned into its ID and converted with CInt before comparing it
            ' with TeacherKbn. A match drops the grade and class prefix, so only the teacher name
            ' and " 先生" are returned.
            If TeacherKbn = CInt(clsCst.先生区分.専科.ToID) Then
                Return TeacherNm + " 先生"
            Else
                Return Me.Nen.ToString + "年" + Me.Kumi + "組 " + Me.TeacherNm + " 先生"
            End If
        Else
            Return Me.Nen.ToString + "年" + Me.Kumi + "組"
        End If
    End Function

    ''' <summary>
    ''' Only the OpenFlg column is written. The M_CLASS row is chosen by TeacherId and ClassId, so
    ''' changes to other properties on this object are not saved here. Values are placed through the
    ''' {0} placeholder of StringBuilderEx.AppendLine instead of by concatenation.
    ''' </summary>
    Public Sub UpdateOpenFlg(DB As ComLib.DB.clsDB)
        Dim sql As StringBuilderEx
        Try
            'Update
            sql = New StringBuilderEx
            With sql
                .AppendLine("UPDATE M_CLASS")
                .AppendLine("SET")
                .AppendLine("    OpenFlg = {0}", Me.OpenFlg)
                .AppendLine("WHERE")
                .AppendLine("    TeacherId = {0}", Me.TeacherId)
                .AppendLine("AND ClassId = {0}", Me.ClassId)
            End With
            DB.Execute(sql.ToString, False)
        Catch ex As Exception
            ' Throw with no argument rethrows the same exception and keeps its original stack
            ' trace, so the caller sees the database error unchanged.
            Throw
        End Try
    End Sub

End Class

''' <summary>
''' 道徳_チェックポイント
''' </summary>
Public Class TC_DOTOKU_CHECKPOINT

    ''' <summary>
    ''' TeacherId
    ''' </summary>
    Public Property TeacherId As String = String.Empty
    ''' <summary>
    ''' 年
    ''' </summary>
    Public Property Nen As Integer = -1
    ''' <summary>
    ''' 連番
    ''' </summary>
    Public Property RenNo As Integer = -1
    ''' <summary>
    ''' チェックポイント
    ''' </summary>
    Public Property CPNm As String = String.Empty
    ''' <summary>
    ''' 系統No
    ''' </summary>
    Public Property KeitouNo As Integer = -1
    ''' <summary>
    ''' 追加フラグ(1:追加、1以外:追加以外)
    ''' </summary>
    Public Property AddFlg As Integer = 0
    ''' <summary>
    ''' 削除フラグ(1:削除、1以外:削除以外)
    ''' </summary>
    Public Property DelFlg As Integer = 0

    ''' <summary>
    ''' 保存処理
    ''' </summary>
    Public Sub updateM_DOTOKU_CHECKPOINT(prmDB As ComLib.DB.clsDB)

        ' DelFlg is checked first, so an object with both DelFlg and AddFlg set to 1 is deleted
        ' and never inserted. If that row was never inserted, the DELETE simply matches nothing.
        ' AddFlg is reset afterwards so that saving the same object again updates the row instead
        ' of inserting a duplicate. If the database call throws, the reset is skipped and AddFlg
        ' stays 1.
        If Me.DelFlg = 1 Then
            'DELETE
            Me.DeleteData(prmDB)
        Else
            ' Any AddFlg other than 1, including the default 0, leads to an UPDATE of the existing
            ' row.
            If Me.AddFlg = 1 Then
                'INSERT
                Me.InsertData(prmDB)
            Else
                'UPDATE
                Me.UpdateData(prmDB)
            End If
        End If

        '追加フラグを戻す
        Me.AddFlg = 0

    End Sub

    ''' <summary>
    ''' Nendo is not a property of this class. It is read from the global G_Nendo each time the
    ''' method is called, so the row's key is TeacherId, the current global Nendo, Nen and RenNo.
    ''' UpdateData and DeleteData match rows on the same four columns.
    ''' </summary>
    Private Sub InsertData(prmDB As ComLib.DB.clsDB)

        Dim sql As StringBuilder

        Try

            sql = New StringBuilder

            'Insert
            sql.AppendLine(" INSERT INTO M_DOTOKU_CHECKPOINT ( ")
            sql.AppendLine("      TeacherId")
            sql.AppendLine("     ,Nendo")
            sql.AppendLine("     ,Nen")
            sql.AppendLine("     ,RenNo")
            sql.AppendLine("     ,CPNm")
            sql.AppendLine("     ,KeitouNo")
            sql.AppendLine(" ) VALUES ( ")
            ' Each value is concatenated into the SQL text after going through gfncNullCnvStr or
            ' gfncNullCnvInt. Integer properties are passed as their ToString text, so a property
            ' left at its default is passed as "-1".
            sql.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))
            sql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString))
            sql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.CPNm))
            sql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.KeitouNo.ToString))
            sql.AppendLine(" ) ")

            'DB実行
            prmDB.Execute(sql.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Only CPNm and KeitouNo are changed. Changing Nen or RenNo on an existing object does not
    ''' move the row; it makes the WHERE clause point at a different row, or at none.
    ''' </summary>
    Private Sub UpdateData(prmDB As ComLib.DB.clsDB)

        Dim sql As StringBuilder

        Try

            sql = New StringBuilder

            'update
            sql.AppendLine(" UPDATE M_DOTOKU_CHECKPOINT ")
            sql.AppendLine(" SET ")
            sql.AppendLine("      CPNm = " & ComShare.clsUtil.gfncNullCnvStr(Me.CPNm))
            sql.AppendLine("     ,KeitouNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.KeitouNo.ToString))
            sql.AppendLine(" WHERE ")
            ' 0 = 0 is always true, so every real condition that follows can begin with AND in the
            ' same way.
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine(" AND")
            sql.AppendLine("     RenNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString))

            'DB実行
            prmDB.Execute(sql.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Only the M_DOTOKU_CHECKPOINT row with the four-column key is removed. The global G_Nendo
    ''' must still be the value it had when the row was written, otherwise nothing matches.
    ''' </summary>
    Private Sub DeleteData(prmDB As ComLib.DB.clsDB)

        Dim sql As StringBuilder

        Try
            sql = New StringBuilder

            'delete
            sql.AppendLine(" DELETE FROM M_DOTOKU_CHECKPOINT ")
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine(" AND")
            sql.AppendLine("     RenNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString))

            'DB実行
            prmDB.Execute(sql.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class


''' <summary>
''' 道徳_評価項目（1,2,3,4役割分担）
''' </summary>
Public Class TC_DOTOKU_HOJOBO

    ''' <summary>
    ''' TeacherId
    ''' </summary>
    Public Property TeacherId As String = String.Empty
    ''' <summary>
    ''' 年
    ''' </summary>
    Public Property Nen As Integer = -1
    ''' <summary>
    ''' 学期
    ''' </summary>
    Public Property Gaki As Integer = -1
    ''' <summary>
    ''' 連番
    ''' </summary>
    Public Property RenNo As Integer = -1
    ''' <summary>
    ''' 評価項目
    ''' </summary>
    Public Property HyokaNm As String = String.Empty
    ''' <summary>
    ''' 並び順
    ''' </summary>
    Public Property SortNo As Integer = -1
    ''' <summary>
    ''' 追加フラグ(1:追加、1以外:追加以外)
    ''' </summary>
    Public Property AddFlg As Integer = 0
    ''' <summary>
    ''' 削除フラグ(1:削除、1以外:削除以外)
    ''' </summary>
    Public Property DelFlg As Integer = 0

    ''' <summary>
    ''' 保存処理
    ''' </summary>
    Public Sub updateM_DOTOKU_HOJOBO(prmDB As ComLib.DB.clsDB)

        ' The flag handling is the same as in the checkpoint class: delete wins over add, any
        ' AddFlg other than 1 means UPDATE, and AddFlg goes back to 0 only if the chosen call
        ' returns without throwing.
        If Me.DelFlg = 1 Then
            'DELETE
            Me.DeleteData(prmDB)
        Else
            If Me.AddFlg = 1 Then
                'INSERT
                Me.InsertData(prmDB)
            Else
                'UPDATE
                Me.UpdateData(prmDB)
            End If
        End If

        '追加フラグを戻す
        Me.AddFlg = 0

    End Sub

    ''' <summary>
    ''' The key is TeacherId, the global G_Nendo, Nen, Gaki and RenNo. It has one more column (Gaki)
    ''' than the checkpoint key, and UpdateData and DeleteData repeat all five columns in their
    ''' WHERE clauses.
    ''' </summary>
    Private Sub InsertData(prmDB As ComLib.DB.clsDB)

        Dim sql As StringBuilder

        Try

            sql = New StringBuilder

            'Insert
            sql.AppendLine(" INSERT INTO M_DOTOKU_HOJOBO ( ")
            sql.AppendLine("      TeacherId")
            sql.AppendLine("     ,Nendo")
            sql.AppendLine("     ,Nen")
            sql.AppendLine("     ,Gaki")
            sql.AppendLine("     ,RenNo")
            sql.AppendLine("     ,HyokaNm")
            sql.AppendLine("     ,SortNo")
            sql.AppendLine(" ) VALUES ( ")
            sql.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))
            sql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Gaki.ToString))
            sql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString))
            sql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.HyokaNm))
            sql.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.SortNo.ToString))
            sql.AppendLine(" ) ")

            'DB実行
            prmDB.Execute(sql.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Only HyokaNm and SortNo can be changed here. The five key columns decide which row is
    ''' updated.
    ''' </summary>
    Private Sub UpdateData(prmDB As ComLib.DB.clsDB)

        Dim sql As StringBuilder

        Try

            sql = New StringBuilder

            'update
            sql.AppendLine(" UPDATE M_DOTOKU_HOJOBO ")
            sql.AppendLine(" SET ")
            sql.AppendLine("      HyokaNm = " & ComShare.clsUtil.gfncNullCnvStr(Me.HyokaNm))
            sql.AppendLine("     ,SortNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.SortNo.ToString))
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Gaki = " & ComShare.clsUtil.gfncNullCnvInt(Me.Gaki.ToString))
            sql.AppendLine(" AND")
            sql.AppendLine("     RenNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString))

            'DB実行
            prmDB.Execute(sql.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Two statements run as separate Execute calls, in order: first the master row in
    ''' M_DOTOKU_HOJOBO, then the matching rows in D_DOTOKU_HOJOBO. If the first call throws, the
    ''' second is never attempted.
    ''' </summary>
    Private Sub DeleteData(prmDB As ComLib.DB.clsDB)

        Dim sql As StringBuilder

        Try
            sql = New StringBuilder

            'delete
            sql.AppendLine(" DELETE FROM M_DOTOKU_HOJOBO ")
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Gaki = " & ComShare.clsUtil.gfncNullCnvInt(Me.Gaki.ToString))
            sql.AppendLine(" AND")
            sql.AppendLine("     RenNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString))

            'DB実行
            prmDB.Execute(sql.ToString, False)

            ' The D_DOTOKU_HOJOBO rows are matched on G_Nendo, Gaki and RenNo, plus a JidoId
            ' subquery. There is no direct TeacherId or Nen condition. The teacher and grade
            ' instead come from the globals G_TeacherId and G_Nen inside the subquery, not from
            ' this object's TeacherId and Nen.
            sql = New StringBuilder
            'delete
            sql.AppendLine(" DELETE FROM D_DOTOKU_HOJOBO ")
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Gaki = " & ComShare.clsUtil.gfncNullCnvInt(Me.Gaki.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     RenNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString))
            sql.AppendLine(" AND ")
            ' The subquery collects JidoId values from D_JIDO_CLASS rows whose JidoId and
            ' ClassIdJido match a D_JIDO row. That D_JIDO row's ClassId must belong to an M_CLASS
            ' row for the global teacher and grade.
            sql.AppendLine("     JidoId IN (")
            sql.AppendLine("         SELECT A.JidoId")
            sql.AppendLine("         FROM ")
            sql.AppendLine("             D_JIDO_CLASS A ")
            sql.AppendLine("         INNER JOIN ")
            sql.AppendLine("             D_JIDO B ")
            sql.AppendLine("         ON ")
            sql.AppendLine("             A.ClassIdJido = B.ClassId ")
            sql.AppendLine("         AND ")
            sql.AppendLine("             A.JidoId = B.JidoId ")
            sql.AppendLine("         INNER JOIN ")
            sql.AppendLine("             M_CLASS C ")
            sql.AppendLine("         ON ")
            sql.AppendLine("             B.ClassId = C.ClassId ")
            sql.AppendLine("         AND")
            sql.AppendLine("             C.TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(ComShare.GL.clsGlobal.G_TeacherId))
            sql.AppendLine("         AND")
            sql.AppendLine("             C.Nen = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nen.ToString))
            sql.AppendLine("         WHERE ")
            sql.AppendLine("             0 = 0")
            sql.AppendLine("         AND")
            ' Keeps only the D_JIDO_CLASS rows whose ClassIdJido equals their own ClassId. Rows
            ' where the two class ids differ add no JidoId to the list.
            sql.AppendLine("             A.ClassIdJido = A.ClassId")
            sql.AppendLine("     )")

            'DB実行
            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            ' The rethrow lets a failure in either DELETE reach the caller unchanged.
            Throw
        End Try

    End Sub


End Class
