''' <summary>
''' Loads one teacher's M_SINDAN_BUNMATSU rows for the global Nendo, optionally narrowed to one Nen,
''' into an in-memory list that callers search, add to or change and then write back entry by entry.
''' SelectList turns the rows from SelectData into TC_SINDAN_BUNMATSU objects. The search methods
''' and SetData put their keys into _FindStructure before LIST.FindAll calls Find, which reads them,
''' so each search overwrites the previous keys and searches on one instance have to run one at a
''' time. updateM_SINDAN_BUNMATSU uses the same _DB given to the constructor.
''' </summary>
Public Class LIST_TC_SINDAN_BUNMATSU
    Public Property LIST() As Generic.List(Of TC_SINDAN_BUNMATSU)
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' Search keys for Find: -1 in Nen or SubjectCd, or an empty or Nothing Hyoka, matches any
    ''' value in that field.
    ''' </summary>
    Private _FindStructure As FindStructure = Nothing

    '// 構造体===>
    Private Structure FindStructure
        Dim Nen As Integer
        Dim SubjectCd As Integer
        Dim Hyoka As String
    End Structure

    ''' <summary>
    ''' Starts with an empty list and runs no query, so entries exist only once SetData adds them.
    ''' </summary>
    Public Sub New(ByVal prmDB As ComLib.DB.clsDB)
        LIST = New Generic.List(Of TC_SINDAN_BUNMATSU)
        _DB = prmDB
    End Sub

    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, _
                   ByVal prmTeacherId As String, _
                   ByVal prmNen As Integer _
                    )
        Try
            _DB = prmDB
            ' When the query succeeds, SelectList leaves LIST set even if no rows come back.
            Call SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Dim drwData As DataRow
        Dim Tmp As TC_SINDAN_BUNMATSU

        Try
            LIST = New List(Of TC_SINDAN_BUNMATSU)
            Using dtbData As DataTable = SelectData(prmTeacherId, prmNen)
                For Each drwData In dtbData.Rows

                    Tmp = New TC_SINDAN_BUNMATSU()
                    Tmp.TeacherId = drwData("TeacherId").ToString
                    Tmp.Nen = ComShare.clsUtil.gfncNullDefInt(drwData("Nen").ToString)
                    Tmp.SubjectCd = ComShare.clsUtil.gfncNullDefInt(drwData("SubjectCd").ToString)
                    ' Hyoka and Bunmatsu are kept as the row's text, with no conversion.
                    Tmp.Hyoka = drwData("Hyoka").ToString
                    Tmp.Bunmatsu = drwData("Bunmatsu").ToString

                    Tmp.AddFlg = 0                         '//修正時に使用予定
                    Tmp.ModFlg = 0                         '//修正時に使用予定

                    LIST.Add(Tmp)

                Next drwData
            End Using

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Function SelectData(ByVal prmTeacherId As String, ByVal prmNen As Integer) As DataTable
        Try
            Dim ret As DataTable = Nothing
            Dim stbSQL As New System.Text.StringBuilder

            stbSQL.AppendLine(" SELECT ")
            stbSQL.AppendLine("      TeacherId")
            stbSQL.AppendLine("     ,Nen")
            stbSQL.AppendLine("     ,SubjectCd")
            stbSQL.AppendLine("     ,Hyoka")
            stbSQL.AppendLine("     ,Bunmatsu")
            stbSQL.AppendLine(" FROM ")
            stbSQL.AppendLine("     M_SINDAN_BUNMATSU ")
            stbSQL.AppendLine(" WHERE ")
            stbSQL.AppendLine("     0 = 0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))

            ' Passing -1 as prmNen drops the Nen condition and loads every Nen for this teacher
            ' and Nendo.
            If prmNen <> -1 Then
                stbSQL.AppendLine(" AND ")
                stbSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString))
            End If

            ' Rows are sorted by SubjectCd then Hyoka, and FindList results keep that order for
            ' loaded entries.
            stbSQL.AppendLine(" ORDER BY ")
            stbSQL.AppendLine("      SubjectCd ")
            stbSQL.AppendLine("     ,Hyoka ")

            ret = _DB.Fill(stbSQL.ToString)
            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function

    '動的な変更が必要な場合はパラメータかクラス内に変数で対応すること
    Public Function FindList(ByVal prmSubjectCd As Integer) As Generic.List(Of TC_SINDAN_BUNMATSU)
        Try
            ' An empty Hyoka is the wildcard, so this returns every entry with the given
            ' SubjectCd.
            Return FindList(prmSubjectCd, String.Empty)
        Catch ex As Exception
            Throw
        End Try
    End Function

    '動的な変更が必要な場合はパラメータかクラス内に変数で対応すること
    Public Function FindList(ByVal prmSubjectCd As Integer, ByVal prmHyoka As String) As Generic.List(Of TC_SINDAN_BUNMATSU)
        Try
            '//メンバー設定
            _FindStructure.Nen = -1
            ' Nen is set to -1 just before this, so entries of any Nen match; only SetData
            ' searches by Nen.
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.Hyoka = prmHyoka

            '//検索実行
            Dim lst As Generic.List(Of TC_SINDAN_BUNMATSU) = _
                    LIST.FindAll(AddressOf Find)

            Return lst
        Catch ex As Exception
            Throw
        End Try
    End Function

    '動的な変更が必要な場合はパラメータかクラス内に変数で対応すること
    Public Function FindData(ByVal prmSubjectCd As Integer, ByVal prmHyoka As String) As TC_SINDAN_BUNMATSU
        Try
            '//メンバー設定
            _FindStructure.Nen = -1
            _FindStructure.SubjectCd = prmSubjectCd
            _FindStructure.Hyoka = prmHyoka

            '//検索実行
            Dim lst As Generic.List(Of TC_SINDAN_BUNMATSU) = _
                    LIST.FindAll(AddressOf Find)

            ' No match yields a new empty TC_SINDAN_BUNMATSU, which is not added to LIST.
            If lst.Count = 0 Then
                Return New TC_SINDAN_BUNMATSU()
            Else
                Return lst(0)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function Find(ByVal x As TC_SINDAN_BUNMATSU) As Boolean
        Try
            ' An entry fails only on a key that is set and differs; e.g. keys Nen -1, SubjectCd 3
            ' and Hyoka "" accept any entry whose SubjectCd is 3.
            If (x.Nen <> _FindStructure.Nen AndAlso _FindStructure.Nen <> -1) OrElse _
                (x.SubjectCd <> _FindStructure.SubjectCd AndAlso _FindStructure.SubjectCd <> -1) OrElse _
                 (x.Hyoka <> _FindStructure.Hyoka AndAlso String.IsNullOrEmpty(_FindStructure.Hyoka) = False) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' All three keys come from prmDAT here, but an empty Hyoka is still a wildcard, so such a
    ''' prmDAT matches the first entry of its Nen and SubjectCd whatever that entry's Hyoka.
    ''' </summary>
    Public Sub SetData(ByVal prmDAT As TC_SINDAN_BUNMATSU)
        '// メンバー設定
        _FindStructure.Nen = prmDAT.Nen
        _FindStructure.SubjectCd = prmDAT.SubjectCd
        _FindStructure.Hyoka = prmDAT.Hyoka

        Dim lst As Generic.List(Of TC_SINDAN_BUNMATSU) = _
                LIST.FindAll(AddressOf Find)

        ' With no match prmDAT itself is flagged AddFlg = 1 and appended; otherwise its values are
        ' copied onto the first match by CopyProperty.
        If lst.Count = 0 Then
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            lst.Item(0).CopyProperty(prmDAT)

        End If
    End Sub

    Public Sub updateM_SINDAN_BUNMATSU()
        Try

            ' Iterates from the end so removing index i leaves the lower indices still to be
            ' visited unchanged.
            For i As Integer = LIST.Count - 1 To 0 Step -1
                LIST.Item(i).updateM_SINDAN_BUNMATSU(_DB)
                ' Entries whose DelFlg is 1 after their own update are removed from LIST.
                If LIST.Item(i).DelFlg = 1 Then
                    LIST.RemoveAt(i)
                End If
            Next
        Catch ex As Exception
            Throw

        End Try
    End Sub

End Class
