' Loads the M_MENUOPTION rows of one teacher for the year G_Nendo into LIST, lets callers look up
' or merge entries by MenuNo, and writes every entry back through each item's own
' updateM_MENUOPTION. The constructor runs the query immediately, so LIST is filled before any
' other member is used. FindData and SetData share the search key in _FindStructure with the Find
' predicate: each one stores the key first and then calls LIST.FindAll, which calls Find once per
' item. Loaded rows start with AddFlg and ModFlg at 0, and rows that SetData appends get AddFlg 1.
Option Strict On
Option Explicit On

Imports ComLib.DB
Imports ComShare
Imports ComShare.GL

''' <summary>
''' TC_MENUOPTION独自のCalss
''' </summary>
Public Class LIST_TC_MENUOPTION
    ''' <summary>
    ''' Loaded in MenuNo order, but SetData appends new entries at the end, so the list is not
    ''' guaranteed to stay sorted after an add.
    ''' </summary>
    Property LIST() As List(Of TC_MENUOPTION)
    Private _DB As clsDB
    Private _FindStructure As FindStructure

    ''' <summary>
    ''' Search key read by Find. A MenuNo of -1 is a wildcard that matches every entry.
    ''' </summary>
    Private Structure FindStructure
        Dim MenuNo As Integer
    End Structure

    Sub New(ByVal prmDB As clsDB, ByVal prmTeacherId As String)
        ' Each Catch only rethrows with Throw, which keeps the original stack trace, so errors
        ' reach the caller unchanged.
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
            ' LIST is replaced before the query runs, so if the query throws, LIST is left as an
            ' empty list instead of keeping its previous contents.
            LIST = New List(Of TC_MENUOPTION)
            Using dt As DataTable = SelectData(prmTeacherId)

                For Each DR As DataRow In dt.Rows
                    Dim DAT As New TC_MENUOPTION
                    DAT.TeacherId = DR("TeacherId").ToString
                    ' Each numeric column is read as text and then converted with gfncNullDefInt,
                    ' so a DBNull value reaches that helper as an empty string.
                    DAT.MenuNo = DR("MenuNo").ToString.gfncNullDefInt
                    DAT.Menu1Flg = DR("Menu1Flg").ToString.gfncNullDefInt
                    DAT.Menu2Flg = DR("Menu2Flg").ToString.gfncNullDefInt
                    DAT.Menu3Flg = DR("Menu3Flg").ToString.gfncNullDefInt
                    DAT.Menu4Flg = DR("Menu4Flg").ToString.gfncNullDefInt
                    DAT.Menu5Flg = DR("Menu5Flg").ToString.gfncNullDefInt
                    DAT.Menu6Flg = DR("Menu6Flg").ToString.gfncNullDefInt
                    DAT.Menu7Flg = DR("Menu7Flg").ToString.gfncNullDefInt
                    DAT.Menu8Flg = DR("Menu8Flg").ToString.gfncNullDefInt
                    DAT.Menu9Flg = DR("Menu9Flg").ToString.gfncNullDefInt
                    ' Loaded rows are marked as neither added nor modified. Only SetData sets
                    ' AddFlg to 1, and only for entries it appends.
                    DAT.AddFlg = 0
                    DAT.ModFlg = 0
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
            SQL.AppendLine("      TeacherId ")
            SQL.AppendLine("     ,MenuNo ")
            SQL.AppendLine("     ,Menu1Flg ")
            SQL.AppendLine("     ,Menu2Flg ")
            SQL.AppendLine("     ,Menu3Flg ")
            SQL.AppendLine("     ,Menu4Flg ")
            SQL.AppendLine("     ,Menu5Flg ")
            SQL.AppendLine("     ,Menu6Flg ")
            SQL.AppendLine("     ,Menu7Flg ")
            SQL.AppendLine("     ,Menu8Flg ")
            SQL.AppendLine("     ,Menu9Flg ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_MENUOPTION ")
            SQL.AppendLine(" WHERE ")
            ' 0 = 0 lets every real condition begin with AND.
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & prmTeacherId.gfncNullCnvStr)
            SQL.AppendLine(" AND ")
            ' Only rows of G_Nendo are loaded. The teacher id and year are concatenated into the
            ' SQL text after passing through gfncNullCnvStr and gfncNullCnvInt.
            SQL.AppendLine("     Nendo = " & G_Nendo.ToString.gfncNullCnvInt)
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      MenuNo ")
        
            SelectData = _DB.Fill(SQL.ToString)
        Catch ex As Exception
            Throw
        End Try
    End Function

    '''<summary>
    '''目的のデータへのポインタ取得
    '''</summary>
    Function FindData(ByVal prmMenuNo As Integer) As TC_MENUOPTION
        Try
            _FindStructure.MenuNo = prmMenuNo

            Dim DAT As List(Of TC_MENUOPTION)
            ' Returns the first match. When there is none, it returns a fresh TC_MENUOPTION that
            ' is not in LIST, so changes to that object are not saved unless it is later passed to
            ' SetData.
            DAT = LIST.FindAll(AddressOf Find)
            If (DAT.Count() = 0) Then
                FindData = New TC_MENUOPTION
            Else
                FindData = DAT.Item(0)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function Find(ByVal x As TC_MENUOPTION) As Boolean
        Try
            ' Example: with key 3, an item with MenuNo 5 returns False and an item with MenuNo 3
            ' returns True. With key -1, every item returns True.
            If x.MenuNo <> _FindStructure.MenuNo AndAlso _FindStructure.MenuNo <> -1 Then Return False
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    Sub SetData(ByVal prmDAT As TC_MENUOPTION)
        ' The key comes from prmDAT itself, so a MenuNo of -1 would match every entry and merge
        ' into the first one.
        _FindStructure.MenuNo = prmDAT.MenuNo

        Dim DAT As List(Of TC_MENUOPTION)
        DAT = LIST.FindAll(AddressOf Find)
        If (DAT.Count() = 0) Then
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            ' The existing entry keeps its place and identity in LIST, and CopyProperty is called
            ' on it with prmDAT. This method does not set AddFlg on it.
            DAT.Item(0).CopyProperty(prmDAT)
        End If
    End Sub

    Sub updateM_MENUOPTION()
        Try
            Dim DAT As TC_MENUOPTION
            ' Items are sent in LIST order over the shared _DB. A failure stops the loop and
            ' rethrows, so the remaining items are not sent.
            For Each DAT In LIST
                DAT.updateM_MENUOPTION(_DB)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
