' Loads unit master rows from the M_TANGEN table for a teacher, year and school year into LIST,
' then serves in-memory lookups, aggregation and write-back over that list. Every search method
' writes its criteria into the shared _FindStructure and then runs LIST.FindAll with Find as the
' predicate, so Find reads instance state and two searches must not overlap on one instance. The
' Pickup methods narrow a FindList result further using lists held by the TCN object. MiniTestMode
' decides whether Find lets mini-test units through, and some methods switch it on and then
' restore it. updateM_TANGEN writes each item back through _DB, drops items flagged as deleted and
' re-sorts the list.
Option Explicit On

Imports System.Text
Imports ComLib.DB
Imports ComShare.clsUtil
Imports ComShare.GL.clsGlobal
Imports ComShare.CS

''' <summary>
''' 単元マスタリストクラス
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_TANGEN

  ''' <summary>
  ''' Used by SelectData to run the query and passed to each item's updateM_TANGEN. The constructor
  ''' that takes only the DB leaves LIST as Nothing, so LIST must be assigned before any search or
  ''' update method is called.
  ''' </summary>
  Private _DB As clsDB = Nothing

  ''' <summary>検索用構造体</summary>
  Private _FindStructure As New FindStructure

  ''' <summary>休眠データ取得フラグ</summary>
  Private _HoryuGetFlg As Boolean = False


  ''' <summary>単元マスタリスト</summary>
  Public Property LIST As List(Of TC_TANGEN) = Nothing

  ''' <summary>ミニテストモード</summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property MiniTestMode As Boolean = False

#Region "検索用構造体"
  ''' <summary>
  ''' 検索用構造体
  ''' </summary>
  ''' <remarks></remarks>
  Private Structure FindStructure
    ''' <summary>
    ''' Criteria read by Find. For the numeric fields -1 means any value, and for TeacherId and
    ''' TangenCd an empty string means any value. Gaki also has a special value of 9, which Find
    ''' treats as accepting every term.
    ''' </summary>
    Public TeacherId As String                  ' 教師ID
    Public Nen As Integer                       ' 年
    Public Gaki As Integer                      ' 学期
    Public SubjectCd As Integer                 ' 教科コード
    Public TangenCd As String                   ' 単元コード
    Public TangenKbn As Integer                 ' 単元区分

    Public HoryuGaki As Integer                 ' 休眠データ学期（パフォーマンス用）
  End Structure

#End Region

#Region "コンストラクタ"
  ''' <summary>
  ''' コンストラクタ：データ処理なし
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New(ByVal prmDB As clsDB)
    _DB = prmDB
  End Sub

  ''' <summary>
  ''' コンストラクタ：データ読込
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
    Try
      ' _DB must be set before SelectList, because SelectData runs its query through it.
      _DB = prmDB
      SelectList(prmTeacherId, prmNen)
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' コンストラクタ：休眠データ取得
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New(ByVal prmDB As clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmHoryuGetFlg As Boolean)
    Try
      _DB = prmDB
      ' This must be set before SelectList, because SelectData reads it to decide whether to leave
      ' out rows with HoryuFlg = 1. Find also reads it later to let units with Gaki 0 match any
      ' term.
      _HoryuGetFlg = prmHoryuGetFlg
      SelectList(prmTeacherId, prmNen)
    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region

#Region "データ取得・設定処理"

  ''' <summary>
  ''' 単元マスタリスト取得
  ''' </summary>
  ''' <param name="prmTeacherId">教師ID</param>
  ''' <param name="prmNen">年</param>
  ''' <remarks></remarks>
  Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
    Try

      ' Each load replaces LIST with a new list, so items from an earlier load are no longer held
      ' by this instance.
      LIST = New List(Of TC_TANGEN)

      ' The DataTable is disposed once its rows have been copied into TC_TANGEN objects. No
      ' reference to it is kept.
      Using dt As DataTable = SelectData(prmTeacherId, prmNen)
        For Each r As DataRow In dt.Rows
          Dim dat As New TC_TANGEN
          dat.TeacherId = r.Item("TeacherId").ToString
          ' Numeric columns are read as strings and converted through gfncNullDefInt. Text columns
          ' are taken directly from ToString.
          dat.Nen = ComShare.clsUtil.gfncNullDefInt(r.Item("Nen").ToString)
          dat.Gaki = ComShare.clsUtil.gfncNullDefInt(r.Item("Gaki").ToString)
          dat.SubjectCd = ComShare.clsUtil.gfncNullDefInt(r.Item("SubjectCd").ToString)
          dat.TangenCd = r.Item("TangenCd").ToString
          dat.TangenNm = r.Item("TangenNm").ToString
          dat.TangenKbn = ComShare.clsUtil.gfncNullDefInt(r.Item("TangenKbn").ToString)
          dat.Sort = ComShare.clsUtil.gfncNullDefInt(r.Item("Sort").ToString)
          dat.JisakuFlg = ComShare.clsUtil.gfncNullDefInt(r.Item("JisakuFlg").ToString)
          dat.Gengo = ComShare.clsUtil.gfncNullDefInt(r.Item("Gengo").ToString)
          dat.Status = ComShare.clsUtil.gfncNullDefInt(r.Item("Status").ToString)
          dat.OmomiRitsu = ComShare.clsUtil.gfncNullDefInt(r.Item("OmomiRitsu").ToString)
          dat.Nerai = r.Item("Nerai").ToString
          dat.HyojiFlg = ComShare.clsUtil.gfncNullDefInt(r.Item("HyojiFlg").ToString)
          dat.HozonFlg = ComShare.clsUtil.gfncNullDefInt(r.Item("HozonFlg").ToString)
          dat.HoryuFlg = ComShare.clsUtil.gfncNullDefInt(r.Item("HoryuFlg").ToString)
          dat.TaidoFlg = ComShare.clsUtil.gfncNullDefInt(r.Item("TaidoFlg").ToString)
          '' 更新フラグ
          dat.AddFlg = 0
          dat.ModFlg = 0
          '' リストへ追加
          LIST.Add(dat)
        Next
      End Using

    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' 単元マスタ情報を取得します。
  ''' </summary>
  ''' <param name="prmTeacherId">教師ID</param>
  ''' <param name="prmNen">年</param>
  ''' <returns>DataTable [ 単元マスタ情報 ]</returns>
  ''' <remarks></remarks>
  Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
    Dim dt As DataTable = Nothing
    Dim sb As StringBuilder
    Try
      sb = New StringBuilder

      With sb
        .AppendLine(" SELECT ")
        .AppendLine("      TeacherId ")
        .AppendLine("     ,Nen ")
        .AppendLine("     ,Gaki ")
        .AppendLine("     ,SubjectCd ")
        .AppendLine("     ,TangenCd ")
        .AppendLine("     ,TangenNm ")
        .AppendLine("     ,TangenKbn ")
        .AppendLine("     ,Sort ")
        .AppendLine("     ,JisakuFlg ")
        .AppendLine("     ,Gengo ")
        .AppendLine("     ,Status ")
        .AppendLine("     ,OmomiRitsu ")
        .AppendLine("     ,Nerai ")
        .AppendLine("     ,HyojiFlg ")
        .AppendLine("     ,HozonFlg ")
        .AppendLine("     ,HoryuFlg ")
        .AppendLine("     ,TaidoFlg ")
        .AppendLine(" FROM ")
        .AppendLine("     M_TANGEN ")
        .AppendLine(" WHERE ")
        ' "0 = 0" is always true, so each optional condition below can begin with AND whether or
        ' not an earlier one was added.
        .AppendLine("     0 = 0 ")
        '' 教師ID指定時、条件追加
        If Not String.IsNullOrEmpty(prmTeacherId) Then
          .AppendLine(" AND ")
          .AppendLine("     TeacherId = " & gfncNullCnvStr(prmTeacherId))
        End If
        '' 年度指定条件追加
        If Not _DB.読込時に年度を無視 Then
          .AppendLine(" AND ")
          .AppendLine("     Nendo = " & gfncNullCnvInt(G_Nendo.ToString))
        End If

        '' 年指定時のみ条件追加
        If Not prmNen = -1 Then
          .AppendLine(" AND ")
          .AppendLine("     Nen = " & gfncNullCnvInt(prmNen.ToString))
        End If

        '' 休眠データ取得フラグ
        If Not _HoryuGetFlg Then
          .AppendLine(" AND ")
          .AppendLine("     HoryuFlg <> 1 ")
        End If


        '' ソート順
        .AppendLine(" ORDER BY ")
        .AppendLine("      SubjectCd ")
        ' Term 0 is ordered as 9 so that it comes after the real terms. For example, Gaki values
        ' 0, 1 and 2 come out in the order 1, 2, 0. GetTGaki applies the same mapping for
        ' in-memory sorting.
        .AppendLine("     ,CASE WHEN Gaki = 0 THEN 9 ELSE Gaki END ")
        .AppendLine("     ,Sort ")
        .AppendLine("     ,TangenCd ")
      End With

      dt = _DB.Fill(sb.ToString())

      Return dt

    Catch ex As Exception
      Throw
    End Try
  End Function

#End Region

#Region "リスト検索処理"
  ''' <summary>
  ''' 単元マスタリスト（対象学期）取得
  ''' </summary>
  ''' <param name="prmGaki">学期</param>
  ''' <returns>単元マスタリスト（List(Of TC_TANGEN)）</returns>
  ''' <remarks></remarks>
  Public Function FindList(ByVal prmGaki As Integer) As List(Of TC_TANGEN)
    ' Searches all subjects and all unit kinds within one term, unsorted.
    Try
      Return FindList(prmGaki, -1, -1, False)
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' 単元マスタリスト（対象学期・対象教科）取得
  ''' </summary>
  ''' <param name="prmGaki">学期</param>
  ''' <param name="prmSubjectCd">教科コード</param>
  ''' <returns>単元マスタリスト（List(Of TC_TANGEN)）</returns>
  ''' <remarks></remarks>
  Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of TC_TANGEN)
    Try
      Return FindList(prmGaki, prmSubjectCd, -1, False)
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' FindList
  ''' </summary>
  ''' <param name="prmGaki"></param>
  ''' <param name="prmSubjectCd"></param>
  ''' <param name="prmTangenKbn"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenKbn As Integer) As List(Of TC_TANGEN)
    Try
      Return FindList(prmGaki, prmSubjectCd, prmTangenKbn, False)
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' 単元マスタリスト（対象学期・対象教科）取得
  ''' </summary>
  ''' <param name="prmGaki">学期</param>
  ''' <param name="prmSubjectCd">教科コード</param>
  ''' <returns>単元マスタリスト（List(Of TC_TANGEN)）</returns>
  ''' <remarks></remarks>
  Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenKbn As Integer, ByVal prmSortFlg As Boolean) As List(Of TC_TANGEN)
    Try

      ' TeacherId and Nen are reset to "any" so that values left by an earlier teacher-specific
      ' search do not carry into this one.
      With _FindStructure
        .TeacherId = String.Empty
        .Nen = -1
        .Gaki = prmGaki
        .SubjectCd = prmSubjectCd
        .TangenCd = String.Empty
        .TangenKbn = prmTangenKbn
      End With

      ' FindAll returns a new list, so removing items from the result does not change LIST.
      Dim lst As List(Of TC_TANGEN) = LIST.FindAll(AddressOf Find)

      ' When requested, the result is ordered by the Sort comparer below, which does not use
      ' SubjectCd. The result is therefore grouped by term and then display order, not by subject
      ' as in the SQL.
      If prmSortFlg Then
        lst.Sort(AddressOf Sort)
      End If

      Return lst
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' 単元マスタリスト（対象教師・対象年・対象学期・対象教科）取得
  ''' </summary>
  ''' <param name="prmTeacherId">教師ID</param>
  ''' <param name="prmNen">年</param>
  ''' <param name="prmGaki">学期</param>
  ''' <param name="prmSubjectCd">教科コード</param>
  ''' <returns>単元マスタリスト（List(Of TC_TANGEN)）</returns>
  ''' <remarks></remarks>
  Public Function FindList(ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of TC_TANGEN)
    Try

      ' Unlike the four-argument overload above, this one does not take a unit kind, so TangenKbn
      ' is set to "any". Mini-test units are still excluded unless MiniTestMode is True.
      With _FindStructure
        .TeacherId = prmTeacherId
        .Nen = prmNen
        .Gaki = prmGaki
        .SubjectCd = prmSubjectCd
        .TangenCd = String.Empty
        .TangenKbn = -1
      End With
      Dim l As List(Of TC_TANGEN) = LIST.FindAll(AddressOf Find)

      Return l
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' 単元マスタデータ取得（対象学期・対象教科・対象単元コード）
  ''' </summary>
  ''' <param name="prmGaki">学期</param>
  ''' <param name="prmSubjectCd">教科コード</param>
  ''' <param name="prmTangenCd">単元コード</param>
  ''' <returns>単元マスタデータ（TC_TANGEN）</returns>
  ''' <remarks></remarks>
  Public Function FindData(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As TC_TANGEN
    Try

      With _FindStructure
        .TeacherId = String.Empty
        .Nen = -1
        .Gaki = prmGaki
        .SubjectCd = prmSubjectCd
        .TangenCd = prmTangenCd
        .TangenKbn = -1
      End With

      Dim l As List(Of TC_TANGEN) = LIST.FindAll(AddressOf Find)

      ' Returns the first match in LIST order. When there is no match it returns a new empty
      ' TC_TANGEN instead of Nothing, so callers check for an empty TangenCd, as
      ' InsertMiniTestTangen does.
      If l.Count > 0 Then
        Return l(0)
      Else
        '' データが存在しない場合、空のデータを返す
        Return New TC_TANGEN
      End If
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' 単元マスタデータ取得（対象教師・対象年・対象学期・対象教科・対象単元コード）
  ''' </summary>
  ''' <param name="prmTeacherId">教師ID</param>
  ''' <param name="prmNen">年</param>
  ''' <param name="prmGaki">学期</param>
  ''' <param name="prmSubjectCd">教科コード</param>
  ''' <param name="prmTangenCd">単元コード</param>
  ''' <returns>単元マスタデータ（TC_TANGEN）</returns>
  ''' <remarks></remarks>
  Public Function FindData(ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As TC_TANGEN
    Try

      With _FindStructure
        .TeacherId = prmTeacherId
        .Nen = prmNen
        .Gaki = prmGaki
        .SubjectCd = prmSubjectCd
        .TangenCd = prmTangenCd
        .TangenKbn = -1
      End With
      Dim l As List(Of TC_TANGEN) = LIST.FindAll(AddressOf Find)

      If l.Count > 0 Then
        Return l(0)
      Else
        '' データが存在しない場合、空のデータを返す
        Return New TC_TANGEN
      End If
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' 検索条件に適合する削除されていないデータを取得します。
  ''' </summary>
  ''' <param name="x">[入力]検索対象データ</param>
  ''' <returns>検索結果 [True:適合,False:非適合]</returns>
  ''' <remarks>Listを検索する為、結果は複数の場合があります。</remarks>
  Private Function Find(ByVal x As TC_TANGEN) As Boolean
    Try

      ' The checks run in this order: teacher, year, subject, term, then code, kind and mini-test.
      ' Any failure falls through to Return False.
      If (x.TeacherId = _FindStructure.TeacherId OrElse String.IsNullOrEmpty(_FindStructure.TeacherId)) Then
        If (x.Nen = _FindStructure.Nen OrElse _FindStructure.Nen = (-1)) Then
          If (x.SubjectCd = _FindStructure.SubjectCd OrElse _FindStructure.SubjectCd = (-1)) Then

            ' The term passes if it matches exactly, if the search term is -1, or if the unit has
            ' Gaki 0 and dormant data is being loaded. A search term of 9 lets every unit pass
            ' this step. For example, with search Gaki 2, a unit with Gaki 2 passes; a unit with
            ' Gaki 0 passes only when _HoryuGetFlg is set; a unit with Gaki 1 is rejected.
            If ((x.Gaki = _FindStructure.Gaki OrElse _FindStructure.Gaki = (-1)) OrElse
                (x.Gaki = 0 AndAlso _HoryuGetFlg)) Then
              '' 検索対象学期＝単元学期の場合

            ElseIf (_FindStructure.Gaki = 9) Then
              '' 検索対象学期＝９の場合
            Else
              '' 上記条件にあてはまらないとき
              Return False
            End If

            ' A unit whose kind is mini-test is rejected whenever MiniTestMode is False, even if
            ' the TangenKbn criterion asks for that kind.
            If (x.TangenCd = _FindStructure.TangenCd OrElse String.IsNullOrEmpty(_FindStructure.TangenCd)) AndAlso
              (x.TangenKbn = _FindStructure.TangenKbn OrElse _FindStructure.TangenKbn = (-1)) AndAlso
              (
              (MiniTestMode) OrElse
              (x.TangenKbn <> CType(clsCst.単元区分.ミニテスト, Integer))
              ) Then
              '' 単元コード・単元区分（検索時に追加）・削除されていないデータのみ
              Return True
            End If
          End If
        End If
      End If

      Return False
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>単元マスタリストソート</summary>
  ''' <param name="a">[入力]データA</param>
  ''' <param name="b">[入力]データB</param>
  ''' <returns>結果</returns>
  ''' <remarks></remarks>
  Private Function Sort(ByVal a As TC_TANGEN, ByVal b As TC_TANGEN) As Integer
    ' Both terms go through GetTGaki so that Gaki 0 ranks after every real term. For example,
    ' a.Gaki 0 becomes 9 and b.Gaki 3 stays 3, so b comes first. A value of -1 counts as missing
    ' and is placed last.
    Dim GakiA As Integer = GetTGaki(a.Gaki)   ' Aの学期
    Dim GakiB As Integer = GetTGaki(b.Gaki)   ' Bの学期

    If (GakiA <> -1 AndAlso GakiB <> -1) Then
      '' 学期がどちらも存在する場合、昇順
      If (GakiA < GakiB) Then
        Return -1   ' GakiA < GakiB の場合、GakiA上位
      ElseIf (GakiA > GakiB) Then
        Return +1   ' GakiA > GakiB の場合、GakiB上位
      End If
    Else
      '' 学期が片方でも欠落している場合、存在するほうが上位
      If GakiA <> -1 Then
        Return -1           ' GakiAが存在する場合、GakiA上位
      ElseIf GakiB <> -1 Then
        Return +1           ' GakiBが存在する場合、GakiB上位
      End If
    End If

    '' 表示順が両方存在する場合、昇順
    If (a.Sort <> -1 AndAlso b.Sort <> -1) Then
      If (a.Sort < b.Sort) Then
        Return -1   ' a.Sort < b.Sort の場合、a上位
      ElseIf (a.Sort > b.Sort) Then
        Return +1   ' a.Sort > b.Sort の場合、b上位
      Else
        Return 0
      End If
    Else
      '' 表示順が片方でも欠落している場合、存在するほうが上位
      If a.Sort <> -1 Then
        Return -1           ' a.Sortが存在する場合、a.Sort上位
      ElseIf b.Sort <> -1 Then
        Return +1           ' b.Sortが存在する場合、b.Sort上位
      Else
        Return 0
      End If
    End If
  End Function

  ''' <summary>
  ''' Maps term 0 to 9, the same mapping the SQL ORDER BY uses. Every other value, including -1, is
  ''' returned unchanged.
  ''' </summary>
  Private Function GetTGaki(ByVal prmGaki As Integer) As Integer
    Dim ret As Integer = prmGaki

    If prmGaki = 0 Then
      ret = 9
    End If

    Return ret
  End Function

#End Region

#Region "データ設定"
  ''' <summary>
  ''' データの設定
  ''' </summary>
  ''' <param name="prmDAT"></param>
  ''' <remarks></remarks>
  Public Sub SetData(ByVal prmDAT As TC_TANGEN)
    ' An existing unit is matched only by SubjectCd and TangenCd, across any teacher, year, term
    ' and kind. Mini-test units can only be matched while MiniTestMode is True.
    With _FindStructure
      .TeacherId = String.Empty
      .Nen = -1
      .Gaki = -1
      .SubjectCd = prmDAT.SubjectCd
      .TangenCd = prmDAT.TangenCd
      .TangenKbn = -1
    End With

    Dim l As List(Of TC_TANGEN) = LIST.FindAll(AddressOf Find)
    If l.Count = 0 Then
      ' A new unit is appended at the end with AddFlg = 1, and the list is not re-sorted here.
      prmDAT.AddFlg = 1
      LIST.Add(prmDAT)
    Else
      ' On a match, the values of prmDAT are copied into the first matching item, and prmDAT
      ' itself is not added to LIST.
      l(0).CopyProperty(prmDAT)
    End If
  End Sub
#End Region

#Region "評価情報"
  ''' <summary>
  ''' 評価情報を設定します。
  ''' </summary>
  ''' <param name="prmTCN">TCNクラス</param>
  ''' <remarks></remarks>
  Public Sub SetHyokaInfo(ByVal prmTCN As TCN)
    Try

      ' Every unit in LIST is processed, including units that searches would hide, such as
      ' mini-tests when MiniTestMode is False.
      For Each ta As TC_TANGEN In LIST
        '' 観点評価情報を取得設定
        Dim blnFlg As Boolean = False

        Dim ritu_A As Decimal = 0   ' 100点換算（A）
        Dim ritu_B As Decimal = 0   ' 100点換算（B）

        Dim total As Decimal = 0
        Dim total_A As Decimal = 0
        Dim total_B As Decimal = 0

        '''2010.09.20 知技の条件を付与
        Dim intHaitenSum As Integer = 0
        Dim intHyokaASum As Integer = 0
        Dim intHyokaBSum As Integer = 0

        ' The viewpoints are looked up by the unit's own term, subject and unit code.
        For Each kan In prmTCN.L_TC_KANTEN.FindList(ta.Gaki, ta.SubjectCd, ta.TangenCd)
          '' 知技（漢字・言葉）の場合、集計対象外
          If ta.SubjectCd = CInt(ComShare.CS.clsCst.教科コード.国語.ToID) Then
            If ta.Gengo = 0 Then
              '' 言語比重未設定
              If kan.KantenCd = ComShare.CS.clsCst.C_知技漢字 OrElse
                kan.KantenCd = ComShare.CS.clsCst.C_知技言葉 Then
                '' 漢字or言葉
                '' 集計対象外の為、制御スキップ
                Continue For
              End If

            Else
              '' 言語比重使用時
              If kan.KantenCd = ComShare.CS.clsCst.C_知技知技 Then
                '' 知技
                '' 集計対象外の為、制御スキップ
                Continue For
              End If

            End If

          End If

          '' 観点配点情報取得
          total += CInt(ToRoundDown(kan.HaitenEx, 0))
          total_A += kan.HyokaAEx
          total_B += kan.HyokaBEx


          ' The Base totals add up the plain Haiten, HyokaA and HyokaB values of the same
          ' viewpoints that were not skipped.
          intHaitenSum += kan.Haiten
          intHyokaASum += kan.HyokaA
          intHyokaBSum += kan.HyokaB

          blnFlg = True
        Next

        ' blnFlg stays False when no viewpoint was found or every viewpoint was skipped.
        If blnFlg Then

          ' A total of 0 leaves both ratios at 0, which avoids dividing by zero. For example,
          ' total 40 and total_A 30 give 30 / 40 × 100 = 75.
          If total <> 0 Then
            ritu_A = total_A / total * 100
            ritu_B = total_B / total * 100
          End If
          ta.HyokaARitu = ToRoundDown(ritu_A, 0)
          ta.HyokaBRitu = ToRoundDown(ritu_B, 0)

          ta.HaitenGoukei = ToRoundDown(total, 0)
          ta.HyokaAGoukei = ToRoundDown(total_A, 0)
          ta.HyokaBGoukei = ToRoundDown(total_B, 0)

          '''2010.09.20 知技の条件を付与 

          ta.BaseHaitenGoukei = intHaitenSum '' 配点の単純な合算値
          ta.BaseHyokaAGoukei = intHyokaASum
          ta.BaseHyokaBGoukei = intHyokaBSum
        Else
          '' データがない場合
          ta.HyokaARitu = -1
          ta.HyokaBRitu = -1
          ta.HaitenGoukei = -1
          ta.HyokaAGoukei = -1
          ta.HyokaBGoukei = -1
        End If
      Next
    Catch ex As Exception
      Throw
    End Try
  End Sub

#End Region

#Region "更新系"
  ''' <summary>単元マスタリストの更新</summary>
  ''' <remarks></remarks>
  Public Sub updateM_TANGEN()
    Try
      ' The loop runs backwards so that RemoveAt does not shift items that have not yet been
      ' visited.
      For i As Integer = LIST.Count - 1 To 0 Step -1
        ' Each item writes itself through the shared _DB. Items still carrying DelFlg = 1
        ' afterwards are then dropped from memory.
        LIST(i).updateM_TANGEN(_DB)   ' --> LIST(i).DelFlg=1 の場合、削除
        If LIST(i).DelFlg = 1 Then
          ' 削除フラグが成立している場合、リストから削除する
          LIST.RemoveAt(i)
        End If
      Next i
      ' This calls the parameterless Sort below, not the comparer, and it reorders LIST in place.
      Call Sort()   ' ソート
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>単元マスタリストの更新後ソート</summary>
  ''' <remarks></remarks>
  Private Sub Sort()
    ' ソート
    For i As Integer = 0 To LIST.Count - 1
      ' A pairwise exchange sort using TC_TANGEN's > operator. Its cost grows with the square of
      ' the list length.
      For j As Integer = i + 1 To LIST.Count - 1
        Dim dat1 As TC_TANGEN = LIST(i)
        Dim dat2 As TC_TANGEN = LIST(j)
        If dat1 > dat2 Then
          LIST(i) = dat2
          LIST(j) = dat1
        End If
      Next
    Next
  End Sub

#End Region

#Region "ピックアップ・選択単元マスタリスト"
  ''' <summary>
  ''' 自作判別つき単元マスタリスト（対象学期）の取得（知技化対応）
  ''' </summary>
  ''' <param name="prmTCN">データモジュールクラス</param>
  ''' <param name="prmGaki">学期</param>
  ''' <param name="prmSubject">教科</param>
  ''' <returns>自作判別つき単元マスタリスト（List(Of TC_TANGEN))</returns>
  ''' <remarks></remarks>
  Public Function PickupTangen(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubject As Integer) As List(Of TC_TANGEN)
    ' Units are kept only if their term's adoption record allows their kind. Normal units need
    ' PHanFlg = 1 and selection units need VHanFlg = 1. Units with HoryuFlg = 1 are then dropped.
    Dim lst As List(Of TC_TANGEN) = FindList(prmGaki, prmSubject)
    Dim i As Integer = lst.Count - 1

    Do While i >= 0
      Dim sai As TC_SAIYO
      ' The adoption record is looked up by the unit's own Gaki, because prmGaki may be -1 or 9,
      ' which match every term.
      sai = prmTCN.L_TC_SAIYO.FindData(lst(i).Gaki, prmSubject)
      Select Case lst(i).TangenKbn
        Case CInt(clsCst.単元区分.通常.ToID)
          If sai.PHanFlg <> 1 Then
            lst.RemoveAt(i)
            ' Continue Do skips the decrement at the end of the loop, so the index must be
            ' decremented here after removing an item.
            i -= 1
            Continue Do
          End If
        Case CInt(clsCst.単元区分.選択.ToID)
          If sai.VHanFlg <> 1 Then
            lst.RemoveAt(i)
            i -= 1
            Continue Do
          End If
      End Select

      If lst(i).HoryuFlg = 1 Then
        '' 休眠フラグが立っていた場合
        '' 削除
        lst.RemoveAt(i)
      Else

      End If

      i -= 1
    Loop

    Return lst
  End Function

  ''' <summary>
  ''' 自作判別つき単元マスタリスト（対象学期）の取得（知技化対応）
  ''' </summary>
  ''' <param name="prmTCN">データモジュールクラス</param>
  ''' <param name="prmGaki">学期</param>
  ''' <param name="prmSubject">教科</param>
  ''' <returns>自作判別つき単元マスタリスト（List(Of TC_TANGEN))</returns>
  ''' <remarks></remarks>
  Public Function PickupTangenEx(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubject As Integer) As List(Of TC_TANGEN)
    ' Applies the same filtering as PickupTangen, and additionally always drops units whose
    ' TangenKbn is 7.
    Dim lst As List(Of TC_TANGEN) = FindList(prmGaki, prmSubject)
    Dim i As Integer = lst.Count - 1
    Do While i >= 0
      Dim sai As TC_SAIYO
      sai = prmTCN.L_TC_SAIYO.FindData(lst(i).Gaki, prmSubject)
      Select Case lst(i).TangenKbn
        Case CInt(clsCst.単元区分.通常.ToID)
          If sai.PHanFlg <> 1 Then
            lst.RemoveAt(i)
            i -= 1
            Continue Do
          End If
        Case CInt(clsCst.単元区分.選択.ToID)
          If sai.VHanFlg <> 1 Then
            lst.RemoveAt(i)
            i -= 1
            Continue Do
          End If
        Case 7
          lst.RemoveAt(i)
          i -= 1
          Continue Do
      End Select

      If lst(i).HoryuFlg = 1 Then
        '' 休眠フラグが立っていた場合
        '' 削除
        lst.RemoveAt(i)
      Else

      End If

      i -= 1
    Loop

    Return lst
  End Function

  ''' <summary>
  ''' 自作判別つき単元マスタリスト（対象学期）の取得（知技化対応）
  ''' </summary>
  ''' <param name="prmTCN">データモジュールクラス</param>
  ''' <param name="prmSubject">教科</param>
  ''' <returns>自作判別つき単元マスタリスト（List(Of TC_TANGEN))</returns>
  ''' <remarks></remarks>
  Public Function PickupTangen(ByVal prmTCN As TCN, ByVal prmSubject As Integer) As List(Of TC_TANGEN)
    ' Starts from every term (-1) for the subject, then keeps only units marked SelectFlg = 1 in
    ' the selected-unit list.
    Dim lst As List(Of TC_TANGEN) = PickupTangen(prmTCN, -1, prmSubject)

    Dim i As Integer = lst.Count - 1
    Do While i >= 0
      Dim st_tan As TC_SENTAKU_TANGEN = prmTCN.L_TC_SENTAKU_TANGEN.FindData(prmSubject, lst(i).TangenCd)
      If st_tan.SelectFlg <> 1 Then
        '' 選択チェックがない場合
        lst.RemoveAt(i)
      End If
      i -= 1
    Loop

    Return lst
  End Function

  ''' <summary>
  ''' ミニテスト単元リスト取得
  ''' </summary>
  ''' <param name="prmGaki"></param>
  ''' <param name="prmMiniKbn"></param>
  ''' <param name="prmSubject"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function PickupMiniTest(ByVal prmGaki As Integer, ByVal prmMiniKbn As clsCst.ミニテスト区分, ByVal prmSubject As Integer) As List(Of TC_TANGEN)
    ' Find hides mini-test units unless MiniTestMode is True. The flag is switched on only for
    ' this search and then set back to its previous value.
    Dim MiniTestBackup As Boolean = MiniTestMode
    MiniTestMode = True
    Dim lst As List(Of TC_TANGEN) = FindList(prmGaki, prmSubject)
    Dim i As Integer = lst.Count - 1
    Do While i >= 0
      ' Only units of the mini-test kind are kept, whatever their code.
      If lst(i).TangenKbn <> CInt(clsCst.単元区分.ミニテスト.ToID) Then
        lst.RemoveAt(i)
      Else

      End If
      i -= 1
    Loop
    MiniTestMode = MiniTestBackup
    Return lst

  End Function

  ''' <summary>
  ''' ミニテスト単元リスト挿入
  ''' </summary>
  ''' <param name="prmGaki"></param>
  ''' <param name="prmMiniKbn"></param>
  ''' <param name="prmSubjectCd"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function InsertMiniTestTangen(ByVal prmGaki As Integer, ByVal prmMiniKbn As clsCst.ミニテスト区分, ByVal prmSubjectCd As Integer) As TC_TANGEN
    Dim MiniTangenCd As String = String.Empty

    If prmMiniKbn = clsCst.ミニテスト区分.プリント Then
      ' Builds the code by joining strings. For example, G_Nen 3, subject 2 and term 1 give "31" &
      ' "3" & "2" & "1" & "999999", which is "31321999999". For any other prmMiniKbn the code
      ' stays empty.
      MiniTangenCd = "31" & G_Nen.ToString & prmSubjectCd.ToString & prmGaki.ToString & "999999"
    End If

    ' Find skips mini-test units unless MiniTestMode is True, as in PickupMiniTest.
    Dim MiniTestBackup As Boolean = MiniTestMode
    MiniTestMode = True
    ' With an empty code, the TangenCd criterion matches any code, so the first unit for that term
    ' and subject is returned.
    Dim dat As TC_TANGEN = FindData(prmGaki, prmSubjectCd, MiniTangenCd)

    ' If a unit already exists, it is returned unchanged and MiniTestMode is restored first.
    If Not String.IsNullOrEmpty(dat.TangenCd) Then
      '' データ存在時、無視
      MiniTestMode = MiniTestBackup
      Return dat
    Else

    End If

    ' The empty TC_TANGEN returned by FindData is filled in as the new print unit. Sort 98 sets
    ' its display order within its term.
    dat.TangenCd = MiniTangenCd
    dat.TangenNm = "プリント"
    dat.TangenKbn = CInt(clsCst.単元区分.ミニテスト.ToID)
    dat.Gaki = prmGaki
    dat.SubjectCd = prmSubjectCd
    dat.TeacherId = G_TeacherId
    dat.Nen = G_Nen
    dat.JisakuFlg = 1
    dat.Status = 0
    dat.HyojiFlg = 1
    dat.HoryuFlg = 0
    dat.Sort = 98
    dat.DelFlg = 0

    ' SetData runs while MiniTestMode is still True, so its own lookup can see mini-test units.
    ' With no match, it sets AddFlg = 1 and appends dat.
    SetData(dat)
    MiniTestMode = MiniTestBackup
    ' The parameterless Sort moves the appended unit into place in LIST.
    Sort()

    Return dat

  End Function

  ''' <summary>
  ''' 自作判別・表示制御つき単元マスタリスト（対象学期）の取得
  ''' </summary>
  ''' <param name="prmTCN">データモジュールクラス</param>
  ''' <param name="prmGaki">学期</param>
  ''' <param name="prmSubject">教科</param>
  ''' <param name="prmKantenCd">観点コード</param>
  ''' <returns>自作判別・表示制御つき単元マスタリスト（List(Of TC_TANGEN))</returns>
  ''' <remarks></remarks>
  Public Function PickupTangen(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubject As Integer, ByVal prmKantenCd As Integer) As List(Of TC_TANGEN)
    Dim lst As List(Of TC_TANGEN) = PickupTangen(prmTCN, prmGaki, prmSubject)

    ' For viewpoints that are not single-column, a unit is kept only if at least one TC_KANTEN
    ' exists for prmGaki, the subject, its code and the viewpoint. Note that prmGaki is used here,
    ' not the unit's own Gaki.
    If ComShare.clsUtil.GetPKanten(prmKantenCd) <> clsCst.p観点.片欄 Then
      Dim i As Integer = lst.Count - 1
      Do While i >= 0
        Dim kan_list As List(Of TC_KANTEN) = prmTCN.L_TC_KANTEN.FindList(prmGaki, prmSubject, lst(i).TangenCd, prmKantenCd)
        If kan_list.Count = 0 Then
          '' 該当するデータが存在しない場合
          '' 削除
          lst.RemoveAt(i)
        End If
        i -= 1
      Loop
    End If

    Return lst
  End Function

  ''' <summary>
  ''' 自作判別・表示制御つき単元マスタリスト（対象学期）の取得
  ''' </summary>
  ''' <param name="prmTCN">データモジュールクラス</param>
  ''' <param name="prmGaki">学期</param>
  ''' <param name="prmSubject">教科</param>
  ''' <param name="prmKantenCd">観点コード</param>
  ''' <returns>自作判別・表示制御つき単元マスタリスト（List(Of TC_TANGEN))</returns>
  ''' <remarks></remarks>
  Public Function PickupTangenEx(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmSubject As Integer, ByVal prmKantenCd As Integer) As List(Of TC_TANGEN)
    Dim lst As List(Of TC_TANGEN) = PickupTangenEx(prmTCN, prmGaki, prmSubject)

    ' Applies the same viewpoint filter as PickupTangen, but on top of PickupTangenEx, so units
    ' whose TangenKbn is 7 are already gone.
    If ComShare.clsUtil.GetPKanten(prmKantenCd) <> clsCst.p観点.片欄 Then
      Dim i As Integer = lst.Count - 1
      Do While i >= 0
        Dim kan_list As List(Of TC_KANTEN) = prmTCN.L_TC_KANTEN.FindList(prmGaki, prmSubject, lst(i).TangenCd, prmKantenCd)
        If kan_list.Count = 0 Then
          '' 該当するデータが存在しない場合
          '' 削除
          lst.RemoveAt(i)
        End If
        i -= 1
      Loop
    End If

    Return lst
  End Function

#End Region

#Region "削除フラグ処理"

  ''' <summary>
  ''' 削除フラグをセットします。
  ''' </summary>
  ''' <param name="blnGaki">学期の採用状況を表す配列</param>
  ''' <param name="prmSubjectCd">教科コード</param>
  ''' <remarks></remarks>
  Public Sub SetDeleteFlag(ByVal blnGaki() As Boolean, ByVal prmSubjectCd As Integer)
    ' Covers every term of the subject. Mini-test units are included only while MiniTestMode is
    ' True.
    For Each ta As TC_TANGEN In FindList(-1, prmSubjectCd)

      Dim aa As Integer
      ' Term n is read from blnGaki(n - 1), so term 1 uses blnGaki(0). A unit whose Gaki is larger
      ' than the array length raises IndexOutOfRangeException. Units with Gaki 0 skip the array
      ' entirely.
      If ta.Gaki <> 0 AndAlso (blnGaki(ta.Gaki - 1) = False) Then
        ' 休眠データであるの場合
        aa = 0
      Else
        ' 休眠データでない場合
        aa = 1
      End If

      ' aa is an Integer tested as a Boolean, where 1 is True. Units of adopted terms and units
      ' with Gaki 0 are flagged for deletion, while units of unadopted terms are left as they are.
      If aa Then
        ta.DelFlg = 1
      End If
    Next
  End Sub

#End Region

#Region "初期状態に戻す"

  ''' <summary>一時保存状態に戻す</summary>
  ''' <remarks></remarks>
  Public Sub Reset()
    ' Restores Status from OriginalStatus and clears ModFlg and DelFlg. Items that SetData
    ' appended with AddFlg = 1 stay in LIST.
    For i As Integer = LIST.Count - 1 To 0 Step -1
      LIST(i).Status = LIST(i).OriginalStatus
      LIST(i).ModFlg = 0
      LIST(i).DelFlg = 0
    Next i
  End Sub

#End Region

End Class
