' Holds one M_TANGEN_HOJO row, identified by TeacherId, the shared G_Nendo, Nen, SubjectCd,
' TangenCd and RenNo, and writes its pending change back through a clsDB. The tracked property
' setters raise ModFlg only when a value actually changes, and AddFlg starts at 1, so a fresh
' instance counts as new. updateM_TANGEN_HOJO first calls ExistData so that a "new" row already in
' the table is updated instead. It then runs at most one of DeleteData, InsertData or UpdateData
' and clears AddFlg and ModFlg. The > and < operators order instances by SubjectCd, TangenCd and
' Sort.
Option Strict On
Option Explicit On
Imports ComLib.DB
Imports ComShare
Imports ComShare.GL
Imports System.Text.StringBuilder

''' <summary>
''' 単元別配点
''' </summary>
''' <remarks>M_TANGEN_HOJO</remarks>
Public Class TC_TANGEN_HOJO

    ''' <summary>
    ''' TeacherId, Nen, SubjectCd, TangenCd and RenNo form the row key together with G_Nendo in
    ''' every WHERE clause below. They have no change tracking, and CopyProperty does not copy them.
    ''' </summary>
    Public Property TeacherId As String = String.Empty

    Public Property Nen As Integer = -1

    Public Property SubjectCd As Integer = -1

    Public Property TangenCd As String = String.Empty

    Public Property RenNo As Integer = -1

    ''' <summary>
    ''' PKantenCd is written to the KantenCd column and CKantenCd to the RyoikiCd column. A
    ''' PKantenCd of -1 makes the KantenCd getter return -1.
    ''' </summary>
    Public Property PKantenCd As Integer = -1

    Public Property CKantenCd As Integer = -1

    Private _KantenCd As Integer = -1
    ''' <summary>
    ''' Single-value view of the PKantenCd/CKantenCd pair. The getter combines them through
    ''' GetKanten unless PKantenCd is -1, and the setter derives both parts from one value through
    ''' GetPKanten and GetCKanten.
    ''' </summary>
    Public Property KantenCd As Integer
        Get
            If PKantenCd = -1 Then
                Return -1
            End If
            Return GetKanten(PKantenCd, CKantenCd)
        End Get
        Set(ByVal Value As Integer)
            ' Compares against GetKanten directly rather than through the getter, so the -1
            ' shortcut does not apply here. Only a differing value rewrites the pair and raises
            ' ModFlg.
            If Value <> GetKanten(PKantenCd, CKantenCd) Then
                PKantenCd = GetPKanten(Value)
                CKantenCd = GetCKanten(Value)
                ModFlg = 1
            End If
        End Set
    End Property

    Private _KantenNm As String = String.Empty
    Public Property KantenNm() As String
        Get
            Return _KantenNm
        End Get
        Set(ByVal Value As String)
            ' As in the other tracked setters, assigning an equal value leaves ModFlg as it is, so
            ' reassigning unchanged data does not lead to an UPDATE.
            If Value <> _KantenNm Then
                _KantenNm = Value
                ModFlg = 1
            End If
        End Set
    End Property

    Private _Komoku As String = String.Empty
    Public Property Komoku() As String
        Get
            Return _Komoku
        End Get
        Set(ByVal Value As String)
            If Value <> _Komoku Then
                _Komoku = Value
                ModFlg = 1
            End If
        End Set
    End Property

    Private _Gengo As Integer = -1
    Public Property Gengo() As Integer
        Get
            Return _Gengo
        End Get
        Set(ByVal Value As Integer)
            If Value <> _Gengo Then
                _Gengo = Value
                ModFlg = 1
            End If
        End Set
    End Property

    Private _Sort As Integer = -1
    Public Property Sort() As Integer
        Get
            Return _Sort
        End Get
        Set(ByVal Value As Integer)
            If Value <> _Sort Then
                _Sort = Value
                ModFlg = 1
            End If
        End Set
    End Property

    Private _UseTest As Integer = -1
    Public Property UseTest() As Integer
        Get
            Return _UseTest
        End Get
        Set(ByVal Value As Integer)
            If Value <> _UseTest Then
                _UseTest = Value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' New instances start with AddFlg = 1 and ModFlg/DelFlg = -1, so until saved the object is
    ''' treated as an insert. Each flag is acted on only when it equals 1.
    ''' </summary>
    Public Property AddFlg As Integer = 1

    Public Property ModFlg As Integer = -1

    Public Property DelFlg As Integer = -1

    Public Property CheckFlg As Boolean = False

    ''' <summary>
    ''' プロパティをコピーする
    ''' </summary>
    Public Sub CopyProperty(ByVal prmDAT As TC_TANGEN_HOJO)
        ' The pair is copied directly, so ModFlg is set here when PKantenCd or CKantenCd differs.
        ' The setters below set it for each changed field.
        If Me.PKantenCd <> prmDAT.PKantenCd OrElse Me.CKantenCd <> prmDAT.CKantenCd Then
            ModFlg = 1
        End If
        ' DelFlg and the pair are assigned directly and do not touch ModFlg, while the other
        ' fields go through their setters. Key fields, AddFlg and CheckFlg are not copied, so this
        ' instance keeps its own row identity.
        Me.PKantenCd = prmDAT.PKantenCd
        Me.CKantenCd = prmDAT.CKantenCd
        Me.KantenNm = prmDAT.KantenNm
        Me.Komoku = prmDAT.Komoku
        Me.Gengo = prmDAT.Gengo
        Me.Sort = prmDAT.Sort
        Me.UseTest = prmDAT.UseTest
        Me.DelFlg = prmDAT.DelFlg
    End Sub

    ''' <summary>
    ''' The first differing key decides, in the order SubjectCd, TangenCd as a string, then Sort.
    ''' Example: SubjectCd 2 vs 2 and TangenCd "01" vs "02" gives 小さい without looking at Sort.
    ''' </summary>
    Private Function Compare(ByVal DAT As TC_TANGEN_HOJO) As 比較結果
        '教科コード比較
        If Me.SubjectCd < DAT.SubjectCd Then
            Return 比較結果.小さい
        ElseIf Me.SubjectCd > DAT.SubjectCd Then
            Return 比較結果.大きい
        End If
        '単元コード比較
        If Me.TangenCd < DAT.TangenCd Then
            Return 比較結果.小さい
        ElseIf Me.TangenCd > DAT.TangenCd Then
            Return 比較結果.大きい
        End If
        '並び順比較
        If Me.Sort < DAT.Sort Then
            Return 比較結果.小さい
        ElseIf Me.Sort > DAT.Sort Then
            Return 比較結果.大きい
        End If
        Return 比較結果.等しい
    End Function

    ''' <summary>
    ''' Both operators return False when Compare gives 等しい, so two instances with equal keys are
    ''' neither greater nor smaller than each other.
    ''' </summary>
    Public Shared Operator >(ByVal DAT1 As TC_TANGEN_HOJO, ByVal DAT2 As TC_TANGEN_HOJO) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.大きい Then
            Return True
        End If
        Return False
    End Operator

    Public Shared Operator <(ByVal DAT1 As TC_TANGEN_HOJO, ByVal DAT2 As TC_TANGEN_HOJO) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.小さい Then
            Return True
        End If
        Return False
    End Operator

    ''' <summary>
    ''' M_TANGEN_HOJO更新
    ''' </summary>
    Public Sub updateM_TANGEN_HOJO(ByVal prmDB As clsDB)

        Try
            ' For a flagged-new instance, ExistData looks up the key. If a row is already there,
            ' the flags switch so that the save becomes an UPDATE instead of a second INSERT.
            If Me.AddFlg = 1 Then
                'データが存在するかどうかチェックし
                '無ければ追加、あれば更新にまわる
                If ExistData(prmDB) Then
                    Me.AddFlg = 0
                    Me.ModFlg = 1
                End If
            End If

            ' DelFlg takes priority over AddFlg, and AddFlg over ModFlg. If none of them is 1, no
            ' statement is sent.
            If Me.DelFlg = 1 Then
                Call DeleteData(prmDB)
            ElseIf Me.AddFlg = 1 Then
                Call InsertData(prmDB)
            ElseIf Me.ModFlg = 1 Then
                Call UpdateData(prmDB)
            End If

            ' Reached only after the statement succeeded. When an exception is rethrown, the flags
            ' keep their values and a later call repeats the same action. DelFlg is not reset
            ' here.
            Me.AddFlg = 0
            Me.ModFlg = 0

        Catch ex As Exception
            Throw
        End Try

    End Sub


    Private Function ExistData(ByVal prmDB As clsDB) As Boolean

        Dim blnExistData As Boolean = False

        Try
            ' Only the row count is used; the selected column is never read. Nendo comes from the
            ' shared G_Nendo, not from this instance.
            Dim strSQL As New Text.StringBuilder
            strSQL.AppendLine(" SELECT")
            strSQL.AppendLine("      TeacherId")
            strSQL.AppendLine(" FROM")
            strSQL.AppendLine("      M_TANGEN_HOJO ")
            strSQL.AppendLine(" WHERE ")
            ' The constant 0 = 0 lets every real condition be appended with a leading AND.
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            ' Each value is turned into SQL text by gfncNullCnvStr or gfncNullCnvInt and
            ' concatenated into the statement. Integer properties are passed through ToString
            ' first.
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     SubjectCd = " & gfncNullCnvInt(Me.SubjectCd.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TangenCd = " & gfncNullCnvStr(Me.TangenCd))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     RenNo = " & gfncNullCnvInt(Me.RenNo.ToString))
            Using dt As DataTable = prmDB.Fill(strSQL.ToString)
                If dt.Rows.Count > 0 Then
                    blnExistData = True
                End If
            End Using

        Catch ex As Exception
            Throw
        End Try

        Return blnExistData
    End Function

    ''' <summary>
    ''' M_TANGEN_HOJO追加
    ''' </summary>
    Private Sub InsertData(ByVal prmDB As clsDB)

        Try
            Dim strSQL As New Text.StringBuilder

            strSQL.AppendLine(" INSERT INTO M_TANGEN_HOJO ( ")
            strSQL.AppendLine("      TeacherId ")
            strSQL.AppendLine("     ,Nendo ")
            strSQL.AppendLine("     ,Nen ")
            strSQL.AppendLine("     ,SubjectCd")
            strSQL.AppendLine("     ,TangenCd")
            ' The column list must stay in step with the VALUES list below, where PKantenCd fills
            ' KantenCd and CKantenCd fills RyoikiCd.
            strSQL.AppendLine("     ,KantenCd")
            strSQL.AppendLine("     ,RyoikiCd")
            strSQL.AppendLine("     ,RenNo")
            strSQL.AppendLine("     ,KantenNm")
            strSQL.AppendLine("     ,Komoku")
            strSQL.AppendLine("     ,Gengo")
            strSQL.AppendLine("     ,Sort")
            strSQL.AppendLine("     ,UseTest")
            strSQL.AppendLine(" ) VALUES ( ")
            strSQL.AppendLine("      " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine("     ," & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.SubjectCd.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.TangenCd))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.PKantenCd.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.CKantenCd.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.RenNo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.KantenNm))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.Komoku))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Gengo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Sort.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.UseTest.ToString))
            strSQL.AppendLine(" ) ")
            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' M_TANGEN_HOJOデータ更新
    ''' </summary>
    Private Sub UpdateData(ByVal prmDB As clsDB)

        Try
            Dim strSQL As New Text.StringBuilder

            strSQL.AppendLine(" UPDATE M_TANGEN_HOJO SET ")
            ' Every editable column is rewritten, not only the changed ones, using the same
            ' PKantenCd→KantenCd and CKantenCd→RyoikiCd mapping as InsertData. The WHERE clause
            ' uses the same six-column key as ExistData.
            strSQL.AppendLine("      KantenCd = " & gfncNullCnvInt(Me.PKantenCd.ToString))
            strSQL.AppendLine("     ,RyoikiCd = " & gfncNullCnvInt(Me.CKantenCd.ToString))
            strSQL.AppendLine("     ,KantenNm = " & gfncNullCnvStr(Me.KantenNm))
            strSQL.AppendLine("     ,Komoku = " & gfncNullCnvStr(Me.Komoku))
            strSQL.AppendLine("     ,Gengo = " & gfncNullCnvInt(Me.Gengo.ToString))
            strSQL.AppendLine("     ,Sort = " & gfncNullCnvInt(Me.Sort.ToString))
            strSQL.AppendLine("     ,UseTest = " & gfncNullCnvInt(Me.UseTest.ToString))

            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     SubjectCd = " & gfncNullCnvInt(Me.SubjectCd.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TangenCd = " & gfncNullCnvStr(Me.TangenCd))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     RenNo = " & gfncNullCnvInt(Me.RenNo.ToString))
            prmDB.Execute(strSQL.ToString, False)


        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' M_TANGEN_HOJO削除
    ''' 関連データ削除
    ''' </summary>
    Private Sub DeleteData(ByVal prmDB As clsDB)

        Try
            '単元別配点
            Dim cmd As New Text.StringBuilder
            ' First removes this row by the full key used in ExistData and UpdateData.
            cmd.AppendLine(" DELETE FROM M_TANGEN_HOJO ")
            cmd.AppendLine(" WHERE ")
            cmd.AppendLine("     0 = 0 ")
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     SubjectCd = " & gfncNullCnvInt(Me.SubjectCd.ToString))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     TangenCd = " & gfncNullCnvStr(Me.TangenCd))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     RenNo = " & gfncNullCnvInt(Me.RenNo.ToString))
            prmDB.Execute(cmd.ToString, False)

            '単元別入力情報
            cmd = New Text.StringBuilder
            ' Then removes D_TOKUTEN_HOJO rows with the same G_Nendo, SubjectCd, TangenCd and
            ' RenNo. This table is narrowed by JidoId through the subquery below, not by TeacherId
            ' or Nen columns of its own.
            cmd.AppendLine(" DELETE FROM D_TOKUTEN_HOJO ")
            cmd.AppendLine(" WHERE ")
            cmd.AppendLine("     0 = 0 ")
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     SubjectCd = " & gfncNullCnvInt(Me.SubjectCd.ToString))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     TangenCd = " & gfncNullCnvStr(Me.TangenCd))
            cmd.AppendLine(" AND ")
            cmd.AppendLine("     RenNo = " & gfncNullCnvInt(Me.RenNo.ToString))
            cmd.AppendLine(" AND ")
            ' The JidoId values come from D_JIDO_CLASS rows whose ClassIdJido equals their
            ' ClassId, joined to D_JIDO on class and JidoId and to M_CLASS rows for G_TeacherId
            ' and G_Nen. Those globals are used here, not Me.TeacherId and Me.Nen.
            cmd.AppendLine("     JidoId IN (")
            cmd.AppendLine("         SELECT A.JidoId")
            cmd.AppendLine("         FROM ")
            cmd.AppendLine("             D_JIDO_CLASS A ")
            cmd.AppendLine("         INNER JOIN ")
            cmd.AppendLine("             D_JIDO B ")
            cmd.AppendLine("         ON ")
            cmd.AppendLine("             A.ClassIdJido = B.ClassId ")
            cmd.AppendLine("         AND ")
            cmd.AppendLine("             A.JidoId = B.JidoId ")
            cmd.AppendLine("         INNER JOIN ")
            cmd.AppendLine("             M_CLASS C ")
            cmd.AppendLine("         ON ")
            cmd.AppendLine("             B.ClassId = C.ClassId ")
            cmd.AppendLine("         AND")
            cmd.AppendLine("             C.TeacherId = " & gfncNullCnvStr(G_TeacherId))
            cmd.AppendLine("         AND")
            cmd.AppendLine("             C.Nen = " & gfncNullCnvInt(G_Nen.ToString))
            cmd.AppendLine("         WHERE ")
            cmd.AppendLine("             0 = 0")
            cmd.AppendLine("         AND")
            cmd.AppendLine("             A.ClassIdJido = A.ClassId")
            cmd.AppendLine("     )")
            ' The two DELETEs are separate Execute calls, so if this one fails, the exception
            ' propagates after the first statement has already been sent.
            prmDB.Execute(cmd.ToString, False)
        Catch ex As Exception
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Result of Compare, seen from Me against the argument; only the &gt; and &lt; operators read
    ''' it.
    ''' </summary>
    Private Enum 比較結果
        大きい = 0
        小さい = 1
        等しい = 2
    End Enum

End Class
