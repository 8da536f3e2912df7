Imports System.Windows.Forms
Imports ComTeacher
Imports ComControl
Imports clsGlobal = ComShare.GL.clsGlobal
Imports Xunit

' Grade/class/subject combos, term/month/day combos, special-activity choices.
Public Class ComboTests
    Implements IDisposable

    Private ReadOnly T As New TestDb

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub

    ''' <summary>"value:label" of each item the box shows.</summary>
    Private Shared Function Items(cmb As ComboBox) As String()
        ' Pairs the ValueMember column of each bound DataRowView with its display text, and the &
        ' "" turns a Nothing text into an empty string.
        Return cmb.Items.Cast(Of Object).Select(Function(i) cmb.GetItemText(i) & "").Select(
            Function(txt, n) CType(cmb.Items(n), DataRowView)(cmb.ValueMember).ToString & ":" & txt).ToArray
    End Function

    ''' <summary>
    ''' Teacher T1 has classes C1 (grade 3, class 1, kind 0, subject 3), C2 (grade 5, class 2) and
    ''' C3 (grade 3, class 2, kind 1, subject 1).
    ''' </summary>
    Private Function Login(Optional kbn As Integer = 1, Optional gakisei As Integer = 0) As TC
        Seed.Teacher(T, "T1", "山田", kbn, gakisei)
        Seed.Class(T, "T1", "C1", 3, "1", 0, 3)
        Seed.Class(T, "T1", "C2", 5, "2", 0, 1)
        Seed.Class(T, "T1", "C3", 3, "2", 1, 1)
        Return New TC(T.Db, Seed.Sy(), "T1")
    End Function

    <Fact>
    Public Sub GradeAndClassCombos()
        Dim tc As TC = Login()
        Dim cmb As New ComClassicComboBox
        tc.SetNenCombo(cmb)
        ' Each grade appears once, with 年 added.
        Assert.Equal({"3:3年", "5:5年"}, Items(cmb))
        tc.SetClassCombo(cmb)
        Assert.Equal({"C1:3年1組"}, Items(cmb))
        ' These are Shared globals that stay set after this test.
        clsGlobal.G_ClassKbn = 1
        clsGlobal.G_SubjectCd = 1
        tc.SetSyoClassCombo(cmb)
        ' Only C3 has class kind 1 and subject 1.
        Assert.Equal({"C3:3年2組"}, Items(cmb))
        clsGlobal.G_SubjectCd = 3
        tc.SetSyoClassCombo(cmb)
        Assert.Empty(Items(cmb))
        clsGlobal.G_ClassKbn = 0
        tc.SetSyoClassComboAll(cmb)
        ' The subject name is added in brackets.
        Assert.Equal({"C1:3年1組(算数)"}, Items(cmb))
        tc.SetKumiCombo(0, "5", cmb)
        ' The grade is passed as text, and class C2 of grade 5 shows its kumi, 2.
        Assert.Equal({"C2:2"}, Items(cmb))
        tc.SetKumiCombo(0, "", cmb)
        Assert.Empty(Items(cmb))
        Assert.Throws(Of InvalidCastException)(Sub() tc.SetKumiCombo(0, "x", cmb))
    End Sub

    <Fact>
    Public Sub SubjectCombosFollowGradeAndSpecialistAssignments()
        Dim tc As TC = Login()
        Dim cmb As New ComClassicComboBox
        tc.SetSubjectCombo(cmb)
        ' The plain subject list leaves out 生活 and 道徳.
        Assert.Equal({"1:国語", "2:社会", "3:算数", "4:理科", "6:音楽", "9:体育"}, Items(cmb))
        tc.Set4SubjectCombo(cmb)
        ' The four-subject list adds 道徳 to 国語, 社会, 算数 and 理科.
        Assert.Equal({"1:国語", "2:社会", "3:算数", "4:理科", "10:道徳"}, Items(cmb))
        tc.Set2SubjectCombo(cmb)
        Assert.Equal({"1:国語", "3:算数"}, Items(cmb))
        ' With grade 1 set, 生活 comes in and 社会 and 理科 drop out.
        clsGlobal.G_Nen = 1
        tc.SetSubjectCombo(cmb)
        Assert.Equal({"1:国語", "3:算数", "5:生活", "6:音楽", "9:体育"}, Items(cmb))
    End Sub

    <Fact>
    Public Sub SpecialistSeesOnlyAssignedSubjects()
        Seed.Senka(T, "T1", 3, 3)
        Seed.Senka(T, "T1", 5, 1)
        ' For a kind-2 teacher, only 算数 shows in every list, although subject 1 is also assigned
        ' for grade 5.
        Dim tc As TC = Login(kbn:=2)
        Dim cmb As New ComClassicComboBox
        tc.SetSubjectCombo(cmb)
        Assert.Equal({"3:算数"}, Items(cmb))
        tc.Set4SubjectCombo(cmb)
        Assert.Equal({"3:算数"}, Items(cmb))
        tc.Set2SubjectCombo(cmb)
        Assert.Equal({"3:算数"}, Items(cmb))
    End Sub

    <Fact>
    Public Sub TermCombos()
        Dim tc As TC = Login()
        Dim cmb As New ComClassicComboBox
        tc.SetGakiCombo(cmb)
        ' The names come from the SY term list for the three-term code 0.
        Assert.Equal({"1:１学期", "2:２学期", "3:３学期"}, Items(cmb))
        tc.SetGakiNenCombo(cmb)
        Assert.Equal({"1:１学期", "2:２学期", "3:３学期", "9:年　間"}, Items(cmb))
        tc.SetGakiSelCombo(cmb)
        Assert.Equal({"1:１学期", "2:２学期", "3:３学期", "0:選択単元"}, Items(cmb))
        tc.SetGakiNenSelCombo(cmb)
        Assert.Equal({"1:１学期", "2:２学期", "3:３学期", "9:年　間", "0:選択単元"}, Items(cmb))
        tc.SetGakiSougouCombo(cmb)
        ' 総合, code 9, comes first in this combo.
        Assert.Equal({"9:総　合", "1:１学期", "2:２学期", "3:３学期"}, Items(cmb))
    End Sub

    <Fact>
    Public Sub MonthAndDayCombos()
        Dim tc As TC = Login()
        Dim cmb As New ComClassicComboBox
        ' Values count months from April as 1, and the labels give the year and month in
        ' full-width digits.
        tc.SetMonthCombo(cmb, "1")
        Assert.Equal({"1:２０２４年４月", "2:２０２４年５月", "3:２０２４年６月", "4:２０２４年７月"}, Items(cmb))
        tc.SetMonthCombo(cmb, "3")
        Assert.Equal({"10:２０２５年１月", "11:２０２５年２月", "12:２０２５年３月"}, Items(cmb))
        ' Month 11 is February 2025 with 28 days, and month 1 is April with 30.
        tc.SetDayCombo(cmb, "11")
        Assert.Equal(28, cmb.Items.Count)
        Assert.Equal("28:２８", Items(cmb).Last)
        tc.SetDayCombo(cmb, "1")
        Assert.Equal("30:３０", Items(cmb).Last)
    End Sub

    <Fact>
    Public Sub EmptyUnknownOrReversedRangesGiveNoRows()
        Dim tc As TC = Login()
        Dim cmb As New ComClassicComboBox
        For Each g In {"", "4"}
            tc.SetMonthCombo(cmb, g)
            Assert.Empty(Items(cmb))
        Next
        For Each m In {"", "0", "13"}
            tc.SetDayCombo(cmb, m)
            Assert.Empty(Items(cmb))
        Next
        Assert.Throws(Of InvalidCastException)(Sub() tc.SetMonthCombo(cmb, "x"))
        Assert.Throws(Of InvalidCastException)(Sub() tc.SetDayCombo(cmb, "x"))
        ' A start month after the end month gives no rows.
        tc.D_TC_INFO.F2 = 6 : tc.D_TC_INFO.T2 = 5
        tc.SetMonthCombo(cmb, "2")
        Assert.Empty(Items(cmb))
    End Sub

    <Fact>
    Public Sub TwoTermTeacherTakesTwoTermDefaultsAndOwnBounds()
        Dim tc As TC = Login(gakisei:=1)
        Dim cmb As New ComClassicComboBox
        tc.SetGakiCombo(cmb)
        Assert.Equal({"1:前期", "2:後期"}, Items(cmb))
        tc.SetMonthCombo(cmb, "2")
        ' Term 2 gives months 7 to 12, October to March.
        Assert.Equal(Enumerable.Range(7, 6).Select(Function(i) i.ToString), Items(cmb).Select(Function(s) s.Split(":"c)(0)))
        tc.SetMonthCombo(cmb, "3")
        Assert.Empty(Items(cmb))
        ' The profile's own bounds replace the defaults, so months 2 and 3 are May and June.
        tc.D_TC_INFO.F1 = 2 : tc.D_TC_INFO.T1 = 3
        tc.SetMonthCombo(cmb, "1")
        Assert.Equal({"2:２０２４年５月", "3:２０２４年６月"}, Items(cmb))
    End Sub

    <Fact>
    Public Sub ItemChoicesKeepNonEmptyValuesAndAddTheCurrentOne()
        Seed.Teacher(T, "T1", "山田", 1)
        T.Exec("INSERT INTO M_KOMOKU VALUES ('T1', 1, '係', 'J係', 'C係', '遠足')")
        ' This row is empty in every column and is left out of every list.
        T.Exec("INSERT INTO M_KOMOKU VALUES ('T1', 2, '', '', '', '')")
        T.Exec("INSERT INTO M_KOMOKU VALUES ('T1', 3, '委員会', 'J委員会', 'C委員会', '運動会')")
        Dim tc As New TC(T.Db, Seed.Sy(), "T1")
        Dim arrays As ArrayForm() = {AddressOf tc.SetGkatsuCombo, AddressOf tc.SetJkatsuCombo, AddressOf tc.SetCkatsuCombo, AddressOf tc.SetGyojiCombo}
        Dim combos As ComboForm() = {AddressOf tc.SetGkatsuCombo, AddressOf tc.SetJkatsuCombo, AddressOf tc.SetCkatsuCombo, AddressOf tc.SetGyojiCombo}
        Dim expect = {({"係", "委員会"}), ({"J係", "J委員会"}), ({"C係", "C委員会"}), ({"遠足", "運動会"})}
        For k As Integer = 0 To 3
            Dim items() As String = Nothing, data() As String = Nothing
            ' A value not in the list is added at the end, and data mirrors items.
            arrays(k)(items, data, "掃除")
            Assert.Equal(expect(k).Concat({"掃除"}), items)
            Assert.Equal(items, data)
            ' A value already in the list is not added again.
            arrays(k)(items, data, expect(k)(1))
            Assert.Equal(expect(k), items)
            arrays(k)(items, data, "")
            Assert.Equal(expect(k), items)

            Dim cmb As New ComClassicComboBox2
            combos(k)(cmb, expect(k)(1))
            Assert.Equal(1, cmb.SelectedIndex)
            ' An unknown value is added as the third item and selected.
            combos(k)(cmb, "掃除")
            Assert.Equal(2, cmb.SelectedIndex)
            Assert.Equal("掃除", cmb.Text)
            ' Each call rebuilds the items, so the earlier 掃除 is gone, and an empty value selects
            ' nothing.
            combos(k)(cmb, "")
            Assert.Equal(2, cmb.Items.Count)
            Assert.Equal("", cmb.Text)
        Next
    End Sub

    Private Delegate Sub ArrayForm(ByRef items() As String, ByRef data() As String, value As String)
    Private Delegate Sub ComboForm(ByRef cmb As ComClassicComboBox2, value As String)
End Class
