''' <summary>
''' Two record classes that carry textbook-unit keys, and the second one also reads and writes table
''' D_KYOKASHO_MOVED. That table pairs a unit's current SubjectSeqNo with its OriginalSubjectSeqNo
''' for a teacher, textbook unit code, grade and class. The first class only holds properties. In
''' TC_KYOKASHO_MOVED, the Find overloads load rows by key or by sequence numbers, Insert writes
''' rows, Update either deletes a row or moves it, Recover swaps the two numbers on high-numbered
''' rows, and Undo uses Find and then writes the original number back into D_KYOUKASHO_TANGEN.
''' Several methods read teacher, year, class and grade from ComShare.GL.clsGlobal, so those globals
''' must be set before these methods are called.
''' </summary>
Public Class TC_KYOKASHO_DOTOKU_NAIYO_KOMOKU

    ''' <summary>教員ID</summary>
    Public Property TeacherId() As String = String.Empty
    ''' <summary>年度</summary>
    Public Property Nendo() As Integer = 0
    ''' <summary>年</summary>
    Public Property Nen() As Integer = 0
    ''' <summary>クラスID</summary>
    Public Property ClassId() As String = String.Empty
    ''' <summary>単元№</summary>
    Public Property SubjectSeqNo() As Integer = 0
    ''' <summary>教科書単元CD</summary>
    Public Property KyoukashoTangenCd() As String = String.Empty
    ''' <summary>分割№</summary>
    Public Property BunkatuNo() As Integer = 0
    ''' <summary>道徳ID</summary>
    Public Property DotokuId() As Integer = 0


End Class

''' <summary>
''' D_KYOKASHO_MOVED のクラス
''' </summary>
Public Class TC_KYOKASHO_MOVED

    ''' <summary>教員ID</summary>
    Public Property TeacherId() As String = String.Empty
    ''' <summary>年度</summary>
    Public Property Nendo() As Integer = 0
    ''' <summary>教科書単元CD</summary>
    Public Property KyoukashoTangenCd() As String = String.Empty
    ''' <summary>年</summary>
    Public Property Nen() As Integer = 0
    ''' <summary>クラスID</summary>
    Public Property ClassId() As String = String.Empty
    ''' <summary>単元№ 変更後移動先</summary>
    Public Property SubjectSeqNo() As Integer = 0
    ''' <summary>単元№ 変更前名称変更</summary>
    Public Property OriginalSubjectSeqNo() As Integer = 0

    ''' <summary>
    ''' 主キーによる検索
    ''' </summary>
    ''' <param name="DB"></param>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmKyoukashoTangenCd"></param>
    ''' <param name="prmNen"></param>
    ''' <param name="prmClassId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Find(DB As ComLib.DB.clsDB, prmTeacherId As String, prmKyoukashoTangenCd As String _
                                , prmNen As Integer, prmClassId As String) As TC_KYOKASHO_MOVED
        ' Nendo is not part of this WHERE clause, so rows from different years that share teacher,
        ' unit code, grade and class all match.
        Dim strSql As New ComLib.StringBuilderEx
        With strSql
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM ")
            .AppendLine("    D_KYOKASHO_MOVED")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND KyoukashoTangenCd = {0}", prmKyoukashoTangenCd)
            .AppendLine("AND Nen = {0}", prmNen)
            .AppendLine("AND ClassId = {0}", prmClassId)
        End With

        ' The Using block disposes the DataTable after the first row has been handed to
        ' SetDataValue.
        Using dt As DataTable = DB.Fill(strSql.ToString)

            ' No match gives Nothing, which Undo treats as nothing to restore.
            If dt.Rows.Count = 0 Then
                Return Nothing
            End If

            ' Assigning to Find sets the return value. When several rows match, only the first row
            ' is used, and with no ORDER BY that row is not fixed.
            Find = New TC_KYOKASHO_MOVED
            ComLib.DB.clsDB.SetDataValue(Find, dt, dt.Rows(0))
        End Using

    End Function

    ''' <summary>
    ''' 単元№による検索
    ''' </summary>
    ''' <param name="DB"></param>
    ''' <param name="intOriginalSubjectSeqNo"></param>
    ''' <param name="intSubjectSeqNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Find(DB As ComLib.DB.clsDB, intOriginalSubjectSeqNo As Integer, intSubjectSeqNo As Integer) As TC_KYOKASHO_MOVED
        Dim strSql As New ComLib.StringBuilderEx
        With strSql
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM ")
            .AppendLine("    D_KYOKASHO_MOVED")
            .AppendLine("WHERE")
            .AppendLine("    OriginalSubjectSeqNo = {0}", intOriginalSubjectSeqNo)
            ' -1 drops the SubjectSeqNo condition, so Find(DB, 5, -1) takes the first row with
            ' OriginalSubjectSeqNo 5, whatever its current number.
            If intSubjectSeqNo <> -1 Then
                .AppendLine("AND SubjectSeqNo = {0}", intSubjectSeqNo)
            End If
        End With

        Using dt As DataTable = DB.Fill(strSql.ToString)

            If dt.Rows.Count = 0 Then
                Return Nothing
            End If

            Find = New TC_KYOKASHO_MOVED
            ComLib.DB.clsDB.SetDataValue(Find, dt, dt.Rows(0))
        End Using

    End Function

    ''' <summary>
    ''' Returns every row with the given original number, and an empty list rather than Nothing when
    ''' none match.
    ''' </summary>
    Public Shared Function Find(DB As ComLib.DB.clsDB, intOriginalSubjectSeqNo As Integer) As List(Of TC_KYOKASHO_MOVED)
        Dim strSql As New ComLib.StringBuilderEx
        With strSql
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM ")
            .AppendLine("    D_KYOKASHO_MOVED")
            .AppendLine("WHERE")
            .AppendLine("    OriginalSubjectSeqNo = {0}", intOriginalSubjectSeqNo)
        End With

        Dim Lst As New List(Of TC_KYOKASHO_MOVED)

        Using dt As DataTable = DB.Fill(strSql.ToString)

            For Each dr As DataRow In dt.Rows
                Dim ITEM As New TC_KYOKASHO_MOVED
                ComLib.DB.clsDB.SetDataValue(ITEM, dt, dr)
                Lst.Add(ITEM)
            Next

        End Using

        Return Lst

    End Function

    ''' <summary>
    ''' Matches either column, so a row moved from 3 to 7 is returned for both FindEx(DB, 3) and
    ''' FindEx(DB, 7). A row where both columns hold the same number is still returned once.
    ''' </summary>
    Public Shared Function FindEx(DB As ComLib.DB.clsDB, intSubjectSeqNo As Integer) As List(Of TC_KYOKASHO_MOVED)
        Dim strSql As New ComLib.StringBuilderEx
        With strSql
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM ")
            .AppendLine("    D_KYOKASHO_MOVED")
            .AppendLine("WHERE")
            .AppendLine("    OriginalSubjectSeqNo = {0}", intSubjectSeqNo)
            .AppendLine("OR  SubjectSeqNo = {0}", intSubjectSeqNo)
        End With
        Dim Lst As New List(Of TC_KYOKASHO_MOVED)
        Using dt As DataTable = DB.Fill(strSql.ToString)
            For Each dr As DataRow In dt.Rows
                Dim ITEM As New TC_KYOKASHO_MOVED
                ComLib.DB.clsDB.SetDataValue(ITEM, dt, dr)
                Lst.Add(ITEM)
            Next
        End Using
        Return Lst
    End Function

    ''' <summary>
    ''' The key comes from KYO, but TeacherId and Nendo come from the globals. intSeqNo is stored as
    ''' the current number and intOriginal as the original number.
    ''' </summary>
    Public Shared Sub Insert(DB As ComLib.DB.clsDB, KYO As TC_KYOUKASHO_TANGEN, intSeqNo As Integer, intOriginal As Integer)

        With New ComLib.SqlSupporter
            .Add("TeacherId", ComShare.GL.clsGlobal.G_TeacherId)
            .Add("Nendo", ComShare.GL.clsGlobal.G_Nendo)
            .Add("KyoukashoTangenCd", KYO.KyoukashoTangenCd)
            .Add("Nen", KYO.Nen)
            .Add("ClassId", KYO.ClassId)
            .Add("SubjectSeqNo", intSeqNo)
            .Add("OriginalSubjectSeqNo", intOriginal)
            DB.Execute(.InsertSql("D_KYOKASHO_MOVED"), False)
        End With

    End Sub

    ''' <summary>
    ''' Uses this object's TeacherId, but Nendo comes from the global, so the instance's Nendo
    ''' property is not written.
    ''' </summary>
    Public Sub Insert(DB As ComLib.DB.clsDB)

        With New ComLib.SqlSupporter
            .Add("TeacherId", TeacherId)
            .Add("Nendo", ComShare.GL.clsGlobal.G_Nendo)
            .Add("KyoukashoTangenCd", KyoukashoTangenCd)
            .Add("Nen", Nen)
            .Add("ClassId", ClassId)
            .Add("SubjectSeqNo", SubjectSeqNo)
            .Add("OriginalSubjectSeqNo", OriginalSubjectSeqNo)
            DB.Execute(.InsertSql("D_KYOKASHO_MOVED"), False)
        End With

    End Sub

    Public Sub Update(DB As ComLib.DB.clsDB, intSeqNo As Integer)
        ' Moving a unit back to its original number deletes the record instead of storing a no-op
        ' move. For example, with original 4 currently at 6, Update(DB, 4) removes the row.
        If intSeqNo = OriginalSubjectSeqNo Then
            Dim strSql As New ComLib.StringBuilderEx
            With strSql
                .AppendLine("DELETE FROM")
                .AppendLine("    D_KYOKASHO_MOVED")
                .AppendLine("WHERE")
                ' Filters on the global teacher ID rather than this object's TeacherId, and like
                ' Find it ignores Nendo.
                .AppendLine("    TeacherId = {0}", ComShare.GL.clsGlobal.G_TeacherId)
                .AppendLine("AND KyoukashoTangenCd = {0}", KyoukashoTangenCd)
                .AppendLine("AND Nen = {0}", Nen)
                .AppendLine("AND ClassId = {0}", ClassId)
            End With
            DB.Execute(strSql.ToString, False)

        Else

            ' Only SubjectSeqNo changes and OriginalSubjectSeqNo is kept, so after moves 4→6→8 the
            ' row still records 4.
            Dim strSql As New ComLib.StringBuilderEx
            With strSql
                .AppendLine("UPDATE  D_KYOKASHO_MOVED SET")
                .AppendLine("    SubjectSeqNo = {0}", intSeqNo)
                .AppendLine("WHERE")
                .AppendLine("    TeacherId = {0}", ComShare.GL.clsGlobal.G_TeacherId)
                .AppendLine("AND KyoukashoTangenCd = {0}", KyoukashoTangenCd)
                .AppendLine("AND Nen = {0}", Nen)
                .AppendLine("AND ClassId = {0}", ClassId)
            End With
            DB.Execute(strSql.ToString, False)

        End If
    End Sub

    ''' <summary>
    ''' Reads rows for the global class and grade without a teacher filter, but each update below is
    ''' limited to the global teacher.
    ''' </summary>
    Public Shared Sub Recover(DB As ComLib.DB.clsDB)
        Dim strSql As New ComLib.StringBuilderEx
        With strSql
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM ")
            .AppendLine("    D_KYOKASHO_MOVED")
            .AppendLine("WHERE")
            .AppendLine("    ClassId = {0}", ComShare.GL.clsGlobal.G_ClassId)
            .AppendLine("AND Nen = {0}", ComShare.GL.clsGlobal.G_Nen)
        End With
        ' The whole result is copied into a list before any update runs, so the DataTable is
        ' closed before the table is changed.
        Dim Lst As New List(Of TC_KYOKASHO_MOVED)
        Using dt As DataTable = DB.Fill(strSql.ToString)
            For Each dr As DataRow In dt.Rows
                Dim ITEM As New TC_KYOKASHO_MOVED
                ComLib.DB.clsDB.SetDataValue(ITEM, dt, dr)
                Lst.Add(ITEM)
            Next
        End Using
        For Each ITEM As TC_KYOKASHO_MOVED In Lst
            ' Only rows whose SubjectSeqNo is above 900 are swapped. For example, SubjectSeqNo 901
            ' with Original 3 becomes SubjectSeqNo 3 with Original 901. Rows at 900 or below are
            ' left unchanged.
            If ITEM.SubjectSeqNo > 900 Then
                ' The temporary variable holds the original number so the in-place swap does not
                ' lose it.
                Dim intChangeNo As Integer = ITEM.OriginalSubjectSeqNo
                ITEM.OriginalSubjectSeqNo = ITEM.SubjectSeqNo
                ITEM.SubjectSeqNo = intChangeNo
                Dim strSql2 As New ComLib.StringBuilderEx
                With strSql2
                    .AppendLine("UPDATE  D_KYOKASHO_MOVED SET")
                    .AppendLine("    SubjectSeqNo = {0}", ITEM.SubjectSeqNo)
                    .AppendLine("   ,OriginalSubjectSeqNo = {0}", ITEM.OriginalSubjectSeqNo)
                    .AppendLine("WHERE")
                    .AppendLine("    TeacherId = {0}", ComShare.GL.clsGlobal.G_TeacherId)
                    .AppendLine("AND KyoukashoTangenCd = {0}", ITEM.KyoukashoTangenCd)
                    .AppendLine("AND Nen = {0}", ITEM.Nen)
                    .AppendLine("AND ClassId = {0}", ITEM.ClassId)
                End With
                DB.Execute(strSql2.ToString, False)

            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False and changes nothing when no moved record exists for the unit. Otherwise it
    ''' puts the unit in D_KYOUKASHO_TANGEN back at its original SubjectSeqNo, sets Sort to intCount
    ''' and returns True. The D_KYOKASHO_MOVED row itself is not deleted here.
    ''' </summary>
    Public Shared Function Undo(DB As ComLib.DB.clsDB, KYO As TC_KYOUKASHO_TANGEN, intCount As Integer) As Boolean

        ' Looks up the moved record by global teacher and by KYO's unit code, grade and class,
        ' taking the first match.
        Dim CLS As TC_KYOKASHO_MOVED = Find(DB, ComShare.GL.clsGlobal.G_TeacherId, KYO.KyoukashoTangenCd, KYO.Nen, KYO.ClassId)
        If CLS Is Nothing Then
            Return False
        End If

        Dim strSql As New ComLib.StringBuilderEx
        With strSql
            .Clear()
            .AppendLine("UPDATE D_KYOUKASHO_TANGEN SET")
            .AppendLine("    SubjectSeqNo = {0}", CLS.OriginalSubjectSeqNo)
            .AppendLine("   ,Sort = {0}", intCount)
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", ComShare.GL.clsGlobal.G_TeacherId)
            .AppendLine("AND KyoukashoTangenCd = {0}", KYO.KyoukashoTangenCd)
            ' The unit row is located by BunkatuNo and ClassId without Nen, whereas the lookup
            ' above used Nen. So every divided part of a unit needs its own call with its own
            ' BunkatuNo.
            .AppendLine("AND BunkatuNo = {0}", KYO.BunkatuNo)
            .AppendLine("AND ClassId = {0}", KYO.ClassId)
        End With
        DB.Execute(strSql.ToString, False)
        Return True

    End Function

End Class
