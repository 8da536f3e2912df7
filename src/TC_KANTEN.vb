' Holds one M_KANTEN row, keyed by TeacherId, the shared G_Nendo, TangenCd and Nyujun, and writes
' it through a clsDB. The code and score setters raise ModFlg only on a real change, AddFlg starts
' at 1, and callers set DelFlg. updateM_KANTEN reads these flags to run one delete, insert or
' update, then clears AddFlg and ModFlg. The > and < operators order records by SubjectCd, Gaki,
' TangenCd and Nyujun. Deleting a ティーチャー小単元 record also clears matching rows in M_TANGEN_SYO and
' D_TOKUTEN_SYO.
Option Strict On
Option Explicit On

Imports System.Text
Imports ComLib.DB
Imports ComLib.Common
Imports ComShare
Imports ComShare.GL.clsGlobal
Imports ComShare.clsUtil
Imports ComTangen.TANGEN
Imports ComShare.CS

Public Class TC_KANTEN

    ''' <summary>
    ''' These are plain auto-properties, so changing them never raises ModFlg. TeacherId, TangenCd
    ''' and Nyujun form the row key together with G_Nendo, and -1 or the empty string mean not yet
    ''' set.
    ''' </summary>
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property TangenCd As String = String.Empty
    Public Property Nyujun As Integer = -1
    Public Property PKantenCd As Integer = -1
    Public Property CKantenCd As Integer = -1

    ''' <summary>
    ''' Packs the pair as PKantenCd * 1000 + CKantenCd, so 2 and 5 give 2005. The setter splits 3012
    ''' back into 3 and 12, which round-trips only while CKantenCd stays within 0 to 999. The
    ''' defaults give -1001, which splits back to -1 and -1 because \ truncates toward zero and Mod
    ''' takes the dividend's sign.
    ''' </summary>
    Public Property KantenCd As Integer
        Get
            Return PKantenCd * 1000 + CKantenCd
        End Get
        Set(value As Integer)
            ' Assigning the current value, as CopyProperty does for unchanged data, leaves ModFlg
            ' as it is.
            If value <> PKantenCd * 1000 + CKantenCd Then
                PKantenCd = value \ 1000
                CKantenCd = value Mod 1000
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts at -1. This setter and the two score setters below raise ModFlg only when the value
    ''' differs.
    ''' </summary>
    Private _Haiten As Integer = -1
    Public Property Haiten As Integer
        Get
            Return _Haiten
        End Get
        Set(value As Integer)
            If value <> _Haiten Then
                _Haiten = value
                ModFlg = 1
            End If
        End Set
    End Property
    Private _HyokaA As Integer = -1
    Public Property HyokaA As Integer
        Get
            Return _HyokaA
        End Get
        Set(value As Integer)
            If value <> _HyokaA Then
                _HyokaA = value
                ModFlg = 1
            End If
        End Set
    End Property
    Private _HyokaB As Integer = -1
    Public Property HyokaB As Integer
        Get
            Return _HyokaB
        End Get
        Set(value As Integer)
            If value <> _HyokaB Then
                _HyokaB = value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>
    ''' SubjectCd and Gaki feed Compare, and TangenKbn chooses the cascade in DeleteData. None of
    ''' these five fields is written to M_KANTEN.
    ''' </summary>
    Public Property Gaki As Integer = -1
    Public Property SubjectCd As Integer = -1
    Public Property TangenKbn As Integer = -1
    Public Property HoryuFlg As Integer = -1
    Public Property Sort As Integer = -1

    Public Property HaitenEx As Decimal = -1
    Public Property HyokaAEx As Decimal = -1
    Public Property HyokaBEx As Decimal = -1

    ''' <summary>
    ''' A value of 1 means set, so a new object counts as to-be-inserted, unmodified and not
    ''' deleted. After a write, updateM_KANTEN sets AddFlg and ModFlg to 0 but never resets DelFlg.
    ''' </summary>
    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1
    Public Property DelFlg As Integer = -1


    ''' <summary>
    ''' Returns a copy of every field, so totals can be set on it without changing this record.
    ''' </summary>
    Public Function Clone() As TC_KANTEN
        ' A shallow copy is enough because every field is a value type or an immutable String. The
        ' copy also carries the flags.
        Return DirectCast(MemberwiseClone(), TC_KANTEN)
    End Function

    ''' <summary>
    ''' 他クラスの各プロパティの値をこのクラスのプロパティへコピーします
    ''' </summary>
    ''' <param name="prmDAT">コピー元クラス</param>
    Public Sub CopyProperty(prmDAT As TC_KANTEN)

        ' Copying through the setters sets ModFlg when the code or any score differs, and KantenCd
        ' travels packed and is split again. DelFlg is assigned directly, while TeacherId,
        ' TangenCd, Nyujun and the other fields are not copied.
        Me.KantenCd = prmDAT.KantenCd
        Me.Haiten = prmDAT.Haiten
        Me.HyokaA = prmDAT.HyokaA
        Me.HyokaB = prmDAT.HyokaB
        Me.DelFlg = prmDAT.DelFlg

    End Sub

    '2016.01.17 #番号3
    '************************* 関数概要 ******************************
    ' 機能：  比較結果列挙
    '*****************************************************************
    Private Enum 比較結果
        大きい = 0
        小さい = 1
        等しい = 2
    End Enum
    '************************* 関数概要 ******************************
    ' 機能：  独自関数定義
    ' 返り値：比較結果
    '*****************************************************************
    Private Function Compare(ByVal DAT As TC_KANTEN) As 比較結果

        '教科が異なっていだら
        If Me.SubjectCd < DAT.SubjectCd Then
            ' Fields decide in the order SubjectCd, Gaki, TangenCd, Nyujun, and a later field is
            ' checked only when all earlier ones are equal. TangenCd compares as text, so "10"
            ' sorts before "9".
            Return 比較結果.小さい
        ElseIf Me.SubjectCd > DAT.SubjectCd Then
            Return 比較結果.大きい

            '学年が異なっていだら
        ElseIf Me.Gaki < DAT.Gaki Then
            Return 比較結果.小さい
        ElseIf Me.Gaki > DAT.Gaki Then
            Return 比較結果.大きい

            '単元コードが異なっていだら
        ElseIf Me.TangenCd < DAT.TangenCd Then
            Return 比較結果.小さい
        ElseIf Me.TangenCd > DAT.TangenCd Then
            Return 比較結果.大きい

            '入力順が異なっていだら
        ElseIf Me.Nyujun < DAT.Nyujun Then
            Return 比較結果.小さい
        ElseIf Me.Nyujun > DAT.Nyujun Then
            Return 比較結果.大きい

        Else
            ' TeacherId, Nen and KantenCd play no part, so different records can compare equal.
            Return 比較結果.等しい
        End If

    End Function
    '2016.01.17 #番号3
    '************************* 関数概要 ******************************
    ' 機能：  独自関数定義
    ' 返り値：Boolean型
    '*****************************************************************
    Public Shared Operator >(ByVal DAT1 As TC_KANTEN, ByVal DAT2 As TC_KANTEN) As Boolean

        ' For equal records both > and < return False, so equality shows as neither being True.
        If DAT1.Compare(DAT2) = 比較結果.大きい Then
            Return True
        Else
            Return False
        End If
    End Operator
    '2016.01.17 #番号3
    '************************* 関数概要 ******************************
    ' 機能：  独自関数定義
    ' 返り値：Boolean型
    '*****************************************************************
    Public Shared Operator <(ByVal DAT1 As TC_KANTEN, ByVal DAT2 As TC_KANTEN) As Boolean

        If DAT1.Compare(DAT2) = 比較結果.小さい Then
            Return True
        Else
            Return False
        End If
    End Operator

    ''' <summary>
    ''' 変換点【一覧表示用プロパティ】
    ''' 計算後の変換点の小数点以下は切り捨て
    ''' </summary>
    Public ReadOnly Property DispHantenEx As Integer
        Get
            ' CInt raises OverflowException when the result of ToRoundDown falls outside the
            ' Integer range.
            Return CInt(ToRoundDown(Me.HaitenEx, 0))
        End Get
    End Property

    '2016.01.17 #番号3
    '************************* 関数概要 ******************************
    ' 機能：  独自関数定義
    '*****************************************************************
    Public Sub updateM_KANTEN(prmDB As clsDB)
        ' Exceptions are rethrown unchanged and skip the flag resets at the end, so a later call
        ' retries the same action.
        Try

            ' A new record whose key already exists becomes an update instead of a second insert.
            ' For example, AddFlg 1 and ModFlg -1 with a matching row become AddFlg 0 and ModFlg
            ' 1, so UpdateData runs.
            If Me.AddFlg = 1 Then
                If ExistData(prmDB) = True Then
                    Me.AddFlg = 0
                    Me.ModFlg = 1
                End If
            End If

            ' Delete wins over insert and update, and at most one of them runs per call.
            ' DeleteData runs even if the row was never saved.
            If Me.DelFlg = 1 Then
                DeleteData(prmDB)
            ElseIf Me.AddFlg = 1 Then
                InsertData(prmDB)
            ElseIf Me.ModFlg = 1 Then
                UpdateData(prmDB)
            End If

            ' Both flags end at 0 whichever branch ran, so a repeat call writes nothing unless a
            ' flag is raised again. While DelFlg stays 1, each call runs DeleteData again.
            Me.AddFlg = 0
            Me.ModFlg = 0

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when at least one row has this key. UpdateData and DeleteData address rows with
    ''' the same four conditions.
    ''' </summary>
    Private Function ExistData(prmDB As clsDB) As Boolean ' 主キーの存在チェック
        Dim blnRet As Boolean = False
        Try
            Dim strSQL As New StringBuilder

            strSQL.AppendLine(" SELECT ")
            strSQL.AppendLine("      TeacherId ")
            strSQL.AppendLine(" FROM ")
            strSQL.AppendLine("      M_KANTEN ")
            strSQL.AppendLine(" WHERE ")
            ' 0 = 0 is always true, so each real condition, here and below, can start with AND.
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            ' Nendo comes from the shared G_Nendo, not from this object, so the row addressed
            ' depends on that value at call time.
            strSQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TangenCd = " & clsUtil.gfncNullCnvStr(Me.TangenCd))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nyujun = " & clsUtil.gfncNullCnvInt(Me.Nyujun.ToString))

            Using dt As DataTable = prmDB.Fill(strSQL.ToString)
                If dt.Rows.Count > 0 Then
                    blnRet = True
                End If
            End Using
        Catch ex As Exception
            Throw
        End Try

        Return blnRet

    End Function
    Private Sub InsertData(prmDB As clsDB)
        Try

            Dim strSQL As New StringBuilder

            strSQL.AppendLine(" INSERT INTO M_KANTEN ( ")
            strSQL.AppendLine("      TeacherId ")
            strSQL.AppendLine("     ,Nendo ")
            strSQL.AppendLine("     ,TangenCd")
            strSQL.AppendLine("     ,Nyujun ")
            strSQL.AppendLine("     ,KantenCd ")
            strSQL.AppendLine("     ,RyoikiCd ")
            strSQL.AppendLine("     ,Haiten ")
            strSQL.AppendLine("     ,HyokaA ")
            strSQL.AppendLine("     ,HyokaB ")
            strSQL.AppendLine(" ) VALUES ( ")
            strSQL.AppendLine("      " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.TangenCd))
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Nyujun.ToString))
            ' The packed code is stored split, with PKantenCd in the KantenCd column and CKantenCd
            ' in RyoikiCd, so 2005 is written as 2 and 5. UpdateData uses the same mapping.
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.PKantenCd.ToString))
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.CKantenCd.ToString))
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Haiten.ToString))
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.HyokaA.ToString))
            strSQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.HyokaB.ToString))
            strSQL.AppendLine(" ) ")

            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites only the code and score columns, and if no row has this key, nothing changes.
    ''' </summary>
    Private Sub UpdateData(prmDB As clsDB)
        Try

            Dim strSQL As New StringBuilder

            strSQL.AppendLine(" UPDATE M_KANTEN SET ")
            strSQL.AppendLine("      KantenCd = " & clsUtil.gfncNullCnvInt(Me.PKantenCd.ToString))
            strSQL.AppendLine("     ,RyoikiCd = " & clsUtil.gfncNullCnvInt(Me.CKantenCd.ToString))
            strSQL.AppendLine("     ,Haiten = " & clsUtil.gfncNullCnvInt(Me.Haiten.ToString))
            strSQL.AppendLine("     ,HyokaA = " & clsUtil.gfncNullCnvInt(Me.HyokaA.ToString))
            strSQL.AppendLine("     ,HyokaB = " & clsUtil.gfncNullCnvInt(Me.HyokaB.ToString))
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TangenCd = " & clsUtil.gfncNullCnvStr(Me.TangenCd))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nyujun = " & clsUtil.gfncNullCnvInt(Me.Nyujun.ToString))

            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub DeleteData(prmDB As clsDB)
        Try

            Dim strSQL As New StringBuilder

            strSQL.AppendLine(" DELETE FROM M_KANTEN ")
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TangenCd = " & clsUtil.gfncNullCnvStr(Me.TangenCd))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nyujun = " & clsUtil.gfncNullCnvInt(Me.Nyujun.ToString))

            prmDB.Execute(strSQL.ToString, False)


            '観点削除時に単元が「ティーチャー小単元」のとき、テーブルM_TANGEN_SYOからも観点に関するデータを削除
            If Me.TangenKbn = CInt(CS.clsCst.単元区分.ティーチャー小単元.ToID) Then

                ' Runs only for the ティーチャー小単元 kind. A new StringBuilder is needed for each
                ' statement, or the previous DELETE text would be sent again.
                strSQL = New StringBuilder
                strSQL.AppendLine(" DELETE FROM M_TANGEN_SYO ")
                strSQL.AppendLine(" WHERE ")
                strSQL.AppendLine("     0 = 0 ")
                strSQL.AppendLine(" AND ")
                strSQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
                strSQL.AppendLine(" AND ")
                strSQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(G_Nendo.ToString))
                strSQL.AppendLine(" AND ")
                ' Rows here are matched on Nen and on both code parts instead of Nyujun.
                strSQL.AppendLine("     Nen = " & clsUtil.gfncNullCnvInt(Me.Nen.ToString))
                strSQL.AppendLine(" AND ")
                strSQL.AppendLine("     TangenCd = " & clsUtil.gfncNullCnvStr(Me.TangenCd))
                strSQL.AppendLine(" AND ")
                strSQL.AppendLine("     KantenCd = " & clsUtil.gfncNullCnvInt(Me.PKantenCd.ToString))
                strSQL.AppendLine(" AND ")
                strSQL.AppendLine("     RyoikiCd = " & clsUtil.gfncNullCnvInt(Me.CKantenCd.ToString))

                prmDB.Execute(strSQL.ToString, False)


                'UPD 2010/09/28 学習シートDB移植修正 -------------------- START
                '観点削除時に対応する得点表は削除
                strSQL = New StringBuilder
                strSQL.AppendLine(" DELETE FROM D_TOKUTEN_SYO ")
                strSQL.AppendLine(" WHERE ")
                strSQL.AppendLine("     0 = 0 ")
                strSQL.AppendLine(" AND ")
                ' Every JidoId that starts with TeacherId matches. Quotes in TeacherId are doubled
                ' here directly, since this value does not pass through gfncNullCnvStr.
                strSQL.AppendLine("     JidoId LIKE '" & Replace(Me.TeacherId, "'", "''") & "%'") 'ｼｽﾃﾑ判別してからWHEREで抽出できるようにした
                strSQL.AppendLine(" AND ")
                strSQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(G_Nendo.ToString))
                strSQL.AppendLine(" AND ")
                strSQL.AppendLine("     TGKbn = " & 1) '小単元得点
                strSQL.AppendLine(" AND ")
                strSQL.AppendLine("     TangenCd = " & clsUtil.gfncNullCnvStr(Me.TangenCd))
                strSQL.AppendLine(" AND ")
                strSQL.AppendLine("     KantenCd = " & clsUtil.gfncNullCnvInt(Me.PKantenCd.ToString))
                strSQL.AppendLine(" AND ")
                strSQL.AppendLine("     RyoikiCd = " & clsUtil.gfncNullCnvInt(Me.CKantenCd.ToString))

                ' The DELETEs are separate Execute calls, so if a later one throws, the earlier
                ' ones have already been sent before the exception reaches updateM_KANTEN.
                prmDB.Execute(strSQL.ToString, False)
                'UPD 2010/09/28 学習シートDB移植修正 -------------------- END

            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
