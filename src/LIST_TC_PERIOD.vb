' Reads and writes a teacher's M_PERIOD rows for the year G_Nendo. Each row holds Gakisei, four
' PeriodNF/PeriodNT values kept as text, and three integer flags. The constructor and Reload fill
' LIST through SelectData, which builds its column list from the current database: columns that
' are missing fall back to a constant 0, and the period columns are formatted differently when
' IsCE is true. Find accepts every item, so FindList, FindData and SetData all work on LIST as a
' whole rather than by a key. updateM_PERIOD stores one row through a delete-then-insert in
' InsertData and then reloads LIST from the database.
Option Strict On
Option Explicit On

Imports ComLib.DB
Imports ComShare
Imports ComShare.GL

''' <summary>
''' M_PERIOD「学期別のタイムテーブル」独自のCalss
''' </summary>
Public Class LIST_TC_PERIOD
    ''' <summary>
    ''' SelectList replaces this list as a whole on construction, on Reload and after
    ''' updateM_PERIOD, so any reference a caller kept to the earlier list no longer reflects the
    ''' database.
    ''' </summary>
    Property LIST() As List(Of TC_PERIOD)
    Public _DB As clsDB
    Private _FindStructure As FindStructure

    Private Structure FindStructure
        Dim Reserved As Integer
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
            ' LIST is replaced before the query runs, so a failing query leaves it empty.
            LIST = New List(Of TC_PERIOD)
            Using dt As DataTable = SelectData(prmTeacherId)

                For Each DR As DataRow In dt.Rows
                    Dim DAT As New TC_PERIOD
                    DAT.TeacherId = DR("TeacherId").ToString
                    ' Nendo is taken from the row, but InsertData always writes G_Nendo and
                    ' ignores this value.
                    DAT.Nendo = DR("Nendo").ToString.gfncNullDefInt
                    DAT.Gakisei = DR("Gakisei").ToString.gfncNullDefInt

                    ' Period values keep the text the query returned. On CE that is the yyyymmdd
                    ' text made by the style-112 conversion, and otherwise it is whatever ToString
                    ' gives for the column value.
                    DAT.Period1F = DR("Period1F").ToString
                    DAT.Period1T = DR("Period1T").ToString
                    DAT.Period2F = DR("Period2F").ToString
                    DAT.Period2T = DR("Period2T").ToString
                    DAT.Period3F = DR("Period3F").ToString
                    DAT.Period3T = DR("Period3T").ToString
                    DAT.Period4F = DR("Period4F").ToString
                    DAT.Period4T = DR("Period4T").ToString

                    ' These three flags come back as 0 whenever SelectData had to substitute a
                    ' constant for a missing column.
                    DAT.JidoSyuuan = DR("JidoSyuuan").ToString.gfncNullDefInt
                    DAT.ZenkoFlg = DR("ZenkoFlg").ToString.gfncNullDefInt
                    DAT.KanryoFlg = DR("KanryoFlg").ToString.gfncNullDefInt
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
            SQL.AppendLine("         TeacherId")
            SQL.AppendLine("         ,Nendo")
            SQL.AppendLine("         ,Gakisei")

            ' When a column is missing from M_PERIOD, a constant 0 is selected under the same
            ' name. SelectList can then still read DR("JidoSyuuan") and the flag loads as 0. The
            ' same applies to ZenkoFlg and KanryoFlg below.
            If _DB.IsExistColumn("M_PERIOD", "JidoSyuuan") Then
                SQL.AppendLine("         ,JidoSyuuan")
            Else
                SQL.AppendLine("         ,0 AS JidoSyuuan")
            End If
            If _DB.IsExistColumn("M_PERIOD", "ZenkoFlg") Then
                SQL.AppendLine("         ,ZenkoFlg")
            Else
                SQL.AppendLine("         ,0 AS ZenkoFlg")
            End If
            If _DB.IsExistColumn("M_PERIOD", "KanryoFlg") Then
                SQL.AppendLine("         ,KanryoFlg")
            Else
                SQL.AppendLine("         ,0 AS KanryoFlg")
            End If

            If _DB.IsCE Then
                ' SQL Server CONVERT style 112 gives yyyymmdd text, so on CE the period values
                ' arrive with no separators.
                SQL.AppendLine("         ,CONVERT(NVARCHAR,Period1F,112) AS Period1F")
                SQL.AppendLine("         ,CONVERT(NVARCHAR,Period1T,112) AS Period1T")
                SQL.AppendLine("         ,CONVERT(NVARCHAR,Period2F,112) AS Period2F")
                SQL.AppendLine("         ,CONVERT(NVARCHAR,Period2T,112) AS Period2T")
                SQL.AppendLine("         ,CONVERT(NVARCHAR,Period3F,112) AS Period3F")
                SQL.AppendLine("         ,CONVERT(NVARCHAR,Period3T,112) AS Period3T")
                SQL.AppendLine("         ,CONVERT(NVARCHAR,Period4F,112) AS Period4F")
                SQL.AppendLine("         ,CONVERT(NVARCHAR,Period4T,112) AS Period4T")
            Else
                SQL.AppendLine("         ,Period1F")
                SQL.AppendLine("         ,Period1T")
                SQL.AppendLine("         ,Period2F")
                SQL.AppendLine("         ,Period2T")
                SQL.AppendLine("         ,Period3F")
                SQL.AppendLine("         ,Period3T")
                SQL.AppendLine("         ,Period4F")
                SQL.AppendLine("         ,Period4T")
            End If
            SQL.AppendLine(" FROM   M_PERIOD ")
            ' With an empty or null teacher id the WHERE clause is left out, so every M_PERIOD row
            ' of every teacher and every Nendo is loaded.
            If Not String.IsNullOrEmpty(prmTeacherId) Then
                SQL.AppendLine(" WHERE  TeacherId = " & prmTeacherId.gfncNullCnvStr)
                SQL.AppendLine(" AND  Nendo = " & G_Nendo.ToString.gfncNullCnvInt)
            End If

            SelectData = _DB.Fill(SQL.ToString)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs the query again for the given teacher id and replaces LIST. Any earlier edits made
    ''' through SetData are discarded.
    ''' </summary>
    Public Sub Reload(ByVal prmTeacherId As String)
        SelectList(prmTeacherId)
    End Sub

    Public Function FindList() As List(Of TC_PERIOD)
        Try
            Dim DAT As List(Of TC_PERIOD)
            ' Find accepts every item, so this returns a new list that contains all of LIST.
            DAT = LIST.FindAll(AddressOf Find)
            Return DAT
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindData() As TC_PERIOD
        Try
            Dim DAT As List(Of TC_PERIOD)
            DAT = LIST.FindAll(AddressOf Find)

            ' An empty LIST yields a new TC_PERIOD that is not added to LIST, so changes to it are
            ' kept only if it is passed to SetData or updateM_PERIOD.
            If (DAT.Count() = 0) Then
                FindData = New TC_PERIOD
            Else
                FindData = DAT.Item(0)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function Find(ByVal x As TC_PERIOD) As Boolean
        Try
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    Sub SetData(ByVal prmDAT As TC_PERIOD)
        Dim DAT As List(Of TC_PERIOD)
        DAT = LIST.FindAll(AddressOf Find)
        ' With an empty LIST, prmDAT becomes its only entry. Nothing is written to the database
        ' until updateM_PERIOD is called.
        If (DAT.Count() = 0) Then
            LIST.Add(prmDAT)
        Else
            ' DAT.Item(0) is LIST's first item, so this puts prmDAT at that position and leaves
            ' any later entries unchanged.
            LIST.Item(LIST.IndexOf(DAT.Item(0))) = prmDAT
        End If
    End Sub

    Sub updateM_PERIOD(ByVal prmDAT As TC_PERIOD)
        Try

            ' prmDAT is written directly and LIST is not read. The teacher's row for G_Nendo is
            ' replaced by the values in prmDAT.
            Me.InsertData(prmDAT)

            ' Reloads using prmDAT.TeacherId, so LIST afterwards holds what the database now
            ' contains for that teacher and G_Nendo, with Nendo read back as G_Nendo.
            SelectList(prmDAT.TeacherId)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub InsertData(ByVal prmDAT As TC_PERIOD)
        Try
            Dim SQL As New System.Text.StringBuilder

            ' 既存データの削除
            SQL.AppendLine(" DELETE FROM M_PERIOD")
            ' The delete matches TeacherId and Nendo, so it removes this teacher's rows for
            ' G_Nendo only. After the insert the teacher has exactly one M_PERIOD row for G_Nendo.
            SQL.AppendLine(" WHERE TeacherId = " & prmDAT.TeacherId.gfncNullCnvStr)
            SQL.AppendLine(" AND  Nendo = " & G_Nendo.ToString.gfncNullCnvInt)

            _DB.Execute(SQL.ToString, False)

            ' Clears the builder so the INSERT text does not also carry the DELETE statement.
            SQL.Length = 0
            SQL.AppendLine(" INSERT INTO M_PERIOD ( ")
            SQL.AppendLine("      TeacherId ")
            SQL.AppendLine("      ,Nendo ")
            SQL.AppendLine("      ,Gakisei ")
            SQL.AppendLine("      ,Period1F ")
            SQL.AppendLine("      ,Period1T ")
            SQL.AppendLine("      ,Period2F ")
            SQL.AppendLine("      ,Period2T ")
            SQL.AppendLine("      ,Period3F ")
            SQL.AppendLine("      ,Period3T ")
            SQL.AppendLine("      ,Period4F ")
            SQL.AppendLine("      ,Period4T ")
            SQL.AppendLine("      ,JidoSyuuan ")
            SQL.AppendLine("      ,ZenkoFlg ")
            SQL.AppendLine("      ,KanryoFlg ")
            SQL.AppendLine(" ) VALUES ( ")
            SQL.AppendLine("      " & prmDAT.TeacherId.gfncNullCnvStr)
            ' Nendo is always written as G_Nendo and not as prmDAT.Nendo, which keeps the insert
            ' inside the same year that the delete cleared.
            SQL.AppendLine("     ," & G_Nendo.ToString.gfncNullCnvInt)
            SQL.AppendLine("     ," & prmDAT.Gakisei.ToString.gfncNullCnvInt)
            ' On CE the period values are inserted as held in prmDAT. Otherwise every "/" is
            ' removed first, so text in the form yyyy/mm/dd becomes yyyymmdd before it is
            ' concatenated.
            If _DB.IsCE Then
                SQL.AppendLine("     ," & prmDAT.Period1F.ToString.gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period1T.ToString.gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period2F.ToString.gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period2T.ToString.gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period3F.ToString.gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period3T.ToString.gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period4F.ToString.gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period4T.ToString.gfncNullCnvStr)
            Else
                SQL.AppendLine("     ," & prmDAT.Period1F.ToString.Replace("/", "").gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period1T.ToString.Replace("/", "").gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period2F.ToString.Replace("/", "").gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period2T.ToString.Replace("/", "").gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period3F.ToString.Replace("/", "").gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period3T.ToString.Replace("/", "").gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period4F.ToString.Replace("/", "").gfncNullCnvStr)
                SQL.AppendLine("     ," & prmDAT.Period4T.ToString.Replace("/", "").gfncNullCnvStr)
            End If
            ' The three flag columns are always named in the insert, so these columns must exist
            ' in M_PERIOD, even though SelectData can read around their absence.
            SQL.AppendLine("     ," & prmDAT.JidoSyuuan.ToString.gfncNullCnvInt)
            SQL.AppendLine("     ," & prmDAT.ZenkoFlg.ToString.gfncNullCnvInt)
            SQL.AppendLine("     ," & prmDAT.KanryoFlg.ToString.gfncNullCnvInt)
            SQL.AppendLine(" ) ")

            _DB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub


End Class
