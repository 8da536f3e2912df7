' Holds one row of per-subject, per-Kanten values for a teacher and SyoshikiMei, and gives these
' rows an ordering. KantenCd is not stored: it packs PKantenCd and CKantenCd into one number and
' splits it back. The private Compare ranks two rows by Nen, then Gaki, then KyokaSort, then
' KantenSort, and the > and < operators are built on it.
Imports ComLib.DB
''' <summary>
''' TC_GAKUSYU_YOSU_SAVEのデータクラス
''' </summary>
Public Class TC_GAKUSYU_YOSU_SAVE
#Region "基本プロパティ定義"
    Public Property TeacherId As String = String.Empty
    Public Property SyoshikiMei As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property Gaki As Integer = -1
    Public Property SubjectCd As Integer = -1
    Public Property PKantenCd As Integer = -1
    Public Property CKantenCd As Integer = -1
    Public Property KantenCd As Integer
        Get
            ' Packs the pair as PKantenCd*1000+CKantenCd, so 2 and 15 give 2015, and the defaults
            ' -1 and -1 give -1001.
            Return PKantenCd * 1000 + CKantenCd
        End Get
        Set(value As Integer)
            ' Setting the current packed value does nothing. Otherwise integer division and Mod
            ' split it, so 3007 gives PKantenCd 3 and CKantenCd 7. The value round-trips only
            ' while CKantenCd stays between 0 and 999.
            If value <> (PKantenCd * 1000 + CKantenCd) Then
                PKantenCd = value \ 1000
                CKantenCd = value Mod 1000
            End If
        End Set
    End Property
    Public Property SECode As Integer = 0
    Public Property SubjectNmDef1 As String = String.Empty
    Public Property SubjectNmDef2 As String = String.Empty
    Public Property SubjectNm As String = String.Empty
    Public Property SubjectNmRenkei As String = String.Empty
    Public Property KantenNm As String = String.Empty
    Public Property KantenNmStd As String = String.Empty
    Public Property Komoku As String = String.Empty
    Public Property FontSize As Integer = -1
    Public Property KantenFlg As Integer = -1
    Public Property HyojiFlg As Integer = -1
    Public Property KyokaSort As Integer = -1
    Public Property HyouteiFlg As Integer = -1
    Public Property KantenSort As Integer = -1
    Public Property OriginalHyoteiFlg As Integer = -1
    Public Property KakuteiFlg As Integer = -1
#End Region

#Region "比較演算子のオーバーロード"
    ''' <summary>
    ''' TC_GAKUSYU_YOSU_SAVEの比較結果
    ''' </summary>
    Private Enum 比較結果
        大きい
        小さい
        等しい
    End Enum

    ''' <summary>
    ''' TC_GAKUSYU_YOSU_SAVEの比較
    ''' </summary>
    ''' <param name="DAT"></param>
    ''' <returns>TC_GAKUSYU_YOSU_SAVEの比較結果</returns>
    Private Function Compare(DAT As TC_GAKUSYU_YOSU_SAVE) As 比較結果
        '年でソート
        If Me.Nen < DAT.Nen Then Return 比較結果.小さい
        If Me.Nen > DAT.Nen Then Return 比較結果.大きい

        '学期でソート
        If Me.Gaki > DAT.Gaki Then Return 比較結果.大きい _
        Else If Me.Gaki < DAT.Gaki Then Return 比較結果.小さい

        '表示順でソート
        If Me.KyokaSort < DAT.KyokaSort Then Return 比較結果.小さい _
        Else If Me.KyokaSort > DAT.KyokaSort Then Return 比較結果.大きい
        If Me.KantenSort < DAT.KantenSort Then Return 比較結果.小さい _
        Else If Me.KantenSort > DAT.KantenSort Then Return 比較結果.大きい

        ' Rows that match in Nen, Gaki, KyokaSort and KantenSort compare equal even if other
        ' fields differ, so both > and < return False for them.
        Return 比較結果.等しい
    End Function

    ''' <summary>
    ''' ">" 演算子のオーバーロード
    ''' </summary>
    Public Shared Operator >(DAT1 As TC_GAKUSYU_YOSU_SAVE, DAT2 As TC_GAKUSYU_YOSU_SAVE) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.大きい Then
            Return True
        Else
            Return False
        End If
    End Operator

    ''' <summary>
    ''' "<" 演算子のオーバーロード
    ''' </summary>
    Public Shared Operator <(DAT1 As TC_GAKUSYU_YOSU_SAVE, DAT2 As TC_GAKUSYU_YOSU_SAVE) As Boolean
        If DAT1.Compare(DAT2) = 比較結果.小さい Then
            Return True
        Else
            Return False
        End If
    End Operator
#End Region

End Class
