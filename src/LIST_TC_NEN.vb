' Loads the distinct Nen values of the classes assigned to one teacher for the year G_Nendo by
' joining M_SENSEI with M_CLASS, and keeps them in LIST sorted by Nen. The constructor queries
' immediately. FindList then filters LIST through the Find predicate, which reads the key that
' FindList stores in _FindStructure just before it calls FindAll.
Option Strict On
Option Explicit On

Imports ComLib.DB
Imports ComShare
Imports ComShare.GL

''' <summary>
''' TC_NEN「年」独自のCalss
''' </summary>
Public Class LIST_TC_NEN
    ''' <summary>
    ''' Holds one TC_NEN per distinct Nen of the teacher. It is empty when the teacher has no
    ''' M_CLASS row for G_Nendo.
    ''' </summary>
    Property LIST() As List(Of TC_NEN)
    Private _DB As clsDB
    Private _FindStructure As FindStructure

    Private Structure FindStructure
        Dim Nen As Integer
    End Structure

    Sub New(ByVal prmDB As clsDB, ByVal prmTeacherId As String)
        Try                     '例外時スロー
            _DB = prmDB

            SelectList(prmTeacherId)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    '***************************************************************
    '機能：全ての情報をＤＢより取得する
    '***************************************************************
    Private Sub SelectList(ByVal prmTeacherId As String)
        Try
            LIST = New List(Of TC_NEN)
            Using dt As DataTable = SelectData(prmTeacherId)

                For Each DR As DataRow In dt.Rows
                    Dim DAT As New TC_NEN
                    DAT.TeacherId = DR("TeacherId").ToString
                    ' Nen is converted from its text form with gfncNullDefInt, so a DBNull Nen
                    ' reaches the helper as an empty string.
                    DAT.Nen = DR("Nen").ToString.gfncNullDefInt
                    LIST.Add(DAT)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    '***************************************************************
    '機能：実際にＤＢから情報を取得する
    '***************************************************************
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable

        Try
            SelectData = Nothing

            Dim SQL As New System.Text.StringBuilder

            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      A.TeacherId ")
            SQL.AppendLine("     ,B.Nen ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_SENSEI A ")
            SQL.AppendLine(" INNER JOIN ")
            ' The inner join drops teachers that have no M_CLASS rows, and the later GROUP BY
            ' merges classes that share a Nen. Example: two classes with Nen 2 and one with Nen 3
            ' give two rows, Nen 2 and then Nen 3.
            SQL.AppendLine("     M_CLASS B ")
            SQL.AppendLine(" ON ")
            SQL.AppendLine("     A.TeacherId = B.TeacherId ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     A.TeacherId = " & prmTeacherId.gfncNullCnvStr)
            SQL.AppendLine(" AND ")
            ' The year filter is on B, the class table, so only classes of G_Nendo count.
            SQL.AppendLine("     B.Nendo = " & G_Nendo.ToString.gfncNullCnvInt)
            SQL.AppendLine(" GROUP BY ")
            SQL.AppendLine("      A.TeacherId ")
            SQL.AppendLine("     ,B.Nen ")
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      B.Nen ")

            SelectData = _DB.Fill(SQL.ToString)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindList(ByVal prmNen As Integer) As List(Of TC_NEN)
        Try
            _FindStructure.Nen = prmNen

            Dim DAT As List(Of TC_NEN)
            ' FindAll builds a new list of the matches, so removing items from the result does not
            ' change LIST. An empty result means no match, and a key of -1 returns every entry.
            DAT = LIST.FindAll(AddressOf Find)
            Return DAT
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function Find(ByVal x As TC_NEN) As Boolean
        Try
            ' An item matches when its Nen equals the key or when the key is -1.
            If x.Nen <> _FindStructure.Nen AndAlso _FindStructure.Nen <> -1 Then Return False
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
