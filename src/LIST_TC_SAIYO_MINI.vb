Option Explicit On

''' <summary>
''' 採用率小問LISTクラス
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_SAIYO_MINI

#Region "構造体"

    ''' <summary>
    ''' Criteria read by Find. Each caller fills all three fields before LIST.FindAll, and -1 in any
    ''' field turns that comparison off. There is no teacher or year field, since SelectData already
    ''' limits rows to one teacher and Nen.
    ''' </summary>
    Private Structure FindStructure
        Public Gaki As Integer
        Public MiniKbn As Integer
        Public SubjectCd As Integer
    End Structure

#End Region

#Region "プロパティ"

    Public Property LIST As List(Of TC_SAIYO_MINI) = Nothing
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' Kept for SetOmomiRitu, which reaches the kanten list through _TCN.TC.
    ''' </summary>
    Private _TCN As TCN = Nothing
    Private _FindStructure As FindStructure = Nothing

#End Region

#Region "New"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB _
                 , ByVal prmTCN As TCN _
                 , ByVal prmTeacherId As String _
                 , ByVal prmNen As Integer)

        Try
            ' Both references are stored before SelectList runs, so the query can use _DB.
            _DB = prmDB
            _TCN = prmTCN

            '一覧選択
            SelectList(prmTeacherId, prmNen)

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "List操作"

    ''' <summary>
    ''' 一覧選択
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectList(prmTeacherId As String, prmNen As Integer)

        Try
            ' A new list is built on each load. Loaded rows get AddFlg and ModFlg 0 below, while
            ' SetData marks appended rows with AddFlg 1.
            LIST = New List(Of TC_SAIYO_MINI)()
            Using dt As DataTable = SelectData(prmTeacherId, prmNen)

                'レコード分ループ
                For Each dr As DataRow In dt.Rows
                    Dim dat As New TC_SAIYO_MINI
                    dat.TeacherId = dr("TeacherId").ToString()
                    dat.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString())
                    dat.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString())
                    dat.MiniKbn = ComShare.clsUtil.gfncNullDefInt(dr("MiniKbn").ToString())
                    dat.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
                    dat.SyuruiCd = ComShare.clsUtil.gfncNullDefInt(dr("SyuruiCd").ToString())
                    dat.JunkyoCd = dr("JunkyoCd").ToString()
                    dat.PerA = ComShare.clsUtil.gfncNullDefInt(dr("PerA").ToString())
                    dat.PerB = ComShare.clsUtil.gfncNullDefInt(dr("PerB").ToString())
                    dat.HaneiFlg = ComShare.clsUtil.gfncNullDefInt(dr("HaneiFlg").ToString())
                    dat.HaneiRitsu = ComShare.clsUtil.gfncNullDefInt(dr("HaneiRitsu").ToString())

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
    ''' 採用率小問データテーブル取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SelectData(prmTeacherId As String, prmNen As Integer) As DataTable
        Dim StrSQL As New System.Text.StringBuilder

        Try
            SelectData = Nothing
            StrSQL.AppendLine(" SELECT ")
            StrSQL.AppendLine("      TeacherId")
            StrSQL.AppendLine("     ,Nen")
            StrSQL.AppendLine("     ,Gaki")
            StrSQL.AppendLine("     ,MiniKbn")
            StrSQL.AppendLine("     ,SubjectCd")
            StrSQL.AppendLine("     ,SyuruiCd")
            StrSQL.AppendLine("     ,JunkyoCd")
            StrSQL.AppendLine("     ,PerA")
            StrSQL.AppendLine("     ,PerB")
            StrSQL.AppendLine("     ,HaneiFlg")
            StrSQL.AppendLine("     ,HaneiRitsu")
            StrSQL.AppendLine(" FROM ")
            StrSQL.AppendLine("     M_SAIYO_MINI ")
            StrSQL.AppendLine(" WHERE ")
            ' Every filter here is always added: TeacherId, the global G_Nendo and prmNen. So an
            ' empty teacher id or -1 for Nen goes into the query as a value rather than dropping
            ' the filter.
            StrSQL.AppendLine("     0 = 0 ")
            '講師指定の時
            StrSQL.AppendLine(" AND ")
            StrSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            StrSQL.AppendLine(" AND ")
            StrSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            StrSQL.AppendLine(" AND ")
            StrSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            StrSQL.AppendLine(" ORDER BY ")
            ' Rows come back ordered by Gaki, MiniKbn and SubjectCd. No later sort runs, so this
            ' stays the list order apart from rows appended by SetData.
            StrSQL.AppendLine("      Gaki ")
            StrSQL.AppendLine("     ,MiniKbn ")
            StrSQL.AppendLine("     ,SubjectCd ")

            SelectData = _DB.Fill(StrSQL.ToString())

        Catch ex As Exception
            Throw
        Finally
        End Try

    End Function
#End Region

#Region "検索"

    ''' <summary>
    ''' 検索(学期指定)
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(prmGaki As Integer) As List(Of TC_SAIYO_MINI)
        Try
            ' -1 as MiniKbn, together with the SubjectCd of -1 that the two-argument overload
            ' sets, returns every row of the Gaki.
            Return FindList(prmGaki, -1)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmMiniKbn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(prmGaki As Integer, prmMiniKbn As Integer) As List(Of TC_SAIYO_MINI)
        Try
            With _FindStructure
                .Gaki = prmGaki
                .MiniKbn = prmMiniKbn
                ' The subject is always a wildcard here. FindAll's result holds the same objects
                ' as LIST.
                .SubjectCd = -1
            End With

            FindList = LIST.FindAll(AddressOf Find)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmMiniKbn"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindData(prmGaki As Integer, prmMiniKbn As Integer, prmSubjectCd As Integer) As TC_SAIYO_MINI
        Try
            With _FindStructure
                .Gaki = prmGaki
                .MiniKbn = prmMiniKbn
                .SubjectCd = prmSubjectCd
            End With

            ' Returns the first match in list order, or a new empty TC_SAIYO_MINI, not stored in
            ' LIST, when nothing matches.
            Dim lst As List(Of TC_SAIYO_MINI) = LIST.FindAll(AddressOf Find)

            If lst.Count = 0 Then
                FindData = New TC_SAIYO_MINI()
            Else
                FindData = lst.Item(0)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索
    ''' </summary>
    ''' <param name="x"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Find(x As TC_SAIYO_MINI) As Boolean
        Try
            With _FindStructure
                ' AndAlso binds tighter than OrElse in Visual Basic, so each line is one "differs
                ' and is set" test, and any of them rejects the row. Example: criteria Gaki 1,
                ' MiniKbn -1 and SubjectCd 5 keep rows with Gaki 1 and subject 5 of any MiniKbn.
                If x.Gaki <> .Gaki AndAlso .Gaki <> -1 OrElse
                    x.MiniKbn <> .MiniKbn AndAlso .MiniKbn <> -1 OrElse
                    x.SubjectCd <> .SubjectCd AndAlso .SubjectCd <> -1 Then

                    Find = False
                Else

                    Find = True
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "セットデータ"

    ''' <summary>
    ''' データセット(採用): matches on the row's Gaki, MiniKbn and SubjectCd; -1 in the row matches
    ''' any.
    ''' </summary>
    ''' <param name="prmDAT"></param>
    ''' <remarks></remarks>
    Public Sub SetData(prmDAT As TC_SAIYO_MINI)

        ' A matching row is updated via CopyProperty; otherwise this same object is appended with
        ' AddFlg 1.
        With _FindStructure
            .Gaki = prmDAT.Gaki
            .MiniKbn = prmDAT.MiniKbn
            .SubjectCd = prmDAT.SubjectCd

            Dim lst As List(Of TC_SAIYO_MINI) = LIST.FindAll(AddressOf Find)
            If lst.Count = 0 Then
                prmDAT.AddFlg = 1
                LIST.Add(prmDAT)
            Else
                lst.Item(0).CopyProperty(prmDAT)
            End If

        End With

    End Sub

#End Region

#Region "UPDATE"

    Public Sub updateM_SAIYO_MINI()

        Try
            Dim i As Integer
            ' The loop runs backwards so RemoveAt does not skip rows. Each row writes itself
            ' through _DB, and then deleted rows leave memory. No re-sort follows, so appended
            ' rows stay at the end.
            For i = LIST.Count - 1 To 0 Step -1
                LIST(i).updateM_SAIYO_MINI(_DB)
                If LIST(i).DelFlg = 1 Then
                    LIST.RemoveAt(i)
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "その他"

    ''' <summary>
    ''' 配点率をセット
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetOmomiRitu()
        'TC_KANTEN_MINI設定後に計算
        '配点の割合を求める
        For Each wk As TC_SAIYO_MINI In LIST
            ' 100 is the value kept when kantenCnt comes back as -1.
            wk.OmomiRitu = 100

            Dim kantenCnt As Integer = 0
            Dim goukei As Integer = 0
            ' Totals are requested for the row's Gaki, MiniKbn and subject, with String.Empty and
            ' -1 for the remaining arguments. The code then reads kantenCnt to decide the ratio.
            _TCN.TC.L_TC_KANTEN_MINI.GetHaitenTotal(_TCN, wk.Gaki, wk.MiniKbn, wk.SubjectCd, String.Empty, -1, kantenCnt, goukei)

            If kantenCnt <> -1 Then
                ' HaneiRitsu times 100 is divided by the count; for example, HaneiRitsu 60 and
                ' kantenCnt 3 give 6000 / 3 = 2000. The / operator divides in floating point, and
                ' the result is then stored in OmomiRitu.
                wk.OmomiRitu = (wk.HaneiRitsu * 100) / kantenCnt

            End If
        Next

    End Sub


#End Region
End Class
