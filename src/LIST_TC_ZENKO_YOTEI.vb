''' <summary>
''' TC_ZENKO_YOTEIリストクラス
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_ZENKO_YOTEI
    Inherits List(Of TC_YOTEI)
    ''' <summary>
    ''' 年
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property dt As Date
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmDt As Date)
        ' Seven slots, indexes 0 to 6, start empty so every method below can read Me(0) through
        ' Me(6) directly; a slot stays Nothing until a caller assigns it, and an index outside 0
        ' to 6 throws from the list indexer.
        For i As Integer = 0 To 6
            Me.Add(Nothing)
        Next
        ' dt supplies the date string written into every combined or saved entry, and the weekend
        ' fallback for the holiday flag.
        dt = prmDt
    End Sub
    ''' <summary>
    ''' 休日であればTrue休日でない場合False
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsHoliday(ByVal intNen As Integer) As Boolean
        Dim bolRet As Boolean = False
        ' This grade's own entry is checked first, then slot 0. With neither, Saturday and Sunday
        ' count as holidays.
        If Me(intNen) Is Nothing Then
            If Me(0) Is Nothing = False Then
                ' Only a flag of exactly 1 counts as a holiday; any other value, such as 0 or 2,
                ' gives False.
                bolRet = (Me(0).KyujitsuFlg = 1)
            ElseIf dt.DayOfWeek = DayOfWeek.Saturday OrElse dt.DayOfWeek = DayOfWeek.Sunday Then
                bolRet = True
            Else
                bolRet = False
            End If
        Else
            If Me(intNen).KyujitsuFlg = 1 Then
                bolRet = True
            Else
                bolRet = False
            End If
        End If
        Return bolRet
    End Function
    ''' <summary>
    ''' 予定の取得
    ''' </summary>
    ''' <param name="intNen">対象年</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Yotei(ByVal intNen As Integer) As String
        If Me(intNen) Is Nothing Then
            Return String.Empty
        End If
        Return Me(intNen).Yotei
    End Function
    ''' <summary>
    ''' 予定が存在するかを返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HaveYotei() As Boolean
        ' Only presence is tested: an entry whose Yotei text is empty still makes this return
        ' True.
        For i As Integer = 0 To 6
            If Not Me(i) Is Nothing Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' 予定が存在するかを返す
    ''' </summary>
    ''' <param name="intNen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HaveYotei(ByVal intNen As Integer) As Boolean
        ' Slot 0 is always checked alongside the requested index, so HaveYotei(3) is True when
        ' only slot 0 holds an entry; with intNen = 0, slot 0 is simply checked twice.
        For Each i As Integer In {0, intNen}
            If Not Me(i) Is Nothing Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' 指定年の予定を連結して返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function 連結() As TC_YOTEI
        Dim 有 As New TC_YOTEI
        有.datDate = dt.ToString("yyyyMMdd")
        ' The holiday flag here comes from slot 0 alone, or from the weekend fallback when slot 0
        ' is empty; flags on slots 1 to 6 are ignored.
        If Me(0) Is Nothing Then
            If dt.DayOfWeek = DayOfWeek.Saturday OrElse dt.DayOfWeek = DayOfWeek.Sunday Then
                '授業日で休日だったら休日にする（休日は全寮のみ）
                有.KyujitsuFlg = 1
            Else
                有.KyujitsuFlg = 0
            End If
        Else
            有.KyujitsuFlg = Me(0).KyujitsuFlg
        End If
        ' Text is joined in index order, with slot 0 bare and the others prefixed by their index
        ' label: slot 0 "A" and slot 2 "B" give "A,[2年]B", while slots 3 "C" and 5 "D" alone give
        ' "[3年]C,[5年]D". Entries with empty text add nothing, not even a comma.
        For i As Integer = 0 To 6
            If Me(i) Is Nothing Then
            Else
                If String.IsNullOrEmpty(Me(i).Yotei) = False Then
                    If String.IsNullOrEmpty(有.Yotei) = False Then
                        有.Yotei &= ","
                    End If
                    If i = 0 Then
                        有.Yotei = Me(i).Yotei
                    Else
                        If String.IsNullOrEmpty(Me(i).Yotei) = False Then
                            有.Yotei &= "[" + i.ToString + "年]" + Me(i).Yotei
                        End If
                    End If
                End If
            End If
        Next
        Return 有
    End Function
    ''' <summary>
    ''' 指定の年を連結して返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function 連結(ByVal lstNen As List(Of Integer)) As TC_YOTEI
        Dim 有 As New TC_YOTEI
        有.datDate = dt.ToString("yyyyMMdd")
        If Me(0) Is Nothing Then
            If dt.DayOfWeek = DayOfWeek.Saturday OrElse dt.DayOfWeek = DayOfWeek.Sunday Then
                '授業日で休日だったら休日にする（休日は全寮のみ）
                有.KyujitsuFlg = 1
            Else
                有.KyujitsuFlg = 0
            End If
        Else
            有.KyujitsuFlg = Me(0).KyujitsuFlg
        End If
        ' The joining matches the parameterless overload but is limited to indexes in lstNen: with
        ' lstNen = {2} and slots 0 "A" and 2 "B", the result is "[2年]B". The holiday flag above
        ' still comes from slot 0, whatever the list holds.
        For i As Integer = 0 To 6
            If lstNen.Contains(i) = False Then
                Continue For
            End If
            If Me(i) Is Nothing Then
                Continue For
            End If
            If String.IsNullOrEmpty(Me(i).Yotei) = False Then
                If String.IsNullOrEmpty(有.Yotei) = False Then
                    有.Yotei &= ","
                End If
                If i = 0 Then
                    有.Yotei = Me(i).Yotei
                Else
                    If String.IsNullOrEmpty(Me(i).Yotei) = False Then
                        有.Yotei &= "[" + i.ToString + "年]" + Me(i).Yotei
                    End If
                End If
            End If
        Next
        Return 有
    End Function
    ''' <summary>
    ''' 年＆全指定の予定を連結して返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function 連結(ByVal intNen As Integer) As TC_YOTEI
        Dim 有 As New TC_YOTEI
        有.datDate = dt.ToString("yyyyMMdd")
        ' Unlike the other overloads, the requested index's flag takes precedence over slot 0's,
        ' in the same order IsHoliday uses.
        If Me(intNen) Is Nothing Then
            If Me(0) Is Nothing = False Then
                有.KyujitsuFlg = Me(0).KyujitsuFlg
            Else
                If dt.DayOfWeek = DayOfWeek.Saturday OrElse dt.DayOfWeek = DayOfWeek.Sunday Then
                    '授業日で休日だったら休日にする（休日は全寮のみ）
                    有.KyujitsuFlg = 1
                Else
                    有.KyujitsuFlg = 0
                End If
            End If
        Else
            有.KyujitsuFlg = Me(intNen).KyujitsuFlg
        End If
        ' Slot 0 comes first and no index label is added, so with intNen = 2, slots 0 "A" and 2
        ' "B" give "A,B". The single-element array for intNen = 0 keeps slot 0's text from
        ' appearing twice.
        For Each i As Integer In If(intNen = 0, {0}, {0, intNen})
            If Me(i) Is Nothing Then
                Continue For
            End If
            If String.IsNullOrEmpty(Me(i).Yotei) = False Then
                If String.IsNullOrEmpty(有.Yotei) = False Then
                    有.Yotei &= ","
                End If
                有.Yotei &= Me(i).Yotei
            End If
        Next
        Return 有
    End Function
    ''' <summary>
    ''' リストの内容をDBに反映する
    ''' </summary>
    ''' <param name="DB">開いているDBクラス</param>
    ''' <remarks></remarks>
    Public Sub Update(ByVal DB As ComLib.DB.clsDB)
        ' Each stored entry is changed in place before saving. Owner id, fiscal year from the
        ' global setting, its own index and this list's date overwrite whatever it held, so the
        ' caller need not fill them in. Empty slots are skipped.
        For i As Integer = 0 To 6
            Dim o As TC_YOTEI = Me(i)
            If o Is Nothing Then
                Continue For
            End If
            o.TeacherId = "ZENKO"
            o.Nendo = ComShare.GL.clsGlobal.G_Nendo
            o.Nen = i
            o.datDate = dt.ToString("yyyyMMdd")
            ' The caller supplies an already open DB, and each non-empty slot is saved through its
            ' own call on the entry.
            o.updateM_YOTEI(DB)
        Next
    End Sub
End Class
