' Stands in for the maker's ComClass assembly (class-level data: the class's lesson hours,
' subjects, pupils and daily attendance), which can't be had. Members are the ones ComTeacher
' calls.
' LIST_JD_JISUU is built by ComTeacher itself and loads its rows from the stub's own table
' JD_JISUU (stubs/StubSchema.sql). Every other list is handed to ComTeacher by its caller, who
' fills the list's LIST; every lookup below works on those rows.
' Properties marked "(stub)" are not read by ComTeacher: they hold the fact a lookup filters on.

Namespace ComClass

    ''' <summary>
    ''' One class's data, as the caller hands it over.
    ''' </summary>
    Public Class CL
        Public Sub New(ByVal jisuu As LIST_JD_JISUU, ByVal msubject As LIST_JD_MSUBJECT)
            L_JD_JISUU = jisuu
            L_JD_MSUBJECT = msubject
        End Sub

        ''' <summary>Lesson hours of the class.</summary>
        Public ReadOnly Property L_JD_JISUU As LIST_JD_JISUU

        ''' <summary>Subjects of the class.</summary>
        Public ReadOnly Property L_JD_MSUBJECT As LIST_JD_MSUBJECT
    End Class

#Region "Lesson hours"

    ''' <summary>
    ''' Lesson hours per term of one teacher's class, for the current year (G_Nendo).
    ''' </summary>
    Public Class LIST_JD_JISUU
        ''' <summary>Weekly-plan kind. Only 通常 exists, so it selects nothing in the table.</summary>
        Public Enum Enum週案種別
            通常
        End Enum

        Private _LIST As New List(Of JD_JISUU)

        ''' <summary>
        ''' Reads the class's rows of JD_JISUU (TeacherId, Nendo = G_Nendo, Nen, ClassId).
        ''' </summary>
        Public Sub New(ByVal db As ComLib.DB.clsDB, ByVal teacherId As String, ByVal kind As Enum週案種別, ByVal nen As Integer, ByVal classId As String)
            Dim sql As String = "SELECT Nen, SubjectSeqNo, Default1, Default2, Default3 FROM JD_JISUU" &
                                " WHERE TeacherId = @p0 AND Nendo = @p1 AND Nen = @p2 AND ClassId = @p3"
            For Each dr As DataRow In db.Fill(sql, If(teacherId, String.Empty), ComShare.GL.clsGlobal.G_Nendo, nen, If(classId, String.Empty)).Rows
                Dim DAT As New JD_JISUU
                DAT.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                DAT.SubjectSeqNo = ComShare.clsUtil.gfncNullDefInt(dr("SubjectSeqNo").ToString)
                DAT.Default1 = ComShare.clsUtil.gfncNullDefDec(dr("Default1").ToString)
                DAT.Default2 = ComShare.clsUtil.gfncNullDefDec(dr("Default2").ToString)
                DAT.Default3 = ComShare.clsUtil.gfncNullDefDec(dr("Default3").ToString)
                _LIST.Add(DAT)
            Next
        End Sub

        ''' <summary>
        ''' The hours of a grade and subject. On a miss a blank JD_JISUU (all hours 0), never Nothing.
        ''' </summary>
        Public Function FindDataEx(ByVal nen As Integer, ByVal subjectSeqNo As Integer) As JD_JISUU
            Dim found As JD_JISUU = _LIST.Find(Function(x) x.Nen = nen AndAlso x.SubjectSeqNo = subjectSeqNo)
            If found Is Nothing Then
                found = New JD_JISUU
                found.Nen = nen
                found.SubjectSeqNo = subjectSeqNo
            End If
            Return found
        End Function
    End Class

    ''' <summary>
    ''' Lesson hours of one subject, per term.
    ''' </summary>
    Public Class JD_JISUU
        ''' <summary>(stub) grade</summary>
        Friend Property Nen As Integer
        ''' <summary>(stub) subject sequence number</summary>
        Friend Property SubjectSeqNo As Integer
        Public Property Default1 As Decimal
        Public Property Default2 As Decimal
        Public Property Default3 As Decimal
    End Class

#End Region

#Region "Subjects"

    ''' <summary>
    ''' Subjects of the class.
    ''' </summary>
    Public Class LIST_JD_MSUBJECT
        Public Property LIST As New List(Of JD_MSUBJECT)

        ''' <summary>
        ''' The subject of a grade and sequence number; Nothing on a miss.
        ''' </summary>
        Public Function Pickup(ByVal nen As Integer, ByVal subjectSeqNo As Integer) As JD_MSUBJECT
            Return LIST.Find(Function(x) x.Nen = nen AndAlso x.SubjectSeqNo = subjectSeqNo)
        End Function
    End Class

    ''' <summary>
    ''' A class subject, with its sub-subjects.
    ''' </summary>
    Public Class JD_MSUBJECT
        Public Property Nen As Integer
        Public Property SubjectCd As Integer
        Public Property SubjectSeqNo As Integer
        Public Property BaseFlg As Integer
        Public ReadOnly Property SubKamoku As New List(Of JD_MSUBJECT)

        Public Function GetSubKamokuCount() As Integer
            Return SubKamoku.Count
        End Function
    End Class

#End Region

#Region "Pupils"

    ''' <summary>
    ''' Pupils.
    ''' </summary>
    Public Class LIST_JD_BASE
        Public Property LIST As New List(Of JD_BASE)

        ''' <summary>
        ''' The pupils of a class, in list order; an empty classId gives every pupil in the list.
        ''' </summary>
        Public Function FindList(ByVal classId As String) As List(Of JD_BASE)
            If String.IsNullOrEmpty(classId) Then
                Return New List(Of JD_BASE)(LIST)
            End If
            Return LIST.FindAll(Function(x) x.ClassId = classId)
        End Function
    End Class

    ''' <summary>
    ''' A pupil.
    ''' </summary>
    Public Class JD_BASE
        Public Property JidoId As String = String.Empty
        Public Property Name As String = String.Empty
        ''' <summary>(stub) the pupil's class</summary>
        Public Property ClassId As String = String.Empty
    End Class

    ''' <summary>
    ''' Pupils' details. ComTeacher only passes it on.
    ''' </summary>
    Public Class LIST_JD_INFO
    End Class

#End Region

#Region "Attendance"

    ''' <summary>
    ''' Daily attendance rows (one per pupil, term, month and day). The owner saves them later:
    ''' UpdFlg = 1 marks a row to write, DelFlg = 1 a row to delete.
    ''' </summary>
    Public Class LIST_JD_SYUSSEKI_D
        Public Property LIST As New List(Of JD_SYUSSEKI_D)

        ''' <summary>
        ''' Rows of a pupil, term and month, in list order; "" and -1 match any value.
        ''' </summary>
        Public Function FindList(ByVal jidoId As String, ByVal gaki As Integer, ByVal month As Integer) As List(Of JD_SYUSSEKI_D)
            Return LIST.FindAll(Function(x) (String.IsNullOrEmpty(jidoId) OrElse x.JidoId = jidoId) _
                                    AndAlso (gaki = -1 OrElse x.Gaki = gaki) _
                                    AndAlso (month = -1 OrElse x.Month = month))
        End Function

        ''' <summary>
        ''' The row of a pupil, term, month and day. On a miss a blank row whose JidoId is "",
        ''' never Nothing; it is not added to the list.
        ''' </summary>
        Public Function FindData(ByVal jidoId As String, ByVal gaki As Integer, ByVal month As Integer, ByVal day As Integer) As JD_SYUSSEKI_D
            Dim found As JD_SYUSSEKI_D = LIST.Find(Function(x) x.JidoId = jidoId AndAlso x.Gaki = gaki AndAlso x.Month = month AndAlso x.Day = day)
            If found Is Nothing Then
                found = New JD_SYUSSEKI_D
            End If
            Return found
        End Function

        ''' <summary>
        ''' Puts the row in place of the row with the same pupil, term, month and day, or adds it.
        ''' </summary>
        Public Sub SetData(ByVal data As JD_SYUSSEKI_D)
            Dim index As Integer = LIST.FindIndex(Function(x) x.JidoId = data.JidoId AndAlso x.Gaki = data.Gaki AndAlso x.Month = data.Month AndAlso x.Day = data.Day)
            If index = -1 Then
                LIST.Add(data)
            Else
                LIST(index) = data
            End If
        End Sub
    End Class

    ''' <summary>
    ''' One pupil's attendance on one day. Month is the school-year month (1 = April … 12 = March).
    ''' </summary>
    Public Class JD_SYUSSEKI_D
        Public Property JidoId As String = String.Empty
        Public Property Gaki As Integer
        Public Property Month As Integer
        Public Property Day As Integer
        ''' <summary>1 = a lesson day</summary>
        Public Property Jnichi As Integer
        Public Property Teishi As Integer
        Public Property Kibiki As Integer
        Public Property Byouki As Integer
        Public Property Jiko As Integer
        Public Property Chikoku As Integer
        Public Property Soutai As Integer
        Public Property TenNyuSyu As Integer
        Public Property UpdFlg As Integer
        Public Property DelFlg As Integer
    End Class

    ''' <summary>
    ''' Monthly attendance. ComTeacher only passes it on.
    ''' </summary>
    Public Class LIST_JD_SYUSSEKI_M
    End Class

    ''' <summary>
    ''' Attendance totals. ComTeacher only passes it on.
    ''' </summary>
    Public Class LIST_JD_SYUSSEKI_S
    End Class

#End Region

#Region "Weekly plan, scores"

    ''' <summary>
    ''' The test kind and textbook edition a weekly plan follows.
    ''' </summary>
    Public Class JD_SYUUAN_JUNKYO
        Public Property SyubetsuCd As String = String.Empty
        Public Property JunkyoCd As String = String.Empty
        ''' <summary>1 = regional edition</summary>
        Public Property ChiikiFlg As Integer
    End Class

    ''' <summary>
    ''' Pupils' scores for the auxiliary items of a unit (table D_TOKUTEN_HOJO).
    ''' </summary>
    Public Class LIST_JD_TOKUTEN_HOJO
        ''' <summary>
        ''' Whether any score row exists for the unit in the current year (G_Nendo).
        ''' </summary>
        Public Shared Function HasTokutenData(ByVal db As ComLib.DB.clsDB, ByVal subjectCd As Integer, ByVal tangenCd As String) As Boolean
            Dim sql As String = "SELECT COUNT(*) AS Cnt FROM D_TOKUTEN_HOJO WHERE Nendo = @p0 AND SubjectCd = @p1 AND TangenCd = @p2"
            Dim dt As DataTable = db.Fill(sql, ComShare.GL.clsGlobal.G_Nendo, subjectCd, If(tangenCd, String.Empty))
            Return ComShare.clsUtil.gfncNullDefInt(dt.Rows(0)("Cnt").ToString) > 0
        End Function
    End Class

#End Region

End Namespace
