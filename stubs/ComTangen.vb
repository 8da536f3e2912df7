' Stands in for the maker's ComTangen assembly (the fixed catalogue of tests, test pages, units,
' goals, viewpoints and textbook units), which can't be had. Members are the ones ComTeacher calls.
' The catalogue lives in the file ComShare.GL.Path.P_FixPass; its tables are the stub's own
' (stubs/FixSchema.sql, one table per list, named after the row class). Each list reads its
' table through the clsDB it is given and holds the rows; every lookup below works on them, so
' the connection may be closed once the list is built.
' FX builds the lists ComTeacher reaches through FX.L_FX_*. The lists ComTeacher only receives
' as parameters (LIST_FX_DOTOKU_KANTEN, LIST_FX_HYOKA, LIST_FX_KANTEN_HOJO, LIST_FX_SYOSETSUMON)
' are built by their caller with New LIST_FX_…(db) on a connection to the catalogue file.
' Properties marked "(stub)" are not read by ComTeacher: they hold the fact a lookup filters on.

Namespace ComTangen

    ''' <summary>
    ''' Only imported by ComTeacher (TC_KANTEN.vb).
    ''' </summary>
    Public Class TANGEN
    End Class

    ''' <summary>
    ''' The catalogue of one grade.
    ''' </summary>
    Public Class FX
        ''' <summary>
        ''' Reads everything it holds before returning: tests and textbook units of grade nen, and
        ''' every page, unit, goal, viewpoint and diagnosis row. The stub reads the same for every
        ''' menu, so menuNo selects nothing.
        ''' </summary>
        Public Sub New(ByVal db As ComLib.DB.clsDB, ByVal nen As Integer, ByVal menuNo As ComShare.CS.clsCst.メニューNO)
            L_FX_TEST = New LIST_FX_TEST(db, nen)
            L_FX_PAGE = New LIST_FX_PAGE(db)
            L_FX_TANGEN = New LIST_FX_TANGEN(db)
            L_FX_MEATE = New LIST_FX_MEATE(db)
            L_FX_KANTEN = New LIST_FX_KANTEN(db)
            L_FX_KYOKASHO = New LIST_FX_KYOKASHO_TANGEN(db, nen)
            L_FX_SINDAN_KAN_ID = New LIST_FX_SINDAN_KAN_ID(db)
            L_FX_SINDAN_KAN_COMENT = New LIST_FX_SINDAN_KAN_COMENT(db)
        End Sub

        Public ReadOnly Property L_FX_TEST As LIST_FX_TEST
        Public ReadOnly Property L_FX_PAGE As LIST_FX_PAGE
        Public ReadOnly Property L_FX_TANGEN As LIST_FX_TANGEN
        Public ReadOnly Property L_FX_MEATE As LIST_FX_MEATE
        Public ReadOnly Property L_FX_KANTEN As LIST_FX_KANTEN
        Public ReadOnly Property L_FX_KYOKASHO As LIST_FX_KYOKASHO_TANGEN
        Public ReadOnly Property L_FX_SINDAN_KAN_ID As LIST_FX_SINDAN_KAN_ID
        Public ReadOnly Property L_FX_SINDAN_KAN_COMENT As LIST_FX_SINDAN_KAN_COMENT
    End Class

#Region "Tests and pages"

    ''' <summary>
    ''' Tests of one grade (table FX_TEST).
    ''' </summary>
    Public Class LIST_FX_TEST
        Private _LIST As New List(Of FX_TEST)

        Friend Sub New(ByVal db As ComLib.DB.clsDB, ByVal nen As Integer)
            Dim sql As String = "SELECT Nendo, TestCd, Nen, Gaki, Gakisei, MakerCd, SubjectCd, SyubetsuCd, JunkyoCd FROM FX_TEST" &
                                " WHERE Nen = @p0 ORDER BY Nendo, TestCd"
            For Each dr As DataRow In db.Fill(sql, nen).Rows
                Dim DAT As New FX_TEST
                DAT.Nendo = ComShare.clsUtil.gfncNullDefInt(dr("Nendo").ToString)
                DAT.TestCd = dr("TestCd").ToString
                DAT.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                DAT.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString)
                DAT.Gakisei = ComShare.clsUtil.gfncNullDefInt(dr("Gakisei").ToString)
                DAT.MakerCd = dr("MakerCd").ToString
                DAT.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString)
                DAT.SyubetsuCd = dr("SyubetsuCd").ToString
                DAT.JunkyoCd = dr("JunkyoCd").ToString
                _LIST.Add(DAT)
            Next
        End Sub

        ''' <summary>
        ''' A test by code. On a miss a blank FX_TEST (TestCd "", Gaki 0), never Nothing.
        ''' </summary>
        Public Function FindData(ByVal nendo As Integer, ByVal testCd As String) As FX_TEST
            Dim found As FX_TEST = _LIST.Find(Function(x) x.Nendo = nendo AndAlso x.TestCd = testCd)
            If found Is Nothing Then
                found = New FX_TEST
            End If
            Return found
        End Function

        ''' <summary>
        ''' Tests matching every argument, ordered by TestCd. gaki -1, makerCd "" and an omitted
        ''' junkyoCd match any value; gakisei is the number of terms of the test set (2 or 3).
        ''' </summary>
        Public Function FindList(ByVal nendo As Integer, ByVal nen As Integer, ByVal gaki As Integer, ByVal makerCd As String, ByVal subjectCd As Integer, ByVal gakisei As Integer, ByVal syubetsuCd As String, Optional ByVal junkyoCd As String = Nothing) As List(Of FX_TEST)
            Return _LIST.FindAll(Function(x) x.Nendo = nendo _
                                     AndAlso x.Nen = nen _
                                     AndAlso (gaki = -1 OrElse x.Gaki = gaki) _
                                     AndAlso (String.IsNullOrEmpty(makerCd) OrElse x.MakerCd = makerCd) _
                                     AndAlso x.SubjectCd = subjectCd _
                                     AndAlso x.Gakisei = gakisei _
                                     AndAlso x.SyubetsuCd = If(syubetsuCd, String.Empty) _
                                     AndAlso (junkyoCd Is Nothing OrElse x.JunkyoCd = junkyoCd))
        End Function
    End Class

    ''' <summary>
    ''' A test of the catalogue.
    ''' </summary>
    Public Class FX_TEST
        ''' <summary>(stub) year</summary>
        Friend Property Nendo As Integer
        ''' <summary>11 characters; ComTeacher reads the maker from the first two and the term from the fourth</summary>
        Public Property TestCd As String = String.Empty
        ''' <summary>(stub) grade</summary>
        Friend Property Nen As Integer
        ''' <summary>term, 1 to 3</summary>
        Public Property Gaki As Integer
        ''' <summary>number of terms of the test set (2 or 3)</summary>
        Public Property Gakisei As Integer
        Public Property MakerCd As String = String.Empty
        ''' <summary>(stub) subject</summary>
        Friend Property SubjectCd As Integer
        Public Property SyubetsuCd As String = String.Empty
        Public Property JunkyoCd As String = String.Empty
    End Class

    ''' <summary>
    ''' Pages of the tests (table FX_PAGE).
    ''' </summary>
    Public Class LIST_FX_PAGE
        Private _LIST As New List(Of FX_PAGE)

        Friend Sub New(ByVal db As ComLib.DB.clsDB)
            Dim sql As String = "SELECT Nendo, TestCd, PageNo, TangenCd FROM FX_PAGE ORDER BY Nendo, TestCd, PageNo"
            For Each dr As DataRow In db.Fill(sql).Rows
                Dim DAT As New FX_PAGE
                DAT.Nendo = ComShare.clsUtil.gfncNullDefInt(dr("Nendo").ToString)
                DAT.TestCd = dr("TestCd").ToString
                DAT.PageNo = ComShare.clsUtil.gfncNullDefInt(dr("PageNo").ToString)
                DAT.TangenCd = dr("TangenCd").ToString
                _LIST.Add(DAT)
            Next
        End Sub

        ''' <summary>
        ''' The pages of a test, in page order.
        ''' </summary>
        Public Function FindList(ByVal nendo As Integer, ByVal testCd As String) As List(Of FX_PAGE)
            Return _LIST.FindAll(Function(x) x.Nendo = nendo AndAlso x.TestCd = testCd)
        End Function
    End Class

    ''' <summary>
    ''' A test page: the unit it tests.
    ''' </summary>
    Public Class FX_PAGE
        ''' <summary>(stub) year</summary>
        Friend Property Nendo As Integer
        ''' <summary>(stub) test</summary>
        Friend Property TestCd As String = String.Empty
        ''' <summary>(stub) page order</summary>
        Friend Property PageNo As Integer
        Public Property TangenCd As String = String.Empty
    End Class

#End Region

#Region "Units, goals, viewpoints"

    ''' <summary>
    ''' Catalogue units (table FX_TANGEN).
    ''' </summary>
    Public Class LIST_FX_TANGEN
        Private _LIST As New List(Of FX_TANGEN)

        Friend Sub New(ByVal db As ComLib.DB.clsDB)
            Dim sql As String = "SELECT Nendo, TangenCd, TangenNm, TangenKbn, Jisuu, JisakuFlg, Nerai, TaidoFlg FROM FX_TANGEN ORDER BY Nendo, TangenCd"
            For Each dr As DataRow In db.Fill(sql).Rows
                Dim DAT As New FX_TANGEN
                DAT.Nendo = ComShare.clsUtil.gfncNullDefInt(dr("Nendo").ToString)
                DAT.TangenCd = dr("TangenCd").ToString
                DAT.TangenNm = dr("TangenNm").ToString
                DAT.TangenKbn = ComShare.clsUtil.gfncNullDefInt(dr("TangenKbn").ToString)
                DAT.Jisuu = ComShare.clsUtil.gfncNullDefDec(dr("Jisuu").ToString)
                DAT.JisakuFlg = ComShare.clsUtil.gfncNullDefInt(dr("JisakuFlg").ToString)
                DAT.Nerai = dr("Nerai").ToString
                DAT.TaidoFlg = ComShare.clsUtil.gfncNullDefInt(dr("TaidoFlg").ToString)
                _LIST.Add(DAT)
            Next
        End Sub

        ''' <summary>
        ''' A unit by code. On a miss a blank FX_TANGEN (TangenCd ""), never Nothing.
        ''' </summary>
        Public Function FindData(ByVal nendo As Integer, ByVal tangenCd As String) As FX_TANGEN
            Dim found As FX_TANGEN = _LIST.Find(Function(x) x.Nendo = nendo AndAlso x.TangenCd = tangenCd)
            If found Is Nothing Then
                found = New FX_TANGEN
            End If
            Return found
        End Function
    End Class

    ''' <summary>
    ''' A catalogue unit.
    ''' </summary>
    Public Class FX_TANGEN
        ''' <summary>(stub) year</summary>
        Friend Property Nendo As Integer
        Public Property TangenCd As String = String.Empty
        Public Property TangenNm As String = String.Empty
        ''' <summary>単元区分 code</summary>
        Public Property TangenKbn As Integer
        Public Property Jisuu As Decimal
        Public Property JisakuFlg As Integer
        Public Property Nerai As String = String.Empty
        Public Property TaidoFlg As Integer
    End Class

    ''' <summary>
    ''' Unit goals (table FX_MEATE). A goal's TangenCd is the code of a catalogue unit or of a
    ''' textbook unit.
    ''' </summary>
    Public Class LIST_FX_MEATE
        Private _LIST As New List(Of FX_MEATE)
        Private _MeateDic As New Dictionary(Of String, List(Of FX_MEATE))

        ''' <summary>
        ''' Reads every goal; MeateDic holds those of the year in force (G_Nendo) when it is built.
        ''' </summary>
        Friend Sub New(ByVal db As ComLib.DB.clsDB)
            Dim sql As String = "SELECT Nendo, TangenCd, RenNo, Meate FROM FX_MEATE ORDER BY Nendo, TangenCd, RenNo"
            For Each dr As DataRow In db.Fill(sql).Rows
                Dim DAT As New FX_MEATE
                DAT.Nendo = ComShare.clsUtil.gfncNullDefInt(dr("Nendo").ToString)
                DAT.TangenCd = dr("TangenCd").ToString
                DAT.RenNo = ComShare.clsUtil.gfncNullDefInt(dr("RenNo").ToString)
                DAT.Meate = dr("Meate").ToString
                _LIST.Add(DAT)

                If DAT.Nendo = ComShare.GL.clsGlobal.G_Nendo Then
                    If Not _MeateDic.ContainsKey(DAT.TangenCd) Then
                        _MeateDic.Add(DAT.TangenCd, New List(Of FX_MEATE))
                    End If
                    _MeateDic(DAT.TangenCd).Add(DAT)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Goals by unit code, each list in RenNo order.
        ''' </summary>
        Public ReadOnly Property MeateDic As Dictionary(Of String, List(Of FX_MEATE))
            Get
                Return _MeateDic
            End Get
        End Property

        ''' <summary>
        ''' The goals of a unit, in RenNo order.
        ''' </summary>
        Public Function FindList(ByVal nendo As Integer, ByVal tangenCd As String) As List(Of FX_MEATE)
            Return _LIST.FindAll(Function(x) x.Nendo = nendo AndAlso x.TangenCd = tangenCd)
        End Function
    End Class

    ''' <summary>
    ''' A unit goal (めあて).
    ''' </summary>
    Public Class FX_MEATE
        ''' <summary>(stub) year</summary>
        Friend Property Nendo As Integer
        ''' <summary>(stub) unit</summary>
        Friend Property TangenCd As String = String.Empty
        ''' <summary>(stub) order</summary>
        Friend Property RenNo As Integer
        Public Property Meate As String = String.Empty
    End Class

    ''' <summary>
    ''' Viewpoints of the units (table FX_KANTEN).
    ''' </summary>
    Public Class LIST_FX_KANTEN
        Private _LIST As New List(Of FX_KANTEN)

        Friend Sub New(ByVal db As ComLib.DB.clsDB)
            Dim sql As String = "SELECT Nendo, TangenCd, PKantenCd, CKantenCd, Nyujun, Haiten FROM FX_KANTEN ORDER BY Nendo, TangenCd, Nyujun"
            For Each dr As DataRow In db.Fill(sql).Rows
                Dim DAT As New FX_KANTEN
                DAT.Nendo = ComShare.clsUtil.gfncNullDefInt(dr("Nendo").ToString)
                DAT.TangenCd = dr("TangenCd").ToString
                DAT.PKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("PKantenCd").ToString)
                DAT.CKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("CKantenCd").ToString)
                DAT.KantenCd = ComShare.clsUtil.GetKanten(DAT.PKantenCd, DAT.CKantenCd)
                DAT.Nyujun = ComShare.clsUtil.gfncNullDefInt(dr("Nyujun").ToString)
                DAT.Haiten = ComShare.clsUtil.gfncNullDefInt(dr("Haiten").ToString)
                _LIST.Add(DAT)
            Next
        End Sub

        ''' <summary>
        ''' The viewpoints of a unit, in input order (Nyujun).
        ''' </summary>
        Public Function FindList(ByVal nendo As Integer, ByVal tangenCd As String) As List(Of FX_KANTEN)
            Return _LIST.FindAll(Function(x) x.Nendo = nendo AndAlso x.TangenCd = tangenCd)
        End Function
    End Class

    ''' <summary>
    ''' A viewpoint of a unit.
    ''' </summary>
    Public Class FX_KANTEN
        ''' <summary>(stub) year</summary>
        Friend Property Nendo As Integer
        ''' <summary>(stub) unit</summary>
        Friend Property TangenCd As String = String.Empty
        ''' <summary>packed code, clsUtil.GetKanten(PKantenCd, CKantenCd)</summary>
        Public Property KantenCd As Integer
        Public Property PKantenCd As Integer
        Public Property CKantenCd As Integer
        Public Property Nyujun As Integer
        Public Property Haiten As Integer
    End Class

#End Region

#Region "Textbook units"

    ''' <summary>
    ''' Textbook units of one grade (table FX_KYOKASHO_TANGEN, with the moral-education content
    ''' ids of each unit from FX_KYOKASHO_DOTOKU), in DefaultSort order.
    ''' </summary>
    Public Class LIST_FX_KYOKASHO_TANGEN
        Inherits List(Of FX_KYOKASHO_TANGEN)

        Friend Sub New(ByVal db As ComLib.DB.clsDB, ByVal nen As Integer)
            Dim sql As String = "SELECT KyokashoTangenCd, SubjectCd, Nen, JunkyoCd, TangenNm, DefaultJisuu, DefaultSort FROM FX_KYOKASHO_TANGEN" &
                                " WHERE Nen = @p0 ORDER BY SubjectCd, JunkyoCd, DefaultSort, KyokashoTangenCd"
            For Each dr As DataRow In db.Fill(sql, nen).Rows
                Dim DAT As New FX_KYOKASHO_TANGEN
                DAT.KyokashoTangenCd = dr("KyokashoTangenCd").ToString
                DAT.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString)
                DAT.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                DAT.JunkyoCd = dr("JunkyoCd").ToString
                DAT.TangenNm = dr("TangenNm").ToString
                DAT.DefaultJisuu = ComShare.clsUtil.gfncNullDefDec(dr("DefaultJisuu").ToString)
                DAT.DefaultSort = ComShare.clsUtil.gfncNullDefInt(dr("DefaultSort").ToString)
                Me.Add(DAT)
            Next

            sql = "SELECT KyokashoTangenCd, DotokuId FROM FX_KYOKASHO_DOTOKU ORDER BY KyokashoTangenCd, DotokuId"
            For Each dr As DataRow In db.Fill(sql).Rows
                Dim code As String = dr("KyokashoTangenCd").ToString
                Dim DAT As FX_KYOKASHO_TANGEN = Pickup(code)
                If DAT IsNot Nothing Then
                    DAT.DotokuList.Add(ComShare.clsUtil.gfncNullDefInt(dr("DotokuId").ToString))
                End If
            Next
        End Sub

        ''' <summary>
        ''' A textbook unit by code; Nothing on a miss.
        ''' </summary>
        Public Function Pickup(ByVal kyokashoTangenCd As String) As FX_KYOKASHO_TANGEN
            Return Me.Find(Function(x) x.KyokashoTangenCd = kyokashoTangenCd)
        End Function
    End Class

    ''' <summary>
    ''' A textbook unit.
    ''' </summary>
    Public Class FX_KYOKASHO_TANGEN
        Public Property SubjectCd As Integer
        Public Property Nen As Integer
        Public Property JunkyoCd As String = String.Empty
        Public Property KyokashoTangenCd As String = String.Empty
        Public Property TangenNm As String = String.Empty
        Public Property DefaultJisuu As Decimal
        Public Property DefaultSort As Integer

        Friend ReadOnly DotokuList As New List(Of Integer)

        ''' <summary>
        ''' The moral-education content ids linked to the unit, ascending (a new list each call).
        ''' </summary>
        Public Function GetDotokuList() As List(Of Integer)
            Return New List(Of Integer)(DotokuList)
        End Function
    End Class

#End Region

#Region "Diagnosis"

    ''' <summary>
    ''' Diagnosis ids of the tests (table FX_SINDAN_KAN_ID).
    ''' </summary>
    Public Class LIST_FX_SINDAN_KAN_ID
        Private _LIST As New List(Of FX_SINDAN_KAN_ID)

        Friend Sub New(ByVal db As ComLib.DB.clsDB)
            Dim sql As String = "SELECT Nendo, TestCd, KantenCd, Hyoka, SindanId FROM FX_SINDAN_KAN_ID ORDER BY Nendo, TestCd, KantenCd, Hyoka"
            For Each dr As DataRow In db.Fill(sql).Rows
                Dim DAT As New FX_SINDAN_KAN_ID
                DAT.Nendo = ComShare.clsUtil.gfncNullDefInt(dr("Nendo").ToString)
                DAT.TestCd = dr("TestCd").ToString
                DAT.KantenCd = ComShare.clsUtil.gfncNullDefInt(dr("KantenCd").ToString)
                DAT.Hyoka = dr("Hyoka").ToString
                DAT.SindanId = dr("SindanId").ToString
                _LIST.Add(DAT)
            Next
        End Sub

        ''' <summary>
        ''' The diagnosis ids of a test, by viewpoint and mark.
        ''' </summary>
        Public Function FindList(ByVal nendo As Integer, ByVal testCd As String) As List(Of FX_SINDAN_KAN_ID)
            Return _LIST.FindAll(Function(x) x.Nendo = nendo AndAlso x.TestCd = testCd)
        End Function
    End Class

    ''' <summary>
    ''' The diagnosis for one viewpoint and mark of a test.
    ''' </summary>
    Public Class FX_SINDAN_KAN_ID
        ''' <summary>(stub) year</summary>
        Friend Property Nendo As Integer
        Public Property SindanId As String = String.Empty
        Public Property TestCd As String = String.Empty
        Public Property KantenCd As Integer
        ''' <summary>mark (A/B/C…)</summary>
        Public Property Hyoka As String = String.Empty
    End Class

    ''' <summary>
    ''' Diagnosis sentences (table FX_SINDAN_KAN_COMENT).
    ''' </summary>
    Public Class LIST_FX_SINDAN_KAN_COMENT
        Private _LIST As New List(Of FX_SINDAN_KAN_COMENT)

        Friend Sub New(ByVal db As ComLib.DB.clsDB)
            Dim sql As String = "SELECT Nendo, SindanId, Sindanbun FROM FX_SINDAN_KAN_COMENT ORDER BY Nendo, SindanId"
            For Each dr As DataRow In db.Fill(sql).Rows
                Dim DAT As New FX_SINDAN_KAN_COMENT
                DAT.Nendo = ComShare.clsUtil.gfncNullDefInt(dr("Nendo").ToString)
                DAT.SindanId = dr("SindanId").ToString
                DAT.Sindanbun = dr("Sindanbun").ToString
                _LIST.Add(DAT)
            Next
        End Sub

        ''' <summary>
        ''' The sentence of a diagnosis id. On a miss a blank object whose SindanId is "", never
        ''' Nothing.
        ''' </summary>
        Public Function FindData(ByVal nendo As Integer, ByVal sindanId As String) As FX_SINDAN_KAN_COMENT
            Dim found As FX_SINDAN_KAN_COMENT = _LIST.Find(Function(x) x.Nendo = nendo AndAlso x.SindanId = sindanId)
            If found Is Nothing Then
                found = New FX_SINDAN_KAN_COMENT
            End If
            Return found
        End Function
    End Class

    ''' <summary>
    ''' A diagnosis sentence.
    ''' </summary>
    Public Class FX_SINDAN_KAN_COMENT
        ''' <summary>(stub) year</summary>
        Friend Property Nendo As Integer
        Public Property SindanId As String = String.Empty
        Public Property Sindanbun As String = String.Empty
    End Class

#End Region

#Region "Lists the caller builds (New LIST_FX_…(db) on the catalogue connection)"

    ''' <summary>
    ''' Moral-education viewpoints (table FX_DOTOKU_KANTEN), in RenNo order.
    ''' </summary>
    Public Class LIST_FX_DOTOKU_KANTEN
        Public Property LIST As New List(Of FX_DOTOKU_KANTEN)

        Public Sub New(ByVal db As ComLib.DB.clsDB)
            Dim sql As String = "SELECT RenNo, KantenNm FROM FX_DOTOKU_KANTEN ORDER BY RenNo"
            For Each dr As DataRow In db.Fill(sql).Rows
                Dim DAT As New FX_DOTOKU_KANTEN
                DAT.RenNo = ComShare.clsUtil.gfncNullDefInt(dr("RenNo").ToString)
                DAT.KantenNm = dr("KantenNm").ToString
                LIST.Add(DAT)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A moral-education viewpoint.
    ''' </summary>
    Public Class FX_DOTOKU_KANTEN
        Public Property RenNo As Integer
        Public Property KantenNm As String = String.Empty
    End Class

    ''' <summary>
    ''' Evaluation wording per grade, subject and viewpoint (table FX_HYOKA).
    ''' </summary>
    Public Class LIST_FX_HYOKA
        Private _LIST As New List(Of FX_HYOKA)

        Public Sub New(ByVal db As ComLib.DB.clsDB)
            Dim sql As String = "SELECT Nen, SubjectCd, KantenCd, KantenNm FROM FX_HYOKA ORDER BY Nen, SubjectCd, KantenCd"
            For Each dr As DataRow In db.Fill(sql).Rows
                Dim DAT As New FX_HYOKA
                DAT.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString)
                DAT.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString)
                DAT.KantenCd = ComShare.clsUtil.gfncNullDefInt(dr("KantenCd").ToString)
                DAT.KantenNm = dr("KantenNm").ToString
                _LIST.Add(DAT)
            Next
        End Sub

        ''' <summary>
        ''' The wording of a viewpoint. On a miss a blank FX_HYOKA (KantenNm ""), never Nothing.
        ''' </summary>
        Public Function FindData(ByVal nen As Integer, ByVal subjectCd As Integer, ByVal kantenCd As Integer) As FX_HYOKA
            Dim found As FX_HYOKA = _LIST.Find(Function(x) x.Nen = nen AndAlso x.SubjectCd = subjectCd AndAlso x.KantenCd = kantenCd)
            If found Is Nothing Then
                found = New FX_HYOKA
            End If
            Return found
        End Function
    End Class

    ''' <summary>
    ''' The evaluation wording of a viewpoint.
    ''' </summary>
    Public Class FX_HYOKA
        ''' <summary>(stub) grade</summary>
        Friend Property Nen As Integer
        ''' <summary>(stub) subject</summary>
        Friend Property SubjectCd As Integer
        ''' <summary>(stub) viewpoint</summary>
        Friend Property KantenCd As Integer
        Public Property KantenNm As String = String.Empty
    End Class

    ''' <summary>
    ''' Auxiliary items of the units (table FX_KANTEN_HOJO).
    ''' </summary>
    Public Class LIST_FX_KANTEN_HOJO
        Private _LIST As New List(Of FX_KANTEN_HOJO)

        Public Sub New(ByVal db As ComLib.DB.clsDB)
            Dim sql As String = "SELECT Nendo, TangenCd, RenNo, Komoku, UseTest, PKantenCd, CKantenCd FROM FX_KANTEN_HOJO ORDER BY Nendo, TangenCd, RenNo"
            For Each dr As DataRow In db.Fill(sql).Rows
                Dim DAT As New FX_KANTEN_HOJO
                DAT.Nendo = ComShare.clsUtil.gfncNullDefInt(dr("Nendo").ToString)
                DAT.TangenCd = dr("TangenCd").ToString
                DAT.RenNo = ComShare.clsUtil.gfncNullDefInt(dr("RenNo").ToString)
                DAT.Komoku = dr("Komoku").ToString
                DAT.UseTest = ComShare.clsUtil.gfncNullDefInt(dr("UseTest").ToString)
                DAT.PKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("PKantenCd").ToString)
                DAT.CKantenCd = ComShare.clsUtil.gfncNullDefInt(dr("CKantenCd").ToString)
                _LIST.Add(DAT)
            Next
        End Sub

        ''' <summary>
        ''' The auxiliary items of a unit, in RenNo order.
        ''' </summary>
        Public Function FindList(ByVal nendo As Integer, ByVal tangenCd As String) As List(Of FX_KANTEN_HOJO)
            Return _LIST.FindAll(Function(x) x.Nendo = nendo AndAlso x.TangenCd = tangenCd)
        End Function
    End Class

    ''' <summary>
    ''' An auxiliary item of a unit.
    ''' </summary>
    Public Class FX_KANTEN_HOJO
        ''' <summary>(stub) year</summary>
        Friend Property Nendo As Integer
        ''' <summary>(stub) unit</summary>
        Friend Property TangenCd As String = String.Empty
        Public Property RenNo As Integer
        Public Property Komoku As String = String.Empty
        Public Property UseTest As Integer
        Public Property PKantenCd As Integer
        Public Property CKantenCd As Integer
    End Class

    ''' <summary>
    ''' Small questions (小設問) of the units (table FX_SYOSETSUMON).
    ''' </summary>
    Public Class LIST_FX_SYOSETSUMON
        Private _LIST As New List(Of FX_SYOSETSUMON)

        Public Sub New(ByVal db As ComLib.DB.clsDB)
            Dim sql As String = "SELECT Nendo, TangenCd, RenNo, KantenCd, Haiten FROM FX_SYOSETSUMON ORDER BY Nendo, TangenCd, RenNo"
            For Each dr As DataRow In db.Fill(sql).Rows
                Dim DAT As New FX_SYOSETSUMON
                DAT.Nendo = ComShare.clsUtil.gfncNullDefInt(dr("Nendo").ToString)
                DAT.TangenCd = dr("TangenCd").ToString
                DAT.RenNo = ComShare.clsUtil.gfncNullDefInt(dr("RenNo").ToString)
                DAT.KantenCd = ComShare.clsUtil.gfncNullDefInt(dr("KantenCd").ToString)
                DAT.Haiten = ComShare.clsUtil.gfncNullDefInt(dr("Haiten").ToString)
                _LIST.Add(DAT)
            Next
        End Sub

        ''' <summary>
        ''' The questions of a unit, in RenNo order.
        ''' </summary>
        Public Function FindList(ByVal nendo As Integer, ByVal tangenCd As String) As List(Of FX_SYOSETSUMON)
            Return _LIST.FindAll(Function(x) x.Nendo = nendo AndAlso x.TangenCd = tangenCd)
        End Function
    End Class

    ''' <summary>
    ''' A small question of a unit.
    ''' </summary>
    Public Class FX_SYOSETSUMON
        ''' <summary>(stub) year</summary>
        Friend Property Nendo As Integer
        ''' <summary>(stub) unit</summary>
        Friend Property TangenCd As String = String.Empty
        ''' <summary>(stub) question number</summary>
        Friend Property RenNo As Integer
        Public Property KantenCd As Integer
        Public Property Haiten As Integer
    End Class

#End Region

End Namespace
