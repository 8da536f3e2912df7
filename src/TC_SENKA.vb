''' <summary>
''' Plain data holder; TeacherId starts empty and every Integer starts at -1.
''' </summary>
Public Class TC_SENKA
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property SubjectCd As Integer = -1
    Public Property DelFlg As Integer = -1

End Class
