''' <summary>
''' Plain data holder with no logic: its Integer properties start at -1 and its String properties
''' start empty until a caller assigns them.
''' </summary>
Public Class TC_SEIKATSU_YOSU_SAVE
    Public Property TeacherId As String = String.Empty
    Public Property SyoshikiMei As String = String.Empty
    Public Property Nen As Integer = -1
    Public Property Gaki As Integer = -1
    Public Property RenNo As Integer = -1
    Public Property Komoku As String = String.Empty
    Public Property FontSize As Integer = -1
    Public Property Yosu As String = String.Empty
    Public Property HyojiFlg As Integer = -1
    Public Property Sort As Integer = -1
End Class 'TC_SEIKATSU_YOSU_SAVE
