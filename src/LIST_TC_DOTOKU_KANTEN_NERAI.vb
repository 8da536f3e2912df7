' Loads a teacher's rows of M_DOTOKU_KANTEN_NERAI for the selected year and the grade in G_Nen
' into LIST at construction, then lets callers edit that in-memory list and write it back. SetData
' and SetDefaltData either update a matching entry or append a new one flagged AddFlg = 1, and
' SetAllDeleteFlag sets DelFlg = 1 on every entry. Because SetData clears DelFlg on a match,
' calling SetAllDeleteFlag before a round of SetData leaves flagged only the entries that were not
' set again. updateM_DOTOKU_KANTEN_NERAI then hands each entry to its own update method and drops
' the deleted ones from LIST.
Imports ComLib.DB
Imports ComLib.didSql
Imports ComShare.clsUtil
Imports ComShare.GL
Imports GrapeCity.Win.Editors
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' 党徳_観点内容のAccess制御クラス
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_DOTOKU_KANTEN_NERAI
    ''' <summary>
    ''' 検索結果
    ''' </summary>
    ''' <remarks></remarks>
    Public Property LIST As List(Of TC_DOTOKU_KANTEN_NERAI)

    Private _DB As clsDB
    ''' <summary>
    ''' Year filter for SelectData; the default 0 means the global G_Nendo is used instead.
    ''' </summary>
    Private _Nendo As Integer

    ''' <summary>
    ''' The query runs at once, so LIST is filled before construction ends; an empty prmTeacherId
    ''' loads rows for every teacher, and any error propagates unchanged.
    ''' </summary>
    Sub New(ByVal prmDB As clsDB,
            ByVal prmTeacherId As String,
            Optional ByVal prmNendo As Integer = 0)

        Try
            _DB = prmDB
            _Nendo = prmNendo
            ''初期表示
            SelectList(prmTeacherId)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' 空データ取得
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String)

        Try
            ''初期化
            LIST = New List(Of TC_DOTOKU_KANTEN_NERAI)
            With Me
                ' Each DataRow becomes a new entry, in the RenNo order set by the query; Nen and
                ' RenNo pass through gfncNullDefInt, the text columns through ToString.
                Using dt As DataTable = SelectData(prmTeacherId)
                    For Each dr As DataRow In dt.Rows
                        Dim Add As New TC_DOTOKU_KANTEN_NERAI
                        Add.TeacherId = dr("TeacherId").ToString
                        Add.Nen = gfncNullDefInt(dr("Nen").ToString)
                        Add.DotokuCd = dr("DotokuCd").ToString
                        Add.KyozaiCd = dr("KyozaiCd").ToString
                        Add.RenNo = gfncNullDefInt(dr("RenNo").ToString)
                        Add.Nerai = dr("Nerai").ToString
                        .LIST.Add(Add)
                    Next
                End Using
            End With

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' データ取得
    ''' </summary>
    ''' <param name="prmTeacherId"></param>
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable

        Try
            Dim dt As DataTable = Nothing
            Dim sb As New System.Text.StringBuilder

            sb.AppendLine(" SELECT ")
            sb.AppendLine("      TeacherId ")
            sb.AppendLine("     ,Nen ")
            sb.AppendLine("     ,DotokuCd ")
            sb.AppendLine("     ,KyozaiCd ")
            sb.AppendLine("     ,RenNo ")
            sb.AppendLine("     ,Nerai ")
            sb.AppendLine(" FROM ")
            sb.AppendLine("     M_DOTOKU_KANTEN_NERAI")
            sb.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets every following condition start with AND, whether or not
            ' the teacher filter is added.
            sb.AppendLine("     0 = 0 ")
            ''作成者コード
            If Not String.IsNullOrEmpty(prmTeacherId) Then
                sb.AppendLine(" AND ")
                sb.AppendLine("     TeacherId = " & gfncNullCnvStr(prmTeacherId))
            End If

            sb.AppendLine(" AND ")
            ''年度
            If _Nendo = Nothing Then
                sb.AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
            Else
                sb.AppendLine("     Nendo = " & gfncNullCnvInt(_Nendo.ToString))
            End If

            sb.AppendLine(" AND")
            ' The grade always comes from the global G_Nen, not from a constructor argument.
            sb.AppendLine("     Nen = " & gfncNullCnvInt(G_Nen.ToString))

            sb.AppendLine(" ORDER BY ")
            sb.AppendLine("      RenNo ")

            ''DBから取得
            dt = _DB.Fill(sb.ToString)

            Return dt

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' データセット
    ''' </summary>
    ''' <param name="prmDAT">セットするデータ</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal prmDAT As TC_DOTOKU_KANTEN_NERAI)

        Dim CheckFlg As Boolean = False
        ' An entry matches on Nen, DotokuCd, KyozaiCd and RenNo; TeacherId is not compared, and
        ' only the first match is changed.
        For Each obj As TC_DOTOKU_KANTEN_NERAI In LIST
            If obj.Nen = prmDAT.Nen AndAlso
                obj.DotokuCd = prmDAT.DotokuCd AndAlso
                obj.KyozaiCd = prmDAT.KyozaiCd AndAlso
                obj.RenNo = prmDAT.RenNo Then
                ''存在する場合、更新
                obj.Nerai = prmDAT.Nerai
                obj.DelFlg = 0

                ''存在した
                CheckFlg = True
                Exit For
            End If
        Next

        ' A new entry gets AddFlg = 1 and is the prmDAT object itself; its DelFlg is left as
        ' prmDAT carries it.
        If Not CheckFlg Then
            prmDAT.AddFlg = 1
            ''無かった場合追加
            LIST.Add(prmDAT)
        End If

    End Sub

    ''' <summary>
    ''' 全て削除フラグ設定
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetAllDeleteFlag()

        For Each obj As TC_DOTOKU_KANTEN_NERAI In LIST
            obj.DelFlg = 1
        Next

    End Sub

    ''' <summary>
    ''' 観点の内容格納
    ''' </summary>
    ''' <param name="prmNerai">内容</param>
    ''' <remarks></remarks>
    Public Sub SetDefaltData(ByVal prmDotokuCd As String, ByVal prmKyozaiCd As String, ByVal prmRenNo As Integer, ByVal prmNerai As String)

        ' An empty or Nothing prmNerai changes nothing, so an entry already flagged by
        ' SetAllDeleteFlag stays flagged.
        If String.IsNullOrEmpty(prmNerai) Then Exit Sub

        Dim dat As New TC_DOTOKU_KANTEN_NERAI
        dat.TeacherId = G_TeacherId
        dat.Nen = G_Nen
        dat.DotokuCd = prmDotokuCd
        dat.KyozaiCd = prmKyozaiCd
        dat.RenNo = prmRenNo
        dat.Nerai = prmNerai
        SetData(dat)

    End Sub

    Public Sub updateM_DOTOKU_KANTEN_NERAI(ByVal prmDB As clsDB)

        ' Walks backwards so RemoveAt(i) only shifts entries already processed; each entry is
        ' updated first and removed afterwards if its DelFlg is 1.
        For i As Integer = LIST.Count - 1 To 0 Step -1
            LIST(i).updateM_DOTOKU_KANTEN_NERAI(prmDB)

            '削除したデータはListから削除する
            If LIST(i).DelFlg = 1 Then
                LIST.RemoveAt(i)
            End If
        Next

    End Sub


    ''' <summary>
    ''' 最大の連番を取得する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMaxRenNo(ByVal prmGaki As Integer) As Integer

        ' The result is one above the largest RenNo and never below 1: RenNos 1 and 3 give 4, and
        ' an empty list gives 1.
        Dim MaxRenNo = 1 '初期値1
        For Each obj As TC_DOTOKU_KANTEN_NERAI In LIST
            If obj.RenNo >= MaxRenNo Then MaxRenNo = obj.RenNo + 1
        Next

        Return MaxRenNo

    End Function

    ''' <summary>
    ''' 教材コードと連番から目標のオブジェクトを採取する
    ''' </summary>
    ''' <param name="prmKyozaiCd"></param>
    ''' <param name="prmRenNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Pickup(ByVal prmKyozaiCd As String, ByVal prmRenNo As Integer) As TC_DOTOKU_KANTEN_NERAI

        ' Matches on KyozaiCd and RenNo only, returning the first hit in LIST order, or Nothing
        ' when none matches.
        For Each obj As TC_DOTOKU_KANTEN_NERAI In LIST
            If obj.KyozaiCd = prmKyozaiCd AndAlso
               obj.RenNo = prmRenNo Then
                ''一致
                Return obj
            End If
        Next

        Return Nothing

    End Function

End Class
