' Loads rows of M_DOTOKU_SAIYO for the selected year into LIST when constructed, optionally
' narrowed to a teacher and a grade, and keeps that list as the working copy that callers edit and
' then write back. Find is the shared predicate for List.FindAll and reads its criteria from
' _FindStructure, so each caller sets those fields immediately before calling FindAll. SetData
' either updates the first entry with the same teacher and grade or appends a new one, and
' updateM_DOTOKU_SAIYO runs each entry's own update with _DB and drops the deleted entries.
' SameAllGaki reports whether every entry carries the same DotokuCd, MakerCd and GakiSei.
Imports ComLib.DB
Imports ComLib.didSql
Imports ComShare.clsUtil
Imports ComShare.GL
Imports GrapeCity.Win.Editors
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' 党徳_教科書リストのAccess制御クラス
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_DOTOKU_SAIYO
    ''' <summary>
    ''' 検索結果
    ''' </summary>
    ''' <remarks></remarks>
    Public Property LIST As List(Of TC_DOTOKU_SAIYO)

    ''' <summary>
    ''' 検索値構造体
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure FindStructure
        Public TeacherId As String
        Public Nen As Integer
    End Structure

    Private _DB As clsDB
    ''' <summary>
    ''' Holds the values Find compares against. FindList, FindData and SetData set them.
    ''' </summary>
    Private _FindStructure As New FindStructure
    ''' <summary>
    ''' Stays 0 by default, which SelectData treats as a request to use G_Nendo.
    ''' </summary>
    Private _Nendo As Integer

    ''' <summary>
    ''' prmNen = -1 loads every grade and an empty prmTeacherId loads every teacher; LIST is filled
    ''' before the constructor returns, and any error propagates unchanged.
    ''' </summary>
    Sub New(ByVal prmDB As clsDB,
            ByVal prmTeacherId As String,
            ByVal prmNen As Integer,
            Optional ByVal prmNendo As Integer = 0)

        Try
            _DB = prmDB
            _Nendo = prmNendo
            ''初期表示
            SelectList(prmTeacherId, prmNen)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' 空データ取得
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)

        Try
            ''初期化
            LIST = New List(Of TC_DOTOKU_SAIYO)
            With Me
                Using dt As DataTable = SelectData(prmTeacherId, prmNen)
                    For Each dr As DataRow In dt.Rows
                        Dim Add As New TC_DOTOKU_SAIYO
                        Add.TeacherId = dr("TeacherId").ToString
                        Add.Nen = gfncNullDefInt(dr("Nen").ToString)
                        Add.DotokuCd = dr("DotokuCd").ToString
                        Add.MakerCd = dr("MakerCd").ToString
                        Add.GakiSei = gfncNullDefInt(dr("GakiSei").ToString)
                        ' Loaded rows start with AddFlg and ModFlg at 0, unlike entries appended
                        ' by SetData, which get AddFlg = 1.
                        Add.AddFlg = 0
                        Add.ModFlg = 0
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
    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable

        Try
            Dim dt As DataTable = Nothing
            Dim sb As New System.Text.StringBuilder

            sb.AppendLine(" SELECT ")
            sb.AppendLine("      TeacherId ")
            sb.AppendLine("     ,Nen ")
            sb.AppendLine("     ,DotokuCd ")
            sb.AppendLine("     ,MakerCd ")
            sb.AppendLine("     ,GakiSei ")
            sb.AppendLine(" FROM ")
            sb.AppendLine("     M_DOTOKU_SAIYO ")
            sb.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets each optional condition begin with AND.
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

            ''学年が-1以外の時
            If prmNen <> -1 Then
                sb.AppendLine(" AND ")
                sb.AppendLine("     Nen = " & gfncNullCnvInt(prmNen.ToString))
            End If

            ' Rows, and so the order of LIST, come back sorted by DotokuCd and then by MakerCd.
            sb.AppendLine(" ORDER BY ")
            sb.AppendLine("      DotokuCd ")
            sb.AppendLine("     ,MakerCd ")


            ''DBから取得
            dt = _DB.Fill(sb.ToString)

            Return dt

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' 目的のデータをためておく
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FindList() As List(Of TC_DOTOKU_SAIYO)

        Try
            '検索値設定
            _FindStructure.TeacherId = String.Empty
            _FindStructure.Nen = -1
            Dim rList As List(Of TC_DOTOKU_SAIYO) = LIST.FindAll(AddressOf Find)
            Return rList

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' 目的のデータを取り出す（追加判定用）
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FindData() As TC_DOTOKU_SAIYO

        Try
            '検索値設定
            _FindStructure.TeacherId = String.Empty
            _FindStructure.Nen = -1
            Dim rList As List(Of TC_DOTOKU_SAIYO) = LIST.FindAll(AddressOf Find)
            ' When no entry is found, a fresh TC_DOTOKU_SAIYO is returned instead of Nothing;
            ' otherwise the first entry is returned.
            If rList.Count = 0 Then
                Return New TC_DOTOKU_SAIYO
            Else
                Return rList(0)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' <summary>
    ''' 検索条件
    ''' </summary>
    ''' <param name="x"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Find(ByVal x As TC_DOTOKU_SAIYO) As Boolean

        Try
            ''作成者
            If (x.TeacherId <> _FindStructure.TeacherId AndAlso
                Not String.IsNullOrEmpty(_FindStructure.TeacherId)) OrElse
                x.Nen <> _FindStructure.Nen AndAlso _FindStructure.Nen <> -1 Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' データセット
    ''' </summary>
    ''' <param name="prmDAT">セットするデータ</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal prmDAT As TC_DOTOKU_SAIYO)

        ' Searches by the teacher and grade of prmDAT. The first matching entry is updated.
        _FindStructure.TeacherId = prmDAT.TeacherId
        _FindStructure.Nen = prmDAT.Nen
        Dim PickupList As List(Of TC_DOTOKU_SAIYO) = LIST.FindAll(AddressOf Find)
        ' When nothing matches, prmDAT itself joins LIST with AddFlg = 1; otherwise prmDAT is
        ' passed to CopyProperty of the first match and is not added.
        If PickupList.Count = 0 Then
            prmDAT.AddFlg = 1
            ''無かった場合追加
            LIST.Add(prmDAT)
        Else
            ''存在する場合、更新
            PickupList(0).CopyProperty(prmDAT)
        End If

    End Sub

    Public Sub updateM_DOTOKU_SAIYO()

        Try
            ' Runs backwards so RemoveAt(i) only shifts entries already handled; each entry is
            ' updated through _DB first and removed from LIST afterwards if its DelFlg is 1.
            For i As Integer = LIST.Count - 1 To 0 Step -1
                LIST(i).updateM_DOTOKU_SAIYO(_DB)

                '削除したデータはListから削除する
                If LIST(i).DelFlg = 1 Then
                    LIST.RemoveAt(i)
                End If
            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' 全ての学期が同じか
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SameAllGaki() As Boolean

        ' An empty list counts as not all the same, while a single entry returns True because the
        ' loop body never runs.
        If LIST.Count = 0 Then Return False

        ' Each later entry is compared with the first on DotokuCd, MakerCd and GakiSei only, so
        ' Nen and TeacherId may differ.
        For i As Integer = 1 To LIST.Count - 1
            If LIST(0).DotokuCd <> LIST(i).DotokuCd OrElse
                LIST(0).MakerCd <> LIST(i).MakerCd OrElse
                LIST(0).GakiSei <> LIST(i).GakiSei Then
                Return False
            End If
        Next

        Return True

    End Function

End Class
