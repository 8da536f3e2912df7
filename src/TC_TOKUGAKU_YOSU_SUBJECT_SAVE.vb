''' <summary>
''' Plain data holder with no behaviour: its string properties start empty and its integer
''' properties start at -1, so either default shows the field has not been set.
''' </summary>
Public Class TC_TOKUGAKU_YOSU_SUBJECT_SAVE
    Public Property TeacherId As String = String.Empty
    Public Property SyoshikiMei As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property Gaki As Integer = -1
    Public Property SubjectCd As Integer = -1
    Public Property SubjectNmDef As String = String.Empty
    Public Property Yobi1 As String = String.Empty
    Public Property SubjectNm As String = String.Empty
    Public Property SortNo As Integer = -1

End Class
