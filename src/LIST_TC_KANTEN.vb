' Loads rows from M_KANTEN joined with M_TANGEN for one teacher and Nen, and keeps them in memory
' grouped by TeacherId, Nen and SubjectCd so that lookups, aggregations and score totals are
' answered from the cache rather than the database. Each group in KEY owns a list of TC_KANTEN
' rows. Searches write their criteria into the shared _FindStructure and then pass KeyFind (group
' level) and Find (row level) to List.FindAll, so the criteria must be fully set before each
' FindAll. SetData adds or overwrites cached rows and SetDeleteFlag sets DelFlg; updateM_KANTEN
' then has each row write itself, drops the rows flagged for deletion and re-sorts each group. The
' Pickup and HaitenTotal methods build new lists or sums from search results, weighting them with
' OmomiRitsu and Ritsu values looked up through a TCN.
Option Explicit On

Imports System.Text
Imports ComLib.DB
Imports ComShare
Imports ComShare.CS

Public Class LIST_TC_KANTEN
    ''' <summary>
    ''' Holds one entry per distinct TeacherId, Nen and SubjectCd combination, each with its own row
    ''' list. It stays Nothing under the one-argument constructor until something assigns it, and
    ''' every search calls KEY.FindAll, so searches need it set first.
    ''' </summary>
    Property KEY As List(Of TC_KANTEN_KEY) = Nothing
    ''' <summary>
    ''' The connection is used for the initial SELECT and is handed to each row's updateM_KANTEN
    ''' when changes are written back.
    ''' </summary>
    Private _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    ''' Search criteria read by KeyFind and Find. A value of -1, or an empty string for the string
    ''' fields, means "any value" for that field, and Find also treats a few more specific values as
    ''' wildcards.
    ''' </summary>
    Private Structure FindStructure
        Dim TeacherId As String
        Dim Nen As Integer
        Dim Gaki As Integer
        Dim SubjectCd As Integer
        Dim TangenCd As String
        Dim Nyujun As Integer
        Dim PKantenCd As Integer
        Dim CKantenCd As Integer
    End Structure

    ''' <summary>
    ''' Because this is one shared instance field, a search started from inside another search's
    ''' FindAll would overwrite the criteria in the middle of a scan. Every Find method and SetData
    ''' reset all eight fields before they scan.
    ''' </summary>
    Private _FindStructure As New FindStructure

    ''' <summary>
    ''' Leaves KEY as Nothing, so the caller must fill KEY before running any search on this
    ''' instance.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB)
        _DB = prmDB
    End Sub

    ''' <summary>
    ''' Loads the cache right away. Passing an empty teacher id or a Nen of -1 drops that filter
    ''' from the query, so rows for every teacher or every Nen are loaded into separate groups.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            _DB = prmDB
            SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    '=========================================================================================
    ' 機能      : 科目リストを取得する
    ' 返り値    : なし
    ' 機能説明  : 
    ' 備考      : 
    '=========================================================================================
    Private Sub SelectList(ByVal prmTeacherId As String _
                    , ByVal prmNen As Integer _
                    )
        ' Builds KEY from scratch, so calling it again discards any rows and flags already held in
        ' the cache. Rows arrive ordered by SubjectCd, Gaki, TangenCd and Nyujun, and because they
        ' are appended in arrival order, each group's list keeps that order.
        Try
            KEY = New List(Of TC_KANTEN_KEY)
            '========================================
            ' DBより取得
            '========================================
            Using _Rec As DataTable = SelectData(prmTeacherId _
                                             , prmNen _
                                             )
                For Each dr As DataRow In _Rec.Rows
                    ' Only the three group fields are set here because KeyFind reads nothing else.
                    ' The other criteria fields may still hold values from an earlier search, but
                    ' they do not affect grouping.
                    _FindStructure.TeacherId = dr("TeacherId").ToString
                    _FindStructure.Nen = clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    _FindStructure.SubjectCd = clsUtil.gfncNullDefInt(dr("SubjectCd").ToString)
                    Dim prmFindCol As List(Of TC_KANTEN_KEY) = KEY.FindAll(AddressOf KeyFind)
                    Dim L_TC_KANTEN As List(Of TC_KANTEN)
                    ' The first row of a combination creates its group and later rows are appended
                    ' to it. For example, three rows for (T1, Nen 3, SubjectCd 2) followed by one
                    ' row for (T1, 3, 5) produce two groups holding three rows and one row.
                    If prmFindCol.Count = 0 Then
                        Dim TC_KANTEN_KEY As New TC_KANTEN_KEY
                        TC_KANTEN_KEY.TeacherId = dr("TeacherId").ToString
                        TC_KANTEN_KEY.Nen = clsUtil.gfncNullDefInt(dr("Nen").ToString)
                        TC_KANTEN_KEY.SubjectCd = clsUtil.gfncNullDefInt(dr("SubjectCd").ToString)
                        TC_KANTEN_KEY.L_TC_KANTEN = New List(Of TC_KANTEN)
                        KEY.Add(TC_KANTEN_KEY)
                        L_TC_KANTEN = TC_KANTEN_KEY.L_TC_KANTEN
                    Else
                        L_TC_KANTEN = prmFindCol(0).L_TC_KANTEN
                    End If
                    Dim TC_KANTEN As New TC_KANTEN
                    TC_KANTEN.TeacherId = dr("TeacherId").ToString
                    TC_KANTEN.Nen = clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    TC_KANTEN.Gaki = clsUtil.gfncNullDefInt(dr("Gaki").ToString)
                    TC_KANTEN.SubjectCd = clsUtil.gfncNullDefInt(dr("SubjectCd").ToString)
                    TC_KANTEN.TangenKbn = clsUtil.gfncNullDefInt(dr("TangenKbn").ToString)
                    TC_KANTEN.Sort = clsUtil.gfncNullDefInt(dr("Sort").ToString)
                    TC_KANTEN.HoryuFlg = clsUtil.gfncNullDefInt(dr("HoryuFlg").ToString)
                    TC_KANTEN.TangenCd = dr("TangenCd").ToString
                    TC_KANTEN.Nyujun = clsUtil.gfncNullDefInt(dr("Nyujun").ToString)
                    ' The KantenCd column fills PKantenCd and the RyoikiCd column fills CKantenCd.
                    ' Numeric columns go through gfncNullDefInt, which takes the text form of the
                    ' value, including for nulls.
                    TC_KANTEN.PKantenCd = clsUtil.gfncNullDefInt(dr("KantenCd").ToString)
                    TC_KANTEN.CKantenCd = clsUtil.gfncNullDefInt(dr("RyoikiCd").ToString)
                    TC_KANTEN.Haiten = clsUtil.gfncNullDefInt(dr("Haiten").ToString)
                    TC_KANTEN.HyokaA = clsUtil.gfncNullDefInt(dr("HyokaA").ToString)
                    TC_KANTEN.HyokaB = clsUtil.gfncNullDefInt(dr("HyokaB").ToString)
                    ' Rows loaded from the database start with AddFlg and ModFlg at 0. Rows added
                    ' later through SetData get AddFlg 1 instead.
                    TC_KANTEN.AddFlg = 0
                    TC_KANTEN.ModFlg = 0
                    L_TC_KANTEN.Add(TC_KANTEN)
                Next
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Sub

    '=========================================================================================
    ' 機能      : DB-SELECT実行
    ' 返り値    : なし
    ' 機能説明  : M_KANTENテーブルよりレコードを読込む
    ' 備考      : 
    '=========================================================================================
    Private Function SelectData( _
                    ByVal prmTeacherId As String _
                    , ByVal prmNen As Integer _
                    ) As DataTable

        ' Builds the SELECT text. Because of the INNER JOIN on TeacherId, Nendo and TangenCd, an
        ' M_KANTEN row with no matching M_TANGEN row never reaches the cache.
        Try
            Dim _Rec As DataTable = Nothing

            '========================================
            ' SQL文の作成
            '========================================
            Dim _SQL As New StringBuilder

            _SQL.AppendLine(" SELECT ")
            _SQL.AppendLine("      A.TeacherId ")
            _SQL.AppendLine("     ,B.Nen ")
            _SQL.AppendLine("     ,B.Gaki ")
            _SQL.AppendLine("     ,B.SubjectCd ")
            _SQL.AppendLine("     ,B.TangenKbn ")
            _SQL.AppendLine("     ,B.HoryuFlg ")
            _SQL.AppendLine("     ,A.TangenCd ")
            _SQL.AppendLine("     ,A.Nyujun ")
            _SQL.AppendLine("     ,A.KantenCd ")
            _SQL.AppendLine("     ,A.RyoikiCd ")
            _SQL.AppendLine("     ,A.Haiten ")
            _SQL.AppendLine("     ,A.HyokaA ")
            _SQL.AppendLine("     ,A.HyokaB ")
            _SQL.AppendLine("     ,B.Sort ")
            _SQL.AppendLine(" FROM ")
            _SQL.AppendLine("     M_KANTEN A ")
            _SQL.AppendLine(" INNER JOIN ")
            _SQL.AppendLine("     M_TANGEN B ")
            _SQL.AppendLine(" ON ")
            _SQL.AppendLine("     A.TeacherId = B.TeacherId ")
            _SQL.AppendLine(" AND ")
            _SQL.AppendLine("     A.Nendo = B.Nendo ")
            _SQL.AppendLine(" AND ")
            _SQL.AppendLine("     A.TangenCd = B.TangenCd ")
            _SQL.AppendLine(" WHERE ")
            ' This condition is always true, so each optional filter below can begin with AND no
            ' matter which of the other filters are present.
            _SQL.AppendLine("     0 = 0 ")

            ' The Nendo filter is added only when the connection's flag is off. The @p0
            ' placeholder appears only in that case, while G_Nendo is always passed to Fill along
            ' with the SQL.
            If Not _DB.読込時に年度を無視 Then
                _SQL.AppendLine(" AND ")
                _SQL.AppendLine("     A.Nendo = @p0")
            End If

            ' The teacher id is inserted into the SQL text through gfncNullCnvStr. An empty or
            ' null id leaves out the condition and returns every teacher.
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                _SQL.AppendLine(" AND ")
                _SQL.AppendLine("     A.TeacherId = " & clsUtil.gfncNullCnvStr(prmTeacherId))
            End If

            ' A Nen of -1 switches off the Nen condition. Any other value is inserted into the SQL
            ' through gfncNullCnvInt.
            If prmNen <> -1 Then
                _SQL.AppendLine(" AND ")
                _SQL.AppendLine("     B.Nen = " & clsUtil.gfncNullCnvInt(prmNen.ToString))
            End If

            ' This order fixes the order of rows within each group's list. That in turn decides
            ' which row FindData returns first when several rows match.
            _SQL.AppendLine(" ORDER BY ")
            _SQL.AppendLine("      B.SubjectCd ")
            _SQL.AppendLine("     ,B.Gaki ")
            _SQL.AppendLine("     ,A.TangenCd ")
            _SQL.AppendLine("     ,A.Nyujun ")

            _Rec = _DB.Fill(_SQL.ToString, ComShare.GL.clsGlobal.G_Nendo)

            Return _Rec

        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "レコード検索 ============================================================"

    '=========================================================================================
    ' 機能      : レコードを検索する
    ' 返り値    : なし
    ' 機能説明  : 
    ' 備考      : 
    '=========================================================================================
    Public Function FindList(ByVal prmGaki As Integer) As List(Of TC_KANTEN)
        ' Filters on Gaki only. SubjectCd, TangenCd and the kanten codes are all left as
        ' wildcards, so matching rows from every subject group are returned.
        Try
            Return FindList(prmGaki, -1, String.Empty, -1)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Filters on Gaki and SubjectCd. TangenCd and the kanten codes are left as wildcards.
    ''' </summary>
    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of TC_KANTEN)
        Try
            Return FindList(prmGaki, prmSubjectCd, String.Empty, -1)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds a TangenCd filter to the Gaki and SubjectCd filters. Passing an empty TangenCd makes it
    ''' match any unit.
    ''' </summary>
    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As List(Of TC_KANTEN)
        Try
            Return FindList(prmGaki, prmSubjectCd, prmTangenCd, -1)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Main search that the shorter overloads delegate to. It returns a new list holding the cached
    ''' row objects from every group that passes KeyFind, in KEY order and then in list order within
    ''' each group.
    ''' </summary>
    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmKantenCd As Integer) As List(Of TC_KANTEN)
        Dim _List As List(Of TC_KANTEN)
        Try
            _List = New List(Of TC_KANTEN)
            _FindStructure.TeacherId = String.Empty
            _FindStructure.Nen = -1
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd
            _FindStructure.Nyujun = -1
            ' A -1 kanten code applies no kanten filter. Any other value is split by GetPKanten
            ' and GetCKanten into the two codes compared by Find.
            If prmKantenCd = -1 Then
                _FindStructure.PKantenCd = -1
                _FindStructure.CKantenCd = -1
            Else
                _FindStructure.PKantenCd = clsUtil.GetPKanten(prmKantenCd)
                _FindStructure.CKantenCd = clsUtil.GetCKanten(prmKantenCd)
                ' A part that comes out as 0 becomes the -1 wildcard. For example, if GetCKanten
                ' returns 0, only the PKantenCd part restricts the rows.
                If _FindStructure.PKantenCd = 0 Then _FindStructure.PKantenCd = -1
                If _FindStructure.CKantenCd = 0 Then _FindStructure.CKantenCd = -1
            End If
            ' TeacherId is empty and Nen is -1 here, so KeyFind selects groups by SubjectCd alone.
            ' Rows from several teachers or Nen values can therefore be mixed in the result.
            Dim prmFindCol As List(Of TC_KANTEN_KEY) = KEY.FindAll(AddressOf KeyFind)
            For Each prmDAT As TC_KANTEN_KEY In prmFindCol
                For Each dr As TC_KANTEN In prmDAT.L_TC_KANTEN.FindAll(AddressOf Find)
                    _List.Add(dr)
                Next
            Next
            Return _List
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Compares prmKantenCd directly with PKantenCd, without splitting it, and leaves CKantenCd as
    ''' a wildcard. Passing -1 applies no kanten filter at all.
    ''' </summary>
    Public Function FindListP(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmKantenCd As Integer) As List(Of TC_KANTEN)
        Dim _List As List(Of TC_KANTEN)
        Try
            _List = New List(Of TC_KANTEN)
            _FindStructure.TeacherId = String.Empty
            _FindStructure.Nen = -1
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd
            _FindStructure.Nyujun = -1
            _FindStructure.PKantenCd = prmKantenCd
            _FindStructure.CKantenCd = -1
            Dim prmFindCol As List(Of TC_KANTEN_KEY) = KEY.FindAll(AddressOf KeyFind)
            For Each prmDAT As TC_KANTEN_KEY In prmFindCol
                For Each dr As TC_KANTEN In prmDAT.L_TC_KANTEN.FindAll(AddressOf Find)
                    _List.Add(dr)
                Next
            Next
            Return _List
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Mirror of FindListP for CKantenCd: prmKantenCd is compared unchanged with CKantenCd, and
    ''' PKantenCd is left as a wildcard.
    ''' </summary>
    Public Function FindListC(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmKantenCd As Integer) As List(Of TC_KANTEN)
        Dim _List As List(Of TC_KANTEN)
        Try
            _List = New List(Of TC_KANTEN)
            _FindStructure.TeacherId = String.Empty
            _FindStructure.Nen = -1
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd
            _FindStructure.Nyujun = -1
            _FindStructure.PKantenCd = -1
            _FindStructure.CKantenCd = prmKantenCd
            Dim prmFindCol As List(Of TC_KANTEN_KEY) = KEY.FindAll(AddressOf KeyFind)
            For Each prmDAT As TC_KANTEN_KEY In prmFindCol
                For Each dr As TC_KANTEN In prmDAT.L_TC_KANTEN.FindAll(AddressOf Find)
                    _List.Add(dr)
                Next
            Next
            Return _List
        Catch ex As Exception
            Throw
        End Try
    End Function

    '=========================================================================================
    ' 機能      : レコードを検索する
    ' 返り値    : なし
    ' 機能説明  : 
    ' 備考      : 
    '=========================================================================================
    Public Function FindList(ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As List(Of TC_KANTEN)
        ' Like the main FindList, but it also narrows the groups by teacher and Nen. It applies no
        ' kanten filter and returns every Nyujun.
        Dim _List As List(Of TC_KANTEN)
        Try
            _List = New List(Of TC_KANTEN)
            _FindStructure.TeacherId = prmTeacherId
            _FindStructure.Nen = prmNen
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd
            _FindStructure.Nyujun = -1
            _FindStructure.PKantenCd = -1
            _FindStructure.CKantenCd = -1
            Dim prmFindCol As List(Of TC_KANTEN_KEY) = KEY.FindAll(AddressOf KeyFind)
            For Each prmDAT As TC_KANTEN_KEY In prmFindCol
                For Each dr As TC_KANTEN In prmDAT.L_TC_KANTEN.FindAll(AddressOf Find)
                    _List.Add(dr)
                Next
            Next
            Return _List
        Catch ex As Exception
            Throw
        End Try
    End Function

    '=========================================================================================
    ' 機能      : レコードを検索する
    ' 返り値    : なし
    ' 機能説明  : 
    ' 備考      : 
    '=========================================================================================
    Public Function FindData(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmNyujun As Integer) As TC_KANTEN
        ' Returns the first matching row in the first matching group. If nothing matches it
        ' returns a new blank TC_KANTEN rather than Nothing, so callers cannot test for Nothing to
        ' detect a miss.
        Dim _DAT As TC_KANTEN
        Try
            _DAT = New TC_KANTEN
            _FindStructure.TeacherId = String.Empty
            _FindStructure.Nen = -1
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd
            _FindStructure.Nyujun = prmNyujun
            _FindStructure.PKantenCd = -1
            _FindStructure.CKantenCd = -1
            Dim prmFindCol As List(Of TC_KANTEN_KEY) = KEY.FindAll(AddressOf KeyFind)
            ' Only prmFindCol(0) is searched. When several teachers or Nen values share the
            ' SubjectCd, rows in the later groups are never consulted.
            If prmFindCol.Count > 0 Then
                Dim _FindCol As List(Of TC_KANTEN) = prmFindCol(0).L_TC_KANTEN.FindAll(AddressOf Find)
                If _FindCol.Count > 0 Then
                    _DAT = _FindCol(0)
                End If
            End If
            Return _DAT
        Catch ex As Exception
            Throw
        End Try
    End Function

    '=========================================================================================
    ' 機能      : レコードを検索する
    ' 返り値    : なし
    ' 機能説明  : 
    ' 備考      : 
    '=========================================================================================
    Public Function FindData(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmPKantenCd As Integer, ByVal prmCKantenCd As Integer) As TC_KANTEN
        ' Looks up one row by both kanten codes instead of Nyujun. A -1 in either code lets that
        ' code match anything, and a miss again returns a blank new object.
        Dim _DAT As TC_KANTEN
        Try
            _DAT = New TC_KANTEN
            _FindStructure.TeacherId = String.Empty
            _FindStructure.Nen = -1
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd
            _FindStructure.Nyujun = -1
            _FindStructure.PKantenCd = prmPKantenCd
            _FindStructure.CKantenCd = prmCKantenCd
            Dim prmFindCol As List(Of TC_KANTEN_KEY) = KEY.FindAll(AddressOf KeyFind)
            If prmFindCol.Count > 0 Then
                Dim _FindCol As List(Of TC_KANTEN) = prmFindCol(0).L_TC_KANTEN.FindAll(AddressOf Find)
                If _FindCol.Count > 0 Then
                    _DAT = _FindCol(0)
                End If
            End If
            Return _DAT
        Catch ex As Exception
            Throw
        End Try
    End Function

    '=========================================================================================
    ' 機能      : レコードを検索する
    ' 返り値    : なし
    ' 機能説明  : 
    ' 備考      : 
    '=========================================================================================
    Public Function FindData(ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmNyujun As Integer) As TC_KANTEN
        ' Same lookup as the Nyujun overload of FindData, but the group is narrowed by teacher and
        ' Nen first, so it can reach rows outside the first group for the subject.
        Dim _DAT As TC_KANTEN
        Try
            _DAT = New TC_KANTEN
            _FindStructure.TeacherId = prmTeacherId
            _FindStructure.Nen = prmNen
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd
            _FindStructure.Nyujun = prmNyujun
            _FindStructure.PKantenCd = -1
            _FindStructure.CKantenCd = -1
            Dim prmFindCol As List(Of TC_KANTEN_KEY) = KEY.FindAll(AddressOf KeyFind)
            If prmFindCol.Count > 0 Then
                Dim _FindCol As List(Of TC_KANTEN) = prmFindCol(0).L_TC_KANTEN.FindAll(AddressOf Find)
                If _FindCol.Count > 0 Then
                    _DAT = _FindCol(0)
                End If
            End If
            Return _DAT
        Catch ex As Exception
            Throw
        End Try
    End Function

    '=========================================================================================
    ' 機能      : レコードを検索する
    ' 返り値    : なし
    ' 機能説明  : 
    ' 備考      : 
    '=========================================================================================
    Private Function KeyFind(ByVal x As TC_KANTEN_KEY) As Boolean
        ' Rejects a group as soon as one criterion that is set differs from it. For example, with
        ' TeacherId "", Nen -1 and SubjectCd 4, every group whose SubjectCd is 4 passes.
        Try
            If (x.TeacherId <> _FindStructure.TeacherId AndAlso String.IsNullOrEmpty(_FindStructure.TeacherId) = False) OrElse _
                (x.Nen <> _FindStructure.Nen AndAlso _FindStructure.Nen <> -1) OrElse _
                (x.SubjectCd <> _FindStructure.SubjectCd AndAlso _FindStructure.SubjectCd <> -1) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A row passes only when all five checks hold. Besides -1 and the empty string, a Gaki of 9
    ''' and a TangenCd of "9999999999" also match any row. For example, Gaki 9, TangenCd "", Nyujun
    ''' -1, PKantenCd 2 and CKantenCd -1 select every row with PKantenCd 2.
    ''' </summary>
    Private Function Find(ByVal x As TC_KANTEN) As Boolean
        Try
            If (x.Gaki = _FindStructure.Gaki OrElse _FindStructure.Gaki = -1 OrElse _FindStructure.Gaki = 9) _
                AndAlso (x.TangenCd = _FindStructure.TangenCd OrElse String.IsNullOrEmpty(_FindStructure.TangenCd) _
                OrElse _FindStructure.TangenCd = "9999999999") _
                AndAlso (x.Nyujun = _FindStructure.Nyujun OrElse _FindStructure.Nyujun = -1) _
                AndAlso (x.PKantenCd = _FindStructure.PKantenCd OrElse _FindStructure.PKantenCd = -1) _
                AndAlso (x.CKantenCd = _FindStructure.CKantenCd OrElse _FindStructure.CKantenCd = -1) Then
            Else
                ' The Then branch is empty, so every match falls through to Return True below and
                ' any failed check ends up here.
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "点検対象単元を抽出する"
    '============================================================================================
    '処　理：科目、点検対象の校時、漢字に該当する点検対象単元リスト
    '戻り値：なし
    '備　考：
    '============================================================================================
    Public Function PickupTangen(ByVal prmTCN As ComTeacher.TCN, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer) As List(Of TC_KANTEN)
        ' Joins the search results with L_TC_SAIYO.LIST on Gaki and SubjectCd, so rows with no
        ' matching entry are dropped and a row that matches two entries appears twice. Rows of
        ' TangenKbn 1 are kept only when PHanFlg is 1, rows of TangenKbn 2 only when VHanFlg is 1,
        ' and other kinds always. Any row with a nonzero HoryuFlg is dropped. The elements are the
        ' same objects that KEY holds.
        Dim L_TC_KANTEN As List(Of TC_KANTEN)
        Try
            '指定科目、指定校時リストの抽出
            L_TC_KANTEN = (From row In FindList(prmGaki, prmSubjectCd, String.Empty, prmKantenCd) _
                                    Join saiyo In prmTCN.L_TC_SAIYO.LIST _
                                    On row.Gaki Equals saiyo.Gaki And row.SubjectCd Equals saiyo.SubjectCd _
                                    Where (row.TangenKbn <> 1 And row.TangenKbn <> 2) _
                                    Or (row.TangenKbn = 1 And saiyo.PHanFlg = 1) _
                                    Or (row.TangenKbn = 2 And saiyo.VHanFlg = 1) _
                                    Where row.HoryuFlg = 0 _
                                    Order By row.Sort Ascending Select row).ToList


            Return L_TC_KANTEN
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Rows whose TangenKbn is not the 単元 value pass through unchanged. Rows of that kind collapse
    ''' to one entry per TangenCd, placed where the row with the lowest Nyujun sits in the Sort
    ''' order, and that entry carries the totals of the unit's other rows.
    ''' </summary>
    Public Function PickupTangenSummary(ByVal prmTCN As ComTeacher.TCN, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer) As List(Of TC_KANTEN)
        Dim L_TC_KANTEN As List(Of TC_KANTEN)
        Dim L_TC_KANTEN2 As New List(Of TC_KANTEN)
        Try
            '指定科目、指定校時リストの抽出
            L_TC_KANTEN = PickupTangen(prmTCN, prmGaki, prmSubjectCd, prmKantenCd)
            For Each A In L_TC_KANTEN
                If A.TangenKbn <> CInt(clsCst.単元区分.単元.ToID) Then
                    L_TC_KANTEN2.Add(A)
                Else
                    '同一単元の項目数
                    Dim Count As Integer = (From row In L_TC_KANTEN
                                            Where row.TangenCd = A.TangenCd
                                            Where row.Nyujun < A.Nyujun
                                            ).Count
                    ' A Count of 0 means no row of the same TangenCd has a smaller Nyujun than A.
                    ' Every later row of the unit is therefore skipped here and only contributes
                    ' to this row's totals.
                    If Count = 0 Then
                        ' Rows that share A's Nyujun are left out of this list. Each of those rows
                        ' also gets a Count of 0 and is emitted separately.
                        Dim L_TC_KANTEN3 As List(Of TC_KANTEN) = (From row In L_TC_KANTEN
                                                                  Where row.TangenCd = A.TangenCd
                                                                  Where row.Nyujun <> A.Nyujun
                                                                  ).ToList
                        Dim R As TC_KANTEN = A
                        ' A unit made of a single row is added as it is, because R still refers to
                        ' A.
                        If L_TC_KANTEN3.Count > 0 Then
                            '集約が必要となる
                            '最初の項目を設定する
                            Dim v_TC_TANGEN As TC_TANGEN = prmTCN.L_TC_TANGEN.FindData(A.Gaki, A.SubjectCd, A.TangenCd)
                            Dim v_TC_SAIYO As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(A.Gaki, A.SubjectCd)
                            Dim v_TC_SAIYOKANTEN As TC_SAIYOKANTEN = prmTCN.L_TC_SAIYOKANTEN.FindData(A.Gaki, A.SubjectCd, 1, A.KantenCd)
                            Dim Haiten As Integer = 0
                            ' The totals start from A's own values. A value for which the
                            ' empty-check helper returns an empty string is left out of the sum.
                            If clsUtil.gfncEmptyCnvInt(A.Haiten) <> String.Empty Then Haiten = A.Haiten
                            Dim HaitenEx As Decimal = 0
                            If clsUtil.gfncEmptyCnvDec(A.HaitenEx) <> String.Empty Then HaitenEx = A.HaitenEx
                            Dim HyokaAEx As Decimal = 0
                            Dim HyokaBEx As Decimal = 0
                            For Each B In L_TC_KANTEN3
                                If clsUtil.gfncEmptyCnvInt(B.Haiten) <> String.Empty Then Haiten += B.Haiten
                                If clsUtil.gfncEmptyCnvDec(B.HaitenEx) <> String.Empty Then HaitenEx += B.HaitenEx
                            Next
                            ' Both values are derived from the integer Haiten total, and the
                            ' Double result is converted to Integer with round-half-to-even. For
                            ' example, a Haiten of 30 with RitsuA 40 and RitsuB 60 gives 12 and
                            ' 18, and with OmomiRitsu 150 the Ex values become 18 and 27.
                            Dim v_Haiten As Integer = Haiten * v_TC_SAIYOKANTEN.RitsuA / 100
                            Dim v_HaitenEx As Integer = Haiten * v_TC_SAIYOKANTEN.RitsuB / 100
                            HyokaAEx = CDec(v_Haiten) * v_TC_TANGEN.OmomiRitsu / 100
                            HyokaBEx = CDec(v_HaitenEx) * v_TC_TANGEN.OmomiRitsu / 100
                            ' When IchiritsuFlg is 1, the Ex values are recomputed from the summed
                            ' HaitenEx instead. For example, a HaitenEx of 22.5 with RitsuA 40
                            ' gives a HyokaAEx of 9.
                            If v_TC_SAIYO.IchiritsuFlg = 1 Then
                                HyokaAEx = HaitenEx * v_TC_SAIYOKANTEN.RitsuA / 100
                                HyokaBEx = HaitenEx * v_TC_SAIYOKANTEN.RitsuB / 100
                            End If
                            ' The totals are written to a copy, so the record held in KEY keeps
                            ' its own Haiten and later calls start from the stored values.
                            R = A.Clone()
                            R.Haiten = Haiten
                            R.HyokaA = v_Haiten
                            R.HyokaB = v_HaitenEx
                            R.HaitenEx = HaitenEx
                            R.HyokaAEx = HyokaAEx
                            R.HyokaBEx = HyokaBEx
                        End If
                        ' Exactly one entry is emitted per unit, at the position of the row with
                        ' the lowest Nyujun.
                        L_TC_KANTEN2.Add(R)
                    End If
                End If
            Next
            Return L_TC_KANTEN2
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region "更新 ============================================================"

    ''' <summary>
    ''' Adds prmDAT, or overwrites the matching cached row. Gaki is set to -1, so a row matches
    ''' on its TeacherId, Nen, SubjectCd, TangenCd and Nyujun, and only the first matching group
    ''' is searched.
    ''' Added rows get AddFlg 1 for updateM_KANTEN.
    ''' </summary>
    Public Sub SetData(ByVal prmDAT As TC_KANTEN)
        '========================================
        ' KEYが存在するか確認
        '========================================
        _FindStructure.TeacherId = prmDAT.TeacherId
        ' The group is found through prmDAT's own TeacherId, Nen and SubjectCd. An empty TeacherId
        ' or a Nen of -1 still act as wildcards in KeyFind, so such a row can land in an unrelated
        ' group.
        _FindStructure.Nen = prmDAT.Nen
        _FindStructure.PKantenCd = -1
        _FindStructure.CKantenCd = -1
        _FindStructure.Gaki = -1
        _FindStructure.SubjectCd = prmDAT.SubjectCd
        _FindStructure.TangenCd = prmDAT.TangenCd
        _FindStructure.Nyujun = prmDAT.Nyujun
        Dim prmFindCol As List(Of TC_KANTEN_KEY) = KEY.FindAll(AddressOf KeyFind)
        ' With no group for the combination yet, a new group is created whose list starts with
        ' prmDAT.
        If prmFindCol.Count = 0 Then
            '========================================
            ' 存在しない場合は新規追加
            '========================================
            Dim L_TC_KANTEN As New List(Of TC_KANTEN)
            prmDAT.AddFlg = 1
            L_TC_KANTEN.Add(prmDAT)
            Dim TC_KANTEN_KEY As New TC_KANTEN_KEY
            TC_KANTEN_KEY.TeacherId = prmDAT.TeacherId
            TC_KANTEN_KEY.Nen = prmDAT.Nen
            TC_KANTEN_KEY.SubjectCd = prmDAT.SubjectCd
            TC_KANTEN_KEY.L_TC_KANTEN = L_TC_KANTEN
            KEY.Add(TC_KANTEN_KEY)
        Else
            ' Only the first matching group is searched. Find compares TangenCd and Nyujun and
            ' ignores Gaki and both kanten codes.
            Dim prmFindDetailCol As List(Of TC_KANTEN) = prmFindCol(0).L_TC_KANTEN.FindAll(AddressOf Find)
            If prmFindDetailCol.Count = 0 Then
                '========================================
                ' 存在しない場合は新規追加
                '========================================
                prmDAT.AddFlg = 1
                prmFindCol(0).L_TC_KANTEN.Add(prmDAT)
            Else
                '========================================
                ' 存在する場合は置換え
                '========================================
                prmFindDetailCol(0).CopyProperty(prmDAT)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Walks the KEY of the list held by prmTCN, which need not be this instance's KEY. It
    ''' recomputes HaitenEx, HyokaAEx and HyokaBEx for every row, using the unit's OmomiRitsu and
    ''' the subject's IchiritsuFlg and Ritsu values.
    ''' </summary>
    Public Sub SetHyokaInfo(ByVal prmTCN As ComTeacher.TCN)
        For Each A In prmTCN.L_TC_KANTEN.KEY
            For Each B In A.L_TC_KANTEN
                Dim v_TC_TANGEN As TC_TANGEN = prmTCN.L_TC_TANGEN.FindData(B.Gaki, B.SubjectCd, B.TangenCd)
                Dim v_TC_SAIYO As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(B.Gaki, B.SubjectCd)
                Dim v_TC_SAIYOKANTEN As TC_SAIYOKANTEN = prmTCN.L_TC_SAIYOKANTEN.FindData(B.Gaki, B.SubjectCd, 1, B.KantenCd)
                ' The result is rounded down to a whole number. For example, a Haiten of 7 with
                ' OmomiRitsu 150 gives 10.5, which becomes 10.
                B.HaitenEx = clsUtil.ToRoundDown((B.Haiten * v_TC_TANGEN.OmomiRitsu / 100), 0)
                B.HyokaAEx = CDec(B.HyokaA) * v_TC_TANGEN.OmomiRitsu / 100
                B.HyokaBEx = CDec(B.HyokaB) * v_TC_TANGEN.OmomiRitsu / 100
                ' When IchiritsuFlg is 1, the weighted values are replaced by shares of HaitenEx.
                ' For example, a HaitenEx of 10 with RitsuA 60 gives a HyokaAEx of 6.
                If v_TC_SAIYO.IchiritsuFlg = 1 Then
                    B.HyokaAEx = B.HaitenEx * v_TC_SAIYOKANTEN.RitsuA / 100
                    B.HyokaBEx = B.HaitenEx * v_TC_SAIYOKANTEN.RitsuB / 100
                End If
            Next
        Next
    End Sub

    '=========================================================================================
    ' 機能      : データベースへの更新を行う
    ' 返り値    : なし
    ' 機能説明  : 
    ' 備考      : 
    '=========================================================================================
    Public Sub updateM_KANTEN()
        ' Walks each group from the end so that RemoveAt only shifts entries that have already
        ' been processed. Going forward would skip the row that follows each removed one.
        Try
            For Each prmDAT As TC_KANTEN_KEY In KEY
                For i As Integer = prmDAT.L_TC_KANTEN.Count - 1 To 0 Step -1
                    ' Each row writes itself through _DB before its DelFlg is checked, so deleted
                    ' rows pass through their own update before they leave the cache.
                    prmDAT.L_TC_KANTEN(i).updateM_KANTEN(_DB)
                    If prmDAT.L_TC_KANTEN(i).DelFlg = 1 Then
                        prmDAT.L_TC_KANTEN.RemoveAt(i)
                    End If
                Next
                ' Each group is re-sorted after its removals using TC_KANTEN's comparison
                ' operator.
                Sort(prmDAT)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Exchange sort over one group's list: position j ends up holding the smallest remaining row
    ''' according to TC_KANTEN's &gt; operator. It costs O(n²) comparisons. The parameter name hides
    ''' the KEY property inside this method.
    ''' </summary>
    Private Sub Sort(ByVal KEY As TC_KANTEN_KEY)
        For j As Integer = 0 To KEY.L_TC_KANTEN.Count - 1
            For i As Integer = j + 1 To KEY.L_TC_KANTEN.Count - 1
                Dim A As TC_KANTEN = KEY.L_TC_KANTEN(j)
                Dim B As TC_KANTEN = KEY.L_TC_KANTEN(i)
                If A > B Then
                    KEY.L_TC_KANTEN(j) = B
                    KEY.L_TC_KANTEN(i) = A
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Keeps only the first row for each KantenCd, in FindList order, and then sorts the result by
    ''' KantenCd. For example, the codes [5, 3, 5, 3] become [5, 3] and then [3, 5].
    ''' </summary>
    Public Function PickupKanten(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As List(Of TC_KANTEN)
        Dim L_TC_KANTEN As List(Of TC_KANTEN) = FindList(prmGaki, prmSubjectCd, prmTangenCd)
        For i As Integer = 0 To L_TC_KANTEN.Count - 2
            ' The inner loop runs backward so that RemoveAt does not shift rows that are still to
            ' be compared. Once the list shrinks below i + 2 rows, the inner loop no longer runs.
            For j As Integer = L_TC_KANTEN.Count - 1 To i + 1 Step -1
                If L_TC_KANTEN(i).KantenCd = L_TC_KANTEN(j).KantenCd Then L_TC_KANTEN.RemoveAt(j)
            Next
        Next
        Sort(L_TC_KANTEN)
        Return L_TC_KANTEN
    End Function

    ''' <summary>
    ''' 主にレポートの集計単位に対して必要なデータの抽出をを行う
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <param name="prmTangenCd"></param>
    ''' <param name="prmType">集計単位</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PickupKanten(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmType As clsCst.Enum集計単位) As List(Of TC_KANTEN)
        ' Merges the rows of one unit by the code chosen through prmType, summing Haiten and
        ' HaitenEx per code. The SortedDictionary returns the merged entries in ascending code
        ' order.
        Dim L_TC_KANTEN As List(Of TC_KANTEN) = FindList(prmGaki, prmSubjectCd, prmTangenCd)
        Dim List As New SortedDictionary(Of Integer, TC_KANTEN)
        For Each TC_KANTEN As TC_KANTEN In L_TC_KANTEN
            Dim KantenCd As Integer = 0
            ' A prmType that matches no case leaves KantenCd at 0, so every row is merged into a
            ' single entry under key 0.
            Select Case prmType
                Case clsCst.Enum集計単位.大分類
                    If TC_KANTEN.KantenCd = clsCst.C_知技漢字 OrElse TC_KANTEN.KantenCd = clsCst.C_知技言葉 Then Continue For
                    KantenCd = TC_KANTEN.PKantenCd
                Case clsCst.Enum集計単位.中分類
                    KantenCd = TC_KANTEN.CKantenCd
                Case clsCst.Enum集計単位.項目
                    KantenCd = TC_KANTEN.KantenCd
                Case clsCst.Enum集計単位.中分類通常
                    If TC_KANTEN.CKantenCd = 14 OrElse TC_KANTEN.CKantenCd = 15 Then Continue For
                    KantenCd = TC_KANTEN.CKantenCd
                Case clsCst.Enum集計単位.中分類漢字描写あり
                    If TC_KANTEN.CKantenCd = 11 Then Continue For
                    KantenCd = TC_KANTEN.CKantenCd
            End Select
            ' For example, under 中分類, two rows with CKantenCd 3 and Haiten 10 and 5 become one
            ' entry with key 3, Haiten 15 and PKantenCd 0.
            If List.ContainsKey(KantenCd) = True Then
                List(KantenCd).Haiten += TC_KANTEN.Haiten
                List(KantenCd).HaitenEx += TC_KANTEN.HaitenEx
            Else
                ' A new object receives the sums, so the Integer Haiten values of the cached rows
                ' are never increased.
                Dim prmTC_KANTEN As New TC_KANTEN
                prmTC_KANTEN.CopyProperty(TC_KANTEN)
                prmTC_KANTEN.HaitenEx = TC_KANTEN.HaitenEx
                ' Only 大分類 and 中分類 rewrite the codes here. Entries built under 中分類通常 and 中分類漢字描写あり
                ' keep the codes copied from their first row.
                Select Case prmType
                    Case clsCst.Enum集計単位.大分類
                        prmTC_KANTEN.PKantenCd = KantenCd
                        prmTC_KANTEN.CKantenCd = 0
                    Case clsCst.Enum集計単位.中分類
                        prmTC_KANTEN.PKantenCd = 0
                        prmTC_KANTEN.CKantenCd = KantenCd
                End Select
                List.Add(KantenCd, prmTC_KANTEN)
            End If
        Next
        ' The list comes fresh from FindList, so clearing it and refilling it in key order does
        ' not touch KEY.
        L_TC_KANTEN.Clear()
        For Each Key As Integer In List.Keys
            L_TC_KANTEN.Add(List.Item(Key))
        Next
        Return L_TC_KANTEN
    End Function

    ''' <summary>
    ''' 1つの単元のリストから観点別の単元リストを抽出する
    ''' </summary>
    ''' <param name="prmL_TC_TANGEN"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PickupKanten(ByVal prmL_TC_TANGEN As List(Of TC_TANGEN)) As List(Of TC_KANTEN)
        ' Merges the rows of all the given units by KantenCd. Haiten is summed as it is, while
        ' HaitenEx is rounded down row by row before it is added, and the result is sorted by
        ' KantenCd.
        Dim L_TC_KANTEN As New List(Of TC_KANTEN)
        For Each TC_TANGEN As TC_TANGEN In prmL_TC_TANGEN
            Dim L_List As List(Of TC_KANTEN) = FindList(TC_TANGEN.Gaki, TC_TANGEN.SubjectCd, TC_TANGEN.TangenCd)
            For Each TC_KANTEN As TC_KANTEN In L_List
                Dim flg As Boolean = False
                For i As Integer = 0 To L_TC_KANTEN.Count - 1
                    If TC_KANTEN.KantenCd = L_TC_KANTEN(i).KantenCd Then
                        L_TC_KANTEN(i).Haiten += TC_KANTEN.Haiten
                        ' For example, HaitenEx values of 3.7 and 2.6 add up to 3 + 2 = 5, not 6.
                        L_TC_KANTEN(i).HaitenEx += CDec(clsUtil.ToRoundDown(TC_KANTEN.HaitenEx, 0))
                        flg = True
                        Exit For
                    End If
                Next
                If flg = False Then
                    ' The entry takes TangenCd, Gaki and SubjectCd from the first unit in which
                    ' its KantenCd appears. Its other fields keep their defaults.
                    Dim prmTC_KANTEN As New TC_KANTEN
                    prmTC_KANTEN.TangenCd = TC_TANGEN.TangenCd
                    prmTC_KANTEN.Gaki = TC_TANGEN.Gaki
                    prmTC_KANTEN.SubjectCd = TC_TANGEN.SubjectCd
                    prmTC_KANTEN.KantenCd = TC_KANTEN.KantenCd
                    prmTC_KANTEN.Haiten = TC_KANTEN.Haiten
                    prmTC_KANTEN.HaitenEx = clsUtil.ToRoundDown(TC_KANTEN.HaitenEx, 0)
                    L_TC_KANTEN.Add(prmTC_KANTEN)
                End If
            Next
        Next
        Sort(L_TC_KANTEN)
        Return L_TC_KANTEN
    End Function

    ''' <summary>
    ''' 1つの単元のリストから観点別の単元リストを抽出する
    ''' </summary>
    ''' <param name="prmTC_TANGEN"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PickupKanten(ByVal prmTC_TANGEN As TC_TANGEN, ByVal prmType As clsCst.Enum集計単位) As List(Of TC_KANTEN)
        ' Wraps a single unit in a list so that it can reuse the multi-unit aggregation below.
        Dim L_TC_TANGEN As New List(Of TC_TANGEN)
        L_TC_TANGEN.Add(prmTC_TANGEN)
        Return PickupKanten(L_TC_TANGEN, prmType)
    End Function

    ''' <summary>
    ''' 渡された単元を観点別に再編し返す
    ''' </summary>
    ''' <param name="prmL_TC_TANGEN">再編単元</param>
    ''' <param name="prmType">集計単位</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PickupKanten(ByVal prmL_TC_TANGEN As List(Of TC_TANGEN), ByVal prmType As clsCst.Enum集計単位) As List(Of TC_KANTEN)
        ' Multi-unit form of the prmType aggregation. Rows from every unit go into one
        ' SortedDictionary, so matching codes from different units merge into one entry.
        Dim L_TC_KANTEN As New List(Of TC_KANTEN)
        Dim List As New SortedDictionary(Of Integer, TC_KANTEN)
        For Each TC_TANGEN As TC_TANGEN In prmL_TC_TANGEN
            Dim L_List As List(Of TC_KANTEN) = FindList(TC_TANGEN.Gaki, TC_TANGEN.SubjectCd, TC_TANGEN.TangenCd)
            For Each TC_KANTEN As TC_KANTEN In L_List
                Dim KantenCd As Integer = 0
                Select Case prmType
                    Case clsCst.Enum集計単位.大分類
                        If TC_KANTEN.KantenCd = clsCst.C_知技漢字 OrElse TC_KANTEN.KantenCd = clsCst.C_知技言葉 Then Continue For
                        KantenCd = TC_KANTEN.PKantenCd
                    Case clsCst.Enum集計単位.中分類
                        KantenCd = TC_KANTEN.CKantenCd
                    Case clsCst.Enum集計単位.項目
                        KantenCd = TC_KANTEN.KantenCd
                    Case clsCst.Enum集計単位.中分類通常
                        ' In this overload, 中分類通常 skips rows by comparing KantenCd with the two
                        ' constants, and 中分類漢字描写あり skips rows whose KantenCd is C_知技知技.
                        If TC_KANTEN.KantenCd = clsCst.C_知技漢字 OrElse TC_KANTEN.KantenCd = clsCst.C_知技言葉 Then Continue For
                        KantenCd = TC_KANTEN.CKantenCd
                    Case clsCst.Enum集計単位.中分類漢字描写あり
                        If TC_KANTEN.KantenCd = clsCst.C_知技知技 Then Continue For
                        KantenCd = TC_KANTEN.CKantenCd
                End Select
                If List.ContainsKey(KantenCd) = True Then
                    List(KantenCd).Haiten += TC_KANTEN.Haiten
                    List(KantenCd).HaitenEx += TC_KANTEN.HaitenEx
                Else
                    Dim prmTC_KANTEN As New TC_KANTEN
                    prmTC_KANTEN.CopyProperty(TC_KANTEN)
                    prmTC_KANTEN.HaitenEx = TC_KANTEN.HaitenEx
                    Select Case prmType
                        Case clsCst.Enum集計単位.大分類
                            prmTC_KANTEN.PKantenCd = KantenCd
                            prmTC_KANTEN.CKantenCd = 0
                        ' All three middle-level types reset PKantenCd to 0 and store the grouping
                        ' key in CKantenCd.
                        Case clsCst.Enum集計単位.中分類 _
                        , clsCst.Enum集計単位.中分類通常 _
                        , clsCst.Enum集計単位.中分類漢字描写あり
                            prmTC_KANTEN.PKantenCd = 0
                            prmTC_KANTEN.CKantenCd = KantenCd
                    End Select
                    List.Add(KantenCd, prmTC_KANTEN)
                End If
            Next
        Next
        ' The keys come out of the SortedDictionary in ascending order, which sets the order of
        ' the returned list.
        For Each Key As Integer In List.Keys
            L_TC_KANTEN.Add(List.Item(Key))
        Next
        Return L_TC_KANTEN
    End Function

    ''' <summary>
    ''' When the unit's TangenKbn is not the 分類 value and prmKanitai is True, a blank row with
    ''' PKantenCd 13 and CKantenCd 0 is inserted first. Where it ends up after Sort depends on the
    ''' KantenCd it carries.
    ''' </summary>
    Public Function PickupKanten(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTC_TANGEN As TC_TANGEN, ByVal prmKanitai As Boolean) As List(Of TC_KANTEN)
        Dim L_TC_KANTEN As List(Of TC_KANTEN) = FindList(prmGaki, prmSubjectCd, prmTC_TANGEN.TangenCd)
        If prmTC_TANGEN.TangenKbn <> CInt(clsCst.単元区分.分類.ToID) AndAlso prmKanitai = True Then
            Dim prmTC_KANTEN As New TC_KANTEN()
            prmTC_KANTEN.PKantenCd = 13
            prmTC_KANTEN.CKantenCd = 0
            L_TC_KANTEN.Insert(0, prmTC_KANTEN)
        End If
        Sort(L_TC_KANTEN)
        Return L_TC_KANTEN
    End Function

    ''' <summary>
    ''' Adds up the rounded-down HaitenEx of every row in the given units. For example, 2.9 and 4.2
    ''' give 2 + 4 = 6.
    ''' </summary>
    Public Function HaitenTotal(ByVal prmL_TC_TANGEN As List(Of TC_TANGEN)) As Integer
        Dim prmHaitenTotal As Integer = 0
        For Each prmTC_TANGEN As ComTeacher.TC_TANGEN In prmL_TC_TANGEN
            Dim L_TC_KANTEN As List(Of TC_KANTEN) = FindList(prmTC_TANGEN.Gaki, prmTC_TANGEN.SubjectCd, prmTC_TANGEN.TangenCd)
            For Each TC_KANTEN As TC_KANTEN In L_TC_KANTEN
                prmHaitenTotal += CInt(clsUtil.ToRoundDown(TC_KANTEN.HaitenEx, 0))
            Next
        Next
        Return prmHaitenTotal
    End Function

    ''' <summary>
    ''' Sums the Integer Haiten of one unit's rows. A prmKantenCd of 99 or -1 counts every row, and
    ''' any other value leaves the choice of rows to MatchKanten.
    ''' </summary>
    Public Function HaitenTotal(ByVal prmTC_TANGEN As ComTeacher.TC_TANGEN, ByVal prmKantenCd As Integer) As Integer
        Dim prmHaitenTotal As Integer = 0
        Dim L_TC_KANTEN As List(Of TC_KANTEN) = FindList(prmTC_TANGEN.Gaki, prmTC_TANGEN.SubjectCd, prmTC_TANGEN.TangenCd)
        For Each TC_KANTEN As TC_KANTEN In L_TC_KANTEN
            ' The empty Then branch lets rows through without calling MatchKanten when 99 or -1 is
            ' given.
            If prmKantenCd = 99 OrElse prmKantenCd = -1 Then
            ElseIf clsUtil.MatchKanten(prmKantenCd, TC_KANTEN.KantenCd) = False Then
                Continue For
            End If
            prmHaitenTotal += TC_KANTEN.Haiten
        Next
        Return prmHaitenTotal
    End Function

    ''' <summary>
    ''' Sums one unit's points for the kanten chosen through MatchKanten. For the 国語 subject, rows
    ''' are excluded first according to the unit's Gengo.
    ''' </summary>
    Public Function HaitenTotalEx(ByVal prmTC_TANGEN As ComTeacher.TC_TANGEN, ByVal prmKantenCd As Integer) As Integer
        Dim prmHaitenTotal As Integer = 0
        Dim L_TC_KANTEN As List(Of TC_KANTEN) = FindList(prmTC_TANGEN.Gaki, prmTC_TANGEN.SubjectCd, prmTC_TANGEN.TangenCd)
        For Each TC_KANTEN As TC_KANTEN In L_TC_KANTEN
            ' When Gengo is 1, rows of C_知技知技 are skipped. Otherwise, rows of C_知技漢字 and C_知技言葉
            ' are skipped.
            If prmTC_TANGEN.SubjectCd.ToString = clsCst.教科コード.国語.ToID Then
                If prmTC_TANGEN.Gengo = 1 Then
                    If TC_KANTEN.KantenCd = clsCst.C_知技知技 Then
                        Continue For
                    End If
                Else
                    If TC_KANTEN.KantenCd = clsCst.C_知技漢字 OrElse TC_KANTEN.KantenCd = clsCst.C_知技言葉 Then
                        Continue For
                    End If
                End If
            End If
            If clsUtil.MatchKanten(prmKantenCd, TC_KANTEN.KantenCd) = True Then
                ' For a unit of the 分類 kind, the rounded-down HaitenEx is added. Otherwise Haiten
                ' is weighted by OmomiRitsu and then rounded down, so a Haiten of 15 with
                ' OmomiRitsu 50 adds 7.
                If prmTC_TANGEN.TangenKbn.ToString = clsCst.単元区分.分類.ToID Then
                    prmHaitenTotal += CInt(clsUtil.ToRoundDown(TC_KANTEN.HaitenEx, 0))
                Else
                    prmHaitenTotal += CInt(clsUtil.ToRoundDown(TC_KANTEN.Haiten * prmTC_TANGEN.OmomiRitsu / 100, 0))
                End If
            End If
        Next
        Return prmHaitenTotal
    End Function

    ''' <summary>
    ''' Defaults prmPrint to True, so units of the 分類 kind are included in the total.
    ''' </summary>
    Public Function HaitenTotalEx(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer) As Integer
        Return HaitenTotalEx(prmTCN, prmGaki, prmSubjectCd, prmKantenCd, True)
    End Function

    Public Function HaitenTotalEx(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer, ByVal prmPrint As Boolean) As Integer
        Dim prmHaitenTotal As Integer = 0
        ' The units come from prmTCN's own PickupTangen for the given Gaki and subject. Each
        ' unit's rows are then summed with the same rules as the single-unit HaitenTotalEx.
        Dim L_TC_TANGEN As List(Of TC_TANGEN) = prmTCN.L_TC_TANGEN.PickupTangen(prmTCN, prmGaki, prmSubjectCd)
        For Each prmTC_TANGEN As ComTeacher.TC_TANGEN In L_TC_TANGEN
            '点検非対象を除く
            If prmPrint = False AndAlso prmTC_TANGEN.TangenKbn.ToString = clsCst.単元区分.分類.ToID Then
                Continue For
            End If
            Dim L_TC_KANTEN As List(Of TC_KANTEN) = FindList(prmTC_TANGEN.Gaki, prmTC_TANGEN.SubjectCd, prmTC_TANGEN.TangenCd)
            For Each TC_KANTEN As TC_KANTEN In L_TC_KANTEN
                If prmTC_TANGEN.SubjectCd.ToString = clsCst.教科コード.国語.ToID Then
                    If prmTC_TANGEN.Gengo = 1 Then
                        If TC_KANTEN.KantenCd = clsCst.C_知技知技 Then
                            Continue For
                        End If
                    Else
                        If TC_KANTEN.KantenCd = clsCst.C_知技漢字 OrElse TC_KANTEN.KantenCd = clsCst.C_知技言葉 Then
                            Continue For
                        End If
                    End If
                End If
                If clsUtil.MatchKanten(prmKantenCd, TC_KANTEN.KantenCd) = False Then Continue For
                If prmTC_TANGEN.TangenKbn.ToString = clsCst.単元区分.分類.ToID Then
                    prmHaitenTotal += CInt(clsUtil.ToRoundDown(TC_KANTEN.HaitenEx, 0))
                Else
                    prmHaitenTotal += CInt(clsUtil.ToRoundDown(TC_KANTEN.Haiten * prmTC_TANGEN.OmomiRitsu / 100, 0))
                End If
            Next
        Next
        Return prmHaitenTotal
    End Function

    ''' <summary>
    ''' 新観点帳票
    ''' </summary>
    ''' <param name="prmTCN"></param>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <param name="prmKantenCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HaitenKantenTotal(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer) As Integer
        ' Calls HaitenTotal with prmPrint True, so units of the 分類 kind are counted too.
        Return HaitenTotal(prmTCN, prmGaki, prmSubjectCd, prmKantenCd, True)
    End Function

    ''' <summary>
    ''' 点検対象のものを配点
    ''' 配点画面に使用しているので漢字表記は通常と同じように扱う
    ''' </summary>
    ''' <param name="prmTCN"></param>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <param name="prmKantenCd"></param>
    ''' <param name="prmPrint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HaitenTotal(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmKantenCd As Integer, ByVal prmPrint As Boolean) As Integer
        ' Sums the unweighted Integer Haiten of matching rows across the units returned by
        ' PickupTangen. It applies no 国語 exclusion and no OmomiRitsu weighting.
        Dim prmHaitenTotal As Integer = 0
        Dim L_TC_TANGEN As List(Of TC_TANGEN) = prmTCN.L_TC_TANGEN.PickupTangen(prmTCN, prmGaki, prmSubjectCd)
        For Each prmTC_TANGEN As ComTeacher.TC_TANGEN In L_TC_TANGEN
            '点検非対象を除く
            If prmPrint = False AndAlso prmTC_TANGEN.TangenKbn.ToString = clsCst.単元区分.分類.ToID Then
                Continue For
            End If
            Dim L_TC_KANTEN As List(Of TC_KANTEN) = FindList(prmTC_TANGEN.Gaki, prmTC_TANGEN.SubjectCd, prmTC_TANGEN.TangenCd)
            For Each TC_KANTEN As TC_KANTEN In L_TC_KANTEN
                If clsUtil.MatchKanten(prmKantenCd, TC_KANTEN.KantenCd) = False Then Continue For
                prmHaitenTotal += TC_KANTEN.Haiten
            Next
        Next
        Return prmHaitenTotal
    End Function

    ''' <summary>
    ''' Exchange sort by KantenCd. Rows with the same KantenCd can change their relative order: the
    ''' codes [3a, 3b, 1] come out as [1, 3b, 3a].
    ''' </summary>
    Private Sub Sort(ByVal prmL_TC_KANTEN As List(Of TC_KANTEN))
        For j As Integer = 0 To prmL_TC_KANTEN.Count - 2
            For i As Integer = j + 1 To prmL_TC_KANTEN.Count - 1
                Dim A As TC_KANTEN = prmL_TC_KANTEN(j)
                Dim B As TC_KANTEN = prmL_TC_KANTEN(i)
                If A.KantenCd > B.KantenCd Then
                    prmL_TC_KANTEN(j) = B
                    prmL_TC_KANTEN(i) = A
                End If
            Next
        Next
    End Sub

    '削除フラグをセットする
    Public Sub SetDeleteFlag(ByVal blnGaki As Boolean(), ByVal prmSubjectCd As Integer)
        ' Marks rows of the subject across every Gaki, but only sets DelFlg. The rows are removed
        ' from the cache by updateM_KANTEN after each one has written itself.
        For Each row As TC_KANTEN In FindList(-1, prmSubjectCd)
            ' A Gaki of 0 is always marked, and OrElse stops before the array is read, so index -1
            ' is never used. Otherwise blnGaki(0) covers Gaki 1, so the array needs at least as
            ' many elements as the highest Gaki in the subject.
            If row.Gaki = 0 OrElse blnGaki(row.Gaki - 1) = True Then
                row.DelFlg = 1
            End If
        Next
    End Sub

End Class
