''' <summary>
''' Data holder with TeacherId, Nen, TangenCd and SubjectCd plus three Haiten integers; numbers
''' default to -1, strings to empty, with no behaviour.
''' </summary>
Public Class TC_TANGEN_HAI

#Region "プロパティ"
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property TangenCd As String = String.Empty
    Public Property SubjectCd As Integer = -1
    Public Property Haiten1 As Integer = -1
    Public Property Haiten2 As Integer = -1
    Public Property Haiten3 As Integer = -1

#End Region

#Region "メソッド"

#End Region

End Class
