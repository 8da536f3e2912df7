''' <summary>
''' Plain data holder keyed by TeacherId, NENDO, NEN and ID, plus NAME; properties carry no logic
''' and the numbers default to 0.
''' </summary>
Public Class TC_BUNRUI_KOMOKU
    ''' <summary>教師ID</summary>
    Public Property TeacherId() As String = String.Empty
    ''' <summary>年度</summary>
    Public Property NENDO() As Integer = 0
    ''' <summary>年</summary>
    Public Property NEN() As Integer = 0
    ''' <summary>ID</summary>
    Public Property ID() As Integer = 0
    ''' <summary>項目名</summary>
    Public Property NAME() As String = String.Empty

End Class
