Imports ComShare
Imports ComLib.DB

''' <summary>
''' Holds one row of M_KANTEN_MINI together with three flags that decide what updateM_KANTEN_MINI
''' writes. DelFlg = 1 deletes the row, AddFlg = 1 inserts it, and ModFlg = 1 updates it. AddFlg
''' starts at 1, so a freshly created object is inserted unless the code that loads it from the
''' database sets AddFlg to 0.
''' </summary>
Public Class TC_KANTEN_MINI
#Region "プロパティ"
    ''' <summary>教師ID</summary>
    Public Property TeacherId As String = String.Empty
    ''' <summary>ミニ区分</summary>
    Public Property MiniKbn As Integer = -1
    ''' <summary>単元コード</summary>
    Public Property TangenCd As String = String.Empty
    ''' <summary>入塾レベル</summary>
    Public Property Nyujun As Integer = -1
    ''' <summary>重要概念コード(大)</summary>
    Public Property PKantenCd As Integer = -1
    ''' <summary>重要概念コード(小)</summary>
    Public Property CKantenCd As Integer = -1
    ''' <summary>重要概念コード</summary>
    Public Property KantenCd As Integer
        Get
            ' A PKantenCd of -1 means no code has been set, so the getter returns -1 instead of
            ' passing the parts to clsUtil.GetKanten.
            If Me.PKantenCd = -1 Then
                Return -1
            End If
            Return clsUtil.GetKanten(Me.PKantenCd, Me.CKantenCd)
        End Get
        Set(ByVal value As Integer)
            ' The setter compares against the currently combined value and only then splits the
            ' new value into its two parts, so assigning the same code leaves ModFlg untouched.
            If value <> clsUtil.GetKanten(Me.PKantenCd, Me.CKantenCd) Then
                Me.PKantenCd = clsUtil.GetPKanten(value)
                Me.CKantenCd = clsUtil.GetCKanten(value)
                Me.ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>配点</summary>
    Private _Haiten As Integer = -1
    Public Property Haiten() As Integer
        Get
            Return _Haiten
        End Get
        Set(ByVal Value As Integer)
            ' Only a real change sets ModFlg. Re-assigning the current value (for example from
            ' CopyProperty) does not cause an UPDATE.
            If Value <> _Haiten Then
                _Haiten = Value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>追加フラグ</summary>
    Public Property AddFlg As Integer = 1
    ''' <summary>変更フラグ</summary>
    Public Property ModFlg As Integer = -1
    ''' <summary>削除フラグ</summary>
    Public Property DelFlg As Integer = 0

#End Region
#Region "プロパティコピー"
    ''' <summary>
    ''' Copies the editable fields from prmDAT but leaves TeacherId, MiniKbn and TangenCd alone.
    ''' Haiten flags itself through its setter. PKantenCd, CKantenCd, Nyujun and DelFlg are
    ''' auto-properties, so assigning them sets no flag.
    ''' </summary>
    Public Sub CopyProperty(ByVal prmDAT As TC_KANTEN_MINI)

        ' This comparison must run before the assignments below, since it needs the old values.
        ' Without it, a change to only the code parts would never reach the database.
        If Me.PKantenCd <> prmDAT.PKantenCd OrElse Me.CKantenCd <> prmDAT.CKantenCd Then Me.ModFlg = 1
        Me.PKantenCd = prmDAT.PKantenCd
        Me.CKantenCd = prmDAT.CKantenCd
        Me.Nyujun = prmDAT.Nyujun
        Me.Haiten = prmDAT.Haiten
        Me.DelFlg = prmDAT.DelFlg

    End Sub

#End Region
#Region "操作演算子"

    Private Enum 比較結果
        大きい
        小さい
        等しい
    End Enum

    ''' <summary>
    ''' Orders rows by TangenCd first, using a string comparison under the project's Option Compare
    ''' setting, and then by Nyujun. All other fields are ignored. For example, "A01"/2 is smaller
    ''' than "A02"/1, and "A01"/1 is smaller than "A01"/2.
    ''' </summary>
    Private Function Compare(ByVal DAT As TC_KANTEN_MINI) As 比較結果
        If Me.TangenCd < DAT.TangenCd Then
            Return 比較結果.小さい
        ElseIf Me.TangenCd > DAT.TangenCd Then
            Return 比較結果.大きい
        ElseIf Me.Nyujun < DAT.Nyujun Then
            Return 比較結果.小さい
        ElseIf Me.Nyujun > DAT.Nyujun Then
            Return 比較結果.大きい
        Else
            Return 比較結果.等しい
        End If
    End Function

    ''' <summary>
    ''' Returns True only for 大きい, so two rows with the same TangenCd and Nyujun are neither &gt;
    ''' nor &lt;. A Nothing left operand raises NullReferenceException.
    ''' </summary>
    Public Shared Operator >(ByVal DAT1 As TC_KANTEN_MINI, _
                                     ByVal DAT2 As TC_KANTEN_MINI) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.大きい Then
            Return True
        Else
            Return False
        End If
    End Operator
    Public Shared Operator <(ByVal DAT1 As TC_KANTEN_MINI, _
                                     ByVal DAT2 As TC_KANTEN_MINI) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.小さい Then
            Return True
        Else
            Return False
        End If
    End Operator


#End Region
#Region "データ更新"
    ''' <summary>
    ''' データを更新する
    ''' </summary>
    Public Sub updateM_KANTEN_MINI(ByVal prmDB As clsDB)
        Try
            ' Deletion takes priority over insertion, and insertion over update. A row with both
            ' AddFlg = 1 and DelFlg = 1 therefore gets a DELETE and no INSERT.
            If Me.DelFlg = 1 Then
                DeleteData(prmDB)
            ElseIf Me.AddFlg = 1 Then
                InsertData(prmDB)
            ElseIf Me.ModFlg = 1 Then
                UpdateData(prmDB)
            End If
            ' The flags are cleared only after the statement succeeds, so a second call writes
            ' nothing unless a property changes. DelFlg is not cleared, so a deleted row repeats
            ' its DELETE. If Execute throws, the flags stay set and a retry repeats the same
            ' statement.
            Me.AddFlg = 0
            Me.ModFlg = 0
        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "追加"
    ''' <summary>
    ''' データを追加する
    ''' </summary>
    Private Sub InsertData(ByVal prmDB As clsDB)
        Try
            Dim sql As New System.Text.StringBuilder

            ' Values are built into the SQL text through clsUtil.gfncNullCnvStr and gfncNullCnvInt
            ' rather than as parameters. Integers are turned into strings first.
            sql.AppendLine(" INSERT INTO M_KANTEN_MINI ( ")
            sql.AppendLine("      TeacherId")
            sql.AppendLine("     ,Nendo")
            sql.AppendLine("     ,MiniKbn")
            sql.AppendLine("     ,TangenCd")
            sql.AppendLine("     ,Nyujun")
            sql.AppendLine("     ,KantenCd")
            sql.AppendLine("     ,RyoikiCd")
            sql.AppendLine("     ,Haiten")
            sql.AppendLine(" ) VALUES ( ")
            sql.AppendLine("      " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            ' Nendo comes from the global GL.clsGlobal.G_Nendo and not from this object. The year
            ' in effect at save time therefore becomes part of the key.
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.MiniKbn.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.TangenCd))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Nyujun.ToString))
            ' PKantenCd is stored in the KantenCd column and CKantenCd in the RyoikiCd column.
            ' UpdateData uses the same mapping.
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.PKantenCd.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.CKantenCd.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Haiten.ToString))
            sql.AppendLine(" ) ")

            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region
#Region "更新"
    ''' <summary>
    ''' データを更新する
    ''' </summary>
    Private Sub UpdateData(ByVal prmDB As clsDB)
        Try
            Dim sql As New System.Text.StringBuilder

            sql.AppendLine(" UPDATE M_KANTEN_MINI SET ")
            ' Only the code parts and Haiten are updated. The five key columns in the WHERE clause
            ' are never changed by an UPDATE.
            sql.AppendLine("      KantenCd = " & clsUtil.gfncNullCnvInt(Me.PKantenCd.ToString))
            sql.AppendLine("     ,RyoikiCd = " & clsUtil.gfncNullCnvInt(Me.CKantenCd.ToString))
            sql.AppendLine("     ,Haiten = " & clsUtil.gfncNullCnvInt(Me.Haiten.ToString))
            sql.AppendLine(" WHERE ")
            ' 0 = 0 is always true, so each key condition that follows can start with AND.
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     MiniKbn = " & clsUtil.gfncNullCnvInt(Me.MiniKbn.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     TangenCd = " & clsUtil.gfncNullCnvStr(Me.TangenCd))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nyujun = " & clsUtil.gfncNullCnvInt(Me.Nyujun.ToString))

            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region
#Region "削除"
    ''' <summary>
    ''' データを削除する
    ''' </summary>
    Private Sub DeleteData(ByVal prmDB As clsDB)
        Try
            Dim sql As New System.Text.StringBuilder

            ' Uses the same five-column key as UpdateData: TeacherId, the global Nendo, MiniKbn,
            ' TangenCd and Nyujun.
            sql.AppendLine(" DELETE FROM M_KANTEN_MINI ")
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     MiniKbn = " & clsUtil.gfncNullCnvInt(Me.MiniKbn.ToString))
            sql.AppendLine(" AND ")
            sql.AppendLine("     TangenCd = " & clsUtil.gfncNullCnvStr(Me.TangenCd))
            sql.AppendLine(" AND ")
            sql.AppendLine("     Nyujun = " & clsUtil.gfncNullCnvInt(Me.Nyujun.ToString))

            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#End Region

End Class
