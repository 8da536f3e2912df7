Option Strict On
Option Explicit On

Imports System.Text
Imports ComLib.DB
Imports ComShare.clsUtil
Imports ComShare.GL.clsGlobal

''' <summary>
''' Holds one row of M_AYUMI_HYOKANEN and writes it back to the database. The row is identified by
''' TeacherId, Nen, GSKbn, Gakisei, RenNo and the global G_Nendo. AddFlg, ModFlg and DelFlg record
''' whether updateM_AYUMI_HYOKANEN should insert, update or delete the row, or do nothing.
''' </summary>
Public Class TC_AYUMI_HYOKANEN

    ''' <summary>
    ''' The key properties are plain auto-properties, so assigning them never sets ModFlg. Changing
    ''' any of them after a row has been saved makes UpdateData and DeleteData target a different
    ''' row. The -1 defaults are the "not set" state.
    ''' </summary>
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property GSKbn As Integer = -1
    Public Property Gakisei As Integer = -1
    Public Property RenNo As Integer = -1
    ''' <summary>
    ''' Each data field has a backing field whose setter marks the object modified only on a real
    ''' change. This keeps unchanged rows out of UpdateData.
    ''' </summary>
    Private _Hyoka1 As String = String.Empty
    ''' <summary>評価（１学期）</summary>
    Public Property Hyoka1 As String
        Get
            Return (_Hyoka1)
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing as an empty string. So assigning Nothing while
            ' the field holds String.Empty is not a change: ModFlg and the field keep their
            ' values. If the field holds "A" and "A" is assigned, nothing happens. Assigning "B"
            ' stores it and sets ModFlg to 1.
            If value <> _Hyoka1 Then
                _Hyoka1 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Private _Hyoka2 As String = String.Empty
    ''' <summary>評価（２学期）</summary>
    Public Property Hyoka2 As String
        Get
            Return (_Hyoka2)
        End Get
        Set(ByVal value As String)
            If value <> _Hyoka2 Then
                _Hyoka2 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Private _Hyoka3 As String = String.Empty
    ''' <summary>評価（３学期）</summary>
    Public Property Hyoka3 As String
        Get
            Return (_Hyoka3)
        End Get
        Set(ByVal value As String)
            If value <> _Hyoka3 Then
                _Hyoka3 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Private _Hyoka9 As String = String.Empty
    ''' <summary>評価（通年）</summary>
    Public Property Hyoka9 As String
        Get
            Return (_Hyoka9)
        End Get
        Set(ByVal value As String)
            If value <> _Hyoka9 Then
                _Hyoka9 = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-tracking pattern as the Hyoka fields, but for an Integer that starts at -1. The
    ''' first assignment of any other value, such as 0 or 1, sets ModFlg.
    ''' </summary>
    Private _UseFlg As Integer = -1
    ''' <summary>使用フラグ</summary>
    Public Property UseFlg As Integer
        Get
            Return (_UseFlg)
        End Get
        Set(ByVal value As Integer)
            If value <> _UseFlg Then
                _UseFlg = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' A freshly created instance has AddFlg = 1, so its first updateM_AYUMI_HYOKANEN call inserts
    ''' it unless a caller clears AddFlg first. ModFlg starts at -1 and becomes 1 only through a
    ''' changing setter. Only DelFlg = 1 selects deletion; the -1 default does not.
    ''' </summary>
    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1
    Public Property DelFlg As Integer = -1

    ''' <summary>
    ''' Copies the data fields and DelFlg from prmDAT onto this instance. The key properties and
    ''' AddFlg are left untouched, so the copy still refers to this instance's own row. Because the
    ''' values go through the setters, ModFlg becomes 1 only if at least one of Hyoka1–Hyoka9 or
    ''' UseFlg actually differs. Assigning DelFlg never touches ModFlg.
    ''' </summary>
    Public Sub CopyProperty(ByVal prmDAT As TC_AYUMI_HYOKANEN)

        Me.Hyoka1 = prmDAT.Hyoka1
        Me.Hyoka2 = prmDAT.Hyoka2
        Me.Hyoka3 = prmDAT.Hyoka3
        Me.Hyoka9 = prmDAT.Hyoka9
        Me.UseFlg = prmDAT.UseFlg

        Me.DelFlg = prmDAT.DelFlg
    End Sub

    '-----------------------------------------------------------------------
    ' テーブルの更新
    '-----------------------------------------------------------------------
    Public Sub updateM_AYUMI_HYOKANEN(ByVal prmDB As clsDB)

        ' Deletion takes priority over the other actions. With DelFlg = 1 the row is deleted even
        ' if AddFlg or ModFlg is also 1. Otherwise AddFlg wins over ModFlg, so a new row is
        ' inserted with its current values rather than updated. With neither flag at 1, nothing is
        ' executed.
        Try
            If Me.DelFlg = 1 Then

                Call DeleteData(prmDB)

            Else

                If Me.AddFlg = 1 Then

                    Call InsertData(prmDB)

                ElseIf Me.ModFlg = 1 Then

                    Call UpdateData(prmDB)

                End If

            End If

            ' Clearing the flags here means a second call without further changes does nothing.
            ' The exception is DelFlg, which is not cleared, so a deleted object keeps issuing the
            ' DELETE on each call. If Execute throws, control leaves before this point, so the
            ' flags stay set and the same call can be repeated.
            Me.AddFlg = 0
            Me.ModFlg = 0

        Catch ex As Exception

            ' Rethrows the original exception unchanged, so the caller sees the database failure
            ' with its stack intact.
            Throw

        End Try

    End Sub

    '-----------------------------------------------------------------------
    ' データ挿入
    '-----------------------------------------------------------------------
    Private Sub InsertData(ByVal prmDB As clsDB)

        Dim strSQL As StringBuilder

        Try

            ' Nendo is not a property of this class; the value comes from the global G_Nendo at
            ' the moment of saving. A row inserted under one G_Nendo can only be updated or
            ' deleted while G_Nendo still has that value.
            strSQL = New StringBuilder()

            strSQL.AppendLine(" INSERT INTO M_AYUMI_HYOKANEN ( ")
            strSQL.AppendLine("      TeacherId ")
            strSQL.AppendLine("     ,Nendo ")
            strSQL.AppendLine("     ,Nen ")
            strSQL.AppendLine("     ,GSKbn")
            strSQL.AppendLine("     ,Gakisei")
            strSQL.AppendLine("     ,RenNo")
            strSQL.AppendLine("     ,Hyoka1")
            strSQL.AppendLine("     ,Hyoka2")
            strSQL.AppendLine("     ,Hyoka3")
            strSQL.AppendLine("     ,Hyoka9")
            strSQL.AppendLine("     ,UseFlg")
            strSQL.AppendLine(" ) VALUES ( ")
            ' The column values are built into the SQL text itself. String values pass through
            ' gfncNullCnvStr, and integers are first turned into text with ToString and then
            ' passed through gfncNullCnvInt. The column list and the value list must stay in the
            ' same order, with eleven entries each.
            strSQL.AppendLine("      " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine("     ," & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.GSKbn.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Gakisei.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.RenNo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.Hyoka1))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.Hyoka2))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.Hyoka3))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.Hyoka9))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.UseFlg.ToString))
            strSQL.AppendLine(" ) ")

            ' All three write methods send their statement through prmDB.Execute. Any database
            ' error surfaces through the Catch blocks to updateM_AYUMI_HYOKANEN and then to its
            ' caller.
            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    '-----------------------------------------------------------------------
    ' データ更新
    '-----------------------------------------------------------------------
    Private Sub UpdateData(ByVal prmDB As clsDB)

        Dim strSQL As StringBuilder

        Try

            strSQL = New StringBuilder()

            ' Only the five data columns are rewritten; the key columns appear only in WHERE. Each
            ' key value must equal what was used at insert time, or the statement matches no row.
            ' A zero-row result is not checked here.
            strSQL.AppendLine(" UPDATE M_AYUMI_HYOKANEN SET ")
            strSQL.AppendLine("      Hyoka1 = " & gfncNullCnvStr(Me.Hyoka1))
            strSQL.AppendLine("     ,Hyoka2 = " & gfncNullCnvStr(Me.Hyoka2))
            strSQL.AppendLine("     ,Hyoka3 = " & gfncNullCnvStr(Me.Hyoka3))
            strSQL.AppendLine("     ,Hyoka9 = " & gfncNullCnvStr(Me.Hyoka9))
            strSQL.AppendLine("     ,UseFlg = " & gfncNullCnvInt(Me.UseFlg.ToString))
            strSQL.AppendLine(" WHERE ")
            ' "0 = 0" is always true. It lets every key condition after it be written uniformly as
            ' "AND column = value".
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     GSKbn = " & gfncNullCnvInt(Me.GSKbn.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Gakisei = " & gfncNullCnvInt(Me.Gakisei.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     RenNo = " & gfncNullCnvInt(Me.RenNo.ToString))

            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    '-----------------------------------------------------------------------
    ' データ削除
    '-----------------------------------------------------------------------
    Private Sub DeleteData(ByVal prmDB As clsDB)

        Dim strSQL As StringBuilder

        Try

            strSQL = New StringBuilder()

            ' Uses exactly the same six-column key as UpdateData. A change to the key in one of
            ' these methods has to be made in the other and in InsertData as well.
            strSQL.AppendLine(" DELETE FROM M_AYUMI_HYOKANEN ")
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     GSKbn = " & gfncNullCnvInt(Me.GSKbn.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Gakisei = " & gfncNullCnvInt(Me.Gakisei.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     RenNo = " & gfncNullCnvInt(Me.RenNo.ToString))

            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception

            Throw

        End Try

    End Sub


End Class

''' <summary>
''' Holds one row of M_AYUMI_HYOTEI, keyed by TeacherId, Nen, Gaki, SubjectCd and the global
''' G_Nendo. It uses the same AddFlg, ModFlg and DelFlg save cycle as TC_AYUMI_HYOKANEN.
''' </summary>
Public Class TC_AYUMI_HYOTEI

    Public Property TeacherId As String = String.Empty         ' 教員ID
    ''' <summary>
    ''' The key properties are not change-tracked; assigning them leaves ModFlg alone and redirects
    ''' later updates and deletes to another row.
    ''' </summary>
    Public Property Nen As Integer = -1
    Public Property Gaki As Integer = -1                          ' 学期
    Public Property SubjectCd As Integer = -1         ' 科目コード

    ''' <summary>自動取得フラグ</summary>
    Private _AutoFlg As Integer = -1
    ''' <summary>
    ''' Setter marks the object modified only when the new value differs from the stored one. For
    ''' example, going from -1 to 1 sets ModFlg, while assigning 1 again does not.
    ''' </summary>
    Public Property AutoFlg As Integer
        Get
            Return _AutoFlg
        End Get
        Set(value As Integer)
            If value <> _AutoFlg Then
                _AutoFlg = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>評定Ａ人数</summary>
    Private _HyoteiA As Decimal = -1D
    Public Property HyoteiA As Decimal
        Get
            Return _HyoteiA
        End Get
        Set(value As Decimal)
            ' Decimal comparison ignores trailing zeros, so replacing 3D with 3.0D is not a change
            ' and leaves ModFlg as it is.
            If value <> _HyoteiA Then
                _HyoteiA = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>評定Ｂ人数</summary>
    Private _HyoteiB As Decimal = -1D
    Public Property HyoteiB As Decimal
        Get
            Return _HyoteiB
        End Get
        Set(value As Decimal)
            If value <> _HyoteiB Then
                _HyoteiB = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>評定４人数</summary>
    Private _Hyotei4 As Decimal = -1D
    Public Property Hyotei4 As Decimal
        Get
            Return _Hyotei4
        End Get
        Set(value As Decimal)
            If value <> _Hyotei4 Then
                _Hyotei4 = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>評定５人数</summary>
    Private _Hyotei5 As Decimal = -1D
    Public Property Hyotei5 As Decimal
        Get
            Return _Hyotei5
        End Get
        Set(value As Decimal)
            If value <> _Hyotei5 Then
                _Hyotei5 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1
    ''' <summary>
    ''' Unlike TC_AYUMI_HYOKANEN, DelFlg starts at 0 here. Deletion still happens only when it is
    ''' exactly 1.
    ''' </summary>
    Public Property DelFlg As Integer = 0

    ''' <summary>
    ''' Copies AutoFlg, the four count fields and DelFlg through the setters. ModFlg therefore ends
    ''' up 1 only if a copied data value really differs. The keys and AddFlg stay as they were on
    ''' this instance.
    ''' </summary>
    Public Sub CopyProperty(ByVal prmDAT As TC_AYUMI_HYOTEI)

        Me.AutoFlg = prmDAT.AutoFlg
        Me.HyoteiA = prmDAT.HyoteiA
        Me.HyoteiB = prmDAT.HyoteiB
        Me.Hyotei4 = prmDAT.Hyotei4
        Me.Hyotei5 = prmDAT.Hyotei5

        Me.DelFlg = prmDAT.DelFlg
    End Sub

    '-----------------------------------------------------------------------
    ' テーブルの更新
    '-----------------------------------------------------------------------
    Public Sub updateM_AYUMI_HYOTEI(ByVal prmDB As clsDB)

        Try
            ' Same priority as in TC_AYUMI_HYOKANEN: delete, then insert, then update. Afterwards
            ' AddFlg and ModFlg are cleared, while DelFlg is kept.
            If Me.DelFlg = 1 Then

                Call DeleteData(prmDB)

            Else

                If Me.AddFlg = 1 Then

                    Call InsertData(prmDB)

                ElseIf Me.ModFlg = 1 Then

                    Call UpdateData(prmDB)

                End If

            End If

            Me.AddFlg = 0
            Me.ModFlg = 0

        Catch ex As Exception

            Throw

        End Try

    End Sub

    '-----------------------------------------------------------------------
    ' データ挿入
    '-----------------------------------------------------------------------
    Private Sub InsertData(ByVal prmDB As clsDB)

        Dim strSQL As StringBuilder

        Try

            strSQL = New StringBuilder()

            ' Like the other class, Nendo is written from G_Nendo rather than from this object.
            strSQL.AppendLine(" INSERT INTO M_AYUMI_HYOTEI ( ")
            strSQL.AppendLine("      TeacherId ")
            strSQL.AppendLine("     ,Nendo ")
            strSQL.AppendLine("     ,Nen ")
            strSQL.AppendLine("     ,Gaki")
            strSQL.AppendLine("     ,SubjectCd")
            strSQL.AppendLine("     ,AutoFlg")
            strSQL.AppendLine("     ,HyoteiA")
            strSQL.AppendLine("     ,HyoteiB")
            strSQL.AppendLine("     ,Hyotei4")
            strSQL.AppendLine("     ,Hyotei5")
            strSQL.AppendLine(" ) VALUES ( ")
            strSQL.AppendLine("      " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine("     ," & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Gaki.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.SubjectCd.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.AutoFlg.ToString))
            ' The Decimal counts are turned into text with ToString before gfncNullCnvInt, and
            ' Decimal keeps its scale in that text. For example, 3D gives "3" but 3.0D gives
            ' "3.0", and -1D gives "-1".
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.HyoteiA.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.HyoteiB.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Hyotei4.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Hyotei5.ToString))
            strSQL.AppendLine(" ) ")

            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    '-----------------------------------------------------------------------
    ' データ更新
    '-----------------------------------------------------------------------
    Private Sub UpdateData(ByVal prmDB As clsDB)

        Dim strSQL As StringBuilder

        Try

            strSQL = New StringBuilder()

            ' Rewrites AutoFlg and the four counts for the row matched by the five-part key. The
            ' counts are converted the same way as in InsertData.
            strSQL.AppendLine(" UPDATE M_AYUMI_HYOTEI SET ")
            strSQL.AppendLine("      AutoFlg = " & gfncNullCnvInt(Me.AutoFlg.ToString))
            strSQL.AppendLine("     ,HyoteiA = " & gfncNullCnvInt(Me.HyoteiA.ToString))
            strSQL.AppendLine("     ,HyoteiB = " & gfncNullCnvInt(Me.HyoteiB.ToString))
            strSQL.AppendLine("     ,Hyotei4 = " & gfncNullCnvInt(Me.Hyotei4.ToString))
            strSQL.AppendLine("     ,Hyotei5 = " & gfncNullCnvInt(Me.Hyotei5.ToString))
            strSQL.AppendLine(" WHERE ")
            ' The always-true "0 = 0" lets each key test begin with AND.
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Gaki = " & gfncNullCnvInt(Me.Gaki.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     SubjectCd = " & gfncNullCnvInt(Me.SubjectCd.ToString))

            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    '-----------------------------------------------------------------------
    ' データ削除
    '-----------------------------------------------------------------------
    Private Sub DeleteData(ByVal prmDB As clsDB)

        Dim strSQL As StringBuilder

        Try

            strSQL = New StringBuilder()

            ' The WHERE clause must match the one in UpdateData column for column. Otherwise a row
            ' that can be updated could not be deleted, or the reverse.
            strSQL.AppendLine(" DELETE FROM M_AYUMI_HYOTEI ")
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Gaki = " & gfncNullCnvInt(Me.Gaki.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     SubjectCd = " & gfncNullCnvInt(Me.SubjectCd.ToString))

            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception

            Throw

        End Try

    End Sub


End Class
