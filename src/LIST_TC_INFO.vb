Option Strict On
Option Explicit On
Imports ComLib.StringBuilderEx
Imports ComShare
Imports System.Text

''' <summary>
''' Keeps the M_SENSEI rows in memory as TC_INFO objects in LIST and writes single objects back to
''' the table. The constructor loads LIST once. SetData changes only LIST, and nothing reaches the
''' database until updateM_SENSEI is called. None of the write methods reloads or prunes LIST, so
''' after a write LIST and the table can differ until a new instance is created.
''' </summary>
Public Class LIST_TC_INFO

#Region "宣言部"

    ''' <summary>
    ''' Holds the search key for Find. List.FindAll only accepts a one-argument predicate, so
    ''' FindData and SetData store the key here first and Find reads it back.
    ''' </summary>
    Private Structure FindStructure
        Public TeacherId As String
    End Structure

    ''' <summary>
    ''' Filled by SelectList in TeacherId order. Since it is a public settable property, callers can
    ''' read it, edit it or replace it, and updateM_SENSEI() writes back whatever it holds at that
    ''' moment.
    ''' </summary>
    Public Property LIST As List(Of ComTeacher.TC_INFO) = Nothing
    ''' <summary>
    ''' The connection given by the caller. Every query and statement in this class goes through it,
    ''' and the class never opens, closes or disposes it.
    ''' </summary>
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' A Structure field, so assigning _FindStructure.TeacherId changes the field in place. The key
    ''' stays set after a search and is overwritten by the next FindData or SetData call.
    ''' </summary>
    Private _FindStructure As FindStructure = Nothing
#End Region

#Region "コンストラクタ"

    ''' <summary>
    ''' Loads every teacher row, because the empty string makes SelectData leave out the TeacherId
    ''' condition.
    ''' </summary>
    Public Sub New(prmDB As ComLib.DB.clsDB)

        ' The Catch only rethrows with Throw, which keeps the original stack trace, so errors
        ' reach the caller unchanged. The same pattern in the other methods behaves the same way.
        Try
            Me._DB = prmDB

            Call SelectList(String.Empty)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Loads only the rows whose TeacherId equals prmTeacherId. A Nothing or empty id loads the
    ''' whole table, exactly like the first constructor.
    ''' </summary>
    Public Sub New(prmDB As ComLib.DB.clsDB, prmTeacherId As String)

        Try
            Me._DB = prmDB

            Call SelectList(prmTeacherId)

        Catch ex As Exception
            Throw
        End Try

    End Sub
#End Region

#Region "メニュー情報"

    ''' <summary>
    ''' Rebuilds LIST from SelectData, one TC_INFO per row in query order. Every column name read
    ''' here must also appear in SelectData's SELECT list, or DR(name) throws. A new column has to
    ''' be added in both places and also in InsertData and UpdateData.
    ''' </summary>
    Private Sub SelectList(prmTeacherId As String)

        Try
            ' LIST is replaced before the query runs, so if SelectData throws, LIST is left as a
            ' new empty list.
            LIST = New List(Of TC_INFO)

            ' The DataTable is disposed once its rows have been copied into TC_INFO objects; no
            ' reference to it is kept.
            Using DT As DataTable = SelectData(prmTeacherId)
                For Each DR As DataRow In DT.Rows
                    Dim CLS As New TC_INFO
                    CLS.TeacherId = DR("TeacherId").ToString()
                    CLS.TeacherNm = DR("TeacherNm").ToString()
                    ' Numeric columns are read through their text form. A DBNull column turns into
                    ' an empty string, and that empty string is what gfncNullDefInt receives; the
                    ' same applies to every gfncNullDefInt line below.
                    CLS.TeacherKbn = clsUtil.gfncNullDefInt(DR("TeacherKbn").ToString())
                    CLS.Password = DR("Password").ToString()
                    CLS.SecretCd = clsUtil.gfncNullDefInt(DR("SecretCd").ToString())
                    CLS.Answer = DR("Answer").ToString()
                    CLS.BackupPass = DR("BackupPass").ToString()
                    CLS.RestorePass = DR("RestorePass").ToString()
                    CLS.DataDel = clsUtil.gfncNullDefInt(DR("DataDel").ToString())
                    CLS.TimeStamp = clsUtil.gfncNullDefInt(DR("TimeStamp").ToString())
                    CLS.ClassDataKbn = clsUtil.gfncNullDefInt(DR("ClassDataKbn").ToString())
                    CLS.PasswordSenka = DR("PasswordSenka").ToString()
                    CLS.Syusseki = clsUtil.gfncNullDefInt(DR("Syusseki").ToString())
                    CLS.Icon = DR("Icon").ToString()
                    CLS.Tannin = DR("Tannin").ToString()
                    CLS.TanninTel = DR("TanninTel").ToString()
                    CLS.Gako = DR("Gako").ToString()
                    CLS.GakoTel = DR("GakoTel").ToString()
                    CLS.ClassIdSbn = clsUtil.gfncNullDefInt(DR("ClassIdSbn").ToString())
                    CLS.JidoIdSbn = clsUtil.gfncNullDefInt(DR("JidoIdSbn").ToString())
                    CLS.LockFlg = clsUtil.gfncNullDefInt(DR("LockFlg").ToString())
                    CLS.NGaki = clsUtil.gfncNullDefInt(DR("NGaki").ToString())
                    CLS.F1 = clsUtil.gfncNullDefInt(DR("F1").ToString())
                    CLS.T1 = clsUtil.gfncNullDefInt(DR("T1").ToString())
                    CLS.F2 = clsUtil.gfncNullDefInt(DR("F2").ToString())
                    CLS.T2 = clsUtil.gfncNullDefInt(DR("T2").ToString())
                    CLS.F3 = clsUtil.gfncNullDefInt(DR("F3").ToString())
                    CLS.T3 = clsUtil.gfncNullDefInt(DR("T3").ToString())
                    CLS.BackupDate = DR("BackupDate").ToString()
                    CLS.Gakisei = clsUtil.gfncNullDefInt(DR("Gakisei").ToString())

                    CLS.ZenkaiHozon = clsUtil.gfncNullDefInt(DR("ZenkaiHozon").ToString())
                    CLS.SyuanMode = clsUtil.gfncNullDefInt(DR("SyuanMode").ToString())
                    CLS.NiniHanei = clsUtil.gfncNullDefInt(DR("NiniHanei").ToString())

                    CLS.NowNen = clsUtil.gfncNullDefInt(DR("NowNen").ToString())
                    CLS.NowClassId = DR("NowClassId").ToString()

                    CLS.MimamoriDispCount = clsUtil.gfncNullDefInt(DR("MimamoriDispCount").ToString())
                    CLS.Security = clsUtil.gfncNullDefInt(DR("Security").ToString())
                    CLS.OpenFlg = clsUtil.gfncNullDefInt(DR("OpenFlg").ToString())
                    CLS.ShowOnlyGroup = clsUtil.gfncNullDefInt(DR("ShowOnlyGroup").ToString())
                    CLS.GakoAdr = DR("GakoAdr").ToString()
                    CLS.KochoNm = DR("KochoNm").ToString()
                    CLS.SotsugyoDate = DR("SotsugyoDate").ToString()
                    CLS.ShohonDate = DR("ShohonDate").ToString()
                    CLS.ShowKoumuID = clsUtil.gfncNullDefInt(DR("ShowKoumuID").ToString())

                    ' Keeps a copy of the Gakisei value as loaded. UpdateData compares it with the
                    ' current Gakisei to detect a change from 0学期制 to a 2学期制 value. Editing
                    ' Gakisei without touching GakiseiRead is what makes that cleanup run.
                    CLS.GakiseiRead = CLS.Gakisei
                    ' Rows read from the table start with both flags at 0. This class does not
                    ' read these flags anywhere else.
                    CLS.AddFlg = 0
                    CLS.ModFlg = 0

                    LIST.Add(CLS)
                Next
            End Using

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Builds the SELECT behind SelectList. Its column list must match the fields SelectList reads.
    ''' The returned DataTable is owned by the caller, and SelectList disposes it.
    ''' </summary>
    Private Function SelectData(prmTeacherId As String) As DataTable

        Try
            Dim RET As DataTable = Nothing

            Dim SQL As New StringBuilder

            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      TeacherId ")
            SQL.AppendLine("     ,TeacherNm ")
            SQL.AppendLine("     ,TeacherKbn ")
            SQL.AppendLine("     ,Password ")
            SQL.AppendLine("     ,SecretCd ")
            SQL.AppendLine("     ,Answer ")
            SQL.AppendLine("     ,BackupPass ")
            SQL.AppendLine("     ,RestorePass ")
            SQL.AppendLine("     ,DataDel ")
            SQL.AppendLine("     ,TimeStamp ")
            SQL.AppendLine("     ,ClassDataKbn ")
            SQL.AppendLine("     ,PasswordSenka ")
            SQL.AppendLine("     ,Syusseki ")
            SQL.AppendLine("     ,Icon ")
            SQL.AppendLine("     ,Tannin ")
            SQL.AppendLine("     ,TanninTel ")
            SQL.AppendLine("     ,Gako ")
            SQL.AppendLine("     ,GakoTel ")
            SQL.AppendLine("     ,ClassIdSbn ")
            SQL.AppendLine("     ,JidoIdSbn ")
            SQL.AppendLine("     ,LockFlg ")
            SQL.AppendLine("     ,NGaki ")
            SQL.AppendLine("     ,F1 ")
            SQL.AppendLine("     ,T1 ")
            SQL.AppendLine("     ,F2 ")
            SQL.AppendLine("     ,T2 ")
            SQL.AppendLine("     ,F3 ")
            SQL.AppendLine("     ,T3 ")
            SQL.AppendLine("     ,BackupDate ")
            SQL.AppendLine("     ,Gakisei ")

            SQL.AppendLine("     ,ZenkaiHozon ")
            SQL.AppendLine("     ,SyuanMode ")
            SQL.AppendLine("     ,NiniHanei ")

            SQL.AppendLine("     ,NowNen ")
            SQL.AppendLine("     ,NowClassId ")

            SQL.AppendLine("     ,MimamoriDispCount ")
            SQL.AppendLine("     ,Security ")
            SQL.AppendLine("     ,OpenFlg ")
            SQL.AppendLine("     ,ShowOnlyGroup ")
            SQL.AppendLine("     ,GakoAdr ")
            SQL.AppendLine("     ,KochoNm ")
            SQL.AppendLine("     ,SotsugyoDate ")
            SQL.AppendLine("     ,ShohonDate ")
            SQL.AppendLine("     ,ShowKoumuID ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_SENSEI ")
            SQL.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets each optional condition begin with AND, so the filter can
            ' be added or left out without changing the rest of the text.
            SQL.AppendLine("     0 = 0 ")
            ' A Nothing or empty id skips the filter, so the whole table is returned, sorted by
            ' TeacherId.
            If String.IsNullOrEmpty(prmTeacherId) = False Then
                SQL.AppendLine(" AND ")
                ' The id is passed through gfncNullCnvStr, and the result is joined straight into
                ' the SQL text. The same pattern is used for every value in the statements below.
                SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(prmTeacherId))
            End If
            ' Sorting makes the order of LIST stable, and FindData and SetData rely on that order
            ' when they pick the first match.
            SQL.AppendLine(" ORDER BY ")
            SQL.AppendLine("      TeacherId ")

            RET = _DB.Fill(SQL.ToString)

            Return RET

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' A Shared check that runs its own query through prmDB and does not use LIST. It returns True
    ''' when at least one M_SENSEI row has TeacherKbn 3, and False when there is none.
    ''' </summary>
    Public Shared Function 全校管理アカウントの有無(prmDB As ComLib.DB.clsDB) As Boolean

        Dim builder As New ComLib.StringBuilderEx()
        With builder
            .AppendLine("SELECT")
            .AppendLine("    TeacherId")
            .AppendLine("FROM")
            .AppendLine("    M_SENSEI")
            .AppendLine("WHERE")
            .AppendLine("    TeacherKbn = '3'")
        End With

        ' Fill runs before the Try block. The Finally then disposes the table on both exits: the
        ' early Return True and the fall-through to Return False.
        Dim dt = prmDB.Fill(builder.ToString)
        Try
            If dt.Rows.Count > 0 Then
                Return True
            End If

        Finally
            If dt IsNot Nothing Then dt.Dispose()
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns the first entry in LIST whose TeacherId matches. When the id is empty or nothing
    ''' matches, it returns a new TC_INFO, so the caller gets a fresh object instead of Nothing. It
    ''' reads only LIST and never queries the database.
    ''' </summary>
    Public Function FindData(prmTeacherId As String) As TC_INFO
        Try
            ' This early return is needed because Find treats an empty key as a match for every
            ' entry. Without it, an empty id would return LIST(0).
            If String.IsNullOrEmpty(prmTeacherId) Then Return New TC_INFO

            ' 検索キーをメンバ変数へ設定　※必ず実施
            _FindStructure.TeacherId = prmTeacherId

            ' FindAll scans all of LIST. If several entries share the id, the one that comes first
            ' in LIST is returned.
            Dim DATList As List(Of TC_INFO) = LIST.FindAll(AddressOf Find)
            If DATList.Count = 0 Then
                Return New TC_INFO
            Else
                Return DATList(0)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The predicate used by FindAll. It returns True when x.TeacherId equals the stored key, or
    ''' when the key is empty. For example, with key "T1", an entry "T1" returns True and an entry
    ''' "T2" returns False.
    ''' </summary>
    Private Function Find(x As TC_INFO) As Boolean
        Try
            If x.TeacherId = _FindStructure.TeacherId OrElse String.IsNullOrEmpty(_FindStructure.TeacherId) Then
            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds or replaces an entry in LIST only; nothing is written to the database. An entry with an
    ''' empty TeacherId is always appended without any lookup, so several such entries can pile up.
    ''' A non-empty id replaces the first matching entry in its current position, or is appended
    ''' when there is no match.
    ''' </summary>
    Public Sub SetData(prmDAT As TC_INFO)
        If String.IsNullOrEmpty(prmDAT.TeacherId) Then
            LIST.Add(prmDAT)
            Exit Sub
        End If

        ' The key is set just before FindAll, because Find reads only this field. Any key left
        ' over from an earlier FindData call is replaced.
        _FindStructure.TeacherId = prmDAT.TeacherId
        Dim DATList As List(Of TC_INFO) = LIST.FindAll(AddressOf Find)
        If DATList.Count = 0 Then
            LIST.Add(prmDAT)
        Else
            ' IndexOf finds the position of the first match, and the new object takes its place,
            ' so the order of LIST does not change.
            LIST(LIST.IndexOf(DATList(0))) = prmDAT
        End If
    End Sub

    ''' <summary>
    ''' Writes every entry of LIST in order with SbnUpdate False, so this path never changes
    ''' ClassIdSbn or JidoIdSbn on rows that already exist. If one entry throws, the loop stops;
    ''' entries written before it stay written, and nothing in this code rolls them back.
    ''' </summary>
    Public Sub updateM_SENSEI()
        Try
            For Each DAT As TC_INFO In Me.LIST
                Call updateM_SENSEI(DAT)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes one entry with SbnUpdate False, so on an update the stored ClassIdSbn and JidoIdSbn
    ''' are kept.
    ''' </summary>
    Public Sub updateM_SENSEI(prmDAT As TC_INFO)

        Try
            updateM_SENSEI(prmDAT, False)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the statement for one entry. DelFlg 1 deletes the row. Otherwise the database is
    ''' checked: a missing TeacherId is inserted and an existing one is updated. SbnUpdate matters
    ''' only for the update; an insert always writes ClassIdSbn and JidoIdSbn. DelFlg is not set by
    ''' SelectList, so its value comes from the caller.
    ''' </summary>
    Public Sub updateM_SENSEI(prmDAT As TC_INFO, SbnUpdate As Boolean)

        Try
            If prmDAT.DelFlg = 1 Then
                '削除処理
                Call DeleteData(prmDAT)
            Else
                ' Existence is checked against the table, not against LIST. An entry added through
                ' SetData whose row is already in the table is therefore updated, not inserted
                ' twice.
                If Not ExistData(prmDAT) Then
                    '追加処理
                    Call InsertData(prmDAT)
                Else
                    '更新処理
                    Call UpdateData(prmDAT, SbnUpdate)
                End If
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Writes only NGaki, NowNen and NowClassId to an existing row. There is no existence check, so
    ''' when no row has this TeacherId the UPDATE changes no rows and nothing is inserted.
    ''' </summary>
    Public Sub updateM_SENSEI_NOW(prmDAT As TC_INFO)
        Try
            UpdateDataNow(prmDAT)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when at least one M_SENSEI row has the entry's TeacherId. Unlike SelectData,
    ''' the condition is always added, even for an empty id.
    ''' </summary>
    Private Function ExistData(prmDAT As TC_INFO) As Boolean

        Dim RET As Boolean = False

        Try
            Dim SQL As New StringBuilder

            SQL.AppendLine(" SELECT ")
            SQL.AppendLine("      TeacherId ")
            SQL.AppendLine(" FROM ")
            SQL.AppendLine("     M_SENSEI ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")

            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(prmDAT.TeacherId))

            Using DT As DataTable = _DB.Fill(SQL.ToString)
                ' Returning from inside the Using block still disposes the DataTable before the
                ' method exits.
                Return DT.Rows.Count > 0
            End Using
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Inserts every column of the entry as a new row. The column list and the VALUES list are
    ''' matched by position, so a column added, removed or moved in one list must be changed the
    ''' same way in the other. Integer properties are turned into text and passed through
    ''' gfncNullCnvInt; string properties go through gfncNullCnvStr.
    ''' </summary>
    Private Sub InsertData(prmDAT As TC_INFO)

        Try
            Dim SQL As New StringBuilder

            SQL.AppendLine(" INSERT INTO M_SENSEI ( ")
            SQL.AppendLine("      TeacherId ")
            SQL.AppendLine("     ,TeacherNm ")
            SQL.AppendLine("     ,TeacherKbn ")
            SQL.AppendLine("     ,Password ")
            SQL.AppendLine("     ,SecretCd ")
            SQL.AppendLine("     ,Answer ")
            SQL.AppendLine("     ,BackupPass ")
            SQL.AppendLine("     ,RestorePass ")
            SQL.AppendLine("     ,DataDel ")
            SQL.AppendLine("     ,TimeStamp ")
            SQL.AppendLine("     ,ClassDataKbn ")
            SQL.AppendLine("     ,PasswordSenka ")
            SQL.AppendLine("     ,Syusseki ")
            SQL.AppendLine("     ,Icon ")
            SQL.AppendLine("     ,Tannin ")
            SQL.AppendLine("     ,TanninTel ")
            SQL.AppendLine("     ,Gako ")
            SQL.AppendLine("     ,GakoTel ")
            SQL.AppendLine("     ,ClassIdSbn ")
            SQL.AppendLine("     ,JidoIdSbn ")
            SQL.AppendLine("     ,LockFlg ")
            SQL.AppendLine("     ,NGaki ")
            SQL.AppendLine("     ,F1 ")
            SQL.AppendLine("     ,T1 ")
            SQL.AppendLine("     ,F2 ")
            SQL.AppendLine("     ,T2 ")
            SQL.AppendLine("     ,F3 ")
            SQL.AppendLine("     ,T3 ")
            SQL.AppendLine("     ,BackupDate ")
            SQL.AppendLine("     ,Gakisei ")

            SQL.AppendLine("     ,ZenkaiHozon ")
            SQL.AppendLine("     ,SyuanMode ")
            SQL.AppendLine("     ,NiniHanei ")

            SQL.AppendLine("     ,NowNen ")
            SQL.AppendLine("     ,NowClassId ")

            SQL.AppendLine("     ,MimamoriDispCount ")
            SQL.AppendLine("     ,Security ")
            SQL.AppendLine("     ,OpenFlg ")
            SQL.AppendLine("     ,ShowOnlyGroup ")
            SQL.AppendLine("     ,GakoAdr ")
            SQL.AppendLine("     ,KochoNm ")
            SQL.AppendLine("     ,SotsugyoDate ")
            SQL.AppendLine("     ,ShohonDate ")
            SQL.AppendLine("     ,ShowKoumuID ")
            SQL.AppendLine(" ) VALUES ( ")
            SQL.AppendLine("      " & clsUtil.gfncNullCnvStr(prmDAT.TeacherId))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.TeacherNm))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.TeacherKbn.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.Password))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.SecretCd.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.Answer))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.BackupPass))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.RestorePass))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.DataDel.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.TimeStamp.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.ClassDataKbn.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.PasswordSenka))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.Syusseki.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.Icon))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.Tannin))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.TanninTel))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.Gako))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.GakoTel))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.ClassIdSbn.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.JidoIdSbn.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.LockFlg.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.NGaki.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.F1.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.T1.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.F2.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.T2.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.F3.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.T3.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.BackupDate))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.Gakisei.ToString()))

            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.ZenkaiHozon.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.SyuanMode.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.NiniHanei.ToString()))

            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.NowNen.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.NowClassId))

            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.MimamoriDispCount.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.Security.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.OpenFlg.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.ShowOnlyGroup.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.GakoAdr))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.KochoNm))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.SotsugyoDate))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(prmDAT.ShohonDate))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(prmDAT.ShowKoumuID.ToString()))
            SQL.AppendLine(" ) ")

            _DB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Updates the row with SbnUpdate False, so the stored ClassIdSbn and JidoIdSbn are kept.
    ''' </summary>
    Private Sub UpdateData(prmDAT As TC_INFO)
        Try
            UpdateData(prmDAT, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites every column except TeacherId, which is used as the key. ClassIdSbn and JidoIdSbn
    ''' are overwritten only when SbnUpdate is True. After the M_SENSEI update, it may also adjust
    ''' the M_SAIYO and M_TANGEN rows for the same teacher.
    ''' </summary>
    Private Sub UpdateData(prmDAT As TC_INFO, SbnUpdate As Boolean)

        Try
            Dim SQL As New StringBuilder

            SQL.AppendLine(" UPDATE M_SENSEI ")
            SQL.AppendLine(" SET ")
            SQL.AppendLine("      TeacherNm = " & clsUtil.gfncNullCnvStr(prmDAT.TeacherNm))
            SQL.AppendLine("     ,TeacherKbn = " & clsUtil.gfncNullCnvInt(prmDAT.TeacherKbn.ToString()))
            SQL.AppendLine("     ,Password = " & clsUtil.gfncNullCnvStr(prmDAT.Password))
            SQL.AppendLine("     ,SecretCd = " & clsUtil.gfncNullCnvInt(prmDAT.SecretCd.ToString()))
            SQL.AppendLine("     ,Answer = " & clsUtil.gfncNullCnvStr(prmDAT.Answer))
            SQL.AppendLine("     ,BackupPass = " & clsUtil.gfncNullCnvStr(prmDAT.BackupPass))
            SQL.AppendLine("     ,RestorePass = " & clsUtil.gfncNullCnvStr(prmDAT.RestorePass))
            SQL.AppendLine("     ,DataDel = " & clsUtil.gfncNullCnvInt(prmDAT.DataDel.ToString()))
            SQL.AppendLine("     ,TimeStamp = " & clsUtil.gfncNullCnvInt(prmDAT.TimeStamp.ToString()))
            SQL.AppendLine("     ,ClassDataKbn = " & clsUtil.gfncNullCnvInt(prmDAT.ClassDataKbn.ToString()))
            SQL.AppendLine("     ,PasswordSenka = " & clsUtil.gfncNullCnvStr(prmDAT.PasswordSenka))
            SQL.AppendLine("     ,Syusseki = " & clsUtil.gfncNullCnvInt(prmDAT.Syusseki.ToString()))
            SQL.AppendLine("     ,Icon = " & clsUtil.gfncNullCnvStr(prmDAT.Icon))
            SQL.AppendLine("     ,Tannin = " & clsUtil.gfncNullCnvStr(prmDAT.Tannin))
            SQL.AppendLine("     ,TanninTel = " & clsUtil.gfncNullCnvStr(prmDAT.TanninTel))
            SQL.AppendLine("     ,Gako = " & clsUtil.gfncNullCnvStr(prmDAT.Gako))
            SQL.AppendLine("     ,GakoTel = " & clsUtil.gfncNullCnvStr(prmDAT.GakoTel))
            ' Both optional lines start with a comma, and the SET list starts with TeacherNm, so
            ' leaving them out still gives valid SQL. In that case the stored counters keep their
            ' current values.
            If SbnUpdate = True Then
                SQL.AppendLine("     ,ClassIdSbn = " & clsUtil.gfncNullCnvInt(prmDAT.ClassIdSbn.ToString()))
                SQL.AppendLine("     ,JidoIdSbn = " & clsUtil.gfncNullCnvInt(prmDAT.JidoIdSbn.ToString()))
            End If
            SQL.AppendLine("     ,LockFlg = " & clsUtil.gfncNullCnvInt(prmDAT.LockFlg.ToString()))
            SQL.AppendLine("     ,NGaki = " & clsUtil.gfncNullCnvInt(prmDAT.NGaki.ToString()))
            SQL.AppendLine("     ,F1 = " & clsUtil.gfncNullCnvInt(prmDAT.F1.ToString()))
            SQL.AppendLine("     ,T1 = " & clsUtil.gfncNullCnvInt(prmDAT.T1.ToString()))
            SQL.AppendLine("     ,F2 = " & clsUtil.gfncNullCnvInt(prmDAT.F2.ToString()))
            SQL.AppendLine("     ,T2 = " & clsUtil.gfncNullCnvInt(prmDAT.T2.ToString()))
            SQL.AppendLine("     ,F3 = " & clsUtil.gfncNullCnvInt(prmDAT.F3.ToString()))
            SQL.AppendLine("     ,T3 = " & clsUtil.gfncNullCnvInt(prmDAT.T3.ToString()))
            SQL.AppendLine("     ,BackupDate = " & clsUtil.gfncNullCnvStr(prmDAT.BackupDate))
            SQL.AppendLine("     ,Gakisei = " & clsUtil.gfncNullCnvInt(prmDAT.Gakisei.ToString()))

            SQL.AppendLine("     ,ZenkaiHozon = " & clsUtil.gfncNullCnvInt(prmDAT.ZenkaiHozon.ToString()))
            SQL.AppendLine("     ,SyuanMode = " & clsUtil.gfncNullCnvInt(prmDAT.SyuanMode.ToString()))
            SQL.AppendLine("     ,NiniHanei = " & clsUtil.gfncNullCnvInt(prmDAT.NiniHanei.ToString()))

            SQL.AppendLine("     ,NowNen = " & clsUtil.gfncNullCnvInt(prmDAT.NowNen.ToString()))
            SQL.AppendLine("     ,NowClassId = " & clsUtil.gfncNullCnvStr(prmDAT.NowClassId))

            SQL.AppendLine("     ,MimamoriDispCount = " & clsUtil.gfncNullCnvInt(prmDAT.MimamoriDispCount.ToString()))
            SQL.AppendLine("     ,Security = " & clsUtil.gfncNullCnvInt(prmDAT.Security.ToString()))
            SQL.AppendLine("     ,OpenFlg = " & clsUtil.gfncNullCnvInt(prmDAT.OpenFlg.ToString()))
            SQL.AppendLine("     ,ShowOnlyGroup = " & clsUtil.gfncNullCnvInt(prmDAT.ShowOnlyGroup.ToString()))
            SQL.AppendLine("     ,GakoAdr = " & clsUtil.gfncNullCnvStr(prmDAT.GakoAdr))
            SQL.AppendLine("     ,KochoNm = " & clsUtil.gfncNullCnvStr(prmDAT.KochoNm))
            SQL.AppendLine("     ,SotsugyoDate = " & clsUtil.gfncNullCnvStr(prmDAT.SotsugyoDate))
            SQL.AppendLine("     ,ShohonDate = " & clsUtil.gfncNullCnvStr(prmDAT.ShohonDate))
            SQL.AppendLine("     ,ShowKoumuID = " & clsUtil.gfncNullCnvInt(prmDAT.ShowKoumuID.ToString()))
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")

            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(prmDAT.TeacherId))

            _DB.Execute(SQL.ToString, False)

            ' The follow-up runs only when the loaded value (GakiseiRead) equals 0学期制 and the
            ' current Gakisei equals 2学期制_前期 or 2学期制_後期. All three are compared as integers
            ' through gfncEmptyCnvInt and InputCharTypeExtend.ToID. For example, if the entry was
            ' loaded as 0学期制 and then set to 2学期制_後期, both statements below run. If it was loaded
            ' as a 2学期制 value, they do not run.
            If clsUtil.gfncEmptyCnvInt(prmDAT.GakiseiRead) = CS.InputCharTypeExtend.ToID(CS.clsCst.学期制._0学期制) AndAlso
                (clsUtil.gfncEmptyCnvInt(prmDAT.Gakisei) = CS.InputCharTypeExtend.ToID(CS.clsCst.学期制._2学期制_前期) OrElse
                clsUtil.gfncEmptyCnvInt(prmDAT.Gakisei) = CS.InputCharTypeExtend.ToID(CS.clsCst.学期制._2学期制_後期)) Then

                SQL = New StringBuilder

                ' Deletes this teacher's M_SAIYO rows whose Gaki is 3. This runs as a separate
                ' statement after the M_SENSEI update has already been sent.
                SQL.AppendLine(" DELETE FROM M_SAIYO ")
                SQL.AppendLine(" WHERE ")
                SQL.AppendLine("     0 = 0 ")
                SQL.AppendLine(" AND ")
                SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(prmDAT.TeacherId))
                SQL.AppendLine(" AND ")
                SQL.AppendLine("     Gaki = 3 ")

                _DB.Execute(SQL.ToString, False)

                SQL = New StringBuilder

                ' This teacher's M_TANGEN rows with Gaki 3 are kept, but they are moved to Gaki 0
                ' and get HoryuFlg 1.
                SQL.AppendLine(" UPDATE M_TANGEN ")
                SQL.AppendLine(" SET ")
                SQL.AppendLine("      Gaki = 0 ")
                SQL.AppendLine("     ,HoryuFlg = 1 ")
                SQL.AppendLine(" WHERE ")
                SQL.AppendLine("     0 = 0 ")
                SQL.AppendLine(" AND ")
                SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(prmDAT.TeacherId))
                SQL.AppendLine(" AND ")
                SQL.AppendLine("     Gaki = 3 ")

                _DB.Execute(SQL.ToString, False)

            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Sends an UPDATE that sets only NGaki, NowNen and NowClassId for this TeacherId and leaves
    ''' every other column unchanged.
    ''' </summary>
    Private Sub UpdateDataNow(prmDAT As TC_INFO)

        Try
            Dim SQL As New StringBuilder

            SQL.AppendLine(" UPDATE M_SENSEI ")
            SQL.AppendLine(" SET ")

            SQL.AppendLine("      NGaki = " & clsUtil.gfncNullCnvInt(prmDAT.NGaki.ToString()))

            SQL.AppendLine("     ,NowNen = " & clsUtil.gfncNullCnvInt(prmDAT.NowNen.ToString()))
            SQL.AppendLine("     ,NowClassId = " & clsUtil.gfncNullCnvStr(prmDAT.NowClassId))

            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(prmDAT.TeacherId))

            _DB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Deletes only the M_SENSEI row for this TeacherId; the entry stays in LIST. Calling
    ''' updateM_SENSEI() again sends the DELETE again, and it then matches no rows.
    ''' </summary>
    Private Sub DeleteData(prmDAT As TC_INFO)

        Try
            Dim SQL As New StringBuilder

            SQL.AppendLine(" DELETE FROM M_SENSEI ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(prmDAT.TeacherId))

            _DB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Builds a new id: "T", then the current local time as twelve digits in the yyMMddHHmmss
    ''' format, then the result of clsRandom.RandomGetChars(3). Only the random part separates two
    ''' ids made in the same second. The id is not checked against M_SENSEI and is not added to
    ''' LIST.
    ''' </summary>
    Public Function SbnTeacherId() As String

        Try
            Dim STR As String

            ' The timestamp always has a fixed width of twelve digits, so the prefix and the time
            ' part take exactly the first thirteen characters.
            STR = "T" & DateTime.Now.ToString("yyMMddHHmmss") & clsRandom.RandomGetChars(3)

            Return STR

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region

End Class
