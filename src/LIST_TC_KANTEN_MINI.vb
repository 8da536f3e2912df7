Option Explicit On

Imports System.Text

''' <summary>
''' Listクラス
''' </summary>
''' <remarks>Mini-test viewpoints (M_KANTEN_MINI) of one teacher for the current school year.</remarks>
Public Class LIST_TC_KANTEN_MINI

#Region "変数定義"

    ''' <summary>
    ''' FindListメソッドで使用する構造体
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure FindStructure
        Dim MiniKbn As Integer
        Dim TangenCd As String
    End Structure

#End Region

#Region "プロパティ"

    ''' <summary>
    ''' List
    ''' </summary>
    ''' <remarks></remarks>
    Public Property LIST As Generic.List(Of TC_KANTEN_MINI)

#End Region

#Region "メンバー変数"
    ''' <summary>
    ''' DBオブジェクト
    ''' </summary>
    ''' <remarks></remarks>
    Private _DB As ComLib.DB.clsDB = Nothing

    ''' <summary>
    ''' TCファイルオブジェクト
    ''' </summary>
    ''' <remarks></remarks>
    Private _TC As TC = Nothing

    ''' <summary>
    ''' Search criteria shared with Find. Each search method sets all of its fields just before
    ''' FindAll, because Find takes no other arguments.
    ''' </summary>
    Private _FindStructure As FindStructure
#End Region

#Region "コンストラクタ/デストラクタ"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="prmDB"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTC As TC, ByVal prmTeacherId As String)
        Try
            _DB = prmDB
            ' Used by PickupKanten to reach the mini-test unit list.
            _TC = prmTC

            SelectList(prmTeacherId)
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "B_メソッド"

    ''' <summary>
    ''' データテーブルよりListに格納
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectList(ByVal prmTeacherId As String)
        Dim mDT As DataTable = Nothing
        Dim mDTR As DataRow = Nothing
        Dim mKANTEN_MINI As TC_KANTEN_MINI = Nothing

        Try
            Me.LIST = New Generic.List(Of TC_KANTEN_MINI)

            'データ取得
            mDT = SelectData(prmTeacherId)

            For Each mDTR In mDT.Rows
                mKANTEN_MINI = New TC_KANTEN_MINI

                mKANTEN_MINI.TeacherId = mDTR("TeacherId").ToString()
                mKANTEN_MINI.MiniKbn = ComShare.clsUtil.gfncNullDefInt(mDTR("MiniKbn").ToString())
                mKANTEN_MINI.TangenCd = mDTR("TangenCd").ToString()
                mKANTEN_MINI.Nyujun = ComShare.clsUtil.gfncNullDefInt(mDTR("Nyujun").ToString())
                ' The table keeps the P code in KantenCd and the C code in RyoikiCd.
                mKANTEN_MINI.PKantenCd = ComShare.clsUtil.gfncNullDefInt(mDTR("KantenCd").ToString())
                mKANTEN_MINI.CKantenCd = ComShare.clsUtil.gfncNullDefInt(mDTR("RyoikiCd").ToString())
                mKANTEN_MINI.Haiten = ComShare.clsUtil.gfncNullDefInt(mDTR("Haiten").ToString())

                ' Zero flags mark rows that already exist in the table.
                mKANTEN_MINI.AddFlg = 0
                mKANTEN_MINI.ModFlg = 0

                Me.LIST.Add(mKANTEN_MINI)
            Next

        Catch ex As Exception
            Throw
        Finally
            If Not mDT Is Nothing Then
                mDT.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' データ取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SelectData(ByVal prmTeacherId As String) As DataTable
        Try
            Dim dt As DataTable = Nothing
            Dim sbSQL As New StringBuilder

            '文字列作成
            sbSQL.AppendLine(" SELECT ")
            sbSQL.AppendLine("      TeacherId")
            sbSQL.AppendLine("     ,MiniKbn")
            sbSQL.AppendLine("     ,TangenCd")
            sbSQL.AppendLine("     ,Nyujun")
            sbSQL.AppendLine("     ,KantenCd")
            sbSQL.AppendLine("     ,RyoikiCd")
            sbSQL.AppendLine("     ,Haiten")
            sbSQL.AppendLine(" FROM ")
            sbSQL.AppendLine("     M_KANTEN_MINI ")
            sbSQL.AppendLine(" WHERE ")
            sbSQL.AppendLine("     0 = 0 ")
            sbSQL.AppendLine(" AND ")
            sbSQL.AppendLine("     TeacherId = @p0 ")
            sbSQL.AppendLine(" AND ")
            sbSQL.AppendLine("     Nendo = @p1 ")
            sbSQL.AppendLine(" ORDER BY ")
            sbSQL.AppendLine("      MiniKbn ")
            sbSQL.AppendLine("     ,TangenCd ")
            sbSQL.AppendLine("     ,Nyujun ")

            '取得実施
            dt = _DB.Fill(sbSQL.ToString, prmTeacherId, ComShare.GL.clsGlobal.G_Nendo)

            Return dt
        Catch ex As Exception
            '呼出し元で例外処理を実施
            Throw
        End Try
    End Function
#End Region

#Region "検索メソッド"

    ''' <summary>
    ''' 検索(List)
    ''' </summary>
    ''' <remarks>-1 and an empty unit code match any value.</remarks>
    Public Function FindList(ByVal prmMiniKbn As Integer, ByVal prmTangenCd As String) As Generic.List(Of TC_KANTEN_MINI)
        Try
            _FindStructure.MiniKbn = prmMiniKbn
            _FindStructure.TangenCd = prmTangenCd
            Return Me.LIST.FindAll(AddressOf Me.Find)
        Catch ex As Exception
            '呼出し元へスロー
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 検索メソッドサブ(プロパティがここで指定した値と等しいかを返す)
    ''' </summary>
    Private Function Find(ByVal x As TC_KANTEN_MINI) As Boolean
        Try
            If (x.MiniKbn = _FindStructure.MiniKbn OrElse _FindStructure.MiniKbn = -1) AndAlso _
                (x.TangenCd = _FindStructure.TangenCd OrElse String.IsNullOrEmpty(_FindStructure.TangenCd)) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            '呼び出し元へスロー
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The viewpoint rows of one unit or, with an empty unit code, of every unit of the current
    ''' grade (G_Nen) chosen by term, mini-test kind and subject. The rows carry no term or subject
    ''' of their own, so those two act only through the unit list.
    ''' </summary>
    Private Function FindKantenList(ByVal prmTC As TC, ByVal prmGaki As Integer, ByVal prmMiniKbn As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String) As Generic.List(Of TC_KANTEN_MINI)
        If Not String.IsNullOrEmpty(prmTangenCd) Then
            Return Me.FindList(prmMiniKbn, prmTangenCd)
        End If
        Dim mRtnList As New Generic.List(Of TC_KANTEN_MINI)
        For Each mTANG As TC_TANGEN_MINI In prmTC.L_TC_TANGEN_MINI.FindList(ComShare.GL.clsGlobal.G_Nen, prmGaki, prmMiniKbn, prmSubjectCd)
            mRtnList.AddRange(Me.FindList(prmMiniKbn, mTANG.TangenCd))
        Next
        Return mRtnList
    End Function
#End Region

#Region "観点一覧取得"
    ''' <summary>
    ''' One row per viewpoint code of the chosen unit (P code, C code or full code by prmType),
    ''' in ascending code order, with Haiten summed over the rows of that code. The rows are
    ''' copies, so the loaded list stays unchanged.
    ''' </summary>
    Public Function PickupKanten(ByVal prmGaki As Integer, ByVal prmMiniKbn As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmType As ComShare.CS.clsCst.Enum集計単位) As Generic.List(Of TC_KANTEN_MINI)
        Dim mKantenList As Generic.List(Of TC_KANTEN_MINI) = FindKantenList(_TC, prmGaki, prmMiniKbn, prmSubjectCd, prmTangenCd)
        Dim mKantenSrD As New Generic.SortedDictionary(Of Integer, TC_KANTEN_MINI)
        For Each mKANTN As TC_KANTEN_MINI In mKantenList
            Dim mKantenCd As Integer
            Select Case prmType
                Case ComShare.CS.clsCst.Enum集計単位.Pkanten, ComShare.CS.clsCst.Enum集計単位.大分類
                    mKantenCd = mKANTN.PKantenCd
                Case ComShare.CS.clsCst.Enum集計単位.Ckanten, ComShare.CS.clsCst.Enum集計単位.中分類
                    mKantenCd = mKANTN.CKantenCd
                Case Else
                    mKantenCd = mKANTN.KantenCd
            End Select
            If mKantenSrD.ContainsKey(mKantenCd) Then
                mKantenSrD(mKantenCd).Haiten += mKANTN.Haiten
            Else
                Dim mCopy As New TC_KANTEN_MINI
                mCopy.TeacherId = mKANTN.TeacherId
                mCopy.MiniKbn = mKANTN.MiniKbn
                mCopy.TangenCd = mKANTN.TangenCd
                mCopy.CopyProperty(mKANTN)
                Select Case prmType
                    Case ComShare.CS.clsCst.Enum集計単位.Pkanten, ComShare.CS.clsCst.Enum集計単位.大分類
                        mCopy.CKantenCd = 0
                    Case ComShare.CS.clsCst.Enum集計単位.Ckanten, ComShare.CS.clsCst.Enum集計単位.中分類
                        mCopy.PKantenCd = 0
                End Select
                mKantenSrD.Add(mKantenCd, mCopy)
            End If
        Next
        Return New Generic.List(Of TC_KANTEN_MINI)(mKantenSrD.Values)
    End Function

    ''' <summary>
    ''' Counts the viewpoint rows (all, or only those of prmKantenCd when it is not -1) of the chosen
    ''' unit or units and sums their Haiten. kantenCnt is -1 when no row is found.
    ''' </summary>
    Public Sub GetHaitenTotal(ByVal prmTCN As TCN, ByVal prmGaki As Integer, ByVal prmMiniKbn As Integer, ByVal prmSubjectCd As Integer, ByVal prmTangenCd As String, ByVal prmKantenCd As Integer, ByRef kantenCnt As Integer, ByRef goukei As Integer)
        kantenCnt = 0
        goukei = 0
        For Each mKANTN As TC_KANTEN_MINI In FindKantenList(prmTCN.TC, prmGaki, prmMiniKbn, prmSubjectCd, prmTangenCd)
            If prmKantenCd <> -1 AndAlso mKANTN.KantenCd <> prmKantenCd Then Continue For
            kantenCnt += 1
            goukei += mKANTN.Haiten
        Next
        If kantenCnt = 0 Then
            kantenCnt = -1
        End If
    End Sub
#End Region

End Class
