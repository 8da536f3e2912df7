Imports ComLib.Sql
Imports ComLib
Imports ComLib.Entity
Imports ComSys
Imports System.Text

''-begin- DO NOT EDIT AFTER THIS LINE -begin-
Public Class TC_BUNREI

    Public Property TeacherId() As String = String.Empty
    ''' <summary>項目ID</summary>
    Public Property KomokuId() As Integer = -1
    ''' <summary>年</summary>
    Public Property NEN() As Integer = -1
    ''' <summary>得点</summary>
    Public Property Point() As Integer = -1
    ''' <summary>ID</summary>
    Public Property Id() As Integer = -1
    ''' <summary>文例</summary>
    Public Property Bunrei() As String = String.Empty
    ''' <summary>定型</summary>
    Public Property Fix() As Integer = 0
    ''' <summary>削除フラグ</summary>
    Public Property DelFlg() As Integer = -1

    ''' <summary>
    ''' データ登録処理
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub updateM_BUNREI(ByVal prmDB As ComLib.DB.clsDB)

        Try
            If String.IsNullOrEmpty(Bunrei) = True Then
                DelFlg = 1
            End If

            If DelFlg = 1 Then
                Call DeleteData(prmDB)
            Else
                If Id = 0 Then
                    Call InsertData(prmDB)
                Else
                    Call UpdateData(prmDB)
                End If
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region " SQL "
    ''' <summary>
    ''' データ登録処理
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub InsertData(ByVal prmDB As ComLib.DB.clsDB)
        Dim SQL As StringBuilder

        Try
            'sql生成
            SQL = New StringBuilder()

            SQL.AppendLine(" INSERT INTO M_BUNREI ( ")
            SQL.AppendLine("      TeacherId ")                                  '教師ID
            SQL.AppendLine("     ,KomokuId")                                       '項目ID
            SQL.AppendLine("     ,NEN")                                         '年
            SQL.AppendLine("     ,Point")                                '得点  JYUSHINのめやす連動
            SQL.AppendLine("     ,Bunrei")                                '文例
            SQL.AppendLine("     ,Id")                                'ID
            SQL.AppendLine(" ) VALUES ( ")
            SQL.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))               '教師ID
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(KomokuId.ToString))                          '項目ID
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(NEN.ToString))                 '年?
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Point.ToString))             '点数  JYUSHINのめやす連動
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Bunrei))                   '文例
            SQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Id.ToString))                 'ID
            SQL.AppendLine(" ) ")

            'SQL実行
            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データ更新処理
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub UpdateData(ByVal prmDB As ComLib.DB.clsDB)
        Dim SQL As StringBuilder

        Try
            'sql生成
            SQL = New StringBuilder()
            SQL.AppendLine(" UPDATE M_BUNREI SET ")
            SQL.AppendLine("      KomokuId = " & ComShare.clsUtil.gfncNullCnvInt(KomokuId.ToString))                  '項目ID
            SQL.AppendLine("     ,NEN = " & ComShare.clsUtil.gfncNullCnvInt(NEN.ToString))                            '年
            SQL.AppendLine("     ,Point = " & ComShare.clsUtil.gfncNullCnvInt(Point.ToString))                        '点数  JYUSHINのめやす連動
            SQL.AppendLine("     ,Bunrei = " & ComShare.clsUtil.gfncNullCnvStr(Bunrei))                              '文例
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))                             ' 教師ID
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Id    = " & ComShare.clsUtil.gfncNullCnvInt(Id.ToString))               'ID
            'SQL実行
            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' データ削除処理
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub DeleteData(ByVal prmDB As ComLib.DB.clsDB)
        Dim SQL As StringBuilder

        Try
            'sql生成
            SQL = New StringBuilder()
            SQL.AppendLine(" DELETE FROM M_BUNREI ")
            SQL.AppendLine(" WHERE ")
            SQL.AppendLine("     0 = 0 ")
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(TeacherId))                   ' 教師ID
            SQL.AppendLine(" AND ")
            SQL.AppendLine("     Id    = " & ComShare.clsUtil.gfncNullCnvInt(Id.ToString))                  'ID
            'SQL実行
            prmDB.Execute(SQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region
End Class
''-end- DO NOT EDIT AFTER THIS LINE -end-
