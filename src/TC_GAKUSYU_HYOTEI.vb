' Holds one subject's values for a TeacherId, SyoshikiMei, Nen and Gaki as plain auto-properties
' with no behaviour; integers start at -1 and strings empty until the caller assigns them.
Imports ComLib.DB
''' <summary>
''' TC_GAKUSYU_HYOTEIのデータクラス
''' </summary>
Public Class TC_GAKUSYU_HYOTEI
    Public Property TeacherId As String = String.Empty
    Public Property SyoshikiMei As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property Gaki As Integer = -1
    Public Property SubjectCd As Integer = -1
    Public Property SubjectNm As String = String.Empty
    Public Property HyojiFlg As Integer = -1
    Public Property KyokaSort As Integer = -1
    Public Property HyouteiFlg As Integer = -1
    Public Property KakuteiFlg As Integer = -1

End Class
