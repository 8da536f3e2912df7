' Holds one M_DOTOKU_TANGEN row, keyed by teacher, Nen, the global year, DotokuCd and KyozaiCd,
' and writes it back through updateM_DOTOKU_TANGEN. That method picks delete, insert or update
' from DelFlg and AddFlg alone. There is no modified flag, so any call that is neither a delete
' nor an insert runs an UPDATE. Deleting the row also removes D_DOTOKU_HOJOBO and D_DOTOKU_MEMO
' rows for the same year and KyozaiCd, for students found through the current global teacher and
' Nen. ToString builds the display text, optionally prefixed by a mark that depends on DataExist.
Option Strict On
Option Explicit On

Imports System.Text
Imports ComShare
Imports ComShare.clsUtil
Imports ComLib.DB

Public Class TC_DOTOKU_TANGEN
    ''' <summary>
    ''' AddFlg and DelFlg both start at 0, so an instance saved without setting either is treated as
    ''' an existing row and updated. A caller adding a new row must set AddFlg to 1 first. Numeric
    ''' fields start at -1 and text fields start empty.
    ''' </summary>
    Public Sub New()
        '初期化
        Me.TeacherId = String.Empty
        Me.Nen = -1
        Me.Gaki = -1
        Me.DotokuCd = String.Empty
        Me.KyozaiCd = String.Empty
        Me.KyozaiNm = String.Empty
        Me.ShitenCd = -1
        Me.ShitenNm = String.Empty
        Me.NaiyoCd = -1
        Me.NaiyoNm = String.Empty
        Me.Nerai = String.Empty
        Me.JisakuFlg = -1
        Me.HoryuFlg = -1
        Me.SortNo = -1
        ' OriginalGaki and OriginalSortNo are written only by InsertData; UpdateData never changes
        ' them, so they keep their inserted values.
        Me.OriginalGaki = -1
        Me.OriginalSortNo = -1
        '追加フラグはOFF
        Me.AddFlg = 0
        '削除フラグもOFF
        Me.DelFlg = 0
        '非存在
        Me.DataExist = False
        'マークは表示しない
        Me.UseMark = False
    End Sub
    Public Property TeacherId() As String
    Public Property Nen() As Integer
    Public Property Gaki() As Integer

    Public Property DotokuCd() As String
    ''' <summary>教材コード</summary>
    Public Property KyozaiCd() As String
    ''' <summary>教材名</summary>
    Public Property KyozaiNm() As String
    Public Property ShitenCd() As Integer
    Public Property ShitenNm() As String
    ''' <summary>内容コード</summary>
    Public Property NaiyoCd() As Integer
    ''' <summary>単元名(内容名)</summary>
    Public Property NaiyoNm() As String
    ''' <summary>単元名(ねらい)</summary>
    Public Property Nerai() As String
    Public Property JisakuFlg() As Integer
    Public Property HoryuFlg() As Integer
    Public Property SortNo() As Integer
    Public Property OriginalGaki() As Integer
    Public Property OriginalSortNo() As Integer
    ''' <summary>追加フラグ </summary>
    Public Property AddFlg() As Integer
    ''' <summary>削除フラグ </summary>
    Public Property DelFlg() As Integer
    ''' <summary>データが実際に存在するかどうかを示す</summary>
    Public Property DataExist() As Boolean
    ''' <summary>表示名の先頭に存在マークを付けるかどうか</summary>
    Public Property UseMark() As Boolean

    Public Sub updateM_DOTOKU_TANGEN(ByVal prmDB As clsDB)
        ' DelFlg takes priority over AddFlg, and the Else branch issues an UPDATE even when
        ' nothing changed. There is no Try here, so an exception from a builder reaches the caller
        ' and AddFlg is not cleared. DelFlg is never reset, so a repeated call deletes again,
        ' including the dependent rows.
        If Me.DelFlg = 1 Then
            '削除処理
            DeleteData(prmDB)
        ElseIf Me.AddFlg = 1 Then
            '追加
            InsertData(prmDB)
        Else
            '修正
            UpdateData(prmDB)
        End If
        '固有情報をクリア
        Me.AddFlg = 0
    End Sub

    ''' <summary>
    ''' Writes every column, including OriginalGaki and OriginalSortNo; the year comes from the
    ''' global G_Nendo rather than from this object.
    ''' </summary>
    Private Sub InsertData(ByVal prmDB As clsDB)
        Try
            Dim strSQL As New StringBuilder
            strSQL.AppendLine(" INSERT INTO M_DOTOKU_TANGEN ( ")
            strSQL.AppendLine("      TeacherId")
            strSQL.AppendLine("     ,Nendo")
            strSQL.AppendLine("     ,Nen")
            strSQL.AppendLine("     ,Gaki")
            strSQL.AppendLine("     ,DotokuCd")
            strSQL.AppendLine("     ,KyozaiCd")
            strSQL.AppendLine("     ,KyozaiNm")
            strSQL.AppendLine("     ,ShitenCd")
            strSQL.AppendLine("     ,ShitenNm")
            strSQL.AppendLine("     ,NaiyoCd")
            strSQL.AppendLine("     ,NaiyoNm")
            strSQL.AppendLine("     ,Nerai")
            strSQL.AppendLine("     ,JisakuFlg")
            strSQL.AppendLine("     ,HoryuFlg")
            strSQL.AppendLine("     ,SortNo")
            strSQL.AppendLine("     ,OriginalGaki")
            strSQL.AppendLine("     ,OriginalSortNo")
            strSQL.AppendLine(" ) VALUES ( ")
            strSQL.AppendLine("      " & gfncNullCnvStr(TeacherId))
            strSQL.AppendLine("     ," & gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Nen.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Gaki.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvStr(DotokuCd))
            strSQL.AppendLine("     ," & gfncNullCnvStr(KyozaiCd))
            strSQL.AppendLine("     ," & gfncNullCnvStr(KyozaiNm))
            strSQL.AppendLine("     ," & gfncNullCnvInt(ShitenCd.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvStr(ShitenNm))
            strSQL.AppendLine("     ," & gfncNullCnvInt(NaiyoCd.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvStr(NaiyoNm))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Nerai))
            strSQL.AppendLine("     ," & gfncNullCnvInt(JisakuFlg.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(HoryuFlg.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(SortNo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(OriginalGaki.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(OriginalSortNo.ToString))
            strSQL.AppendLine(" ) ")
            'INSERT文発行
            prmDB.Execute(strSQL.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' TeacherId, Nendo, Nen, DotokuCd and KyozaiCd select the row, so none of these five can be
    ''' changed by an update. Gaki is not in this key and is overwritten like the other SET columns.
    ''' </summary>
    Private Sub UpdateData(ByVal prmDB As clsDB)
        Try
            Dim strSQL As New StringBuilder
            strSQL.AppendLine(" UPDATE M_DOTOKU_TANGEN ")
            strSQL.AppendLine(" SET ")
            strSQL.AppendLine("      Gaki = " & gfncNullCnvInt(Gaki.ToString))
            strSQL.AppendLine("     ,KyozaiNm = " & gfncNullCnvStr(KyozaiNm))
            strSQL.AppendLine("     ,ShitenCd = " & gfncNullCnvInt(ShitenCd.ToString))
            strSQL.AppendLine("     ,ShitenNm = " & gfncNullCnvStr(ShitenNm))
            strSQL.AppendLine("     ,NaiyoCd = " & gfncNullCnvInt(NaiyoCd.ToString))
            strSQL.AppendLine("     ,NaiyoNm = " & gfncNullCnvStr(NaiyoNm))
            strSQL.AppendLine("     ,Nerai = " & gfncNullCnvStr(Nerai))
            strSQL.AppendLine("     ,JisakuFlg = " & gfncNullCnvInt(JisakuFlg.ToString))
            strSQL.AppendLine("     ,HoryuFlg = " & gfncNullCnvInt(HoryuFlg.ToString))
            strSQL.AppendLine("     ,SortNo = " & gfncNullCnvInt(SortNo.ToString))
            strSQL.AppendLine(" WHERE ")
            ' 0 = 0 is always true, so every key condition can follow in the same AND form.
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            strSQL.AppendLine(" AND")
            strSQL.AppendLine("     DotokuCd = " & gfncNullCnvStr(DotokuCd))
            strSQL.AppendLine(" AND")
            strSQL.AppendLine("     KyozaiCd = " & gfncNullCnvStr(KyozaiCd))
            'SQL実行
            prmDB.Execute(strSQL.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs three DELETE statements in order: the unit row itself, then D_DOTOKU_HOJOBO, then
    ''' D_DOTOKU_MEMO. An exception from any of them stops the later ones and is rethrown.
    ''' </summary>
    Private Sub DeleteData(ByVal prmDB As clsDB)
        Try
            Dim strSQL As New StringBuilder
            strSQL.AppendLine(" DELETE FROM M_DOTOKU_TANGEN ")
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Nen.ToString))
            strSQL.AppendLine(" AND ")
            ' Unlike UpdateData, the delete key includes Gaki, so the in-memory Gaki must match
            ' the stored value. After an UpdateData that changed Gaki, the stored row already
            ' carries the new value.
            strSQL.AppendLine("     Gaki = " & gfncNullCnvInt(Gaki.ToString))
            strSQL.AppendLine(" AND")
            strSQL.AppendLine("     DotokuCd = " & gfncNullCnvStr(DotokuCd))
            strSQL.AppendLine(" AND")
            strSQL.AppendLine("     KyozaiCd = " & gfncNullCnvStr(KyozaiCd))
            'SQL実行
            prmDB.Execute(strSQL.ToString, False)

            '補助簿
            strSQL = New StringBuilder
            ' This filter uses only the year and KyozaiCd from this row, plus the global
            ' G_TeacherId and G_Nen. It does not use Me.TeacherId, Me.Nen or DotokuCd. Every
            ' D_DOTOKU_HOJOBO row for that year and KyozaiCd whose JidoId is in the subquery is
            ' removed, whatever its other columns hold.
            strSQL.AppendLine(" DELETE FROM D_DOTOKU_HOJOBO ")
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     KyozaiCd = " & gfncNullCnvStr(KyozaiCd.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     JidoId IN (")
            ' The subquery collects JidoId values from D_JIDO_CLASS joined to D_JIDO on
            ' ClassIdJido and JidoId. It is limited to M_CLASS classes of the global teacher and
            ' Nen. Its WHERE keeps only D_JIDO_CLASS rows whose ClassIdJido equals their ClassId.
            strSQL.AppendLine("         SELECT A.JidoId")
            strSQL.AppendLine("         FROM ")
            strSQL.AppendLine("             D_JIDO_CLASS A ")
            strSQL.AppendLine("         INNER JOIN ")
            strSQL.AppendLine("             D_JIDO B ")
            strSQL.AppendLine("         ON ")
            strSQL.AppendLine("             A.ClassIdJido = B.ClassId ")
            strSQL.AppendLine("         AND ")
            strSQL.AppendLine("             A.JidoId = B.JidoId ")
            strSQL.AppendLine("         INNER JOIN ")
            strSQL.AppendLine("             M_CLASS C ")
            strSQL.AppendLine("         ON ")
            strSQL.AppendLine("             B.ClassId = C.ClassId ")
            strSQL.AppendLine("         AND")
            strSQL.AppendLine("             C.TeacherId = " & gfncNullCnvStr(GL.clsGlobal.G_TeacherId))
            strSQL.AppendLine("         AND")
            strSQL.AppendLine("             C.Nen = " & gfncNullCnvInt(GL.clsGlobal.G_Nen.ToString))
            strSQL.AppendLine("         WHERE ")
            strSQL.AppendLine("             0 = 0")
            strSQL.AppendLine("         AND")
            strSQL.AppendLine("             A.ClassIdJido = A.ClassId")
            strSQL.AppendLine("     )")
            'SQL実行
            prmDB.Execute(strSQL.ToString, False)

            'メモ
            '教材コードに単元がひもづいているデータを削除する
            strSQL = New StringBuilder
            ' Uses the same student subquery as the D_DOTOKU_HOJOBO delete, so a change to one
            ' filter has to be made in both for the two tables to lose the same rows.
            strSQL.AppendLine(" DELETE FROM D_DOTOKU_MEMO ")
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     KyozaiCd = " & gfncNullCnvStr(KyozaiCd.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     JidoId IN (")
            strSQL.AppendLine("         SELECT A.JidoId")
            strSQL.AppendLine("         FROM ")
            strSQL.AppendLine("             D_JIDO_CLASS A ")
            strSQL.AppendLine("         INNER JOIN ")
            strSQL.AppendLine("             D_JIDO B ")
            strSQL.AppendLine("         ON ")
            strSQL.AppendLine("             A.ClassIdJido = B.ClassId ")
            strSQL.AppendLine("         AND ")
            strSQL.AppendLine("             A.JidoId = B.JidoId ")
            strSQL.AppendLine("         INNER JOIN ")
            strSQL.AppendLine("             M_CLASS C ")
            strSQL.AppendLine("         ON ")
            strSQL.AppendLine("             B.ClassId = C.ClassId ")
            strSQL.AppendLine("         AND")
            strSQL.AppendLine("             C.TeacherId = " & gfncNullCnvStr(GL.clsGlobal.G_TeacherId))
            strSQL.AppendLine("         AND")
            strSQL.AppendLine("             C.Nen = " & gfncNullCnvInt(GL.clsGlobal.G_Nen.ToString))
            strSQL.AppendLine("         WHERE ")
            strSQL.AppendLine("             0 = 0")
            strSQL.AppendLine("         AND")
            strSQL.AppendLine("             A.ClassIdJido = A.ClassId")
            strSQL.AppendLine("     )")
            'SQL実行
            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Overrides Function ToString() As String
        Dim text As String = String.Empty
        If Me.UseMark = False Then
            text = Me.KyozaiNm
        Else
            If Me.DataExist = True Then
                text = "★" & Me.KyozaiNm
            Else
                text = "　" & Me.KyozaiNm
            End If
        End If
        Return text
    End Function

End Class
