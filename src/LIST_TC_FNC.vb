''' <summary>
''' Holds the M_SENSEI_FNC rows for the school year in ComShare.GL.clsGlobal.G_Nendo as TC_FNC
''' items, lets callers look them up by teacher and Nen, merge edits into them and write them back.
''' The two-argument constructor fills LIST through SelectList, which copies each row of
''' SelectData's query into a new TC_FNC. The one-argument constructor starts with an empty list.
''' FindList, FindData and SetData first store their criteria in the shared _FindStructure and then
''' pass Find to List.FindAll, so those fields must be set before each search. updateM_SENSEI_FNC
''' passes the stored _DB to every item and then drops the items flagged for deletion.
''' </summary>
Public Class LIST_TC_FNC

    ''' <summary>LIST では</summary>
    Public Property LIST As List(Of TC_FNC)

    ''' <summary>DB情報</summary>
    Dim _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    ''' 表示順設定、行高さ設定、フォント設定
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB)
        '初期処理
        LIST = New List(Of TC_FNC)

        ' Only the connection is kept and no query runs, so LIST stays empty until SetData adds
        ' items; updateM_SENSEI_FNC later writes through this same _DB.
        _DB = prmDB

    End Sub

    ''' <summary>
    '''　特定の教師の表示順設定、行高さ設定、フォント設定を取得
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    ''' <param name="prmTeacherId">対象: 教師ID</param>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String)

        ' _DB must be assigned before SelectList runs, because SelectData queries through it. If
        ' loading fails, the exception leaves the constructor, so the caller never receives a
        ' partly loaded object.
        Try

            '初期処理
            _DB = prmDB

            'データ取得
            SelectList(prmTeacherId)

        Catch ex As Exception

            ' Throw with no argument rethrows the original exception with its stack trace, so the
            ' Catch adds nothing beyond passing the error up.
            Throw

        End Try
    End Sub

    ''' <summary>
    '''　特定の教師の設定を取得
    ''' </summary>
    ''' <param name="prmTeacherId">対象: 教師ID</param>
    Private Sub SelectList(ByVal prmTeacherId As String)

        ' Replacing LIST drops anything held before, so it reflects only this query's rows. A
        ' query that returns no rows leaves an empty list, not Nothing.
        Try

            'Listクリア
            LIST = New List(Of TC_FNC)

            'データの取得
            Using dt As DataTable = SelectData(prmTeacherId)
                'データの反映
                For Each dr As DataRow In dt.Rows

                    ' Each row becomes its own TC_FNC and nothing merges rows that share TeacherId
                    ' and Nen, so duplicates stay as separate items and FindData returns the first
                    ' of them.
                    Dim dat As New TC_FNC

                    '取得データのセット
                    dat.TeacherId = dr("TeacherId").ToString()
                    ' Numeric columns reach ComShare.clsUtil.gfncNullDefInt as text. A NULL column
                    ' arrives as an empty string, since DBNull's ToString returns String.Empty.
                    dat.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                    dat.Mini1Flg = ComShare.clsUtil.gfncNullDefInt(dr("Mini1Flg").ToString)
                    dat.Mini2Flg = ComShare.clsUtil.gfncNullDefInt(dr("Mini2Flg").ToString)
                    dat.MiniRitsu1 = ComShare.clsUtil.gfncNullDefInt(dr("MiniRitsu1").ToString)
                    dat.MiniRitsu2 = ComShare.clsUtil.gfncNullDefInt(dr("MiniRitsu2").ToString)
                    dat.Crt1Flg = ComShare.clsUtil.gfncNullDefInt(dr("Crt1Flg").ToString)
                    dat.Crt2Flg = ComShare.clsUtil.gfncNullDefInt(dr("Crt2Flg").ToString)
                    dat.Crt3Flg = ComShare.clsUtil.gfncNullDefInt(dr("Crt3Flg").ToString)
                    dat.Crt4Flg = ComShare.clsUtil.gfncNullDefInt(dr("Crt4Flg").ToString)
                    dat.Kanisindan = ComShare.clsUtil.gfncNullDefInt(dr("Kanisindan").ToString)
                    dat.KanisindanNen = ComShare.clsUtil.gfncNullDefInt(dr("KanisindanNen").ToString)
                    ' The three display strings are stored as they come, so a NULL column becomes
                    ' an empty string.
                    dat.AHyoji = dr("AHyoji").ToString()
                    dat.BHyoji = dr("BHyoji").ToString()
                    dat.CHyoji = dr("CHyoji").ToString()
                    dat.Syuseki = ComShare.clsUtil.gfncNullDefInt(dr("Syuseki").ToString)
                    dat.AyumiNenkan = ComShare.clsUtil.gfncNullDefInt(dr("AyumiNenkan").ToString)
                    ' The Rader sort and display columns numbered 1 to 5 are assigned only when
                    ' non-empty, so a NULL or empty column leaves the value a new TC_FNC already
                    ' holds rather than overwriting it with an empty string.
                    If Not String.IsNullOrEmpty(dr("RaderSort1").ToString) Then
                        dat.RaderSort1 = dr("RaderSort1").ToString()
                    End If

                    If Not String.IsNullOrEmpty(dr("RaderDisp1").ToString) Then
                        dat.RaderDisp1 = dr("RaderDisp1").ToString()
                    End If

                    If Not String.IsNullOrEmpty(dr("RaderSort5").ToString) Then
                        dat.RaderSort5 = dr("RaderSort5").ToString()
                    End If

                    If Not String.IsNullOrEmpty(dr("RaderDisp5").ToString) Then
                        dat.RaderDisp5 = dr("RaderDisp5").ToString()
                    End If

                    If Not String.IsNullOrEmpty(dr("RaderSort2").ToString) Then
                        dat.RaderSort2 = dr("RaderSort2").ToString()
                    End If

                    If Not String.IsNullOrEmpty(dr("RaderDisp2").ToString) Then
                        dat.RaderDisp2 = dr("RaderDisp2").ToString()
                    End If
                    If Not String.IsNullOrEmpty(dr("RaderSort3").ToString) Then
                        dat.RaderSort3 = dr("RaderSort3").ToString()
                    End If

                    If Not String.IsNullOrEmpty(dr("RaderDisp3").ToString) Then
                        dat.RaderDisp3 = dr("RaderDisp3").ToString()
                    End If
                    If Not String.IsNullOrEmpty(dr("RaderSort4").ToString) Then
                        dat.RaderSort4 = dr("RaderSort4").ToString()
                    End If

                    If Not String.IsNullOrEmpty(dr("RaderDisp4").ToString) Then
                        dat.RaderDisp4 = dr("RaderDisp4").ToString()
                    End If

                    dat.GengoCheck = ComShare.clsUtil.gfncNullDefInt(dr("GengoCheck").ToString)
                    dat.KantenDisp = ComShare.clsUtil.gfncNullDefInt(dr("KantenDisp").ToString)
                    ' Unlike columns 1 to 5, the P1 and P3 Rader columns are assigned
                    ' unconditionally, so a NULL here stores an empty string.
                    dat.RaderSortP1 = dr("RaderSortP1").ToString()
                    dat.RaderDispP1 = dr("RaderDispP1").ToString()
                    dat.RaderSortP3 = dr("RaderSortP3").ToString()
                    dat.RaderDispP3 = dr("RaderDispP3").ToString()
                    dat.GengoCheckP = ComShare.clsUtil.gfncNullDefInt(dr("GengoCheckP").ToString)
                    dat.HyokaDisp = ComShare.clsUtil.gfncNullDefInt(dr("HyokaDisp").ToString)
                    dat.NenkanCheckFlg = ComShare.clsUtil.gfncNullDefInt(dr("NenkanCheckFlg").ToString)
                    dat.NenkanGakusyuFlg = ComShare.clsUtil.gfncNullDefInt(dr("NenkanGakusyuFlg").ToString)
                    dat.NenkanSeikatsuFlg = ComShare.clsUtil.gfncNullDefInt(dr("NenkanSeikatsuFlg").ToString)
                    dat.HojoHyokaFlg = ComShare.clsUtil.gfncNullDefInt(dr("HojoHyokaFlg").ToString)
                    dat.SenkaMode = ComShare.clsUtil.gfncNullDefInt(dr("SenkaMode").ToString)



                    ' Every font-control column, including the numbered Yob ones from 11 to 20,
                    ' goes through the same integer conversion. Each name read here must also
                    ' appear in SelectData's column list, or the DataRow lookup throws for the
                    ' missing name.
                    dat.TokFontControl = ComShare.clsUtil.gfncNullDefInt(dr("TokFontControl").ToString)
                    dat.SouFontControl = ComShare.clsUtil.gfncNullDefInt(dr("SouFontControl").ToString)
                    dat.GaiFontControl = ComShare.clsUtil.gfncNullDefInt(dr("GaiFontControl").ToString)
                    dat.SknFontControl = ComShare.clsUtil.gfncNullDefInt(dr("SknFontControl").ToString)
                    dat.TksFontControl = ComShare.clsUtil.gfncNullDefInt(dr("TksFontControl").ToString)
                    dat.KouFontControl = ComShare.clsUtil.gfncNullDefInt(dr("KouFontControl").ToString)
                    dat.YobFontControl11 = ComShare.clsUtil.gfncNullDefInt(dr("YobFontControl11").ToString)
                    dat.YobFontControl12 = ComShare.clsUtil.gfncNullDefInt(dr("YobFontControl12").ToString)
                    dat.YobFontControl13 = ComShare.clsUtil.gfncNullDefInt(dr("YobFontControl13").ToString)
                    dat.YobFontControl14 = ComShare.clsUtil.gfncNullDefInt(dr("YobFontControl14").ToString)
                    dat.YobFontControl15 = ComShare.clsUtil.gfncNullDefInt(dr("YobFontControl15").ToString)
                    dat.YobFontControl16 = ComShare.clsUtil.gfncNullDefInt(dr("YobFontControl16").ToString)
                    dat.YobFontControl17 = ComShare.clsUtil.gfncNullDefInt(dr("YobFontControl17").ToString)
                    dat.YobFontControl18 = ComShare.clsUtil.gfncNullDefInt(dr("YobFontControl18").ToString)
                    dat.YobFontControl19 = ComShare.clsUtil.gfncNullDefInt(dr("YobFontControl19").ToString)
                    dat.YobFontControl20 = ComShare.clsUtil.gfncNullDefInt(dr("YobFontControl20").ToString)
                    dat.GksFontControl = ComShare.clsUtil.gfncNullDefInt(dr("GksFontControl").ToString)
                    dat.SyuFontControl = ComShare.clsUtil.gfncNullDefInt(dr("SyuFontControl").ToString)
                    dat.DtkFontControl = ComShare.clsUtil.gfncNullDefInt(dr("DtkFontControl").ToString)
                    dat.TkhFontControl = ComShare.clsUtil.gfncNullDefInt(dr("TkhFontControl").ToString)
                    dat.KamokuLoadFlg = ComShare.clsUtil.gfncNullDefInt(dr("KamokuLoadFlg").ToString)

                    ' Rows read from the table start with both flags cleared, which sets them
                    ' apart from items that SetData appends with AddFlg = 1; DelFlg is left as
                    ' TC_FNC starts it.
                    dat.AddFlg = 0
                    dat.ModFlg = 0

                    'リストに追加
                    LIST.Add(dat)

                Next
            End Using

        Catch ex As Exception

            ' The exception is rethrown unchanged, and the Using block has already disposed the
            ' DataTable by then.
            Throw

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' 教師の設定を取得
    ''' </summary>
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable

        Try
            Dim dt As DataTable = Nothing

            ' The column names appended below must stay in step with the names SelectList reads
            ' from each DataRow.
            Dim sbSQL As New System.Text.StringBuilder()

            sbSQL.AppendLine(" SELECT ")
            sbSQL.AppendLine("      TeacherId")
            sbSQL.AppendLine("     ,Nen")
            sbSQL.AppendLine("     ,Mini1Flg")
            sbSQL.AppendLine("     ,Mini2Flg")
            sbSQL.AppendLine("     ,MiniRitsu1")
            sbSQL.AppendLine("     ,MiniRitsu2")
            sbSQL.AppendLine("     ,Crt1Flg")
            sbSQL.AppendLine("     ,Crt2Flg")
            sbSQL.AppendLine("     ,Crt3Flg")
            sbSQL.AppendLine("     ,Crt4Flg")
            sbSQL.AppendLine("     ,Kanisindan")
            sbSQL.AppendLine("     ,KanisindanNen")
            sbSQL.AppendLine("     ,AHyoji")
            sbSQL.AppendLine("     ,BHyoji")
            sbSQL.AppendLine("     ,CHyoji")
            sbSQL.AppendLine("     ,Syuseki")
            sbSQL.AppendLine("     ,AyumiNenkan")
            sbSQL.AppendLine("     ,RaderSort1")
            sbSQL.AppendLine("     ,RaderDisp1")
            sbSQL.AppendLine("     ,RaderSort5")
            sbSQL.AppendLine("     ,RaderDisp5")
            sbSQL.AppendLine("     ,RaderSort2")
            sbSQL.AppendLine("     ,RaderDisp2")
            sbSQL.AppendLine("     ,RaderSort3")
            sbSQL.AppendLine("     ,RaderDisp3")
            sbSQL.AppendLine("     ,RaderSort4")
            sbSQL.AppendLine("     ,RaderDisp4")
            sbSQL.AppendLine("     ,GengoCheck")
            sbSQL.AppendLine("     ,KantenDisp")
            sbSQL.AppendLine("     ,RaderSortP1")
            sbSQL.AppendLine("     ,RaderDispP1")
            sbSQL.AppendLine("     ,RaderSortP3")
            sbSQL.AppendLine("     ,RaderDispP3")
            sbSQL.AppendLine("     ,GengoCheckP")
            sbSQL.AppendLine("     ,HyokaDisp")
            sbSQL.AppendLine("     ,NenkanCheckFlg")
            sbSQL.AppendLine("     ,NenkanGakusyuFlg")
            sbSQL.AppendLine("     ,NenkanSeikatsuFlg")
            sbSQL.AppendLine("     ,HojoHyokaFlg")
            sbSQL.AppendLine("     ,SenkaMode")
            sbSQL.AppendLine("     ,TokFontControl")
            sbSQL.AppendLine("     ,SouFontControl")
            sbSQL.AppendLine("     ,GaiFontControl")
            sbSQL.AppendLine("     ,SknFontControl")
            sbSQL.AppendLine("     ,TksFontControl")
            sbSQL.AppendLine("     ,KouFontControl")
            sbSQL.AppendLine("     ,YobFontControl11")
            sbSQL.AppendLine("     ,YobFontControl12")
            sbSQL.AppendLine("     ,YobFontControl13")
            sbSQL.AppendLine("     ,YobFontControl14")
            sbSQL.AppendLine("     ,YobFontControl15")
            sbSQL.AppendLine("     ,YobFontControl16")
            sbSQL.AppendLine("     ,YobFontControl17")
            sbSQL.AppendLine("     ,YobFontControl18")
            sbSQL.AppendLine("     ,YobFontControl19")
            sbSQL.AppendLine("     ,YobFontControl20")
            sbSQL.AppendLine("     ,GksFontControl")
            sbSQL.AppendLine("     ,SyuFontControl")
            sbSQL.AppendLine("     ,DtkFontControl")
            sbSQL.AppendLine("     ,TkhFontControl")
            sbSQL.AppendLine("     ,KamokuLoadFlg")
            sbSQL.AppendLine(" FROM ")
            sbSQL.AppendLine("     M_SENSEI_FNC ")
            sbSQL.AppendLine(" WHERE ")
            ' 0 = 0 is always true, which lets every real condition below begin with AND.
            sbSQL.AppendLine("     0 = 0 ")
            sbSQL.AppendLine(" AND ")
            ' Rows are limited to one teacher and to the school year held in
            ' ComShare.GL.clsGlobal.G_Nendo, so that global must hold the intended year before the
            ' object is constructed.
            sbSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            sbSQL.AppendLine(" AND ")
            sbSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            ' Sorting by TeacherId and then Nen fixes LIST's order. That order decides the order
            ' FindList returns and which row FindData picks when several rows share a Nen.
            sbSQL.AppendLine(" ORDER BY ")
            sbSQL.AppendLine("      TeacherId ")
            sbSQL.AppendLine("     ,Nen")
            ' The returned table is disposed by SelectList's Using block once its rows have been
            ' copied.
            dt = _DB.Fill(sbSQL.ToString)

            Return dt


        Catch ex As Exception

            Throw

        Finally

        End Try

    End Function

    ''' <summary>
    '''  LISTの中から条件に合致するデータを返す
    ''' </summary>
    ''' <param name="prmTeacherId">教師ID</param>
    ''' <returns>LIST(Of TC_FNC)</returns>
    Public Function FindList(ByVal prmTeacherId As String) As List(Of TC_FNC)
        Try
            ' Nen = -1 is Find's wildcard, so this returns every Nen held for the teacher. An
            ' empty or Nothing prmTeacherId is also a wildcard in Find and returns the whole list.
            _FindStructure.TeacherId = prmTeacherId
            _FindStructure.Nen = -1
            ' FindAll builds a new list in LIST's order, so adding to or removing from the result
            ' leaves LIST unchanged.
            Dim retLIST As List(Of TC_FNC) = LIST.FindAll(AddressOf Find)
            Return retLIST
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' LISTの中から条件に合致する最初のデータを返す
    ''' </summary>
    ''' <param name="prmTeacherId">教師ID</param>
    ''' <param name="prmNen">対象:学年インデックス</param>
    ''' <returns>TC_FNC</returns>
    Public Function FindData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As TC_FNC
        Try

            ' An empty teacher ID is turned away here because Find would treat it as a wildcard
            ' and match any teacher with that Nen.
            If String.IsNullOrEmpty(prmTeacherId) Then

                Return New TC_FNC

            End If

            _FindStructure.TeacherId = prmTeacherId
            _FindStructure.Nen = prmNen
            ' For example, with LIST holding teacher T01 at Nen 1 and Nen 3, FindData("T01", 3)
            ' keeps only the Nen 3 item and returns it, while FindData("T01", 2) gets an empty
            ' result.
            Dim retLIST As List(Of TC_FNC) = LIST.FindAll(AddressOf Find)
            ' A missed search returns a fresh TC_FNC that is not in LIST rather than Nothing, so
            ' changes to it are not written by updateM_SENSEI_FNC unless it is first passed to
            ' SetData.
            If retLIST.Count = 0 Then
                Return New TC_FNC
            Else
                Return retLIST.Item(0)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>検索用構造体</summary>
    Private Structure FindStructure
        ''' <summary>
        ''' In Find, an empty or Nothing TeacherId and a Nen of -1 each mean any value.
        ''' </summary>
        Public TeacherId As String         '教師ID
        Public Nen As Integer         '学年
    End Structure

    ''' <summary>検索用構造体インスタンス</summary>
    Private _FindStructure As FindStructure

    ''' <summary>
    ''' 検索条件に合致するものを返す
    ''' </summary>
    ''' <param name="x">LIST(Of TC_FNC)</param>
    ''' <returns>合致するものを返す</returns>
    Private Function Find(ByVal x As TC_FNC) As Boolean
        Try
            ' Both tests must pass: the teacher matches or the criterion is empty, and the Nen
            ' matches or the criterion is -1. The criteria come from _FindStructure because the
            ' Predicate passed to FindAll receives only the item.
            If x.TeacherId = _FindStructure.TeacherId OrElse String.IsNullOrEmpty(_FindStructure.TeacherId) Then
                If x.Nen = _FindStructure.Nen OrElse _FindStructure.Nen = -1 Then
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' データセット（追加・更新）
    ''' </summary>
    ''' <param name="prmDAT">TC_FNC</param>
    Public Sub SetData(ByVal prmDAT As TC_FNC)

        ' SetData keys on the incoming item's TeacherId and Nen. An empty TeacherId acts as a
        ' wildcard in Find and picks up the first item with that Nen from any teacher.
        _FindStructure.TeacherId = prmDAT.TeacherId
        _FindStructure.Nen = prmDAT.Nen
        Dim prmLIST As List(Of TC_FNC) = LIST.FindAll(AddressOf Find)

        ' When nothing matches, the passed object itself is flagged with AddFlg = 1 and appended.
        ' Otherwise CopyProperty is called on the first match with prmDAT, and prmDAT itself is
        ' not added to LIST.
        If prmLIST.Count = 0 Then
            '該当データがない場合は追加
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            prmLIST.Item(0).CopyProperty(prmDAT)
        End If

    End Sub

    ''' <summary>
    ''' 更新
    ''' </summary>
    Public Sub updateM_SENSEI_FNC()
        Try

            Dim i As Integer
            ' Walking from the last index down keeps RemoveAt from shifting items that are still
            ' to be visited. Each item first writes itself through _DB, and only those whose
            ' DelFlg is 1 after that call leave the list.
            For i = LIST.Count - 1 To 0 Step -1
                LIST(i).updateM_SENSEI_FNC(_DB)
                If LIST(i).DelFlg = 1 Then
                    LIST.RemoveAt(i)
                End If
            Next

        Catch ex As Exception
            ' A failure on one item stops the loop, so items at lower indexes stay unwritten and
            ' remain in LIST.
            Throw
        End Try
    End Sub

End Class
