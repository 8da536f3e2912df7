' Holds one editable ratio-and-weight row of the M_SAIYO_KANTEN table and writes it back to the
' database. Key properties name the row; setters on RitsuA, RitsuB, TestOmomi and HojoOmomi raise
' ModFlg when a value actually changes. updateM_SAIYO_KANTEN reads DelFlg, AddFlg and ModFlg to
' choose one of DeleteData, InsertData or UpdateData, then clears AddFlg and ModFlg. The > and <
' operators order rows by Gaki, then TestKbn, then SubjectCd.
Imports ComLib.DB.clsDB
Imports ComShare
Imports ComShare.GL.clsGlobal
Imports ComLib.DB
Imports System.Text
Public Class TC_SAIYOKANTEN

    ''' <summary>
    ''' TeacherId, Nen, Gaki, SubjectCd, TestKbn and KantenCd, together with the global G_Nendo,
    ''' make up the row key that every INSERT and WHERE clause below uses. They are plain
    ''' auto-properties, so changing them never raises ModFlg.
    ''' </summary>
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property Gaki As Integer = -1
    Public Property SubjectCd As Integer = -1
    Public Property TestKbn As Integer = -1
    Public Property KantenCd As Integer = -1
    ''' <summary>
    ''' A value of -1 means not yet captured. The first RitsuA assignment fills it, and
    ''' updateM_SAIYO_KANTEN overwrites it with the current RitsuA after a save, so between saves it
    ''' keeps the ratio from before the pending edits.
    ''' </summary>
    Public Property OriginalRitsuA As Integer = -1    ''↓未保存の時点の比率Aを保持
    Public Property OriginalRitsuB As Integer = -1    ''↓未保存の時点の比率Bを保持
    Private _RitsuA As Integer = -1
    Private _RitsuB As Integer = -1
    Public Property RitsuA() As Integer
        Get
            Return _RitsuA
        End Get
        Set(ByVal value As Integer)
            ' Example on a new object: RitsuA = 40 sets OriginalRitsuA to 40, stores 40 and sets
            ' ModFlg to 1. A later RitsuA = 60 leaves OriginalRitsuA at 40.
            If OriginalRitsuA = -1 Then OriginalRitsuA = value  ''↓オリジナルが設定されていなければ値を設定する
            ' Assigning the value already held does nothing, so it neither marks the row modified
            ' nor triggers an UPDATE.
            If value <> _RitsuA Then
                _RitsuA = value
                ModFlg = 1
            End If
        End Set
    End Property
    Public Property RitsuB() As Integer
        Get
            Return _RitsuB
        End Get
        Set(ByVal value As Integer)
            If OriginalRitsuB = -1 Then OriginalRitsuB = value  ''↓オリジナルが設定されていなければ値を設定する
            If value <> _RitsuB Then
                _RitsuB = value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>
    ''' Both weights start at -1, so the first assignment of any other value marks the row modified,
    ''' the same as with the ratios.
    ''' </summary>
    Private _TestOmomi As Decimal = -1      'テスト用重み
    Private _HojoOmomi As Decimal = -1      '補助簿用重み

    Public Property TestOmomi() As Decimal
        Get
            Return _TestOmomi
        End Get
        Set(ByVal value As Decimal)
            '一致しない時
            If value <> _TestOmomi Then
                _TestOmomi = value          '値をコピー
                ModFlg = 1                  '変更フラグをON
            End If
        End Set
    End Property
    Public Property HojoOmomi() As Decimal
        Get
            Return _HojoOmomi
        End Get
        Set(ByVal value As Decimal)
            '一致しない時
            If value <> _HojoOmomi Then
                _HojoOmomi = value          '値をコピー
                ModFlg = 1                  '変更フラグをON
            End If
        End Set
    End Property


    'ADDFlg
    Public Property AddFlg As Integer = 1
    'modFlg
    Public Property ModFlg As Integer = -1
    'DelFlg
    Public Property DelFlg As Integer = -1

    '========================================================================================
    'Name	    : CopyProperty
    'Content	: 全プロパティコピー処理
    'Argument	: ARG1 - コピー元
    'Caution	: 
    'Written	: 2014.06.09
    '========================================================================================
    Public Sub CopyProperty(ByVal prmDAT As TC_SAIYOKANTEN)
        ' Copies through the property setters, so ModFlg is raised only for values that differ and
        ' the originals are captured only if still -1. Key fields, AddFlg and ModFlg are not taken
        ' from the source.
        RitsuA = prmDAT.RitsuA
        RitsuB = prmDAT.RitsuB
        TestOmomi = prmDAT.TestOmomi
        HojoOmomi = prmDAT.HojoOmomi
        ' DelFlg is copied as is, so a source row marked for deletion makes this row be deleted on
        ' the next update.
        DelFlg = prmDAT.DelFlg
    End Sub

    ''' <summary>
    ''' Only Compare and the two operators use this result; the numeric values carry no meaning of
    ''' their own.
    ''' </summary>
    Private Enum 比較結果
        大きい = 0
        小さい = 1
        等しい = 2
    End Enum

    ''' <summary>
    ''' Compares Gaki first, then TestKbn, then SubjectCd; the first field that differs decides.
    ''' Example: Gaki 1/TestKbn 2 against Gaki 1/TestKbn 3 gives 小さい. Nen, KantenCd and TeacherId
    ''' are not compared, so rows differing only there come out 等しい.
    ''' </summary>
    Private Function Compare(ByVal DAT As TC_SAIYOKANTEN) As 比較結果

        If Me.Gaki < DAT.Gaki Then
            Return 比較結果.小さい
        ElseIf Me.Gaki > DAT.Gaki Then
            Return 比較結果.大きい
        ElseIf Me.TestKbn < DAT.TestKbn Then
            Return 比較結果.小さい
        ElseIf Me.TestKbn > DAT.TestKbn Then
            Return 比較結果.大きい
        ElseIf Me.SubjectCd < DAT.SubjectCd Then
            Return 比較結果.小さい
        ElseIf Me.SubjectCd > DAT.SubjectCd Then
            Return 比較結果.大きい
        Else
            Return 比較結果.等しい
        End If

    End Function

    ''' <summary>
    ''' Returns True only for 大きい, so for 等しい rows both &gt; and &lt; are False.
    ''' </summary>
    Public Shared Operator >(ByVal DAT1 As TC_SAIYOKANTEN, ByVal DAT2 As TC_SAIYOKANTEN) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.大きい Then
            Return True
        Else
            Return False
        End If
    End Operator

    ''' <summary>
    ''' Mirror of the &gt; operator: returns True only when Compare yields 小さい.
    ''' </summary>
    Public Shared Operator <(ByVal DAT1 As TC_SAIYOKANTEN, ByVal DAT2 As TC_SAIYOKANTEN) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.小さい Then
            Return True
        Else
            Return False
        End If
    End Operator

    '========================================================================================
    'Name	    : updateM_SAIYO_KANTEN
    'Content	: M_SAIYO_KANTEN データ更新処理
    'Argument	: ARG1 - DB
    'Caution	: 
    'Written	: 2014.01.13
    '========================================================================================
    Public Sub updateM_SAIYO_KANTEN(ByVal prmDB As clsDB)
        Try
            ' Delete outranks insert and insert outranks update. A row that is new and also edited
            ' is therefore inserted once, carrying its current values.
            If (DelFlg = 1) Then
                DeleteData(prmDB)
            ElseIf (AddFlg = 1) Then
                InsertData(prmDB)
            ElseIf (ModFlg = 1) Then
                UpdateData(prmDB)
            End If

            ' These resets run only after the SQL call returns. If it throws, the flags and
            ' originals stay as they were, so the same call can be retried.
            OriginalRitsuA = RitsuA
            OriginalRitsuB = RitsuB
            AddFlg = 0
            ' After this, only a later setter change raises ModFlg again. DelFlg is not cleared,
            ' so a further call takes the delete branch again.
            ModFlg = 0
        Catch ex As Exception
            ' Rethrows with the original stack trace, leaving the caller to handle the failure.
            Throw
        End Try
    End Sub

    '========================================================================================
    'Name	    : InsertData
    'Content	: M_SAIYO_KANTEN データ作成処理
    'Argument	: ARG1 - DB
    'Caution	: 
    'Written	: 2014.06.09
    '========================================================================================
    Private Sub InsertData(ByVal prmDB As clsDB)
        Try
            Dim SQL As New StringBuilder()

            ' The column list and the VALUES list must stay in the same order; both follow key
            ' columns first, then RitsuA, RitsuB, TestOmomi, HojoOmomi.
            SQL.AppendLine(" INSERT INTO M_SAIYO_KANTEN ( ")
            SQL.AppendLine("      TeacherId ")
            SQL.AppendLine("     ,Nendo ")
            SQL.AppendLine("     ,Nen ")
            SQL.AppendLine("     ,Gaki")
            SQL.AppendLine("     ,SubjectCd ")
            SQL.AppendLine("     ,TestKbn")
            SQL.AppendLine("     ,KantenCd ")
            SQL.AppendLine("     ,RitsuA ")
            SQL.AppendLine("     ,RitsuB ")
            SQL.AppendLine("     ,TestOmomi ")
            SQL.AppendLine("     ,HojoOmomi ")
            SQL.AppendLine(" ) VALUES ( ")
            SQL.AppendLine("      " & clsUtil.gfncNullCnvStr(TeacherId))
            ' Nendo comes from the global G_Nendo, not from this object, so the same object saves
            ' under whatever G_Nendo holds at call time.
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(G_Nendo.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Nen.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Gaki.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(SubjectCd.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(TestKbn.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(KantenCd.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(RitsuA.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(RitsuB.ToString))
            ' The weights are formatted with InvariantCulture so the decimal point is always '.',
            ' e.g. 0.5, rather than a culture-specific comma that would break the SQL value list.
            SQL.AppendLine("     ," & TestOmomi.ToString(System.Globalization.CultureInfo.InvariantCulture))
            SQL.AppendLine("     ," & HojoOmomi.ToString(System.Globalization.CultureInfo.InvariantCulture))
            SQL.AppendLine(" ) ")

            prmDB.Execute(SQL.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    '========================================================================================
    'Name	    : UpdateData
    'Content	: M_SAIYO_KANTEN データ更新処理
    'Argument	: ARG1 - DB
    'Caution	: 
    'Written	: 2014.06.09
    '========================================================================================
    Private Sub UpdateData(ByVal prmDB As clsDB)
        Try
            Dim SQL As New StringBuilder()

            ' Only the four value columns are rewritten; the key columns appear solely in the
            ' WHERE clause.
            SQL.AppendLine(" UPDATE M_SAIYO_KANTEN SET ")
            SQL.AppendLine("      RitsuA = " & clsUtil.gfncNullCnvInt(RitsuA.ToString))
            SQL.AppendLine("     ,RitsuB = " & clsUtil.gfncNullCnvInt(RitsuB.ToString))
            SQL.AppendLine("     ,TestOmomi = " & TestOmomi.ToString(System.Globalization.CultureInfo.InvariantCulture))
            SQL.AppendLine("     ,HojoOmomi = " & HojoOmomi.ToString(System.Globalization.CultureInfo.InvariantCulture))

            SQL.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets every key condition that follows start uniformly with
            ' AND.
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            ' All seven key columns must match, so at most the row with this exact key is
            ' affected.
            SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(TeacherId))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(G_Nendo.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & clsUtil.gfncNullCnvInt(Nen.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Gaki = " & clsUtil.gfncNullCnvInt(Gaki.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     SubjectCd = " & clsUtil.gfncNullCnvInt(SubjectCd.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TestKbn = " & clsUtil.gfncNullCnvInt(TestKbn.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     KantenCd = " & clsUtil.gfncNullCnvInt(KantenCd.ToString))

            prmDB.Execute(SQL.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    '========================================================================================
    'Name	    : DeleteData
    'Content	: M_SAIYO_KANTEN データ削除処理
    'Argument	: ARG1 - DB
    'Caution	: 
    'Written	: 2014.06.09
    '========================================================================================
    Private Sub DeleteData(ByVal prmDB As clsDB)
        Try
            Dim SQL As New StringBuilder()

            ' Uses the same seven-column key match as UpdateData.
            SQL.AppendLine(" DELETE FROM M_SAIYO_KANTEN ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(TeacherId))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(G_Nendo.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & clsUtil.gfncNullCnvInt(Nen.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Gaki = " & clsUtil.gfncNullCnvInt(Gaki.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     SubjectCd = " & clsUtil.gfncNullCnvInt(SubjectCd.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TestKbn = " & clsUtil.gfncNullCnvInt(TestKbn.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     KantenCd = " & clsUtil.gfncNullCnvInt(KantenCd.ToString))

            prmDB.Execute(SQL.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
