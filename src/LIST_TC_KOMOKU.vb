' Holds one teacher's M_KOMOKU rows as TC_KOMOKU entries, lets callers look up, add or overwrite
' them in memory, and then passes every entry to its own database update. One constructor starts
' empty, and the other loads the rows ordered by RenNo through SelectList and SelectData. FindData
' and SetData put their criteria in the shared _FindStructure and filter LIST with Find through
' List.FindAll; an empty TeacherId or a RenNo of -1 makes Find ignore that criterion. SetData
' either appends a new entry flagged AddFlg = 1 or copies the data into the first matching entry.
' updateM_KOMOKU then hands each entry the stored DB.
Option Strict On
Option Explicit On
Imports System.Text
Imports ComLib
Imports ComLib.clsConst
Imports ComShare.clsCom
Imports ComShare.clsUtil

''' <summary>
''' 項目リストクラス
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_KOMOKU
    ''' <summary>行リスト</summary>
    Public Property LIST As List(Of TC_KOMOKU) = Nothing
    ''' <summary>DB基本クラス</summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>検索データー</summary>
    Private _FindStructure As New FindStructure

    ''' <summary>
    ''' コンストラクター
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB)
        ' No query runs here: LIST starts empty so that SetData and FindData can work on it, and
        ' entries arrive only through SetData.
        LIST = New List(Of TC_KOMOKU)
        _DB = prmDB
    End Sub

    ''' <summary>
    ''' コンストラクター
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String)
        ' Exceptions from loading are rethrown, so construction fails instead of yielding a partly
        ' filled list.
        Try
            ' データベースオープン
            _DB = prmDB

            ' クエリー発行
            SelectList(prmTeacherId)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' クエリー発行－リスト返し
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String)
        Try
            ' クエリー発行
            LIST = New List(Of TC_KOMOKU)
            Using dt As DataTable = SelectData(prmTeacherId)
                For Each dr As DataRow In dt.Rows
                    Dim dat As New TC_KOMOKU
                    dat.TeacherId = dr("TeacherId").ToString
                    dat.RenNo = gfncNullDefInt(dr("RenNo").ToString)
                    dat.Gkatsu = dr("Gkatsu").ToString
                    dat.Jkatsu = dr("Jkatsu").ToString
                    dat.Ckatsu = dr("Ckatsu").ToString
                    dat.Gyoji = dr("Gyoji").ToString
                    ' Loaded entries start with AddFlg and ModFlg at 0, which separates them from
                    ' entries that SetData appends with AddFlg 1.
                    dat.AddFlg = 0
                    dat.ModFlg = 0
                    LIST.Add(dat)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' クエリー発行－データテーブル返し
    ''' </summary>
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable
        Try
            Dim ret As DataTable = Nothing

            ' クエリー発行
            Dim strSQL As New StringBuilder()
            strSQL.AppendLine(" SELECT ")
            strSQL.AppendLine("      TeacherId")
            strSQL.AppendLine("     ,RenNo")
            strSQL.AppendLine("     ,Gkatsu")
            strSQL.AppendLine("     ,Jkatsu")
            strSQL.AppendLine("     ,Ckatsu")
            strSQL.AppendLine("     ,Gyoji")
            strSQL.AppendLine(" FROM ")
            strSQL.AppendLine("     M_KOMOKU ")
            strSQL.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets the teacher condition begin with AND.
            strSQL.AppendLine("     0 = 0 ")

            ' 教師ID
            strSQL.AppendLine(" AND ")
            ' The teacher id passes through gfncNullCnvStr and goes straight into the SQL text.
            ' There is no Nendo condition here, and Fill receives no parameter values.
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(prmTeacherId))

            ' ソート順
            strSQL.AppendLine(" ORDER BY ")
            ' Sorting by RenNo fixes the order of LIST, which decides which match FindData returns
            ' first.
            strSQL.AppendLine("      RenNo ")

            ' 取得データーテーブル返し
            ret = _DB.Fill(strSQL.ToString)

            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmTeacherId As String, ByVal prmRenNo As Integer) As TC_KOMOKU
        Try
            Dim ret As TC_KOMOKU

            ' An empty or Nothing prmTeacherId disables the teacher test, and a prmRenNo of -1
            ' disables the RenNo test, so FindData("", -1) returns the first entry.
            _FindStructure.TeacherId = prmTeacherId
            _FindStructure.RenNo = prmRenNo

            Dim lst As List(Of TC_KOMOKU) = LIST.FindAll(AddressOf Find)
            ' When nothing matches, a new blank TC_KOMOKU is returned rather than Nothing.
            If lst.Count = 0 Then
                ret = New TC_KOMOKU
            Else
                ret = lst.Item(0)
            End If

            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmRenNo As Integer) As TC_KOMOKU
        Try
            Dim ret As TC_KOMOKU

            ' With TeacherId cleared, the search matches on RenNo alone and returns the first such
            ' entry in LIST order, whatever teacher it belongs to.
            _FindStructure.TeacherId = String.Empty
            _FindStructure.RenNo = prmRenNo

            Dim lst As List(Of TC_KOMOKU) = LIST.FindAll(AddressOf Find)
            If lst.Count = 0 Then
                ret = New TC_KOMOKU
            Else
                ret = lst.Item(0)
            End If

            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索述語
    ''' </summary>
    ''' <remarks></remarks>
    Private Function Find(ByVal x As TC_KOMOKU) As Boolean
        Try
            ' An entry fails when its TeacherId differs from a non-empty criterion or its RenNo
            ' differs from a criterion that is not -1. For example, criteria "" and 3 accept an
            ' entry with RenNo 3 from any teacher.
            If (x.TeacherId <> _FindStructure.TeacherId AndAlso Not String.IsNullOrEmpty(_FindStructure.TeacherId)) _
                OrElse (x.RenNo <> _FindStructure.RenNo AndAlso _FindStructure.RenNo <> -1) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' データの設定
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal prmDAT As TC_KOMOKU)
        ' The lookup uses prmDAT's own keys, so if its TeacherId is empty or its RenNo is -1, that
        ' key is not checked when looking for an existing entry.
        _FindStructure.TeacherId = prmDAT.TeacherId
        _FindStructure.RenNo = prmDAT.RenNo
        Dim lst As List(Of TC_KOMOKU) = LIST.FindAll(AddressOf Find)
        ' With no match, the entry is flagged AddFlg = 1 and appended. Otherwise the first match,
        ' which stays in LIST, takes prmDAT's values through CopyProperty.
        If lst.Count = 0 Then
            '指定した条件に一致するデータが存在しない
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            'データ更新
            lst.Item(0).CopyProperty(prmDAT)
        End If
    End Sub

    ''' <summary>
    ''' 削除レコードを物理DBに更新
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub updateM_KOMOKU()
        Try
            ' Every entry, loaded or added, is passed in LIST order to its own updateM_KOMOKU with
            ' the stored _DB. What gets written depends on that method and each entry's flags.
            For Each wDat As TC_KOMOKU In LIST
                wDat.updateM_KOMOKU(_DB)
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Kept as a mutable field so that FindData and SetData can set the criteria just before
    ''' FindAll calls Find.
    ''' </summary>
    Private Structure FindStructure
        Public TeacherId As String
        Public RenNo As Integer
    End Structure

End Class
