''' <summary>
''' Turns two TC_PRINT_DEFAULT objects into typed settings for printing the annual teaching plan.
''' 印刷情報 holds on/off flags, free-text items and a month range in its S-numbered string members, and
''' 科目情報 holds one on/off string per subject index. Boolean properties read only "1" as True and
''' write "1" or "0" back, string properties pass text through unchanged, and the month properties
''' convert between text and Integer. Both objects must be assigned before any property is touched,
''' and Update hands the same DB to 印刷情報 first and then to 科目情報.
''' </summary>
Public Class TC_年間指導計画印刷情報

#Region "オブジェクト"

    ''' <summary>
    ''' 印刷情報クラス
    ''' </summary>
    Public Property 印刷情報 As TC_PRINT_DEFAULT
    ''' <summary>
    ''' 科目情報クラス
    ''' </summary>
    Public Property 科目情報 As TC_PRINT_DEFAULT

#End Region

#Region "情報"

    ''' <summary>
    ''' 日付
    ''' </summary>
    Public Property 印刷日 As Boolean
        Get
            ' Only the exact text "1" reads as True, so "0", an empty string or Nothing all read
            ' as False, because a VB string comparison treats Nothing as an empty string.
            If 印刷情報.S01 = "1" Then
                Return True
            End If
            Return False
        End Get
        Set(value As Boolean)
            If value = True Then
                印刷情報.S01 = "1"
            Else
                印刷情報.S01 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 道徳内容
    ''' </summary>
    Public Property 道徳内容項目() As Boolean
        Get
            If 印刷情報.S02 = "1" Then
                Return True
            End If
            Return False
        End Get
        Set(Value As Boolean)
            If Value = True Then
                印刷情報.S02 = "1"
            Else
                印刷情報.S02 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' カテゴリー色付け
    ''' </summary>
    Public Property カテゴリー色付け() As Boolean
        Get
            If 印刷情報.S03 = "1" Then
                Return True
            End If
            Return False
        End Get
        Set(Value As Boolean)
            If Value = True Then
                印刷情報.S03 = "1"
            Else
                印刷情報.S03 = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' 重点課題1
    ''' </summary>
    Public Property 重点課題1() As String
        Get
            Return Me.印刷情報.S04
        End Get
        Set(Value As String)
            Me.印刷情報.S04 = Value
        End Set
    End Property

    ''' <summary>
    ''' 重点課題2
    ''' </summary>
    Public Property 重点課題2() As String
        Get
            Return Me.印刷情報.S05
        End Get
        Set(Value As String)
            Me.印刷情報.S05 = Value
        End Set
    End Property

    ''' <summary>
    ''' 重点課題3
    ''' </summary>
    Public Property 重点課題3() As String
        Get
            Return Me.印刷情報.S06
        End Get
        Set(Value As String)
            Me.印刷情報.S06 = Value
        End Set
    End Property

    ''' <summary>
    ''' 重点課題4
    ''' </summary>
    Public Property 重点課題4() As String
        Get
            ' The fourth and fifth items skip S07 and S08, which hold the month range, and
            ' continue at S09 and S10.
            Return Me.印刷情報.S09
        End Get
        Set(Value As String)
            Me.印刷情報.S09 = Value
        End Set
    End Property

    ''' <summary>
    ''' 重点課題5
    ''' </summary>
    Public Property 重点課題5() As String
        Get
            Return Me.印刷情報.S10
        End Get
        Set(Value As String)
            Me.印刷情報.S10 = Value
        End Set
    End Property

    ''' <summary>
    ''' 開始月
    ''' </summary>
    Public Property 開始月() As Integer
        Get
            ' An empty or Nothing S07 reads as 0. Any other text goes through CInt, so a
            ' non-numeric value raises an InvalidCastException on read.
            If String.IsNullOrEmpty(印刷情報.S07) Then
                Return 0
            Else
                Return CInt(印刷情報.S07)
            End If
        End Get
        Set(Value As Integer)
            Me.印刷情報.S07 = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' 終了月
    ''' </summary>
    Public Property 終了月() As Integer
        Get
            ' An unset end month falls back to 11, so when both month fields are empty the range
            ' reads as 0 through 11.
            If String.IsNullOrEmpty(印刷情報.S08) Then
                Return 11
            Else
                Return CInt(印刷情報.S08)
            End If
        End Get
        Set(Value As Integer)
            Me.印刷情報.S08 = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' 科目取得
    ''' </summary>
    Default Public Property 科目(intIndex As Integer) As Boolean
        Get
            ' As the default property, it lets an instance be indexed directly: for example,
            ' info(3) = True stores "1" at index 3 of 科目情報. Valid indexes are whatever 科目情報's own
            ' indexer accepts.
            If 科目情報(intIndex) = "1" Then
                Return True
            End If
            Return False
        End Get
        Set(value As Boolean)
            If value = True Then
                科目情報(intIndex) = "1"
            Else
                科目情報(intIndex) = "0"
            End If
        End Set
    End Property

#End Region

#Region "メソッド"

    ''' <summary>
    ''' 全体を更新
    ''' </summary>
    Sub Update(DB As ComLib.DB.clsDB)

        'メイン
        印刷情報.updateM_PRINT_DEFAULT(DB)

        '科目
        科目情報.updateM_PRINT_DEFAULT(DB)

    End Sub

#End Region

End Class
