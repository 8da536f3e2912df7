' Groups a TC_KANTEN list under TeacherId, Nen and SubjectCd, and the list starts as Nothing.
Option Strict On
Option Explicit On

Public Class TC_KANTEN_KEY

    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property SubjectCd As Integer = -1

    Public Property L_TC_KANTEN As List(Of TC_KANTEN) = Nothing

End Class
