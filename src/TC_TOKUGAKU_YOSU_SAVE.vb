''' <summary>
''' Plain data holder whose properties carry no logic: string properties start as an empty string
''' and integer properties start at -1, so a value still at -1 or empty has not been assigned since
''' construction.
''' </summary>
Public Class TC_TOKUGAKU_YOSU_SAVE

    Public Property TeacherId As String = String.Empty
    Public Property SyoshikiMei As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property Gaki As Integer = -1
    Public Property SubjectCd As Integer = -1
    Public Property SubjectNm As String = String.Empty
    Public Property SubjectNm2 As String = String.Empty
    Public Property Komoku As String = String.Empty
    Public Property HyojiFlg As Integer = -1
    Public Property KyokaSort As Integer = -1
    Public Property KomokuFontSize As Integer = -1
    Public Property KomokuMeyasu As Integer = -1
    Public Property HyokaFontSize As Integer = -1
    Public Property HyokaMeyasu As Integer = -1

End Class
