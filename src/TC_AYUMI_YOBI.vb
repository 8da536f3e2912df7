Imports System.Text

''' <summary>
''' Holds one M_AYUMI_YOBI row for a teacher and year: ten integer flags, YobiLong and three Kigo
''' strings, plus AddFlg, ModFlg and DelFlg. updateM_AYUMI_YOBI reads those three to choose between
''' INSERT, UPDATE, DELETE or nothing. The row key is TeacherId, Nen and the global
''' ComShare.GL.clsGlobal.G_Nendo read at save time, so Nendo is not stored on the object.
''' </summary>
Public Class TC_AYUMI_YOBI
    ''' <summary>教師ID</summary>
    Public Property TeacherId As String = String.Empty
    ''' <summary>年</summary>
    Public Property Nen As Integer = -1

    ''' <summary>
    ''' -1 marks a flag not yet loaded or set; the other flags and YobiLong start the same way,
    ''' while the Kigo strings start empty.
    ''' </summary>
    Private _Yobi1Flg As Integer = -1
    ''' <summary>
    ''' Every tracked property below follows this pattern: the getter returns the backing field and
    ''' the setter writes only when the value differs.
    ''' </summary>
    Public Property Yobi1Flg() As Integer
        Get
            Return _Yobi1Flg
        End Get
        Set(ByVal value As Integer)
            ' Comparing first means assigning the current value leaves ModFlg alone, so reloading
            ' unchanged data does not cause an UPDATE; e.g. with the field at 1, assigning 1
            ' changes nothing, while assigning 0 stores 0 and sets ModFlg to 1.
            If value <> _Yobi1Flg Then
                _Yobi1Flg = value
                ' The setters only raise ModFlg; updateM_AYUMI_YOBI resets it to 0 after a save.
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property

    Private _Yobi2Flg As Integer = -1
    Public Property Yobi2Flg() As Integer
        Get
            Return _Yobi2Flg
        End Get
        Set(ByVal value As Integer)
            If value <> _Yobi2Flg Then
                _Yobi2Flg = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property

    Private _Yobi3Flg As Integer = -1
    Public Property Yobi3Flg() As Integer
        Get
            Return _Yobi3Flg
        End Get
        Set(ByVal value As Integer)
            If value <> _Yobi3Flg Then
                _Yobi3Flg = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property
    Private _Yobi4Flg As Integer = -1
    Public Property Yobi4Flg() As Integer
        Get
            Return _Yobi4Flg
        End Get
        Set(ByVal value As Integer)
            If value <> _Yobi4Flg Then
                _Yobi4Flg = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property

    Private _Yobi5Flg As Integer = -1
    Public Property Yobi5Flg() As Integer
        Get
            Return _Yobi5Flg
        End Get
        Set(ByVal value As Integer)
            If value <> _Yobi5Flg Then
                _Yobi5Flg = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property

    Private _Yobi6Flg As Integer = -1
    Public Property Yobi6Flg() As Integer
        Get
            Return _Yobi6Flg
        End Get
        Set(ByVal value As Integer)
            If value <> _Yobi6Flg Then
                _Yobi6Flg = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property

    Private _Yobi7Flg As Integer = -1
    Public Property Yobi7Flg() As Integer
        Get
            Return _Yobi7Flg
        End Get
        Set(ByVal value As Integer)
            If value <> _Yobi7Flg Then
                _Yobi7Flg = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property

    Private _Yobi8Flg As Integer = -1
    Public Property Yobi8Flg() As Integer
        Get
            Return _Yobi8Flg
        End Get
        Set(ByVal value As Integer)
            If value <> _Yobi8Flg Then
                _Yobi8Flg = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property

    Private _Yobi9Flg As Integer = -1
    Public Property Yobi9Flg() As Integer
        Get
            Return _Yobi9Flg
        End Get
        Set(ByVal value As Integer)
            If value <> _Yobi9Flg Then
                _Yobi9Flg = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property

    ''' <summary>
    ''' Yobi10Flg is the highest flag the YobiFlag indexer can reach by name.
    ''' </summary>
    Private _Yobi10Flg As Integer = -1
    Public Property Yobi10Flg() As Integer
        Get
            Return _Yobi10Flg
        End Get
        Set(ByVal value As Integer)
            If value <> _Yobi10Flg Then
                _Yobi10Flg = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property

    ''' <summary>
    ''' YobiLong uses the same change tracking but is not reachable through YobiFlag, because its
    ''' name does not have the Yobi&lt;n&gt;Flg shape.
    ''' </summary>
    Private _YobiLong As Integer = -1
    Public Property YobiLong() As Integer
        Get
            Return _YobiLong
        End Get
        Set(ByVal value As Integer)
            If value <> _YobiLong Then
                _YobiLong = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property

    Private _KigoZ As String = String.Empty
    Public Property KigoZ() As String
        Get
            Return _KigoZ
        End Get
        Set(ByVal value As String)
            ' VB string comparison with <> treats Nothing as equal to an empty string, so
            ' assigning Nothing while the field is empty neither stores Nothing nor sets ModFlg.
            If value <> _KigoZ Then
                _KigoZ = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property

    Private _KigoX As String = String.Empty
    Public Property KigoX() As String
        Get
            Return _KigoX
        End Get
        Set(ByVal value As String)
            If value <> _KigoX Then
                _KigoX = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property

    Private _KigoC As String = String.Empty
    Public Property KigoC() As String
        Get
            Return _KigoC
        End Get
        Set(ByVal value As String)
            If value <> _KigoC Then
                _KigoC = value
                Me.ModFlg = 1  '変更あり
            End If
        End Set
    End Property


    ''' <summary>追加フラグ</summary>
    Public Property AddFlg As Integer = 1
    ''' <summary>更新フラグ</summary>
    Public Property ModFlg As Integer = -1
    ''' <summary>削除フラグ</summary>
    Public Property DelFlg As Integer = 0 '0=未削除

    ''' <summary>
    ''' 日フラグ
    ''' </summary>
    Default Public ReadOnly Property YobiFlag(ByVal intIndex As Integer) As Integer
        Get
            ' Builds the property name from the index and reads it by reflection; index 3 becomes
            ' "Yobi3Flg" and returns Yobi3Flg. As the default property it lets callers write
            ' obj(3).
            Dim pInfo As System.Reflection.PropertyInfo = _
            GetType(TC_AYUMI_YOBI).GetProperty("Yobi" & intIndex.ToString() & "Flg")
            ' Indexes with no matching property, such as 0, 11 or negatives, return 0, which
            ' differs from the -1 an unset flag holds.
            If pInfo Is Nothing Then
                Return 0
            Else
                ' DirectCast succeeds because every Yobi<n>Flg property is declared Integer.
                Return DirectCast(pInfo.GetValue(Me, Nothing), Integer)
            End If
        End Get
    End Property

    ''' <summary>
    ''' データコピー
    ''' </summary>
    ''' <param name="prmDAT"></param>
    ''' <remarks></remarks>
    Public Sub CopyProperty(ByVal prmDAT As TC_AYUMI_YOBI)
        ' Copies values through the setters, so ModFlg is set to 1 only when at least one value
        ' differs from the source. TeacherId, Nen, AddFlg and ModFlg are not copied, so the target
        ' keeps its own key and insert state. A Nothing argument throws NullReferenceException on
        ' the first read.
        Yobi1Flg = prmDAT.Yobi1Flg
        Yobi2Flg = prmDAT.Yobi2Flg
        Yobi3Flg = prmDAT.Yobi3Flg
        Yobi4Flg = prmDAT.Yobi4Flg
        Yobi5Flg = prmDAT.Yobi5Flg
        Yobi6Flg = prmDAT.Yobi6Flg
        Yobi7Flg = prmDAT.Yobi7Flg
        Yobi8Flg = prmDAT.Yobi8Flg
        Yobi9Flg = prmDAT.Yobi9Flg
        Yobi10Flg = prmDAT.Yobi10Flg
        YobiLong = prmDAT.YobiLong

        KigoZ = prmDAT.KigoZ
        KigoX = prmDAT.KigoX
        KigoC = prmDAT.KigoC

        ' DelFlg is a plain property, so copying it never touches ModFlg; a copied DelFlg of 1
        ' makes the next save delete the target's row.
        DelFlg = prmDAT.DelFlg
    End Sub

    ''' <summary>
    ''' 進捗状況データ登録処理
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub updateM_AYUMI_YOBI(ByVal prmDB As ComLib.DB.clsDB)
        ' Chooses one statement. DelFlg 1 deletes regardless of the other flags; otherwise AddFlg
        ' 1 inserts, else ModFlg 1 updates, else nothing runs. A new object has AddFlg 1, so its
        ' first save inserts even if nothing was set.
        Try
            If DelFlg = 1 Then
                Call DeleteData(prmDB)
            Else
                If AddFlg = 1 Then
                    Call InsertData(prmDB)
                ElseIf ModFlg = 1 Then
                    Call UpdateData(prmDB)
                End If
            End If
            ' Runs only if the chosen statement did not throw, so a failed save keeps its flags
            ' and can be retried. Afterwards a second call issues nothing unless a setter changes
            ' a value again. DelFlg is not cleared, so a deleted object issues DELETE again on
            ' every call.
            AddFlg = 0
            ModFlg = 0

        Catch ex As Exception
            ' Throw without an argument rethrows with the original stack trace; the same holds in
            ' the other Catch blocks.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 登録処理
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Private Sub InsertData(ByVal prmDB As ComLib.DB.clsDB)
        Dim SQL As StringBuilder

        Try
            'sql生成
            SQL = New StringBuilder()

            ' The column list and the VALUES list must stay in the same order, since values are
            ' matched by position; each added column needs a matching value line.
            SQL.AppendLine(" INSERT INTO M_AYUMI_YOBI ( ")
            SQL.AppendLine("      TeacherId ")                                       '教師ID
            ' Nendo has no property; its value comes from the global G_Nendo when the statement is
            ' built.
            SQL.AppendLine("     ,Nendo ")                               '年度
            SQL.AppendLine("     ,Nen ")                                         '年？
            SQL.AppendLine("     ,Yobi1Flg")                         '曜日１（日）
            SQL.AppendLine("     ,Yobi2Flg")                       '曜日２（月）
            SQL.AppendLine("     ,Yobi3Flg")                       '曜日３（火）
            SQL.AppendLine("     ,Yobi4Flg")                       '曜日４（水）
            SQL.AppendLine("     ,Yobi5Flg")                       '曜日５（木）
            SQL.AppendLine("     ,Yobi6Flg")                       '曜日６（金）
            SQL.AppendLine("     ,Yobi7Flg")                       '曜日７（土）
            SQL.AppendLine("     ,Yobi8Flg")
            SQL.AppendLine("     ,Yobi9Flg")
            SQL.AppendLine("     ,Yobi10Flg")
            SQL.AppendLine("     ,YobiLong")
            SQL.AppendLine("     ,KigoZ")
            SQL.AppendLine("     ,KigoX")
            SQL.AppendLine("     ,KigoC")
            SQL.AppendLine(" ) VALUES ( ")
            ' Values are spliced into the SQL text through ComShare.clsUtil helpers: the Str
            ' helper for string columns and the Int helper for numbers, passed as their ToString
            ' text. An unset integer property goes in as "-1".
            SQL.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))               '教師ID
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))       '年度
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Nen.ToString))                 '年?
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Yobi1Flg.ToString))                          '曜日１（日）
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Yobi2Flg.ToString))                          '曜日２（月）
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Yobi3Flg.ToString))                          '曜日３（火）
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Yobi4Flg.ToString))                          '曜日４（水）
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Yobi5Flg.ToString))                          '曜日５（木）
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Yobi6Flg.ToString))                          '曜日６（金）
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Yobi7Flg.ToString))                          '曜日７（土）
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Yobi8Flg.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Yobi9Flg.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Yobi10Flg.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(YobiLong.ToString))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(KigoZ))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(KigoX))
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(KigoC))
            SQL.AppendLine(" ) ")

            'SQL実行
            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 更新処理
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Private Sub UpdateData(ByVal prmDB As ComLib.DB.clsDB)
        Dim SQL As StringBuilder

        Try
            'sql生成
            SQL = New StringBuilder()
            ' Writes every value column whether or not it changed, so the row ends up matching the
            ' object as a whole; the key columns appear only in WHERE.
            SQL.AppendLine(" UPDATE M_AYUMI_YOBI SET ")
            SQL.AppendLine("      Yobi1Flg = " & ComShare.clsUtil.gfncNullCnvInt(Yobi1Flg.ToString))
            SQL.AppendLine("     ,Yobi2Flg = " & ComShare.clsUtil.gfncNullCnvInt(Yobi2Flg.ToString))
            SQL.AppendLine("     ,Yobi3Flg = " & ComShare.clsUtil.gfncNullCnvInt(Yobi3Flg.ToString))
            SQL.AppendLine("     ,Yobi4Flg = " & ComShare.clsUtil.gfncNullCnvInt(Yobi4Flg.ToString))
            SQL.AppendLine("     ,Yobi5Flg = " & ComShare.clsUtil.gfncNullCnvInt(Yobi5Flg.ToString))
            SQL.AppendLine("     ,Yobi6Flg = " & ComShare.clsUtil.gfncNullCnvInt(Yobi6Flg.ToString))
            SQL.AppendLine("     ,Yobi7Flg = " & ComShare.clsUtil.gfncNullCnvInt(Yobi7Flg.ToString))
            SQL.AppendLine("     ,Yobi8Flg = " & ComShare.clsUtil.gfncNullCnvInt(Yobi8Flg.ToString))
            SQL.AppendLine("     ,Yobi9Flg = " & ComShare.clsUtil.gfncNullCnvInt(Yobi9Flg.ToString))
            SQL.AppendLine("     ,Yobi10Flg = " & ComShare.clsUtil.gfncNullCnvInt(Yobi10Flg.ToString))
            SQL.AppendLine("     ,YobiLong = " & ComShare.clsUtil.gfncNullCnvInt(YobiLong.ToString))
            SQL.AppendLine("     ,KigoZ = " & ComShare.clsUtil.gfncNullCnvStr(KigoZ))
            SQL.AppendLine("     ,KigoX = " & ComShare.clsUtil.gfncNullCnvStr(KigoX))
            SQL.AppendLine("     ,KigoC = " & ComShare.clsUtil.gfncNullCnvStr(KigoC))
            SQL.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets each key condition begin with AND, so conditions can be
            ' added or removed without special-casing the first.
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))                               '教師ID
            SQL.AppendLine(" AND ")
            ' The row is found by the G_Nendo current at save time; if it differs from the one the
            ' row was inserted with, the WHERE matches nothing.
            SQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))       '年度
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Nen.ToString))             '年
            'SQL実行
            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 削除処理
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Private Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB)
        Dim SQL As StringBuilder

        Try
            'sql生成
            SQL = New StringBuilder()
            ' Deletes by the same TeacherId, Nendo and Nen key that UpdateData uses, so every row
            ' matching that key is removed.
            SQL.AppendLine(" DELETE FROM M_AYUMI_YOBI ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))                               '教師ID
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))       '年度
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Nen.ToString))   '年
            'SQL実行
            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
