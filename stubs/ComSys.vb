' Stands in for the maker's ComSys assembly (the system master cache SY, its lists and rows),
' which can't be had. SY holds only the rows its caller puts into the lists; every lookup below
' works on those rows. Members are the ones ComTeacher calls.
' Properties marked "(stub)" are not read by ComTeacher: they hold the fact a lookup filters on
' (term system, grade, test use, attitude, kind), which the real master kept in a form not
' visible from ComTeacher.

Namespace ComSys

    ''' <summary>
    ''' System master. New SY() starts with empty lists; the caller fills each list's rows.
    ''' </summary>
    Public Class SY
        Public ReadOnly Property L_SY_GAKI As New LIST_SY_GAKI
        Public ReadOnly Property L_SY_SUBJECT As New LIST_SY_SUBJECT
        Public ReadOnly Property L_SY_KANTEN As New LIST_SY_KANTEN
        Public ReadOnly Property L_SY_BUNRUI_KOMOKU As New List(Of SY_BUNRUI_KOMOKU)
        Public ReadOnly Property L_SY_CLASS_SENKA As New LIST_SY_CLASS_SENKA
        Public ReadOnly Property L_SY_DOTOKU_HOJOBO As New LIST_SY_DOTOKU_HOJOBO
        Public ReadOnly Property L_SY_DOTOKU_HYOKA As New LIST_SY_DOTOKU_HYOKA
        Public ReadOnly Property L_SY_JISUU As New LIST_SY_JISUU
        Public ReadOnly Property L_SY_DEFAULT_SAIJITSU As New LIST_SY_DEFAULT_SAIJITSU
    End Class

#Region "Lists"

    ''' <summary>
    ''' Terms (学期) of every term system.
    ''' </summary>
    Public Class LIST_SY_GAKI
        Public Property LIST As New List(Of SY_GAKI)

        ''' <summary>
        ''' The terms of one term system, in list order.
        ''' </summary>
        Public Function FindList(ByVal gakisei As Integer) As List(Of SY_GAKI)
            Return LIST.FindAll(Function(x) x.Gakisei = gakisei)
        End Function

        ''' <summary>
        ''' One term. On a miss a blank SY_GAKI (Gaki = -1), never Nothing.
        ''' </summary>
        Public Function FindData(ByVal gakisei As Integer, ByVal gaki As Integer) As SY_GAKI
            Dim found As SY_GAKI = LIST.Find(Function(x) x.Gakisei = gakisei AndAlso x.Gaki = gaki)
            If found Is Nothing Then
                found = New SY_GAKI
                found.Gaki = -1
            End If
            Return found
        End Function
    End Class

    ''' <summary>
    ''' Subjects.
    ''' </summary>
    Public Class LIST_SY_SUBJECT
        Public Property LIST As New List(Of SY_SUBJECT)

        ''' <summary>
        ''' Subjects that have tests in grade nen, in list order. The meaning of the flag is not
        ''' visible from ComTeacher (always called with False); it is not used.
        ''' </summary>
        Public Function GetTestSubject(ByVal flag As Boolean, ByVal nen As Integer) As List(Of SY_SUBJECT)
            Return LIST.FindAll(Function(x) x.TestFlg AndAlso x.NenFrom <= nen AndAlso nen <= x.NenTo)
        End Function

        ''' <summary>
        ''' Subject by code. On a miss a blank SY_SUBJECT, never Nothing.
        ''' </summary>
        Public Function FindData(ByVal subjectCd As Integer) As SY_SUBJECT
            Dim found As SY_SUBJECT = LIST.Find(Function(x) x.SubjectCd = subjectCd)
            If found Is Nothing Then found = New SY_SUBJECT
            Return found
        End Function
    End Class

    ''' <summary>
    ''' Viewpoints (観点) of every subject.
    ''' </summary>
    Public Class LIST_SY_KANTEN
        Public Property LIST As New List(Of SY_KANTEN)

        ''' <summary>
        ''' Viewpoint by subject and packed code. On a miss a blank SY_KANTEN, never Nothing.
        ''' </summary>
        Public Function FindData(ByVal subjectCd As Integer, ByVal kantenCd As Integer) As SY_KANTEN
            Dim found As SY_KANTEN = LIST.Find(Function(x) x.SubjectCd = subjectCd AndAlso x.KantenCd = kantenCd)
            If found Is Nothing Then found = New SY_KANTEN
            Return found
        End Function

        ''' <summary>
        ''' The viewpoints of a subject, in list order: the master's own objects, so changes the
        ''' caller makes to them stay in the master. The meaning of the flag is not visible from
        ''' ComTeacher (always called with False); it is not used.
        ''' </summary>
        Public Function GetKantenRyoiki(ByVal subjectCd As Integer, ByVal flag As Boolean) As List(Of SY_KANTEN)
            Return LIST.FindAll(Function(x) x.SubjectCd = subjectCd)
        End Function

        ''' <summary>
        ''' The viewpoints of a subject that appear in tests, in list order.
        ''' </summary>
        Public Function FindTestKanten(ByVal subjectCd As Integer) As List(Of SY_KANTEN)
            Return LIST.FindAll(Function(x) x.SubjectCd = subjectCd AndAlso x.TestFlg)
        End Function
    End Class

    ''' <summary>
    ''' Specialist-class (専科) slots.
    ''' </summary>
    Public Class LIST_SY_CLASS_SENKA
        Public Property LIST As New List(Of SY_CLASS_SENKA)

        ''' <summary>
        ''' The slots of one kind, in list order.
        ''' </summary>
        Public Function FindList(ByVal kbn As Integer) As List(Of SY_CLASS_SENKA)
            Return LIST.FindAll(Function(x) x.Kbn = kbn)
        End Function
    End Class

    ''' <summary>
    ''' Moral-education record (道徳補助簿) defaults.
    ''' </summary>
    Public Class LIST_SY_DOTOKU_HOJOBO
        Public Property LIST As New List(Of SY_DOTOKU_HOJOBO)
    End Class

    ''' <summary>
    ''' Moral-education evaluation (道徳評価) defaults.
    ''' </summary>
    Public Class LIST_SY_DOTOKU_HYOKA
        Public Property LIST As New List(Of SY_DOTOKU_HYOKA)
    End Class

    ''' <summary>
    ''' Standard class hours (標準時数).
    ''' </summary>
    Public Class LIST_SY_JISUU
        Public Property LIST As New List(Of SY_JISUU)

        ''' <summary>
        ''' Hours of a grade, period code (M_PERIOD.Gakisei: 0 two terms, else three) and
        ''' subject. Nothing on a miss.
        ''' </summary>
        Public Function FindData(ByVal nen As Integer, ByVal gakisei As Integer, ByVal subjectCd As Integer) As SY_JISUU
            Return LIST.Find(Function(x) x.Nen = nen AndAlso x.Gakisei = gakisei AndAlso x.SubjectCd = subjectCd)
        End Function
    End Class

    ''' <summary>
    ''' Default public holidays.
    ''' </summary>
    Public Class LIST_SY_DEFAULT_SAIJITSU
        Public Property LIST As New List(Of SY_DEFAULT_SAIJITSU)
    End Class

#End Region

#Region "Rows"

    ''' <summary>
    ''' A term. FindData's "not found" answer is a new SY_GAKI with Gaki = -1.
    ''' </summary>
    Public Class SY_GAKI
        ''' <summary>(stub) Term system (学期制 code, as in M_SENSEI.Gakisei) the term belongs to.</summary>
        Public Property Gakisei As Integer
        ''' <summary>Term number; -1 marks "not found".</summary>
        Public Property Gaki As Integer
        Public Property NmGaki As String = String.Empty
    End Class

    ''' <summary>
    ''' A subject.
    ''' </summary>
    Public Class SY_SUBJECT
        Public Property SubjectCd As Integer
        Public Property SubjectNm As String = String.Empty
        ''' <summary>(stub) Whether the subject has tests.</summary>
        Public Property TestFlg As Boolean
        ''' <summary>(stub) First grade the subject is tested in.</summary>
        Public Property NenFrom As Integer = 1
        ''' <summary>(stub) Last grade the subject is tested in.</summary>
        Public Property NenTo As Integer = 6
    End Class

    ''' <summary>
    ''' A viewpoint (観点) of a subject.
    ''' </summary>
    Public Class SY_KANTEN
        Public Property SubjectCd As Integer
        ''' <summary>Packed code: parent * 1000 + child.</summary>
        Public Property KantenCd As Integer
        ''' <summary>Parent viewpoint code (11, 12, 13, ...).</summary>
        Public Property PKantenCd As Integer
        Public Property KantenNm As String = String.Empty
        Public Property KantenSeiNm As String = String.Empty
        Public Property KantenSeiNmKoumu As String = String.Empty
        ''' <summary>(stub) Whether the viewpoint appears in tests.</summary>
        Public Property TestFlg As Boolean
        ''' <summary>(stub) Whether the viewpoint is an attitude (態度) viewpoint.</summary>
        Public Property TaidoFlg As Boolean

        Public ReadOnly Property Is態度 As Boolean
            Get
                Return TaidoFlg
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A default classification item.
    ''' </summary>
    Public Class SY_BUNRUI_KOMOKU
        Public Property ID As Integer
        Public Property NAME As String = String.Empty
    End Class

    ''' <summary>
    ''' A specialist-class slot.
    ''' </summary>
    Public Class SY_CLASS_SENKA
        ''' <summary>(stub) Kind of slot (the key of FindList).</summary>
        Public Property Kbn As Integer
        Public Property ClassRenNo As Integer
    End Class

    ''' <summary>
    ''' A moral-education record default.
    ''' </summary>
    Public Class SY_DOTOKU_HOJOBO
        Public Property DotokuCd As String = String.Empty
        Public Property Gaki As Integer
        Public Property RenNo As Integer
        Public Property HyokaNm As String = String.Empty
    End Class

    ''' <summary>
    ''' A moral-education evaluation default.
    ''' </summary>
    Public Class SY_DOTOKU_HYOKA
        Public Property RenNo As Integer
        Public Property HyokaNm As String = String.Empty
    End Class

    ''' <summary>
    ''' Standard hours of a grade and subject per term.
    ''' </summary>
    Public Class SY_JISUU
        ''' <summary>(stub) Grade.</summary>
        Public Property Nen As Integer
        ''' <summary>(stub) Period code (M_PERIOD.Gakisei: 0 two terms, else three).</summary>
        Public Property Gakisei As Integer
        ''' <summary>(stub) Subject code.</summary>
        Public Property SubjectCd As Integer
        Public Property Default1 As Decimal
        Public Property Default2 As Decimal
        Public Property Default3 As Decimal
    End Class

    ''' <summary>
    ''' A default public holiday.
    ''' </summary>
    Public Class SY_DEFAULT_SAIJITSU
        Public Property SaijitsuDate As Date
        Public Property Yotei As String = String.Empty
    End Class

#End Region

End Namespace
