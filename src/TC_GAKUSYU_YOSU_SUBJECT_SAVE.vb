''' <summary>
''' TC_GAKUSYU_YOSU_SUBJECT_SAVE テーブルのクラス
''' </summary>
''' <remarks>
''' </remarks>
Public Class TC_GAKUSYU_YOSU_SUBJECT_SAVE

#Region "Property"
    ''' <summary>教職員ID(OK)</summary>
    Public Property TeacherId As String = String.Empty
    ''' <summary>書式名(OK)</summary>
    Public Property SyoshikiMei As String = String.Empty
    ''' <summary>年次(OK)</summary>
    Public Property Nen As Integer = -1
    ''' <summary>学期(OK)</summary>
    Public Property Gaki As Integer = -1
    ''' <summary>科目コード(OK)</summary>
    Public Property SubjectCd As Integer = -1
    ''' <summary>科目名(標準)(OK)</summary>
    Public Property SubjectNmDef As String = String.Empty
    ''' <summary>予備１(OK)</summary>
    Public Property Yobi1 As String = String.Empty
    ''' <summary>科目名(出力用)(OK)</summary>
    Public Property SubjectNm As String = String.Empty
    ''' <summary>ソート順(OK)</summary>
    Public Property SortNo As Integer = -1

#End Region

End Class
