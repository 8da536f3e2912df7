''' <summary>
''' One teacher's daily plan, combining fields from T_TIMES and T_TEACHER_TIMES. Integer fields
''' start at -1 and strings start empty, so an instance that was never filled holds these values
''' rather than 0 or Nothing. There are exactly five concurrent-duty slots, Kenin1 to Kenin5.
''' </summary>
Public Class TC_PLANS
    ''' <summary>
    ''' 教師ID(T_SALARY_TEACHER.教師ID)
    ''' </summary>
    Public Property TeacherId As String = String.Empty
    ''' <summary>
    ''' 年度
    ''' </summary>
    Public Property Nendo As Integer = -1
    ''' <summary>
    ''' 行事有フラグ(T_TIMES.行事有りフラグ)
    ''' </summary>
    Public Property GyoujiFlg As Integer = -1
    ''' <summary>
    ''' 行事名称(T_TIMES.行事名称)
    ''' </summary>
    Public Property GyoujiNm As String = String.Empty
    ''' <summary>
    ''' 朝活動有りフラグ(T_TIMES.朝活動有りフラグ)
    ''' </summary>
    Public Property AsaKatudouFlg As Integer = -1
    ''' <summary>
    ''' 朝活動名称(T_TIMES.朝活動名称)
    ''' </summary>
    Public Property AsaKatudouNm As String = String.Empty
    ''' <summary>
    ''' 備考(T_TEACHER_TIMES.備考)
    ''' </summary>
    Public Property Memo As String = String.Empty
    ''' <summary>
    ''' 時数(T_TEACHER_TIMES.時数)
    ''' </summary>
    Public Property Jisu As Integer = -1
    ''' <summary>
    ''' 兼任フラグ(T_TEACHER_TIMES.兼任フラグ)
    ''' </summary>
    Public Property Kenin As Integer = -1
    ''' <summary>
    ''' 兼任1(T_TEACHER_TIMES.兼任1)
    ''' </summary>
    Public Property Kenin1 As String = String.Empty
    ''' <summary>
    ''' 兼任2(T_TEACHER_TIMES.兼任2)
    ''' </summary>
    Public Property Kenin2 As String = String.Empty
    ''' <summary>
    ''' 兼任3(T_TEACHER_TIMES.兼任3)
    ''' </summary>
    Public Property Kenin3 As String = String.Empty
    ''' <summary>
    ''' 兼任4(T_TEACHER_TIMES.兼任4)
    ''' </summary>
    Public Property Kenin4 As String = String.Empty
    ''' <summary>
    ''' 兼任5(T_TEACHER_TIMES.兼任5)
    ''' </summary>
    Public Property Kenin5 As String = String.Empty
    ''' <summary>
    ''' 教師名
    ''' </summary>
    Public Property TeacherNm As String = String.Empty
    ''' <summary>
    ''' 組
    ''' </summary>
    Public Property Kumi As String = String.Empty
End Class
