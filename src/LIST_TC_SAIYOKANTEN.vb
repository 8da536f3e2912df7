''' <summary>
''' Holds TC_SAIYOKANTEN rows from the M_SAIYO_KANTEN table in memory and edits them before they are
''' written back. One constructor loads rows for a teacher and Nen through SelectList and
''' SelectData, and the other starts with an empty list. Every lookup fills the shared
''' _FindStructure and passes Find to List.FindAll; a criterion of -1, or an empty TeacherId,
''' matches any value. SetData, SetDefault, SetDeleteFlag and CopyTestToHojobo change rows and set
''' AddFlg and DelFlg. updateM_SAIYO_KANTEN then has each row write itself and drops deleted rows,
''' while Reset drops unsaved additions.
''' </summary>
Public Class LIST_TC_SAIYOKANTEN

    ''' <summary>
    ''' Nothing until a constructor runs. Items are reference objects, because Reset assigns through
    ''' LIST(i), so lists returned by the lookups share their items with LIST.
    ''' </summary>
    Public Property LIST As List(Of TC_SAIYOKANTEN) = Nothing
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' Criteria read by Find. Each search sets all six fields before calling FindAll, because
    ''' values left by an earlier search would otherwise still filter.
    ''' </summary>
    Private _FindStructure As FindStructure
    Private Structure FindStructure
        Dim TeacherId As String         '教員ID

        Dim Nen As Integer              '年度

        Dim Gaki As Integer             '学期

        Dim SubjectCd As Integer        '科目コード

        Dim TestKbn As Integer          '分類（区分）　1:単元テスト 2:補助簿テスト

        Dim KantenCd As Integer         '観点コード
    End Structure


    ''' <summary>
    ''' Starts with an empty list and runs no query.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB)
        LIST = New List(Of TC_SAIYOKANTEN)
        _DB = prmDB

    End Sub


    ''' <summary>
    ''' Loads immediately; any exception from the query is rethrown to the caller.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Try
            _DB = prmDB
            SelectList(prmTeacherId, prmNen)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Turns each row into a TC_SAIYOKANTEN, in the query's order.
    ''' </summary>
    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)

        Try
            LIST = New List(Of TC_SAIYOKANTEN)

            Using dt As DataTable = SelectData(prmTeacherId, prmNen)
                For Each dr As DataRow In dt.Rows

                    Dim DAT As New TC_SAIYOKANTEN

                    DAT.TeacherId = dr("TeacherId").ToString()
                    ' Each numeric column is converted from its string form by gfncNullDefInt, and
                    ' the Omomi columns by gfncNullDefDec.
                    DAT.Nen = ComShare.clsUtil.gfncNullDefInt(dr("Nen").ToString())
                    DAT.Gaki = ComShare.clsUtil.gfncNullDefInt(dr("Gaki").ToString())
                    DAT.SubjectCd = ComShare.clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
                    DAT.TestKbn = ComShare.clsUtil.gfncNullDefInt(dr("TestKbn").ToString())
                    DAT.KantenCd = ComShare.clsUtil.gfncNullDefInt(dr("KantenCd").ToString())
                    DAT.RitsuA = ComShare.clsUtil.gfncNullDefInt(dr("RitsuA").ToString())
                    DAT.RitsuB = ComShare.clsUtil.gfncNullDefInt(dr("RitsuB").ToString())
                    DAT.TestOmomi = ComShare.clsUtil.gfncNullDefDec(dr("TestOmomi").ToString())
                    DAT.HojoOmomi = ComShare.clsUtil.gfncNullDefDec(dr("HojoOmomi").ToString())
                    ' Zero flags mark the row as loaded, so Reset keeps it instead of removing it
                    ' as an unsaved addition.
                    DAT.AddFlg = 0
                    DAT.DelFlg = 0
                    LIST.Add(DAT)

                Next dr

            End Using

        Catch ex As Exception

            Throw

        End Try

    End Sub

    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Dim dt As DataTable

        Try
            Dim sbSQL As New System.Text.StringBuilder

            dt = Nothing


            sbSQL.AppendLine(" SELECT ")
            sbSQL.AppendLine("      TeacherId ")       '教員ID
            sbSQL.AppendLine("     ,Nen ")         '年度
            sbSQL.AppendLine("     ,Gaki ")            '学期
            sbSQL.AppendLine("     ,SubjectCd ")            '科目コード
            sbSQL.AppendLine("     ,TestKbn ")           '区分
            sbSQL.AppendLine("     ,KantenCd ")         '観点コード
            sbSQL.AppendLine("     ,RitsuA ")        '準拠率基準A
            sbSQL.AppendLine("     ,RitsuB ")        '準拠率基準B
            sbSQL.AppendLine("     ,TestOmomi ")    '単元テスト重み
            sbSQL.AppendLine("     ,HojoOmomi ")    '補助簿テスト重み
            sbSQL.AppendLine(" FROM ")
            sbSQL.AppendLine("     M_SAIYO_KANTEN ")
            sbSQL.AppendLine(" WHERE ")
            ' The always-true condition lets every optional filter below start with AND.
            sbSQL.AppendLine("     0 = 0 ")

            If Not String.IsNullOrEmpty(prmTeacherId) Then
                ' The literal string "NULL" selects rows with no teacher. An empty or Nothing id
                ' adds no teacher filter at all.
                If prmTeacherId = "NULL" Then
                    sbSQL.AppendLine(" AND ")
                    sbSQL.AppendLine("     TeacherId IS NULL ")
                Else
                    sbSQL.AppendLine(" AND ")
                    sbSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))  'gfncNullCnvStr:文字列型変換
                End If
            End If

            ' When 読込時に年度を無視 is set on the DB object, rows of every Nendo are read. Otherwise the
            ' query uses @p0, and G_Nendo is the value passed to Fill with it.
            If Not _DB.読込時に年度を無視 Then
                sbSQL.AppendLine(" AND ")
                sbSQL.AppendLine("     Nendo = @p0")
            End If

            ' -1 means any Nen, the same wildcard that Find uses.
            If prmNen <> -1 Then
                sbSQL.AppendLine(" AND ")
                sbSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString()))  'gfncNullCnvInt:数値型変換
            End If

            ' Rows arrive grouped by subject, then by Gaki, TestKbn and KantenCd.
            sbSQL.AppendLine(" ORDER BY ")
            sbSQL.AppendLine("      SubjectCd ")
            sbSQL.AppendLine("     ,Gaki ")
            sbSQL.AppendLine("     ,TestKbn ")
            sbSQL.AppendLine("     ,KantenCd ")

            dt = _DB.Fill(sbSQL.ToString, ComShare.GL.clsGlobal.G_Nendo)


            Return dt

        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Shorter overloads pass -1 for the keys they omit. FindList(2) returns every Gaki 2 row for
    ''' any subject, TestKbn and KantenCd.
    ''' </summary>
    Public Function FindList(ByVal prmGaki As Integer) As List(Of TC_SAIYOKANTEN)
        Try
            Return Me.FindList(prmGaki, -1, -1, -1)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As List(Of TC_SAIYOKANTEN)
        Try
            Return Me.FindList(prmGaki, prmSubjectCd, -1, -1)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTestKbn As Integer) As List(Of TC_SAIYOKANTEN)
        Try
            Return Me.FindList(prmGaki, prmSubjectCd, prmTestKbn, -1)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindList(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTestKbn As Integer, ByVal prmKantenCd As Integer) As List(Of TC_SAIYOKANTEN)
        Try
            ' TeacherId and Nen are reset to wildcards, so only what was loaded limits them.
            _FindStructure.TeacherId = String.Empty
            _FindStructure.Nen = -1
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TestKbn = prmTestKbn
            _FindStructure.KantenCd = prmKantenCd
            ' FindAll returns a new list, but its items are the objects in LIST, so changing them
            ' changes LIST.
            Return LIST.FindAll(AddressOf Me.Find)
        Catch ex As Exception
            Throw
        End Try

    End Function

    Public Function FindData(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTestKbn As Integer, ByVal prmKantenCd As Integer) As TC_SAIYOKANTEN
        Try
            _FindStructure.TeacherId = String.Empty
            _FindStructure.Nen = -1
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TestKbn = prmTestKbn
            _FindStructure.KantenCd = prmKantenCd
            Dim DAT As List(Of TC_SAIYOKANTEN) = LIST.FindAll(AddressOf Me.Find)
            ' Returns the first match. With no match it returns a new object that is not in LIST;
            ' callers add it through SetData.
            If DAT.Count > 0 Then Return DAT(0)
            Return New TC_SAIYOKANTEN
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' This overload also filters on TeacherId and Nen. An empty id or -1 leaves either one open.
    ''' </summary>
    Public Function FindData(ByVal prmTeacherId As String, ByVal prmNen As Integer, ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTestKbn As Integer, ByVal prmKantenCd As Integer) As TC_SAIYOKANTEN
        Try
            _FindStructure.TeacherId = prmTeacherId
            _FindStructure.Nen = prmNen
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.TestKbn = prmTestKbn
            _FindStructure.KantenCd = prmKantenCd


            Dim DAT As List(Of TC_SAIYOKANTEN) = LIST.FindAll(AddressOf Me.Find)
            If DAT.Count > 0 Then Return DAT(0)
            Return New TC_SAIYOKANTEN

        Catch ex As Exception
            Throw
        End Try
    End Function


    Private Function Find(ByVal x As TC_SAIYOKANTEN) As Boolean
        Try
            ' A key rejects a row only when that criterion is set and differs. With criteria Gaki
            ' 2 and everything else open, a row with Gaki 2 passes for any subject, and a row with
            ' Gaki 3 fails.
            If x.TeacherId <> _FindStructure.TeacherId AndAlso
                    Not String.IsNullOrEmpty(_FindStructure.TeacherId) Then Return False
            If x.Nen <> _FindStructure.Nen AndAlso
                    _FindStructure.Nen <> -1 Then Return False
            If x.SubjectCd <> _FindStructure.SubjectCd AndAlso
                    _FindStructure.SubjectCd <> -1 Then Return False
            If x.Gaki <> _FindStructure.Gaki AndAlso
                    _FindStructure.Gaki <> -1 Then Return False
            If x.TestKbn <> _FindStructure.TestKbn AndAlso
                    _FindStructure.TestKbn <> -1 Then Return False
            If x.KantenCd <> _FindStructure.KantenCd AndAlso
                    _FindStructure.KantenCd <> -1 Then Return False
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Matches on all six keys taken from prmDAT. With no match, prmDAT itself is appended with
    ''' AddFlg 1. Otherwise the first match receives prmDAT's values through CopyProperty.
    ''' </summary>
    Public Sub SetData(ByVal prmDAT As TC_SAIYOKANTEN)
        _FindStructure.TeacherId = prmDAT.TeacherId
        _FindStructure.Nen = prmDAT.Nen
        _FindStructure.Gaki = prmDAT.Gaki
        _FindStructure.SubjectCd = prmDAT.SubjectCd
        _FindStructure.TestKbn = prmDAT.TestKbn
        _FindStructure.KantenCd = prmDAT.KantenCd
        Dim DAT As List(Of TC_SAIYOKANTEN) = LIST.FindAll(AddressOf Me.Find)
        If DAT.Count = 0 Then
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            DAT(0).CopyProperty(prmDAT)
        End If
    End Sub

    ''' <summary>
    ''' Matches on all six keys, as SetData does. The flags choose which value pairs are copied,
    ''' and DelFlg is always copied.
    ''' </summary>
    Public Sub SetData(ByVal prmDAT As TC_SAIYOKANTEN, ByVal prmHyokaKijun As Boolean, ByVal prmOmomi As Boolean)
        _FindStructure.TeacherId = prmDAT.TeacherId
        _FindStructure.Nen = prmDAT.Nen
        _FindStructure.Gaki = prmDAT.Gaki
        _FindStructure.SubjectCd = prmDAT.SubjectCd
        _FindStructure.TestKbn = prmDAT.TestKbn
        _FindStructure.KantenCd = prmDAT.KantenCd
        Dim DAT As List(Of TC_SAIYOKANTEN) = LIST.FindAll(AddressOf Me.Find)
        ' An unmatched prmDAT is added whole, whatever the two flags say.
        If DAT.Count = 0 Then
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            If prmHyokaKijun Then
                DAT(0).RitsuA = prmDAT.RitsuA
                DAT(0).RitsuB = prmDAT.RitsuB
            End If

            If prmOmomi Then
                DAT(0).TestOmomi = prmDAT.TestOmomi
                DAT(0).HojoOmomi = prmDAT.HojoOmomi
            End If

            DAT(0).DelFlg = prmDAT.DelFlg
        End If
    End Sub

    Public Sub updateM_SAIYO_KANTEN()

        Try

            ' Walks backwards so RemoveAt does not shift items not yet visited. Each row is
            ' written first, and a DelFlg of 1 then drops it from the list.
            For intIdx As Integer = LIST.Count - 1 To 0 Step -1

                LIST(intIdx).updateM_SAIYO_KANTEN(_DB)

                If LIST(intIdx).DelFlg = 1 Then
                    LIST.RemoveAt(intIdx)

                End If
            Next

        Catch ex As Exception
            Throw

        End Try

    End Sub


    ''' <summary>
    ''' For each position i, compares it with every later item using the TC_SAIYOKANTEN &gt;
    ''' operator and swaps when it is greater. After pass i, position i holds the smallest remaining
    ''' item.
    ''' </summary>
    Private Sub Sort()
        Dim DAT1 As TC_SAIYOKANTEN
        Dim DAT2 As TC_SAIYOKANTEN
        For i As Integer = 0 To LIST.Count - 1
            For j As Integer = i + 1 To LIST.Count - 1
                DAT1 = LIST(i)
                DAT2 = LIST(j)
                If DAT1 > DAT2 Then
                    LIST(i) = DAT2
                    LIST(j) = DAT1
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Marks this subject's rows for deletion by Gaki.
    ''' </summary>
    Public Sub SetDeleteFlag(ByVal blnGaki() As Boolean, ByVal prmSubjectCd As Integer)
        For Each DAT In Me.FindList(-1, prmSubjectCd)
            ' blnGaki is indexed by Gaki - 1, so it needs an entry for each Gaki other than 9 that
            ' the subject's rows hold. Gaki 9 rows are never flagged. Example: {True, False, True}
            ' flags only the Gaki 2 rows.
            If DAT.Gaki <> 9 AndAlso Not blnGaki(DAT.Gaki - 1) Then
                DAT.DelFlg = 1
            End If
        Next
    End Sub


    Public Sub SetDefault(ByVal prmSY As ComSys.SY, ByVal blnGaki() As Boolean, ByVal prmSubjectCd As Integer)
        Dim DAT As TC_SAIYOKANTEN
        ' Covers each Gaki whose blnGaki entry is True, both TestKbn values, and KantenCd 11 and
        ' 12, so three enabled Gaki give 12 rows. Rows that exist are overwritten. Missing ones
        ' come back new from FindData, and SetData adds them with AddFlg 1.
        For intGaki As Integer = 1 To 3
            If Not blnGaki(intGaki - 1) Then Continue For
            For intTestKbn As Integer = 1 To 2
                For Each intKanten As Integer In {11, 12}
                    DAT = Me.FindData(intGaki, prmSubjectCd, intTestKbn, intKanten)
                    DAT.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                    DAT.Nen = ComShare.GL.clsGlobal.G_Nen
                    DAT.Gaki = intGaki
                    DAT.SubjectCd = prmSubjectCd
                    DAT.TestKbn = intTestKbn
                    DAT.KantenCd = intKanten
                    DAT.RitsuA = 80
                    DAT.RitsuB = 60
                    DAT.TestOmomi = 1
                    DAT.HojoOmomi = 0.5D
                    ' Setting DelFlg to 0 also revives a row that SetDeleteFlag marked.
                    DAT.DelFlg = 0
                    Me.SetData(DAT)
                Next intKanten
            Next intTestKbn
        Next intGaki
    End Sub

    ''' <summary>
    ''' リストをリセットします。
    ''' </summary>
    Public Sub Reset()
        Try
            For i As Integer = LIST.Count - 1 To 0 Step -1
                ' Runs backwards because of RemoveAt. For kept rows only RitsuA, RitsuB, ModFlg
                ' and DelFlg are restored; Omomi values changed since loading stay as they are.
                If LIST(i).AddFlg = 1 Then
                    'Listに追加したが更新しなかったデータは削除
                    LIST.RemoveAt(i)
                Else
                    'それ以外はプロパティを初期値に戻す
                    LIST(i).RitsuA = LIST(i).OriginalRitsuA
                    LIST(i).RitsuB = LIST(i).OriginalRitsuB
                    LIST(i).ModFlg = 0
                    LIST(i).DelFlg = 0
                End If
            Next
            ' Restores the order given by the > operator after additions were removed.
            Sort()
        Catch ex As Exception
            Throw

        End Try

    End Sub

    '評価基準で単元テストがあったら補助簿テストに反映する
    Public Sub CopyTestToHojobo(ByVal prmSubjectCd As Integer)
        ' Takes this subject's TestKbn 1 rows for every Gaki.
        Dim lst As List(Of TC_SAIYOKANTEN) = Me.FindList(-1, prmSubjectCd, 1)
        For Each DAT1 In lst
            ' Kanten whose GetPKanten value is 13 are not copied.
            If ComShare.clsUtil.GetPKanten(DAT1.KantenCd) = 13 Then Continue For

            Dim DAT2 As TC_SAIYOKANTEN = FindData(DAT1.Gaki, DAT1.SubjectCd, 2, DAT1.KantenCd)
            ' An empty TeacherId is taken to mean FindData found no TestKbn 2 row. The new row
            ' gets weights 1 and 0.5 and is added by SetData.
            If String.IsNullOrEmpty(DAT2.TeacherId) Then
                DAT2.TeacherId = ComShare.GL.clsGlobal.G_TeacherId
                DAT2.SubjectCd = DAT1.SubjectCd
                DAT2.Gaki = DAT1.Gaki
                DAT2.Nen = DAT1.Nen
                DAT2.TestKbn = 2
                DAT2.KantenCd = DAT1.KantenCd
                DAT2.TestOmomi = 1
                DAT2.HojoOmomi = 0.5D
                SetData(DAT2)
            End If
            ' These assignments reach the listed row even for a new one, because SetData adds the
            ' object itself rather than a copy.
            DAT2.RitsuA = DAT1.RitsuA
            DAT2.RitsuB = DAT1.RitsuB

        Next

    End Sub


    Public Function AverageKijun(ByVal intGaki As Integer, ByVal prmSubjectCd As Integer, ByVal prmTestKbn As Integer, ByVal lstKanten As List(Of Integer)) As TC_SAIYOKANTEN
        ' With one kanten, the row from FindData itself is returned, so changing the result
        ' changes LIST.
        If lstKanten.Count = 1 Then Return FindData(intGaki, prmSubjectCd, prmTestKbn, lstKanten(0))

        Dim DAT As New TC_SAIYOKANTEN
        DAT.RitsuA = 0
        DAT.RitsuB = 0
        DAT.TestOmomi = 0
        DAT.HojoOmomi = 0
        Dim DAT1 As TC_SAIYOKANTEN
        For Each intKanten As Integer In lstKanten
            ' A kanten without a row adds the values of a new TC_SAIYOKANTEN.
            DAT1 = FindData(intGaki, prmSubjectCd, prmTestKbn, intKanten)
            DAT.RitsuA += DAT1.RitsuA
            DAT.RitsuB += DAT1.RitsuB
            DAT.TestOmomi += DAT1.TestOmomi
            DAT.HojoOmomi += DAT1.HojoOmomi
        Next

        ' The division is floating point before ToRoundUp with 0 digits. RitsuA values 80 and 75
        ' give 155 / 2 = 77.5, which ToRoundUp rounds and CInt turns into an Integer.
        DAT.RitsuA = CInt(ComShare.clsUtil.ToRoundUp(DAT.RitsuA / lstKanten.Count, 0))
        DAT.RitsuB = CInt(ComShare.clsUtil.ToRoundUp(DAT.RitsuB / lstKanten.Count, 0))
        ' Weights are averaged without rounding: HojoOmomi values 0.5 and 1 give 1.5 / 2 = 0.75.
        DAT.TestOmomi /= lstKanten.Count
        DAT.HojoOmomi /= lstKanten.Count
        Return DAT
    End Function

End Class
