' Holds one M_DOTOKU_SAIYO row in memory and writes it back with a single SQL statement chosen by
' three integer flags. A new instance is marked for insertion. The setters of DotokuCd, MakerCd
' and GakiSei raise ModFlg when a value really changes, and callers set DelFlg to ask for removal.
' updateM_DOTOKU_SAIYO reads the flags, runs one of the private insert, update or delete builders,
' and then clears AddFlg and ModFlg. The row key is TeacherId, Nen and the shared global G_Nendo.
Option Strict On
Option Explicit On

Imports System.Text
Imports ComShare
Imports ComShare.clsUtil
Imports ComLib.DB

''' <summary>
''' M_DOTOKU_SAIYOテーブル用
''' </summary>
''' <remarks></remarks>
Public Class TC_DOTOKU_SAIYO
    ''' <summary>
    ''' A new instance counts as an unsaved row: AddFlg 1 sends the first updateM_DOTOKU_SAIYO call
    ''' to InsertData. The backing fields are assigned directly so no setter raises ModFlg, and -1
    ''' in ModFlg and DelFlg requests neither update nor delete.
    ''' </summary>
    Public Sub New()
        'メンバ初期化
        TeacherId = String.Empty
        Nen = -1
        _DotokuCd = String.Empty
        _MakerCd = String.Empty
        _GakiSei = -1
        '追加フラグオン
        AddFlg = 1
        '変更なし
        ModFlg = -1
        DelFlg = -1
    End Sub

    ''' <summary>
    ''' TeacherId and Nen have no change tracking; they form the WHERE key of UpdateData and
    ''' DeleteData, so changing them retargets the statement instead of marking the row modified.
    ''' </summary>
    Public Property TeacherId() As String
    Public Property Nen() As Integer
    Public Property DotokuCd() As String
        Get
            Return _DotokuCd
        End Get
        Set(ByVal Value As String)
            ' Only a real change raises ModFlg; assigning the current value leaves it alone. VB
            ' string comparison treats Nothing and an empty string as equal, so replacing
            ' String.Empty with Nothing is not a change.
            If _DotokuCd <> Value Then
                _DotokuCd = Value
                ModFlg = 1
            End If
        End Set
    End Property
    Private _DotokuCd As String
    ''' <summary>出版社 </summary>
    Public Property MakerCd() As String
        Get
            Return _MakerCd
        End Get
        Set(ByVal Value As String)
            If _MakerCd <> Value Then
                _MakerCd = Value
                ModFlg = 1
            End If
        End Set
    End Property
    Private _MakerCd As String
    Public Property GakiSei() As Integer
        Get
            Return _GakiSei
        End Get
        Set(ByVal Value As Integer)
            If _GakiSei <> Value Then
                _GakiSei = Value
                ModFlg = 1
            End If
        End Set
    End Property
    Private _GakiSei As Integer
    ''' <summary>追加フラグ </summary>
    Public Property AddFlg() As Integer
    ''' <summary>変更フラグ </summary>
    Public Property ModFlg() As Integer
    ''' <summary>削除フラグ </summary>
    Public Property DelFlg() As Integer

    ''' <summary>
    ''' プロパティコピー
    ''' </summary> 
    ''' <param name="prmDAT">コピー元データ</param> 
    ''' <remarks></remarks>
    Public Sub CopyProperty(ByVal prmDAT As TC_DOTOKU_SAIYO)
        ' Copying through the setters sets ModFlg to 1 when any of the three values differs here.
        ' TeacherId, Nen and AddFlg are not copied, so the target keeps its own key and insert
        ' state.
        Me.DotokuCd = prmDAT.DotokuCd
        Me.MakerCd = prmDAT.MakerCd
        Me.GakiSei = prmDAT.GakiSei
        Me.DelFlg = prmDAT.DelFlg
    End Sub

    ''' <summary>
    ''' データ更新処理
    ''' </summary>
    ''' <param name="prmDB">DBオブジェクト</param>
    ''' <remarks></remarks>
    Public Sub updateM_DOTOKU_SAIYO(ByVal prmDB As clsDB)
        Try
            ' Delete wins over insert, and insert wins over update. ModFlg is only looked at when
            ' AddFlg is not 1. Example: a fresh instance whose DotokuCd was set has AddFlg 1 and
            ' ModFlg 1, so it is inserted, not updated.
            If Me.DelFlg = 1 Then
                '削除処理
                DeleteData(prmDB)
            ElseIf Me.AddFlg = 1 Then
                '追加
                InsertData(prmDB)
            ElseIf Me.ModFlg = 1 Then
                '修正
                UpdateData(prmDB)
            End If
            '固有情報をクリア
            Me.AddFlg = 0
            ' With both flags at 0, a later call does nothing until a setter changes a value.
            ' DelFlg is kept, so a second call repeats the delete. If a statement throws, this
            ' reset is skipped and the flags stay set.
            Me.ModFlg = 0
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub InsertData(ByVal prmDB As clsDB)
        Try
            Dim strSQL As New StringBuilder
            strSQL.AppendLine(" INSERT INTO M_DOTOKU_SAIYO ( ")
            strSQL.AppendLine("      TeacherId ")
            strSQL.AppendLine("     ,Nendo ")
            strSQL.AppendLine("     ,Nen ")
            strSQL.AppendLine("     ,DotokuCd")
            strSQL.AppendLine("     ,MakerCd ")
            strSQL.AppendLine("     ,GakiSei ")
            strSQL.AppendLine(" ) VALUES ( ")
            strSQL.AppendLine("      " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine("     ," & gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.DotokuCd))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.MakerCd))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.GakiSei.ToString))
            strSQL.AppendLine(" ) ")
            'INSERT文発行
            prmDB.Execute(strSQL.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub UpdateData(ByVal prmDB As clsDB)
        Try
            Dim strSQL As New StringBuilder
            strSQL.AppendLine(" UPDATE M_DOTOKU_SAIYO SET ")
            strSQL.AppendLine("      DotokuCd = " & gfncNullCnvStr(Me.DotokuCd))
            strSQL.AppendLine("     ,MakerCd = " & gfncNullCnvStr(Me.MakerCd))
            strSQL.AppendLine("     ,GakiSei = " & gfncNullCnvInt(Me.GakiSei.ToString))
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            'SQL実行
            prmDB.Execute(strSQL.ToString, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub DeleteData(ByVal prmDB As clsDB)
        ' Removes every row matching TeacherId, Nen and the global year; DotokuCd, MakerCd and
        ' GakiSei play no part in the match.
        Try
            Dim strSQL As New StringBuilder
            strSQL.AppendLine(" DELETE FROM M_DOTOKU_SAIYO ")
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            'SQL実行
            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
