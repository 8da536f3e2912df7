Imports System.Text
Imports ComShare.clsUtil
Imports ComShare.GL.clsGlobal
Imports ComLib.DB

Public Class TC_SIDO_CSV

    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    ''' <summary>
    ''' CsvId is a plain property: changing it does not raise ModFlg, and it is part of the key that
    ''' UpdateData and DeleteData match on.
    ''' </summary>
    Public Property CsvId As Integer = -1

    Private _Retsu As Integer = -1
    ''' <summary>
    ''' Retsu and the properties after it share one pattern: the setter stores the value and sets
    ''' ModFlg to 1 only when the value differs. On a new object, Retsu = 3 differs from the initial
    ''' -1, so ModFlg becomes 1. Assigning 3 again leaves ModFlg untouched.
    ''' </summary>
    Public Property Retsu As Integer
        Get
            Return Me._Retsu
        End Get
        Set(Value As Integer)
            If Not Value = Me._Retsu Then
                Me._Retsu = Value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _SeisikiNm As String = String.Empty
    Public Property SeisikiNm As String
        Get
            Return Me._SeisikiNm
        End Get
        Set(Value As String)
            ' Visual Basic's string = treats Nothing as equal to an empty string. So assigning
            ' Nothing while the field is empty neither stores Nothing nor raises ModFlg.
            If Not (Value = Me._SeisikiNm) Then
                _SeisikiNm = Value
                ModFlg = 1
            End If

        End Set
    End Property
    Private _HenshuNm As String = String.Empty
    Public Property HenshuNm As String
        Get
            Return Me._HenshuNm
        End Get
        Set(Value As String)
            ' The same Nothing-versus-empty rule as in SeisikiNm applies here.
            If Not (Value = Me._HenshuNm) Then
                _HenshuNm = Value
                ModFlg = 1
            End If

        End Set
    End Property
    Private _HoryuFlg As Integer = -1
    Public Property HoryuFlg As Integer
        Get
            Return Me._HoryuFlg
        End Get
        Set(Value As Integer)
            If Not Value = Me._HoryuFlg Then
                Me._HoryuFlg = Value
                Me.ModFlg = 1
            End If
        End Set
    End Property
    Private _CsvKakidasi As Integer = -1
    Public Property CsvKakidasi As Integer
        Get
            Return Me._CsvKakidasi
        End Get
        Set(Value As Integer)
            If Not Value = Me._CsvKakidasi Then
                Me._CsvKakidasi = Value
                Me.ModFlg = 1
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same flag scheme as TC_SENTAKU_TANGEN: an AddFlg of 1 means insert on save, a DelFlg of 1
    ''' means delete, and ModFlg becomes 1 only through the setters above.
    ''' </summary>
    Public Property AddFlg As Integer = 1
    Public Property ModFlg As Integer = -1
    Public Property DelFlg As Integer = 0
    ''' <summary>
    ''' 必要なプロパティをコピーする
    ''' </summary>
    ''' <param name="prmDAT"></param>
    ''' <remarks></remarks>
    Public Sub CopyProperty(prmDAT As TC_SIDO_CSV)
        ' The five values go through their setters, so ModFlg is raised only if at least one
        ' differs from this object's current value. TeacherId, Nen and CsvId are not copied, so
        ' the target keeps its own key. DelFlg is set directly and never raises ModFlg.
        Me.Retsu = prmDAT.Retsu
        Me.SeisikiNm = prmDAT.SeisikiNm
        Me.HenshuNm = prmDAT.HenshuNm
        Me.HoryuFlg = prmDAT.HoryuFlg
        Me.CsvKakidasi = prmDAT.CsvKakidasi
        Me.DelFlg = prmDAT.DelFlg
    End Sub

    ''' <summary>
    ''' データベースを更新
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub updateM_SIDO_CSV(prmDB As clsDB)

        Try

            ' Delete wins over insert or update. With AddFlg at 0 and ModFlg not 1, nothing runs,
            ' yet both flags still reset to 0. Unlike TC_SENTAKU_TANGEN, there is no baseline
            ' value to refresh.
            If Me.DelFlg = 1 Then 'データが消されていれば、削除処理
                DeleteData(prmDB)
            Else
                If Me.AddFlg = 1 Then '追加なら、追加処理
                    InsertData(prmDB)
                ElseIf Me.ModFlg = 1 Then
                    UpdateData(prmDB)
                End If
            End If
            ' Skipped when the SQL throws, so the flags survive a failed save.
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

        ' Nine columns are written, with Nendo taken from the shared G_Nendo. The column list and
        ' the VALUES list must stay in the same order.
        Dim strSQL As New StringBuilder

        Try
            'SQL作成
            strSQL.AppendLine(" INSERT INTO M_SIDO_CSV ( ")
            strSQL.AppendLine("      TeacherId ")
            strSQL.AppendLine("     ,Nendo ")
            strSQL.AppendLine("     ,Nen ")
            strSQL.AppendLine("     ,CsvId")
            strSQL.AppendLine("     ,Retsu")
            strSQL.AppendLine("     ,SeisikiNm")
            strSQL.AppendLine("     ,HenshuNm")
            strSQL.AppendLine("     ,HoryuFlg")
            strSQL.AppendLine("     ,CsvKakidasi")
            strSQL.AppendLine(" ) VALUES ( ")
            strSQL.AppendLine("      " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine("     ," & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.CsvId.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.Retsu.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.SeisikiNm))
            strSQL.AppendLine("     ," & gfncNullCnvStr(Me.HenshuNm))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.HoryuFlg.ToString))
            strSQL.AppendLine("     ," & gfncNullCnvInt(Me.CsvKakidasi.ToString))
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
        ' Sets CsvId to the same value that the WHERE matches on, so this statement never changes
        ' the key. A different CsvId on this object would match a different row rather than rename
        ' this one.
        Dim strSQL As New StringBuilder

        Try
            'SQL作成
            strSQL.AppendLine(" UPDATE M_SIDO_CSV SET ")
            strSQL.AppendLine("      CsvId = " & gfncNullCnvInt(Me.CsvId.ToString))
            strSQL.AppendLine("     ,Retsu = " & gfncNullCnvInt(Me.Retsu.ToString))
            strSQL.AppendLine("     ,SeisikiNm = " & gfncNullCnvStr(Me.SeisikiNm))
            strSQL.AppendLine("     ,HenshuNm = " & gfncNullCnvStr(Me.HenshuNm))
            strSQL.AppendLine("     ,HoryuFlg = " & gfncNullCnvInt(Me.HoryuFlg.ToString))
            strSQL.AppendLine("     ,CsvKakidasi = " & gfncNullCnvInt(Me.CsvKakidasi.ToString))
            strSQL.AppendLine(" WHERE ")
            ' The 0 = 0 term lets each key condition begin with AND. The key is TeacherId,
            ' G_Nendo, Nen and CsvId.
            strSQL.AppendLine("     0 = 0 ")
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     TeacherId = " & gfncNullCnvStr(Me.TeacherId))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     Nen = " & gfncNullCnvInt(Me.Nen.ToString))
            strSQL.AppendLine(" AND ")
            strSQL.AppendLine("     CsvId = " & gfncNullCnvInt(Me.CsvId.ToString))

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
        ' Matches rows on the same four columns as UpdateData, so the two WHERE clauses must be
        ' kept in step.
        Dim strSQL As New StringBuilder

        Try
            strSQL.AppendLine(" DELETE FROM M_SIDO_CSV ")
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
            strSQL.AppendLine("     CsvId = " & gfncNullCnvInt(Me.CsvId.ToString))

            'SQL実行
            prmDB.Execute(strSQL.ToString, False)


        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class
