' Stand-in for the maker's ComShare assembly (not available): SQL literal and null conversions,
' dates, viewpoint codes and rounding (clsUtil), the session globals (GL.clsGlobal), the path of
' the catalogue database (GL.Path), the constants and code enums (CS.clsCst, CS.InputCharTypeExtend)
' and clsRandom. Written from ComTeacher's own calls; enum values that the code pins keep them.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports ComShare.CS

Namespace ComShare

    Public Module clsUtil

        ''' <summary>Placeholder so that `Imports ComShare.clsUtil.Status` resolves.</summary>
        Public Enum Status
            None = 0
        End Enum

        ''' <summary>String → SQL text literal ('…', inner ' doubled); Nothing → NULL.</summary>
        <Extension()>
        Public Function gfncNullCnvStr(ByVal value As String) As String
            If value Is Nothing Then Return "NULL"
            Return "'" & value.Replace("'", "''") & "'"
        End Function

        ''' <summary>Number text → bare SQL number; empty or not a number → NULL.</summary>
        <Extension()>
        Public Function gfncNullCnvInt(ByVal value As String) As String
            Dim d As Decimal
            If String.IsNullOrWhiteSpace(value) OrElse Not Decimal.TryParse(value.Trim, NumberStyles.Number, CultureInfo.InvariantCulture, d) Then Return "NULL"
            Return d.ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Database text → Integer; empty or not a number → 0.</summary>
        <Extension()>
        Public Function gfncNullDefInt(ByVal value As String) As Integer
            Return CInt(Decimal.Truncate(gfncNullDefDec(value)))
        End Function

        ''' <summary>Database text → Decimal; empty or not a number → 0.</summary>
        Public Function gfncNullDefDec(ByVal value As String) As Decimal
            Dim d As Decimal
            If String.IsNullOrWhiteSpace(value) OrElse Not Decimal.TryParse(value.Trim, NumberStyles.Number, CultureInfo.InvariantCulture, d) Then Return 0D
            Return d
        End Function

        ''' <summary>Integer → text; the unset value -1 → "".</summary>
        Public Function gfncEmptyCnvInt(ByVal value As Integer) As String
            If value = -1 Then Return String.Empty
            Return value.ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Decimal → text; the unset value -1 → "".</summary>
        Public Function gfncEmptyCnvDec(ByVal value As Decimal) As String
            If value = -1D Then Return String.Empty
            Return value.ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>An unset (negative) score counts as 0.</summary>
        Public Function gfncZeroCnvInt(ByVal value As Integer) As Integer
            Return Math.Max(value, 0)
        End Function

        ''' <summary>Parses the text in the format; text that is no date gives Date.MinValue.</summary>
        Public Function StringToDate(ByVal value As String, ByVal format As String) As Date
            Dim d As Date
            If Date.TryParseExact(value, format, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            Return Date.MinValue
        End Function

        ''' <summary>The Monday of the week (Monday to Sunday) that holds the date.</summary>
        Public Function GetMonday(ByVal value As Date) As Date
            Return value.Date.AddDays(-((CInt(value.DayOfWeek) + 6) Mod 7))
        End Function

        ''' <summary>Packs a parent and a child viewpoint code: P * 1000 + C.</summary>
        Public Function GetKanten(ByVal pKantenCd As Integer, ByVal cKantenCd As Integer) As Integer
            Return pKantenCd * 1000 + cKantenCd
        End Function

        Public Function GetPKanten(ByVal kantenCd As Integer) As Integer
            Return kantenCd \ 1000
        End Function

        Public Function GetCKanten(ByVal kantenCd As Integer) As Integer
            Return kantenCd Mod 1000
        End Function

        ''' <summary>Whether a viewpoint matches a search code: -1 matches all, and a 0 part of the
        ''' search code matches any value of that part.</summary>
        Public Function MatchKanten(ByVal findKantenCd As Integer, ByVal kantenCd As Integer) As Boolean
            If findKantenCd = -1 Then Return True
            Dim p As Integer = GetPKanten(findKantenCd)
            Dim c As Integer = GetCKanten(findKantenCd)
            Return (p = 0 OrElse p = GetPKanten(kantenCd)) AndAlso (c = 0 OrElse c = GetCKanten(kantenCd))
        End Function

        ''' <summary>Rounds down (切り捨て) at the given number of decimals.</summary>
        Public Function ToRoundDown(ByVal value As Decimal, ByVal digits As Integer) As Decimal
            Dim scale As Decimal = CDec(Math.Pow(10, digits))
            Return Math.Floor(value * scale) / scale
        End Function

        ''' <summary>Rounds up (切り上げ) at the given number of decimals.</summary>
        Public Function ToRoundUp(ByVal value As Double, ByVal digits As Integer) As Double
            Dim scale As Double = Math.Pow(10, digits)
            Return Math.Ceiling(value * scale) / scale
        End Function

        ''' <summary>Rounds half up (四捨五入) at the given number of decimals.</summary>
        Public Function ToHalfAdjust(ByVal value As Double, ByVal digits As Integer) As Double
            Return Math.Round(value, digits, MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>Whether the subject is taught in the grade: 生活 in grades 1-2, 社会 and 理科
        ''' from grade 3, 家庭 and 外国語 from grade 5; the others in every grade.</summary>
        Public Function CheckUseSubject(ByVal nen As Integer, ByVal subjectCd As String) As Boolean
            Select Case subjectCd
                Case CS.clsCst.教科コード.生活.ToID
                    Return nen <= 2
                Case CS.clsCst.教科コード.社会.ToID, CS.clsCst.教科コード.理科.ToID
                    Return nen >= 3
                Case CS.clsCst.教科コード.家庭.ToID, CS.clsCst.教科コード.外国語.ToID
                    Return nen >= 5
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>Calendar month → school-year month (April = 1 … March = 12).</summary>
        Public Function GetMonthVal(ByVal month As Integer) As Integer
            Return (month + 8) Mod 12 + 1
        End Function

        ''' <summary>The subjects that have unit tests (for the grade when one is given), each once.</summary>
        Public Function GetTestSubject(Optional ByVal nen As Integer = -1) As List(Of Integer)
            Dim result As New List(Of Integer)
            For Each subject As CS.clsCst.教科コード In {CS.clsCst.教科コード.国語, CS.clsCst.教科コード.社会, CS.clsCst.教科コード.算数,
                    CS.clsCst.教科コード.理科, CS.clsCst.教科コード.生活, CS.clsCst.教科コード.音楽, CS.clsCst.教科コード.図工,
                    CS.clsCst.教科コード.家庭, CS.clsCst.教科コード.体育, CS.clsCst.教科コード.道徳}
                If nen = -1 OrElse CheckUseSubject(nen, subject.ToID) Then result.Add(CInt(subject))
            Next
            Return result
        End Function

        ''' <summary>A regional edition is recorded under the 11-character code of its model test.</summary>
        Public Function Is地域版(ByVal junkyoCd As String) As Boolean
            Return junkyoCd IsNot Nothing AndAlso junkyoCd.Length = 11
        End Function

        ''' <summary>A class subject's sequence number in the textbook rows: a base subject is filed
        ''' under its subject code, any other under its own sequence number.</summary>
        Public Function 科目連番変換(ByVal subjectCd As Integer, ByVal subjectSeqNo As Integer, ByVal baseFlg As Integer) As Integer
            If baseFlg = 1 Then Return subjectCd
            Return subjectSeqNo
        End Function
    End Module

    Public Class clsRandom
        Private Shared ReadOnly _Random As New Random()
        Private Const Chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"

        ''' <summary>count random letters and digits.</summary>
        Public Shared Function RandomGetChars(ByVal count As Integer) As String
            Dim sb As New System.Text.StringBuilder
            For i As Integer = 1 To count
                sb.Append(Chars(_Random.Next(Chars.Length)))
            Next
            Return sb.ToString
        End Function
    End Class

End Namespace

Namespace ComShare.GL

    ''' <summary>The session globals, set by the program that uses the library.</summary>
    Public Module clsGlobal
        Public G_Nendo As Integer
        Public G_Nen As Integer
        Public G_Gaki As Integer
        Public G_TeacherId As String = String.Empty
        Public G_TeacherKbn As Integer
        Public G_ClassId As String = String.Empty
        Public G_ClassKbn As Integer
        Public G_SubjectCd As Integer
        Public G_AnnounceTangen As Integer
        ' The child-key (licence) check behind TC.CheckAuthenticationTest: locked until the
        ' key is verified, which nothing here does.
        Public G_Authentication() As Boolean = {False}
        Public G_AuthenticationFlag As Boolean = False
    End Module

    Public Class Path
        ''' <summary>Full path of the fixed catalogue database file.</summary>
        Public Shared P_FixPass As String = String.Empty
    End Class

End Namespace

Namespace ComShare.CS

    Public Module InputCharTypeExtend
        ''' <summary>The code's numeric value as text.</summary>
        <Extension()>
        Public Function ToID(ByVal value As [Enum]) As String
            Return Convert.ToInt64(value).ToString(CultureInfo.InvariantCulture)
        End Function
    End Module

    Public Module clsCst
        ' Packed viewpoint codes (P * 1000 + C) of the 知識・技能 viewpoints of 国語.
        Public Const C_知技知技 As Integer = 11011
        Public Const C_知技漢字 As Integer = 11012
        Public Const C_知技言葉 As Integer = 11013

        ''' <summary>Teacher kind, as stored in M_SENSEI.TeacherKbn.</summary>
        Public Enum 先生区分
            教師 = 1
            担任 = 1
            教員 = 1
            全科 = 1
            専科 = 2
            全校 = 3
            講師 = 4
            学内 = 5
            IDクラス担任 = 6
            _一般教員 = 11
            _管理職 = 12
            _生徒 = 13
        End Enum

        ''' <summary>Class kind, as stored in M_CLASS.ClassKbn.</summary>
        Public Enum クラス区分
            通常クラス = 0
            専科クラス = 1
            予備クラス = 2
            IDクラス = 3
            選択科目クラス = 4
        End Enum

        ''' <summary>Unit kind, as stored in TangenKbn.</summary>
        Public Enum 単元区分
            設定なし = 0
            通常 = 1
            非再生 = 1
            単元 = 1
            選択 = 2
            非表示 = 2
            分類 = 3
            総合 = 4
            ミニテスト = 5
            思考 = 6
            作業 = 7
            年間行事 = 8
            配慮点 = 9
            振り返り = 10
            生活補助単元 = 11
            ティーチャー小単元 = 12
        End Enum

        ''' <summary>Term system, as stored in M_SENSEI.Gakisei: 0 three terms, 1 and 2 two terms.</summary>
        Public Enum 学期制
            _0学期制 = 0
            _3学期制 = 0
            年3学期制 = 0
            三学期 = 0
            _2学期制 = 1
            _2学期制_前期 = 1
            年2学期制 = 1
            二学期 = 1
            _1年中_2_平成 = 2
            _2学期制_後期 = 2
            前期前半後半制 = 2
        End Enum

        ''' <summary>Subject code, as stored in SubjectCd.</summary>
        Public Enum 教科コード
            国語 = 1
            漢字_言葉 = 1
            社会 = 2
            算数 = 3
            数学 = 3
            理科 = 4
            生活 = 5
            音楽 = 6
            図工 = 7
            図画工作 = 7
            家庭 = 8
            体育 = 9
            道徳 = 10
            外国語 = 14
            英語 = 14
            生徒 = 15
            知的教科 = 16
        End Enum

        Public Enum メニューNO
            ClassBase_授業計画情報入力
            ClassBase_時間割
            クラス学習
            テスト時の文章を入力
            ミニテスト学期区分
            単元マスタ
            単元修正
            単元問題作成
            単元問題評価入力
            単元裏
            単元達成に必要なこと
            単元配置
            学期区分
            学期評価_補助所見作成
            学級独自_修正
            学習評定入力
            年間指導計画入力
            得意な教科を_比較的さわやかな態度で発表する
            指導に生かす_指導要録
            振り返り_補助
            振り返り_補助作成
            授業計画情報入力
            旧指導要録学力の記録
            時間割
            最重点観点
            次単元事前診断入力
            次単元事前診断入力_補助決定
            次単元事前診断解答記号
            無学年_思考過程を書く
            無学年_文章を作る
            無学年_用語の把握
            無学年_福留補助単元作成
            狙い設定
            習熟度確認テスト
            観点マスタ
            観点評定入力
            診断文章入力
            診断文章抽出
            診断登録
            通知表_所見取込
            通知表_構成
            通知表_観点評価とつぶやき
            道徳_年間指導計画
            道徳_道徳性
            達成度
            選択単元作成
        End Enum

        Public Enum Enum集計単位
            大分類
            中分類
            中分類通常
            中分類漢字描写あり
            項目
            観点
            親観点
            子観点
            Pkanten
            Ckanten
        End Enum

        Public Enum ミニテスト区分
            プリント = 1
        End Enum

        ''' <summary>Parent viewpoint codes; 片欄 is the code without a parent viewpoint.</summary>
        Public Enum p観点
            片欄 = 0
        End Enum
    End Module

End Namespace

' Namespaces that ComTeacher only imports.
Namespace ComShare.Sql
    Public Class SqlPlaceholder
    End Class
End Namespace
Namespace ComShare.clsCom
    Public Class ComPlaceholder
    End Class
End Namespace
Namespace ComShare.clsCodeStr
    Public Class CodeStrPlaceholder
    End Class
End Namespace
