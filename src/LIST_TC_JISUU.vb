' Holds one decimal hour count per slot: two slots when the first period's Gakisei is 0, three
' otherwise. The slots are filled from a looked-up SY_JISUU record, zero-filled when none is
' found, or copied from a given JD_JISUU. SetGaki then takes hours from the first positive slot
' for a TC_KYOUKASHO_TANGEN.
Option Strict On
Option Explicit On

''' <summary>
''' 講師時数のリスト
''' </summary>
Public Class LIST_TC_JISUU
    Inherits List(Of Decimal)

    Private _Gakisei As Integer             ' １年は0　２年以降は１

    ''' <summary>
    ''' 既存データ有り
    ''' </summary>
    ''' <param name="TCN">TC基本クラス</param>
    ''' <param name="intNen">学年コード</param>
    ''' <param name="intSubjectCd">科目コード</param>
    Public Sub New(ByVal TCN As TCN, ByVal intNen As Integer, ByVal intSubjectCd As Integer)

        _Gakisei = TCN.L_TC_PERIOD.LIST(0).Gakisei

        Dim JSU As ComSys.SY_JISUU
        ' A missing record leaves JSU as Nothing, which the next block handles.
        JSU = ComDB.DBGlobal.G_SY.L_SY_JISUU.FindData(intNen, _Gakisei, intSubjectCd)

        '時数が無かったら
        If JSU Is Nothing Then
            ' Zero slots keep the list length equal to the found-record case.
            If _Gakisei = 0 Then
                Me.Add(0)
                Me.Add(0)
            Else
                Me.Add(0)
                Me.Add(0)
                Me.Add(0)
            End If
            Exit Sub
        End If

        If _Gakisei = 0 Then
            Me.Add(JSU.Default1)
            Me.Add(JSU.Default2)
        Else
            Me.Add(JSU.Default1)
            Me.Add(JSU.Default2)
            Me.Add(JSU.Default3)
        End If
    End Sub

    ''' <summary>
    ''' データ無し
    ''' </summary>
    ''' <param name="TCN">TC基本クラス</param>
    ''' <param name="JSU">既存の時数クラス</param>
    Public Sub New(ByVal TCN As TCN, ByVal JSU As ComClass.JD_JISUU)

        _Gakisei = TCN.L_TC_PERIOD.LIST(0).Gakisei

        If _Gakisei = 0 Then
            Me.Add(JSU.Default1)
            Me.Add(JSU.Default2)
        Else
            Me.Add(JSU.Default1)
            Me.Add(JSU.Default2)
            Me.Add(JSU.Default3)
        End If
    End Sub
    ''' <summary>
    ''' 講師割の開始時数
    ''' </summary>
    ''' <param name="KYO">講師クラス</param>
    Public Sub SetGaki(ByVal KYO As TC_KYOUKASHO_TANGEN)

        ' YS stays -1 when no slot is above zero.
        Dim YS As Integer = -1

        For i As Integer = 0 To Me.Count - 1
            If Me(i) > 0 Then
                YS = i
                Exit For
            End If
        Next

        If YS <> -1 Then
            KYO.Gaki = YS + 1
            ' Example: slots [0,5,3] and Jisuu 7 give YS=1 and Gaki=2; since 5<7, slot 2 becomes
            ' 3-2=1 and slot 1 becomes 0, giving [0,0,1].
            If Me(YS) >= KYO.Jisuu Then
                Me(YS) -= KYO.Jisuu
            Else
                ' On the last slot the shortfall is dropped instead of carried.
                If YS < Me.Count - 1 Then
                    Dim S As Decimal = KYO.Jisuu - Me(YS)
                    Me(YS + 1) -= S
                End If
                Me(YS) = 0
            End If
        Else
            ' With no positive slot, Gaki is the number of the last slot.
            KYO.Gaki = Me.Count
        End If
    End Sub
End Class
