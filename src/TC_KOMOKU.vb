Imports ComShare
Imports ComLib.DB

''' <summary>
''' Holds one M_KOMOKU row keyed by TeacherId and RenNo, with four text fields that track their own
''' changes. Rows can only be inserted or updated; there is no deletion flag.
''' </summary>
Public Class TC_KOMOKU
#Region "プロパティ"
    ''' <summary>教師ID</summary>
    Public Property TeacherId As String = String.Empty
    ''' <summary>連番</summary>
    Public Property RenNo As Integer = -1
    ''' <summary>学年指導科(国語科)文字列</summary>
    Private _Gkatsu As String = String.Empty
    Public Property Gkatsu() As String
        Get
            Return _Gkatsu
        End Get
        Set(ByVal Value As String)
            ' Under Visual Basic string comparison, Nothing equals an empty string, so replacing
            ' "" with Nothing does not set ModFlg.
            If Value <> _Gkatsu Then
                _Gkatsu = Value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>授業科(国語科)文字列</summary>
    Private _Jkatsu As String = String.Empty
    Public Property Jkatsu() As String
        Get
            Return _Jkatsu
        End Get
        Set(ByVal Value As String)
            If Value <> _Jkatsu Then
                _Jkatsu = Value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>校外/PC担任者/教科連携/校内研究(国語科)文字列</summary>
    Private _Ckatsu As String = String.Empty
    Public Property Ckatsu() As String
        Get
            Return _Ckatsu
        End Get
        Set(ByVal Value As String)
            If Value <> _Ckatsu Then
                _Ckatsu = Value
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>行事/特別認定など(国語科)文字列</summary>
    Private _Gyoji As String = String.Empty
    Public Property Gyoji() As String
        Get
            Return _Gyoji
        End Get
        Set(ByVal Value As String)
            If Value <> _Gyoji Then
                _Gyoji = Value
                ModFlg = 1

            End If
        End Set
    End Property

    ''' <summary>追加フラグ</summary>
    Public Property AddFlg As Integer = 1
    ''' <summary>変更フラグ</summary>
    Public Property ModFlg As Integer = -1
#End Region
#Region "プロパティコピー"
    ''' <summary>
    ''' Goes through the property setters, so ModFlg becomes 1 only if at least one of the four
    ''' texts actually differs. The key fields TeacherId and RenNo are never copied.
    ''' </summary>
    Public Sub CopyProperty(ByVal prmDAT As TC_KOMOKU)
        Me.Gkatsu = prmDAT.Gkatsu
        Me.Jkatsu = prmDAT.Jkatsu
        Me.Ckatsu = prmDAT.Ckatsu
        Me.Gyoji = prmDAT.Gyoji
    End Sub

#End Region
#Region "データ更新"
    ''' <summary>
    ''' データを更新する
    ''' </summary>
    Public Sub updateM_KOMOKU(ByVal prmDB As clsDB)
        Try
            ' An insert takes priority over an update. When neither flag is 1, nothing is
            ' executed, but both flags are still reset to 0.
            If Me.AddFlg = 1 Then
                InsertData(prmDB)
            ElseIf Me.ModFlg = 1 Then
                UpdateData(prmDB)
            End If
            ' Reached only after a successful write. If the statement throws, the flags stay as
            ' they were, so a retry repeats the same INSERT or UPDATE.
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
            sql.AppendLine(" INSERT INTO M_KOMOKU ( ")
            sql.AppendLine("      TeacherId ")
            sql.AppendLine("     ,RenNo")
            sql.AppendLine("     ,Gkatsu")
            sql.AppendLine("     ,Jkatsu")
            sql.AppendLine("     ,Ckatsu")
            sql.AppendLine("     ,Gyoji")
            sql.AppendLine(" ) VALUES ( ")
            ' TeacherId and RenNo form the key that UpdateData later matches on, so both must be
            ' set before the first save.
            sql.AppendLine("      " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.RenNo.ToString))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.Gkatsu))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.Jkatsu))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.Ckatsu))
            sql.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.Gyoji))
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

            sql.AppendLine(" UPDATE M_KOMOKU SET ")
            ' All four texts are written even if only one changed. The row is found by TeacherId
            ' and RenNo, and 0 = 0 lets each condition start with AND.
            sql.AppendLine("      Gkatsu = " & clsUtil.gfncNullCnvStr(Me.Gkatsu))
            sql.AppendLine("     ,Jkatsu = " & clsUtil.gfncNullCnvStr(Me.Jkatsu))
            sql.AppendLine("     ,Ckatsu = " & clsUtil.gfncNullCnvStr(Me.Ckatsu))
            sql.AppendLine("     ,Gyoji = " & clsUtil.gfncNullCnvStr(Me.Gyoji))
            sql.AppendLine(" WHERE ")
            sql.AppendLine("     0 = 0 ")
            sql.AppendLine(" AND ")
            sql.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
            sql.AppendLine(" AND ")
            sql.AppendLine("     RenNo = " & clsUtil.gfncNullCnvInt(Me.RenNo.ToString))

            prmDB.Execute(sql.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#End Region

End Class
