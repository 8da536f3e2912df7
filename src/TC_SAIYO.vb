' Holds one row of the M_SAIYO table and writes it back to the database. The row is keyed by
' TeacherId, Nendo, Nen, Gaki and SubjectCd; Nendo comes from clsGlobal.G_Nendo, not from the
' object. The editable setters raise ModFlg to 1 whenever a value really changes, AddFlg starts at
' 1 and DelFlg marks a deletion. updateM_SAIYO reads these three flags to pick one DELETE, INSERT
' or UPDATE statement, then clears AddFlg and ModFlg. CopyProperty moves editable values between
' instances through the setters, and the > and < operators order rows by Gaki and then SubjectCd.
Imports System.Text
Imports ComLib
Imports ComShare
Imports ComLib.DB
Imports ComShare.GL

Public Class TC_SAIYO
    ''' <summary>
    ''' These four key values are plain auto-properties, so changing them does not set ModFlg. They
    ''' also form the WHERE clause of UpdateData and DeleteData, so changing one after loading
    ''' retargets those statements at a different row.
    ''' </summary>
    Public Property TeacherId() As String = String.Empty
    Public Property Nen() As Integer = -1
    Public Property Gaki As Integer = -1
    Public Property SubjectCd As Integer = -1
    ''' <summary>
    ''' -1 means not yet captured. The first IchiritsuFlg assignment records its value here, and
    ''' each successful updateM_SAIYO copies the current IchiritsuFlg into it, so it holds the last
    ''' saved value.
    ''' </summary>
    Public Property OriginalIchiritsuFlg As Integer = -1
    ''' <summary>
    ''' Every backing field starts at -1, or empty for TestCd, and this acts as the initial value in
    ''' the setters' change tests. On a new object, PHanFlg = 0 differs from -1 and sets ModFlg to
    ''' 1, while assigning -1 leaves ModFlg untouched.
    ''' </summary>
    Private _TestCd As String = String.Empty
    Private _IchiritsuFlg As Integer = -1
    Private _PHanFlg As Integer = -1
    Private _POmomiFlg As Integer = -1
    Private _POmomiRitsu As Integer = -1
    Private _NyuryokuKbn As Integer = -1
    Private _KanA As Integer = -1
    Private _KanB As Integer = -1
    Private _KanC As Integer = -1
    Private _Manten As Integer = -1
    Private _Omomi As Decimal = -1
    Private _VHanFlg As Integer = -1
    Private _HojoboGengo As Integer = -1
    Private _VOmomiFlg As Integer = -1
    Private _VOmomiRitsu As Integer = -1

    ''' <summary>
    ''' AddFlg defaults to 1, so a freshly constructed object is inserted on its first save unless a
    ''' caller sets it to 0. Only the value 1 counts for AddFlg, ModFlg and DelFlg; any other value
    ''' is treated as off.
    ''' </summary>
    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1
    Public Property DelFlg As Integer = -1
    ''' <summary>
    ''' DisplayKbn is not read anywhere in this class.
    ''' </summary>
    Public Property DisplayKbn As Integer = 0

    Public Property TestCd() As String
        Get
            Return _TestCd
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing as equal to an empty string, so assigning
            ' Nothing while _TestCd is empty does not mark the row modified.
            If value <> _TestCd Then
                _TestCd = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property IchiritsuFlg() As Integer
        Get
            Return _IchiritsuFlg
        End Get
        Set(ByVal value As Integer)
            ' The capture happens before the change test, so it also runs when the value equals
            ' the current one. If the first assigned value is -1, the capture stays open for the
            ' next assignment.
            If OriginalIchiritsuFlg = -1 Then
                OriginalIchiritsuFlg = value
            End If
            If value <> _IchiritsuFlg Then
                _IchiritsuFlg = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property PHanFlg() As Integer
        Get
            Return _PHanFlg
        End Get
        Set(ByVal value As Integer)
            If value <> _PHanFlg Then
                _PHanFlg = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property POmomiFlg() As Integer
        Get
            Return _POmomiFlg
        End Get
        Set(ByVal value As Integer)
            If value <> _POmomiFlg Then
                _POmomiFlg = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property POmomiRitsu() As Integer
        Get
            Return _POmomiRitsu
        End Get
        Set(ByVal value As Integer)
            If value <> _POmomiRitsu Then
                _POmomiRitsu = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property NyuryokuKbn() As Integer
        Get
            Return _NyuryokuKbn
        End Get
        Set(ByVal value As Integer)
            If value <> _NyuryokuKbn Then
                _NyuryokuKbn = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property KanA() As Integer
        Get
            Return _KanA
        End Get
        Set(ByVal value As Integer)
            If value <> _KanA Then
                _KanA = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property KanB() As Integer
        Get
            Return _KanB
        End Get
        Set(ByVal value As Integer)
            If value <> _KanB Then
                _KanB = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property KanC() As Integer
        Get
            Return _KanC
        End Get
        Set(ByVal value As Integer)
            If value <> _KanC Then
                _KanC = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property Manten() As Integer
        Get
            Return _Manten
        End Get
        Set(ByVal value As Integer)
            If value <> _Manten Then
                _Manten = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property Omomi() As Decimal
        Get
            Return _Omomi
        End Get
        Set(ByVal value As Decimal)
            If value <> _Omomi Then
                _Omomi = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property VHanFlg() As Integer
        Get
            Return _VHanFlg
        End Get
        Set(ByVal value As Integer)
            If value <> _VHanFlg Then
                _VHanFlg = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property HojoboGengo() As Integer
        Get
            Return _HojoboGengo
        End Get
        Set(ByVal value As Integer)
            If value <> _HojoboGengo Then
                _HojoboGengo = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property VOmomiFlg() As Integer
        Get
            Return _VOmomiFlg
        End Get
        Set(ByVal value As Integer)
            If value <> _VOmomiFlg Then
                _VOmomiFlg = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property VOmomiRitsu() As Integer
        Get
            Return _VOmomiRitsu
        End Get
        Set(ByVal value As Integer)
            If value <> _VOmomiRitsu Then
                _VOmomiRitsu = value
                ModFlg = 1
            End If
        End Set
    End Property


    ''' <summary>
    ''' Every value goes through its setter, so ModFlg becomes 1 only if at least one copied value
    ''' differs. The key fields, AddFlg and DisplayKbn are not copied, and DelFlg is copied as is.
    ''' If OriginalIchiritsuFlg is still -1, the copied IchiritsuFlg becomes the original.
    ''' </summary>
    Public Sub CopyProperty(ByVal prmDAT As TC_SAIYO)

        Me.TestCd = prmDAT.TestCd
        Me.IchiritsuFlg = prmDAT.IchiritsuFlg
        Me.PHanFlg = prmDAT.PHanFlg
        Me.POmomiFlg = prmDAT.POmomiFlg
        Me.POmomiRitsu = prmDAT.POmomiRitsu
        Me.NyuryokuKbn = prmDAT.NyuryokuKbn
        Me.KanA = prmDAT.KanA
        Me.KanB = prmDAT.KanB
        Me.KanC = prmDAT.KanC
        Me.Manten = prmDAT.Manten
        Me.Omomi = prmDAT.Omomi
        Me.VHanFlg = prmDAT.VHanFlg
        Me.HojoboGengo = prmDAT.HojoboGengo
        Me.VOmomiFlg = prmDAT.VOmomiFlg
        Me.VOmomiRitsu = prmDAT.VOmomiRitsu
        Me.DelFlg = prmDAT.DelFlg

    End Sub

    Private Enum 比較結果
        大きい
        小さい
        等しい
    End Enum

    ''' <summary>
    ''' Compares by Gaki first and uses SubjectCd only when Gaki values are equal; TeacherId, Nen
    ''' and TestCd are ignored. For example, Gaki 1/SubjectCd 5 against Gaki 1/SubjectCd 3 returns
    ''' the first member, and Gaki 1 against Gaki 2 returns the second member whatever the subjects.
    ''' </summary>
    Private Function Compare(ByVal DAT As TC_SAIYO) As 比較結果
        If Me.Gaki < DAT.Gaki Then
            Return 比較結果.小さい
        ElseIf Me.Gaki > DAT.Gaki Then
            Return 比較結果.大きい
        ElseIf Me.SubjectCd < DAT.SubjectCd Then
            Return 比較結果.小さい
        ElseIf Me.SubjectCd > DAT.SubjectCd Then
            Return 比較結果.大きい
        End If

        Return 比較結果.等しい
    End Function

    ''' <summary>
    ''' VB requires &gt; and &lt; to be declared as a pair. For two rows with the same Gaki and
    ''' SubjectCd, both operators return False.
    ''' </summary>
    Public Shared Operator >(ByVal DAT1 As TC_SAIYO, ByVal DAT2 As TC_SAIYO) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.大きい Then
            Return True
        End If
        Return False
    End Operator

    Public Shared Operator <(ByVal DAT1 As TC_SAIYO, ByVal DAT2 As TC_SAIYO) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.小さい Then
            Return True
        End If
        Return False
    End Operator

    ''' <summary>
    ''' The checks run in priority order: delete, then insert, then update. A row with both DelFlg =
    ''' 1 and AddFlg = 1 issues a DELETE and no INSERT. When AddFlg is not 1, DelFlg is not 1 and
    ''' ModFlg is not 1, no SQL runs, but the flags are still reset.
    ''' </summary>
    Public Sub updateM_SAIYO(ByVal prmDB As clsDB)
        Try
            If Me.DelFlg = 1 Then
                DeleteData(prmDB)
            Else
                If Me.AddFlg = 1 Then
                    InsertData(prmDB)
                Else
                    If Me.ModFlg = 1 Then
                        UpdateData(prmDB)
                    End If
                End If
            End If
            ' The reset is reached only if the SQL call did not throw, so a failed save keeps the
            ' flags and a retry issues the same statement again. DelFlg is not cleared, so calling
            ' this again on a deleted row sends another DELETE.
            Me.OriginalIchiritsuFlg = Me.IchiritsuFlg
            Me.AddFlg = 0
            Me.ModFlg = 0
        Catch ex As Exception
            ' Throw without an argument rethrows the caught exception with its original stack
            ' trace.
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Builds one INSERT covering the five key columns and all fifteen editable columns. The column
    ''' list and the VALUES list must keep the same order, because values are matched by position.
    ''' </summary>
    Private Sub InsertData(ByVal prmDB As clsDB)
        Try
            Dim SQL As New StringBuilder

            SQL.AppendLine(" INSERT INTO M_SAIYO ( ")
            SQL.AppendLine("      TeacherId ")
            SQL.AppendLine("     ,Nendo ")
            SQL.AppendLine("     ,Nen ")
            SQL.AppendLine("     ,Gaki")
            SQL.AppendLine("     ,SubjectCd ")
            SQL.AppendLine("     ,TestCd")
            SQL.AppendLine("     ,IchiritsuFlg ")
            SQL.AppendLine("     ,PHanFlg ")
            SQL.AppendLine("     ,POmomiFlg ")
            SQL.AppendLine("     ,POmomiRitsu ")
            SQL.AppendLine("     ,NyuryokuKbn ")
            SQL.AppendLine("     ,KanA ")
            SQL.AppendLine("     ,KanB ")
            SQL.AppendLine("     ,KanC ")
            SQL.AppendLine("     ,Manten ")
            SQL.AppendLine("     ,Omomi ")
            SQL.AppendLine("     ,VHanFlg ")
            SQL.AppendLine("     ,HojoboGengo ")
            SQL.AppendLine("     ,VOmomiFlg ")
            SQL.AppendLine("     ,VOmomiRitsu ")
            SQL.AppendLine(" ) VALUES ( ")
            SQL.AppendLine("      " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            ' Nendo is taken from the global setting at save time, so both the inserted row and
            ' the later WHERE clauses use whatever G_Nendo is at each call.
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(clsGlobal.G_Nendo.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Gaki.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.TestCd))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.IchiritsuFlg.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.PHanFlg.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.POmomiFlg.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.POmomiRitsu.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.NyuryokuKbn.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.KanA.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.KanB.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.KanC.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Manten.ToString()))
            ' Omomi is a Decimal, but its text goes through the same integer helper as the other
            ' numeric columns.
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Omomi.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.VHanFlg.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.HojoboGengo.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.VOmomiFlg.ToString()))
            SQL.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.VOmomiRitsu.ToString()))
            SQL.AppendLine(" ) ")

            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception

            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Rewrites every editable column rather than only the ones that changed, so a single ModFlg
    ''' covers all of them. The key columns are not in the SET list, so this statement cannot move a
    ''' row to another key.
    ''' </summary>
    Private Sub UpdateData(ByVal prmDB As clsDB)
        Try
            Dim SQL As New StringBuilder

            SQL.AppendLine(" UPDATE M_SAIYO SET ")
            SQL.AppendLine("      TestCd = " & clsUtil.gfncNullCnvStr(Me.TestCd))
            SQL.AppendLine("     ,IchiritsuFlg = " & clsUtil.gfncNullCnvInt(Me.IchiritsuFlg.ToString()))
            SQL.AppendLine("     ,PHanFlg = " & clsUtil.gfncNullCnvInt(Me.PHanFlg.ToString()))
            SQL.AppendLine("     ,POmomiFlg = " & clsUtil.gfncNullCnvInt(Me.POmomiFlg.ToString()))
            SQL.AppendLine("     ,POmomiRitsu = " & clsUtil.gfncNullCnvInt(Me.POmomiRitsu.ToString()))
            SQL.AppendLine("     ,NyuryokuKbn = " & clsUtil.gfncNullCnvInt(Me.NyuryokuKbn.ToString()))
            SQL.AppendLine("     ,KanA = " & clsUtil.gfncNullCnvInt(Me.KanA.ToString()))
            SQL.AppendLine("     ,KanB = " & clsUtil.gfncNullCnvInt(Me.KanB.ToString()))
            SQL.AppendLine("     ,KanC = " & clsUtil.gfncNullCnvInt(Me.KanC.ToString()))
            SQL.AppendLine("     ,Manten = " & clsUtil.gfncNullCnvInt(Me.Manten.ToString()))
            SQL.AppendLine("     ,Omomi = " & clsUtil.gfncNullCnvInt(Me.Omomi.ToString()))
            SQL.AppendLine("     ,VHanFlg = " & clsUtil.gfncNullCnvInt(Me.VHanFlg.ToString()))
            SQL.AppendLine("     ,HojoboGengo = " & clsUtil.gfncNullCnvInt(Me.HojoboGengo.ToString()))
            SQL.AppendLine("     ,VOmomiFlg = " & clsUtil.gfncNullCnvInt(Me.VOmomiFlg.ToString()))
            SQL.AppendLine("     ,VOmomiRitsu = " & clsUtil.gfncNullCnvInt(Me.VOmomiRitsu.ToString()))
            SQL.AppendLine(" WHERE ")
            ' The constant-true condition lets each real key condition begin with AND in the same
            ' way.
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(clsGlobal.G_Nendo.ToString()))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Gaki = " & clsUtil.gfncNullCnvInt(Me.Gaki.ToString()))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     SubjectCd = " & clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString()))

            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception

            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same five-column key as UpdateData. Both WHERE clauses must stay in step with the
    ''' key columns that InsertData writes, or updates and deletes will miss the inserted row.
    ''' </summary>
    Private Sub DeleteData(ByVal prmDB As clsDB)
        Try
            Dim SQL As New StringBuilder

            SQL.AppendLine(" DELETE FROM M_SAIYO ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(clsGlobal.G_Nendo.ToString()))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Gaki = " & clsUtil.gfncNullCnvInt(Me.Gaki.ToString()))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     SubjectCd = " & clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString()))

            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception

            Throw

        End Try
    End Sub

End Class
