' Holds one teacher's nine menu flags for one MenuNo and saves them to M_MENUOPTION under the
' global year. Each flag setter sets ModFlg to 1 only when the new value differs from the stored
' one. updateM_MENUOPTION inserts when AddFlg is 1 and otherwise updates when ModFlg is 1, then
' sets both to 0 so a repeated call writes nothing. A new object starts with AddFlg 1, so its
' first save inserts. CopyProperty goes through the setters, so copying from another object marks
' this one modified only when some flag actually changes.
Imports System.Text

Imports ComLib.DB
Imports ComShare.GL.clsGlobal

Public Class TC_MENUOPTION
    ''' <summary> 教師ID </summary>
    Public Property TeacherId As String = String.Empty
    ''' <summary> メニュー区分 </summary>
    Public Property MenuNo As Integer = -1

    ''' <summary>
    ''' The backing fields start at -1, so the first assignment of any other value through a setter
    ''' already sets ModFlg to 1.
    ''' </summary>
    Private _Menu1Flg As Integer = -1
    Private _Menu2Flg As Integer = -1
    Private _Menu3Flg As Integer = -1
    Private _Menu4Flg As Integer = -1
    Private _Menu5Flg As Integer = -1
    Private _Menu6Flg As Integer = -1
    Private _Menu7Flg As Integer = -1
    Private _Menu8Flg As Integer = -1
    Private _Menu9Flg As Integer = -1

    ''' <summary> 追加処理フラグ </summary>
    Public Property AddFlg As Integer = 1
    ''' <summary> 修正処理フラグ </summary>
    Public Property ModFlg As Integer = -1

    ''' <summary> メニュー１別訪問フラグ 0:通常メニュー表示（HAVE_ONE_LOGIN=0） 1:別訪問メニュー表示（HAVE_ONE_LOGIN=1） </summary>
    Public Property Menu1Flg As Integer
        Get
            Return _Menu1Flg
        End Get
        Set(value As Integer)
            ' Comparing before assigning keeps a same-value write from marking the row modified.
            ' For example, with _Menu1Flg at 0, setting 0 leaves ModFlg alone, while setting 1
            ' sets ModFlg to 1.
            If value <> _Menu1Flg Then
                _Menu1Flg = value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary> メニュー２別訪問フラグ </summary>
    Public Property Menu2Flg As Integer
        Get
            Return _Menu2Flg
        End Get
        Set(value As Integer)
            If value <> _Menu2Flg Then
                _Menu2Flg = value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary> メニュー３別訪問フラグ </summary>
    Public Property Menu3Flg As Integer
        Get
            Return _Menu3Flg
        End Get
        Set(value As Integer)
            If value <> _Menu3Flg Then
                _Menu3Flg = value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary> メニュー４別訪問フラグ </summary>
    Public Property Menu4Flg As Integer
        Get
            Return _Menu4Flg
        End Get
        Set(value As Integer)
            If value <> _Menu4Flg Then
                _Menu4Flg = value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary> メニュー５別訪問フラグ </summary>
    Public Property Menu5Flg As Integer
        Get
            Return _Menu5Flg
        End Get
        Set(value As Integer)
            If value <> _Menu5Flg Then
                _Menu5Flg = value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary> メニュー６別訪問フラグ </summary>
    Public Property Menu6Flg As Integer
        Get
            Return _Menu6Flg
        End Get
        Set(value As Integer)
            If value <> _Menu6Flg Then
                _Menu6Flg = value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary> メニュー７別訪問フラグ </summary>
    Public Property Menu7Flg As Integer
        Get
            Return _Menu7Flg
        End Get
        Set(value As Integer)
            If value <> _Menu7Flg Then
                _Menu7Flg = value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary> メニュー８別訪問フラグ </summary>
    Public Property Menu8Flg As Integer
        Get
            Return _Menu8Flg
        End Get
        Set(value As Integer)
            If value <> _Menu8Flg Then
                _Menu8Flg = value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary> メニュー９別訪問フラグ </summary>
    Public Property Menu9Flg As Integer
        Get
            Return _Menu9Flg
        End Get
        Set(value As Integer)
            If value <> _Menu9Flg Then
                _Menu9Flg = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' プロパティーを複写します
    ''' </summary>
    ''' <param name="prmDAT">[IN]複写元のデータクラス</param>
    ''' <remarks></remarks>
    Public Sub CopyProperty(prmDAT As TC_MENUOPTION)
        ' Only the nine flags are copied, and each goes through its setter so the change tracking
        ' runs. TeacherId, MenuNo, AddFlg and ModFlg are not copied.
        Menu1Flg = prmDAT.Menu1Flg
        Menu2Flg = prmDAT.Menu2Flg
        Menu3Flg = prmDAT.Menu3Flg
        Menu4Flg = prmDAT.Menu4Flg
        Menu5Flg = prmDAT.Menu5Flg
        Menu6Flg = prmDAT.Menu6Flg
        Menu7Flg = prmDAT.Menu7Flg
        Menu8Flg = prmDAT.Menu8Flg
        Menu9Flg = prmDAT.Menu9Flg
    End Sub

    ''' <summary>
    ''' メニューオプション設定テーブルに対して追加・更新を行う
    ''' </summary>
    ''' <param name="prmDB">[IN]DBクラス</param>
    ''' <remarks></remarks>
    Public Sub updateM_MENUOPTION(ByVal prmDB As clsDB)
        Try

            ' Insert takes precedence: when AddFlg is 1, no separate update runs even if ModFlg is
            ' 1, since the insert already writes every flag.
            If Me.AddFlg = 1 Then
                '追加処理
                InsertData(prmDB)
            ElseIf Me.ModFlg = 1 Then
                '更新処理
                UpdateData(prmDB)
            End If
            ' The reset runs only after the SQL executes without an exception. On failure, Throw
            ' rethrows with the original stack and both flags keep their values, so calling again
            ' repeats the same operation.
            Me.AddFlg = 0
            Me.ModFlg = 0

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' メニューオプション設定テーブルに対してインサートを行う
    ''' </summary>
    ''' <param name="prmDB">[IN]DBクラス</param>
    ''' <remarks></remarks>
    Private Sub InsertData(ByVal prmDB As clsDB)

        Try

            Dim sb As New StringBuilder

            ' The year comes from the global G_Nendo. SenkaFlg is always inserted as 0 and has no
            ' property in this class.
            sb.AppendLine(" INSERT INTO M_MENUOPTION ( ")
            sb.AppendLine("      TeacherId ")
            sb.AppendLine("     ,Nendo ")
            sb.AppendLine("     ,MenuNo ")
            sb.AppendLine("     ,Menu1Flg ")
            sb.AppendLine("     ,Menu2Flg ")
            sb.AppendLine("     ,Menu3Flg ")
            sb.AppendLine("     ,Menu4Flg ")
            sb.AppendLine("     ,Menu5Flg ")
            sb.AppendLine("     ,Menu6Flg ")
            sb.AppendLine("     ,Menu7Flg ")
            sb.AppendLine("     ,Menu8Flg ")
            sb.AppendLine("     ,Menu9Flg ")
            sb.AppendLine("     ,SenkaFlg ")
            sb.AppendLine(" ) VALUES ( ")
            ' Each value is concatenated into the SQL text after passing through the
            ' ComShare.clsUtil conversion helpers; the integers are turned into strings first.
            sb.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(G_Nendo.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.MenuNo.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Menu1Flg.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Menu2Flg.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Menu3Flg.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Menu4Flg.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Menu5Flg.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Menu6Flg.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Menu7Flg.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Menu8Flg.ToString))
            sb.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Menu9Flg.ToString))
            sb.AppendLine("     ,0")
            sb.AppendLine(" ) ")

            prmDB.Execute(sb.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' メニューオプション設定テーブルの更新を行います
    ''' </summary>
    ''' <param name="prmDB">[IN]DBクラス</param>
    ''' <remarks></remarks>
    Private Sub UpdateData(ByVal prmDB As clsDB)

        Try

            Dim sb As New StringBuilder

            ' Only the nine flags are set. TeacherId, MenuNo and the global year select the row,
            ' and SenkaFlg is left as stored.
            sb.AppendLine(" UPDATE M_MENUOPTION ")
            sb.AppendLine(" SET ")
            sb.AppendLine("      Menu1Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Menu1Flg.ToString))
            sb.AppendLine("     ,Menu2Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Menu2Flg.ToString))
            sb.AppendLine("     ,Menu3Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Menu3Flg.ToString))
            sb.AppendLine("     ,Menu4Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Menu4Flg.ToString))
            sb.AppendLine("     ,Menu5Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Menu5Flg.ToString))
            sb.AppendLine("     ,Menu6Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Menu6Flg.ToString))
            sb.AppendLine("     ,Menu7Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Menu7Flg.ToString))
            sb.AppendLine("     ,Menu8Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Menu8Flg.ToString))
            sb.AppendLine("     ,Menu9Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Menu9Flg.ToString))
            sb.AppendLine(" WHERE ")
            ' This always-true condition lets every following key condition start with AND.
            sb.AppendLine("     0 = 0 ")
            sb.AppendLine(" AND ")
            sb.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            sb.AppendLine(" AND ")
            sb.AppendLine("     MenuNo = " & ComShare.clsUtil.gfncNullCnvInt(Me.MenuNo.ToString))
            sb.AppendLine(" AND ")
            sb.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(G_Nendo.ToString))
            prmDB.Execute(sb.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
