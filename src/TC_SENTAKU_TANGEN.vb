Imports System.Text
Imports ComShare.clsUtil
Imports ComShare.GL.clsGlobal
Imports ComLib.DB

Public Class TC_SENTAKU_TANGEN
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property SubjectCd As Integer = -1
    Public Property TangenCd As String = String.Empty
    ''' <summary>
    ''' Holds the baseline selection. The SelectFlg setter fills it with the first value assigned
    ''' while it is still -1, and updateM_SENTAKU_TANGEN sets it to the saved SelectFlg, so it keeps
    ''' the value last loaded or written.
    ''' </summary>
    Public Property OriginalSelectFlg As Integer = -1
    Private _SelectFlg As Integer = -1
    ''' <summary>
    ''' The setter records the baseline first and raises ModFlg only on a real change. On a new
    ''' object, SelectFlg = 1 sets OriginalSelectFlg to 1, stores 1 and sets ModFlg to 1, because 1
    ''' differs from the initial -1. Assigning 1 again does nothing. Assigning 0 then stores 0 and
    ''' sets ModFlg to 1, while OriginalSelectFlg stays 1.
    ''' </summary>
    Public Property SelectFlg As Integer
        Get
            Return _SelectFlg
        End Get
        Set(value As Integer)
            'OriginalSelectFlgが"-1"の場合、OriginalSelectFlgに設定する
            If OriginalSelectFlg = -1 Then
                OriginalSelectFlg = value
            End If
            '現在の値と異なる場合
            If Not value = _SelectFlg Then
                _SelectFlg = value
                '変更フラグ
                ModFlg = 1
            End If
        End Set
    End Property
    ''' <summary>
    ''' AddFlg starts at 1, so an object saved without clearing it is inserted. ModFlg starts at -1
    ''' and becomes 1 only through the SelectFlg setter. A DelFlg of 1 makes the save delete the row
    ''' instead.
    ''' </summary>
    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1
    Public Property DelFlg As Integer = 0
    ''' <summary>
    ''' 必要なプロパティをコピーする
    ''' </summary>
    ''' <param name="prmDAT"></param>
    ''' <remarks></remarks>
    Public Sub CopyProperty(prmDAT As TC_SENTAKU_TANGEN)
        ' Goes through the SelectFlg setter, so ModFlg is raised only when the copied selection
        ' differs. The key properties and AddFlg of this object are left as they are.
        Me.SelectFlg = prmDAT.SelectFlg
        Me.DelFlg = prmDAT.DelFlg
    End Sub

    ''' <summary>
    ''' Orders by SubjectCd, then by TangenCd as text; TeacherId and Nen are not compared. Because
    ''' TangenCd is a String, "10" sorts before "9": with equal subject codes, the first characters
    ''' '1' and '9' decide, so the result is 小さい.
    ''' </summary>
    Private Function Compare(DAT As TC_SENTAKU_TANGEN) As 比較結果
        '①科目コード
        If SubjectCd < DAT.SubjectCd Then Return 比較結果.小さい
        If SubjectCd > DAT.SubjectCd Then Return 比較結果.大きい
        '②単元コード
        If TangenCd < DAT.TangenCd Then Return 比較結果.小さい
        If TangenCd > DAT.TangenCd Then Return 比較結果.大きい

        Return 比較結果.等しい

    End Function

    Private Enum 比較結果
        大きい
        小さい
        等しい
    End Enum
    ''' <summary>
    ''' Visual Basic requires &gt; and &lt; to be declared as a pair. When Compare returns 等しい, both
    ''' operators return False.
    ''' </summary>
    Public Shared Operator >(DAT1 As TC_SENTAKU_TANGEN, DAT2 As TC_SENTAKU_TANGEN) As Boolean
        Return (DAT1.Compare(DAT2) = 比較結果.大きい)
    End Operator
    Public Shared Operator <(DAT1 As TC_SENTAKU_TANGEN, DAT2 As TC_SENTAKU_TANGEN) As Boolean
        Return (DAT1.Compare(DAT2) = 比較結果.小さい)
    End Operator
    ''' <summary>
    ''' データベースを更新
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub updateM_SENTAKU_TANGEN(prmDB As clsDB)

        Try

            ' Delete takes precedence, so a row flagged as both added and deleted gets a DELETE
            ' and no INSERT. When AddFlg is 0 and ModFlg is not 1, no SQL runs, but the flags
            ' below are still reset.
            If Me.DelFlg = 1 Then 'データが消されていれば、削除処理
                DeleteData(prmDB)
            Else
                If Me.AddFlg = 1 Then '追加なら、追加処理
                    InsertData(prmDB)
                ElseIf Me.ModFlg = 1 Then
                    UpdateData(prmDB)
                End If
            End If
            ' Reached only if the SQL did not throw. An exception skips this reset, so the flags
            ' stay as they were and the same save can be attempted again.
            Me.OriginalSelectFlg = Me.SelectFlg
            Me.AddFlg = 0
            Me.ModFlg = 0
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' テーブルにデータを挿入する
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Private Sub InsertData(ByVal prmDB As clsDB)

        ' Nendo comes from the shared G_Nendo rather than from this object, so the row is written
        ' under whatever G_Nendo holds at save time.
        Dim strSQL As New StringBuilder

        Try
            'SQL作成
            strSQL.AppendLine(" INSERT INTO M_SENTAKUTANGEN ( ")
            strSQL.AppendLine("      TeacherId ")
            strSQL.AppendLine("     ,Nendo ")
            strSQL.AppendLine("     ,Nen ")
            strSQL.AppendLine("     ,SubjectCd")
            strSQL.AppendLine("     ,TangenCd")
            strSQL.AppendLine("     ,SelectFlg")
            ' The column list and the VALUES list must stay in the same order.
            strSQL.AppendLine(" ) VALUES ( ")
            strSQL.AppendLine("      " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine("     ," & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.SubjectCd.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.TangenCd))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.SelectFlg.ToString))
            strSQL.AppendLine(" ) ")

            'SQLを実行
            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' テーブルのデータを更新する
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Private Sub UpdateData(ByVal prmDB As clsDB)
        ' Rewrites only SelectFlg. The row is found by TeacherId, G_Nendo, Nen, SubjectCd and
        ' TangenCd, and the leading 0 = 0 lets every key condition start with AND.
        Dim strSQL As New StringBuilder

        Try
            'SQL作成
            strSQL.AppendLine(" UPDATE M_SENTAKUTANGEN SET ")
            strSQL.AppendLine("      SelectFlg = " & gfncNullCnvInt(Me.SelectFlg.ToString))
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     SubjectCd = " & gfncNullCnvInt(Me.SubjectCd.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TangenCd = " & gfncNullCnvStr(Me.TangenCd))

            'SQL実行
            prmDB.Execute(strSQL.ToString, False)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' テーブルのデータを削除する
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Private Sub DeleteData(ByVal prmDB As clsDB)
        ' Uses the same five-column WHERE as UpdateData, so any change to how rows are identified
        ' must be made in both.
        Dim strSQL As New StringBuilder

        Try
            strSQL.AppendLine(" DELETE FROM M_SENTAKUTANGEN ")
            'WHERE文作成
            strSQL.AppendLine(" WHERE ")
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     SubjectCd = " & gfncNullCnvInt(Me.SubjectCd.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TangenCd = " & gfncNullCnvStr(Me.TangenCd))

            'SQL実行
            prmDB.Execute(strSQL.ToString, False)


        Catch ex As Exception
            Throw
        End Try

    End Sub


End Class
