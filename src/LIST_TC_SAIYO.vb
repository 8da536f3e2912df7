Option Explicit On

''' <summary>
''' 採用率LISTクラス
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_SAIYO

#Region "構造体"

    ''' <summary>
    ''' Criteria read by Find. Each search method here sets all four fields before calling
    ''' LIST.FindAll, so no value from an earlier search carries over. An empty TeacherId, or -1 in
    ''' a numeric field, means that field is not compared.
    ''' </summary>
    Private Structure FindStructure
        Public TeacherId As String
        Public Nen As Integer
        Public Gaki As Integer
        Public SubjectCd As Integer
    End Structure

#End Region

#Region "プロパティ"

    ''' <summary>
    ''' Holds the rows for the teacher and Nen given at construction. SelectList replaces it
    ''' wholesale, and SetData and SetDataHojobo extend it later. Each row's AddFlg, ModFlg and
    ''' DelFlg tell updateM_SAIYO and Reset what to act on.
    ''' </summary>
    Public Property LIST As List(Of TC_SAIYO) = Nothing
    Private _DB As ComLib.DB.clsDB = Nothing
    Private _FindStructure As FindStructure = Nothing

#End Region

#Region "New"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB _
                 , ByVal prmTeacherId As String _
                 , ByVal prmNen As Integer)

        Try
            ' Stored before SelectList runs, because SelectData reads it both for the query and
            ' for its 読込時に年度を無視 setting. updateM_SAIYO uses it again later.
            _DB = prmDB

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
            ' A new list is created on each load, so rows added or edited before this call are
            ' dropped.
            LIST = New List(Of TC_SAIYO)()
            Using dt As DataTable = SelectData(prmTeacherId, prmNen)

                'レコード分ループ
                For Each dr As DataRow In dt.Rows
                    ' Each database row becomes one TC_SAIYO. Integer columns pass through
                    ' gfncNullDefInt after ToString, while TeacherId and TestCd are kept as
                    ' strings.
                    Dim dat As New TC_SAIYO
                    dat.TeacherId = dr("TeacherId").ToString()
                    dat.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString())
                    dat.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString())
                    dat.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
                    dat.TestCd = dr("TestCd").ToString()
                    dat.IchiritsuFlg = ComShare.clsUtil.gfncNullDefInt(dr("IchiritsuFlg").ToString())
                    dat.PHanFlg = ComShare.clsUtil.gfncNullDefInt(dr("PHanFlg").ToString())
                    dat.POmomiFlg = ComShare.clsUtil.gfncNullDefInt(dr("POmomiFlg").ToString())
                    dat.POmomiRitsu = ComShare.clsUtil.gfncNullDefInt(dr("POmomiRitsu").ToString())
                    dat.NyuryokuKbn = ComShare.clsUtil.gfncNullDefInt(dr("NyuryokuKbn").ToString())
                    dat.KanA = ComShare.clsUtil.gfncNullDefInt(dr("KanA").ToString())
                    dat.KanB = ComShare.clsUtil.gfncNullDefInt(dr("KanB").ToString())
                    dat.KanC = ComShare.clsUtil.gfncNullDefInt(dr("KanC").ToString())
                    dat.Manten = ComShare.clsUtil.gfncNullDefInt(dr("Manten").ToString())
                    dat.Omomi = ComShare.clsUtil.gfncNullDefInt(dr("Omomi").ToString())
                    dat.VHanFlg = ComShare.clsUtil.gfncNullDefInt(dr("VHanFlg").ToString())
                    dat.HojoboGengo = ComShare.clsUtil.gfncNullDefInt(dr("HojoboGengo").ToString())
                    dat.VOmomiFlg = ComShare.clsUtil.gfncNullDefInt(dr("VOmomiFlg").ToString())
                    dat.VOmomiRitsu = ComShare.clsUtil.gfncNullDefInt(dr("VOmomiRitsu").ToString())
                    ' A stored HojoboGengo of -1 is turned into 1, so code reading the list never
                    ' sees -1 here. Any other value, including 0, is kept as read.
                    If dat.HojoboGengo = -1 Then
                        dat.HojoboGengo = 1  '-1の時は1
                    End If

                    ' Loaded rows start with AddFlg and ModFlg at 0. Reset relies on AddFlg = 1 to
                    ' tell rows appended later from rows that came from the table.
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
    ''' 採用率データテーブル取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SelectData(prmTeacherId As String, prmNen As Integer) As DataTable
        ' Builds the query text line by line. The function result stays Nothing until Fill
        ' returns, and any failure is rethrown up to the constructor.
        Dim StrSQL As New System.Text.StringBuilder

        Try
            SelectData = Nothing
            StrSQL.AppendLine(" SELECT ")
            StrSQL.AppendLine("      TeacherId ")
            StrSQL.AppendLine("     ,Nen ")
            StrSQL.AppendLine("     ,Gaki ")
            StrSQL.AppendLine("     ,SubjectCd ")
            StrSQL.AppendLine("     ,TestCd ")
            StrSQL.AppendLine("     ,IchiritsuFlg ")
            StrSQL.AppendLine("     ,PHanFlg ")
            StrSQL.AppendLine("     ,POmomiFlg ")
            StrSQL.AppendLine("     ,POmomiRitsu ")
            StrSQL.AppendLine("     ,NyuryokuKbn ")
            StrSQL.AppendLine("     ,KanA ")
            StrSQL.AppendLine("     ,KanB ")
            StrSQL.AppendLine("     ,KanC ")
            StrSQL.AppendLine("     ,Manten ")
            StrSQL.AppendLine("     ,Omomi ")
            StrSQL.AppendLine("     ,VHanFlg ")
            StrSQL.AppendLine("     ,HojoboGengo ")
            StrSQL.AppendLine("     ,VOmomiFlg ")
            StrSQL.AppendLine("     ,VOmomiRitsu ")
            StrSQL.AppendLine(" FROM ")
            StrSQL.AppendLine("     M_SAIYO ")
            StrSQL.AppendLine(" WHERE ")
            ' 0 = 0 is always true, so each optional filter below can begin with AND whether or
            ' not an earlier one was added. With no filters, every row of M_SAIYO is read.
            StrSQL.AppendLine("     0 = 0 ")
            '講師指定の時
            If Not String.IsNullOrEmpty(prmTeacherId) Then
                StrSQL.AppendLine(" AND ")
                ' The teacher filter is added only for a non-empty id; Nothing or an empty string
                ' loads rows for every teacher. The id is passed through gfncNullCnvStr before
                ' being joined into the text.
                StrSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            End If
            '年度を無視しない時
            If _DB.読込時に年度を無視 = False Then
                StrSQL.AppendLine(" AND ")
                StrSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString()))
            End If
            '年指定の時
            If prmNen <> -1 Then
                StrSQL.AppendLine(" AND ")
                StrSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))
            End If
            ' Ordering by Gaki, then SubjectCd, sets the initial list order. FindData returns the
            ' first match in that order when Gaki is a wildcard.
            StrSQL.AppendLine(" ORDER BY ")
            StrSQL.AppendLine("      Gaki ")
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
    Public Function FindList(prmGaki As Integer) As List(Of TC_SAIYO)
        Try
            ' Passing -1 as the subject makes Find skip the subject test, so every row of the
            ' given Gaki is returned. Passing -1 for prmGaki as well returns the whole list.
            Return FindList(prmGaki, -1)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(prmGaki As Integer, prmSubjectCd As Integer) As List(Of TC_SAIYO)
        Try
            With _FindStructure
                ' TeacherId and Nen are set to their wildcard values, so only Gaki and SubjectCd
                ' narrow the result. FindAll returns a new list holding the same row objects, so
                ' editing its items changes LIST.
                .TeacherId = String.Empty
                .Nen = -1
                .Gaki = prmGaki
                .SubjectCd = prmSubjectCd
            End With

            FindList = LIST.FindAll(AddressOf Find)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索(教科指定)
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindData(prmGaki As Integer, prmSubjectCd As Integer) As TC_SAIYO
        Try
            With _FindStructure
                .TeacherId = String.Empty
                .Nen = -1
                .Gaki = prmGaki
                .SubjectCd = prmSubjectCd
            End With

            ' When nothing matches, a new empty TC_SAIYO is returned instead of Nothing, and it is
            ' not added to LIST. When several rows match, only the first in list order is
            ' returned.
            Dim lst As List(Of TC_SAIYO) = LIST.FindAll(AddressOf Find)
            If lst.Count = 0 Then
                FindData = New TC_SAIYO()
            Else
                FindData = lst.Item(0)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索(年度、講師指定)
    ''' </summary>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmNen"></param>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindData(prmTeacherId As String, prmNen As Integer, prmGaki As Integer, prmSubjectCd As Integer) As TC_SAIYO
        Try
            ' All four criteria come from the caller here. String.Empty or -1 still act as
            ' wildcards; GetJunkyo relies on this when it passes String.Empty for the teacher.
            With _FindStructure
                .TeacherId = prmTeacherId
                .Nen = prmNen
                .Gaki = prmGaki
                .SubjectCd = prmSubjectCd
            End With

            Dim lst As List(Of TC_SAIYO) = LIST.FindAll(AddressOf Find)
            If lst.Count = 0 Then
                FindData = New TC_SAIYO()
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
    Private Function Find(x As TC_SAIYO) As Boolean
        Try
            With _FindStructure
                ' A row is rejected as soon as any criterion that is set differs from it; wildcard
                ' fields are ignored. Example: criteria Gaki = 2 and SubjectCd = -1 keep rows with
                ' Gaki 2 of any subject, while a row with Gaki 3 fails on the Gaki test.
                If (x.TeacherId <> .TeacherId AndAlso Not String.IsNullOrEmpty(.TeacherId)) OrElse
               (x.Nen <> .Nen AndAlso .Nen <> -1) OrElse
               (x.Gaki <> .Gaki AndAlso .Gaki <> -1) OrElse
               (x.SubjectCd <> .SubjectCd AndAlso .SubjectCd <> -1) Then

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
    ''' データセット(採用): matches on the row's TeacherId, Nen, Gaki and SubjectCd; an empty
    ''' TeacherId or -1 in the row matches any.
    ''' </summary>
    ''' <param name="prmDAT"></param>
    ''' <remarks></remarks>
    Public Sub SetData(prmDAT As TC_SAIYO)

        ' The incoming row's own key fields become the criteria. A matching row is updated in
        ' place through CopyProperty. Otherwise the object itself, not a copy, is appended with
        ' AddFlg = 1 and stays at the end until Sort runs.
        With _FindStructure
            .TeacherId = prmDAT.TeacherId
            .Nen = prmDAT.Nen
            .Gaki = prmDAT.Gaki
            .SubjectCd = prmDAT.SubjectCd

            Dim lst As List(Of TC_SAIYO) = LIST.FindAll(AddressOf Find)
            If lst.Count = 0 Then
                prmDAT.AddFlg = 1
                LIST.Add(prmDAT)
            Else
                lst.Item(0).CopyProperty(prmDAT)
            End If

        End With

    End Sub

    ''' <summary>
    ''' データセット(補助簿): matches as SetData does.
    ''' </summary>
    ''' <param name="prmDAT"></param>
    ''' <remarks></remarks>
    Public Sub SetDataHojobo(prmDAT As TC_SAIYO, prmNyuuryokuKbn As Boolean, prmOmomi As Boolean)

        With _FindStructure
            .TeacherId = prmDAT.TeacherId
            .Nen = prmDAT.Nen
            .Gaki = prmDAT.Gaki
            .SubjectCd = prmDAT.SubjectCd

            Dim lst As List(Of TC_SAIYO) = LIST.FindAll(AddressOf Find)
            ' With no match, the row is appended with its TestCd cleared and AddFlg = 1.
            If lst.Count = 0 Then
                '補助簿で追加はしない
                prmDAT.TestCd = String.Empty
                prmDAT.AddFlg = 1
                LIST.Add(prmDAT)
            Else
                ' On a match, only the groups chosen by the two flags are copied. prmNyuuryokuKbn
                ' covers NyuryokuKbn, KanA to KanC and Manten; prmOmomi covers Omomi. DelFlg is
                ' copied in every case, so passing 0 also clears an earlier delete mark.
                If prmNyuuryokuKbn Then
                    lst.Item(0).NyuryokuKbn = prmDAT.NyuryokuKbn
                    lst.Item(0).KanA = prmDAT.KanA
                    lst.Item(0).KanB = prmDAT.KanB
                    lst.Item(0).KanC = prmDAT.KanC
                    lst.Item(0).Manten = prmDAT.Manten
                End If
                If prmOmomi Then
                    lst.Item(0).Omomi = prmDAT.Omomi
                End If
                lst.Item(0).DelFlg = prmDAT.DelFlg
            End If

        End With

    End Sub

#End Region

#Region "UPDATE"

    ''' <summary>
    ''' Writes every row through its own updateM_SAIYO and then drops rows marked DelFlg = 1 from
    ''' memory. The list is re-sorted afterwards, so rows appended by SetData move into their place.
    ''' </summary>
    Public Sub updateM_SAIYO()

        Try
            Dim i As Integer
            ' Walking from the last index down lets RemoveAt run inside the loop without skipping
            ' the element that shifts into the removed slot. Each row is written before its DelFlg
            ' is checked, so deleted rows still go through the database call first.
            For i = LIST.Count - 1 To 0 Step -1
                LIST(i).updateM_SAIYO(_DB)
                If LIST(i).DelFlg = 1 Then
                    LIST.RemoveAt(i)
                End If
            Next


            'ソート
            Sort()

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "ソート"
    ''' <summary>
    ''' Exchange sort in place. For each position i, every later j is compared, and the two are
    ''' swapped whenever the TC_SAIYO &gt; operator finds LIST(i) greater. After pass i, position i
    ''' holds the smallest remaining row; cost grows with the square of the row count.
    ''' </summary>
    Private Sub Sort()
        Dim i As Integer
        Dim j As Integer
        Dim first As TC_SAIYO
        Dim second As TC_SAIYO

        For i = 0 To LIST.Count - 1
            For j = i + 1 To LIST.Count - 1
                first = LIST(i)
                second = LIST(j)
                If first > second Then
                    LIST(i) = second
                    LIST(j) = first
                End If
            Next

        Next
    End Sub
#End Region

#Region "その他"

    ''' <summary>
    ''' 削除フラグをセット
    ''' </summary>
    ''' <param name="blnGaki"></param>
    ''' <remarks></remarks>
    Public Sub SetDeleteFlag(blnGaki() As Boolean, prmSubjectCd As Integer)

        ' FindList(-1, prmSubjectCd) gives every row of the subject across all Gaki. blnGaki is
        ' indexed by Gaki - 1, so a row with Gaki 1 reads blnGaki(0), and the array needs an
        ' element for each Gaki present or indexing throws. Marked rows stay in LIST until
        ' updateM_SAIYO removes them.
        For Each wk As TC_SAIYO In FindList(-1, prmSubjectCd)
            If blnGaki(wk.Gaki - 1) Then    '学期は１からはじまります
                wk.DelFlg = 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' 取消
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        ' Rows added since loading are removed. For the other rows, only IchiritsuFlg is restored
        ' from OriginalIchiritsuFlg, and ModFlg and DelFlg are cleared; other fields changed by
        ' SetData keep their new values. The loop runs backwards for the same RemoveAt reason as
        ' in updateM_SAIYO.
        Dim i As Integer
        For i = LIST.Count - 1 To 0 Step -1
            If LIST(i).AddFlg = 1 Then
                LIST.RemoveAt(i)
            Else
                LIST(i).IchiritsuFlg = LIST(i).OriginalIchiritsuFlg
                LIST(i).ModFlg = 0
                LIST(i).DelFlg = 0
            End If
        Next

        Sort()

    End Sub

    ''' <summary>
    ''' 診断テストコードを取得
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSindanTestCd(prmGaki As Integer, prmSubjectCd As Integer) As String
        ' For Gaki 9 or 0, the result stays empty whenever the Gaki-1 row for the subject has no
        ' TestCd.
        GetSindanTestCd = String.Empty

        Select Case prmGaki
            Case 9, 0
                '全体の時は適正が入力されていれば１学期の値を設定

                Dim dat As TC_SAIYO = FindData(1, prmSubjectCd)
                If Not String.IsNullOrEmpty(dat.TestCd) Then
                    If prmGaki = 9 Then
                        ' The code is built from the global G_Nen and the subject, not from the
                        ' stored TestCd. For example, G_Nen 2 and subject 3 give "23", and for
                        ' Gaki 0 the "0" prefix gives "023".
                        GetSindanTestCd = ComShare.GL.clsGlobal.G_Nen.ToString() & prmSubjectCd.ToString()
                    Else
                        '模試データを優先にするため固定値'０'をつける
                        GetSindanTestCd = "0" & ComShare.GL.clsGlobal.G_Nen.ToString() & prmSubjectCd.ToString()
                    End If
                End If

            Case Else
                ' Any other Gaki returns the stored TestCd of the first matching row, unchanged.
                Dim dat As TC_SAIYO = FindData(prmGaki, prmSubjectCd)
                GetSindanTestCd = dat.TestCd

        End Select

    End Function

    ''' <summary>
    ''' 順境を取得する
    ''' </summary>
    ''' <param name="prmFX"></param>
    ''' <param name="prmGakisei"></param>
    ''' <param name="prmNen"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetJunkyo(prmFX As ComTangen.FX _
                            , prmGakisei As Integer _
                            , prmNen As Integer _
                            , prmSubjectCd As Integer) As ComClass.JD_SYUUAN_JUNKYO

        ' Loops over the Gaki of prmGakisei in the order FindList returns them and stops at the
        ' first whose row for prmNen and the subject has a TestCd. That test's JunkyoCd and
        ' SyubetsuCd, plus a ChiikiFlg of 1 or 0 from Is地域版, make up the result.
        Dim jd As New ComClass.JD_SYUUAN_JUNKYO()
        For Each dat As ComSys.SY_GAKI In ComDB.DBGlobal.G_SY.L_SY_GAKI.FindList(prmGakisei)
            Dim wk As TC_SAIYO = FindData(String.Empty, prmNen, dat.Gaki, prmSubjectCd)
            Dim tt As ComTangen.FX_TEST
            If String.IsNullOrEmpty(wk.TestCd) = True Then
            Else
                ' The test is looked up in prmFX by the global G_Nendo and the stored TestCd.
                tt = prmFX.L_FX_TEST.FindData(ComShare.GL.clsGlobal.G_Nendo, wk.TestCd)
                jd = New ComClass.JD_SYUUAN_JUNKYO
                If ComShare.clsUtil.Is地域版(tt.JunkyoCd) Then
                    jd.ChiikiFlg = 1
                Else
                    jd.ChiikiFlg = 0
                End If
                jd.JunkyoCd = tt.JunkyoCd
                jd.SyubetsuCd = tt.SyubetsuCd
                Return jd
            End If
        Next

        ' Nothing is returned when no Gaki has a TestCd, so callers must handle a null result.
        Return Nothing
    End Function


#End Region
End Class
