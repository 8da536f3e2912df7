' Holds one M_PRINT_DEFAULT row and saves it with SQL text built by hand. The row's key is
' TeacherId, the global Nendo and Title, and it carries fifty string slots, S01 to S50. Each slot
' setter raises ModFlg when the value really changes, and both the Value indexer and CopyProperty
' go through those setters, so change tracking still applies to them. updateM_PRINT_DEFAULT is the
' only public save entry: while AddFlg is 1 it asks ExistData whether the key already has a row,
' then calls InsertData or UpdateData and clears both flags. The typed properties near the end
' read the same slots as flags, as a minute count or as a letter-to-symbol lookup, so a slot's
' meaning depends on which accessor the caller uses.
Option Strict On
Imports ComLib.DB
Imports System.Text

''' <summary>
''' 【校務支援】
''' M_PRINT_DEFAULTテーブルアクセスクラス
''' </summary>
''' <remarks></remarks>
Public Class TC_PRINT_DEFAULT
    ''' <summary>
    ''' TeacherId and Title are two of the three key columns used by ExistData, InsertData and
    ''' UpdateData. The third, Nendo, is not stored on the object; it is read from the global year
    ''' each time SQL is built. Changing these two does not touch ModFlg, and CopyProperty does not
    ''' copy them.
    ''' </summary>
    Public Property TeacherId As String = String.Empty
    Public Property Title As String = String.Empty
    ''' <summary>
    ''' Backing fields for the fifty slots. The initializers write the fields directly rather than
    ''' through the setters, so building a new object leaves ModFlg at its initial value.
    ''' </summary>
    Private _S01 As String = String.Empty
    Private _S02 As String = String.Empty
    Private _S03 As String = String.Empty
    Private _S04 As String = String.Empty
    Private _S05 As String = String.Empty
    Private _S06 As String = String.Empty
    Private _S07 As String = String.Empty
    Private _S08 As String = String.Empty
    Private _S09 As String = String.Empty
    Private _S10 As String = String.Empty
    Private _S11 As String = String.Empty
    Private _S12 As String = String.Empty
    Private _S13 As String = String.Empty
    Private _S14 As String = String.Empty
    Private _S15 As String = String.Empty
    Private _S16 As String = String.Empty
    Private _S17 As String = String.Empty
    Private _S18 As String = String.Empty
    Private _S19 As String = String.Empty
    Private _S20 As String = String.Empty
    Private _S21 As String = String.Empty
    Private _S22 As String = String.Empty
    Private _S23 As String = String.Empty
    Private _S24 As String = String.Empty
    Private _S25 As String = String.Empty
    Private _S26 As String = String.Empty
    Private _S27 As String = String.Empty
    Private _S28 As String = String.Empty
    Private _S29 As String = String.Empty
    Private _S30 As String = String.Empty
    Private _S31 As String = String.Empty
    Private _S32 As String = String.Empty
    Private _S33 As String = String.Empty
    Private _S34 As String = String.Empty
    Private _S35 As String = String.Empty
    Private _S36 As String = String.Empty
    Private _S37 As String = String.Empty
    Private _S38 As String = String.Empty
    Private _S39 As String = String.Empty
    Private _S40 As String = String.Empty
    Private _S41 As String = String.Empty
    Private _S42 As String = String.Empty
    Private _S43 As String = String.Empty
    Private _S44 As String = String.Empty
    Private _S45 As String = String.Empty
    Private _S46 As String = String.Empty
    Private _S47 As String = String.Empty
    Private _S48 As String = String.Empty
    Private _S49 As String = String.Empty
    Private _S50 As String = String.Empty

    ''' <summary>
    ''' Every slot property from S01 to S50 follows this pattern. The getter returns the field, and
    ''' the setter writes and raises ModFlg only when the new value differs. VB string comparison
    ''' treats Nothing as equal to an empty string, so assigning Nothing to an empty slot is ignored
    ''' entirely. Assigning "1" over "1" likewise leaves ModFlg alone.
    ''' </summary>
    Public Property S01 As String
        Get
            Return _S01
        End Get
        Set(value As String)
            If value <> _S01 Then
                _S01 = value
                ' Within this class ModFlg is only ever raised to 1 here and in the typed
                ' properties below; only updateM_PRINT_DEFAULT lowers it back to 0.
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S02 As String
        Get
            Return _S02
        End Get
        Set(value As String)
            If value <> _S02 Then
                _S02 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S03 As String
        Get
            Return _S03
        End Get
        Set(value As String)
            If value <> _S03 Then
                _S03 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S04 As String
        Get
            Return _S04
        End Get
        Set(value As String)
            If value <> _S04 Then
                _S04 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S05 As String
        Get
            Return _S05
        End Get
        Set(value As String)
            If value <> _S05 Then
                _S05 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S06 As String
        Get
            Return _S06
        End Get
        Set(value As String)
            If value <> _S06 Then
                _S06 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S07 As String
        Get
            Return _S07
        End Get
        Set(value As String)
            If value <> _S07 Then
                _S07 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S08 As String
        Get
            Return _S08
        End Get
        Set(value As String)
            If value <> _S08 Then
                _S08 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S09 As String
        Get
            Return _S09
        End Get
        Set(value As String)
            If value <> _S09 Then
                _S09 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S10 As String
        Get
            Return _S10
        End Get
        Set(value As String)
            If value <> _S10 Then
                _S10 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S11 As String
        Get
            Return _S11
        End Get
        Set(value As String)
            If value <> _S11 Then
                _S11 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S12 As String
        Get
            Return _S12
        End Get
        Set(value As String)
            If value <> _S12 Then
                _S12 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S13 As String
        Get
            Return _S13
        End Get
        Set(value As String)
            If value <> _S13 Then
                _S13 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S14 As String
        Get
            Return _S14
        End Get
        Set(value As String)
            If value <> _S14 Then
                _S14 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S15 As String
        Get
            Return _S15
        End Get
        Set(value As String)
            If value <> _S15 Then
                _S15 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S16 As String
        Get
            Return _S16
        End Get
        Set(value As String)
            If value <> _S16 Then
                _S16 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S17 As String
        Get
            Return _S17
        End Get
        Set(value As String)
            If value <> _S17 Then
                _S17 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S18 As String
        Get
            Return _S18
        End Get
        Set(value As String)
            If value <> _S18 Then
                _S18 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S19 As String
        Get
            Return _S19
        End Get
        Set(value As String)
            If value <> _S19 Then
                _S19 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S20 As String
        Get
            Return _S20
        End Get
        Set(value As String)
            If value <> _S20 Then
                _S20 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S21 As String
        Get
            Return _S21
        End Get
        Set(value As String)
            If value <> _S21 Then
                _S21 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S22 As String
        Get
            Return _S22
        End Get
        Set(value As String)
            If value <> _S22 Then
                _S22 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S23 As String
        Get
            Return _S23
        End Get
        Set(value As String)
            If value <> _S23 Then
                _S23 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S24 As String
        Get
            Return _S24
        End Get
        Set(value As String)
            If value <> _S24 Then
                _S24 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S25 As String
        Get
            Return _S25
        End Get
        Set(value As String)
            If value <> _S25 Then
                _S25 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S26 As String
        Get
            Return _S26
        End Get
        Set(value As String)
            If value <> _S26 Then
                _S26 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S27 As String
        Get
            Return _S27
        End Get
        Set(value As String)
            If value <> _S27 Then
                _S27 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S28 As String
        Get
            Return _S28
        End Get
        Set(value As String)
            If value <> _S28 Then
                _S28 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S29 As String
        Get
            Return _S29
        End Get
        Set(value As String)
            If value <> _S29 Then
                _S29 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S30 As String
        Get
            Return _S30
        End Get
        Set(value As String)
            If value <> _S30 Then
                _S30 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S31 As String
        Get
            Return _S31
        End Get
        Set(value As String)
            If value <> _S31 Then
                _S31 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S32 As String
        Get
            Return _S32
        End Get
        Set(value As String)
            If value <> _S32 Then
                _S32 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S33 As String
        Get
            Return _S33
        End Get
        Set(value As String)
            If value <> _S33 Then
                _S33 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S34 As String
        Get
            Return _S34
        End Get
        Set(value As String)
            If value <> _S34 Then
                _S34 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S35 As String
        Get
            Return _S35
        End Get
        Set(value As String)
            If value <> _S35 Then
                _S35 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S36 As String
        Get
            Return _S36
        End Get
        Set(value As String)
            If value <> _S36 Then
                _S36 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S37 As String
        Get
            Return _S37
        End Get
        Set(value As String)
            If value <> _S37 Then
                _S37 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S38 As String
        Get
            Return _S38
        End Get
        Set(value As String)
            If value <> _S38 Then
                _S38 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S39 As String
        Get
            Return _S39
        End Get
        Set(value As String)
            If value <> _S39 Then
                _S39 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S40 As String
        Get
            Return _S40
        End Get
        Set(value As String)
            If value <> _S40 Then
                _S40 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S41 As String
        Get
            Return _S41
        End Get
        Set(value As String)
            If value <> _S41 Then
                _S41 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S42 As String
        Get
            Return _S42
        End Get
        Set(value As String)
            If value <> _S42 Then
                _S42 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S43 As String
        Get
            Return _S43
        End Get
        Set(value As String)
            If value <> _S43 Then
                _S43 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S44 As String
        Get
            Return _S44
        End Get
        Set(value As String)
            If value <> _S44 Then
                _S44 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S45 As String
        Get
            Return _S45
        End Get
        Set(value As String)
            If value <> _S45 Then
                _S45 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S46 As String
        Get
            Return _S46
        End Get
        Set(value As String)
            If value <> _S46 Then
                _S46 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S47 As String
        Get
            Return _S47
        End Get
        Set(value As String)
            If value <> _S47 Then
                _S47 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S48 As String
        Get
            Return _S48
        End Get
        Set(value As String)
            If value <> _S48 Then
                _S48 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    Public Property S49 As String
        Get
            Return _S49
        End Get
        Set(value As String)
            If value <> _S49 Then
                _S49 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' S50 is the last slot and matches the upper bound checked by the Value indexer. Adding a slot
    ''' means changing that bound, CopyProperty, both column lists in InsertData and the SET list in
    ''' UpdateData together.
    ''' </summary>
    Public Property S50 As String
        Get
            Return _S50
        End Get
        Set(value As String)
            If value <> _S50 Then
                _S50 = value
                Me.ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' AddFlg 1 marks the object as possibly not yet stored, so a fresh object probes ExistData
    ''' before its first save. ModFlg starts at -1, which is neither 0 nor 1. If a caller sets
    ''' AddFlg to 0 without changing any slot, the save therefore issues no statement at all.
    ''' </summary>
    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1

    ''' <summary>
    ''' Index access to the slots by number. The number is padded to two digits and prefixed with
    ''' "S". For example, 7 becomes "07" and so "S07", while 50 becomes "S50". The lookup is done by
    ''' reflection on the public S properties, so the slots must keep exactly these names. Because
    ''' the setter is invoked through reflection, writes made here mark ModFlg just as direct
    ''' assignments do.
    ''' </summary>
    Default Public Property Value(ByVal intIndex As Integer) As String
        Get
            ' Out-of-range indexes such as 0 or 51 return an empty string rather than throwing, so
            ' the caller cannot tell them apart from an empty slot.
            If intIndex < 1 OrElse intIndex > 50 Then Return String.Empty

            Dim propClass As Reflection.PropertyInfo
            propClass = GetType(TC_PRINT_DEFAULT).GetProperty("S" + intIndex.ToString().PadLeft(2, "0"c))
            Return CType(propClass.GetValue(Me), String)
        End Get
        Set(ByVal value As String)
            ' An out-of-range write is dropped silently and leaves ModFlg unchanged.
            If intIndex < 1 OrElse intIndex > 50 Then Exit Property

            Dim propClass As Reflection.PropertyInfo
            propClass = GetType(TC_PRINT_DEFAULT).GetProperty("S" + intIndex.ToString().PadLeft(2, "0"c))
            propClass.SetValue(Me, value)
        End Set
    End Property

    ''' <summary>
    ''' Copies only the fifty slots from prmDAT, each through its setter. ModFlg on this object
    ''' becomes 1 only if at least one slot actually differs. TeacherId, Title and both flags keep
    ''' their own values, so the copied settings are saved under this object's key. Passing Nothing
    ''' raises a NullReferenceException on the first read.
    ''' </summary>
    Public Sub CopyProperty(ByVal prmDAT As TC_PRINT_DEFAULT)
        Me.S01 = prmDAT.S01
        Me.S02 = prmDAT.S02
        Me.S03 = prmDAT.S03
        Me.S04 = prmDAT.S04
        Me.S05 = prmDAT.S05
        Me.S06 = prmDAT.S06
        Me.S07 = prmDAT.S07
        Me.S08 = prmDAT.S08
        Me.S09 = prmDAT.S09
        Me.S10 = prmDAT.S10
        Me.S11 = prmDAT.S11
        Me.S12 = prmDAT.S12
        Me.S13 = prmDAT.S13
        Me.S14 = prmDAT.S14
        Me.S15 = prmDAT.S15
        Me.S16 = prmDAT.S16
        Me.S17 = prmDAT.S17
        Me.S18 = prmDAT.S18
        Me.S19 = prmDAT.S19
        Me.S20 = prmDAT.S20
        Me.S21 = prmDAT.S21
        Me.S22 = prmDAT.S22
        Me.S23 = prmDAT.S23
        Me.S24 = prmDAT.S24
        Me.S25 = prmDAT.S25
        Me.S26 = prmDAT.S26
        Me.S27 = prmDAT.S27
        Me.S28 = prmDAT.S28
        Me.S29 = prmDAT.S29
        Me.S30 = prmDAT.S30
        Me.S31 = prmDAT.S31
        Me.S32 = prmDAT.S32
        Me.S33 = prmDAT.S33
        Me.S34 = prmDAT.S34
        Me.S35 = prmDAT.S35
        Me.S36 = prmDAT.S36
        Me.S37 = prmDAT.S37
        Me.S38 = prmDAT.S38
        Me.S39 = prmDAT.S39
        Me.S40 = prmDAT.S40
        Me.S41 = prmDAT.S41
        Me.S42 = prmDAT.S42
        Me.S43 = prmDAT.S43
        Me.S44 = prmDAT.S44
        Me.S45 = prmDAT.S45
        Me.S46 = prmDAT.S46
        Me.S47 = prmDAT.S47
        Me.S48 = prmDAT.S48
        Me.S49 = prmDAT.S49
        Me.S50 = prmDAT.S50
    End Sub

    ''' <summary>
    ''' 【校務支援】
    ''' 選択したレコードを変更する
    ''' </summary>
    ''' <param name="prmDB">使用するDB</param>
    ''' <remarks></remarks>
    Public Sub updateM_PRINT_DEFAULT(ByVal prmDB As clsDB)

        ' Any exception is rethrown with a bare Throw, which keeps the original stack trace and
        ' skips the flag reset at the end.
        Try
            ' Worked case: a new object has AddFlg 1 and ModFlg -1. If a row already exists for
            ' the key, the flags become 0 and 1 and the row is updated. If no row exists, the
            ' flags stay as they are and the next step inserts.
            If Me.AddFlg = 1 Then
                If ExistData(prmDB) Then
                    Me.AddFlg = 0
                    ' ModFlg is forced to 1 so that an existing row is overwritten with this
                    ' object's slots even when no setter ran after construction.
                    Me.ModFlg = 1
                End If
            End If
            ' Insert wins while AddFlg is still 1. Otherwise an update runs only for ModFlg 1, so
            ' an object with ModFlg 0 or -1 saves nothing.
            If Me.AddFlg = 1 Then
                Call InsertData(prmDB)
            ElseIf Me.ModFlg = 1 Then
                Call UpdateData(prmDB)
            End If
            ' The flags are cleared only after a successful statement, so later slot changes are
            ' needed before the next call does anything. If the statement fails, the flags stay as
            ' they were. If ExistData had already switched them to 0 and 1, a retry goes straight
            ' to UpdateData.
            Me.AddFlg = 0
            Me.ModFlg = 0

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether any row matches TeacherId, the global Nendo and Title. It selects one column
    ''' only as a probe, and any row count above zero counts as existing, including more than one
    ''' matching row.
    ''' </summary>
    Private Function ExistData(ByVal prmDB As clsDB) As Boolean
        Dim blnResult As Boolean = False
        Try
            Dim sb As New StringBuilder

            'SQL文の組み立て
            sb.AppendLine(" SELECT")
            sb.AppendLine("      S01")
            sb.AppendLine(" FROM")
            sb.AppendLine("      M_PRINT_DEFAULT")
            sb.AppendLine(" WHERE ")
            ' "0 = 0" is always true, so each real condition after it can start with AND.
            sb.AppendLine("     0 = 0 ")
            sb.AppendLine(" AND ")
            ' The converted values are concatenated straight into the SQL text, so each helper's
            ' output has to form a complete SQL literal by itself. These three key conditions must
            ' stay identical to the WHERE clause in UpdateData. Otherwise this check could find a
            ' row that the update then misses.
            sb.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sb.AppendLine(" AND ")
            ' The year comes from the global G_Nendo, passed through its string form into the
            ' integer helper. If that global changes between saves, the same object reads and
            ' writes a different row.
            sb.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Title = " & ComShare.clsUtil.gfncNullCnvStr(Me.Title))

            'SQL実行 
            Using dt As DataTable = prmDB.Fill(sb.ToString)
                ' The Using block disposes the DataTable. Only its row count is used, never its
                ' content.
                If dt.Rows.Count > 0 Then blnResult = True
            End Using
        Catch ex As Exception
            Throw
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' 選択したレコードで新規追加する
    ''' </summary>
    ''' <param name="prmDB">使用するDB</param>
    ''' <remarks></remarks>
    Private Sub InsertData(ByVal prmDB As clsDB)

        ' Inserts a new row holding the key and all fifty slots. The column list and the value
        ' list are written in the same order, three key columns followed by S01 to S50, for 53
        ' entries each. A column added to one list must be added at the same position in the
        ' other.
        Try
            Dim sb As New StringBuilder

            'SQL文の組み立て
            sb.AppendLine(" INSERT INTO M_PRINT_DEFAULT ( ")
            sb.AppendLine("      TeacherId ")
            sb.AppendLine("     ,Nendo ")
            sb.AppendLine("     ,Title")
            sb.AppendLine("     ,S01")
            sb.AppendLine("     ,S02")
            sb.AppendLine("     ,S03")
            sb.AppendLine("     ,S04")
            sb.AppendLine("     ,S05")
            sb.AppendLine("     ,S06")
            sb.AppendLine("     ,S07")
            sb.AppendLine("     ,S08")
            sb.AppendLine("     ,S09")
            sb.AppendLine("     ,S10")
            sb.AppendLine("     ,S11")
            sb.AppendLine("     ,S12")
            sb.AppendLine("     ,S13")
            sb.AppendLine("     ,S14")
            sb.AppendLine("     ,S15")
            sb.AppendLine("     ,S16")
            sb.AppendLine("     ,S17")
            sb.AppendLine("     ,S18")
            sb.AppendLine("     ,S19")
            sb.AppendLine("     ,S20")
            sb.AppendLine("     ,S21")
            sb.AppendLine("     ,S22")
            sb.AppendLine("     ,S23")
            sb.AppendLine("     ,S24")
            sb.AppendLine("     ,S25")
            sb.AppendLine("     ,S26")
            sb.AppendLine("     ,S27")
            sb.AppendLine("     ,S28")
            sb.AppendLine("     ,S29")
            sb.AppendLine("     ,S30")
            sb.AppendLine("     ,S31")
            sb.AppendLine("     ,S32")
            sb.AppendLine("     ,S33")
            sb.AppendLine("     ,S34")
            sb.AppendLine("     ,S35")
            sb.AppendLine("     ,S36")
            sb.AppendLine("     ,S37")
            sb.AppendLine("     ,S38")
            sb.AppendLine("     ,S39")
            sb.AppendLine("     ,S40")
            sb.AppendLine("     ,S41")
            sb.AppendLine("     ,S42")
            sb.AppendLine("     ,S43")
            sb.AppendLine("     ,S44")
            sb.AppendLine("     ,S45")
            sb.AppendLine("     ,S46")
            sb.AppendLine("     ,S47")
            sb.AppendLine("     ,S48")
            sb.AppendLine("     ,S49")
            sb.AppendLine("     ,S50")
            sb.AppendLine(" ) VALUES ( ")
            ' The first value has no leading comma, matching the first column name. Every later
            ' entry starts with a comma.
            sb.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.Title))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S01))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S02))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S03))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S04))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S05))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S06))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S07))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S08))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S09))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S10))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S11))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S12))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S13))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S14))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S15))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S16))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S17))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S18))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S19))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S20))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S21))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S22))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S23))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S24))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S25))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S26))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S27))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S28))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S29))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S30))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S31))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S32))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S33))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S34))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S35))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S36))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S37))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S38))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S39))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S40))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S41))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S42))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S43))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S44))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S45))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S46))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S47))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S48))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S49))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.S50))
            sb.AppendLine(" ) ")

            'SQL実行 
            prmDB.Execute(sb.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 選択したレコードを更新する
    ''' </summary>
    ''' <param name="prmDB">使用するDB</param>
    ''' <remarks></remarks>
    Private Sub UpdateData(ByVal prmDB As clsDB)

        ' Rewrites all fifty slots from the object's current values, not only the ones that
        ' changed. The key columns are left out of SET, so an update never moves the row to
        ' another key.
        Try
            Dim sb As New StringBuilder

            'SQL文の組み立て
            sb.AppendLine(" UPDATE M_PRINT_DEFAULT SET ")
            sb.AppendLine("      S01 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S01))
            sb.AppendLine("     ,S02 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S02))
            sb.AppendLine("     ,S03 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S03))
            sb.AppendLine("     ,S04 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S04))
            sb.AppendLine("     ,S05 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S05))
            sb.AppendLine("     ,S06 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S06))
            sb.AppendLine("     ,S07 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S07))
            sb.AppendLine("     ,S08 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S08))
            sb.AppendLine("     ,S09 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S09))
            sb.AppendLine("     ,S10 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S10))
            sb.AppendLine("     ,S11 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S11))
            sb.AppendLine("     ,S12 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S12))
            sb.AppendLine("     ,S13 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S13))
            sb.AppendLine("     ,S14 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S14))
            sb.AppendLine("     ,S15 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S15))
            sb.AppendLine("     ,S16 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S16))
            sb.AppendLine("     ,S17 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S17))
            sb.AppendLine("     ,S18 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S18))
            sb.AppendLine("     ,S19 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S19))
            sb.AppendLine("     ,S20 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S20))
            sb.AppendLine("     ,S21 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S21))
            sb.AppendLine("     ,S22 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S22))
            sb.AppendLine("     ,S23 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S23))
            sb.AppendLine("     ,S24 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S24))
            sb.AppendLine("     ,S25 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S25))
            sb.AppendLine("     ,S26 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S26))
            sb.AppendLine("     ,S27 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S27))
            sb.AppendLine("     ,S28 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S28))
            sb.AppendLine("     ,S29 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S29))
            sb.AppendLine("     ,S30 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S30))
            sb.AppendLine("     ,S31 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S31))
            sb.AppendLine("     ,S32 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S32))
            sb.AppendLine("     ,S33 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S33))
            sb.AppendLine("     ,S34 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S34))
            sb.AppendLine("     ,S35 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S35))
            sb.AppendLine("     ,S36 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S36))
            sb.AppendLine("     ,S37 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S37))
            sb.AppendLine("     ,S38 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S38))
            sb.AppendLine("     ,S39 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S39))
            sb.AppendLine("     ,S40 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S40))
            sb.AppendLine("     ,S41 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S41))
            sb.AppendLine("     ,S42 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S42))
            sb.AppendLine("     ,S43 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S43))
            sb.AppendLine("     ,S44 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S44))
            sb.AppendLine("     ,S45 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S45))
            sb.AppendLine("     ,S46 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S46))
            sb.AppendLine("     ,S47 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S47))
            sb.AppendLine("     ,S48 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S48))
            sb.AppendLine("     ,S49 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S49))
            sb.AppendLine("     ,S50 = " & ComShare.clsUtil.gfncNullCnvStr(Me.S50))
            sb.AppendLine(" WHERE ")
            ' The same always-true placeholder and key conditions as in ExistData, which must stay
            ' in step with it.
            sb.AppendLine("     0 = 0 ")
            sb.AppendLine(" AND ")
            sb.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Title = " & ComShare.clsUtil.gfncNullCnvStr(Me.Title))

            'SQL実行 
            prmDB.Execute(sb.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ' リフレクションTEST用
    Public Function GetIntValue(ByVal prmProp As String, ByVal prmDefault As Integer) As Integer
        ' Looks up any public property of the runtime type by its exact name and returns its value
        ' as an integer. An unknown name or an empty value returns prmDefault. For example, "S05"
        ' holding "50" returns 50, and an empty S05 returns the default. Other text, such as
        ' "abc", makes CInt throw an InvalidCastException. Non-string properties such as AddFlg
        ' also work, because their value is read through ToString.
        Dim propClass As Reflection.PropertyInfo
        propClass = Me.GetType().GetProperty(prmProp)
        If propClass Is Nothing Then Return prmDefault

        ' The value is read in text form, so a string slot and a numeric property both reach the
        ' same empty check and the same CInt conversion.
        Dim strValue As String = propClass.GetValue(Me).ToString
        If String.IsNullOrEmpty(strValue) Then
            Return prmDefault
        End If
        Return CInt(strValue)
    End Function

    ''' <summary>
    ''' Writes the decimal text of prmValue into the named property through its setter, so a slot
    ''' write raises ModFlg as usual. An unknown name is ignored without error. Only string-typed
    ''' properties accept the text; an Integer or Boolean property such as AddFlg makes SetValue
    ''' throw an ArgumentException.
    ''' </summary>
    Public Sub SetIntValue(ByVal prmProp As String, ByVal prmValue As Integer)
        Dim propClass As Reflection.PropertyInfo
        propClass = Me.GetType().GetProperty(prmProp)
        If Not propClass Is Nothing Then
            propClass.SetValue(Me, prmValue.ToString)
        End If
    End Sub


    ' プロパティ用関数
    Public Property 表示モード標準時数 As Boolean
        Get
            ' Only the exact text "1" reads as True. An empty slot, "0" or any other text reads as
            ' False.
            If Me.S01 = "1" Then Return True Else Return False
        End Get
        Set(value As Boolean)
            ' The setter always writes "1" or "0", never an empty string, so a flag that was empty
            ' becomes explicit after its first assignment.
            If value = True Then Me.S01 = "1" Else Me.S01 = "0"
            ' ModFlg is raised even when S01 already held the same text. Assigning this property
            ' therefore makes the next save of a stored row issue an UPDATE, unlike the plain slot
            ' setters.
            Me.ModFlg = 1
        End Set
    End Property

    Public Property 時数表記分数 As Boolean
        Get
            ' This flag is inverted: "0" in S02 means True. An empty slot therefore reads as False
            ' here, the same as "1".
            If Me.S02 = "0" Then Return True Else Return False
        End Get
        Set(value As Boolean)
            ' True stores "0" and False stores "1", and ModFlg is raised on every assignment, as
            ' with the other flags.
            If value = True Then Me.S02 = "0" Else Me.S02 = "1"
            Me.ModFlg = 1
        End Set
    End Property

    Public Property 表示モード達成率 As Boolean
        Get
            ' Same rule as the S01 flag, applied to S03: only "1" reads as True.
            If Me.S03 = "1" Then Return True Else Return False
        End Get
        Set(value As Boolean)
            If value = True Then Me.S03 = "1" Else Me.S03 = "0"
            Me.ModFlg = 1
        End Set
    End Property

    Public Property マイナス表示 As Boolean
        Get
            ' Same rule applied to S04: only "1" reads as True, and the setter writes "1" or "0".
            If Me.S04 = "1" Then Return True Else Return False
        End Get
        Set(value As Boolean)
            If value = True Then Me.S04 = "1" Else Me.S04 = "0"
            Me.ModFlg = 1
        End Set
    End Property

    Public Property 標準１時数の分数 As Integer
        Get
            ' An empty S05 reads as 45. Any other text goes through CInt, so non-numeric text
            ' throws. A stored "0" reads back as 0, not 45, because only the empty case falls back
            ' to the default.
            If String.IsNullOrEmpty(Me.S05) Then Return 45 Else Return CInt(Me.S05)
        End Get
        Set(value As Integer)
            ' The value is stored as decimal text, for example 50 becomes "50", which the getter
            ' turns back into 50.
            Me.S05 = value.ToString
            Me.ModFlg = 1
        End Set
    End Property

    ''' <summary>
    ''' Maps a grade letter to the text held in a slot: "A" to S01, "B" to S02 and "C" to S03. Any
    ''' other input, including Nothing, returns an empty string. These are the same slots that the
    ''' boolean properties above read, so a single record cannot use both meanings for those slots
    ''' at once.
    ''' </summary>
    Public Function 校務支援生活_記号変換(ByVal strHyoka As String) As String
        校務支援生活_記号変換 = String.Empty
        Select Case strHyoka
            Case "A"
                校務支援生活_記号変換 = Me.S01
            Case "B"
                校務支援生活_記号変換 = Me.S02
            Case "C"
                校務支援生活_記号変換 = Me.S03
        End Select
    End Function
End Class
