' Keeps one teacher's evaluation texts per subject and kanten for a grade, and tracks which
' entries need writing back. The constructor loads M_HYOKA rows for the teacher, the global school
' year and the grade. SetData then adds or overwrites entries, and updateM_HYOKA hands each entry
' to its own update routine and drops those flagged as deleted. Searches share the _FindStructure
' criteria with the Find predicate, where -1 matches any value. GetKantenHyoka falls back to a
' format master text when no evaluation is stored.
Imports System.Text

Public Class LIST_TC_HYOKA
    ''' <summary>
    ''' リスト
    ''' </summary>
    ''' <remarks></remarks>
    Public Property LIST As List(Of TC_HYOKA)
    ''' <summary>
    ''' Read by SelectData and updateM_HYOKA, so both depend on the DB given to the constructor.
    ''' </summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(prmDB As ComLib.DB.clsDB, prmTeacherId As String, prmNen As Integer)
        Try
            _DB = prmDB
            SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' リスト作成
    ''' </summary>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmNen"></param>
    ''' <remarks></remarks>
    Private Sub SelectList(prmTeacherId As String, prmNen As Integer)
        Try
            LIST = New List(Of TC_HYOKA)
            Using tbl As DataTable = SelectData(prmTeacherId, prmNen)
                For Each row As DataRow In tbl.Rows
                    Dim dat As New TC_HYOKA
                    dat.TeacherId = row.Item("TeacherId").ToString
                    dat.Nen = ComShare.clsUtil.gfncNullDefInt(row.Item("Nen").ToString)
                    dat.SubjectCd = ComShare.clsUtil.gfncNullDefInt(row.Item("SubjectCd").ToString)
                    dat.KantenCd = ComShare.clsUtil.gfncNullDefInt(row.Item("KantenCd").ToString)
                    dat.HyokaKanten = row.Item("HyokaKanten").ToString
                    ' Rows read from the table start with AddFlg and ModFlg at 0; only SetData
                    ' marks an added entry with AddFlg 1.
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
    ''' データ取得
    ''' </summary>
    ''' <param name="prmTeacherId"></param>
    ''' <param name="prmNen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SelectData(prmTeacherId As String, prmNen As Integer) As DataTable

        Try
            Dim tbl As DataTable = Nothing
            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      TeacherId")
            SQL.AppendLine("     ,Nen")
            SQL.AppendLine("     ,SubjectCd")
            SQL.AppendLine("     ,KantenCd")
            SQL.AppendLine("     ,HyokaKanten")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_HYOKA ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            SQL.AppendLine(" AND ")
            ' The school year is taken from the global G_Nendo at load time.
            SQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString))
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      SubjectCd ")
            SQL.AppendLine("     ,KantenCd ")

            tbl = _DB.Fill(SQL.ToString)

            Return tbl

        Catch ex As Exception

            Throw

        End Try

    End Function
    ''' <summary>
    ''' 科目ごとに抽出
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(prmSubjectCd As Integer) As List(Of TC_HYOKA)
        Try
            _FindStructure.SubjectCd = prmSubjectCd
            ' KantenCd -1 is the wildcard in Find, so every kanten of the subject is returned in
            ' load order (SubjectCd, then KantenCd).
            _FindStructure.KantenCd = -1
            Return LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' データを 1 件取り出す
    ''' </summary>
    ''' <param name="prmSubjectCd"></param>
    ''' <param name="prmKantenCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindData(prmSubjectCd As Integer, prmKantenCd As Integer) As TC_HYOKA
        Try
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.KantenCd = prmKantenCd
            Dim L_DAT As List(Of TC_HYOKA) = LIST.FindAll(AddressOf Find)
            ' A miss returns a fresh object that is not added to LIST. Otherwise the first match
            ' is returned.
            If L_DAT.Count = 0 Then
                Return New TC_HYOKA
            Else
                Return L_DAT(0)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' 検索条件に合うデータ取り出し
    ''' </summary>
    ''' <param name="x"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Find(x As TC_HYOKA) As Boolean
        Try
            If (((x.SubjectCd = _FindStructure.SubjectCd) OrElse (_FindStructure.SubjectCd = -1)) AndAlso _
                ((x.KantenCd = _FindStructure.KantenCd) OrElse (_FindStructure.KantenCd = -1))) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' 検索用構造体
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure FindStructure
        Dim SubjectCd As Integer
        Dim KantenCd As Integer
    End Structure
    ''' <summary>
    ''' Criteria written by FindList, FindData and SetData just before each FindAll.
    ''' </summary>
    Private _FindStructure As FindStructure
    ''' <summary>
    ''' データを設定する
    ''' </summary>
    ''' <param name="prmDAT"></param>
    ''' <remarks></remarks>
    Public Sub SetData(prmDAT As TC_HYOKA)
        _FindStructure.SubjectCd = prmDAT.SubjectCd
        _FindStructure.KantenCd = prmDAT.KantenCd
        Dim L_DAT As List(Of TC_HYOKA) = LIST.FindAll(AddressOf Find)
        If L_DAT.Count = 0 Then
            ' When no entry has this SubjectCd and KantenCd, the caller's own object is stored and
            ' marked with AddFlg 1.
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            ' An existing entry is updated in place through CopyProperty and prmDAT itself is not
            ' stored. If there are duplicates, only the first is touched.
            L_DAT(0).CopyProperty(prmDAT)
        End If

    End Sub
    ''' <summary>
    ''' M_HYOKA 更新
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub updateM_HYOKA()
        Try
            ' Iterates backwards so that removing an entry whose DelFlg is 1 after its update does
            ' not skip the next entry.
            For i As Integer = LIST.Count - 1 To 0 Step -1
                LIST(i).updateM_HYOKA(_DB)
                If LIST(i).DelFlg = 1 Then LIST.RemoveAt(i)
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' 感想作文に値をセットする
    ''' </summary>
    ''' <param name="prmTCN">TCNオブジェクト</param>
    ''' <param name="prmSubjectCd">科目CD</param>
    ''' <param name="prmKantenCd">観点CD</param>
    ''' <param name="prmL_FX_HYOKA">フォーマット評価テキストマスタ オブジェクト</param>
    ''' <remarks>自動所見 印刷用</remarks>
    Public Function GetKantenHyoka(prmTCN As TCN, prmSubjectCd As Integer, prmKantenCd As Integer, prmL_FX_HYOKA As ComTangen.LIST_FX_HYOKA) As String

        ' The lookup uses prmTCN's L_TC_HYOKA, not this instance's LIST.
        Dim DAT_TC_HYOKA As TC_HYOKA = prmTCN.L_TC_HYOKA.FindData(prmSubjectCd, prmKantenCd)

        '生徒評価データが存在しない場合
        If DAT_TC_HYOKA.KantenCd = -1 Then

            ' A KantenCd of -1 is treated as no stored evaluation. The text then comes from the
            ' format master's KantenNm for the global grade G_Nen and the same subject and kanten.
            ' Only the HyokaKanten of the returned object is set.
            Dim DAT_FX_HYOKA As ComTangen.FX_HYOKA = prmL_FX_HYOKA.FindData(ComShare.GL.clsGlobal.G_Nen, prmSubjectCd, prmKantenCd)

            DAT_TC_HYOKA.HyokaKanten = DAT_FX_HYOKA.KantenNm

        End If
        Return DAT_TC_HYOKA.HyokaKanten
    End Function
End Class
