' A List(Of TC_BUNRUI_KOMOKU) that loads from M_BUNRUI_KOMOKU, can be seeded from
' SY.L_SY_BUNRUI_KOMOKU, and is saved by deleting and then reinserting rows. Items are found by
' NEN and ID through Pickup. The comparison and merge methods walk IDs 1 to 10 for one NEN and
' compare NAME with another list. Every save stamps the year from ComShare.GL.clsGlobal.G_Nendo
' onto the items, and each row insert is built by SqlSupporter.
Imports ComLib
Imports ComLib.DB
Imports ComSys

''-begin- テーブル 分類項目 DAO -begin-
Public Class LIST_TC_BUNRUI_KOMOKU
    Inherits List(Of TC_BUNRUI_KOMOKU)

    ''' <summary>
    ''' Loads the given teacher's rows for the current G_Nendo.
    ''' </summary>
    Public Sub New(DB As clsDB, prmTeacherId As String)
        SelectData(DB, prmTeacherId, ComShare.GL.clsGlobal.G_Nendo)
    End Sub

    Public Sub New(DB As clsDB)
        ' An empty teacher id and year 0 turn off both filters, so every row in the table is
        ' loaded.
        SelectData(DB, String.Empty, 0)
    End Sub

    Public Sub SelectData(DB As clsDB, prmTeacherId As String, intNendo As Integer)
        ' Clearing first means a reload replaces the contents instead of adding to them.
        Clear()
        Dim sb As New StringBuilderEx
        Dim item As TC_BUNRUI_KOMOKU
        With sb
            .AppendLine("SELECT")
            .AppendLine("    *")
            .AppendLine("FROM")
            .AppendLine("    M_BUNRUI_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    0 = 0")
            If intNendo > 0 Then
                .AppendLine("AND NENDO = {0}", intNendo)
            End If
            If Not String.IsNullOrEmpty(prmTeacherId) Then
                .AppendLine("AND TeacherId = {0}", prmTeacherId)
            End If
            .AppendLine("ORDER BY")
            .AppendLine("    NEN")
            .AppendLine("   ,ID")
        End With
        Using dt As DataTable = DB.Fill(sb.ToString())
            For Each row As DataRow In dt.Rows
                ' SqlSupporter.CreateObject builds each item from the row using the table's
                ' columns.
                item = DirectCast(SqlSupporter.CreateObject(GetType(TC_BUNRUI_KOMOKU), dt, row), TC_BUNRUI_KOMOKU)
                Add(item)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Builds the items in memory only and leaves TeacherId unset. It does not clear the list, and
    ''' it adds one copy of every source item for each NEN from 1 to 6. For example, 10 source items
    ''' give 60 new entries.
    ''' </summary>
    Public Sub DefaultSetting(SY As SY)
        For nen As Integer = 1 To 6
            For Each src As SY_BUNRUI_KOMOKU In SY.L_SY_BUNRUI_KOMOKU
                Dim item As New TC_BUNRUI_KOMOKU
                item.NENDO = ComShare.GL.clsGlobal.G_Nendo
                item.NEN = nen
                item.ID = src.ID
                item.NAME = src.NAME
                Add(item)
            Next
        Next
    End Sub

    Public Sub DefaultSetting(DB As clsDB, SY As SY, prmTeacherId As String, intNen As Integer)
        ' Acts only when the list has no items for intNen. It inserts one row per source item,
        ' then reloads the whole list for the teacher and the current year, which replaces what is
        ' in memory.
        If Not HasData(intNen) Then
            For Each src As SY_BUNRUI_KOMOKU In SY.L_SY_BUNRUI_KOMOKU
                Dim item As New TC_BUNRUI_KOMOKU
                item.NENDO = ComShare.GL.clsGlobal.G_Nendo
                item.TeacherId = prmTeacherId
                item.NEN = intNen
                item.ID = src.ID
                item.NAME = src.NAME
                Dim sql As New SqlSupporter
                sql.Add(item)
                DB.Execute(sql.InsertSql("M_BUNRUI_KOMOKU"), False)
            Next
            SelectData(DB, prmTeacherId, ComShare.GL.clsGlobal.G_Nendo)
        End If
    End Sub

    ''' <summary>
    ''' The returned list is new, but it holds the same item objects, so editing them changes this
    ''' list too.
    ''' </summary>
    Public Function Pickup(intNen As Integer) As List(Of TC_BUNRUI_KOMOKU)
        Dim result As New List(Of TC_BUNRUI_KOMOKU)
        For Each item As TC_BUNRUI_KOMOKU In Me
            If item.NEN = intNen Then result.Add(item)
        Next
        Return result
    End Function

    Public Function HasData(intNen As Integer) As Boolean
        For Each item As TC_BUNRUI_KOMOKU In Me
            If item.NEN = intNen Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing when no item matches. The callers below read .NAME straight away, so they
    ''' need every ID from 1 to 10 to exist for that NEN in both lists.
    ''' </summary>
    Public Function Pickup(intNen As Integer, intId As Integer) As TC_BUNRUI_KOMOKU
        For Each item As TC_BUNRUI_KOMOKU In Me
            If item.NEN = intNen AndAlso item.ID = intId Then Return item
        Next
        Return Nothing
    End Function

    Public Sub ClearByNen(intNen As Integer)
        ' Walks backwards so that RemoveAt does not shift indexes that have not been checked yet.
        For i As Integer = Count - 1 To 0 Step -1
            If Me(i).NEN = intNen Then RemoveAt(i)
        Next
    End Sub

    ''' <summary>
    ''' Deletes every NEN of the teacher's current year and then reinserts every item in memory.
    ''' TeacherId and NENDO are written onto the items themselves, so items from other years are
    ''' saved as the current year.
    ''' </summary>
    Public Sub Update(DB As clsDB, prmTeacherId As String)
        Dim sb As New StringBuilderEx
        Dim sql As SqlSupporter
        With sb
            .AppendLine("DELETE FROM")
            .AppendLine("    M_BUNRUI_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    TeacherId = {0}", prmTeacherId)
            .AppendLine("AND NENDO = {0}", ComShare.GL.clsGlobal.G_Nendo)
        End With
        DB.Execute(sb.ToString(), False)
        For Each item As TC_BUNRUI_KOMOKU In Me
            sql = New SqlSupporter
            item.TeacherId = prmTeacherId
            item.NENDO = ComShare.GL.clsGlobal.G_Nendo
            sql.Add(item)
            DB.Execute(sql.InsertSql("M_BUNRUI_KOMOKU"), False)
        Next
    End Sub

    ''' <summary>
    ''' Same as the overload above, but only the rows and items for intNen are deleted and
    ''' reinserted.
    ''' </summary>
    Public Sub Update(DB As clsDB, prmTeacherId As String, intNen As Integer)
        Dim sb As New StringBuilderEx
        Dim sql As SqlSupporter
        With sb
            .AppendLine("DELETE FROM")
            .AppendLine("    M_BUNRUI_KOMOKU")
            .AppendLine("WHERE")
            .AppendLine("    NENDO = {0}", ComShare.GL.clsGlobal.G_Nendo)
            .AppendLine("AND NEN = {0}", intNen)
            .AppendLine("AND TeacherId = {0}", prmTeacherId)
        End With
        DB.Execute(sb.ToString(), False)
        For Each item As TC_BUNRUI_KOMOKU In Me
            If item.NEN = intNen Then
                sql = New SqlSupporter
                item.TeacherId = prmTeacherId
                item.NENDO = ComShare.GL.clsGlobal.G_Nendo
                sql.Add(item)
                DB.Execute(sql.InsertSql("M_BUNRUI_KOMOKU"), False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The items from ZEN are added by reference and have their TeacherId overwritten, which
    ''' changes them in ZEN as well. Update then saves only the rows for intNen.
    ''' </summary>
    Public Sub CopyFromZenko(DB As clsDB, ZEN As LIST_TC_BUNRUI_KOMOKU, prmTeacherId As String, intNen As Integer)
        ClearByNen(intNen)
        For Each item As TC_BUNRUI_KOMOKU In ZEN
            If item.NEN = intNen Then
                item.TeacherId = prmTeacherId
                Add(item)
            End If
        Next
        Update(DB, prmTeacherId, intNen)
    End Sub

    ''' <summary>
    ''' Returns the IDs where both lists have a non-empty NAME and the two names differ. An empty
    ''' name on either side is ignored. For example, "A" against "B" at ID 3 gives {3}.
    ''' </summary>
    Public Function 相違点(LST As LIST_TC_BUNRUI_KOMOKU, prmNen As Integer) As List(Of Integer)
        Dim ids As New List(Of Integer)
        For id As Integer = 1 To 10
            Dim mine As TC_BUNRUI_KOMOKU = Pickup(prmNen, id)
            Dim other As TC_BUNRUI_KOMOKU = LST.Pickup(prmNen, id)
            If Not String.IsNullOrEmpty(mine.NAME) AndAlso Not String.IsNullOrEmpty(other.NAME) Then
                If mine.NAME <> other.NAME Then ids.Add(id)
            End If
        Next
        Return ids
    End Function

    ''' <summary>
    ''' Uses the same rule as 相違点 but stops at the first difference. It returns True when no ID has
    ''' two non-empty names that differ.
    ''' </summary>
    Public Function CheckSameAs(LST As LIST_TC_BUNRUI_KOMOKU, prmNen As Integer) As Boolean
        Dim same As Boolean = True
        For id As Integer = 1 To 10
            Dim mine As TC_BUNRUI_KOMOKU = Pickup(prmNen, id)
            Dim other As TC_BUNRUI_KOMOKU = LST.Pickup(prmNen, id)
            If Not String.IsNullOrEmpty(mine.NAME) AndAlso Not String.IsNullOrEmpty(other.NAME) Then
                If mine.NAME <> other.NAME Then
                    same = False
                    Exit For
                End If
            End If
        Next
        Return same
    End Function

    ''' <summary>
    ''' Returns the IDs where this list has a NAME and LST's NAME is empty. For example, "A" here
    ''' against "" in LST at ID 4 gives {4}.
    ''' </summary>
    Public Function 削除チェック(LST As LIST_TC_BUNRUI_KOMOKU, prmNen As Integer) As List(Of Integer)
        Dim ids As New List(Of Integer)
        For id As Integer = 1 To 10
            Dim mine As TC_BUNRUI_KOMOKU = Pickup(prmNen, id)
            Dim other As TC_BUNRUI_KOMOKU = LST.Pickup(prmNen, id)
            If Not String.IsNullOrEmpty(mine.NAME) AndAlso String.IsNullOrEmpty(other.NAME) Then
                If mine.NAME <> other.NAME Then ids.Add(id)
            End If
        Next
        Return ids
    End Function

    ''' <summary>
    ''' An empty list takes LST's ten items by reference and stamps them with the logged-in
    ''' teacher, which changes them in LST too. The empty check looks only at prmNen.
    ''' </summary>
    Public Sub OverWrite(LST As LIST_TC_BUNRUI_KOMOKU, prmNen As Integer)
        If Not HasData(prmNen) Then
            For id As Integer = 1 To 10
                Dim item As TC_BUNRUI_KOMOKU = LST.Pickup(prmNen, id)
                item.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                Add(item)
            Next
        Else
            ' When NEN data exists, each non-empty NAME from LST replaces this list's NAME. An
            ' empty NAME in LST leaves this list's NAME unchanged.
            For id As Integer = 1 To 10
                Dim mine As TC_BUNRUI_KOMOKU = Pickup(prmNen, id)
                Dim other As TC_BUNRUI_KOMOKU = LST.Pickup(prmNen, id)
                If Not String.IsNullOrEmpty(mine.NAME) AndAlso Not String.IsNullOrEmpty(other.NAME) Then
                    If mine.NAME <> other.NAME Then mine.NAME = other.NAME
                ElseIf String.IsNullOrEmpty(mine.NAME) AndAlso Not String.IsNullOrEmpty(other.NAME) Then
                    mine.NAME = other.NAME
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Keeps the order of lstId and skips empty names. For example, ids {2, 5} with names "A" and
    ''' "" give "A". Each id must exist for intNen, because Pickup returns Nothing otherwise.
    ''' </summary>
    Public Function GetNames(intNen As Integer, lstId As List(Of Integer), strSeparator As String) As String
        Dim names As New List(Of String)
        For Each id As Integer In lstId
            Dim item As TC_BUNRUI_KOMOKU = Pickup(intNen, id)
            If Not String.IsNullOrEmpty(item.NAME) Then names.Add(item.NAME)
        Next
        Return String.Join(strSeparator, names.ToArray())
    End Function

End Class
''-end- テーブル 分類項目 DAO -end-
