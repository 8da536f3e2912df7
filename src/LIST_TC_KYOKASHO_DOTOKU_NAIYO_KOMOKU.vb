' Holds rows of D_KYOKASHO_DOTOKU_NAIYO_KOMOKU as a list of TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU items,
' lets callers edit them in memory, and writes them back to the database. The Reload overloads
' fill the list through one private query builder; the edit methods regroup items by tangen code,
' BunkatuNo, Nen or SubjectSeqNo. UpdateEx saves by deleting the stored scope and re-inserting
' each matching item. InsertData skips any item that has no matching D_KYOUKASHO_TANGEN row.
' CopyFromZenko and SetDefaultData are shared and write straight to the table without the list,
' and several methods read G_Nendo and G_TeacherId from ComShare.GL.clsGlobal.
Imports ComLib.DB


Public Class LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU
    Inherits List(Of TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU)

    ''' <summary>
    ''' Loads every row for the teacher and class; passing -1 for Nen and SubjectSeqNo leaves those
    ''' filters out.
    ''' </summary>
    Public Sub New(ByVal DB As clsDB, ByVal prmTeacherId As String, ByVal prmClassId As String)
        Me.Clear()

        Reload(DB, prmTeacherId, prmClassId, -1, -1)
    End Sub

    ''' <summary>
    ''' Replaces the whole contents, filtering only by teacher and class.
    ''' </summary>
    Public Sub Reload(ByVal DB As clsDB, ByVal prmTeacherId As String, ByVal prmClassId As String)
        Me.Clear()

        Reload(DB, prmTeacherId, prmClassId, -1, -1)
    End Sub

    ''' <summary>
    ''' Refreshes a single Nen and SubjectSeqNo pair and keeps everything else. For example, with
    ''' items for Nen 1/Seq 2 and Nen 2/Seq 2, Reload(DB, id, 1, 2) drops only the first group, then
    ''' appends fresh rows for Nen 1/Seq 2. The class id is passed as empty, so no class filter
    ''' applies.
    ''' </summary>
    Public Sub Reload(ByVal DB As clsDB, ByVal prmTeacherId As String, ByVal intNen As Integer, ByVal intSubjectSeqNo As Integer)
        ClearData(intNen, intSubjectSeqNo)

        Reload(DB, prmTeacherId, String.Empty, intNen, intSubjectSeqNo)
    End Sub

    ''' <summary>
    ''' Appends rows and never clears the list, so each caller decides between replacing and
    ''' merging. An empty teacher or class id, or -1 for Nen or SubjectSeqNo, omits that condition.
    ''' </summary>
    Private Sub Reload(ByVal DB As clsDB, ByVal prmTeacherId As String, ByVal prmClassId As String, ByVal intNen As Integer, ByVal intSubjectSeqNo As Integer)
        Dim StrSql As New ComLib.StringBuilderEx

        With StrSql
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM")
            .AppendLine("    D_KYOKASHO_DOTOKU_NAIYO_KOMOKU")
            .AppendLine("WHERE")
            ' "0 = 0" is always true, so each optional condition below can begin with AND.
            .AppendLine("    0 = 0")
            If Not String.IsNullOrEmpty(prmTeacherId) Then
                .AppendLine("AND TeacherId = {0}", prmTeacherId)
            End If
            If Not String.IsNullOrEmpty(prmClassId) Then
                .AppendLine("AND ClassId = {0}", prmClassId)
            End If
            If (intNen <> -1) Then
                .AppendLine("AND Nen = {0}", intNen)
            End If
            If (intSubjectSeqNo <> -1) Then
                .AppendLine("AND SubjectSeqNo = {0}", intSubjectSeqNo)
            End If
            .AppendLine("ORDER BY")
            .AppendLine("    Nen")
            .AppendLine("   ,KyoukashoTangenCd")
            .AppendLine("   ,BunkatuNo")
            .AppendLine("   ,DotokuId")
        End With

        Using DT As DataTable = DB.Fill(StrSql.ToString)
            For Each DR As DataRow In DT.Rows
                Dim DAT As New TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU()
                ' clsDB.SetDataValue copies the row's columns into the new item before it is
                ' added.
                clsDB.SetDataValue(DAT, DT, DR)
                Me.Add(DAT)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Returns the DotokuId of each item matching both the tangen code and BunkatuNo, in list
    ''' order, and an empty list if none match. Nen and SubjectSeqNo are not checked.
    ''' </summary>
    Public Function GetDotokuiId(ByVal strTangenCd As String, ByVal intBunkatuNo As Integer) As List(Of Integer)
        Dim lst As New List(Of Integer)

        For Each itm In Me
            If itm.KyoukashoTangenCd = strTangenCd AndAlso itm.BunkatuNo = intBunkatuNo Then
                lst.Add(itm.DotokuId)
            End If
        Next

        Return lst
    End Function

    Public Sub ClearByNen(ByVal intNen As Integer)
        ' Walks backwards so RemoveAt does not shift indexes the loop has not reached yet.
        For i As Integer = Me.Count - 1 To 0 Step -1
            With Me(i)
                If .Nen = intNen Then
                    Me.RemoveAt(i)
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Removes an item only when both Nen and SubjectSeqNo match.
    ''' </summary>
    Public Sub ClearData(ByVal intNen As Integer, ByVal intSubjectSeqNo As Integer)
        For i As Integer = Me.Count - 1 To 0 Step -1
            With Me(i)
                If (.Nen = intNen) AndAlso (.SubjectSeqNo = intSubjectSeqNo) Then
                    Me.RemoveAt(i)
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Copies stored rows for the literal teacher id "ZENKO", the given Nen and
    ''' prmZenkoSubjectSeqNo into new rows under prmTeacherId, the current G_Nendo and
    ''' prmSubjectSeqNo. It copies only tangen codes whose D_KYOUKASHO_TANGEN row, in the same Nendo
    ''' as the source row, has SakujoFlg other than 1. The list itself is not touched.
    ''' </summary>
    Public Shared Sub CopyFromZenko(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmClassId As String, ByVal prmZenkoSubjectSeqNo As Integer, ByVal prmSubjectSeqNo As Integer)
        Dim StrSql As New ComLib.StringBuilderEx

        With StrSql
            .AppendLine("INSERT INTO D_KYOKASHO_DOTOKU_NAIYO_KOMOKU (")
            .AppendLine("    TeacherId")
            .AppendLine("   ,Nendo")
            .AppendLine("   ,Nen")
            .AppendLine("   ,ClassId")
            .AppendLine("   ,SubjectSeqNo")
            .AppendLine("   ,KyoukashoTangenCd")
            .AppendLine("   ,BunkatuNo")
            .AppendLine("   ,DotokuId")
            .AppendLine(")")
            .AppendLine("SELECT")
            .AppendLine("    {0}", prmTeacherId)
            .AppendLine("   ,{0}", ComShare.GL.clsGlobal.G_Nendo)
            .AppendLine("   ,{0}", prmNen)
            ' An empty class id is stored as a single space, the same convention InsertAll and
            ' SetDefaultData use.
            If String.IsNullOrEmpty(prmClassId) Then
                .AppendLine("   ,' '")
            Else
                .AppendLine("   ,{0}", prmClassId)
            End If
            .AppendLine("   ,{0}", prmSubjectSeqNo)
            .AppendLine("   ,KyoukashoTangenCd")
            .AppendLine("   ,BunkatuNo")
            .AppendLine("   ,DotokuId")
            .AppendLine("FROM")
            .AppendLine("    D_KYOKASHO_DOTOKU_NAIYO_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", "ZENKO")
            .AppendLine("AND Nen = {0}", prmNen)
            .AppendLine("AND SubjectSeqNo = {0}", prmZenkoSubjectSeqNo)
            .AppendLine("AND KyoukashoTangenCd IN (")
            .AppendLine("        SELECT")
            .AppendLine("            KyoukashoTangenCd")
            .AppendLine("        FROM")
            .AppendLine("            D_KYOUKASHO_TANGEN")
            .AppendLine("        WHERE")
            .AppendLine("            TeacherId = {0}", "ZENKO")
            .AppendLine("        AND Nen = {0}", prmNen)
            .AppendLine("        AND SubjectSeqNo = {0}", prmZenkoSubjectSeqNo)
            .AppendLine("        AND SakujoFlg <> 1")
            ' Correlates to the outer source row, so each copied row is checked against the tangen
            ' row of its own Nendo.
            .AppendLine("        AND Nendo = D_KYOKASHO_DOTOKU_NAIYO_KOMOKU.Nendo")
            .AppendLine("    )")
        End With

        prmDB.Execute(StrSql.ToString, False)
    End Sub

    ''' <summary>
    ''' Replaces, in memory only, the DotokuId set of one tangen code and BunkatuNo pair across all
    ''' Nen and SubjectSeqNo values. New items take their keys from KYO and their teacher and Nendo
    ''' from the globals. An empty lstId only removes items, and a repeated id adds a repeated item.
    ''' </summary>
    Public Sub SetDotoku(ByVal KYO As TC_KYOUKASHO_TANGEN, ByVal lstId As List(Of Integer))
        For i As Integer = Me.Count - 1 To 0 Step -1
            With Me(i)
                If .KyoukashoTangenCd = KYO.KyoukashoTangenCd AndAlso .BunkatuNo = KYO.BunkatuNo Then
                    Me.RemoveAt(i)
                End If
            End With
        Next

        For Each itm In lstId
            Dim DAT As New TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU

            DAT.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
            DAT.Nendo = ComShare.GL.clsGlobal.G_Nendo
            DAT.KyoukashoTangenCd = KYO.KyoukashoTangenCd
            DAT.BunkatuNo = KYO.BunkatuNo
            DAT.Nen = KYO.Nen
            DAT.ClassId = KYO.ClassId
            DAT.SubjectSeqNo = KYO.SubjectSeqNo
            DAT.DotokuId = itm

            Me.Add(DAT)
        Next
    End Sub

    ''' <summary>
    ''' The delete must run first: reversing the order would remove the rows just inserted.
    ''' Afterwards, the stored scope (teacher, plus Nen unless -1, plus class unless empty) mirrors
    ''' the matching items.
    ''' </summary>
    Public Sub UpdateEx(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmClassId As String)
        DeleteDataEx(prmDB, prmTeacherId, prmNen, prmClassId)
        InsertAll(prmDB, prmTeacherId, prmNen, prmClassId)
    End Sub

    ''' <summary>
    ''' Nen -1 inserts every item. Each inserted item's ClassId is overwritten in memory, and an
    ''' empty prmClassId becomes a single space.
    ''' </summary>
    Public Sub InsertAll(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmClassId As String)
        For Each itm In Me
            If itm.Nen = prmNen OrElse prmNen = -1 Then
                If String.IsNullOrEmpty(prmClassId) Then
                    itm.ClassId = " "
                Else
                    itm.ClassId = prmClassId
                End If
                InsertData(prmDB, prmTeacherId, itm)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Inserts the item only when D_KYOUKASHO_TANGEN has a row for this teacher, the current
    ''' G_Nendo and the item's Nen, tangen code, class, SubjectSeqNo and BunkatuNo. Otherwise it
    ''' deletes any stored row that matches those keys plus DotokuId, so entries for missing tangen
    ''' rows are dropped rather than saved.
    ''' </summary>
    Public Sub InsertData(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal DAT As TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU)
        Dim StrSql As New ComLib.StringBuilderEx

        With StrSql
            .AppendLine("SELECT")
            .AppendLine("    COUNT(TeacherId)")
            .AppendLine("FROM")
            .AppendLine("    D_KYOUKASHO_TANGEN")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND Nendo = {0}", ComShare.GL.clsGlobal.G_Nendo)
            .AppendLine("AND Nen = {0}", DAT.Nen)
            .AppendLine("AND KyoukashoTangenCd = {0}", DAT.KyoukashoTangenCd)
            .AppendLine("AND ClassId = {0}", DAT.ClassId)
            .AppendLine("AND SubjectSeqNo = {0}", DAT.SubjectSeqNo)
            .AppendLine("AND BunkatuNo = {0}", DAT.BunkatuNo)
        End With

        If prmDB.SelectCount(StrSql.ToString) = 0 Then
            Dim StrDlt As New ComLib.StringBuilderEx

            With StrDlt
                .AppendLine("DELETE FROM D_KYOKASHO_DOTOKU_NAIYO_KOMOKU")
                .AppendLine("WHERE")
                .AppendLine("    TeacherId = {0}", prmTeacherId)
                .AppendLine("AND Nendo = {0}", ComShare.GL.clsGlobal.G_Nendo)
                .AppendLine("AND Nen = {0}", DAT.Nen)
                .AppendLine("AND KyoukashoTangenCd = {0}", DAT.KyoukashoTangenCd)
                .AppendLine("AND ClassId = {0}", DAT.ClassId)
                .AppendLine("AND SubjectSeqNo = {0}", DAT.SubjectSeqNo)
                .AppendLine("AND BunkatuNo = {0}", DAT.BunkatuNo)
                .AppendLine("AND DotokuId = {0}", DAT.DotokuId)
            End With

            prmDB.Execute(StrDlt.ToString, False)
        Else
            Dim cmd As New ComLib.SqlSupporter

            ' Sets the teacher before the insert is built from DAT, so the row carries
            ' prmTeacherId rather than the id the item was loaded or built with.
            DAT.TeacherId = prmTeacherId

            cmd.AddEx(DAT)

            prmDB.Execute(cmd.InsertSql("D_KYOKASHO_DOTOKU_NAIYO_KOMOKU"), False)
        End If
    End Sub

    ''' <summary>
    ''' Builds only the condition text, without the WHERE keyword, and hands it to DeleteSql. Nen -1
    ''' or an empty class id widens the delete to every Nen or class of the teacher.
    ''' </summary>
    Public Sub DeleteDataEx(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmClassId As String)
        Dim cmd As New ComLib.SqlSupporter
        Dim StrSql As New ComLib.StringBuilderEx

        With StrSql
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            If Not prmNen = -1 Then
                .AppendLine("AND Nen = {0}", prmNen)
            End If
            If Not String.IsNullOrEmpty(prmClassId) Then
                .AppendLine("AND ClassId = {0}", prmClassId)
            End If
        End With


        prmDB.Execute(cmd.DeleteSql("D_KYOKASHO_DOTOKU_NAIYO_KOMOKU", StrSql.ToString), False)
    End Sub

    ''' <summary>
    ''' Runs one insert per id in lst, each with its own SqlSupporter, and does nothing for an empty
    ''' lst. The list instance is not involved.
    ''' </summary>
    Public Shared Sub SetDefaultData(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal intNen As Integer, ByVal prmClassId As String, ByVal prmSubjectSeqNo As Integer, ByVal prmKyokashoTangenCd As String, ByVal lst As List(Of Integer))

        For Each itm In lst
            Dim DAT As New TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU

            DAT.TeacherId = prmTeacherId
            DAT.Nendo = ComShare.GL.clsGlobal.G_Nendo
            DAT.Nen = intNen
            If String.IsNullOrEmpty(prmClassId) Then
                DAT.ClassId = " "
            Else
                DAT.ClassId = prmClassId
            End If
            DAT.SubjectSeqNo = prmSubjectSeqNo
            DAT.KyoukashoTangenCd = prmKyokashoTangenCd
            DAT.DotokuId = itm

            Dim cmd As New ComLib.SqlSupporter
            cmd.AddEx(DAT)

            prmDB.Execute(cmd.InsertSql("D_KYOKASHO_DOTOKU_NAIYO_KOMOKU"), False)
        Next
    End Sub

    ''' <summary>
    ''' Removes every item with this SubjectSeqNo, whatever its Nen or tangen code.
    ''' </summary>
    Public Sub RemoveData(ByVal prmSubjectSeqNo As Integer)
        For i As Integer = Me.Count - 1 To 0 Step -1
            With Me(i)
                If .SubjectSeqNo = prmSubjectSeqNo Then
                    Me.RemoveAt(i)
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Moves the items of one SubjectSeqNo to TARGET and restamps their teacher, class,
    ''' SubjectSeqNo and Nendo. Because the loop runs backwards, TARGET receives them in reverse of
    ''' their order here.
    ''' </summary>
    Public Sub MoveData(ByVal TARGET As LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU, ByVal intSourceSeqNo As Integer, ByVal prmClassId As String, ByVal intTargetSeqNo As Integer)
        For i As Integer = Me.Count - 1 To 0 Step -1
            With Me(i)
                If .SubjectSeqNo = intSourceSeqNo Then
                    .TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                    .ClassId = prmClassId
                    .SubjectSeqNo = intTargetSeqNo
                    .Nendo = ComShare.GL.clsGlobal.G_Nendo

                    TARGET.Add(Me(i))
                    Me.RemoveAt(i)
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Moves every item to TARGET while keeping its SubjectSeqNo, leaving this list empty. TARGET
    ''' gets them in reverse order.
    ''' </summary>
    Public Sub MoveData(ByVal TARGET As LIST_TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU, ByVal prmClassId As String)
        For i As Integer = Me.Count - 1 To 0 Step -1
            With Me(i)
                .TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                .ClassId = prmClassId
                .Nendo = ComShare.GL.clsGlobal.G_Nendo

                TARGET.Add(Me(i))
                Me.RemoveAt(i)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Renumbers in one direction only: items already at intToSeqNo are not changed back. For
    ''' example, with items at 1 and 3, ExchangeSubjectSeqNo(1, 3) leaves every item at 3.
    ''' </summary>
    Public Sub ExchangeSubjectSeqNo(ByVal intFromSeqNo As Integer, ByVal intToSeqNo As Integer)
        For Each itm In Me
            If itm.SubjectSeqNo = intFromSeqNo Then
                itm.SubjectSeqNo = intToSeqNo
            End If
        Next
    End Sub
End Class
