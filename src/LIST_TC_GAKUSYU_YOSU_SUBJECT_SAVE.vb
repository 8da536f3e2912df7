''' <summary>
''' Holds a per-grade, per-term list of subject name entries for one form name and moves it between
''' the database and the screen. The list is filled in one of three ways: from the joined form
''' tables (loading constructor), from the default table (LoadDefault), or from the rows saved for a
''' form name (LoadData). Save writes the list back by deleting and reinserting every row for that
''' name. FindList, FindListEx and FindData all write criteria into the shared _FindStructure and
''' then run List.FindAll with the Find predicate, where -1 in any criterion matches every value.
''' Because the criteria live in one field, each search must set all three values right before
''' FindAll, and searches on the same instance must not interleave.
''' </summary>
Public Class LIST_TC_GAKUSYU_YOSU_SUBJECT_SAVE
    Public Property LIST As List(Of TC_GAKUSYU_YOSU_SUBJECT_SAVE)
    ''' <summary>
    ''' Set only by the loading constructor and read only by SelectData. LoadDefault, LoadData and
    ''' Save take their own DB, so they still work after the parameterless constructor leaves this
    ''' as Nothing.
    ''' </summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Starts with an empty list so that LoadDefault or LoadData can fill it without any
        ' earlier query.
        LIST = New List(Of TC_GAKUSYU_YOSU_SUBJECT_SAVE)
    End Sub
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB">DB</param>
    ''' <param name="prmTeacherId">教師ID</param>
    ''' <param name="prmNen">学年</param>
    ''' <remarks></remarks>
    Public Sub New(prmDB As ComLib.DB.clsDB, prmTeacherId As String, prmNen As Integer)
        Try
            _DB = prmDB
            ' Loads at once, so the object can be searched as soon as New returns. Any query error
            ' propagates out of the constructor.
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
            ' Replaces LIST rather than clearing it, so a list reference handed out earlier keeps
            ' its old contents.
            LIST = New List(Of TC_GAKUSYU_YOSU_SUBJECT_SAVE)
            Using tbl As DataTable = SelectData(prmTeacherId, prmNen)
                ' One entry per joined row. If M_GAKUSYU_YOSU_SAVE holds several rows for the same
                ' Nen, Gaki and SubjectCd (its select includes KantenCd and KantenSort), each
                ' becomes a separate entry, and FindData later returns the first in
                ' KyokaSort/KantenSort order.
                For Each row As DataRow In tbl.Rows
                    Dim dat As New TC_GAKUSYU_YOSU_SUBJECT_SAVE
                    ' Only TeacherId, SyoshikiMei, Nen, Gaki, SubjectCd and SubjectNm are filled
                    ' here. SubjectNmDef and Yobi1 stay as the new object has them.
                    dat.TeacherId = row.Item("TeacherId").ToString
                    dat.SyoshikiMei = row.Item("SyoshikiMei").ToString
                    dat.Nen = ComShare.clsUtil.gfncNullDefInt(row.Item("Nen").ToString)
                    dat.Gaki = ComShare.clsUtil.gfncNullDefInt(row.Item("Gaki").ToString)
                    dat.SubjectCd = ComShare.clsUtil.gfncNullDefInt(row.Item("SubjectCd").ToString)
                    ' This SubjectNm is column C.Yobi1 under the query's alias, not C.SubjectNm.
                    dat.SubjectNm = row.Item("SubjectNm").ToString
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
            ' Inner joins mean a row appears only when the form master (A), the saved detail (B)
            ' and the saved subject table (C) all match. A subject with no C row for the same form
            ' name, Nen, Gaki and SubjectCd is therefore dropped.
            Dim tbl As DataTable = Nothing
            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      A.TeacherId ")
            SQL.AppendLine("     ,A.SyoshikiMei ")
            SQL.AppendLine("     ,B.Nen ")
            SQL.AppendLine("     ,B.Gaki ")
            SQL.AppendLine("     ,B.SubjectCd ")
            SQL.AppendLine("     ,B.KantenCd ")
            SQL.AppendLine("     ,C.Yobi1 AS SubjectNm ")
            SQL.AppendLine("     ,B.KantenNm ")
            SQL.AppendLine("     ,B.Komoku ")
            SQL.AppendLine("     ,B.KantenFlg ")
            SQL.AppendLine("     ,B.HyojiFlg ")
            SQL.AppendLine("     ,B.KyokaSort ")
            SQL.AppendLine("     ,B.HyouteiFlg ")
            SQL.AppendLine("     ,B.KantenSort ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_SYOSIKI A ")

            SQL.AppendLine(" INNER JOIN ")
            SQL.AppendLine("     M_GAKUSYU_YOSU_SAVE B ")
            SQL.AppendLine(" ON ")
            SQL.AppendLine("     A.SyoshikiMei = B.SyoshikiMei ")

            SQL.AppendLine(" INNER JOIN ")
            SQL.AppendLine("     M_GAKUSYU_YOSU_SUBJECT_SAVE C ")
            SQL.AppendLine(" ON ")
            SQL.AppendLine("     A.SyoshikiMei = C.SyoshikiMei ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.Nen = C.Nen ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.Gaki = C.Gaki ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.SubjectCd = C.SubjectCd ")

            SQL.AppendLine(" WHERE ")
            ' 0 = 0 lets every real condition start with AND.
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     A.TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            SQL.AppendLine(" AND ")
            ' The school year comes from the global G_Nendo rather than from a parameter, so the
            ' result follows that global setting.
            SQL.AppendLine("     A.Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     B.Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString))

            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      A.TeacherId ")
            SQL.AppendLine("     ,A.SyoshikiMei ")
            SQL.AppendLine("     ,B.Nen ")
            SQL.AppendLine("     ,B.Gaki ")
            SQL.AppendLine("     ,B.KyokaSort ")
            SQL.AppendLine("     ,B.KantenSort ")

            ' Runs on _DB, which only the loading constructor sets.
            tbl = _DB.Fill(SQL.ToString)

            Return tbl

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' 学年ごとに取得する（科目）
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(prmGaki As Integer) As List(Of TC_GAKUSYU_YOSU_SUBJECT_SAVE)
        Try
            ' Passes -1 as SubjectCd, the wildcard in Find, and the overload also forces Nen to
            ' -1. For example, FindList(2) returns every entry with Gaki 2 across all Nen and
            ' subjects.
            Return FindList(prmGaki, -1)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' 学年・科目ごとに取得する
    ''' </summary>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindList(prmGaki As Integer, prmSubjectCd As Integer) As List(Of TC_GAKUSYU_YOSU_SUBJECT_SAVE)
        Try
            ' Nen is always a wildcard here, so entries of different grades with the same term and
            ' subject are all returned.
            _FindStructure.Nen = -1
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            ' FindAll builds a new list, so a caller can loop over the result while later searches
            ' reset _FindStructure.
            Return LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fixes Nen and leaves SubjectCd as the wildcard. For example, FindListEx(3, 2) returns every
    ''' subject entry for Nen 3, Gaki 2.
    ''' </summary>
    Public Function FindListEx(prmNen As Integer, prmGaki As Integer) As List(Of TC_GAKUSYU_YOSU_SUBJECT_SAVE)
        Try
            _FindStructure.Nen = prmNen
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = -1
            Return LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' データを 1 件取り出す
    ''' </summary>
    ''' <param name="prmNen"></param>
    ''' <param name="prmGaki"></param>
    ''' <param name="prmSubjectCd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindData(prmNen As Integer, prmGaki As Integer, prmSubjectCd As Integer) As TC_GAKUSYU_YOSU_SUBJECT_SAVE
        Try
            _FindStructure.Nen = prmNen
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            Dim L_DAT As List(Of TC_GAKUSYU_YOSU_SUBJECT_SAVE) = LIST.FindAll(AddressOf Find)
            ' A miss returns a fresh object instead of Nothing, so callers test a field value.
            ' When several entries match, the first in list order is returned.
            If L_DAT.Count = 0 Then
                Return New TC_GAKUSYU_YOSU_SUBJECT_SAVE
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
    Private Function Find(x As TC_GAKUSYU_YOSU_SUBJECT_SAVE) As Boolean
        Try
            ' A criterion of -1 turns that comparison off, so a stored value of -1 can never be
            ' searched for on its own.
            If (((x.Nen = _FindStructure.Nen) OrElse (_FindStructure.Nen = -1)) AndAlso _
                ((x.Gaki = _FindStructure.Gaki) OrElse (_FindStructure.Gaki = -1)) AndAlso _
                ((x.SubjectCd = _FindStructure.SubjectCd) OrElse (_FindStructure.SubjectCd = -1))) Then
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
        Dim Nen As Integer
        Dim Gaki As Integer
        Dim SubjectCd As Integer
    End Structure
    ''' <summary>
    ''' Search criteria shared by every search method and read by Find during FindAll. Each caller
    ''' must set them immediately before its FindAll.
    ''' </summary>
    Private _FindStructure As FindStructure

    ''' <summary>
    ''' Defaultテーブルからコピーする(学年別科目設定[R5/R6学年別用])
    ''' </summary>
    ''' <param name="DB">DB</param>
    ''' <remarks></remarks>
    Public Sub LoadDefault(DB As ComLib.DB.clsDB, Optional prmNen As Integer = -1, Optional prmGaki As Integer = -1)
        '既存データをクリアする
        If prmNen = -1 AndAlso prmGaki = -1 Then
            '年・学期指定なし
            LIST.Clear()
        Else
            'クリア範囲指定あり
            DeleteData(prmNen, prmGaki)
        End If
        ' The clearing above runs outside the Try and uses the same -1 wildcards as the WHERE
        ' below, so the removed range and the reloaded range match. For example, LoadDefault(db,
        ' 3, 2) drops and reloads only Nen 3, Gaki 2, while LoadDefault(db, 3) replaces every term
        ' of Nen 3.
        Try
            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      Nen ")
            SQL.AppendLine("     ,Gaki ")
            SQL.AppendLine("     ,SubjectCd ")
            SQL.AppendLine("     ,SubjectNmDef ")
            SQL.AppendLine("     ,SubjectNm ")
            SQL.AppendLine("     ,Yobi1 ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     S_GAKUSYU_YOSU_SUBJECT_DEFAULT")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            ' A value of -1 leaves out the condition. Any other value is appended as a plain
            ' number.
            If prmNen <> -1 Then
                SQL.AppendLine(" AND")
                SQL.AppendLine("     Nen = " & prmNen.ToString)
            End If
            If prmGaki <> -1 Then
                SQL.AppendLine(" AND")
                SQL.AppendLine("     Gaki = " & prmGaki.ToString)
            End If
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      Nen ")
            SQL.AppendLine("     ,Gaki ")

            Using tbl As DataTable = DB.Fill(SQL.ToString)
                '読込んだデータをセット
                For Each row As DataRow In tbl.Rows
                    ' Default rows carry no TeacherId or SyoshikiMei; Save supplies the form name
                    ' when writing.
                    Dim dat As New TC_GAKUSYU_YOSU_SUBJECT_SAVE
                    '明細行のループ
                    dat.Nen = ComShare.clsUtil.gfncNullDefInt(row.Item("Nen").ToString)      '年
                    dat.Gaki = ComShare.clsUtil.gfncNullDefInt(row.Item("Gaki").ToString)    '学期
                    dat.SubjectCd = ComShare.clsUtil.gfncNullDefInt(row.Item("SubjectCd").ToString)  '科目CD
                    dat.SubjectNmDef = row.Item("SubjectNmDef").ToString                     'デフォルト科目名
                    dat.SubjectNm = row.Item("SubjectNm").ToString                           '科目名
                    dat.Yobi1 = row.Item("Yobi1").ToString                                   '備考1
                    ' New rows go after whatever DeleteData left in place, so after a partial
                    ' reload LIST is no longer in Nen/Gaki order.
                    LIST.Add(dat)
                Next
            End Using

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' マスタ防已外ールテーブルからコピーする（保存されたデータをコピー）
    ''' </summary>
    ''' <param name="DB">DB</param>
    ''' <remarks></remarks>
    Public Sub LoadData(DB As ComLib.DB.clsDB, strSyoshikiMei As String)
        'クリア範囲指定なし

        '既存データをクリアする
        LIST.Clear()

        ' Unlike LoadDefault, this always replaces the whole list; there is no range option.
        Try
            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      Nen ")
            SQL.AppendLine("     ,Gaki ")
            SQL.AppendLine("     ,SubjectCd ")
            SQL.AppendLine("     ,SubjectNmDef ")
            SQL.AppendLine("     ,SubjectNm ")
            SQL.AppendLine("     ,Yobi1 ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_GAKUSYU_YOSU_SUBJECT_SAVE")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND")
            ' Doubling single quotes keeps the name inside one SQL string literal.
            SQL.AppendLine("     SyoshikiMei = '" & Replace(strSyoshikiMei, "'", "''") & "'")
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      Nen ")
            SQL.AppendLine("     ,Gaki ")
            SQL.AppendLine("     ,SubjectCd ")

            Using tbl As DataTable = DB.Fill(SQL.ToString)
                '読込んだデータをセット
                For Each row As DataRow In tbl.Rows
                    Dim dat As New TC_GAKUSYU_YOSU_SUBJECT_SAVE
                    '明細行のループ
                    dat.Nen = ComShare.clsUtil.gfncNullDefInt(row.Item("Nen").ToString)
                    dat.Gaki = ComShare.clsUtil.gfncNullDefInt(row.Item("Gaki").ToString)
                    dat.SubjectCd = ComShare.clsUtil.gfncNullDefInt(row.Item("SubjectCd").ToString)

                    dat.SubjectNmDef = row.Item("SubjectNmDef").ToString
                    dat.SubjectNm = row.Item("SubjectNm").ToString
                    dat.Yobi1 = row.Item("Yobi1").ToString
                    LIST.Add(dat)
                Next
            End Using

        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' データの削除（範囲指定あり）
    ''' </summary>
    ''' <param name="prmNen"></param>
    ''' <param name="prmGaki"></param>
    ''' <remarks></remarks>
    Private Sub DeleteData(prmNen As Integer, prmGaki As Integer)
        ' Walks backwards so RemoveAt never shifts an entry that has not been visited yet. Either
        ' argument set to -1 matches all values, so DeleteData(-1, -1) would empty the list.
        For i As Integer = LIST.Count - 1 To 0 Step -1
            If ((LIST(i).Nen = prmNen OrElse prmNen = -1) AndAlso _
                (LIST(i).Gaki = prmGaki OrElse prmGaki = -1)) Then
                LIST.RemoveAt(i)
            End If
        Next
    End Sub
    ''' <summary>
    ''' 前学期からコピー
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CopyPreviousGaki(prmNen As Integer, prmGaki As Integer)
        ' FindListEx returns its own list before the loop starts. The FindData call inside can
        ' therefore reset the search criteria without disturbing the iteration. When the previous
        ' term has no row, FindData returns a new blank object with Nen -1 and the current name is
        ' kept.
        ' One example is prmGaki = 1, which looks up Gaki 0.
        For Each dat As TC_GAKUSYU_YOSU_SUBJECT_SAVE In FindListEx(prmNen, prmGaki)
            '現在の学期より前の学期を取得
            Dim BackDat As TC_GAKUSYU_YOSU_SUBJECT_SAVE = FindData(prmNen, prmGaki - 1, dat.SubjectCd)
            ' Only SubjectNm is taken from the previous term; SubjectNmDef and Yobi1 stay as they
            ' were.
            If BackDat.Nen <> -1 Then dat.SubjectNm = BackDat.SubjectNm
        Next
    End Sub

    ''' <summary>
    ''' リストの内容をDBに保存する
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    ''' <remarks>下書き保存、印刷処理で使用</remarks>
    Public Sub Save(prmDB As ComLib.DB.clsDB, strSyoshikiMei As String)

        '既存データ削除
        Try
            ' Removes every saved row for the form name before reinserting the whole list, so
            ' entries dropped from LIST also disappear from the table.
            Dim SQL As New System.Text.StringBuilder
            With SQL
                .AppendLine(" DELETE FROM M_GAKUSYU_YOSU_SUBJECT_SAVE")
                .AppendLine(" WHERE")
                .AppendLine("     0 = 0")
                .AppendLine(" AND")
                .AppendLine("     SyoshikiMei = '" & Replace(strSyoshikiMei, "'", "''") & "'")
            End With
            prmDB.Execute(SQL.ToString, False)
        Catch ex As Exception
            Throw
        End Try
        'データ登録
        Try
            ' If an insert throws, the delete and any earlier inserts have already been sent.
            ' Whether they persist depends on prmDB's transaction handling, which this method does
            ' not manage.
            For Each dat As TC_GAKUSYU_YOSU_SUBJECT_SAVE In LIST
                Dim SQL As New System.Text.StringBuilder
                With SQL
                    .AppendLine(" INSERT INTO M_GAKUSYU_YOSU_SUBJECT_SAVE (")
                    .AppendLine("      SyoshikiMei")
                    .AppendLine("     ,Nen ")
                    .AppendLine("     ,Gaki ")
                    .AppendLine("     ,SubjectCd ")
                    .AppendLine("     ,SubjectNmDef ")
                    .AppendLine("     ,SubjectNm ")
                    .AppendLine("     ,Yobi1 ")
                    .AppendLine(") VALUES (")

                    ' Every row is written under strSyoshikiMei, whatever SyoshikiMei the entry
                    ' itself holds.
                    .AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(strSyoshikiMei))
                    .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(dat.Nen.ToString))
                    .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(dat.Gaki.ToString))
                    .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(dat.SubjectCd.ToString))
                    .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(dat.SubjectNmDef))
                    .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(dat.SubjectNm))
                    .AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(dat.Yobi1))
                    .AppendLine(" )")
                End With
                prmDB.Execute(SQL.ToString, False)

            Next
        Catch ex As Exception
            Throw
        End Try

    End Sub
End Class
