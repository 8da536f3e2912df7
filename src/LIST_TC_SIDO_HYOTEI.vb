''' <summary>
''' Loads one teacher's M_SIDO_HYOTEI rows for a given Nen and the global Nendo into an in-memory
''' list, lets callers search and edit that list, then writes the entries back one by one. The
''' constructor runs SelectList, which calls SelectData for the query and turns each row into a
''' TC_SIDO_HYOTEI. FindList, FindData and SetData each store their keys in _FindStructure and then
''' call LIST.FindAll with Find, which reads those keys, so every search overwrites the keys of the
''' one before. The _DB given to the constructor serves both the load and updateM_SIDO_HYOTEI.
''' </summary>
Public Class LIST_TC_SIDO_HYOTEI
    Public Property LIST() As Generic.List(Of TC_SIDO_HYOTEI)
    Private _DB As ComLib.DB.clsDB = Nothing
    ''' <summary>
    ''' Search keys read by Find; -1 in either field matches any value in that field.
    ''' </summary>
    Private _FindStructure As FindStructure = Nothing

    '// 構造体===>
    Private Structure FindStructure
        Dim Gaki As Integer
        Dim SubjectCd As Integer
    End Structure

    Public Sub New(ByVal prmDB As ComLib.DB.clsDB, _
                   ByVal prmTeacherId As String, _
                   ByVal prmNen As Integer _
                    )
        Try
            _DB = prmDB
            Call SelectList(prmTeacherId, prmNen)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub SelectList(ByVal prmTeacherId As String, ByVal prmNen As Integer)
        Dim drwData As DataRow
        Dim Tmp As TC_SIDO_HYOTEI

        Try
            ' The list is replaced on each load, so a query that returns no rows leaves LIST empty
            ' rather than Nothing.
            LIST = New List(Of TC_SIDO_HYOTEI)
            Using dtbData As DataTable = SelectData(prmTeacherId, prmNen)
                For Each drwData In dtbData.Rows

                    Tmp = New TC_SIDO_HYOTEI()
                    Tmp.TeacherId = drwData("TeacherId").ToString
                    Tmp.Nen = ComShare.clsUtil.gfncNullDefInt(drwData("Nen").ToString)
                    Tmp.Gaki = ComShare.clsUtil.gfncNullDefInt(drwData("Gaki").ToString)
                    Tmp.SubjectCd = ComShare.clsUtil.gfncNullDefInt(drwData("SubjectCd").ToString)
                    Tmp.AutoFlg = ComShare.clsUtil.gfncNullDefInt(drwData("AutoFlg").ToString)
                    Tmp.HyoteiA = ComShare.clsUtil.gfncNullDefDec(drwData("HyoteiA").ToString)
                    Tmp.HyoteiB = ComShare.clsUtil.gfncNullDefDec(drwData("HyoteiB").ToString)

                    ' Loaded rows start with both flags at 0; only SetData sets AddFlg to 1, and
                    ' only for entries not already in LIST.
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
            stbSQL.AppendLine("     ,Gaki")
            stbSQL.AppendLine("     ,SubjectCd")
            stbSQL.AppendLine("     ,AutoFlg")
            stbSQL.AppendLine("     ,HyoteiA")
            stbSQL.AppendLine("     ,HyoteiB")
            stbSQL.AppendLine(" FROM ")
            stbSQL.AppendLine("     M_SIDO_HYOTEI ")
            stbSQL.AppendLine(" WHERE ")
            ' The always-true 0 = 0 lets every later condition begin with AND.
            stbSQL.AppendLine("     0 = 0 ")
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     TeacherId = " & ComShare.clsUtil.gfncNullCnvStr(prmTeacherId))
            stbSQL.AppendLine(" AND ")
            ' Nendo comes from the global G_Nendo rather than a parameter, so the same teacher and
            ' Nen load different rows when that global changes.
            stbSQL.AppendLine("     Nendo = " & ComShare.clsUtil.gfncNullCnvInt(ComShare.GL.clsGlobal.G_Nendo.ToString))
            stbSQL.AppendLine(" AND ")
            stbSQL.AppendLine("     Nen = " & ComShare.clsUtil.gfncNullCnvInt(prmNen.ToString))
            ' Rows arrive sorted by Gaki then SubjectCd, and LIST keeps that order until SetData
            ' appends new entries at the end.
            stbSQL.AppendLine(" ORDER BY ")
            stbSQL.AppendLine("      Gaki ")
            stbSQL.AppendLine("     ,SubjectCd ")

            ret = _DB.Fill(stbSQL.ToString)
            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindList(ByVal prmGaki As Integer) As Generic.List(Of TC_SIDO_HYOTEI)
        Try
            '//メンバー設定
            _FindStructure.Gaki = prmGaki
            ' SubjectCd -1 is the wildcard, so FindList(2) returns every entry with Gaki 2
            ' whatever its subject; passing -1 as prmGaki returns the whole list.
            _FindStructure.SubjectCd = -1

            '//検索実行
            Dim lst As Generic.List(Of TC_SIDO_HYOTEI) = _
                    LIST.FindAll(AddressOf Find)

            Return lst
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindData(ByVal prmGaki As Integer, ByVal prmSubjectCd As Integer) As TC_SIDO_HYOTEI
        Try
            '//メンバー設定
            _FindStructure.Gaki = prmGaki
            _FindStructure.SubjectCd = prmSubjectCd

            '//検索実行
            Dim lst As Generic.List(Of TC_SIDO_HYOTEI) = _
                    LIST.FindAll(AddressOf Find)

            ' When nothing matches, a new empty TC_SIDO_HYOTEI is returned instead of Nothing, and
            ' it is not added to LIST.
            If lst.Count = 0 Then
                Return New TC_SIDO_HYOTEI()
            Else
                Return lst(0)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function Find(ByVal x As TC_SIDO_HYOTEI) As Boolean
        Try
            ' An entry is rejected only when a key is set (not -1) and differs; e.g. keys Gaki 1
            ' and SubjectCd -1 accept Gaki 1 with SubjectCd 5 but reject Gaki 2 with SubjectCd 5.
            If (x.Gaki <> _FindStructure.Gaki AndAlso _FindStructure.Gaki <> -1) OrElse _
                (x.SubjectCd <> _FindStructure.SubjectCd AndAlso _FindStructure.SubjectCd <> -1) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Sub SetData(ByVal prmDAT As TC_SIDO_HYOTEI)
        '// メンバー設定
        _FindStructure.Gaki = prmDAT.Gaki
        _FindStructure.SubjectCd = prmDAT.SubjectCd

        Dim lst As Generic.List(Of TC_SIDO_HYOTEI) = _
                LIST.FindAll(AddressOf Find)

        ' With no match the incoming object itself is flagged AddFlg = 1 and appended; otherwise
        ' the first match takes the incoming values through CopyProperty and prmDAT is not stored.
        If lst.Count = 0 Then
            prmDAT.AddFlg = 1
            LIST.Add(prmDAT)
        Else
            lst.Item(0).CopyProperty(prmDAT)

        End If
    End Sub

    Public Sub updateM_SIDO_HYOTEI()
        Try

            ' Walks backwards so RemoveAt on index i does not shift entries that have not been
            ' visited yet.
            For i As Integer = LIST.Count - 1 To 0 Step -1
                LIST.Item(i).updateM_SIDO_HYOTEI(_DB)
                ' Each entry's own update runs first with the shared _DB; entries whose DelFlg is
                ' 1 afterwards are dropped from LIST.
                If LIST.Item(i).DelFlg = 1 Then
                    LIST.RemoveAt(i)
                End If
            Next
        Catch ex As Exception
            Throw

        End Try
    End Sub
End Class
