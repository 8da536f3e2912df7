' Loads one teacher's plan rows for the current school year (the global G_Nendo) from M_PLANS into
' the in-memory LIST, and writes a single plan back. The constructor either runs the SELECT or
' starts with an empty list. FindList, FindData and SetData all filter LIST through the shared
' Find predicate, which currently accepts every element. insertUpdateM_PLANS first asks ExistData
' whether a row for the teacher and year exists, then runs an UPDATE or an INSERT. Every query
' keys on TeacherId plus the global year, so G_Nendo must be set before any of these methods run.
Option Explicit On

Imports ComTeacher.TC_PLANS
Imports ComShare
Imports ComLib.DB

Partial Public Class LIST_TC_PLANS
    ''' <summary>
    ''' Filled by SelectList or created empty by the constructor; SetData and SetDefault add to or
    ''' replace its elements, and the Find methods read it.
    ''' </summary>
    Property LIST As List(Of TC_PLANS)   'SELECT結果を保持

    ''' <summary>
    ''' Stored by the constructor whichever prmListSelect is passed, so the insert, update and
    ''' existence queries can still use it when no SELECT was run.
    ''' </summary>
    Private _DB As clsDB = Nothing                  'DBアクセスオブジェクト

    'データ検索用（FindList、FindData）
    Private _FindStructure As FindStructure

    Private Structure FindStructure
        Dim TeacherId As String
    End Structure

    '===========================================
    'クラス初期設定
    '   SELECT結果をLISTに設定
    '   ※検索条件などの引数はクラスによってオーバーロードにて対応
    '===========================================
    Public Sub New(ByVal prmDB As clsDB, ByVal prmTeacherId As String, Optional ByVal prmListSelect As Boolean = True)
        ' Rethrows every exception unchanged, so a failed query surfaces to whoever creates the
        ' object.
        Try
            _DB = prmDB

            ' With False, LIST is an empty list and the database is not touched, for example
            ' before SetDefault adds a fresh entry; with True (the default) it is filled from
            ' M_PLANS.
            Select Case prmListSelect
                Case False
                    LIST = New List(Of TC_PLANS)
                Case True
                    SelectList(prmTeacherId)

            End Select

        Catch ex As Exception
            Throw
        End Try
    End Sub

    '===========================================
    'SELECT結果をLISTに設定
    '===========================================
    Private Sub SelectList(ByVal prmTeacherId As String)
        Try
            ' A new list replaces any earlier LIST, so rows are never merged with previous
            ' contents.
            LIST = New List(Of TC_PLANS)

            ' Using disposes the DataTable once every row has been copied into TC_PLANS objects.
            Using DTB As DataTable = SelectData(prmTeacherId)

                For Each ROW As DataRow In DTB.Rows
                    Dim DAT As New TC_PLANS
                    ' Text columns go through ToString, so a DBNull value arrives as an empty
                    ' string rather than Nothing; numeric columns also go through ToString before
                    ' gfncNullDefInt turns them into integers.
                    DAT.TeacherId = ROW("TeacherId").ToString()
                    DAT.Nendo = ComShare.clsUtil.gfncNullDefInt(ROW("Nendo").ToString())
                    DAT.GyoujiFlg = ComShare.clsUtil.gfncNullDefInt(ROW("GyoujiFlg").ToString())
                    DAT.GyoujiNm = ROW("GyoujiNm").ToString()
                    DAT.AsaKatudouFlg = ComShare.clsUtil.gfncNullDefInt(ROW("AsaKatudouFlg").ToString())
                    DAT.AsaKatudouNm = ROW("AsaKatudouNm").ToString()
                    DAT.Memo = ROW("Memo").ToString()
                    DAT.Jisu = ComShare.clsUtil.gfncNullDefInt(ROW("Jisu").ToString())
                    DAT.Kenin = ComShare.clsUtil.gfncNullDefInt(ROW("Kenin").ToString())
                    DAT.Kenin1 = ROW("Kenin1").ToString()
                    DAT.Kenin2 = ROW("Kenin2").ToString()
                    DAT.Kenin3 = ROW("Kenin3").ToString()
                    DAT.Kenin4 = ROW("Kenin4").ToString()
                    DAT.Kenin5 = ROW("Kenin5").ToString()
                    DAT.TeacherNm = ROW("TeacherNm").ToString()
                    DAT.Kumi = ROW("Kumi").ToString()
                    LIST.Add(DAT)
                Next
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    '===========================================
    'データ取得のSQL文取得と、実行
    '   ※画面のDGVに表示するデータをSELECTする
    '   （SQL文を作成して、実行するデータを取得）
    '   ※クラスによって、オーバーロードで対応
    '===========================================
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable
        Try
            Dim DTB As DataTable = Nothing

            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      TeacherId ")
            SQL.AppendLine("      ,Nendo ")
            ' The CASE folds the flag: 1 stays 1, 0 stays 0, NULL becomes 1, and any other stored
            ' value, for example 2, matches no branch and comes back as NULL.
            SQL.AppendLine("      ,CASE WHEN GyoujiFlg = 1 THEN 1 WHEN GyoujiFlg = 0 THEN 0 WHEN GyoujiFlg IS NULL THEN 1 END AS GyoujiFlg")
            SQL.AppendLine("      ,GyoujiNm ")
            SQL.AppendLine("      ,AsaKatudouFlg")
            SQL.AppendLine("      ,AsaKatudouNm ")
            SQL.AppendLine("      ,Memo ")
            SQL.AppendLine("      ,Jisu ")
            SQL.AppendLine("      ,Kenin ")
            SQL.AppendLine("      ,Kenin1 ")
            SQL.AppendLine("      ,Kenin2 ")
            SQL.AppendLine("      ,Kenin3 ")
            SQL.AppendLine("      ,Kenin4 ")
            SQL.AppendLine("      ,Kenin5 ")
            SQL.AppendLine("      ,TeacherNm ")
            SQL.AppendLine("      ,Kumi ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_PLANS ")
            SQL.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets each real condition below begin with AND.
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(prmTeacherId))
            SQL.AppendLine(" AND ")
            ' The year always comes from the global G_Nendo, not from any argument, so one
            ' instance sees only the current year's rows.
            SQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString()))

            ' Fill runs the finished SQL text; SelectList disposes the table it returns.
            DTB = _DB.Fill(SQL.ToString())

            Return DTB
        Catch ex As Exception
            Throw
        End Try
    End Function

    '===========================================
    '抽出（該当するデータを返す）
    '   条件に該当するデータを返す（１件とは限らない）
    '   ※複数データ
    '===========================================
    Public Function FindList() As List(Of TC_PLANS)
        Try
            ' Find accepts every element, so this returns a new list holding all of LIST's items,
            ' in the same order.
            Return LIST.FindAll(AddressOf Find)
        Catch ex As Exception
            Throw
        End Try
    End Function

    '===========================================
    '検索（該当する１件のデータを返す）
    '   条件に該当する１件のデータを返す
    '   ※単一（または、0データ）
    '===========================================
    Public Function FindData() As TC_PLANS
        Try
            Dim findList = LIST.FindAll(AddressOf Find)

            ' When nothing matches, a new TC_PLANS is returned instead of Nothing, so callers can
            ' read its properties without a null check.
            If findList.Count = 0 Then
                Return New TC_PLANS
            Else
                Return findList(0)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    '===========================================
    '検索条件（共通）
    '   抽出、検索の条件に使用する
    '===========================================
    Private Function Find(ByVal prmDAT As TC_PLANS) As Boolean
        Try

            ' Accepting every element means "first match" in FindData and SetData is simply the
            ' first item of LIST.
            Return True

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' データセット
    ''' </summary>
    Public Sub SetData(ByVal prmDAT As TC_PLANS)
        ' Because Find accepts everything, this either adds prmDAT to an empty LIST or overwrites
        ' LIST's first element; a list of three items keeps its length and only index 0 changes.
        Dim findList = LIST.FindAll(AddressOf Find)

        If findList.Count = 0 Then
            LIST.Add(prmDAT)
        Else
            ' IndexOf finds the position of the matched object by reference for a class type, so
            ' the same slot is replaced in place.
            LIST(LIST.IndexOf(findList(0))) = prmDAT
        End If
    End Sub

    ''' <summary>
    ''' Appends a default plan without checking for an existing entry, so calling it on a filled
    ''' list adds a second item. Jisu and Kumi are not set and keep whatever TC_PLANS gives a new
    ''' object.
    ''' </summary>
    Public Sub SetDefault(ByVal strTeacherId As String, ByVal strTeacherNm As String)
        Dim DAT As New TC_PLANS
        DAT.TeacherId = strTeacherId
        DAT.Nendo = ComShare.GL.clsGlobal.G_Nendo
        DAT.TeacherNm = strTeacherNm
        DAT.GyoujiFlg = 1
        DAT.GyoujiNm = "行事"
        DAT.AsaKatudouFlg = 0
        DAT.AsaKatudouNm = String.Empty
        DAT.Memo = "メモ"
        DAT.Kenin = 3
        DAT.Kenin1 = "検印1"
        DAT.Kenin2 = "検印2"
        DAT.Kenin3 = "検印3"
        DAT.Kenin4 = "検印4"
        DAT.Kenin5 = "検印5"
        LIST.Add(DAT)
    End Sub

    Public Sub insertUpdateM_PLANS(ByVal prmDAT As TC_PLANS)
        ' The existence check and the write are two separate statements, so the choice between
        ' UPDATE and INSERT rests on what ExistData saw just before.
        If ExistData(prmDAT) = True Then
            updateM_PLANS(prmDAT)
        Else
            insertM_PLANS(prmDAT)
        End If
    End Sub
    ''' <summary>
    ''' Writes every column of prmDAT as one new M_PLANS row.
    ''' </summary>
    Private Sub insertM_PLANS(ByVal prmDAT As TC_PLANS)
        Try
            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine(" INSERT INTO M_PLANS (")
            SQL.AppendLine("         TeacherId   ")
            SQL.AppendLine("         ,Nendo   ")
            SQL.AppendLine("         ,GyoujiFlg   ")
            SQL.AppendLine("         ,GyoujiNm   ")
            SQL.AppendLine("         ,AsaKatudouFlg   ")
            SQL.AppendLine("         ,AsaKatudouNm   ")
            SQL.AppendLine("         ,Memo   ")
            SQL.AppendLine("         ,Jisu   ")
            SQL.AppendLine("         ,Kenin   ")
            SQL.AppendLine("         ,Kenin1   ")
            SQL.AppendLine("         ,Kenin2   ")
            SQL.AppendLine("         ,Kenin3   ")
            SQL.AppendLine("         ,Kenin4   ")
            SQL.AppendLine("         ,Kenin5   ")
            SQL.AppendLine("         ,TeacherNm   ")
            SQL.AppendLine("         ,Kumi   ")
            SQL.AppendLine(" )VALUES(")
            SQL.AppendLine("         " & clsUtil.gfncNullCnvStr(prmDAT.TeacherId))
            ' The year column takes G_Nendo, not prmDAT.Nendo, so an object loaded for another
            ' year is still saved under the current one.
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString()))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvInt(prmDAT.GyoujiFlg.ToString()))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvStr(prmDAT.GyoujiNm))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvInt(prmDAT.AsaKatudouFlg.ToString()))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvStr(prmDAT.AsaKatudouNm))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvStr(prmDAT.Memo))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvInt(prmDAT.Jisu.ToString()))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvInt(prmDAT.Kenin.ToString()))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvStr(prmDAT.Kenin1))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvStr(prmDAT.Kenin2))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvStr(prmDAT.Kenin3))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvStr(prmDAT.Kenin4))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvStr(prmDAT.Kenin5))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvStr(prmDAT.TeacherNm))
            SQL.AppendLine("         ," & clsUtil.gfncNullCnvStr(prmDAT.Kumi))
            SQL.AppendLine(" )")

            ' Runs the INSERT with False as Execute's second argument; exceptions from it are
            ' rethrown through the Catch below.
            _DB.Execute(SQL.ToString(), False)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites every non-key column of the row for prmDAT's teacher and the global year;
    ''' TeacherId and Nendo are only used to find the row.
    ''' </summary>
    Private Sub updateM_PLANS(ByVal prmDAT As TC_PLANS)
        Try
            Dim SQL As New System.Text.StringBuilder

            SQL.AppendLine(" UPDATE M_PLANS ")
            SQL.AppendLine(" SET GyoujiFlg =  " + clsUtil.gfncNullCnvInt(prmDAT.GyoujiFlg.ToString()))
            SQL.AppendLine("     ,GyoujiNm = " + clsUtil.gfncNullCnvStr(prmDAT.GyoujiNm))
            SQL.AppendLine("     ,AsaKatudouFlg = " + clsUtil.gfncNullCnvInt(prmDAT.AsaKatudouFlg.ToString()))
            SQL.AppendLine("     ,AsaKatudouNm = " + clsUtil.gfncNullCnvStr(prmDAT.AsaKatudouNm))
            SQL.AppendLine("     ,Memo = " + clsUtil.gfncNullCnvStr(prmDAT.Memo))
            SQL.AppendLine("     ,Jisu = " + clsUtil.gfncNullCnvInt(prmDAT.Jisu.ToString()))
            SQL.AppendLine("     ,Kenin = " + clsUtil.gfncNullCnvInt(prmDAT.Kenin.ToString()))
            SQL.AppendLine("     ,Kenin1 = " + clsUtil.gfncNullCnvStr(prmDAT.Kenin1))
            SQL.AppendLine("     ,Kenin2 = " + clsUtil.gfncNullCnvStr(prmDAT.Kenin2))
            SQL.AppendLine("     ,Kenin3 = " + clsUtil.gfncNullCnvStr(prmDAT.Kenin3))
            SQL.AppendLine("     ,Kenin4 = " + clsUtil.gfncNullCnvStr(prmDAT.Kenin4))
            SQL.AppendLine("     ,Kenin5 = " + clsUtil.gfncNullCnvStr(prmDAT.Kenin5))
            SQL.AppendLine("     ,TeacherNm = " + clsUtil.gfncNullCnvStr(prmDAT.TeacherNm))
            SQL.AppendLine("     ,Kumi = " + clsUtil.gfncNullCnvStr(prmDAT.Kumi))
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(prmDAT.TeacherId))
            SQL.AppendLine(" AND ")
            ' As in the INSERT, the year comes from G_Nendo, so prmDAT.Nendo has no effect on
            ' which row changes.
            SQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString()))

            _DB.Execute(SQL.ToString(), False)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when at least one M_PLANS row exists for prmDAT's TeacherId and the global
    ''' year; only the count of rows is used, not the Nendo value selected.
    ''' </summary>
    Private Function ExistData(ByVal prmDAT As TC_PLANS) As Boolean
        Dim db_Exists As Boolean = False

        Try
            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      Nendo ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_PLANS ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")

            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(prmDAT.TeacherId))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString()))

            Using Dtb As DataTable = _DB.Fill(SQL.ToString())
                ' Two matching rows still give True, so insertUpdateM_PLANS then runs an UPDATE,
                ' which changes both rows.
                Return If(Dtb.Rows.Count > 0, True, False)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
