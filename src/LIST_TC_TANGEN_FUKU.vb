' Holds one teacher's M_TANGEN_FUKU rows for the global school year G_Nendo and a given Nen in
' LIST, and answers term and unit-code lookups over them. The constructor fills LIST through
' SelectList and SelectData. FindList, FindData and SetData each write their criteria into
' _FindStructure and then run LIST.FindAll with the Find predicate, so those fields must be set
' before every search. SetData and Reset keep AddFlg, ModFlg and DelFlg on the entries.
' updateM_TANGEN_FUKU lets each entry write itself, drops deleted entries and reloads the list.
' The Pickup methods join the filtered entries with the TC_TANGEN, TC_SAIYO and TC_KANTEN lists of
' a TCN object.
Imports System.Text
Imports ComLib.DB
Imports ComLib.Util
Imports ComShare
Imports ComShare.CS
Imports ComShare.GL
Imports ComShare.Sql

Public Class LIST_TC_TANGEN_FUKU

    ''' <summary>
    ''' Replaced by a new list on every SelectList call, so a reference taken before
    ''' updateM_TANGEN_FUKU does not see the reloaded rows.
    ''' </summary>
    Public Property LIST() As List(Of TC_TANGEN_FUKU)

    Private _DB As clsDB            'データベースアクセス用
    ''' <summary>
    ''' Search criteria shared by the search methods and Find; a Gaki of -1 and an empty or null
    ''' TangenCd act as wildcards.
    ''' </summary>
    Private _FindStructure As FindStructure

    ''' <summary>
    ''' データアクセス用
    ''' </summary>
    ''' <param name="prmDB">データベースアクセス用</param>
    ''' <param name="prmTeacherId">教師ID</param>
    ''' <param name="prmNen">年</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            'DBの設定
            _DB = prmDB
            ' Loading happens here, so a constructed object already has LIST filled, and a query
            ' failure is rethrown out of the constructor.
            SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 指定教師、指定学年のリストを読込み
    ''' </summary>
    ''' <param name="prmTeacherId">教師ID</param>
    ''' <param name="prmNen">年</param>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            ' A fresh list on each call, so repeated loads never pile up rows.
            LIST = New List(Of TC_TANGEN_FUKU)

            Dim dt As DataTable = SelectData(prmTeacherId, prmNen)
            ' Using disposes the DataTable once its rows have been copied into entries.
            Using dt
                For Each dr As DataRow In dt.Rows
                    Dim wkTANGEN_FUKU As New TC_TANGEN_FUKU

                    wkTANGEN_FUKU.TeacherId = dr("TeacherId").ToString
                    wkTANGEN_FUKU.Nen = gfncNullDefInt(dr("Nen").ToString)
                    wkTANGEN_FUKU.Gaki = gfncNullDefInt(dr("Gaki").ToString)
                    wkTANGEN_FUKU.TangenCd = dr("TangenCd").ToString
                    wkTANGEN_FUKU.SyukeiCd = gfncNullDefInt(dr("SyukeiCd").ToString)
                    ' Rows read from the database start with both flags at 0. SetData sets AddFlg
                    ' to 1 only for entries it appends, and Reset relies on this to tell loaded
                    ' rows from added ones.
                    wkTANGEN_FUKU.AddFlg = 0
                    wkTANGEN_FUKU.ModFlg = 0

                    LIST.Add(wkTANGEN_FUKU)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 選択した年に紐づく単元リストの読み込み
    ''' </summary>
    ''' <param name="prmTeacherId">教師ID</param>
    ''' <param name="prmNen">年</param>
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try
            Dim dt As DataTable = Nothing

            Dim sql As New StringBuilder

            sql.AppendLine(" SELECT ")
            sql.AppendLine("      TeacherId")
            sql.AppendLine("     ,Nen")
            sql.AppendLine("     ,Gaki")
            sql.AppendLine("     ,TangenCd")
            sql.AppendLine("     ,SyukeiCd")
            sql.AppendLine(" FROM ")
            sql.AppendLine("     M_TANGEN_FUKU ")
            sql.AppendLine(" WHERE ")
            ' 0 = 0 lets every real condition begin with AND.
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " & gfncNullCnvStr(prmTeacherId))
            sql.AppendLine(" AND ")
            ' The year comes from the global G_Nendo rather than a parameter, so the same teacher
            ' and Nen load different rows when G_Nendo differs.
            sql.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nen = " & gfncNullCnvInt(prmNen.ToString))
            ' This order becomes the order of LIST and the first-seen order that PickupSyukeiNo
            ' returns. For example, loaded rows (term 1, code 2) and (term 1, code 1) come back as
            ' code 1, then code 2.
            sql.AppendLine(" ORDER BY ")
            sql.AppendLine("      Gaki ")
            sql.AppendLine("     ,SyukeiCd ")
            sql.AppendLine("     ,TangenCd ")

            dt = _DB.Fill(sql.ToString)
            SelectData = dt
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 該当学期に紐づくデータを抽出
    ''' </summary>
    ''' <param name="prmGaki">学期</param>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmGaki As Integer) As List(Of TC_TANGEN_FUKU)
        Try
            ' TangenCd must be cleared because _FindStructure keeps the previous search's values,
            ' and a leftover code would narrow the result. Passing -1 returns every entry.
            _FindStructure.Gaki = prmGaki
            _FindStructure.TangenCd = String.Empty

            FindList = LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' 単元コードに紐づく学期を抽出
    ''' </summary>
    ''' <param name="prmTangenCd">単元コード</param>
    ''' <remarks></remarks>
    Public Function FindList(ByVal prmTangenCd As String) As List(Of TC_TANGEN_FUKU)
        Try
            ' -1 turns off the term filter, so every term holding the unit is returned; an empty
            ' or null code returns the whole list.
            _FindStructure.Gaki = -1
            _FindStructure.TangenCd = prmTangenCd

            FindList = LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 該当単元コードのデータを抽出
    ''' </summary>
    ''' <param name="prmGaki">学期</param>
    ''' <param name="prmTangenCd">単元コード</param>
    ''' <remarks></remarks>
    Public Function FindData(ByVal prmGaki As Integer, ByVal prmTangenCd As String) As TC_TANGEN_FUKU
        Try
            _FindStructure.Gaki = prmGaki
            _FindStructure.TangenCd = prmTangenCd

            ' When several entries match, only the first in LIST order is returned. With no match,
            ' a new empty TC_TANGEN_FUKU is returned, so callers never get Nothing.
            Dim alist As List(Of TC_TANGEN_FUKU) = LIST.FindAll(AddressOf Find)
            If alist.Count = 0 Then
                FindData = New TC_TANGEN_FUKU
            Else
                FindData = alist(0)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function Find(ByVal x As TC_TANGEN_FUKU) As Boolean
        Try
            Dim rtn As Boolean
            ' A criterion passes when it equals the entry's value or is its wildcard. For example,
            ' Gaki 2 with an empty TangenCd keeps every term-2 entry, while Gaki -1 with TangenCd
            ' "A" keeps code A in any term.
            If (x.Gaki = _FindStructure.Gaki OrElse _FindStructure.Gaki = -1) AndAlso _
               (x.TangenCd = _FindStructure.TangenCd OrElse String.IsNullOrEmpty(_FindStructure.TangenCd)) Then
                rtn = True
            Else
                rtn = False
            End If
            Return rtn
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' データのセット
    ''' </summary>
    ''' <param name="prmDAT">新規または更新データが入っているレコード</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal prmDAT As TC_TANGEN_FUKU)
        ' An entry matches when both term and unit code equal prmDAT's. An empty TangenCd or a
        ' Gaki of -1 in prmDAT widens the match to several entries, and only the first of them is
        ' updated.
        _FindStructure.Gaki = prmDAT.Gaki
        _FindStructure.TangenCd = prmDAT.TangenCd

        Dim aList As List(Of TC_TANGEN_FUKU) = LIST.FindAll(AddressOf Find)
        If aList.Count = 0 Then
            ' The passed object itself is added, marked as new so that Reset removes it.
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            ' For an existing entry, the values are copied onto the list's own object instead of
            ' replacing it, so references already held to that entry stay current.
            aList(0).CopyProperty(prmDAT)
        End If
    End Sub

    ''' <summary>
    ''' LISTの内容からデータベースの内容を更新
    ''' </summary>
    ''' <remarks></remarks>
    ''' <see>単元 / 単元別問題数設定</see> 
    Public Sub updateM_TANGEN_FUKU()
        Try
            ' Walking from the end keeps indexes valid while RemoveAt drops entries flagged with
            ' DelFlg 1 after they have written themselves.
            For i As Integer = LIST.Count - 1 To 0 Step -1
                LIST.Item(i).updateM_TANGEN_FUKU(_DB)
                If LIST.Item(i).DelFlg = 1 Then
                    LIST.RemoveAt(i)
                End If
            Next
            ' The reload uses the globals G_TeacherId and G_Nen, not the values given to the
            ' constructor, and every entry comes back with fresh flags.
            SelectList(G_TeacherId, G_Nen)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 選択された学期、年に紐づく、単元別問題数拡張情報を元に集計を抽出
    ''' </summary>
    ''' <param name="prmTCN">All_TCNオブジェクト</param>
    ''' <param name="prmGaki">学期</param>
    ''' <param name="prmSubjectCd">科目コード</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PickupSyukeiNo(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of Integer)
        ' Starts from every entry of the term; as with FindList, a prmGaki of -1 covers all terms.
        Dim aFList As List(Of TC_TANGEN_FUKU) = FindList(prmGaki)
        Dim rtnList As New List(Of Integer)

        For Each wkFukuDR As TC_TANGEN_FUKU In aFList
            ' The unit record is looked up in any term (-1), and the SubjectCd check below drops
            ' entries whose unit record carries another subject.
            Dim wkTangenDR As TC_TANGEN = prmTCN.L_TC_TANGEN.FindData(-1, prmSubjectCd, wkFukuDR.TangenCd)
            If wkTangenDR.SubjectCd <> prmSubjectCd Then
                Continue For
            End If
            ' Adoption settings are keyed by the unit record's own term, not prmGaki. A unit of
            ' the 非再生 kind is skipped unless PHanFlg is 1, and a unit of the 非表示 kind unless
            ' VHanFlg is 1.
            Dim wkSaiyoDR As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(wkTangenDR.Gaki, prmSubjectCd)
            '非再生問題数が０以外かつ、単元区分が１（非再生）の場合と
            If wkSaiyoDR.PHanFlg <> 1 AndAlso wkTangenDR.TangenKbn.ToString = 単元区分.非再生.ToID Then
                Continue For
            End If
            '非表示問題数が０以外かつ、単元区分が２（非表示）の場合
            If wkSaiyoDR.VHanFlg <> 1 AndAlso wkTangenDR.TangenKbn.ToString = 単元区分.非表示.ToID Then
                Continue For
            End If
            ' Each code is kept once, in first-seen order. For example, entries with SyukeiCd 1,
            ' 1, 2 give [1, 2].
            If Not rtnList.Contains(wkFukuDR.SyukeiCd) Then
                rtnList.Add(wkFukuDR.SyukeiCd)
            End If
        Next

        Return rtnList
    End Function

    ''' <summary>
    ''' 選択された学期、年に紐づく、単元別問題数拡張情報を元に単元を抽出
    ''' </summary>
    ''' <param name="prmTCN">All_TCNオブジェクト</param>
    ''' <param name="prmGaki">学期</param>
    ''' <param name="prmSubjectCd">科目コード</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PickupTangen(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of TC_TANGEN)
        ' Uses the same subject and flag filtering as PickupSyukeiNo but collects the unit
        ' records; duplicates are judged by TC_TANGEN's equality through Contains.
        Dim aFList As List(Of TC_TANGEN_FUKU) = FindList(prmGaki)
        Dim rtnList As New List(Of TC_TANGEN)

        For Each wkFukuDR As TC_TANGEN_FUKU In aFList
            Dim wkTangenDR As TC_TANGEN = prmTCN.L_TC_TANGEN.FindData(-1, prmSubjectCd, wkFukuDR.TangenCd)
            If wkTangenDR.SubjectCd <> prmSubjectCd Then
                Continue For
            End If
            Dim wkSaiyoDR As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(wkTangenDR.Gaki, prmSubjectCd)
            '非再生問題数が０以外かつ、単元区分が１（非再生）の場合と
            If wkSaiyoDR.PHanFlg <> 1 AndAlso wkTangenDR.TangenKbn.ToString = 単元区分.非再生.ToID Then
                Continue For
            End If
            '非表示問題数が０以外かつ、単元区分が２（非表示）の場合
            If wkSaiyoDR.VHanFlg <> 1 AndAlso wkTangenDR.TangenKbn.ToString = 単元区分.非表示.ToID Then
                Continue For
            End If
            '重複していない場合にListに追加
            If Not rtnList.Contains(wkTangenDR) Then
                rtnList.Add(wkTangenDR)
            End If
        Next

        Return rtnList
    End Function

    ''' <summary>
    ''' 選択された学期、年に紐づく、単元別問題数拡張情報を元に単元を抽出(集計指定あり)
    ''' </summary>
    ''' <param name="prmTCN">All_TCNオブジェクト</param>
    ''' <param name="prmGaki">学期</param>
    ''' <param name="prmSubjectCd">科目コード</param>
    ''' <param name="prmSyukeiNo">集計コード</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PickupTangen(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmSyukeiNo As Integer) As List(Of TC_TANGEN)
        Dim aFList As List(Of TC_TANGEN_FUKU) = FindList(prmGaki)
        Dim rtnList As New List(Of TC_TANGEN)

        For Each wkFukuDR As TC_TANGEN_FUKU In aFList
            ' Only entries with the requested summary code pass. Unlike the three-argument
            ' overload, there is no duplicate check, so a unit listed twice under that code would
            ' appear twice.
            If wkFukuDR.SyukeiCd = prmSyukeiNo Then
                Dim wkTangenDR As TC_TANGEN = prmTCN.L_TC_TANGEN.FindData(-1, prmSubjectCd, wkFukuDR.TangenCd)
                If wkTangenDR.SubjectCd <> prmSubjectCd Then
                    Continue For
                End If
                Dim wkSaiyoDR As TC_SAIYO = prmTCN.L_TC_SAIYO.FindData(wkTangenDR.Gaki, prmSubjectCd)
                '非再生問題数が０以外かつ、単元区分が１（非再生）の場合と
                If wkSaiyoDR.PHanFlg <> 1 AndAlso wkTangenDR.TangenKbn.ToString = 単元区分.非再生.ToID Then
                    Continue For
                End If
                '非表示問題数が０以外かつ、単元区分が２（非表示）の場合
                If wkSaiyoDR.VHanFlg <> 1 AndAlso wkTangenDR.TangenKbn.ToString = 単元区分.非表示.ToID Then
                    Continue For
                End If
                rtnList.Add(wkTangenDR)
            End If
        Next

        Return rtnList
    End Function

    ''' <summary>
    ''' 選択された学期、年に紐づく、単元別問題数拡張情報を元に観点を抽出(集計指定あり)
    ''' </summary>
    ''' <param name="prmTCN">All_TCNオブジェクト</param>
    ''' <param name="prmGaki">学期</param>
    ''' <param name="prmSubjectCd">科目コード</param>
    ''' <param name="prmSyukeiNo">集計コード</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PickupKanten(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmSyukeiNo As Integer) As List(Of TC_KANTEN)
        ' Units come from the four-argument PickupTangen, so the term, subject, summary-code and
        ' flag filtering applies before L_TC_KANTEN picks the viewpoints.
        Dim aTangenList As List(Of TC_TANGEN) = PickupTangen(prmTCN, prmGaki, prmSubjectCd, prmSyukeiNo)

        PickupKanten = prmTCN.L_TC_KANTEN.PickupKanten(aTangenList)
    End Function

    ''' <summary>
    ''' LISTを元の状態に戻す
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        ' The loop runs backward so that RemoveAt on added entries does not skip the next item.
        For i As Integer = LIST.Count - 1 To 0 Step -1
            If LIST.Item(i).AddFlg = 1 Then
                LIST.RemoveAt(i)
            Else
                ' Only SyukeiCd is restored, from OriginalSyukeiCd; no other property is reset
                ' here besides the two flags.
                LIST(i).SyukeiCd = LIST.Item(i).OriginalSyukeiCd
                LIST(i).ModFlg = 0
                LIST(i).DelFlg = 0
            End If
        Next
    End Sub


    ''' <summary>
    ''' A value type held in a field, so assigning its members changes the criteria that Find reads
    ''' directly.
    ''' </summary>
    Private Structure FindStructure
        Public Gaki As Integer
        Public TangenCd As String
    End Structure
End Class
