''' <summary>
''' Pairs a teacher ID with an integer Nen, shown as the number plus " 年"; before Nen is assigned,
''' ToString gives "-1 年".
''' </summary>
Public Class TC_NEN
    Public Property TeacherId As String = String.Empty
    Public Property Nen As Integer = -1
    Public Overrides Function ToString() As String
        Return Nen.ToString & " 年"
    End Function
End Class
