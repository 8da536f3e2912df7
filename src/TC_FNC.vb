Option Strict On
Option Explicit On

''' <summary>
''' Holds one teacher's settings for one grade as a single row of M_SENSEI_FNC. Each setting is a
''' change-tracked property. The chart methods turn the comma lists into ordered, filtered code
''' arrays, and updateM_SENSEI_FNC uses the three flags to pick exactly one of insert, update or
''' delete.
''' </summary>
Public Class TC_FNC
    ''' <summary>
    ''' The constructor is empty, so a new instance has only the field defaults: every setting at
    ''' its declared default, AddFlg 1, ModFlg -1 and DelFlg -1. Unless AddFlg is changed, saving a
    ''' new instance issues an INSERT.
    ''' </summary>
    Public Sub New()

    End Sub

    '------------------------------------------------------------------------------- 
    '   フィールド内容
    '------------------------------------------------------------------------------- 
    Public Property TeacherId As String = String.Empty
    ''' <summary>
    ''' Nen and TeacherId are two of the three key columns in INSERT, UPDATE and DELETE. Nen has no
    ''' change tracking, so changing it on a loaded instance makes the next UPDATE or DELETE target
    ''' the row for the new Nen, not the row it was read from. If Nen is never set, -1 is written.
    ''' </summary>
    Public Property Nen As Integer = -1
    ''' <summary>
    ''' These defaults are the base the change-tracking setters compare against. Assigning a value
    ''' equal to the default leaves ModFlg unchanged. Integer settings start at -1, and
    ''' KamokuLoadFlg starts at 0.
    ''' </summary>
    Private _Mini1Flg As Integer = -1               'キーフラグ
    ''' <summary>
    ''' Like every integer setting except KamokuLoadFlg, it starts at -1. Loading any other value
    ''' through the property therefore raises ModFlg.
    ''' </summary>
    Private _Mini2Flg As Integer = -1               'キーフラグ
    ''' <summary>
    ''' The MiniRitsu values are plain integers with no range check. Whatever Integer is assigned is
    ''' kept and written to the column of the same name.
    ''' </summary>
    Private _MiniRitsu1 As Integer = -1             'キーフラグ
    Private _MiniRitsu2 As Integer = -1             'キーフラグ
    ''' <summary>
    ''' Crt1Flg to Crt4Flg are four separate columns. Each appears once in the INSERT column list
    ''' and once in the UPDATE SET list, in the same relative order.
    ''' </summary>
    Private _Crt1Flg As Integer = -1                'キーフラグ
    Private _Crt2Flg As Integer = -1                'キーフラグ
    Private _Crt3Flg As Integer = -1                'キーフラグ
    Private _Crt4Flg As Integer = -1                'キーフラグ
    ''' <summary>
    ''' Kanisindan and KanisindanNen are stored and copied like the other integer settings. No
    ''' method in this class reads them.
    ''' </summary>
    Private _Kanisindan As Integer = -1             'キーフラグ
    Private _KanisindanNen As Integer = -1          'キーフラグ
    ''' <summary>
    ''' The three display strings start as the letters A, B and C rather than empty. Assigning "A"
    ''' to AHyoji on a new instance leaves ModFlg unchanged, while assigning "" marks the instance
    ''' changed.
    ''' </summary>
    Private _AHyoji As String = "A"                 'キーフラグ
    Private _BHyoji As String = "B"                 'キーフラグ
    Private _CHyoji As String = "C"                 'キーフラグ
    ''' <summary>
    ''' Syuseki and AyumiNenkan follow the same -1 default and save path as the other integer
    ''' settings.
    ''' </summary>
    Private _Syuseki As Integer = -1                'キーフラグ
    Private _AyumiNenkan As Integer = -1            'キーフラグ
    ''' <summary>
    ''' Each RaderSort list gives chart codes in display order, and the matching RaderDisp list says
    ''' which of them are shown. The defaults are equal, so every code starts visible. The lists are
    ''' read by splitting on commas and applying CInt to each entry, so a list read by the chart
    ''' methods must be non-empty and hold integers only.
    ''' </summary>
    Private _RaderSort1 As String = "1,2,3,4"       'キーフラグ
    ''' <summary>
    ''' The display list is tested by substring containment, not by position. Its order does not
    ''' affect the chart methods; only the sort list decides output order.
    ''' </summary>
    Private _RaderDisp1 As String = "1,2,3,4"       'キーフラグ
    ''' <summary>
    ''' Set 5 holds the 国語 lists used when blnGengo is False, and set 1 is used when it is True. Set
    ''' 5's default has five codes and skips 4.
    ''' </summary>
    Private _RaderSort5 As String = "1,2,3,5,6"     'キーフラグ
    ''' <summary>
    ''' Because the set 5 display default lacks 4, CheckRaderChartDisp for 国語 with blnGengo False
    ''' and code 4 returns False: "1,2,3,5,6" does not contain "4".
    ''' </summary>
    Private _RaderDisp5 As String = "1,2,3,5,6"     'キーフラグ
    ''' <summary>
    ''' Sets 2, 3 and 4 default to three codes each. Set 2 serves 数学, set 3 serves 英語, and set 4
    ''' serves every subject code that matches none of the Select Case IDs.
    ''' </summary>
    Private _RaderSort2 As String = "1,2,3"         'キーフラグ
    Private _RaderDisp2 As String = "1,2,3"         'キーフラグ
    Private _RaderSort3 As String = "1,2,3"         'キーフラグ
    Private _RaderDisp3 As String = "1,2,3"         'キーフラグ
    Private _RaderSort4 As String = "1,2,3"         'キーフラグ
    Private _RaderDisp4 As String = "1,2,3"         'キーフラグ
    ''' <summary>
    ''' GengoCheck is only stored, copied and saved here. The chart methods take blnGengo as an
    ''' argument and never read this field.
    ''' </summary>
    Private _GengoCheck As Integer = -1             'キーフラグ
    ''' <summary>
    ''' KantenDisp is not consulted by CheckRaderChartDisp. Visibility comes only from the RaderDisp
    ''' lists.
    ''' </summary>
    Private _KantenDisp As Integer = -1            'キーフラグ
    ''' <summary>
    ''' The P lists start empty. The chart methods in this class do not read them; they are only
    ''' saved and copied.
    ''' </summary>
    Private _RaderSortP1 As String = String.Empty   'キーフラグ
    ''' <summary>
    ''' The P display lists start as String.Empty. The save statements send that empty string to
    ''' gfncNullCnvStr like any other list.
    ''' </summary>
    Private _RaderDispP1 As String = String.Empty   'キーフラグ
    Private _RaderSortP3 As String = String.Empty   'キーフラグ
    Private _RaderDispP3 As String = String.Empty   'キーフラグ
    ''' <summary>
    ''' GengoCheckP follows the same -1 default and tracked setter as GengoCheck but is an
    ''' independent column.
    ''' </summary>
    Private _GengoCheckP As Integer = -1             'キーフラグ
    ''' <summary>
    ''' HyokaDisp is an integer setting saved under its own column and not read by this class.
    ''' </summary>
    Private _HyokaDisp As Integer = -1            'キーフラグ
    ''' <summary>
    ''' The three Nenkan flags are separate columns that are written and copied independently.
    ''' Changing one does not change the others.
    ''' </summary>
    Private _NenkanCheckFlg As Integer = -1         'キーフラグ
    Private _NenkanGakusyuFlg As Integer = -1       'キーフラグ
    Private _NenkanSeikatsuFlg As Integer = -1      'キーフラグ
    ''' <summary>
    ''' HojoHyokaFlg and SenkaMode are plain integer settings with the -1 default and no validation.
    ''' </summary>
    Private _HojoHyokaFlg As Integer = -1           'キーフラグ
    Private _SenkaMode As Integer = -1           'キーフラグ
    ''' <summary>
    ''' Each FontControl setting is an integer column with the same name. This class reads none of
    ''' them and only tracks, copies and saves them.
    ''' </summary>
    Private _TokFontControl As Integer = -1              'キーフラグ
    Private _SouFontControl As Integer = -1              'キーフラグ
    Private _GaiFontControl As Integer = -1              'キーフラグ
    Private _SknFontControl As Integer = -1              'キーフラグ
    Private _TksFontControl As Integer = -1              'キーフラグ
    Private _KouFontControl As Integer = -1              'キーフラグ
    ''' <summary>
    ''' The YobFontControl series is numbered 11 to 20 here. Each number is a separate field,
    ''' property, copy line and column in both statements.
    ''' </summary>
    Private _YobFontControl11 As Integer = -1              'キーフラグ
    Private _YobFontControl12 As Integer = -1              'キーフラグ
    Private _YobFontControl13 As Integer = -1              'キーフラグ
    Private _YobFontControl14 As Integer = -1              'キーフラグ
    Private _YobFontControl15 As Integer = -1              'キーフラグ
    Private _YobFontControl16 As Integer = -1              'キーフラグ
    Private _YobFontControl17 As Integer = -1              'キーフラグ
    Private _YobFontControl18 As Integer = -1              'キーフラグ
    Private _YobFontControl19 As Integer = -1              'キーフラグ
    Private _YobFontControl20 As Integer = -1              'キーフラグ
    ''' <summary>
    ''' The last four FontControl settings follow the same pattern as the rest. Adding another one
    ''' means a field, a property, a CopyProperty line and an entry in both the INSERT and UPDATE
    ''' statements.
    ''' </summary>
    Private _GksFontControl As Integer = -1              'キーフラグ
    Private _SyuFontControl As Integer = -1              'キーフラグ
    Private _DtkFontControl As Integer = -1              'キーフラグ
    Private _TkhFontControl As Integer = -1              'キーフラグ
    ''' <summary>
    ''' This is the only setting that starts at 0, so a new instance inserts 0 for it.
    ''' </summary>
    Private _KamokuLoadFlg As Integer = 0           '初期表示

    ''' <summary>
    ''' Starts at 1, so a fresh instance counts as unsaved and updateM_SENSEI_FNC inserts it. It is
    ''' set to 0 after any successful save, including a delete.
    ''' </summary>
    Public Property AddFlg As Integer = 1
    ''' <summary>
    ''' Set to 1 by any property setter that receives a different value, and cleared only by a
    ''' successful save. Loaded values assigned through the properties also set it, because they
    ''' differ from the field defaults. TeacherId and Nen are plain properties and never set it.
    ''' </summary>
    Public Property ModFlg As Integer = -1
    ''' <summary>
    ''' Only the value 1 triggers the delete. It is checked before AddFlg and ModFlg and is never
    ''' reset in this class.
    ''' </summary>
    Public Property DelFlg As Integer = -1

    ''' <summary>
    ''' This property shows the pattern every tracked setting repeats: a getter that returns the
    ''' backing field and a setter that compares, stores and flags.
    ''' </summary>
    Public Property Mini1Flg As Integer
        Get
            ' The getter returns the backing field directly, so reading a setting never touches
            ' ModFlg.
            Return _Mini1Flg
        End Get
        Set(value As Integer)
            ' A change is recorded only when the value differs, so writing the same value back
            ' does not cause an UPDATE on save.
            If value <> _Mini1Flg Then
                ' The field is stored before ModFlg is raised. Nothing else runs between the two
                ' steps, so the flag and the value change together.
                _Mini1Flg = value
                ' The setter never lowers ModFlg. If a value is set to 3 and then back to -1,
                ' ModFlg stays 1 and the next save still issues an UPDATE with the original
                ' values.
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same compare, store and flag pattern as Mini1Flg. Only a differing value raises ModFlg.
    ''' </summary>
    Public Property Mini2Flg As Integer
        Get
            Return _Mini2Flg
        End Get
        Set(value As Integer)
            If value <> _Mini2Flg Then
                _Mini2Flg = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same tracked setter. Because MiniRitsu1 starts at -1, assigning -1 on a new instance is not
    ''' recorded as a change.
    ''' </summary>
    Public Property MiniRitsu1 As Integer
        Get
            Return _MiniRitsu1
        End Get
        Set(value As Integer)
            If value <> _MiniRitsu1 Then
                _MiniRitsu1 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property MiniRitsu2 As Integer
        Get
            Return _MiniRitsu2
        End Get
        Set(value As Integer)
            If value <> _MiniRitsu2 Then
                _MiniRitsu2 = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Crt1Flg uses the same tracked setter. The four Crt properties are independent, and each
    ''' raises the shared ModFlg.
    ''' </summary>
    Public Property Crt1Flg As Integer
        Get
            Return _Crt1Flg
        End Get
        Set(value As Integer)
            If value <> _Crt1Flg Then
                _Crt1Flg = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property Crt2Flg As Integer
        Get
            Return _Crt2Flg
        End Get
        Set(value As Integer)
            If value <> _Crt2Flg Then
                _Crt2Flg = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property Crt3Flg As Integer
        Get
            Return _Crt3Flg
        End Get
        Set(value As Integer)
            If value <> _Crt3Flg Then
                _Crt3Flg = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property Crt4Flg As Integer
        Get
            Return _Crt4Flg
        End Get
        Set(value As Integer)
            If value <> _Crt4Flg Then
                _Crt4Flg = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same tracked setter. Loading Kanisindan from the table raises ModFlg unless the loaded value
    ''' is -1.
    ''' </summary>
    Public Property Kanisindan As Integer
        Get
            Return _Kanisindan
        End Get
        Set(value As Integer)
            If value <> _Kanisindan Then
                _Kanisindan = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property KanisindanNen As Integer
        Get
            Return _KanisindanNen
        End Get
        Set(value As Integer)
            If value <> _KanisindanNen Then
                _KanisindanNen = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' String settings use the same &lt;&gt; test as the integers. Strings are immutable, so
    ''' storing the reference does not link this field to the caller's variable.
    ''' </summary>
    Public Property AHyoji As String
        Get
            Return _AHyoji
        End Get
        Set(value As String)
            ' Nothing and "" compare equal under VB string comparison, but Nothing and "A" do not.
            ' Assigning Nothing here stores Nothing, and that value later reaches gfncNullCnvStr
            ' on save.
            If value <> _AHyoji Then
                _AHyoji = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property BHyoji As String
        Get
            Return _BHyoji
        End Get
        Set(value As String)
            If value <> _BHyoji Then
                _BHyoji = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property CHyoji As String
        Get
            Return _CHyoji
        End Get
        Set(value As String)
            If value <> _CHyoji Then
                _CHyoji = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same tracked setter as the other integers, with a -1 starting value.
    ''' </summary>
    Public Property Syuseki As Integer
        Get
            Return _Syuseki
        End Get
        Set(value As Integer)
            If value <> _Syuseki Then
                _Syuseki = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property AyumiNenkan As Integer
        Get
            Return _AyumiNenkan
        End Get
        Set(value As Integer)
            If value <> _AyumiNenkan Then
                _AyumiNenkan = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter does not check the list format. A value such as "1,,2" is accepted here and fails
    ''' only later, when GetRaderChartSort or GetRaderChartDisplay applies CInt to the empty entry.
    ''' </summary>
    Public Property RaderSort1 As String
        Get
            Return _RaderSort1
        End Get
        Set(value As String)
            ' The comparison is on the whole text, so "1,2,3,4" and "1, 2,3,4" count as different
            ' and raise ModFlg even if they describe the same codes.
            If value <> _RaderSort1 Then
                _RaderSort1 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property RaderDisp1 As String
        Get
            Return _RaderDisp1
        End Get
        Set(value As String)
            If value <> _RaderDisp1 Then
                _RaderDisp1 = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set 5 is read only for 国語 when blnGengo is False, and set 1 when it is True. Changing set 5
    ''' has no effect on charts drawn with blnGengo True.
    ''' </summary>
    Public Property RaderSort5 As String
        Get
            Return _RaderSort5
        End Get
        Set(value As String)
            If value <> _RaderSort5 Then
                _RaderSort5 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property RaderDisp5 As String
        Get
            Return _RaderDisp5
        End Get
        Set(value As String)
            If value <> _RaderDisp5 Then
                _RaderDisp5 = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' RaderSort2 feeds GetRaderChartSort and GetRaderChartDisplay for 数学. Its entries must be
    ''' integers because both methods apply CInt to each one.
    ''' </summary>
    Public Property RaderSort2 As String
        Get
            Return _RaderSort2
        End Get
        Set(value As String)
            If value <> _RaderSort2 Then
                _RaderSort2 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property RaderDisp2 As String
        Get
            Return _RaderDisp2
        End Get
        Set(value As String)
            If value <> _RaderDisp2 Then
                _RaderDisp2 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property RaderSort3 As String
        Get
            Return _RaderSort3
        End Get
        Set(value As String)
            If value <> _RaderSort3 Then
                _RaderSort3 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property RaderDisp3 As String
        Get
            Return _RaderDisp3
        End Get
        Set(value As String)
            If value <> _RaderDisp3 Then
                _RaderDisp3 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property RaderSort4 As String
        Get
            Return _RaderSort4
        End Get
        Set(value As String)
            If value <> _RaderSort4 Then
                _RaderSort4 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property RaderDisp4 As String
        Get
            Return _RaderDisp4
        End Get
        Set(value As String)
            If value <> _RaderDisp4 Then
                _RaderDisp4 = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' GengoCheck has the same tracked setter as the other integer settings and sits in both
    ''' statements between the list columns and KantenDisp.
    ''' </summary>
    Public Property GengoCheck As Integer
        Get
            Return _GengoCheck
        End Get
        Set(value As Integer)
            If value <> _GengoCheck Then
                _GengoCheck = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same tracked setter. KantenDisp is written and copied like the other settings but is not
    ''' read by the chart methods.
    ''' </summary>
    Public Property KantenDisp As Integer
        Get
            Return _KantenDisp
        End Get
        Set(value As Integer)
            If value <> _KantenDisp Then
                _KantenDisp = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' The P lists share the string setter pattern, including the Nothing-equals-empty behaviour
    ''' that the comment inside this setter describes.
    ''' </summary>
    Public Property RaderSortP1 As String
        Get
            Return _RaderSortP1
        End Get
        Set(value As String)
            ' Nothing and "" compare equal under VB string comparison. Assigning Nothing while the
            ' value is empty therefore keeps String.Empty and leaves ModFlg alone.
            If value <> _RaderSortP1 Then
                _RaderSortP1 = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same string setter as RaderSortP1, starting from String.Empty.
    ''' </summary>
    Public Property RaderDispP1 As String
        Get
            Return _RaderDispP1
        End Get
        Set(value As String)
            If value <> _RaderDispP1 Then
                _RaderDispP1 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property RaderSortP3 As String
        Get
            Return _RaderSortP3
        End Get
        Set(value As String)
            If value <> _RaderSortP3 Then
                _RaderSortP3 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property RaderDispP3 As String
        Get
            Return _RaderDispP3
        End Get
        Set(value As String)
            If value <> _RaderDispP3 Then
                _RaderDispP3 = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same tracked integer setter as GengoCheck, with its own backing field.
    ''' </summary>
    Public Property GengoCheckP As Integer
        Get
            Return _GengoCheckP
        End Get
        Set(value As Integer)
            If value <> _GengoCheckP Then
                _GengoCheckP = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same tracked integer setter with a -1 starting value.
    ''' </summary>
    Public Property HyokaDisp As Integer
        Get
            Return _HyokaDisp
        End Get
        Set(value As Integer)
            If value <> _HyokaDisp Then
                _HyokaDisp = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same tracked setter. Each of the three Nenkan flags raises ModFlg on its own.
    ''' </summary>
    Public Property NenkanCheckFlg As Integer
        Get
            Return _NenkanCheckFlg
        End Get
        Set(value As Integer)
            If value <> _NenkanCheckFlg Then
                _NenkanCheckFlg = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property NenkanGakusyuFlg As Integer
        Get
            Return _NenkanGakusyuFlg
        End Get
        Set(value As Integer)
            If value <> _NenkanGakusyuFlg Then
                _NenkanGakusyuFlg = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property NenkanSeikatsuFlg As Integer
        Get
            Return _NenkanSeikatsuFlg
        End Get
        Set(value As Integer)
            If value <> _NenkanSeikatsuFlg Then
                _NenkanSeikatsuFlg = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property HojoHyokaFlg As Integer
        Get
            Return _HojoHyokaFlg
        End Get
        Set(value As Integer)
            If value <> _HojoHyokaFlg Then
                _HojoHyokaFlg = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same tracked setter. Any Integer is accepted, and no allowed set of modes is enforced here.
    ''' </summary>
    Public Property SenkaMode As Integer
        Get
            Return _SenkaMode
        End Get
        Set(value As Integer)
            If value <> _SenkaMode Then
                _SenkaMode = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the first of the FontControl properties, and all of them share this compare, store
    ''' and flag setter.
    ''' </summary>
    Public Property TokFontControl As Integer
        Get
            Return _TokFontControl
        End Get
        Set(value As Integer)
            If value <> _TokFontControl Then
                _TokFontControl = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property SouFontControl As Integer
        Get
            Return _SouFontControl
        End Get
        Set(value As Integer)
            If value <> _SouFontControl Then
                _SouFontControl = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property GaiFontControl As Integer
        Get
            Return _GaiFontControl
        End Get
        Set(value As Integer)
            If value <> _GaiFontControl Then
                _GaiFontControl = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property SknFontControl As Integer
        Get
            Return _SknFontControl
        End Get
        Set(value As Integer)
            If value <> _SknFontControl Then
                _SknFontControl = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property TksFontControl As Integer
        Get
            Return _TksFontControl
        End Get
        Set(value As Integer)
            If value <> _TksFontControl Then
                _TksFontControl = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property KouFontControl As Integer
        Get
            Return _KouFontControl
        End Get
        Set(value As Integer)
            If value <> _KouFontControl Then
                _KouFontControl = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' The YobFontControl properties repeat the same setter, one per number from 11 to 20.
    ''' </summary>
    Public Property YobFontControl11 As Integer
        Get
            Return _YobFontControl11
        End Get
        Set(value As Integer)
            If value <> _YobFontControl11 Then
                _YobFontControl11 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property YobFontControl12 As Integer
        Get
            Return _YobFontControl12
        End Get
        Set(value As Integer)
            If value <> _YobFontControl12 Then
                _YobFontControl12 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property YobFontControl13 As Integer
        Get
            Return _YobFontControl13
        End Get
        Set(value As Integer)
            If value <> _YobFontControl13 Then
                _YobFontControl13 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property YobFontControl14 As Integer
        Get
            Return _YobFontControl14
        End Get
        Set(value As Integer)
            If value <> _YobFontControl14 Then
                _YobFontControl14 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property YobFontControl15 As Integer
        Get
            Return _YobFontControl15
        End Get
        Set(value As Integer)
            If value <> _YobFontControl15 Then
                _YobFontControl15 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property YobFontControl16 As Integer
        Get
            Return _YobFontControl16
        End Get
        Set(value As Integer)
            If value <> _YobFontControl16 Then
                _YobFontControl16 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property YobFontControl17 As Integer
        Get
            Return _YobFontControl17
        End Get
        Set(value As Integer)
            If value <> _YobFontControl17 Then
                _YobFontControl17 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property YobFontControl18 As Integer
        Get
            Return _YobFontControl18
        End Get
        Set(value As Integer)
            If value <> _YobFontControl18 Then
                _YobFontControl18 = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property YobFontControl19 As Integer
        Get
            Return _YobFontControl19
        End Get
        Set(value As Integer)
            If value <> _YobFontControl19 Then
                _YobFontControl19 = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' The last of the numbered YobFontControl properties, with the same setter.
    ''' </summary>
    Public Property YobFontControl20 As Integer
        Get
            Return _YobFontControl20
        End Get
        Set(value As Integer)
            If value <> _YobFontControl20 Then
                _YobFontControl20 = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' The remaining FontControl properties follow the same pattern as those above.
    ''' </summary>
    Public Property GksFontControl As Integer
        Get
            Return _GksFontControl
        End Get
        Set(value As Integer)
            If value <> _GksFontControl Then
                _GksFontControl = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property SyuFontControl As Integer
        Get
            Return _SyuFontControl
        End Get
        Set(value As Integer)
            If value <> _SyuFontControl Then
                _SyuFontControl = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property DtkFontControl As Integer
        Get
            Return _DtkFontControl
        End Get
        Set(value As Integer)
            If value <> _DtkFontControl Then
                _DtkFontControl = value
                ModFlg = 1
            End If
        End Set
    End Property

    Public Property TkhFontControl As Integer
        Get
            Return _TkhFontControl
        End Get
        Set(value As Integer)
            If value <> _TkhFontControl Then
                _TkhFontControl = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' KamokuLoadFlg is the one setting whose default is 0. Assigning 0 to a new instance does not
    ''' raise ModFlg, but assigning -1 does, unlike every other integer setting.
    ''' </summary>
    Public Property KamokuLoadFlg As Integer
        Get
            Return _KamokuLoadFlg
        End Get
        Set(value As Integer)
            ' The same inequality test as the other setters, compared against the 0 default
            ' instead of -1.
            If value <> _KamokuLoadFlg Then
                _KamokuLoadFlg = value
                ModFlg = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies every setting through the properties, so ModFlg becomes 1 only when at least one
    ''' value differs from this instance. TeacherId, Nen and the Add, Mod and Del flags are not
    ''' copied, so the target keeps its own key and save state.
    ''' </summary>
    Public Sub CopyProperty(prmDAT As ComTeacher.TC_FNC)
        ' If prmDAT is Nothing, this first line throws NullReferenceException before any setting
        ' has changed. Each later line is independent of the others, so the copy order does not
        ' affect the result.
        Me.Mini1Flg = prmDAT.Mini1Flg
        Me.Mini2Flg = prmDAT.Mini2Flg
        Me.MiniRitsu1 = prmDAT.MiniRitsu1
        Me.MiniRitsu2 = prmDAT.MiniRitsu2
        Me.Crt1Flg = prmDAT.Crt1Flg
        Me.Crt2Flg = prmDAT.Crt2Flg
        Me.Crt3Flg = prmDAT.Crt3Flg
        Me.Crt4Flg = prmDAT.Crt4Flg
        Me.Kanisindan = prmDAT.Kanisindan
        Me.KanisindanNen = prmDAT.KanisindanNen
        ' The display strings are copied by reference. Because strings are immutable, later
        ' assignments on either instance do not affect the other.
        Me.AHyoji = prmDAT.AHyoji
        Me.BHyoji = prmDAT.BHyoji
        Me.CHyoji = prmDAT.CHyoji
        Me.Syuseki = prmDAT.Syuseki
        Me.AyumiNenkan = prmDAT.AyumiNenkan
        ' The list strings are copied as whole text. A malformed list in prmDAT is carried over
        ' unchanged and fails only when a chart method splits it.
        Me.RaderSort1 = prmDAT.RaderSort1
        Me.RaderDisp1 = prmDAT.RaderDisp1
        Me.RaderSort5 = prmDAT.RaderSort5
        Me.RaderDisp5 = prmDAT.RaderDisp5
        Me.RaderSort2 = prmDAT.RaderSort2
        Me.RaderDisp2 = prmDAT.RaderDisp2
        Me.RaderSort3 = prmDAT.RaderSort3
        Me.RaderDisp3 = prmDAT.RaderDisp3
        Me.RaderSort4 = prmDAT.RaderSort4
        Me.RaderDisp4 = prmDAT.RaderDisp4
        Me.GengoCheck = prmDAT.GengoCheck
        Me.KantenDisp = prmDAT.KantenDisp
        Me.RaderSortP1 = prmDAT.RaderSortP1
        Me.RaderDispP1 = prmDAT.RaderDispP1
        Me.RaderSortP3 = prmDAT.RaderSortP3
        Me.RaderDispP3 = prmDAT.RaderDispP3
        Me.GengoCheckP = prmDAT.GengoCheckP
        Me.HyokaDisp = prmDAT.HyokaDisp
        Me.NenkanCheckFlg = prmDAT.NenkanCheckFlg
        Me.NenkanGakusyuFlg = prmDAT.NenkanGakusyuFlg
        Me.NenkanSeikatsuFlg = prmDAT.NenkanSeikatsuFlg
        Me.HojoHyokaFlg = prmDAT.HojoHyokaFlg
        Me.SenkaMode = prmDAT.SenkaMode
        Me.TokFontControl = prmDAT.TokFontControl
        Me.SouFontControl = prmDAT.SouFontControl
        Me.GaiFontControl = prmDAT.GaiFontControl
        Me.SknFontControl = prmDAT.SknFontControl
        Me.TksFontControl = prmDAT.TksFontControl
        Me.KouFontControl = prmDAT.KouFontControl
        Me.YobFontControl11 = prmDAT.YobFontControl11
        Me.YobFontControl12 = prmDAT.YobFontControl12
        Me.YobFontControl13 = prmDAT.YobFontControl13
        Me.YobFontControl14 = prmDAT.YobFontControl14
        Me.YobFontControl15 = prmDAT.YobFontControl15
        Me.YobFontControl16 = prmDAT.YobFontControl16
        Me.YobFontControl17 = prmDAT.YobFontControl17
        Me.YobFontControl18 = prmDAT.YobFontControl18
        Me.YobFontControl19 = prmDAT.YobFontControl19
        Me.YobFontControl20 = prmDAT.YobFontControl20
        Me.GksFontControl = prmDAT.GksFontControl
        Me.SyuFontControl = prmDAT.SyuFontControl
        Me.DtkFontControl = prmDAT.DtkFontControl
        Me.TkhFontControl = prmDAT.TkhFontControl
        ' KamokuLoadFlg is copied last, and with its 0 default it raises ModFlg only when prmDAT
        ' holds a non-zero value.
        Me.KamokuLoadFlg = prmDAT.KamokuLoadFlg
    End Sub
    '科目別のキーフラグを配列に変換(レーダーチャート用)
    Public Function GetRaderChartSort(prmSubjectCd As Integer, blnGengo As Boolean) As Integer()
        ' Returns one subject's chart codes in stored order, whether shown or not. The subject
        ' code is compared as its decimal text against each ID, and any unmatched code uses set 4.
        ' Example: "1,2,3,5,6" gives {1, 2, 3, 5, 6}.
        Dim _strkamoku As String
        ' Select Case compares strings, and the first Case whose ToID text equals the subject code
        ' text wins. Any code that equals none of them falls through to Case Else.
        Select Case prmSubjectCd.ToString
            Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.国語)
                ' For 国語, blnGengo picks set 1 when True and set 5 when False. 数学 and 英語 always
                ' use sets 2 and 3.
                If blnGengo = True Then _strkamoku = Me.RaderSort1 Else _strkamoku = Me.RaderSort5
            Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.数学)
                _strkamoku = Me.RaderSort2
            Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.英語)
                _strkamoku = Me.RaderSort3
            Case Else
                _strkamoku = Me.RaderSort4
        End Select
        ' An empty list or a trailing comma produces an empty entry, and CInt on it throws. The
        ' stored list must hold only integers separated by commas.
        Dim _RaderData As String() = _strkamoku.Split(CChar(","))
        ' Split on a non-null string always returns at least one element, so the array has at
        ' least one slot. For "1,2,3", Length is 3 and the indexes run from 0 to 2.
        Dim _listReturn(_RaderData.Length - 1) As Integer
        For i = 0 To _RaderData.Length - 1
            ' The codes keep their stored order and duplicates are kept. "2,2,1" gives {2, 2, 1}.
            _listReturn(i) = CInt(_RaderData(i))
        Next
        ' A new array is built on every call, so a caller can change it without affecting the
        ' stored string.
        Return _listReturn
    End Function
    ''' <summary>
    ''' Says whether one code is shown for a subject, using the same subject-to-list mapping as
    ''' GetRaderChartSort.
    ''' </summary>
    Public Function CheckRaderChartDisp(prmSubjectCd As Integer, blnGengo As Boolean, prmKantenCd As Integer) As Boolean
        ' This mapping must stay identical to GetRaderChartSort. Otherwise a code could be sorted
        ' by one subject's list and filtered by another's.
        Select Case prmSubjectCd.ToString
            Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.国語)
                ' Visibility is a text containment test on the whole comma list, not a split and
                ' compare. It is exact only while every code is a single digit. With "2,10", code
                ' 1 reports as shown because "10" contains "1". An empty display list shows
                ' nothing.
                If blnGengo = True Then Return Me.RaderDisp1.Contains(prmKantenCd.ToString) Else Return Me.RaderDisp5.Contains(prmKantenCd.ToString)
            Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.数学)
                ' With the default "1,2,3", code 3 returns True and code 4 returns False. A
                ' display list with a code of 10 or more would make codes 1 and 0 match as well.
                Return Me.RaderDisp2.Contains(prmKantenCd.ToString)
            Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.英語)
                Return Me.RaderDisp3.Contains(prmKantenCd.ToString)
            Case Else
                ' Every subject that matches none of the three IDs is checked against RaderDisp4,
                ' the same fallback GetRaderChartSort uses.
                Return Me.RaderDisp4.Contains(prmKantenCd.ToString)
        End Select
    End Function
    ''' <summary>
    ''' Counts the codes in the sort list that also pass CheckRaderChartDisp. Example: sort
    ''' "1,2,3,4" with display "1,3" gives 2. A code that is in the display list but not in the sort
    ''' list is not counted.
    ''' </summary>
    Public Function GetDisplayKantemCount(prmSubjectCd As Integer, blnGengo As Boolean) As Integer
        ' The sort list comes from GetRaderChartSort, so an empty or non-numeric list makes this
        ' count throw before the loop starts.
        Dim strSort As Integer() = Me.GetRaderChartSort(prmSubjectCd, blnGengo)
        '表示非表示チェック
        GetDisplayKantemCount = 0
        ' Duplicates in the sort list are counted once per occurrence. Sort "1,1,2" with display
        ' "1" gives 2.
        For Each _kantencd As Integer In strSort
            If CheckRaderChartDisp(prmSubjectCd, blnGengo, _kantencd) Then
                ' Each call to CheckRaderChartDisp repeats the subject selection. The count is the
                ' number of shown codes as they appear in the sort list.
                GetDisplayKantemCount += 1
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns the shown codes in sort-list order, not display-list order. Example: sort "3,1,2"
    ''' with display "1,3" gives {3, 1}. The subject mapping repeats GetRaderChartSort and has to
    ''' change together with it and CheckRaderChartDisp.
    ''' </summary>
    Public Function GetRaderChartDisplay(prmSubjectCd As Integer, blnGengo As Boolean) As Integer()
        Dim _strkamoku As String
        Select Case prmSubjectCd.ToString
            Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.国語)
                If blnGengo = True Then _strkamoku = Me.RaderSort1 Else _strkamoku = Me.RaderSort5
            Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.数学)
                _strkamoku = Me.RaderSort2
            Case ComShare.CS.InputCharTypeExtend.ToID(ComShare.CS.clsCst.教科コード.英語)
                _strkamoku = Me.RaderSort3
            Case Else
                _strkamoku = Me.RaderSort4
        End Select
        ' This repeats the selection and split from GetRaderChartSort instead of calling it. A
        ' change to how lists are parsed must be made in both places.
        Dim _RaderData As String() = _strkamoku.Split(CChar(","))
        ' A List is used because the number of shown codes is known only after filtering. The
        ' result may be empty.
        Dim _listReturn As New List(Of Integer)
        For i = 0 To _RaderData.Length - 1
            ' Each entry goes through CInt twice, and the integer-only rule from GetRaderChartSort
            ' applies.
            If CheckRaderChartDisp(prmSubjectCd, blnGengo, CInt(_RaderData(i))) Then _listReturn.Add(CInt(_RaderData(i)))
        Next
        ' ToArray returns a new array. Its length always equals what GetDisplayKantemCount returns
        ' for the same arguments and settings.
        Return _listReturn.ToArray
    End Function
    ''' <summary>
    ''' Runs at most one statement per call, in the order delete, insert, update. A new instance has
    ''' AddFlg at 1, so it takes the insert path even when its row already exists. An instance read
    ''' from the table needs AddFlg set to something other than 1 before saving.
    ''' </summary>
    Public Sub updateM_SENSEI_FNC(prmDB As ComLib.DB.clsDB)
        ' The caller supplies prmDB, and this method uses it only to run one statement. Opening,
        ' closing and transactions are left to the caller.
        Try
            ' Delete wins over both other flags. An instance with DelFlg 1 and AddFlg 1 issues
            ' only a DELETE and never inserts.
            If DelFlg = 1 Then
                ' After the delete, AddFlg becomes 0. Because DelFlg stays 1, clearing it is
                ' needed before the same instance can ever insert or update again.
                DeleteData(prmDB)
            ElseIf AddFlg = 1 Then
                ' Insert is chosen by AddFlg alone, whatever ModFlg holds. A new instance with no
                ' changed settings still inserts a row full of default values.
                InsertData(prmDB)
            ElseIf ModFlg = 1 Then
                ' UPDATE runs only when AddFlg is not 1 and ModFlg is exactly 1. With AddFlg 0 and
                ' ModFlg -1 or 0, no statement runs but the flags are still reset.
                UpdateData(prmDB)
            End If
            ' Reached only when the statement succeeded. If Execute throws, control goes to the
            ' rethrow and both flags keep their values, so a retry repeats the same statement.
            ' DelFlg is not cleared here, so a later call deletes again.
            AddFlg = 0
            ' After a save ModFlg is 0, not its starting value of -1. Only the value 1 is tested,
            ' so both mean unchanged.
            ModFlg = 0

        Catch ex As Exception
            ' Throw with no argument rethrows and keeps the original stack trace. The flag resets
            ' after the save call are skipped.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Columns and VALUES are matched by position, so a column added or moved in one list has to
    ''' move in the other. RaderSort5 and RaderDisp5 come after set 4 in both lists.
    ''' </summary>
    Private Sub InsertData(prmDB As ComLib.DB.clsDB)
        ' The INSERT writes every column, including the key, so a caller that saves a fresh
        ' instance for an existing key depends on how the table treats a duplicate key.
        Try
            ' Each clause goes on its own line through AppendLine, so the statement is multi-line
            ' text. Line breaks are whitespace to SQL.
            Dim _strSQL As New System.Text.StringBuilder()
            _strSQL.AppendLine(" INSERT INTO M_SENSEI_FNC ( ")
            _strSQL.AppendLine("      TeacherId")
            _strSQL.AppendLine("     ,Nendo")
            _strSQL.AppendLine("     ,Nen")
            _strSQL.AppendLine("     ,Mini1Flg")
            _strSQL.AppendLine("     ,Mini2Flg")
            _strSQL.AppendLine("     ,MiniRitsu1")
            _strSQL.AppendLine("     ,MiniRitsu2")
            _strSQL.AppendLine("     ,Crt1Flg")
            _strSQL.AppendLine("     ,Crt2Flg")
            _strSQL.AppendLine("     ,Crt3Flg")
            _strSQL.AppendLine("     ,Crt4Flg")
            _strSQL.AppendLine("     ,Kanisindan")
            _strSQL.AppendLine("     ,KanisindanNen")
            _strSQL.AppendLine("     ,AHyoji")
            _strSQL.AppendLine("     ,BHyoji")
            _strSQL.AppendLine("     ,CHyoji")
            _strSQL.AppendLine("     ,Syuseki")
            _strSQL.AppendLine("     ,AyumiNenkan")
            _strSQL.AppendLine("     ,RaderSort1")
            _strSQL.AppendLine("     ,RaderDisp1")
            _strSQL.AppendLine("     ,RaderSort2")
            _strSQL.AppendLine("     ,RaderDisp2")
            _strSQL.AppendLine("     ,RaderSort3")
            _strSQL.AppendLine("     ,RaderDisp3")
            _strSQL.AppendLine("     ,RaderSort4")
            _strSQL.AppendLine("     ,RaderDisp4")
            _strSQL.AppendLine("     ,RaderSort5")
            _strSQL.AppendLine("     ,RaderDisp5")
            _strSQL.AppendLine("     ,GengoCheck")
            _strSQL.AppendLine("     ,KantenDisp")
            _strSQL.AppendLine("     ,RaderSortP1")
            _strSQL.AppendLine("     ,RaderDispP1")
            _strSQL.AppendLine("     ,RaderSortP3")
            _strSQL.AppendLine("     ,RaderDispP3")
            _strSQL.AppendLine("     ,GengoCheckP")
            _strSQL.AppendLine("     ,HyokaDisp")
            _strSQL.AppendLine("     ,NenkanCheckFlg")
            _strSQL.AppendLine("     ,NenkanGakusyuFlg")
            _strSQL.AppendLine("     ,NenkanSeikatsuFlg")
            _strSQL.AppendLine("     ,HojoHyokaFlg")
            _strSQL.AppendLine("     ,SenkaMode")
            _strSQL.AppendLine("     ,TokFontControl")
            _strSQL.AppendLine("     ,SouFontControl")
            _strSQL.AppendLine("     ,GaiFontControl")
            _strSQL.AppendLine("     ,SknFontControl")
            _strSQL.AppendLine("     ,TksFontControl")
            _strSQL.AppendLine("     ,KouFontControl")
            _strSQL.AppendLine("     ,YobFontControl11")
            _strSQL.AppendLine("     ,YobFontControl12")
            _strSQL.AppendLine("     ,YobFontControl13")
            _strSQL.AppendLine("     ,YobFontControl14")
            _strSQL.AppendLine("     ,YobFontControl15")
            _strSQL.AppendLine("     ,YobFontControl16")
            _strSQL.AppendLine("     ,YobFontControl17")
            _strSQL.AppendLine("     ,YobFontControl18")
            _strSQL.AppendLine("     ,YobFontControl19")
            _strSQL.AppendLine("     ,YobFontControl20")
            _strSQL.AppendLine("     ,GksFontControl")
            _strSQL.AppendLine("     ,SyuFontControl")
            _strSQL.AppendLine("     ,DtkFontControl")
            _strSQL.AppendLine("     ,TkhFontControl")
            _strSQL.AppendLine("     ,KamokuLoadFlg")
            _strSQL.AppendLine(" ) VALUES ( ")
            ' Values are added to the statement as text produced by the ComShare helpers. The
            ' exact literal format, including how an empty string or Nothing is written, comes
            ' from those helpers.
            _strSQL.AppendLine("      " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            ' The school year comes from the global G_Nendo at save time, not from this instance.
            ' The row's key therefore depends on the year selected when saving.
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            ' Integers are turned into text with ToString and passed to gfncNullCnvInt, so -1
            ' reaches the helper as "-1".
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Mini1Flg.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Mini2Flg.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.MiniRitsu1.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.MiniRitsu2.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Crt1Flg.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Crt2Flg.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Crt3Flg.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Crt4Flg.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Kanisindan.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.KanisindanNen.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.AHyoji))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.BHyoji))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.CHyoji))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.Syuseki.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.AyumiNenkan.ToString))
            ' The comma lists are saved as single text values. The table stores the list exactly
            ' as held here, and parsing happens only on read through the chart methods.
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSort1))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDisp1))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSort2))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDisp2))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSort3))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDisp3))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSort4))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDisp4))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSort5))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDisp5))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.GengoCheck.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.KantenDisp.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSortP1))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDispP1))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSortP3))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDispP3))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.GengoCheckP.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.HyokaDisp.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.NenkanCheckFlg.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.NenkanGakusyuFlg.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.NenkanSeikatsuFlg.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.HojoHyokaFlg.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.SenkaMode.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.TokFontControl.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.SouFontControl.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.GaiFontControl.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.SknFontControl.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.TksFontControl.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.KouFontControl.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl11.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl12.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl13.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl14.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl15.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl16.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl17.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl18.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl19.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl20.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.GksFontControl.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.SyuFontControl.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.DtkFontControl.ToString))
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.TkhFontControl.ToString))
            ' The VALUES list must end with the same column as the column list, KamokuLoadFlg. A
            ' count mismatch is reported only when the statement runs.
            _strSQL.AppendLine("     ," & ComShare.clsUtil.gfncNullCnvInt(Me.KamokuLoadFlg.ToString))
            _strSQL.AppendLine(" ) ")

            ' The statement runs once with no check of its result. Success here is what lets
            ' updateM_SENSEI_FNC clear the flags.
            prmDB.Execute(_strSQL.ToString, False)

        Catch ex As Exception
            ' The exception is passed up unchanged to updateM_SENSEI_FNC, which rethrows it too,
            ' so the caller sees the original error from building or running the INSERT.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The key columns TeacherId, Nendo and Nen are left out of the SET list, so only settings
    ''' change. If no row matches the key, the statement changes nothing.
    ''' </summary>
    Private Sub UpdateData(prmDB As ComLib.DB.clsDB)
        ' Every setting is written, not only the changed ones. One changed flag rewrites the whole
        ' row with the current instance values.
        Try
            Dim _strSQL As New System.Text.StringBuilder()
            _strSQL.AppendLine(" UPDATE M_SENSEI_FNC ")
            _strSQL.AppendLine(" SET ")
            ' The first SET item has no leading comma and the rest each start with one. Removing
            ' the first item means moving the comma rule to the next item.
            _strSQL.AppendLine("      Mini1Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Mini1Flg.ToString))
            _strSQL.AppendLine("     ,Mini2Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Mini2Flg.ToString))
            _strSQL.AppendLine("     ,MiniRitsu1 = " & ComShare.clsUtil.gfncNullCnvInt(Me.MiniRitsu1.ToString))
            _strSQL.AppendLine("     ,MiniRitsu2 = " & ComShare.clsUtil.gfncNullCnvInt(Me.MiniRitsu2.ToString))
            _strSQL.AppendLine("     ,Crt1Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Crt1Flg.ToString))
            _strSQL.AppendLine("     ,Crt2Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Crt2Flg.ToString))
            _strSQL.AppendLine("     ,Crt3Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Crt3Flg.ToString))
            _strSQL.AppendLine("     ,Crt4Flg = " & ComShare.clsUtil.gfncNullCnvInt(Me.Crt4Flg.ToString))
            _strSQL.AppendLine("     ,Kanisindan = " & ComShare.clsUtil.gfncNullCnvInt(Me.Kanisindan.ToString))
            _strSQL.AppendLine("     ,KanisindanNen = " & ComShare.clsUtil.gfncNullCnvInt(Me.KanisindanNen.ToString))
            _strSQL.AppendLine("     ,AHyoji = " & ComShare.clsUtil.gfncNullCnvStr(Me.AHyoji))
            _strSQL.AppendLine("     ,BHyoji = " & ComShare.clsUtil.gfncNullCnvStr(Me.BHyoji))
            _strSQL.AppendLine("     ,CHyoji = " & ComShare.clsUtil.gfncNullCnvStr(Me.CHyoji))
            _strSQL.AppendLine("     ,Syuseki = " & ComShare.clsUtil.gfncNullCnvInt(Me.Syuseki.ToString))
            _strSQL.AppendLine("     ,AyumiNenkan = " & ComShare.clsUtil.gfncNullCnvInt(Me.AyumiNenkan.ToString))
            _strSQL.AppendLine("     ,RaderSort1 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSort1))
            _strSQL.AppendLine("     ,RaderDisp1 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDisp1))
            _strSQL.AppendLine("     ,RaderSort2 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSort2))
            _strSQL.AppendLine("     ,RaderDisp2 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDisp2))
            _strSQL.AppendLine("     ,RaderSort3 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSort3))
            _strSQL.AppendLine("     ,RaderDisp3 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDisp3))
            _strSQL.AppendLine("     ,RaderSort4 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSort4))
            _strSQL.AppendLine("     ,RaderDisp4 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDisp4))
            _strSQL.AppendLine("     ,RaderSort5 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSort5))
            _strSQL.AppendLine("     ,RaderDisp5 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDisp5))
            _strSQL.AppendLine("     ,GengoCheck = " & ComShare.clsUtil.gfncNullCnvInt(Me.GengoCheck.ToString))
            _strSQL.AppendLine("     ,KantenDisp = " & ComShare.clsUtil.gfncNullCnvInt(Me.KantenDisp.ToString))
            _strSQL.AppendLine("     ,RaderSortP1 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSortP1))
            _strSQL.AppendLine("     ,RaderDispP1 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDispP1))
            _strSQL.AppendLine("     ,RaderSortP3 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderSortP3))
            _strSQL.AppendLine("     ,RaderDispP3 = " & ComShare.clsUtil.gfncNullCnvStr(Me.RaderDispP3))
            _strSQL.AppendLine("     ,GengoCheckP = " & ComShare.clsUtil.gfncNullCnvInt(Me.GengoCheckP.ToString))
            _strSQL.AppendLine("     ,HyokaDisp = " & ComShare.clsUtil.gfncNullCnvInt(Me.HyokaDisp.ToString))
            _strSQL.AppendLine("     ,NenkanCheckFlg = " & ComShare.clsUtil.gfncNullCnvInt(Me.NenkanCheckFlg.ToString))
            _strSQL.AppendLine("     ,NenkanGakusyuFlg = " & ComShare.clsUtil.gfncNullCnvInt(Me.NenkanGakusyuFlg.ToString))
            _strSQL.AppendLine("     ,NenkanSeikatsuFlg = " & ComShare.clsUtil.gfncNullCnvInt(Me.NenkanSeikatsuFlg.ToString))
            _strSQL.AppendLine("     ,HojoHyokaFlg = " & ComShare.clsUtil.gfncNullCnvInt(Me.HojoHyokaFlg.ToString))
            _strSQL.AppendLine("     ,SenkaMode = " & ComShare.clsUtil.gfncNullCnvInt(Me.SenkaMode.ToString))
            _strSQL.AppendLine("     ,TokFontControl = " & ComShare.clsUtil.gfncNullCnvInt(Me.TokFontControl.ToString))
            _strSQL.AppendLine("     ,SouFontControl = " & ComShare.clsUtil.gfncNullCnvInt(Me.SouFontControl.ToString))
            _strSQL.AppendLine("     ,GaiFontControl = " & ComShare.clsUtil.gfncNullCnvInt(Me.GaiFontControl.ToString))
            _strSQL.AppendLine("     ,SknFontControl = " & ComShare.clsUtil.gfncNullCnvInt(Me.SknFontControl.ToString))
            _strSQL.AppendLine("     ,TksFontControl = " & ComShare.clsUtil.gfncNullCnvInt(Me.TksFontControl.ToString))
            _strSQL.AppendLine("     ,KouFontControl = " & ComShare.clsUtil.gfncNullCnvInt(Me.KouFontControl.ToString))
            _strSQL.AppendLine("     ,YobFontControl11 = " & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl11.ToString))
            _strSQL.AppendLine("     ,YobFontControl12 = " & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl12.ToString))
            _strSQL.AppendLine("     ,YobFontControl13 = " & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl13.ToString))
            _strSQL.AppendLine("     ,YobFontControl14 = " & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl14.ToString))
            _strSQL.AppendLine("     ,YobFontControl15 = " & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl15.ToString))
            _strSQL.AppendLine("     ,YobFontControl16 = " & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl16.ToString))
            _strSQL.AppendLine("     ,YobFontControl17 = " & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl17.ToString))
            _strSQL.AppendLine("     ,YobFontControl18 = " & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl18.ToString))
            _strSQL.AppendLine("     ,YobFontControl19 = " & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl19.ToString))
            _strSQL.AppendLine("     ,YobFontControl20 = " & ComShare.clsUtil.gfncNullCnvInt(Me.YobFontControl20.ToString))
            _strSQL.AppendLine("     ,GksFontControl = " & ComShare.clsUtil.gfncNullCnvInt(Me.GksFontControl.ToString))
            _strSQL.AppendLine("     ,SyuFontControl = " & ComShare.clsUtil.gfncNullCnvInt(Me.SyuFontControl.ToString))
            _strSQL.AppendLine("     ,DtkFontControl = " & ComShare.clsUtil.gfncNullCnvInt(Me.DtkFontControl.ToString))
            _strSQL.AppendLine("     ,TkhFontControl = " & ComShare.clsUtil.gfncNullCnvInt(Me.TkhFontControl.ToString))
            ' KamokuLoadFlg ends the SET list with no trailing comma, directly before WHERE.
            _strSQL.AppendLine("     ,KamokuLoadFlg = " & ComShare.clsUtil.gfncNullCnvInt(Me.KamokuLoadFlg.ToString))
            _strSQL.AppendLine(" WHERE ")
            ' "0 = 0" is always true, which lets every key condition follow with AND.
            _strSQL.AppendLine("     0 = 0 ")
            _strSQL.AppendLine(" AND ")
            ' TeacherId uses the string helper and the other two keys use the integer helper,
            ' matching how the INSERT wrote them.
            _strSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            _strSQL.AppendLine(" AND ")
            ' If G_Nendo has changed since the row was read, this UPDATE targets the same teacher
            ' and grade in a different year.
            _strSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            _strSQL.AppendLine(" AND ")
            ' Nen comes from the instance, so it must still hold the grade the row was read with
            ' for the UPDATE to reach that row.
            _strSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))

            ' The affected row count is not examined, so after this returns the flags are cleared
            ' whether or not a row changed.
            prmDB.Execute(_strSQL.ToString, False)

        Catch ex As Exception
            ' The exception is passed up unchanged, so updateM_SENSEI_FNC skips its flag reset and
            ' the instance stays marked as changed.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Removes the row matched by the same key as UpdateData, again taking the year from G_Nendo.
    ''' </summary>
    Private Sub DeleteData(prmDB As ComLib.DB.clsDB)
        Try
            Dim _strSQL As New System.Text.StringBuilder()

            ' There is no condition other than the three key columns. Every row matching
            ' TeacherId, the current G_Nendo and Nen is removed.
            _strSQL.AppendLine(" DELETE FROM M_SENSEI_FNC ")
            _strSQL.AppendLine(" WHERE ")
            ' The always-true start lets each key condition begin with AND, the same layout
            ' UpdateData uses.
            _strSQL.AppendLine("     0 = 0 ")
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(Me.TeacherId))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            _strSQL.AppendLine(" AND ")
            _strSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(Me.Nen.ToString))

            ' A delete that matches no row still counts as success, so AddFlg and ModFlg are
            ' cleared afterwards.
            prmDB.Execute(_strSQL.ToString, False)

        Catch ex As Exception
            ' The exception reaches updateM_SENSEI_FNC unchanged, which leaves AddFlg and ModFlg
            ' as they were before the failed delete.
            Throw
        End Try
    End Sub

End Class
