' Holds one editable row of the M_SAIYO_MINI table and writes it back to the database. Key
' properties identify the row. Setters on the value properties raise ModFlg only when the value
' changes. updateM_SAIYO_MINI uses DelFlg, AddFlg and ModFlg to pick a delete, insert or update
' statement, then clears AddFlg and ModFlg. CopyProperty moves values between instances through
' those setters, so change tracking still applies.
Imports ComLib.DB.clsDB
Imports ComShare
Imports ComShare.GL.clsGlobal
Imports ComLib.DB
Imports System.Text

Public Class TC_SAIYO_MINI
    ''' <summary>
    ''' TeacherId, Nen, Gaki, MiniKbn and SubjectCd, plus the global G_Nendo, form the row key used
    ''' by the INSERT and by both WHERE clauses. Changing them does not raise ModFlg.
    ''' </summary>
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property Gaki As Integer = -1
    Public Property MiniKbn As Integer = -1
    Public Property SubjectCd As Integer = -1
    ''' <summary>
    ''' Backing fields start at -1, or an empty string for JunkyoCd, so the first assignment of any
    ''' other value marks the row modified.
    ''' </summary>
    Private _SyuruiCd As Integer = -1
    Private _JunkyoCd As String = String.Empty
    Private _PerA As Integer = -1
    Private _PerB As Integer = -1
    Private _HaneiFlg As Integer = -1
    Private _HaneiRitsu As Integer = -1

    Public Property SyuruiCd() As Integer
        Get
            Return _SyuruiCd
        End Get
        Set(ByVal value As Integer)
            ' Same pattern in every setter here: only a differing value is stored and sets ModFlg
            ' to 1. Re-assigning the current value leaves the row unmarked.
            If value <> _SyuruiCd Then
                _SyuruiCd = value
                ModFlg = 1
            End If
        End Set
    End Property
    Public Property JunkyoCd() As String
        Get
            Return _JunkyoCd
        End Get
        Set(ByVal value As String)
            ' JunkyoCd is compared with VB string inequality, so assigning the same text again
            ' does not mark the row modified.
            If value <> _JunkyoCd Then
                _JunkyoCd = value
                ModFlg = 1
            End If
        End Set
    End Property
    Public Property PerA() As Integer
        Get
            Return _PerA
        End Get
        Set(ByVal value As Integer)
            If value <> _PerA Then
                _PerA = value
                ModFlg = 1
            End If
        End Set
    End Property
    Public Property PerB() As Integer
        Get
            Return _PerB
        End Get
        Set(ByVal value As Integer)
            If value <> _PerB Then
                _PerB = value
                ModFlg = 1
            End If
        End Set
    End Property
    Public Property HaneiFlg() As Integer
        Get
            Return _HaneiFlg
        End Get
        Set(ByVal value As Integer)
            If value <> _HaneiFlg Then
                _HaneiFlg = value
                ModFlg = 1
            End If
        End Set
    End Property
    Public Property HaneiRitsu() As Integer
        Get
            Return _HaneiRitsu
        End Get
        Set(ByVal value As Integer)
            If value <> _HaneiRitsu Then
                _HaneiRitsu = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' AddFlg starts at 1, so a new object is inserted on its first update unless DelFlg is 1.
    ''' ModFlg and DelFlg start at -1, which no branch in updateM_SAIYO_MINI acts on.
    ''' </summary>
    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1
    Public Property DelFlg As Integer = -1

    ''' <summary>
    ''' OmomiRitu is neither written to the table nor copied by CopyProperty, and changing it does
    ''' not touch ModFlg.
    ''' </summary>
    Public Property OmomiRitu As Double = 100.0


    '========================================================================================
    'Name	    : CopyProperty
    'Content	: 全プロパティコピー処理
    'Argument	: ARG1 - コピー元
    'Caution	: 
    'Written	: 2014.01.13
    '========================================================================================
    Public Sub CopyProperty(ByVal prmDAT As TC_SAIYO_MINI)
        ' Assigns through the setters, so ModFlg rises only for fields whose values differ from
        ' the source. Key fields and the add/modify flags stay as they are.
        SyuruiCd = prmDAT.SyuruiCd
        JunkyoCd = prmDAT.JunkyoCd
        PerA = prmDAT.PerA
        PerB = prmDAT.PerB
        HaneiFlg = prmDAT.HaneiFlg
        HaneiRitsu = prmDAT.HaneiRitsu

        ' DelFlg is copied directly, so the source's delete mark carries over to this row.
        DelFlg = prmDAT.DelFlg
    End Sub

    '========================================================================================
    'Name	    : updateM_SAIYO_MINI
    'Content	: M_SAIYO_MINI データ更新処理
    'Argument	: ARG1 - DB
    'Caution	: 
    'Written	: 2014.01.13
    '========================================================================================
    Public Sub updateM_SAIYO_MINI(ByVal prmDB As clsDB)
        Try
            ' Delete takes priority over insert, and insert over update. A new row that was also
            ' edited is inserted once with its current values.
            If (DelFlg = 1) Then
                DeleteData(prmDB)
            ElseIf (AddFlg = 1) Then
                InsertData(prmDB)
            ElseIf (ModFlg = 1) Then
                UpdateData(prmDB)
            End If

            ' The flags are cleared only when the SQL call returned without throwing, so a failed
            ' save can be retried unchanged. Unlike TC_SAIYOKANTEN, this class keeps no original
            ' values, and DelFlg is not cleared.
            AddFlg = 0
            ModFlg = 0
        Catch ex As Exception
            ' Rethrows the caught exception unchanged, so the caller sees the original failure and
            ' its stack trace.
            Throw
        End Try
    End Sub

    '========================================================================================
    'Name	    : InsertData
    'Content	: M_SAIYO_MINI データ作成処理
    'Argument	: ARG1 - DB
    'Caution	: 
    'Written	: 2014.01.13
    '========================================================================================
    Private Sub InsertData(ByVal prmDB As clsDB)
        Try
            Dim SQL As New StringBuilder()

            ' The column order here must match the VALUES order below: key columns, then SyuruiCd,
            ' JunkyoCd, PerA, PerB, HaneiFlg, HaneiRitsu.
            SQL.AppendLine(" INSERT INTO M_SAIYO_MINI ( ")
            SQL.AppendLine("      TeacherId ")
            SQL.AppendLine("     ,Nendo ")
            SQL.AppendLine("     ,Nen ")
            SQL.AppendLine("     ,Gaki")
            SQL.AppendLine("     ,MiniKbn")
            SQL.AppendLine("     ,SubjectCd ")
            SQL.AppendLine("     ,SyuruiCd ")
            SQL.AppendLine("     ,JunkyoCd ")
            SQL.AppendLine("     ,PerA ")
            SQL.AppendLine("     ,PerB ")
            SQL.AppendLine("     ,HaneiFlg ")
            SQL.AppendLine("     ,HaneiRitsu ")
            SQL.AppendLine(" ) VALUES ( ")
            SQL.AppendLine("      " & clsUtil.gfncNullCnvStr(TeacherId))
            ' Nendo is taken from the global G_Nendo at call time, not stored on the object.
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(G_Nendo.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Nen.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Gaki.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(MiniKbn.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(SubjectCd.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(SyuruiCd.ToString))
            ' JunkyoCd is the only value column that goes through the string conversion helper;
            ' the other value columns go through the integer one.
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(JunkyoCd))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(PerA.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(PerB.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(HaneiFlg.ToString))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(HaneiRitsu.ToString))
            SQL.AppendLine(" ) ")

            prmDB.Execute(SQL.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    '========================================================================================
    'Name	    : UpdateData
    'Content	: M_SAIYO_MINI データ更新処理
    'Argument	: ARG1 - DB
    'Caution	: 
    'Written	: 2014.01.13
    '========================================================================================
    Private Sub UpdateData(ByVal prmDB As clsDB)
        Try
            Dim SQL As New StringBuilder()

            ' Only the six value columns are rewritten; key columns are used only for matching.
            SQL.AppendLine(" UPDATE M_SAIYO_MINI SET ")
            SQL.AppendLine("      SyuruiCd = " & clsUtil.gfncNullCnvInt(SyuruiCd.ToString))
            SQL.AppendLine("     ,JunkyoCd = " & clsUtil.gfncNullCnvStr(JunkyoCd))
            SQL.AppendLine("     ,PerA = " & clsUtil.gfncNullCnvInt(PerA.ToString))
            SQL.AppendLine("     ,PerB = " & clsUtil.gfncNullCnvInt(PerB.ToString))
            SQL.AppendLine("     ,HaneiFlg = " & clsUtil.gfncNullCnvInt(HaneiFlg.ToString))
            SQL.AppendLine("     ,HaneiRitsu = " & clsUtil.gfncNullCnvInt(HaneiRitsu.ToString))

            SQL.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets each following key condition begin with AND.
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
            ' MiniKbn is part of the key here, so rows that differ only in MiniKbn are updated
            ' separately.
            SQL.AppendLine("     MiniKbn = " & clsUtil.gfncNullCnvInt(MiniKbn.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     SubjectCd = " & clsUtil.gfncNullCnvInt(SubjectCd.ToString))

            prmDB.Execute(SQL.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    '========================================================================================
    'Name	    : DeleteData
    'Content	: M_SAIYO_MINI データ削除処理
    'Argument	: ARG1 - DB
    'Caution	: 
    'Written	: 2014.01.13
    '========================================================================================
    Private Sub DeleteData(ByVal prmDB As clsDB)
        Try
            Dim SQL As New StringBuilder()

            ' Matches the same six key columns as UpdateData.
            SQL.AppendLine(" DELETE FROM M_SAIYO_MINI ")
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
            SQL.AppendLine("     MiniKbn = " & clsUtil.gfncNullCnvInt(MiniKbn.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     SubjectCd = " & clsUtil.gfncNullCnvInt(SubjectCd.ToString))

            ' DelFlg stays 1 afterwards, so calling updateM_SAIYO_MINI again issues the same
            ' DELETE.
            prmDB.Execute(SQL.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
