Option Explicit On

Imports ComShare.CS
Imports ComShare.GL
Imports ComDB
Imports ComShare
Imports System.Text
Imports ComLib.XML
Imports ComLib.DB
Imports ComBase

''' <summary>
''' Holds one M_TANGEN row, keyed by TeacherId, the global clsGlobal.G_Nendo, Nen, SubjectCd and
''' TangenCd, and tracks whether that row must be inserted, updated or deleted. The editable
''' property setters raise ModFlg to 1 only when a value really changes, AddFlg starts at 1, and
''' callers set DelFlg; updateM_TANGEN reads these flags, runs a single SQL statement through the
''' given clsDB, then clears AddFlg and ModFlg. The &gt; and &lt; operators order instances by
''' SubjectCd, Gaki, Sort and TangenCd. ToString formats the list-box text, while ExistKanten and
''' GetTangenHaiten read the kanten list held by a TCN.
''' </summary>
Public Class TC_TANGEN
    ''' <summary>
    ''' Three-way result of Compare, seen from Me: 大きい means Me sorts after the argument, 小さい means
    ''' before, 等しい means every compared key matches.
    ''' </summary>
    Private Enum 比較結果
        大きい = 0
        小さい = 1
        等しい = 2
    End Enum

        ''' <summary>
        ''' The key columns are plain auto properties, so assigning them never sets ModFlg;
        ''' UpdateData and DeleteData use them to locate the row.
        ''' </summary>
        Public Property TeacherId As String = String.Empty
        Public Property Nen As Integer = -1
        Public Property SubjectCd As Integer = -1
        Public Property TangenCd As String = String.Empty

        ''' <summary>
        ''' Each backing field below starts at -1 or empty, and its setter compares against it, so
        ''' the first assignment of any different value already marks the row as modified.
        ''' </summary>
        Private _Gaki As Integer = -1
        Public Property Gaki As Integer
            Get
                Return _Gaki
            End Get
            Set(value As Integer)
                ' Assigning a value equal to the current one leaves ModFlg untouched, so reloading
                ' the same data does not trigger an UPDATE.
                If value <> _Gaki Then
                    _Gaki = value
                    ModFlg = 1
                End If
            End Set
        End Property

        Private _TangenNm As String = String.Empty
        Public Property TangenNm As String
            Get
                Return _TangenNm
            End Get
            Set(value As String)
                If value <> _TangenNm Then
                    _TangenNm = value
                    ModFlg = 1
                End If
            End Set
        End Property

        Private _TangenKbn As Integer = -1
        Public Property TangenKbn As Integer
            Get
                Return _TangenKbn
            End Get
            Set(value As Integer)
                If value <> _TangenKbn Then
                    _TangenKbn = value
                    ModFlg = 1
                End If
            End Set
        End Property

        Private _Sort As Integer = -1
        Public Property Sort As Integer
            Get
                Return _Sort
            End Get
            Set(value As Integer)
                If value <> _Sort Then
                    _Sort = value
                    ModFlg = 1
                End If
            End Set
        End Property

        Private _JisakuFlg As Integer = -1
        Public Property JisakuFlg As Integer
            Get
                Return _JisakuFlg
            End Get
            Set(value As Integer)
                If value <> _JisakuFlg Then
                    _JisakuFlg = value
                    ModFlg = 1
                End If
            End Set
        End Property

        Private _Gengo As Integer = -1
        Public Property Gengo As Integer
            Get
                Return _Gengo
            End Get
            Set(value As Integer)
                If value <> _Gengo Then
                    _Gengo = value
                    ModFlg = 1
                End If
            End Set
        End Property

        Private _Status As Integer = -1
        Public Property Status As Integer
            Get
                Return _Status
            End Get
            Set(value As Integer)
                ' OriginalStatus captures the first Status assigned while it is still -1, giving
                ' the loaded value to compare against later edits; updateM_TANGEN refreshes it
                ' after saving.
                If OriginalStatus = -1 Then OriginalStatus = value
                If value <> _Status Then
                    _Status = value
                    ModFlg = 1
                End If
            End Set
        End Property

        Private _OmomiRitsu As Integer = -1
        Public Property OmomiRitsu As Integer
            Get
                Return _OmomiRitsu
            End Get
            Set(value As Integer)
                If value <> _OmomiRitsu Then
                    _OmomiRitsu = value
                    ModFlg = 1
                End If
            End Set
        End Property

        Private _Nerai As String = String.Empty
        Public Property Nerai As String
            Get
                Return _Nerai
            End Get
            Set(value As String)
                If value <> _Nerai Then
                    _Nerai = value
                    ModFlg = 1
                End If
            End Set
        End Property

        Private _HyojiFlg As Integer = -1
        Public Property HyojiFlg As Integer
            Get
                Return _HyojiFlg
            End Get
            Set(value As Integer)
                If value <> _HyojiFlg Then
                    _HyojiFlg = value
                    ModFlg = 1
                End If
            End Set
        End Property

        Private _HozonFlg As Integer = -1
        Public Property HozonFlg As Integer
            Get
                Return _HozonFlg
            End Get
            Set(value As Integer)
                If value <> _HozonFlg Then
                    _HozonFlg = value
                    ModFlg = 1
                End If
            End Set
        End Property

        Private _HoryuFlg As Integer = -1
        Public Property HoryuFlg As Integer
            Get
                Return _HoryuFlg
            End Get
            Set(value As Integer)
                If value <> _HoryuFlg Then
                    _HoryuFlg = value
                    ModFlg = 1
                End If
            End Set
        End Property

        ''' <summary>
        ''' TaidoFlg is written by both INSERT and UPDATE, but as a plain auto property it does not
        ''' set ModFlg, so changing only this value does not cause an update on its own.
        ''' </summary>
        Public Property TaidoFlg As Integer = -1
        Public Property OriginalStatus As Integer = -1
        Public Property MiniTestOmomi As Double = -1
        Public Property BaseHaitenGoukei As Integer = -1
        Public Property BaseHyokaAGoukei As Integer = -1
        Public Property BaseHyokaBGoukei As Integer = -1
        Public Property HyokaARitu As Integer = -1
        Public Property HyokaBRitu As Integer = -1
        Public Property HaitenGoukei As Integer = -1
        Public Property HyokaAGoukei As Integer = -1
        Public Property HyokaBGoukei As Integer = -1
        ''' <summary>
        ''' New instances default to AddFlg 1, so updateM_TANGEN inserts them unless a loader sets
        ''' AddFlg to 0 for rows that already exist.
        ''' </summary>
        Public Property AddFlg As Integer = 1
        ''' <summary>
        ''' Set to 1 by the change-tracking setters and reset to 0 by updateM_TANGEN after saving.
        ''' </summary>
        Public Property ModFlg As Integer = -1
        ''' <summary>
        ''' When 1, the row is deleted and the other flags are ignored; updateM_TANGEN does not
        ''' reset it.
        ''' </summary>
        Public Property DelFlg As Integer = -1
        ''' <summary>
        ''' DataExist and UseMark only affect ToString, choosing between the ★ prefix, the blank
        ''' prefix, or none.
        ''' </summary>
        Public Property DataExist As Boolean = False
        Public Property UseMark As Boolean = False

        ''' <summary>
        ''' Copies the editable values and DelFlg through the tracking setters, so each differing
        ''' value sets ModFlg to 1; the key properties, TaidoFlg and AddFlg are not copied.
        ''' </summary>
        Public Sub CopyProperty(prmDAT As TC_TANGEN)
            Gaki = prmDAT.Gaki
            TangenNm = prmDAT.TangenNm
            TangenKbn = prmDAT.TangenKbn
            Sort = prmDAT.Sort
            JisakuFlg = prmDAT.JisakuFlg
            Gengo = prmDAT.Gengo
            ' Status goes through its setter, so OriginalStatus changes here only if it is still
            ' -1 on this instance.
            Status = prmDAT.Status
            OmomiRitsu = prmDAT.OmomiRitsu
            Nerai = prmDAT.Nerai
            HyojiFlg = prmDAT.HyojiFlg
            HozonFlg = prmDAT.HozonFlg
            HoryuFlg = prmDAT.HoryuFlg

            DelFlg = prmDAT.DelFlg
        End Sub
        ''' <summary>
        ''' Compares level by level and returns at the first difference: SubjectCd, then Gaki, then
        ''' Sort, then TangenCd. String keys follow the file's Option Compare setting.
        ''' </summary>
        Private Function Compare(DAT As TC_TANGEN) As 比較結果
            If Me.SubjectCd < DAT.SubjectCd Then Return 比較結果.小さい
            If Me.SubjectCd > DAT.SubjectCd Then Return 比較結果.大きい
            ' A Gaki of 0 sorts after every nonzero Gaki. For example, with equal SubjectCd, an
            ' item with Gaki 0 against one with Gaki 2 returns 大きい, so the Gaki 2 item comes
            ' first.
            If Me.Gaki = 0 Then
                If DAT.Gaki <> 0 Then Return 比較結果.大きい
            Else
                If DAT.Gaki = 0 Then Return 比較結果.小さい
                If Me.Gaki > DAT.Gaki Then Return 比較結果.大きい
                If Me.Gaki < DAT.Gaki Then Return 比較結果.小さい
            End If
            If Me.Sort < DAT.Sort Then Return 比較結果.小さい
            If Me.Sort > DAT.Sort Then Return 比較結果.大きい
            If Me.TangenCd < DAT.TangenCd Then Return 比較結果.小さい
            If Me.TangenCd > DAT.TangenCd Then Return 比較結果.大きい
            Return 比較結果.等しい
        End Function
        ''' <summary>
        ''' Both operators return False when Compare gives 等しい, so two instances with identical keys
        ''' are neither greater nor less than each other.
        ''' </summary>
        Public Shared Operator >(DAT1 As TC_TANGEN, DAT2 As TC_TANGEN) As Boolean
            If DAT1.Compare(DAT2) = 比較結果.大きい Then Return True
            Return False
        End Operator
        Public Shared Operator <(DAT1 As TC_TANGEN, DAT2 As TC_TANGEN) As Boolean
            If DAT1.Compare(DAT2) = 比較結果.小さい Then Return True
            Return False
        End Operator
        ''' <summary>
        ''' Runs at most one statement, with priority delete, then insert, then update; a row with
        ''' no flag set runs nothing but still has its flags reset.
        ''' </summary>
        Public Sub updateM_TANGEN(prmDB As clsDB)
            Try
                If Me.DelFlg = 1 Then
                    Call DeleteData(prmDB)
                ElseIf Me.AddFlg = 1 Then
                    Call InsertData(prmDB)
                ElseIf Me.ModFlg = 1 Then
                    Call UpdateData(prmDB)
                End If
                '状態を元に戻す
                Me.OriginalStatus = Me.Status
                Me.AddFlg = 0
                Me.ModFlg = 0
            Catch ex As Exception
                Throw
            End Try
        End Sub
        ''' <summary>
        ''' Writes all 18 columns. Nendo comes from clsGlobal.G_Nendo rather than from this
        ''' instance, so the global must already hold the target year.
        ''' </summary>
        Private Sub InsertData(prmDB As clsDB)
            Try
                Dim sb As New StringBuilder()

                sb.AppendLine(" INSERT INTO M_TANGEN ( ")
                sb.AppendLine("      TeacherId ")
                sb.AppendLine("     ,Nendo ")
                sb.AppendLine("     ,Nen ")
                sb.AppendLine("     ,Gaki")
                sb.AppendLine("     ,SubjectCd ")
                sb.AppendLine("     ,TangenCd")
                sb.AppendLine("     ,TangenNm ")
                sb.AppendLine("     ,TangenKbn ")
                sb.AppendLine("     ,Sort ")
                sb.AppendLine("     ,JisakuFlg ")
                sb.AppendLine("     ,Gengo ")
                sb.AppendLine("     ,Status ")
                sb.AppendLine("     ,OmomiRitsu ")
                sb.AppendLine("     ,Nerai ")
                sb.AppendLine("     ,HyojiFlg ")
                sb.AppendLine("     ,HozonFlg ")
                sb.AppendLine("     ,HoryuFlg ")
                sb.AppendLine("     ,TaidoFlg ")
                sb.AppendLine(" ) VALUES ( ")
                sb.AppendLine("      " & clsUtil.gfncNullCnvStr(Me.TeacherId))
                ' Numeric values are turned into strings first and then passed through
                ' clsUtil.gfncNullCnvInt before being concatenated into the SQL text.
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(clsGlobal.G_Nendo.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Gaki.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.TangenCd))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.TangenNm))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.TangenKbn.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Sort.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.JisakuFlg.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Gengo.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.Status.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.OmomiRitsu.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvStr(Me.Nerai))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.HyojiFlg.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.HozonFlg.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.HoryuFlg.ToString()))
                sb.AppendLine("     ," & clsUtil.gfncNullCnvInt(Me.TaidoFlg.ToString()))
                sb.AppendLine(" ) ")

                prmDB.Execute(sb.ToString, False)
            Catch ex As Exception
                Throw
            End Try
        End Sub
        ''' <summary>
        ''' Rewrites every non-key column, Gaki included, for the row matched by the five key
        ''' columns; changing TangenCd, Nen or SubjectCd on the instance would make this match a
        ''' different row or no row.
        ''' </summary>
        Private Sub UpdateData(prmDB As clsDB)
            Try
                Dim sb As New StringBuilder()

                sb.AppendLine(" UPDATE M_TANGEN SET ")
                sb.AppendLine("      Gaki = " & clsUtil.gfncNullCnvInt(Me.Gaki.ToString()))
                sb.AppendLine("     ,TangenNm = " & clsUtil.gfncNullCnvStr(Me.TangenNm))
                sb.AppendLine("     ,TangenKbn = " & clsUtil.gfncNullCnvInt(Me.TangenKbn.ToString()))
                sb.AppendLine("     ,Sort = " & clsUtil.gfncNullCnvInt(Me.Sort.ToString()))
                sb.AppendLine("     ,JisakuFlg = " & clsUtil.gfncNullCnvInt(Me.JisakuFlg.ToString()))
                sb.AppendLine("     ,Gengo = " & clsUtil.gfncNullCnvInt(Me.Gengo.ToString()))
                sb.AppendLine("     ,Status = " & clsUtil.gfncNullCnvInt(Me.Status.ToString()))
                sb.AppendLine("     ,OmomiRitsu = " & clsUtil.gfncNullCnvInt(Me.OmomiRitsu.ToString()))
                sb.AppendLine("     ,Nerai = " & clsUtil.gfncNullCnvStr(Me.Nerai))
                sb.AppendLine("     ,HyojiFlg = " & clsUtil.gfncNullCnvInt(Me.HyojiFlg.ToString()))
                sb.AppendLine("     ,HozonFlg = " & clsUtil.gfncNullCnvInt(Me.HozonFlg.ToString()))
                sb.AppendLine("     ,HoryuFlg = " & clsUtil.gfncNullCnvInt(Me.HoryuFlg.ToString()))
                sb.AppendLine("     ,TaidoFlg = " & clsUtil.gfncNullCnvInt(Me.TaidoFlg.ToString()))
                sb.AppendLine(" WHERE ")
                ' The always-true 0 = 0 lets every following key condition begin uniformly with
                ' AND.
                sb.AppendLine("     0 = 0 ")
                sb.AppendLine(" AND ")
                sb.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
                sb.AppendLine(" AND ")
                sb.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(clsGlobal.G_Nendo.ToString()))
                sb.AppendLine(" AND ")
                sb.AppendLine("     Nen = " & clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
                sb.AppendLine(" AND ")
                sb.AppendLine("     SubjectCd = " & clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString()))
                sb.AppendLine(" AND ")
                sb.AppendLine("     TangenCd = " & clsUtil.gfncNullCnvStr(Me.TangenCd))

                prmDB.Execute(sb.ToString, False)
            Catch ex As Exception
                Throw
            End Try
        End Sub
        ''' <summary>
        ''' Removes the row matched by the same five-column key as UpdateData, including the global
        ''' Nendo.
        ''' </summary>
        Private Sub DeleteData(prmDB As clsDB)
            Try
                Dim sb As New StringBuilder()

                sb.AppendLine(" DELETE FROM M_TANGEN ")
                sb.AppendLine(" WHERE ")
                sb.AppendLine("     0 = 0 ")
                sb.AppendLine(" AND ")
                sb.AppendLine("     TeacherId = " & clsUtil.gfncNullCnvStr(Me.TeacherId))
                sb.AppendLine(" AND ")
                sb.AppendLine("     Nendo = " & clsUtil.gfncNullCnvInt(clsGlobal.G_Nendo.ToString()))
                sb.AppendLine(" AND ")
                sb.AppendLine("     Nen = " & clsUtil.gfncNullCnvInt(Me.Nen.ToString()))
                sb.AppendLine(" AND ")
                sb.AppendLine("     SubjectCd = " & clsUtil.gfncNullCnvInt(Me.SubjectCd.ToString()))
                sb.AppendLine(" AND ")
                sb.AppendLine("     TangenCd = " & clsUtil.gfncNullCnvStr(Me.TangenCd))

                prmDB.Execute(sb.ToString, False)
            Catch ex As Exception
                Throw
            End Try
        End Sub
        ''' <summary>
        ''' リストボックスで表示したい文字列を取得
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim rtn As String = String.Empty

            'マークを使わない場合
            If Me.UseMark = False Then
                rtn = Me.TangenNm
            Else
                'マークを使う場合
                '「★」→指導案のデータあり
                If Me.DataExist Then
                    rtn = "★" & Me.TangenNm
                Else
                    ' The full-width space stands in for ★ so that unmarked names line up with
                    ' marked ones in the list box.
                    rtn = "　" & Me.TangenNm
                End If
            End If

            Return rtn
        End Function
        ''' <summary>
        ''' 単元指定＆科目（漢字・言葉）指定で観点があるか
        ''' </summary>
        Public Function ExistKanten(prmTCN As TCN, prmGaki As Integer, prmSubjectCd As Integer, prmKantenCd As Integer) As Boolean
            ' Gaki and SubjectCd come from the arguments rather than from this instance; only
            ' TangenCd is taken from Me.
            Dim ary As List(Of TC_KANTEN) = prmTCN.L_TC_KANTEN.PickupKanten(prmGaki, prmSubjectCd, Me.TangenCd)
            Dim rtn As Boolean = False
            ' Linear search that stops at the first matching KantenCd; an empty list returns
            ' False.
            For Each kanten As TC_KANTEN In ary
                If kanten.KantenCd = prmKantenCd Then
                    rtn = True
                    Exit For
                End If
            Next
            Return rtn
        End Function
        ''' <summary>
        ''' 単元ごとの配点を取得
        ''' </summary>
        Public Function GetTangenHaiten(prmTCN As TCN) As Integer
            Dim rtn As Integer = 0
            ' Sums the points of every kanten listed for this unit's Gaki, SubjectCd and TangenCd;
            ' an empty list gives 0.
            For Each kanten As TC_KANTEN In prmTCN.L_TC_KANTEN.FindList(Me.Gaki, Me.SubjectCd, Me.TangenCd)
                ' Only subject 漢字_言葉, compared as a string through ToID, excludes certain kanten;
                ' for every other subject each kanten counts.
                If Me.SubjectCd.ToString = clsCst.教科コード.漢字_言葉.ToID Then
                    ' With Gengo 0, C_知技漢字 and C_知技言葉 are skipped, and otherwise C_知技知技 is
                    ' skipped. For example, with Gengo 0 and the kanten C_知技漢字, C_知技言葉 and one
                    ' other, only the other contributes.
                    If Me.Gengo = 0 Then
                        If kanten.KantenCd = clsCst.C_知技漢字 OrElse kanten.KantenCd = clsCst.C_知技言葉 Then
                            Continue For
                        End If
                    Else
                        If kanten.KantenCd = clsCst.C_知技知技 Then
                            Continue For
                        End If
                    End If
                End If
                ' Each kanten's HaitenEx goes through clsUtil.ToRoundDown with 0 digits and CInt
                ' before it is added, so the total is built from per-kanten integers.
                rtn += CInt(clsUtil.ToRoundDown(kanten.HaitenEx, 0))
            Next
            Return rtn
        End Function
End Class
