' Loads one teacher's M_TANGEN_MINI rows for the global G_Nendo into LIST at construction,
' covering every Nen. It then provides searches, edits, saving, ordering and undo over that list.
' Each search writes its criteria into _FindStructure and then runs LIST.FindAll with the private
' Find predicate, so setting and searching must happen back to back. SetData matches without
' regard to Gaki. updateM_TANGEN_MINI saves every entry, drops those with DelFlg = 1 and re-sorts,
' and Reset restores Gaki and Sort from the values captured at load. GetAllKanten combines
' FindList with the _TC object's KantenCd lookup to gather distinct codes.
Option Explicit On

Imports System.Text
Imports ComLib.DB.clsDB

''' <summary>
''' Listクラス
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_TANGEN_MINI

#Region "変数定義"

    ''' <summary>
    ''' FindListメソッドで使用する構造体
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure FindStructure
        ''' <summary>
        ''' Criteria for Find: -1 in a numeric column or an empty TangenCd means that column is not
        ''' compared; Gaki also treats 9 as a wildcard.
        ''' </summary>
        Dim Nen As Integer
        Dim Gaki As Integer
        Dim MiniKbn As Integer
        Dim SubjectCd As Integer
        Dim TangenCd As String
    End Structure

#End Region

#Region "プロパティ"

    ''' <summary>
    ''' List
    ''' </summary>
    ''' <remarks></remarks>
    Public Property LIST As Generic.List(Of TC_TANGEN_MINI)

#End Region

#Region "メンバー変数"
    ''' <summary>
    ''' DBオブジェクト
    ''' </summary>
    ''' <remarks></remarks>
    Private _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    ''' TCファイルオブジェクト
    ''' </summary>
    ''' <remarks></remarks>
    Private _TC As TC = Nothing

    ''' <summary>
    ''' Written by every search method and by SetData, then read by Find for each entry FindAll
    ''' visits; it holds only the most recent criteria.
    ''' </summary>
    Private _FindStructure As FindStructure
#End Region

#Region "コンストラクタ/デストラクタ"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTC As TC, ByVal prmTeacherId As String)
        Try
            _DB = prmDB
            _TC = prmTC

            ' The list is loaded here, so it is ready once construction returns; _TC is kept only
            ' for GetAllKanten.
            SelectList(prmTeacherId)
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "B_メソッド"

    ''' <summary>
    ''' データテーブルよりListに格納
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String)
        Dim mDT As DataTable = Nothing
        Dim mDTR As DataRow = Nothing
        Dim mTANGEN_MINI As TC_TANGEN_MINI = Nothing

        Try
            Me.LIST = New Generic.List(Of TC_TANGEN_MINI)

            'データ取得
            mDT = SelectData(prmTeacherId)

            For Each mDTR In mDT.Rows
                mTANGEN_MINI = New TC_TANGEN_MINI

                mTANGEN_MINI.TeacherId = mDTR("TeacherId").ToString()
                mTANGEN_MINI.Nen = ComShare.clsUtil.gfncNullDefInt(mDTR("Nen").ToString())
                mTANGEN_MINI.Gaki = ComShare.clsUtil.gfncNullDefInt(mDTR("Gaki").ToString())
                mTANGEN_MINI.MiniKbn = ComShare.clsUtil.gfncNullDefInt(mDTR("MiniKbn").ToString())
                mTANGEN_MINI.SubjectCd = ComShare.clsUtil.gfncNullDefInt(mDTR("SubjectCd").ToString())
                mTANGEN_MINI.TangenCd = mDTR("TangenCd").ToString()
                mTANGEN_MINI.TangenNm = mDTR("TangenNm").ToString()
                mTANGEN_MINI.Sort = ComShare.clsUtil.gfncNullDefInt(mDTR("Sort").ToString())
                mTANGEN_MINI.Gengo = ComShare.clsUtil.gfncNullDefInt(mDTR("Gengo").ToString())

                ' Snapshots of Gaki and Sort as loaded; Reset copies them back.
                mTANGEN_MINI.OriginalGaki = mTANGEN_MINI.Gaki

                mTANGEN_MINI.OriginalSort = mTANGEN_MINI.Sort

                ' Loaded rows start unflagged; SetData marks the entries it appends with AddFlg =
                ' 1.
                mTANGEN_MINI.AddFlg = 0
                mTANGEN_MINI.ModFlg = 0

                Me.LIST.Add(mTANGEN_MINI)
            Next

        Catch ex As Exception
            Throw
        Finally
            ' mDT is still Nothing if SelectData throws; the rows have already been copied out
            ' before the table is disposed.
            If Not mDT Is Nothing Then
                mDT.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' データ取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable
        Try
            Dim dt As DataTable = Nothing
            Dim sbSQL As New StringBuilder

            '文字列作成
            sbSQL.AppendLine(" SELECT ")
            sbSQL.AppendLine("      TeacherId")
            sbSQL.AppendLine("     ,Nen")
            sbSQL.AppendLine("     ,Gaki")
            sbSQL.AppendLine("     ,MiniKbn")
            sbSQL.AppendLine("     ,SubjectCd")
            sbSQL.AppendLine("     ,TangenCd")
            sbSQL.AppendLine("     ,TangenNm")
            sbSQL.AppendLine("     ,Sort")
            sbSQL.AppendLine("     ,Gengo")
            sbSQL.AppendLine(" FROM ")
            sbSQL.AppendLine("     M_TANGEN_MINI ")
            sbSQL.AppendLine(" WHERE ")
            ' Always-true filter so each condition can start with AND. Nendo comes from the global
            ' G_Nendo, and Nen is not filtered here, so all Nen values for the teacher are loaded
            ' and FindList separates them in memory.
            sbSQL.AppendLine("     0 = 0 ")
            sbSQL.AppendLine(" AND ")
            sbSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            sbSQL.AppendLine(" AND ")
            sbSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            ' LIST starts in Nen, MiniKbn, SubjectCd, Gaki, Sort, TangenCd order, which FindAll
            ' results also keep.
            sbSQL.AppendLine(" ORDER BY ")
            sbSQL.AppendLine("      Nen ")
            sbSQL.AppendLine("     ,MiniKbn ")
            sbSQL.AppendLine("     ,SubjectCd ")
            sbSQL.AppendLine("     ,Gaki ")
            sbSQL.AppendLine("     ,Sort ")
            sbSQL.AppendLine("     ,TangenCd ")

            '取得実施
            dt = _DB.Fill(sbSQL.ToString)

            Return dt
        Catch ex As Exception
            '呼出し元で例外処理を実施
            Throw
        End Try
    End Function
#End Region

#Region "検索メソッド"

    ''' <summary>
    ''' 検索(List)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmNen As Integer) As Generic.List(Of TC_TANGEN_MINI)
        Try
            ' The shorter overloads fill the missing columns with -1. Example: FindList(3) returns
            ' every entry with Nen 3, and FindList(3, 2) narrows that to Gaki 2 as well.
            Return Me.FindList(prmNen, -1, -1, -1)
        Catch ex As Exception
            '呼出し元へスロー
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索(List)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmNen As Integer, prmGaki As Integer) As Generic.List(Of TC_TANGEN_MINI)
        Try
            Return Me.FindList(prmNen, prmGaki, -1, -1)
        Catch ex As Exception
            '呼出し元へスロー
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索(List)
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmNen As Integer, prmGaki As Integer, prmMiniKbn As Integer) As Generic.List(Of TC_TANGEN_MINI)
        Try
            Return Me.FindList(prmNen, prmGaki, prmMiniKbn, -1)
        Catch ex As Exception
            '呼出し元へスロー
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索(List)
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmNen As Integer, prmGaki As Integer, prmMiniKbn As Integer, prmSubjectCd As Integer) As Generic.List(Of TC_TANGEN_MINI)
        Try
            _FindStructure.Nen = prmNen
            _FindStructure.Gaki = prmGaki
            _FindStructure.MiniKbn = prmMiniKbn
            _FindStructure.SubjectCd = prmSubjectCd
            ' An empty TangenCd turns off the unit-code comparison; the returned list is new but
            ' holds the same entry objects as LIST.
            _FindStructure.TangenCd = String.Empty
            '戻り値に一致データを設定
            Dim mLIST As Generic.List(Of TC_TANGEN_MINI) = Me.LIST.FindAll(AddressOf Me.Find)
            Return mLIST
        Catch ex As Exception
            '呼出し元へスロー
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索(単一)
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmTangenCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmNen As Integer, prmGaki As Integer, prmMiniKbn As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As TC_TANGEN_MINI
        Try
            _FindStructure.Nen = prmNen
            _FindStructure.Gaki = prmGaki
            _FindStructure.MiniKbn = prmMiniKbn
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd

            Dim mLIST As Generic.List(Of TC_TANGEN_MINI) = Me.LIST.FindAll(AddressOf Me.Find)

            ' No match returns a fresh TC_TANGEN_MINI rather than Nothing; with several matches,
            ' the first in LIST order is returned.
            If mLIST.Count = 0 Then
                Return New TC_TANGEN_MINI
            Else
                Return mLIST(0)
            End If
        Catch ex As Exception
            '呼び出し元へスロー
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索メソッドサブ(プロパティがここで指定した値と等しいかを返す)
    ''' </summary>
    ''' <param name="x"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Find(ByVal x As TC_TANGEN_MINI) As Boolean
        Try
            ' A column matches when equal or when its criterion is a wildcard. Gaki accepts 9 as
            ' well as -1, so FindList(1, 9) returns every Nen 1 entry whatever its Gaki, while
            ' FindList(1, 2) keeps only Gaki 2.
            If (x.Nen = _FindStructure.Nen OrElse _FindStructure.Nen = -1) AndAlso _
                (x.Gaki = _FindStructure.Gaki OrElse _FindStructure.Gaki = -1 OrElse _FindStructure.Gaki = 9) AndAlso _
                (x.MiniKbn = _FindStructure.MiniKbn OrElse _FindStructure.MiniKbn = -1) AndAlso _
                (x.SubjectCd = _FindStructure.SubjectCd OrElse _FindStructure.SubjectCd = -1) AndAlso _
                (x.TangenCd = _FindStructure.TangenCd OrElse String.IsNullOrEmpty(_FindStructure.TangenCd)) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            '呼び出し元へスロー
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds or overwrites one entry with Gaki forced to -1 in the criteria, so an existing entry is
    ''' found by Nen, MiniKbn, SubjectCd and TangenCd even when prmDAT carries a different Gaki. If
    ''' nothing matches, prmDAT itself is appended with AddFlg = 1. Otherwise the first match takes
    ''' prmDAT's values via CopyProperty and keeps its place in LIST.
    ''' </summary>
    Public Sub SetData(ByVal prmDAT As TC_TANGEN_MINI)
        _FindStructure.Nen = prmDAT.Nen
        _FindStructure.Gaki = -1
        _FindStructure.MiniKbn = prmDAT.MiniKbn
        _FindStructure.SubjectCd = prmDAT.SubjectCd
        _FindStructure.TangenCd = prmDAT.TangenCd

        '戻り値に一致データを設定
        Dim mLIST As Generic.List(Of TC_TANGEN_MINI) = Me.LIST.FindAll(AddressOf Me.Find)

        If mLIST.Count = 0 Then
            prmDAT.AddFlg = 1
            Me.LIST.Add(prmDAT)
        Else
            mLIST(0).CopyProperty(prmDAT)
        End If
    End Sub
#End Region

#Region "データ更新"
    ''' <summary>
    ''' データ更新
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub updateM_TANGEN_MINI()
        Try
            ' Walks backwards so removing an entry deleted by its own update only shifts entries
            ' already visited; Sort afterwards restores order, since SetData appends at the end.
            For mIdx As Integer = Me.LIST.Count - 1 To 0 Step -1
                Me.LIST(mIdx).updateM_TANGEN_MINI(_DB)

                If Me.LIST(mIdx).DelFlg = 1 Then
                    Me.LIST.RemoveAt(mIdx)
                End If
            Next

            'ソート
            Sort()
        Catch ex As Exception
            '呼び出し元へスロー
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データソート
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Sort()
        ' Exchange sort driven by TC_TANGEN_MINI's > operator. For each position mIdx1, every
        ' later element that compares smaller is swapped in, so after the inner loop that position
        ' holds the smallest remaining element. Example: with entries comparing as 3, 1, 2,
        ' position 0 swaps 3 and 1, giving 1, 3, 2, and then position 1 swaps 3 and 2, giving 1,
        ' 2, 3.
        Dim mTangen As TC_TANGEN_MINI
        'データを登録順に並び替える(バブルソート)
        For mIdx1 As Integer = 0 To LIST.Count - 1
            For mIdx2 As Integer = mIdx1 + 1 To LIST.Count - 1
                'ソート番号を比較
                If LIST(mIdx1) > LIST(mIdx2) Then
                    '入れ替える
                    mTangen = LIST(mIdx1)
                    ' Only the references in LIST change places; the entries themselves are
                    ' untouched.
                    LIST(mIdx1) = LIST(mIdx2)
                    LIST(mIdx2) = mTangen
                End If
            Next
        Next
    End Sub
#End Region

#Region "初期化"
    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        ' Only Gaki, Sort and ModFlg are restored. Entries appended by SetData stay in LIST,
        ' DelFlg keeps its value, and LIST is not re-sorted.
        For mIdx As Integer = Me.LIST.Count - 1 To 0 Step -1
            Me.LIST(mIdx).Gaki = Me.LIST(mIdx).OriginalGaki
            Me.LIST(mIdx).Sort = Me.LIST(mIdx).OriginalSort

            Me.LIST(mIdx).ModFlg = 0
        Next
    End Sub
#End Region

#Region "観点一覧取得"
    Public Function GetAllKanten(prmGaki As Integer, prmMiniKbn As Integer, prmSubjectCd As Integer, prmType As ComShare.CS.clsCst.Enum集計単位) As Generic.List(Of Integer)
        Dim mTangenList As Generic.List(Of TC_TANGEN_MINI)
        Dim mKantenList As Generic.List(Of TC_KANTEN_MINI)
        ' Nen comes from the global G_Nen, not a parameter; -1 in prmGaki, prmMiniKbn or
        ' prmSubjectCd widens the unit search as in Find.
        mTangenList = Me.FindList(ComShare.GL.clsGlobal.G_Nen, prmGaki, prmMiniKbn, prmSubjectCd)
        ' Keyed by KantenCd, the sorted list both removes duplicates and keeps the codes in
        ' ascending order.
        Dim mKantenSrL As New Generic.SortedList(Of Integer, Integer)
        For Each mTANG As TC_TANGEN_MINI In mTangenList
            ' Each matched unit's codes come from _TC.L_TC_KANTEN_MINI.PickupKanten with the same
            ' Gaki, MiniKbn, SubjectCd and prmType; mTangenList is a separate list, so this lookup
            ' cannot change the loop.
            mKantenList = _TC.L_TC_KANTEN_MINI.PickupKanten(prmGaki, prmMiniKbn, prmSubjectCd, mTANG.TangenCd, prmType)
            For Each mKANTN As TC_KANTEN_MINI In mKantenList
                If Not mKantenSrL.ContainsKey(mKANTN.KantenCd) Then
                    mKantenSrL.Add(mKANTN.KantenCd, mKANTN.KantenCd)
                End If
            Next
        Next
        Dim mRtnList As New Generic.List(Of Integer)
        ' Example: units yielding codes {3, 1} and {1, 2} give the result [1, 2, 3].
        mRtnList.AddRange(mKantenSrL.Keys)
        Return mRtnList
    End Function
#End Region

End Class
