' Loads one teacher's M_TANGEN_HYOKA rows for the global G_Nendo and a given Nen into LIST when
' the object is constructed. After that it handles searches, edits, saving and undo over that list
' in memory. Every search method writes its criteria into _FindStructure and then runs
' LIST.FindAll with the private Find predicate, so the criteria must be set just before each
' FindAll. SetData adds or overwrites entries and tags additions with AddFlg. updateM_TANGEN_HYOKA
' hands each entry to its own save routine and drops those flagged DelFlg = 1. Reset discards
' additions and restores KantenCd from the value captured at load.
Option Explicit On

Imports System.Text
Imports ComLib.DB.clsDB

''' <summary>
''' 単元配置クラス(List)
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_TANGEN_HYOKA

#Region "変数定義"

    ''' <summary>
    ''' FindListメソッドで使用する構造体
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure FindStructure
        ''' <summary>
        ''' Criteria for Find: -1 in Gaki or SubjectCd, or a null or empty TangenCd, means that
        ''' column is not compared.
        ''' </summary>
        Dim Gaki As Integer
        Dim SubjectCd As Integer
        Dim TangenCd As String
    End Structure

#End Region

#Region "プロパティ"

    ''' <summary>
    ''' Filled by SelectList during construction in the query's Gaki, SubjectCd, TangenCd order;
    ''' SetData appends new entries at the end, so later additions sit after that order.
    ''' </summary>
    Public Property LIST As Generic.List(Of TC_TANGEN_HYOKA)

#End Region

#Region "メンバー変数"

    ''' <summary>
    ''' DBオブジェクト
    ''' </summary>
    ''' <remarks></remarks>
    Private _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    ''' Shared by FindList, FindData and SetData as the input to Find, which FindAll calls for each
    ''' entry; it holds only the most recent criteria, which the next search overwrites.
    ''' </summary>
    Private _FindStructure As FindStructure

#End Region

#Region "コンストラクタ/デストラクタ"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            _DB = prmDB

            ' Loading happens here, so a new instance already holds its rows; any query or
            ' conversion error propagates out of the constructor.
            SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "メソッド"

    ''' <summary>
    ''' データテーブルよりListに格納
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Dim mDT As DataTable = Nothing
        Dim mDTR As DataRow = Nothing
        Dim mTANGEN_HYOKA As TC_TANGEN_HYOKA = Nothing

        Try
            Me.LIST = New Generic.List(Of TC_TANGEN_HYOKA)

            'データ取得
            mDT = SelectData(prmTeacherId, prmNen)

            For Each mDTR In mDT.Rows
                mTANGEN_HYOKA = New TC_TANGEN_HYOKA

                mTANGEN_HYOKA.TeacherId = mDTR("TeacherId").ToString()
                mTANGEN_HYOKA.Nen = ComShare.clsUtil.gfncNullDefInt(mDTR("Nen").ToString())
                mTANGEN_HYOKA.Gaki = ComShare.clsUtil.gfncNullDefInt(mDTR("Gaki").ToString())
                mTANGEN_HYOKA.SubjectCd = ComShare.clsUtil.gfncNullDefInt(mDTR("SubjectCd").ToString())
                mTANGEN_HYOKA.TangenCd = mDTR("TangenCd").ToString()
                mTANGEN_HYOKA.KantenCd = ComShare.clsUtil.gfncNullDefInt(mDTR("KantenCd").ToString())
                ' Snapshot of the loaded KantenCd; Reset copies it back to undo edits.
                mTANGEN_HYOKA.OriginalKantenCd = mTANGEN_HYOKA.KantenCd
                ' Rows read from the database start with both flags cleared; SetData sets AddFlg =
                ' 1 only on entries it appends.
                mTANGEN_HYOKA.AddFlg = 0
                mTANGEN_HYOKA.ModFlg = 0

                Me.LIST.Add(mTANGEN_HYOKA)
            Next

        Catch ex As Exception
            Throw
        Finally
            ' mDT stays Nothing if SelectData throws, hence the check; the rows have already been
            ' copied into new objects before the table is disposed.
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
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try
            Dim dt As DataTable = Nothing
            Dim sbSQL As New StringBuilder

            '文字列作成
            sbSQL.AppendLine(" SELECT ")
            sbSQL.AppendLine("      TeacherId")
            sbSQL.AppendLine("     ,Nen")
            sbSQL.AppendLine("     ,Gaki")
            sbSQL.AppendLine("     ,SubjectCd")
            sbSQL.AppendLine("     ,TangenCd")
            sbSQL.AppendLine("     ,KantenCd")
            sbSQL.AppendLine(" FROM ")
            sbSQL.AppendLine("     M_TANGEN_HYOKA ")
            sbSQL.AppendLine(" WHERE ")
            ' Always-true condition so each real filter can be appended with a leading AND.
            sbSQL.AppendLine("     0 = 0 ")
            sbSQL.AppendLine(" AND ")
            sbSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            sbSQL.AppendLine(" AND ")
            ' The Nendo filter comes from the global G_Nendo, not from a parameter.
            sbSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            sbSQL.AppendLine(" AND ")
            sbSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            ' This order becomes LIST order, and FindAll results keep it, so FindData's first
            ' match is the earliest loaded entry in Gaki, SubjectCd, TangenCd order.
            sbSQL.AppendLine(" ORDER BY ")
            sbSQL.AppendLine("      Gaki ")
            sbSQL.AppendLine("     ,SubjectCd ")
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

#Region "メソッド"
    ''' <summary>
    ''' 検索(List)
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmGaki As Integer) As Generic.List(Of TC_TANGEN_HYOKA)
        Try
            ' Delegates with SubjectCd = -1, so for example FindList(2) returns every entry whose
            ' Gaki is 2, whatever its SubjectCd or TangenCd.
            Return Me.FindList(prmGaki, -1)
        Catch ex As Exception
            '呼出し元へスロー
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索(List)
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As Generic.List(Of TC_TANGEN_HYOKA)
        Try
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            ' An empty TangenCd makes Find ignore the unit code, so only Gaki and SubjectCd
            ' filter; FindAll returns a new list that holds the same entry objects as LIST.
            _FindStructure.TangenCd = String.Empty
            '戻り値に一致データを設定
            Dim mLIST As Generic.List(Of TC_TANGEN_HYOKA) = Me.LIST.FindAll(AddressOf Me.Find)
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
    ''' <param name="prmSubjectCd"></param>
    ''' <param name="prmTangenCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As TC_TANGEN_HYOKA
        Try
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TangenCd = prmTangenCd

            Dim mLIST As Generic.List(Of TC_TANGEN_HYOKA) = Me.LIST.FindAll(AddressOf Me.Find)

            ' With no match a fresh TC_TANGEN_HYOKA is returned instead of Nothing, so callers
            ' always get an object but must check its fields; when several entries match, for
            ' example with an empty prmTangenCd, the first in LIST order wins.
            If mLIST.Count = 0 Then
                Return New TC_TANGEN_HYOKA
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
    Private Function Find(ByVal x As TC_TANGEN_HYOKA) As Boolean
        Try
            ' Each column matches when equal or when its criterion is the wildcard. Example:
            ' criteria Gaki 1, SubjectCd -1, TangenCd "" accept an entry (1, 5, "A") but reject
            ' (2, 5, "A") because Gaki differs.
            If (x.Gaki = _FindStructure.Gaki OrElse _FindStructure.Gaki = -1) AndAlso _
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
    ''' データセット
    ''' </summary>
    ''' <param name="prmDAT"></param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal prmDAT As TC_TANGEN_HYOKA)

        ' Looks the entry up by its own Gaki, SubjectCd and TangenCd; an empty TangenCd or -1 in
        ' prmDAT would act as a wildcard and hit the first of several entries.
        _FindStructure.Gaki = prmDAT.Gaki
        _FindStructure.SubjectCd = prmDAT.SubjectCd
        _FindStructure.TangenCd = prmDAT.TangenCd

        '戻り値に一致データを設定
        Dim mLIST As Generic.List(Of TC_TANGEN_HYOKA) = Me.LIST.FindAll(AddressOf Me.Find)

        ' Not found: the passed object itself is appended and marked AddFlg = 1 so Reset can
        ' remove it; found: the existing entry takes prmDAT's values through CopyProperty and
        ' keeps its place in LIST.
        If mLIST.Count = 0 Then
            prmDAT.AddFlg = 1
            Me.LIST.Add(prmDAT)
        Else
            mLIST(0).CopyProperty(prmDAT)
        End If
    End Sub

    ''' <summary>
    ''' 単元検索(配置されていない単元を抽出)
    ''' </summary>
    ''' <param name="prmTCN"></param>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <param name="prmkantenCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PickupTangen(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmkantenCd As Integer) As Generic.List(Of TC_TANGEN)
        ' Entries for this Gaki and SubjectCd; because FindList returns a new list, later searches
        ' that overwrite _FindStructure do not disturb this loop.
        Dim mList As Generic.List(Of TC_TANGEN_HYOKA) = Me.FindList(prmGaki, prmSubjectCd)
        Dim mTANGEN As TC_TANGEN
        Dim mRtnList As New Generic.List(Of TC_TANGEN)
        For Each mTH As TC_TANGEN_HYOKA In mList
            '観点が一致する場合
            If mTH.KantenCd = prmkantenCd Then
                '単元マスタから該当単元を取得
                mTANGEN = prmTCN.L_TC_TANGEN.FindData(prmGaki, prmSubjectCd, mTH.TangenCd)
                '教科が一致
                If mTANGEN.SubjectCd = prmSubjectCd Then
                    ' Guards against adding the same TC_TANGEN twice when several entries resolve
                    ' to it; Contains compares using the type's Equals.
                    If Not mRtnList.Contains(mTANGEN) Then
                        mRtnList.Add(mTANGEN)
                    End If
                End If
            End If
        Next
        Return mRtnList
    End Function

    ''' <summary>
    ''' データ更新
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub updateM_TANGEN_HYOKA()
        Try
            ' Walks backwards so that RemoveAt on an entry deleted by its own update only shifts
            ' indices already visited. Example: with three entries where index 1 ends with DelFlg
            ' = 1, index 2 has already been processed, and index 0 is still next.
            For mIdx As Integer = Me.LIST.Count - 1 To 0 Step -1
                Me.LIST.Item(mIdx).updateM_TANGEN_HYOKA(_DB)

                If Me.LIST.Item(mIdx).DelFlg = 1 Then
                    Me.LIST.RemoveAt(mIdx)
                End If
            Next
        Catch ex As Exception
            '呼び出し元へスロー
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        ' Backward loop for the same reason as in updateM_TANGEN_HYOKA: removing an added entry
        ' must not skip the one after it.
        For mIdx As Integer = Me.LIST.Count - 1 To 0 Step -1
            '新規追加分は削除
            If Me.LIST.Item(mIdx).AddFlg = 1 Then
                Me.LIST.RemoveAt(mIdx)
                Continue For
            End If

            '値を元に戻す
            Me.LIST.Item(mIdx).KantenCd = Me.LIST.Item(mIdx).OriginalKantenCd

            ' Once KantenCd is restored, clearing both flags leaves the surviving entries as they
            ' were right after loading.
            Me.LIST.Item(mIdx).ModFlg = 0
            Me.LIST.Item(mIdx).DelFlg = 0
        Next
    End Sub

#End Region

End Class
