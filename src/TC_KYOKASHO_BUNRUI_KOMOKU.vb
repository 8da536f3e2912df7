''' <summary>
''' Carries eight values with no logic or database access. Integers start at 0 rather than -1, and
''' strings start empty.
''' </summary>
Public Class TC_KYOKASHO_BUNRUI_KOMOKU
#Region "プロパティ"
    Public Property TeacherId As String = String.Empty
    Public Property Nendo As Integer = 0
    Public Property Nen As Integer = 0
    Public Property ClassId As String = String.Empty
    Public Property SubjectSeqNo As Integer = 0
    Public Property KyoukashoTangenCd As String = String.Empty
    Public Property BunkatuNo As Integer = 0
    Public Property BunruiId As Integer = 0
#End Region
End Class
