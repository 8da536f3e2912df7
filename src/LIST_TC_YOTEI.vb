' Loads the M_YOTEI schedule rows for one teacher id and the current Nendo into LIST, lets callers
' look them up by date or month, change them in memory, and writes them back. Each constructor
' that takes a teacher id fills LIST through SelectList, which reads rows with SelectData. For the
' "ZENKO" id with no rows, SelectList instead adds the default holidays plus a "00000000" entry
' and saves them at once. SetData and SetDeleteFlag only set ModFlg, AddFlg or DelFlg, and only
' updateM_YOTEI and SetZenkoOpenFlag write anything. The _DB and _ClassId values set at
' construction are reused by updateM_YOTEI and Reload.
Imports ComShare
Imports ComShare.CS

Public Class LIST_TC_YOTEI
    ''' <summary>コレクション</summary>
    Public Property LIST As List(Of TC_YOTEI)

    ''' <summary>DB</summary>
    Private _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>検索用構造体</summary>
    Private Structure FindStructure
        ''' <summary>日付</summary>
        Public datDate As String
    End Structure

    ''' <summary>検索キー</summary>
    Private _FindStructure As New FindStructure

    ''' <summary>クラスID</summary>
    Private _ClassId As String = String.Empty

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB)

        ' LIST starts empty and _ClassId stays empty, and no query runs, so the caller fills LIST
        ' through SetData or Reload.
        LIST = New List(Of TC_YOTEI)

        '' DBオブジェクト
        _DB = prmDB

    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String)

        ' When the teacher kind matches the 講師 id, the query is narrowed to G_ClassId and that id
        ' is kept for later saves. Any other kind gets an empty class id, which drops the ClassId
        ' condition in SelectData.
        LIST = New List(Of TC_YOTEI)

        '' DBオブジェクト
        _DB = prmDB
        '' データ取得
        If (GL.clsGlobal.G_TeacherKbn.ToString() = InputCharTypeExtend.ToID(clsCst.先生区分.講師)) Then
            '' 講師データ？ならクラスは"自校"
            _ClassId = GL.clsGlobal.G_ClassId
            SelectList(prmTeacherId, GL.clsGlobal.G_ClassId)
        Else
            _ClassId = String.Empty
            SelectList(prmTeacherId, String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmClassId As String)
        ' LIST is not created here because SelectList assigns a fresh list before filling it. An
        ' empty prmClassId means the query has no ClassId condition.
        Try
            '' DBオブジェクト
            _DB = prmDB
            '' クラスID
            _ClassId = prmClassId
            '' データ取得
            SelectList(prmTeacherId, prmClassId)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データベースから予定の情報を取得する
    ''' </summary>
    ''' <param name="prmTeacherId"></param>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmClassId As String)
        Try
            ' Replacing LIST rather than adding to it drops every unsaved edit, so Reload discards
            ' pending changes. Rows read from the database start with AddFlg and ModFlg 0, unlike
            ' the entries added below, which carry AddFlg 1.
            LIST = New List(Of TC_YOTEI)
            Using tbl As DataTable = SelectData(prmTeacherId, prmClassId)
                '   プロパティにセット
                For Each dr As DataRow In tbl.Rows
                    Dim DAT As New TC_YOTEI
                    DAT.TeacherId = dr("TeacherId").ToString()
                    DAT.ClassId = dr("ClassId").ToString()
                    ' KyujitsuFlg arrives as NULL for any stored value other than 0 or 1 because
                    ' of the CASE in SelectData.
                    DAT.Nendo = clsUtil.gfncNullDefInt(dr("Nendo").ToString())
                    DAT.Nen = clsUtil.gfncNullDefInt(dr("Nen").ToString())
                    DAT.datDate = dr("Date").ToString()
                    DAT.Yotei = dr("Yotei").ToString()
                    DAT.KyujitsuFlg = clsUtil.gfncNullDefInt(dr("KyujitsuFlg").ToString())
                    DAT.AddFlg = 0
                    DAT.ModFlg = 0
                    LIST.Add(DAT)
                Next
            End Using

            '' 全校予定はデータがなければ既定の祭日から作成する
            If (prmTeacherId = "ZENKO") AndAlso (LIST.Count = 0) Then
                ' This runs only for the "ZENKO" id and only when the query returned nothing. Each
                ' default holiday becomes a Nen 0 entry for the current Nendo with KyujitsuFlg 1,
                ' and its date is written as yyyyMMdd to match the text the other methods compare
                ' against.
                For Each D As ComSys.SY_DEFAULT_SAIJITSU In ComDB.DBGlobal.G_SY.L_SY_DEFAULT_SAIJITSU.LIST
                    Dim d_dat As New TC_YOTEI
                    d_dat.TeacherId = "ZENKO"
                    d_dat.ClassId = String.Empty
                    d_dat.Nendo = GL.clsGlobal.G_Nendo
                    d_dat.Nen = 0
                    d_dat.datDate = D.SaijitsuDate.ToString("yyyyMMdd")
                    d_dat.Yotei = D.Yotei
                    d_dat.KyujitsuFlg = 1
                    d_dat.AddFlg = 1
                    LIST.Add(d_dat)
                Next

                ' The extra "00000000" entry holds no Yotei. Its KyujitsuFlg is what
                ' GetZenkoOpenFlag reads and SetZenkoOpenFlag changes, so a newly added set starts
                ' with that flag at 0.
                Dim S As New TC_YOTEI
                S.TeacherId = "ZENKO"
                S.ClassId = String.Empty
                S.Nendo = GL.clsGlobal.G_Nendo
                S.Nen = 0
                S.datDate = "00000000"
                S.Yotei = String.Empty
                S.KyujitsuFlg = 0
                S.AddFlg = 1
                LIST.Add(S)


                ' The added entries are written in one transaction. On any failure it is rolled
                ' back and the exception rethrown, so a constructor returns no instance.
                ' updateM_YOTEI stamps _ClassId onto every entry, which is why the constructors
                ' set _ClassId before calling SelectList.
                Try
                    _DB.BeginTransaction()

                    '' 情報更新
                    updateM_YOTEI()


                    '' コミット
                    _DB.Commit()

                Catch ex As Exception
                    _DB.RollBack()
                    Throw
                End Try

            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データベースから指定した条件の情報を取得する
    ''' </summary>
    ''' <param name="prmTeacherId"></param>
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmClassId As String) As DataTable
        Try
            Dim dt As DataTable = Nothing

            Dim SQL As New Text.StringBuilder()

            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      TeacherId ")
            SQL.AppendLine("      ,Nendo ")
            SQL.AppendLine("      ,Nen ")
            ' When M_YOTEI has no ClassId column, the query still returns a ClassId field as an
            ' empty string, so SelectList can read it in every case.
            If _DB.IsExistColumn("M_YOTEI", "ClassId") Then
                SQL.AppendLine("      ,ClassId ")
            Else
                SQL.AppendLine("      ,'' AS ClassId ")
            End If
            ' On the CE path the date is converted with style 112, which gives yyyymmdd text, the
            ' same form the in-memory comparisons and the "00000000" entry use.
            If _DB.IsCE() Then
                SQL.AppendLine("      ,CONVERT(NVARCHAR,Date,112) AS Date")
            Else
                SQL.AppendLine("      ,Date")
            End If
            SQL.AppendLine("      ,Yotei ")
            SQL.AppendLine("      ,CASE KyujitsuFlg WHEN 1 THEN 1 WHEN 0 THEN 0 ELSE NULL END AS KyujitsuFlg ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_YOTEI ")
            SQL.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets each optional condition start with AND.
            SQL.AppendLine("     0 = 0 ")
            ' With an empty prmTeacherId no filter is added and every row of every Nendo comes
            ' back. The class filter is applied only together with a teacher id.
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                SQL.AppendLine(" AND ")
                SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(prmTeacherId))
                SQL.AppendLine(" AND ")
                SQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString()))
                If String.IsNullOrEmpty(prmClassId) = False Then
                    SQL.AppendLine(" AND ")
                    SQL.AppendLine("     ClassId = " & clsUtil.gfncNullCnvStr(prmClassId))
                End If
            End If
            ' Rows come ordered by Date then Nen. This sets the order of LIST and so the order of
            ' the joined Yotei text built in FromZenko.
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      Date ")
            SQL.AppendLine("     ,Nen")


            '   データ取得
            dt = _DB.Fill(SQL.ToString())

            Return dt
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindList() As List(Of TC_YOTEI)

        Try
            ' Clearing the search key makes Find accept every entry, so this returns a new list
            ' holding all entries of LIST.
            _FindStructure.datDate = String.Empty

            FindList = LIST.FindAll(AddressOf Find)

        Catch ex As Exception
            Throw
        End Try

    End Function

    Public Function FindData(ByVal prmDate As String) As TC_YOTEI

        Try
            For Each DAT As TC_YOTEI In LIST
                ' Only the Nen 0 entry counts as the day's entry. When none exists, a new TC_YOTEI
                ' with only datDate set is returned without being added to LIST, so changes to it
                ' are kept only if it is passed to SetData.
                If (DAT.datDate = prmDate AndAlso DAT.Nen = 0) Then
                    Return DAT
                End If
            Next

            Dim newDAT As New TC_YOTEI
            newDAT.datDate = prmDate
            Return newDAT

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns every entry on the exact date, across all Nen values.
    ''' </summary>
    Public Function FindList(ByVal prmDate As String) As List(Of TC_YOTEI)

        FindList = New List(Of TC_YOTEI)
        For Each DAT As TC_YOTEI In LIST
            If (DAT.datDate = prmDate) Then
                FindList.Add(DAT)
            End If
        Next

    End Function


    ''' <summary>
    ''' 検索条件に一致するデータか確認する
    ''' </summary>
    ''' <param name="x"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Find(ByVal x As TC_YOTEI) _
                             As Boolean

        Try

            ' An empty key acts as a wildcard; otherwise the date must match exactly.
            If (x.datDate = _FindStructure.datDate) OrElse
                (_FindStructure.datDate = String.Empty) Then
                Return True
            End If

            Return False

        Catch ex As Exception
            Throw
        End Try

    End Function


    Public Function FindList(ByVal prmMonth As Integer) As List(Of TC_YOTEI)

        FindList = New List(Of TC_YOTEI)
        For Each DAT As TC_YOTEI In LIST
            ' Characters 5 and 6 of the yyyyMMdd text give the month, so the "00000000" entry
            ' yields 0 and never matches months 1 to 12. Every datDate needs at least six
            ' characters or Substring throws.
            Dim month As Integer = CInt(DAT.datDate.Substring(4, 2))
            If (month = prmMonth) Then
                FindList.Add(DAT)
            End If
        Next

    End Function

    Public Function FIndZenko(dt As Date) As LIST_TC_ZENKO_YOTEI

        Dim ZENKO_YOTEI As New LIST_TC_ZENKO_YOTEI(dt)

        For Each DAT As TC_YOTEI In LIST
            If (DAT.datDate = dt.ToString("yyyyMMdd")) Then
                ' Each entry on the given day is placed in the LIST_TC_ZENKO_YOTEI under its own
                ' Nen, whatever its TeacherId.
                ZENKO_YOTEI(DAT.Nen) = DAT
            End If
        Next

        Return ZENKO_YOTEI
    End Function

    ''' <summary>
    ''' 指定された月の全校予定を返すメソッド
    ''' </summary>
    ''' <param name="TC"></param>
    ''' <param name="intMonth"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FromZenko(TC As TC,
                              intMonth As Integer) _
                    As List(Of TC_YOTEI)

        ' Groups the month's entries by datDate after dropping those the current user should not
        ' see. It then folds each date's group into one new entry that carries only datDate,
        ' KyujitsuFlg and Yotei.
        Dim dctYOTEI As New Dictionary(Of String, List(Of TC_YOTEI))

        For Each DAT As TC_YOTEI In FindList(intMonth)

            ' For the 講師 kind only Nen 0 and the user's own G_Nen are kept. For other kinds a
            ' non-zero Nen must equal the Nen of some TC_SENKA of the given TC.
            If (GL.clsGlobal.G_TeacherKbn.ToString() = InputCharTypeExtend.ToID(clsCst.先生区分.講師)) Then
                If (DAT.Nen <> 0) AndAlso (DAT.Nen <> GL.clsGlobal.G_Nen) Then
                    Continue For
                End If
            Else
                If (DAT.Nen <> 0) Then
                    Dim flgSENKA As Boolean = False
                    For Each SENKA As TC_SENKA In TC.L_TC_SENKA.LIST
                        ' A 生徒 subject code with Nen below 5 cannot admit a Nen. This Continue For
                        ' moves to the next TC_SENKA, not to the next entry.
                        If (SENKA.SubjectCd.ToString() = InputCharTypeExtend.ToID(clsCst.教科コード.生徒)) Then
                            If (SENKA.Nen < 5) Then
                                Continue For
                            End If
                        End If

                        If (SENKA.Nen = DAT.Nen) Then
                            flgSENKA = True
                            Exit For
                        End If
                    Next

                    If (flgSENKA = False) Then
                        Continue For
                    End If
                End If
            End If

            Dim localLIST As List(Of TC_YOTEI) = Nothing
            ' Each date's list keeps its entries in LIST order.
            If (dctYOTEI.ContainsKey(DAT.datDate) = False) Then
                localLIST = New List(Of TC_YOTEI)
                dctYOTEI.Add(DAT.datDate, localLIST)
            Else
                localLIST = dctYOTEI(DAT.datDate)
            End If
            localLIST.Add(DAT)
        Next

        Dim newLIST As New List(Of TC_YOTEI)
        For Each key As String In dctYOTEI.Keys
            Dim YOTEI As List(Of TC_YOTEI) = dctYOTEI(key)
            Dim newDAT As New TC_YOTEI
            newDAT.datDate = key
            newDAT.KyujitsuFlg = 0

            ' For the 講師 kind the day's KyujitsuFlg comes from the G_Nen entry if there is one,
            ' else from the Nen 0 entry, else it stays 0. Example: with G_Nen 2, entries Nen 0
            ' (flag 1, Yotei A) and Nen 2 (flag 0, Yotei B) give flag 0 and Yotei "A,B". A
            ' repeated Yotei appears once and an empty one is left out.
            If (GL.clsGlobal.G_TeacherKbn.ToString() = InputCharTypeExtend.ToID(clsCst.先生区分.講師)) Then
                Dim flgConteinerNen As Boolean = False
                For Each DAT As TC_YOTEI In YOTEI
                    If (DAT.Nen = GL.clsGlobal.G_Nen) Then
                        newDAT.KyujitsuFlg = DAT.KyujitsuFlg
                        flgConteinerNen = True
                        Exit For
                    End If
                Next
                If (flgConteinerNen = False) Then
                    For Each DAT As TC_YOTEI In YOTEI
                        If (DAT.Nen = 0) Then
                            newDAT.KyujitsuFlg = DAT.KyujitsuFlg
                            Exit For
                        End If
                    Next
                End If

                Dim yoteiList As New List(Of String)
                For Each DAT As TC_YOTEI In YOTEI
                    If (String.IsNullOrEmpty(DAT.Yotei) = False) AndAlso
                       (yoteiList.Contains(DAT.Yotei) = False) Then
                        yoteiList.Add(DAT.Yotei)
                    End If
                Next
                newDAT.Yotei = String.Join(",", yoteiList.ToArray)
            Else
                ' Other kinds take KyujitsuFlg only from the Nen 0 entry. Their Yotei text comes
                ' from 連結 on a LIST_TC_ZENKO_YOTEI built from the group and indexed by Nen, as in
                ' FIndZenko.
                For Each DAT As TC_YOTEI In YOTEI
                    If DAT.Nen = 0 Then
                        newDAT.KyujitsuFlg = DAT.KyujitsuFlg
                        Exit For
                    End If
                Next

                Dim ZENKO_YOTEI As New LIST_TC_ZENKO_YOTEI(clsUtil.StringToDate(key, "yyyyMMdd"))
                For Each DAT As TC_YOTEI In YOTEI
                    ZENKO_YOTEI(DAT.Nen) = DAT
                Next

                newDAT.Yotei = ZENKO_YOTEI.連結().Yotei
            End If

            newLIST.Add(newDAT)
        Next

        Return newLIST
    End Function

    Public Sub SetData(ByVal prmDAT As TC_YOTEI)

        ' The stored entry decides which key must match. A "ZENKO" entry needs the same date and
        ' Nen, while any other entry matches on date alone, so the first entry with that date is
        ' overwritten. The matched entry takes the text and flags of prmDAT and is marked ModFlg
        ' 1.
        For Each DAT As TC_YOTEI In LIST
            If (DAT.TeacherId = "ZENKO") Then
                If (DAT.datDate = prmDAT.datDate) AndAlso
                   (DAT.Nen = prmDAT.Nen) Then
                    DAT.KyujitsuFlg = prmDAT.KyujitsuFlg
                    DAT.Yotei = prmDAT.Yotei
                    DAT.ModFlg = 1
                    DAT.DelFlg = prmDAT.DelFlg
                    Exit Sub
                End If
            Else
                If (DAT.datDate = prmDAT.datDate) Then
                    DAT.KyujitsuFlg = prmDAT.KyujitsuFlg
                    DAT.Yotei = prmDAT.Yotei
                    DAT.ModFlg = 1
                    DAT.DelFlg = prmDAT.DelFlg
                    Exit Sub
                End If
            End If

        Next

        ' With no match, the passed object itself is marked AddFlg 1 and stored, so later changes
        ' the caller makes to it also change the list.
        prmDAT.AddFlg = 1
        LIST.Add(prmDAT)
    End Sub

    Public Sub SetDeleteFlag(ByVal prmMonth As Integer)
        ' Only marks the month's entries. The next updateM_YOTEI writes them and then drops them
        ' from LIST.
        For Each DAT As TC_YOTEI In FindList(prmMonth)
            DAT.DelFlg = 1
        Next
    End Sub

    Public Function LasyDay() As Date
        ' Starting from "00000000", the greatest datDate wins by string comparison. This follows
        ' calendar order because every date is same-width yyyyMMdd digits. An empty list converts
        ' the starting text itself.
        Dim strDate As String = "00000000"
        For Each DAT As TC_YOTEI In LIST
            If (DAT.datDate > strDate) Then
                strDate = DAT.datDate
            End If
        Next

        Return clsUtil.StringToDate(strDate, "yyyyMMdd")
    End Function

    Public Shared Function GetZenkoOpenFlag(DB As ComLib.DB.clsDB) As Boolean
        ' Reads the flag straight from the database for the current Nendo's "ZENKO" row dated
        ' "00000000", apart from any loaded LIST. No row, or any value other than "1", gives
        ' False.
        Dim SQL As New ComLib.StringBuilderEx
        With SQL
            .AppendLine("SELECT")
            .AppendLine("    KyujitsuFlg")
            .AppendLine("FROM")
            .AppendLine("    M_YOTEI")
            .AppendLine("WHERE")
            .AppendLine("    Nendo = {0}", GL.clsGlobal.G_Nendo)
            .AppendLine("AND TeacherId = {0}", "ZENKO")
            .AppendLine("AND Date = '00000000'")
        End With

        Using DT As DataTable = DB.Fill(SQL.ToString())
            If (DT.Rows.Count = 0) Then
                Return False
            End If

            If (DT.Rows(0)("KyujitsuFlg").ToString() = "1") Then
                Return True
            End If
        End Using

        Return False
    End Function
    Public Function GetZenkoOpenFlag() As Boolean

        ' Only the first "00000000" entry in LIST decides; without one the result is False.
        For Each DAT As TC_YOTEI In LIST
            If (DAT.datDate = "00000000") Then
                If (DAT.KyujitsuFlg = 1) Then
                    Return True
                End If

                Return False
            End If
        Next

        Return False

    End Function

    Public Sub SetZenkoOpenFlag(DB As ComLib.DB.clsDB, blnOpen As Boolean)
        ' Writes through the DB argument at once and starts no transaction, without waiting for
        ' updateM_YOTEI. Nothing happens when LIST has no "00000000" entry.
        For Each DAT As TC_YOTEI In LIST
            If (DAT.datDate = "00000000") Then
                If (blnOpen) Then
                    DAT.KyujitsuFlg = 1
                Else
                    DAT.KyujitsuFlg = 0
                End If
                DAT.ModFlg = 1
                DAT.updateM_YOTEI(DB)

                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' プロパティに登録されている予定の状態を
    ''' データベースに反映する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub updateM_YOTEI()

        ' Walking from the end lets RemoveAt drop deleted entries without shifting the ones still
        ' to visit. Every entry gets _ClassId before being written, so the class chosen at
        ' construction replaces whatever ClassId was read or set. An entry with DelFlg 1 leaves
        ' LIST only after its own updateM_YOTEI call.
        For i As Integer = LIST.Count - 1 To 0 Step -1
            LIST(i).ClassId = _ClassId
            LIST(i).updateM_YOTEI(_DB)
            If (LIST(i).DelFlg = 1) Then
                LIST.RemoveAt(i)
            End If
        Next

    End Sub

    '**************************************************
    '*　講師親画面で保存後の再表示時に利用する
    '**************************************************
    Public Sub Reload(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String)
        '' DBオブジェクト
        _DB = prmDB
        ' Reuses the class id chosen at construction and replaces LIST with a fresh read, so
        ' unsaved edits are dropped. _DB is swapped for the given connection first because
        ' SelectList may write newly added entries through it.
        SelectList(prmTeacherId, _ClassId)
    End Sub

End Class
