''' <summary>
''' Holds a teacher's grade, term, subject, code and name, plus values from before a transition. It
''' has no logic or database access, and every integer starts at -1 and every string empty.
''' </summary>
Public Class TC_KANTEN_ONLY
#Region "プロパティ"
    ''' <summary>教師ID</summary>
    Public Property TeacherId As String = String.Empty
    ''' <summary>1年生～3年生</summary>
    Public Property Nen As Integer = -1
    ''' <summary>学期</summary>
    Public Property Gaki As Integer = -1
    ''' <summary>教科コード</summary>
    Public Property SubjectCd As Integer = -1
    ''' <summary>重要概念コード</summary>
    Public Property KantenCd As Integer = -1
    ''' <summary>重要概念名</summary>
    Public Property KantenNm As String = String.Empty
    ''' <summary>移行前単元区分</summary>
    Public Property PreTangenKbn As Integer = -1
    ''' <summary>保留フラグ</summary>
    Public Property HoryuFlg As Integer = -1
    ''' <summary>移行前保留フラグ</summary>
    Public Property PreHoryuFlg As Integer = -1
#End Region

End Class
