Imports ComLib
Imports ComLib.DB

''' <summary>
''' TC_TANGEN_MINI   TANGEN_MINIテーブルクラス
''' </summary>
Public Class TC_TANGEN_MINI

    ''' <summary>
    ''' The key fields are plain properties, so changing them never sets ModFlg. UpdateData and
    ''' DeleteData use them, together with G_Nendo, to pick the row, so changing a key makes those
    ''' statements target a different row.
    ''' </summary>
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property MiniKbn As Integer = -1
    Public Property SubjectCd As Integer = -1
    Public Property TangenCd As String = String.Empty
    ''' <summary>
    ''' Within this class, only updateM_TANGEN_MINI sets these; it copies Gaki and Sort into them
    ''' after each save.
    ''' </summary>
    Public Property OriginalGaki As Integer = -1
    Public Property OriginalSort As Integer = -1

    Private _Gaki As Integer = -1
    Private _TangenNm As String = String.Empty
    Private _Sort As Integer = -1
    Private _Gengo As Integer = -1

    ''' <summary>
    ''' Only a real change sets ModFlg to 1. Assigning the value already held leaves ModFlg as it
    ''' was, for example still -1 on a new object.
    ''' </summary>
    Public Property Gaki As Integer
        Get
            Return _Gaki
        End Get
        Set(value As Integer)
            If (value <> _Gaki) Then
                _Gaki = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property TangenNm As String
        Get
            Return _TangenNm
        End Get
        Set(value As String)
            ' VB's string <> treats Nothing and "" as equal, so assigning Nothing to an empty name
            ' does not count as a change.
            If (value <> _TangenNm) Then
                _TangenNm = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property Sort As Integer
        Get
            Return _Sort
        End Get
        Set(value As Integer)
            If (value <> _Sort) Then
                _Sort = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property Gengo As Integer
        Get
            Return _Gengo
        End Get
        Set(value As Integer)
            If (value <> _Gengo) Then
                _Gengo = value
                ModFlg = 1
            End If
        End Set
    End Property


    ''' <summary>
    ''' A new object starts with AddFlg 1, so saving it inserts. ModFlg -1 means nothing has been
    ''' edited yet, and DelFlg 0 means keep.
    ''' </summary>
    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1
    Public Property DelFlg As Integer = 0
    ''' <summary>
    ''' DataExist affects only the marker that ToString adds.
    ''' </summary>
    Public Property DataExist As Boolean = False

    'プロパティコピー
    Public Sub CopyProperty(ByVal prmDAT As TC_TANGEN_MINI)
        ' Gaki, TangenNm, Sort and Gengo go through their setters, so ModFlg becomes 1 only if one
        ' of them differs. DelFlg is copied as is, and the key fields are not copied.
        Me.Gaki = prmDAT.Gaki
        Me.TangenNm = prmDAT.TangenNm
        Me.Sort = prmDAT.Sort
        Me.Gengo = prmDAT.Gengo
        Me.DelFlg = prmDAT.DelFlg
    End Sub

    ''' <summary>
    ''' Both prefixes are one full-width character, so names in a list stay aligned whether or not
    ''' they carry the star.
    ''' </summary>
    Public Overrides Function ToString() As String
        If Me.DataExist = True Then
            Return "★" & Me.TangenNm
        Else
            Return "　" & Me.TangenNm
        End If
    End Function

    '機能     : 比較処理
    '引数     : (I)DAT        比較対象データ
    '戻り値   : (適切な比較結果内部定数)
    Private Enum 比較結果
        大きい
        小さい
        等しい
    End Enum
    ''' <summary>
    ''' Orders entries by SubjectCd, then Gaki, then Sort. For example, (SubjectCd 1, Gaki 2)
    ''' against (1, 1) is larger. TangenCd is not compared, so entries that share all three values
    ''' are equal.
    ''' </summary>
    Private Function Compare(DAT As TC_TANGEN_MINI) As 比較結果

        If Me.SubjectCd < DAT.SubjectCd Then Return 比較結果.小さい
        If Me.SubjectCd > DAT.SubjectCd Then Return 比較結果.大きい
        If Me.Gaki < DAT.Gaki Then Return 比較結果.小さい
        If Me.Gaki > DAT.Gaki Then Return 比較結果.大きい
        If Me.Sort < DAT.Sort Then Return 比較結果.小さい
        If Me.Sort > DAT.Sort Then Return 比較結果.大きい

        Return 比較結果.等しい

    End Function
    ''' <summary>
    ''' VB requires &gt; and &lt; to be declared as a pair. For equal entries both return False, so
    ''' sorting code must handle ties itself.
    ''' </summary>
    Public Shared Operator >(ByVal DAT1 As TC_TANGEN_MINI, ByVal DAT2 As TC_TANGEN_MINI) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.大きい Then
            Return True
        Else
            Return False
        End If
    End Operator
    Public Shared Operator <(ByVal DAT1 As TC_TANGEN_MINI, ByVal DAT2 As TC_TANGEN_MINI) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.小さい Then
            Return True
        Else
            Return False
        End If
    End Operator

    ''' <summary>
    ''' Flags are checked in order: DelFlg 1 wins over AddFlg 1, and AddFlg 1 wins over ModFlg 1. So
    ''' a new entry marked for deletion runs a DELETE, not an INSERT. Any exception from the
    ''' statement is rethrown before the flags are reset.
    ''' </summary>
    Public Sub updateM_TANGEN_MINI(ByVal prmDB As clsDB)
        Try
            If Me.DelFlg = 1 Then                           '削除フラグが立っていれば、
                DeleteData(prmDB)                           '削除処理を行う

            ElseIf Me.AddFlg = 1 Then                       '新規追加モードであれば、
                InsertData(prmDB)                           '新規追加処理を行う

            ElseIf Me.ModFlg = 1 Then                       '修正モードであれば、
                UpdateData(prmDB)                           '修正処理を行う

            End If

            ' The originals are refreshed even when no statement ran, for example when nothing was
            ' edited.
            Me.OriginalGaki = Me.Gaki
            Me.OriginalSort = Me.Sort

            ' With the flags cleared, a second call with no edits runs nothing unless DelFlg is
            ' still 1, because DelFlg is not reset here.
            Me.AddFlg = 0
            Me.ModFlg = 0

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The column list and the VALUES list must stay in the same order. The values are rendered
    ''' into the SQL text through the helpers, not passed as parameters.
    ''' </summary>
    Private Sub InsertData(ByVal prmDB As ComLib.DB.clsDB)
        Try
            Dim SQL As New System.Text.StringBuilder

            SQL.AppendLine(" INSERT INTO M_TANGEN_MINI ( ")
            SQL.AppendLine("      TeacherId")
            SQL.AppendLine("     ,Nendo")
            SQL.AppendLine("     ,Nen")
            SQL.AppendLine("     ,Gaki")
            SQL.AppendLine("     ,MiniKbn")
            SQL.AppendLine("     ,SubjectCd")
            SQL.AppendLine("     ,TangenCd")
            SQL.AppendLine("     ,TangenNm")
            SQL.AppendLine("     ,Sort")
            SQL.AppendLine("     ,Gengo")
            SQL.AppendLine(" ) VALUES ( ")
            SQL.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            ' The year is always G_Nendo, so a row is always saved into the current global year.
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Gaki.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.MiniKbn.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.TangenCd))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.TangenNm))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Sort.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Gengo.ToString))
            SQL.AppendLine(" ) ")

            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Only the four setter-tracked fields are written. The WHERE clause uses the key fields and
    ''' G_Nendo, which together must identify exactly one row.
    ''' </summary>
    Private Sub UpdateData(ByVal prmDB As ComLib.DB.clsDB)
        Try
            Dim SQL As New System.Text.StringBuilder


            SQL.AppendLine(" UPDATE M_TANGEN_MINI SET ")
            SQL.AppendLine("      Gaki = " & ComShare.clsUtil.gfncNullCnvInt(Me.Gaki.ToString))
            SQL.AppendLine("     ,TangenNm = " & ComShare.clsUtil.gfncNullCnvStr(Me.TangenNm))
            SQL.AppendLine("     ,Sort = " & ComShare.clsUtil.gfncNullCnvInt(Me.Sort.ToString))
            SQL.AppendLine("     ,Gengo = " & ComShare.clsUtil.gfncNullCnvInt(Me.Gengo.ToString))
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     MiniKbn = " & ComShare.clsUtil.gfncNullCnvInt(Me.MiniKbn.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TangenCd = " & ComShare.clsUtil.gfncNullCnvStr(Me.TangenCd))

            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' This uses the same key as UpdateData: teacher, year, grade, MiniKbn, subject and unit code.
    ''' </summary>
    Private Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB)
        Try
            Dim SQL As New System.Text.StringBuilder

            SQL.AppendLine(" DELETE FROM M_TANGEN_MINI ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     MiniKbn = " & ComShare.clsUtil.gfncNullCnvInt(Me.MiniKbn.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TangenCd = " & ComShare.clsUtil.gfncNullCnvStr(Me.TangenCd))


            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class

''' <summary>
''' TC_TANGEN_SYO   TANGEN_SYOテーブルクラス
''' </summary>
Public Class TC_TANGEN_SYO

    ''' <summary>
    ''' Here the row key is TeacherId, year, Nen, TangenCd and RenNo. SubjectCd is not part of the
    ''' key, so it can be edited and written by UpdateData.
    ''' </summary>
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property TangenCd As String = String.Empty
    Public Property RenNo As Integer = -1

    Private _SubjectCd As Integer = -1

    Public Property SubjectCd As Integer
        Get
            Return _SubjectCd
        End Get
        Set(value As Integer)
            If (value <> _SubjectCd) Then
                _SubjectCd = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' PKantenCd and CKantenCd are plain properties, so setting them directly does not flag a
    ''' change. They are stored in the KantenCd and RyoikiCd columns.
    ''' </summary>
    Public Property PKantenCd As Integer = -1
    Public Property CKantenCd As Integer = -1

    Private _KantenCd As Integer = -1
    Private _Daisetsu As String = String.Empty
    Private _Cyusetsu As String = String.Empty
    Private _Syosetsu As String = String.Empty
    Private _Haiten As Integer = -1

    ''' <summary>
    ''' Gaki and Nyujun are never written to the database here. Gaki only affects Compare, and
    ''' Nyujun is only carried over by CopyProperty.
    ''' </summary>
    Public Property Gaki As Integer = -1
    Public Property Nyujun As Integer = 0

    ''' <summary>
    ''' DelFlg defaults to -1 here and to 0 in TC_TANGEN_MINI. Only 1 triggers a delete, so both
    ''' defaults mean keep.
    ''' </summary>
    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1
    Public Property DelFlg As Integer = -1

    ''' <summary>
    ''' The getter returns -1 whenever PKantenCd is -1, without calling GetKanten. Otherwise it
    ''' combines the two parts with GetKanten.
    ''' </summary>
    Public Property KantenCd As Integer
        Get
            If Me.PKantenCd = -1 Then
                Return -1
            Else
                Return ComShare.clsUtil.GetKanten(Me.PKantenCd, Me.CKantenCd)
            End If
        End Get
        Set(value As Integer)
            ' The setter compares against GetKanten of the current parts directly, not through the
            ' getter's -1 shortcut. If they differ, it splits the value into both parts and flags
            ' a change.
            If value <> ComShare.clsUtil.GetKanten(Me.PKantenCd, Me.CKantenCd) Then
                Me.PKantenCd = ComShare.clsUtil.GetPKanten(value)
                Me.CKantenCd = ComShare.clsUtil.GetCKanten(value)
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property Daisetsu As String
        Get
            Return _Daisetsu
        End Get
        Set(value As String)
            If (value <> _Daisetsu) Then
                _Daisetsu = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property Cyusetsu As String
        Get
            Return _Cyusetsu
        End Get
        Set(value As String)
            If (value <> _Cyusetsu) Then
                _Cyusetsu = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property Syosetsu As String
        Get
            Return _Syosetsu
        End Get
        Set(value As String)
            If (value <> _Syosetsu) Then
                _Syosetsu = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property Haiten As Integer
        Get
            Return _Haiten
        End Get
        Set(value As Integer)
            If (value <> _Haiten) Then
                _Haiten = value
                ModFlg = 1
            End If
        End Set
    End Property

    'プロパティコピー
    Public Sub CopyProperty(ByVal prmDAT As TC_TANGEN_SYO)
        Me.SubjectCd = prmDAT.SubjectCd
        ' The two parts have no flagging setters, so they are checked here explicitly. This check
        ' must come before the two assignments below, or the difference would be lost.
        If Me.PKantenCd <> prmDAT.PKantenCd OrElse Me.CKantenCd <> prmDAT.CKantenCd Then Me.ModFlg = 1
        Me.PKantenCd = prmDAT.PKantenCd
        Me.CKantenCd = prmDAT.CKantenCd
        Me.Daisetsu = prmDAT.Daisetsu
        Me.Cyusetsu = prmDAT.Cyusetsu
        Me.Syosetsu = prmDAT.Syosetsu
        Me.Haiten = prmDAT.Haiten
        ' DelFlg and Nyujun are copied without flagging a change.
        Me.DelFlg = prmDAT.DelFlg
        Me.Nyujun = prmDAT.Nyujun
    End Sub

    '機能     : 比較処理
    '引数     : (I)DAT        比較対象データ
    '戻り値   : (適切な比較結果内部定数)
    Private Enum 比較結果
        大きい
        小さい
        等しい
    End Enum
    ''' <summary>
    ''' Orders entries by Gaki, then SubjectCd, then TangenCd, then RenNo.
    ''' </summary>
    Private Function Compare(DAT As TC_TANGEN_SYO) As 比較結果

        If Me.Gaki < DAT.Gaki Then Return 比較結果.小さい
        If Me.Gaki > DAT.Gaki Then Return 比較結果.大きい
        If Me.SubjectCd < DAT.SubjectCd Then Return 比較結果.小さい
        If Me.SubjectCd > DAT.SubjectCd Then Return 比較結果.大きい
        ' TangenCd is compared as a string, so "10" sorts before "9".
        If Me.TangenCd < DAT.TangenCd Then Return 比較結果.小さい
        If Me.TangenCd > DAT.TangenCd Then Return 比較結果.大きい
        If Me.RenNo < DAT.RenNo Then Return 比較結果.小さい
        If Me.RenNo > DAT.RenNo Then Return 比較結果.大きい

        Return 比較結果.等しい

    End Function
    Public Shared Operator >(ByVal DAT1 As TC_TANGEN_SYO, ByVal DAT2 As TC_TANGEN_SYO) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.大きい Then
            Return True
        Else
            Return False
        End If
    End Operator
    Public Shared Operator <(ByVal DAT1 As TC_TANGEN_SYO, ByVal DAT2 As TC_TANGEN_SYO) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.小さい Then
            Return True
        Else
            Return False
        End If
    End Operator

    ''' <summary>
    ''' Same priority as in TC_TANGEN_MINI: delete, then insert, then update. Unlike that class, no
    ''' original values are refreshed, and DelFlg is left as it was.
    ''' </summary>
    Public Sub updateM_TANGEN_SYO(ByVal prmDB As clsDB)
        Try
            If Me.DelFlg = 1 Then                           '削除フラグが立っていれば、
                DeleteData(prmDB)                           '削除処理を行う

            ElseIf Me.AddFlg = 1 Then                       '新規追加モードであれば、
                InsertData(prmDB)                           '新規追加処理を行う

            ElseIf Me.ModFlg = 1 Then                       '修正モードであれば、
                UpdateData(prmDB)                           '修正処理を行う

            End If

            ' Clearing the flags means a second call with no edits runs nothing unless DelFlg is
            ' still 1.
            Me.AddFlg = 0
            Me.ModFlg = 0

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Inserts twelve columns. The year comes from G_Nendo, and Gaki and Nyujun are not stored.
    ''' </summary>
    Private Sub InsertData(ByVal prmDB As ComLib.DB.clsDB)
        Try
            Dim SQL As New System.Text.StringBuilder

            SQL.AppendLine(" INSERT INTO M_TANGEN_SYO ( ")
            SQL.AppendLine("      TeacherId")
            SQL.AppendLine("     ,Nendo")
            SQL.AppendLine("     ,Nen")
            SQL.AppendLine("     ,SubjectCd")
            SQL.AppendLine("     ,TangenCd")
            SQL.AppendLine("     ,RenNo")
            SQL.AppendLine("     ,KantenCd")
            SQL.AppendLine("     ,RyoikiCd")
            SQL.AppendLine("     ,Daisetsu")
            SQL.AppendLine("     ,Cyusetsu")
            SQL.AppendLine("     ,Syosetsu")
            SQL.AppendLine("     ,Haiten")
            SQL.AppendLine(" ) VALUES ( ")
            SQL.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.TangenCd))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString))
            ' PKantenCd goes into the KantenCd column and CKantenCd into RyoikiCd, the same
            ' mapping UpdateData uses.
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.PKantenCd.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.CKantenCd.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.Daisetsu))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.Cyusetsu))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.Syosetsu))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Haiten.ToString))
            SQL.AppendLine(" ) ")

            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' SubjectCd is in the SET list and not in the WHERE clause, so a subject change updates the
    ''' existing row rather than missing it.
    ''' </summary>
    Private Sub UpdateData(ByVal prmDB As ComLib.DB.clsDB)
        Try
            Dim SQL As New System.Text.StringBuilder


            SQL.AppendLine(" UPDATE M_TANGEN_SYO SET ")
            SQL.AppendLine("      SubjectCd = " & ComShare.clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString))
            SQL.AppendLine("     ,KantenCd = " & ComShare.clsUtil.gfncNullCnvInt(Me.PKantenCd.ToString))
            SQL.AppendLine("     ,RyoikiCd = " & ComShare.clsUtil.gfncNullCnvInt(Me.CKantenCd.ToString))
            SQL.AppendLine("     ,Daisetsu = " & ComShare.clsUtil.gfncNullCnvStr(Me.Daisetsu))
            SQL.AppendLine("     ,Cyusetsu = " & ComShare.clsUtil.gfncNullCnvStr(Me.Cyusetsu))
            SQL.AppendLine("     ,Syosetsu = " & ComShare.clsUtil.gfncNullCnvStr(Me.Syosetsu))
            SQL.AppendLine("     ,Haiten = " & ComShare.clsUtil.gfncNullCnvInt(Me.Haiten.ToString))
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TangenCd = " & ComShare.clsUtil.gfncNullCnvStr(Me.TangenCd))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     RenNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString))

            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' This deletes by the same key as UpdateData: teacher, year, grade, unit code and RenNo.
    ''' </summary>
    Private Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB)
        Try
            Dim SQL As New System.Text.StringBuilder

            SQL.AppendLine(" DELETE FROM M_TANGEN_SYO ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TangenCd = " & ComShare.clsUtil.gfncNullCnvStr(Me.TangenCd))
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     RenNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.RenNo.ToString))

            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
