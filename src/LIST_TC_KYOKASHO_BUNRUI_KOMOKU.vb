' Keeps an in-memory list of TC_KYOKASHO_BUNRUI_KOMOKU items that mirror rows of table
' D_KYOKASHO_BUNRUI_KOMOKU. Reload fills the list, and the in-memory methods edit it: SetCategory,
' Unset, ClearData, MoveData and the rest. UpdateEx writes the list back by deleting the matching
' table rows and then passing each item to InsertData. InsertData inserts a row only when a
' matching D_KYOUKASHO_TANGEN row exists. Across the class, -1 for Nen or SubjectSeqNo and an
' empty string for an id mean no filter, and an empty class id is stored as a single space.
Imports ComLib.DB.clsDB
Imports ComShare.GL.clsGlobal
Imports ComLib.StringBuilderEx

Public Class LIST_TC_KYOKASHO_BUNRUI_KOMOKU
    Inherits List(Of TC_KYOKASHO_BUNRUI_KOMOKU)

    Public Sub New(DB As ComLib.DB.clsDB, prmTeacherId As String,
                   prmClassId As String)
        MyBase.New()
        Clear()
        ' The -1 arguments leave grade and subject unfiltered, so every row for the teacher and
        ' class is loaded.
        Reload(DB, prmTeacherId, prmClassId, -1, -1)
    End Sub
    Public Sub Reload(DB As ComLib.DB.clsDB, prmTeacherId As String, prmClassId As String)
        ' Clear is needed here because the private Reload only appends rows and never empties the
        ' list first.
        Clear()
        Reload(DB, prmTeacherId, prmClassId, -1, -1)
    End Sub
    Public Sub Reload(DB As ComLib.DB.clsDB, prmTeacherId As String,
                      intNen As Integer, intSubjectSeqNo As Integer)
        ' Only the items of this grade and subject are dropped, so a partial reload keeps the rest
        ' of the list. The reload below passes String.Empty, so it does not filter on class and
        ' brings back rows of every class.
        ClearData(intNen, intSubjectSeqNo)
        Reload(DB, prmTeacherId, String.Empty, intNen, intSubjectSeqNo)
    End Sub
    Private Sub Reload(DB As ComLib.DB.clsDB, prmTeacherId As String,
                       prmClassId As String, intNen As Integer, intSubjectSeqNo As Integer)
        Dim sql As New ComLib.StringBuilderEx

        With sql
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM")
            .AppendLine("    D_KYOKASHO_BUNRUI_KOMOKU")
            .AppendLine("WHERE")
            ' The always-true condition lets each optional filter below begin with AND, whichever
            ' of them are present.
            .AppendLine("    0 = 0")
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                .AppendLine("AND TeacherId = {0}", prmTeacherId)
            End If
            If String.IsNullOrEmpty(prmClassId) = False Then
                .AppendLine("AND ClassId = {0}", prmClassId)
            End If
            If intNen <> -1 Then
                .AppendLine("AND Nen = {0}", intNen)
            End If
            If intSubjectSeqNo <> -1 Then
                .AppendLine("AND SubjectSeqNo = {0}", intSubjectSeqNo)
            End If
            .AppendLine("ORDER BY")
            .AppendLine("    Nen")
            .AppendLine("   ,KyoukashoTangenCd")
            .AppendLine("   ,BunkatuNo")
            .AppendLine("   ,BunruiId")
        End With

        ' Each row becomes a new item filled by SetDataValue and is appended in the ORDER BY
        ' order. The Using block disposes the DataTable once the rows are copied.
        Using Dt As DataTable = DB.Fill(sql.ToString)
            For Each r As DataRow In Dt.Rows
                Dim ITEM As New TC_KYOKASHO_BUNRUI_KOMOKU
                SetDataValue(ITEM, Dt, r)
                Add(ITEM)
            Next
        End Using

    End Sub

    ''' <summary>
    ''' 教科書単元に関連する分類Idの一覧を取得
    ''' </summary>
    ''' <param name="strTangenCd"></param>
    ''' <param name="intBunkatuNo"></param>
    ''' <returns></returns>
    Public Function GetBunruiId(strTangenCd As String, intBunkatuNo As Integer) As List(Of Integer)

        ' Returns an empty list when no item matches the code and BunkatuNo. Duplicate ids are
        ' kept, in list order.
        Dim ret As New List(Of Integer)

        For Each KB As TC_KYOKASHO_BUNRUI_KOMOKU In Me
            If KB.KyoukashoTangenCd = strTangenCd AndAlso KB.BunkatuNo = intBunkatuNo Then
                ret.Add(KB.BunruiId)
            End If
        Next

        Return ret
    End Function
    Public Sub ClearByNen(intNen As Integer)
        ' The loop walks backwards so that RemoveAt never shifts an index that has not been
        ' checked yet.
        For i As Integer = Me.Count - 1 To 0 Step -1
            If Me(i).Nen = intNen Then
                Me.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' データを削除する
    ''' </summary>
    ''' <param name="intNen"></param>
    ''' <param name="intSubjectSeqNo"></param>
    Public Sub ClearData(intNen As Integer, intSubjectSeqNo As Integer)
        ' Removes only items that match both the grade and the subject. For example, Nen 2 with
        ' SubjectSeqNo 5 leaves an item with Nen 2 and SubjectSeqNo 6 in place.
        For i As Integer = Me.Count - 1 To 0 Step -1
            If Me(i).Nen = intNen AndAlso Me(i).SubjectSeqNo = intSubjectSeqNo Then
                Me.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works entirely inside the database through one INSERT…SELECT and does not touch any list
    ''' instance.
    ''' </summary>
    Public Shared Sub CopyFromZenko(prmDB As ComLib.DB.clsDB, prmTeacherId As String,
                                   prmNen As Integer, prmClassId As String,
                                   prmZenkoSubjectSeqNo As Integer,
                                   prmSubjectSeqNo As Integer)

        Dim sql As New ComLib.StringBuilderEx

        With sql
            .AppendLine("INSERT INTO D_KYOKASHO_BUNRUI_KOMOKU (")
            .AppendLine("    TeacherId")
            .AppendLine("   ,Nendo")
            .AppendLine("   ,Nen")
            .AppendLine("   ,ClassId")
            .AppendLine("   ,SubjectSeqNo")
            .AppendLine("   ,KyoukashoTangenCd")
            .AppendLine("   ,BunkatuNo")
            .AppendLine("   ,BunruiId")
            .AppendLine(")")
            .AppendLine("SELECT")
            .AppendLine("    {0}", prmTeacherId)
            .AppendLine("   ,{0}", G_Nendo)
            .AppendLine("   ,{0}", prmNen)
            ' An empty class id becomes a single space, the same convention InsertAll uses, so
            ' copied rows match rows saved later.
            If String.IsNullOrEmpty(prmClassId) Then
                .AppendLine("   ,' '")
            Else
                .AppendLine("   ,{0}", prmClassId)
            End If
            .AppendLine("   ,{0}", prmSubjectSeqNo)
            .AppendLine("   ,KyoukashoTangenCd")
            .AppendLine("   ,BunkatuNo")
            .AppendLine("   ,BunruiId")
            .AppendLine("FROM")
            .AppendLine("    D_KYOKASHO_BUNRUI_KOMOKU")
            .AppendLine("WHERE")
            ' Source rows are the shared master rows stored under teacher id "ZENKO". Only rows of
            ' the given grade and master subject whose unit, of the same year, has SakujoFlg not 1
            ' are copied, and they are re-keyed to this teacher, the current year, the grade, the
            ' class and the target subject.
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
            ' This correlated condition ties each unit lookup to the Nendo of the source row.
            .AppendLine("        AND Nendo = D_KYOKASHO_BUNRUI_KOMOKU.Nendo")
            .AppendLine("    )")
        End With

        prmDB.Execute(sql.ToString, False)

    End Sub

    Public Sub SetCategory(KYO As TC_KYOUKASHO_TANGEN, lstId As List(Of Integer))

        ' Every item for this unit code and BunkatuNo is removed first, so lstId replaces the
        ' unit's ids rather than adding to them. An empty lstId just clears the unit, and
        ' duplicate ids in lstId give duplicate items. For example, three items for a unit
        ' followed by lstId {5, 7} leave two items.
        For i As Integer = Me.Count - 1 To 0 Step -1
            If Me(i).KyoukashoTangenCd = KYO.KyoukashoTangenCd AndAlso
              Me(i).BunkatuNo = KYO.BunkatuNo Then
                Me.RemoveAt(i)
            End If
        Next

        For Each id As Integer In lstId

            Dim A As New TC_KYOKASHO_BUNRUI_KOMOKU
            ' Teacher and year come from the globals, and the other key columns come from KYO.
            A.TeacherId = G_TeacherId
            A.Nendo = G_Nendo
            A.KyoukashoTangenCd = KYO.KyoukashoTangenCd
            A.BunkatuNo = KYO.BunkatuNo

            A.Nen = KYO.Nen
            A.ClassId = KYO.ClassId
            A.SubjectSeqNo = KYO.SubjectSeqNo

            A.BunruiId = id
            Me.Add(A)
        Next

    End Sub
    ''' <summary>
    ''' 一括更新
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmNen"></param>
    ''' <param name="prmClassId"></param>
    Public Sub UpdateEx(prmDB As ComLib.DB.clsDB, prmTeacherId As String,
                        prmNen As Integer, prmClassId As String)
        '削除
        DeleteDataEx(prmDB, prmTeacherId, prmNen, prmClassId)

        '追加
        InsertAll(prmDB, prmTeacherId, prmNen, prmClassId)
    End Sub

    ''' <summary>
    ''' 全データ挿入
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmNen"></param>
    ''' <param name="prmClassId"></param>
    Public Sub InsertAll(prmDB As ComLib.DB.clsDB, prmTeacherId As String,
                         prmNen As Integer, prmClassId As String)

        '更新処理
        For Each a As TC_KYOKASHO_BUNRUI_KOMOKU In Me

            ' With prmNen of -1 every item is written; otherwise only items of that grade are
            ' written.
            If (a.Nen <> prmNen AndAlso prmNen <> -1) Then Continue For

            ' This overwrites ClassId on the in-memory items themselves, so they keep the stored
            ' value after saving.
            If String.IsNullOrEmpty(prmClassId) Then
                a.ClassId = " "
            Else
                a.ClassId = prmClassId
            End If

            InsertData(prmDB, prmTeacherId, a)
        Next
    End Sub
    Public Sub InsertData(prmDB As ComLib.DB.clsDB, prmTeacherId As String, DAT As TC_KYOKASHO_BUNRUI_KOMOKU)

        Dim sql As New ComLib.StringBuilderEx

        With sql
            .AppendLine("SELECT")
            .AppendLine("    COUNT(TeacherId)")
            .AppendLine("FROM")
            .AppendLine("    D_KYOUKASHO_TANGEN")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND Nendo = {0}", DAT.Nendo)
            .AppendLine("AND Nen = {0}", DAT.Nen)
            .AppendLine("AND KyoukashoTangenCd = {0}", DAT.KyoukashoTangenCd)
            .AppendLine("AND ClassId = {0}", DAT.ClassId)
            .AppendLine("AND SubjectSeqNo = {0}", DAT.SubjectSeqNo)
            .AppendLine("AND BunkatuNo = {0}", DAT.BunkatuNo)
        End With

        ' With no matching D_KYOUKASHO_TANGEN row for the teacher, year, grade, unit, class,
        ' subject and BunkatuNo, the item is not inserted. Its exact row is deleted instead, so a
        ' link to a missing unit is never written.
        If prmDB.SelectCount(sql.ToString) = 0 Then
            Dim stb As New ComLib.StringBuilderEx
            With stb
                .AppendLine("DELETE FROM D_KYOKASHO_BUNRUI_KOMOKU")
                .AppendLine("WHERE")
                .AppendLine("    TeacherId = {0}", prmTeacherId)
                .AppendLine("AND Nendo = {0}", DAT.Nendo)
                .AppendLine("AND Nen = {0}", DAT.Nen)
                .AppendLine("AND KyoukashoTangenCd = {0}", DAT.KyoukashoTangenCd)
                .AppendLine("AND ClassId = {0}", DAT.ClassId)
                .AppendLine("AND SubjectSeqNo = {0}", DAT.SubjectSeqNo)
                .AppendLine("AND BunkatuNo = {0}", DAT.BunkatuNo)
                .AppendLine("AND BunruiId = {0}", DAT.BunruiId)
            End With

            prmDB.Execute(stb.ToString, False)

        Else

            Dim insSql As New ComLib.SqlSupporter

            ' The caller's teacher id is stamped onto the item before AddEx builds the insert, so
            ' the inserted row and the item both carry it.
            DAT.TeacherId = prmTeacherId
            insSql.AddEx(DAT)

            prmDB.Execute(insSql.InsertSql("D_KYOKASHO_BUNRUI_KOMOKU"), False)

        End If

    End Sub
    ''' <summary>
    ''' データを削除する
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmNen"></param>
    ''' <param name="prmClassId"></param>
    Public Sub DeleteDataEx(prmDB As ComLib.DB.clsDB, prmTeacherId As String,
                            prmNen As Integer, prmClassId As String)

        Dim stb As New ComLib.StringBuilderEx

        With stb
            ' Only the condition text is built here, with no WHERE keyword, and DeleteSql receives
            ' it. With prmNen -1 and an empty class id, every row for the teacher is deleted.
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            If prmNen <> -1 Then
                .AppendLine("AND Nen = {0}", prmNen)
            End If
            If String.IsNullOrEmpty(prmClassId) = False Then
                .AppendLine("AND ClassId = {0}", prmClassId)
            End If
        End With

        Dim sql As New ComLib.SqlSupporter
        prmDB.Execute(sql.DeleteSql("D_KYOKASHO_BUNRUI_KOMOKU", stb.ToString), False)

    End Sub

    ''' <summary>
    ''' Returns True on the first item with this id, in any grade, and False for an empty list.
    ''' </summary>
    Public Function IsHas(intId As Integer) As Boolean

        For Each a As TC_KYOKASHO_BUNRUI_KOMOKU In Me
            If a.BunruiId = intId Then
                Return True
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' Like the single-argument IsHas, but the grade must match as well.
    ''' </summary>
    Public Function IsHas(intNen As Integer, intId As Integer) As Boolean
        For Each a As TC_KYOKASHO_BUNRUI_KOMOKU In Me
            If a.Nen = intNen AndAlso a.BunruiId = intId Then
                Return True
            End If
        Next

        Return False
    End Function
    Public Sub Unset(intId As Integer)

        ' Removes every item with this id across all grades; the backwards walk keeps the indexes
        ' valid.
        For i As Integer = Me.Count - 1 To 0 Step -1
            Dim T As TC_KYOKASHO_BUNRUI_KOMOKU = Me(i)
            If T.BunruiId = intId Then
                Me.RemoveAt(i)
            End If
        Next

    End Sub
    Public Sub Unset(intNen As Integer, intId As Integer)

        ' Removes only the items with this id in the given grade.
        For i As Integer = Me.Count - 1 To 0 Step -1
            Dim T As TC_KYOKASHO_BUNRUI_KOMOKU = Me(i)
            If T.Nen = intNen AndAlso T.BunruiId = intId Then
                Me.RemoveAt(i)
            End If
        Next

    End Sub
    Public Sub RemoveData(prmSubjectSeqNo As Integer)

        ' Drops every item of the subject, whatever its grade or class.
        For i As Integer = Me.Count - 1 To 0 Step -1
            If Me(i).SubjectSeqNo = prmSubjectSeqNo Then
                Me.RemoveAt(i)
            End If
        Next

    End Sub
    Public Sub MoveData(TARGET As LIST_TC_KYOKASHO_BUNRUI_KOMOKU,
                        intSourceSeqNo As Integer, prmClassId As String, intTargetSeqNo As Integer)

        '逆順でループを実行する
        For i As Integer = Me.Count - 1 To 0 Step -1
            ' Matching items are re-keyed to the current teacher, year, the given class and the
            ' target subject, then moved. Because the walk is backwards, TARGET receives them in
            ' reverse order; items at positions 1 and 3 arrive as 3 then 1.
            Dim ITEM As TC_KYOKASHO_BUNRUI_KOMOKU = Me(i)
            If ITEM.SubjectSeqNo = intSourceSeqNo Then
                ITEM.TeacherId = G_TeacherId
                ITEM.ClassId = prmClassId
                ITEM.SubjectSeqNo = intTargetSeqNo
                ITEM.Nendo = G_Nendo
                TARGET.Add(ITEM)
                Me.RemoveAt(i)
            End If
        Next
    End Sub
    Public Sub MoveData(TARGET As LIST_TC_KYOKASHO_BUNRUI_KOMOKU, prmClassId As String)

        '逆順でループを実行する
        For i As Integer = Me.Count - 1 To 0 Step -1
            ' Every item is re-keyed and moved, so this list ends empty and TARGET holds the items
            ' in reverse order.
            Dim D As TC_KYOKASHO_BUNRUI_KOMOKU = Me(i)
            D.TeacherId = G_TeacherId
            D.ClassId = prmClassId
            D.Nendo = G_Nendo
            TARGET.Add(D)
            Me.RemoveAt(i)
        Next
    End Sub
    Public Sub ExchangeSubjectSeqNo(intFromSeqNo As Integer, intToSeqNo As Integer)
        ' Only items with intFromSeqNo are rewritten, and items already at intToSeqNo stay as they
        ' are. As a result the two groups merge into one rather than trading numbers.
        For Each D As TC_KYOKASHO_BUNRUI_KOMOKU In Me
            If D.SubjectSeqNo = intFromSeqNo Then
                D.SubjectSeqNo = intToSeqNo
            End If
        Next
    End Sub
End Class
