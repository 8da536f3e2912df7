' Builds a list of subject entries for a Nen, Gaki and SubjectCd grid, loaded either from saved
' format tables or from the default table S_TOKUGAKU_YOSU_DEFAULT. Data moves from a SQL query
' into a DataTable, then into TC_TOKUGAKU_YOSU_SAVE items in LIST. The Find* methods filter LIST
' by writing their criteria into the shared _FindStructure field and then calling LIST.FindAll
' with the Find predicate, where -1 means "any". The editing helpers (SetSubjectSort, Sort,
' CopyPreviousGaki) change LIST in memory, and Save writes LIST back by deleting and then
' re-inserting every row for one format name.
Option Explicit On
Option Strict On

Imports Microsoft.VisualBasic
Imports ComLib.Except
Imports System.Text
Imports ComShare.clsUtil.Status
Imports ComShare.GL.clsGlobal
Imports ComShare.clsCodeStr

Imports ComShare
Imports ComLib
Imports ComLib.DB


''' <summary>
''' LIST_TC_TOKUGAKU_YOSU_SAVE
''' </summary>
''' <remarks></remarks>
Public Class LIST_TC_TOKUGAKU_YOSU_SAVE
	''' <summary>
	''' Holds the working set that every query, filter and save in this class acts on; each load
	''' method either replaces it or clears it first.
	''' </summary>
	Public Property LIST As List(Of TC_TOKUGAKU_YOSU_SAVE)
	''' <summary>
	''' Set only by the parameterised constructor, and read only by SelectData; the other load and
	''' save methods take their DB object as an argument.
	''' </summary>
	Private _DB As ComLib.DB.clsDB = Nothing
	
	''' <summary>
	''' 新規にインスタンス化されたら初期化する
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		LIST = New List(Of TC_TOKUGAKU_YOSU_SAVE)
	End Sub
	
	''' <summary>
	''' Loads straight away, so a failed query propagates out of the constructor and no instance is
	''' returned.
	''' </summary>
	Public Sub New(prmDB As ComLib.DB.clsDB, prmTeacherId As String, prmNen As Integer)
		Try
			_DB = prmDB
			SelectList(prmTeacherId, prmNen)
		Catch ex As Exception
			Throw
		End Try
	End Sub
	
	Private Sub SelectList(prmTeacherId As String, prmNen As Integer)
		Try
			' A fresh list is assigned instead of clearing, so any list a caller got earlier from
			' the LIST property keeps its old contents.
			Me.LIST = New List(Of TC_TOKUGAKU_YOSU_SAVE)
			
			Using dt As DataTable = SelectData(prmTeacherId, prmNen)
				
				For Each dr As DataRow In dt.Rows
					Dim x As New TC_TOKUGAKU_YOSU_SAVE
					x.TeacherId = dr("TeacherId").ToString()
					x.SyoshikiMei = dr("SyoshikiMei").ToString()
					' Numeric columns go through ToString before conversion, so a DBNull reaches
					' gfncNullDefInt as an empty string.
					x.Nen = clsUtil.gfncNullDefInt(dr("Nen").ToString())
					x.Gaki = clsUtil.gfncNullDefInt(dr("Gaki").ToString())
					x.SubjectCd = clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
					x.SubjectNm = dr("SubjectNm").ToString()
					x.SubjectNm2 = dr("SubjectNm2").ToString()
					x.Komoku = dr("Komoku").ToString()
					x.HyojiFlg = clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString())
					x.KyokaSort = clsUtil.gfncNullDefInt(dr("KyokaSort").ToString())
					
					LIST.Add(x)
				Next
			End Using
		Catch ex As Exception
			Throw
		End Try
	End Sub
	
	''' <summary>
	''' Joins the format table (A) to its saved entries (B) and subject names (C); because both
	''' joins are inner, an entry with no matching C row on all four keys is dropped.
	''' </summary>
	Private Function SelectData(prmTeacherId As String, prmNen As Integer) As DataTable
		Try
			Dim dt As DataTable = Nothing
			Dim sql As New StringBuilder
			
			sql.AppendLine(" SELECT ")
			sql.AppendLine("      A.TeacherId ")
			sql.AppendLine("     ,A.SyoshikiMei ")
			sql.AppendLine("     ,B.Nen ")
			sql.AppendLine("     ,B.Gaki ")
			sql.AppendLine("     ,B.SubjectCd ")
			' C.Yobi1 is returned under the name SubjectNm and C.SubjectNm under SubjectNm2, so
			' the two properties do not hold same-named columns.
			sql.AppendLine("     ,C.Yobi1 AS SubjectNm ")
			sql.AppendLine("     ,C.SubjectNm AS SubjectNm2 ")
			sql.AppendLine("     ,B.Komoku ")
			sql.AppendLine("     ,B.HyojiFlg ")
			sql.AppendLine("     ,B.KyokaSort ")
			sql.AppendLine(" FROM ")
			sql.AppendLine("     M_SYOSIKI A ")
			sql.AppendLine(" INNER JOIN ")
			sql.AppendLine("     M_TOKUGAKU_YOSU_SAVE B ")
			sql.AppendLine(" ON ")
			sql.AppendLine("     A.SyoshikiMei = B.SyoshikiMei ")
			sql.AppendLine(" INNER JOIN ")
			sql.AppendLine("     M_TOKUGAKU_YOSU_SUBJECT_SAVE C ")
			sql.AppendLine(" ON ")
			sql.AppendLine("     A.SyoshikiMei = C.SyoshikiMei ")
			sql.AppendLine(" AND ")
			sql.AppendLine("     B.Nen = C.Nen ")
			sql.AppendLine(" AND ")
			sql.AppendLine("     B.Gaki = C.Gaki ")
			sql.AppendLine(" AND ")
			sql.AppendLine("     B.SubjectCd = C.SubjectCd ")
			sql.AppendLine(" WHERE ")
			' The always-true "0 = 0" lets every later condition start with AND.
			sql.AppendLine("     0 = 0 ")
			sql.AppendLine(" AND ")
			sql.AppendLine("     A.TeacherId = " & clsUtil.gfncNullCnvStr(prmTeacherId))
			sql.AppendLine(" AND ")
			' The school-year filter comes from the global G_Nendo, not from a parameter, so
			' results depend on that global at call time.
			sql.AppendLine("     A.Nendo = " & clsUtil.gfncNullCnvInt(GL.clsGlobal.G_Nendo.ToString()))
			sql.AppendLine(" AND ")
			sql.AppendLine("     B.Nen = " & clsUtil.gfncNullCnvInt(prmNen.ToString()))
			' Rows come back ordered by Gaki and then KyokaSort within each Nen, and LIST keeps
			' that order.
			sql.AppendLine(" ORDER BY ")
			sql.AppendLine("      A.TeacherId ")
			sql.AppendLine("     ,A.SyoshikiMei ")
			sql.AppendLine("     ,B.Nen ")
			sql.AppendLine("     ,B.Gaki ")
			sql.AppendLine("     ,B.KyokaSort ")
			
			dt = _DB.Fill(sql.ToString())
			
			Return dt
		Catch ex As Exception
			Throw
		End Try
	End Function
	
	''' <summary>
	''' 抽出構造
	''' </summary>
	Private Structure FindStructure
		''' <summary>
		''' A value of -1 in any of these fields tells Find to ignore that field.
		''' </summary>
		Public Nen As Integer
		Public Gaki As Integer
		Public SubjectCd As Integer
	End Structure
	
	''' <summary>
	''' Shared state between each Find* method and the Find predicate: each caller must set all
	''' three fields right before FindAll, because Find reads whatever values were set last.
	''' </summary>
	Private _FindStructure As FindStructure
	
	''' <summary>
	''' 該当するデータを抽出する
	''' </summary>
	''' <returns>抽出したデータ</returns>
	''' <remarks></remarks>
	Public Function FindList(prmGaki As Integer) As List(Of TC_TOKUGAKU_YOSU_SAVE)
		Try
			
			' Nen and SubjectCd are wildcards here, so FindList(2) returns every item with Gaki 2
			' across all Nen values.
			_FindStructure.Nen = -1
			_FindStructure.Gaki = prmGaki
			_FindStructure.SubjectCd = -1
			
			Dim res As List(Of TC_TOKUGAKU_YOSU_SAVE) = Me.LIST.FindAll(AddressOf Find)
			
			Return res
			
		Catch ex As Exception
			Throw
		End Try
	End Function
	
	''' <summary>
	''' 該当するデータを抽出する
	''' </summary>
	''' <returns>抽出したデータ</returns>
	''' <remarks></remarks>
	Public Function FindListEx(prmNen As Integer, prmGaki As Integer) As List(Of TC_TOKUGAKU_YOSU_SAVE)
		Try
			
			' Only SubjectCd is a wildcard, so FindListEx(3, 1) returns all subjects for Nen 3,
			' Gaki 1, in their current LIST order.
			_FindStructure.Nen = prmNen
			_FindStructure.Gaki = prmGaki
			_FindStructure.SubjectCd = -1
			
			Dim res As List(Of TC_TOKUGAKU_YOSU_SAVE) = Me.LIST.FindAll(AddressOf Find)
			
			Return res
			
		Catch ex As Exception
			Throw
		End Try
	End Function
	
	''' <summary>
	''' 該当するデータを抽出する
	''' </summary>
	''' <returns>抽出したデータ（最初の１件目を返す）</returns>
	''' <remarks></remarks>
	Public Function FindDataEx(prmNen As Integer, prmGaki As Integer, prmSubjectCd As Integer) As TC_TOKUGAKU_YOSU_SAVE
		Try
			
			_FindStructure.Nen = prmNen
			_FindStructure.Gaki = prmGaki
			_FindStructure.SubjectCd = prmSubjectCd
			
			Dim res As List(Of TC_TOKUGAKU_YOSU_SAVE) = Me.LIST.FindAll(AddressOf Find)
			
			Dim data As TC_TOKUGAKU_YOSU_SAVE
			
			' Never returns Nothing: with no match, the caller gets a new object that is not in
			' LIST, and load methods check its Nen against -1 to detect "not found".
			If res.Count = 0 Then
				data = New TC_TOKUGAKU_YOSU_SAVE()
			Else
				data = res.Item(0)
			End If
			
			Return data
			
		Catch ex As Exception
			Throw
		End Try
	End Function
	
	''' <summary>
	''' 該当するデータを抽出する
	''' </summary>
	''' <returns>抽出したデータ（最初の１件目を返す）</returns>
	''' <remarks></remarks>
	Public Function FindData(prmGaki As Integer, prmSubjectCd As Integer) As TC_TOKUGAKU_YOSU_SAVE
		Try
			
			' Same as FindDataEx but with Nen as a wildcard, so when several Nen values share the
			' Gaki and SubjectCd, the first one in LIST order wins.
			_FindStructure.Nen = -1
			_FindStructure.Gaki = prmGaki
			_FindStructure.SubjectCd = prmSubjectCd
			
			Dim res As List(Of TC_TOKUGAKU_YOSU_SAVE) = Me.LIST.FindAll(AddressOf Find)
			
			Dim data As TC_TOKUGAKU_YOSU_SAVE
			
			If res.Count = 0 Then
				data = New TC_TOKUGAKU_YOSU_SAVE()
			Else
				data = res.Item(0)
			End If
			
			Return data
			
		Catch ex As Exception
			Throw
		End Try
	End Function
	
	''' <summary>
	''' 該当データを抽出するための条件関数
	''' </summary>
	''' <param name="x">対象Data</param>
	''' <returns>判定結果</returns>
	''' <remarks></remarks>
	Private Function Find(x As TC_TOKUGAKU_YOSU_SAVE) As Boolean
		Try
			'検索条件があれば評価する
			If ((x.Nen <> _FindStructure.Nen AndAlso _FindStructure.Nen <> -1) OrElse (x.Gaki <> _FindStructure.Gaki AndAlso _FindStructure.Gaki <> -1) OrElse (x.SubjectCd <> _FindStructure.SubjectCd AndAlso _FindStructure.SubjectCd <> -1)) = False Then
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			Throw
		End Try
	End Function

	''' <summary>
	''' データを削除します。
	''' </summary>
	''' <param name="prmDB">DBオブジェクト</param>
	''' <param name="SyoshikiMei">書式名</param>
	''' <remarks></remarks>
	Public Shared Sub DeleteData(prmDB As ComLib.DB.clsDB, SyoshikiMei As String)
		Try

			' Removes one format's rows from both the entries table and the subject-name table, as
			' two separate statements run in sequence.
			Dim sql As New StringBuilder
			sql.AppendLine(" DELETE FROM M_TOKUGAKU_YOSU_SAVE ")
			sql.AppendLine(" WHERE ")
			sql.AppendLine("     0 = 0 ")
			sql.AppendLine(" AND ")
			sql.AppendLine("     SyoshikiMei = " & clsUtil.gfncNullCnvStr(SyoshikiMei))
			prmDB.ExecuteServer(sql.ToString())

			sql = New StringBuilder
			sql.AppendLine(" DELETE FROM M_TOKUGAKU_YOSU_SUBJECT_SAVE ")
			sql.AppendLine(" WHERE ")
			sql.AppendLine("     0 = 0 ")
			sql.AppendLine(" AND ")
			sql.AppendLine("     SyoshikiMei = " & clsUtil.gfncNullCnvStr(SyoshikiMei))
			prmDB.ExecuteServer(sql.ToString())

		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' 初期データを取得します。
	''' </summary>
	''' <remarks></remarks>
	Public Sub LoadDefault(DB As ComLib.DB.clsDB, Optional prmNen As Integer = -1, Optional prmGaki As Integer = -1)

		' Clearing happens before the query, so if the query throws, LIST is left empty.
		Me.LIST.Clear()

		Try

			Dim sql As New StringBuilder

			sql.AppendLine(" SELECT ")
			sql.AppendLine("      Nen ")
			sql.AppendLine("     ,Gaki ")
			sql.AppendLine("     ,SubjectCd ")
			sql.AppendLine("     ,Komoku ")
			sql.AppendLine("     ,HyojiFlg ")
			sql.AppendLine("     ,KyokaSort ")
			sql.AppendLine(" FROM ")
			sql.AppendLine("     S_TOKUGAKU_YOSU_DEFAULT")
			sql.AppendLine(" WHERE ")
			sql.AppendLine("     0 = 0 ")

			' Passing -1 (the default) skips a filter; LoadDefault(db, 2) loads every Gaki for Nen
			' 2.
			If prmNen <> -1 Then
				sql.AppendLine(" AND")
				sql.AppendLine("     Nen = " & prmNen.ToString)
			End If
			If prmGaki <> -1 Then
				sql.AppendLine(" AND")
				sql.AppendLine("     Gaki = " & prmGaki.ToString)
			End If
			sql.AppendLine(" ORDER BY ")
			sql.AppendLine("      Nen ")
			sql.AppendLine("     ,Gaki ")
			sql.AppendLine("     ,KyokaSort ")

			Using dt As DataTable = DB.Fill(sql.ToString())

				For Each dr As DataRow In dt.Rows
					Dim ObjDefault As New TC_TOKUGAKU_YOSU_SAVE
					ObjDefault.Nen = clsUtil.gfncNullDefInt(dr("Nen").ToString())
					ObjDefault.Gaki = clsUtil.gfncNullDefInt(dr("Gaki").ToString())
					ObjDefault.SubjectCd = clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
					ObjDefault.Komoku = dr("Komoku").ToString()
					ObjDefault.HyojiFlg = clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString())
					ObjDefault.KyokaSort = clsUtil.gfncNullDefInt(dr("KyokaSort").ToString())
					' Default rows carry no layout columns, so fixed font sizes of 8 and guides of
					' 150 are filled in.
					ObjDefault.KomokuFontSize = 8
					ObjDefault.KomokuMeyasu = 150
					ObjDefault.HyokaFontSize = 8
					ObjDefault.HyokaMeyasu = 150
					Me.LIST.Add(ObjDefault)
				Next

			End Using

		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' 書式からデータを取得します。
	''' </summary>
	''' <remarks></remarks>
	Public Sub LoadData(DB As ComLib.DB.clsDB, strSyoshikiMei As String)

		Me.LIST.Clear()

		Try

			Dim sql As New StringBuilder

			sql.AppendLine(" SELECT ")
			sql.AppendLine("      Nen ")
			sql.AppendLine("     ,Gaki ")
			sql.AppendLine("     ,SubjectCd ")
			sql.AppendLine("     ,Komoku ")
			sql.AppendLine("     ,HyojiFlg ")
			sql.AppendLine("     ,KyokaSort ")
			' When the table lacks the layout columns, zeros are selected under the same aliases,
			' so the row reading below works either way.
			If DB.IsExistColumn("M_TOKUGAKU_YOSU_SAVE", "KomokuFontSize") Then
				sql.AppendLine("     ,KomokuFontSize")
				sql.AppendLine("     ,KomokuMeyasu")
				sql.AppendLine("     ,HyokaFontSize")
				sql.AppendLine("     ,HyokaMeyasu")
			Else
				sql.AppendLine("     ,0 AS KomokuFontSize")
				sql.AppendLine("     ,0 AS KomokuMeyasu")
				sql.AppendLine("     ,0 AS HyokaFontSize")
				sql.AppendLine("     ,0 AS HyokaMeyasu")
			End If
			sql.AppendLine(" FROM ")
			sql.AppendLine("     M_TOKUGAKU_YOSU_SAVE")
			sql.AppendLine(" WHERE ")
			sql.AppendLine("     0 = 0 ")
			sql.AppendLine(" AND")
			' Single quotes are doubled so that a format name containing an apostrophe stays
			' inside the string literal.
			sql.AppendLine("     SyoshikiMei = '" & Replace(strSyoshikiMei, "'", "''") & "'")
			sql.AppendLine(" ORDER BY ")
			sql.AppendLine("      Nen ")
			sql.AppendLine("     ,Gaki ")
			sql.AppendLine("     ,KyokaSort ")

			Using dt As DataTable = DB.Fill(sql.ToString())

				For Each dr As DataRow In dt.Rows
					Dim ObjDefault As New TC_TOKUGAKU_YOSU_SAVE
					ObjDefault.Nen = clsUtil.gfncNullDefInt(dr("Nen").ToString())
					ObjDefault.Gaki = clsUtil.gfncNullDefInt(dr("Gaki").ToString())
					ObjDefault.SubjectCd = clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
					ObjDefault.Komoku = dr("Komoku").ToString()
					ObjDefault.HyojiFlg = clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString())
					ObjDefault.KyokaSort = clsUtil.gfncNullDefInt(dr("KyokaSort").ToString())
					ObjDefault.KomokuFontSize = clsUtil.gfncNullDefInt(dr("KomokuFontSize").ToString())
					ObjDefault.KomokuMeyasu = clsUtil.gfncNullDefInt(dr("KomokuMeyasu").ToString())
					ObjDefault.HyokaFontSize = clsUtil.gfncNullDefInt(dr("HyokaFontSize").ToString())
					ObjDefault.HyokaMeyasu = clsUtil.gfncNullDefInt(dr("HyokaMeyasu").ToString())
					Me.LIST.Add(ObjDefault)
				Next

			End Using

			'必要な型（テストデータ）が存在しない場合初期値を設定しておく
			Dim findData As TC_TOKUGAKU_YOSU_SAVE = FindDataEx(1, 1, 16)
			' The check is always on Nen 1, Gaki 1, SubjectCd 16; if that row is missing, 36
			' entries are appended (Nen 1–6 × Gaki 1–3 × SubjectCd 16–17), even when other loaded
			' rows share those keys.
			If findData.Nen = -1 Then
				For i = 1 To 6
					For j = 1 To 3
						For k = 16 To 17
							Dim ObjDefault As New TC_TOKUGAKU_YOSU_SAVE
							ObjDefault.Nen = i
							ObjDefault.Gaki = j
							ObjDefault.SubjectCd = k
							ObjDefault.Komoku = String.Empty
							ObjDefault.HyojiFlg = 0
							' Sort order comes from the code, so SubjectCd 16 gets KyokaSort 14
							' and 17 gets 15; the layout fields are not set here.
							ObjDefault.KyokaSort = k - 2
							Me.LIST.Add(ObjDefault)
						Next
					Next
				Next
			End If

		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' 該当するデータを抽出する
	''' </summary>
	''' <remarks>一覧上の特記事項があるデータのかぎり所見書式の特記事項からデータを取得するメソッド</remarks>
	Public Sub SelectListEx(prmDB As ComLib.DB.clsDB, prmSyosikiNm As String, prmNen As Integer)
		Try
			' Like SelectList, but keyed on the format name instead of teacher and school year,
			' and it also reads the four layout columns.
			Me.LIST = New List(Of TC_TOKUGAKU_YOSU_SAVE)

			Using dt As DataTable = SelectDataEx(prmDB, prmSyosikiNm, prmNen)

				For Each dr As DataRow In dt.Rows
					Dim x As New TC_TOKUGAKU_YOSU_SAVE
					' TeacherId is filled with the format name as well, since the query returns no
					' teacher column.
					x.TeacherId = prmSyosikiNm
					x.SyoshikiMei = prmSyosikiNm '所見書式名
					x.Nen = clsUtil.gfncNullDefInt(dr("Nen").ToString())
					x.Gaki = clsUtil.gfncNullDefInt(dr("Gaki").ToString())
					x.SubjectCd = clsUtil.gfncNullDefInt(dr("SubjectCd").ToString())
					x.SubjectNm = dr("SubjectNm").ToString()
					x.SubjectNm2 = dr("SubjectNm2").ToString()
					x.Komoku = dr("Komoku").ToString()
					x.HyojiFlg = clsUtil.gfncNullDefInt(dr("HyojiFlg").ToString())
					x.KyokaSort = clsUtil.gfncNullDefInt(dr("KyokaSort").ToString())
					x.KomokuFontSize = clsUtil.gfncNullDefInt(dr("KomokuFontSize").ToString())
					x.KomokuMeyasu = clsUtil.gfncNullDefInt(dr("KomokuMeyasu").ToString())
					x.HyokaFontSize = clsUtil.gfncNullDefInt(dr("HyokaFontSize").ToString())
					x.HyokaMeyasu = clsUtil.gfncNullDefInt(dr("HyokaMeyasu").ToString())

					Me.LIST.Add(x)
				Next
			End Using

			'必要な型（テストデータ）が存在しない場合初期値を設定しておく
			Dim findData As TC_TOKUGAKU_YOSU_SAVE = FindDataEx(prmNen, 1, 16)
			' Unlike LoadData, the check uses the requested Nen, but the fill still adds all six
			' Nen values, not just prmNen.
			If findData.Nen = -1 Then
				For i = 1 To 6
					For j = 1 To 3
						For k = 16 To 17
							Dim ObjDefault As New TC_TOKUGAKU_YOSU_SAVE
							ObjDefault.Nen = i
							ObjDefault.Gaki = j
							ObjDefault.SubjectCd = k
							ObjDefault.Komoku = String.Empty
							ObjDefault.HyojiFlg = 0
							ObjDefault.KyokaSort = k - 2
							' These fallback entries also get subject names, because SelectListEx
							' items are expected to carry SubjectNm and SubjectNm2.
							If k = 16 Then
								ObjDefault.SubjectNm = "その他２"
								ObjDefault.SubjectNm2 = "その他２"
							Else
								ObjDefault.SubjectNm = "その他３"
								ObjDefault.SubjectNm2 = "その他３"
							End If
							Me.LIST.Add(ObjDefault)
						Next
					Next
				Next
			End If

		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Selects the layout columns directly, with no existence check, so it needs them to exist in
	''' M_TOKUGAKU_YOSU_SAVE.
	''' </summary>
	Private Function SelectDataEx(prmDB As ComLib.DB.clsDB, prmSyosikiNm As String, prmNen As Integer) As DataTable
		Try
			Dim dt As DataTable = Nothing
			Dim sql As New StringBuilder

			sql.AppendLine(" SELECT ")
			sql.AppendLine("      B.Nen ")
			sql.AppendLine("     ,B.Gaki ")
			sql.AppendLine("     ,B.SubjectCd ")
			sql.AppendLine("     ,C.Yobi1 AS SubjectNm ")
			sql.AppendLine("     ,C.SubjectNm AS SubjectNm2 ")
			sql.AppendLine("     ,B.Komoku ")
			sql.AppendLine("     ,B.HyojiFlg ")
			sql.AppendLine("     ,B.KyokaSort ")
			sql.AppendLine("     ,B.KomokuFontSize ")
			sql.AppendLine("     ,B.KomokuMeyasu ")
			sql.AppendLine("     ,B.HyokaFontSize ")
			sql.AppendLine("     ,B.HyokaMeyasu ")
			sql.AppendLine(" FROM ")
			sql.AppendLine("     M_TOKUGAKU_YOSU_SAVE B ")
			sql.AppendLine(" INNER JOIN ")
			sql.AppendLine("     M_TOKUGAKU_YOSU_SUBJECT_SAVE C ")
			sql.AppendLine(" ON ")
			sql.AppendLine("     B.SyoshikiMei = C.SyoshikiMei ")
			sql.AppendLine(" AND ")
			sql.AppendLine("     B.Nen = C.Nen ")
			sql.AppendLine(" AND ")
			sql.AppendLine("     B.Gaki = C.Gaki ")
			sql.AppendLine(" AND ")
			sql.AppendLine("     B.SubjectCd = C.SubjectCd ")
			sql.AppendLine(" WHERE ")
			sql.AppendLine("     0 = 0 ")
			sql.AppendLine(" AND ")
			' Only the format and Nen are filtered here; unlike SelectData, the school year is not
			' applied.
			sql.AppendLine("     B.SyoshikiMei = " & clsUtil.gfncNullCnvStr(prmSyosikiNm))
			sql.AppendLine(" AND ")
			sql.AppendLine("     B.Nen = " & clsUtil.gfncNullCnvInt(prmNen.ToString()))
			sql.AppendLine(" ORDER BY ")
			sql.AppendLine("      B.Nen ")
			sql.AppendLine("     ,B.Gaki ")
			sql.AppendLine("     ,B.KyokaSort ")

			dt = prmDB.Fill(sql.ToString())

			Return dt
		Catch ex As Exception
			Throw
		End Try
	End Function

	Public Function GetDisplayCount(intNen As Integer, intGaki As Integer) As Integer
		' Counts the items with HyojiFlg exactly 1 for that Nen and Gaki; flags 1, 0, 1 give 2,
		' and any other non-zero value is not counted.
		Dim DisplayCount As Integer = 0

		For Each item In FindListEx(intNen, intGaki)
			If item.HyojiFlg = 1 Then DisplayCount += 1
		Next

		Return DisplayCount
	End Function

	''' <summary>教科ソート順を設定します。</summary>
	''' <param name="prmNen">対象年度</param>
	''' <param name="prmGaki">対象学期</param>
	''' <param name="prmSubjectCd">対象科目コード</param>
	''' <param name="prmSortNo">ソート順</param>
	Public Sub SetSubjectSort(prmNen As Integer, prmGaki As Integer, prmSubjectCd As Integer, prmSortNo As Integer)

		' Sets KyokaSort on whatever FindDataEx returns; with no match, that is a new object
		' outside LIST. LIST order is not changed until Sort is called.
		Dim CurrentItem As TC_TOKUGAKU_YOSU_SAVE = FindDataEx(prmNen, prmGaki, prmSubjectCd)

		CurrentItem.KyokaSort = prmSortNo
	End Sub

	''' <summary>教科ソート順と表示順をソートします。</summary>
	''' <param name="prmNen">対象年度</param>
	''' <param name="prmGaki">対象学期</param>
	Public Sub Sort(prmNen As Integer, prmGaki As Integer)
		' Sorts only the items matching Nen and Gaki, in place, by KyokaSort, and leaves every
		' other item where it is; the matching items are reordered among the positions they
		' already hold.
		For i = 0 To Me.LIST.Count - 1
			If Me.LIST(i).Nen <> prmNen OrElse Me.LIST(i).Gaki <> prmGaki Then Continue For

			' Exchange sort: each later match with a smaller KyokaSort is swapped into slot i, so
			' after the inner loop slot i holds the minimum. Matches at positions 2 and 5 with
			' KyokaSort 15 and 14 end up as 14 then 15.
			For j = i + 1 To Me.LIST.Count - 1
				If Me.LIST(j).Nen <> prmNen OrElse Me.LIST(j).Gaki <> prmGaki Then Continue For

				Dim data1 As TC_TOKUGAKU_YOSU_SAVE = LIST(i)
				Dim data2 As TC_TOKUGAKU_YOSU_SAVE = LIST(j)

				' Strict greater-than means items with equal KyokaSort are never swapped with each
				' other, though other swaps can still change their relative order.
				If data1.KyokaSort > data2.KyokaSort Then
					LIST(i) = data2
					LIST(j) = data1
				End If
			Next
		Next
	End Sub

	''' <summary>前学期コピーを行います。</summary>
	''' <param name="prmNen">対象年度</param>
	''' <param name="prmGaki">対象学期</param>
	Public Sub CopyPreviousGaki(prmNen As Integer, prmGaki As Integer)
		For Each ItemList As TC_TOKUGAKU_YOSU_SAVE In FindListEx(prmNen, prmGaki)
			' For term 1 this looks up term 0. When no row matches, FindDataEx returns a new
			' object with Nen -1, and the item keeps its own values.
			Dim ItemPreviousGaki As TC_TOKUGAKU_YOSU_SAVE = FindDataEx(prmNen, prmGaki - 1, ItemList.SubjectCd)
			If ItemPreviousGaki.Nen = -1 Then Continue For
			ItemList.HyojiFlg = ItemPreviousGaki.HyojiFlg
			ItemList.Komoku = ItemPreviousGaki.Komoku
			ItemList.KyokaSort = ItemPreviousGaki.KyokaSort
			ItemList.KomokuFontSize = ItemPreviousGaki.KomokuFontSize
			ItemList.KomokuMeyasu = ItemPreviousGaki.KomokuMeyasu
			ItemList.HyokaFontSize = ItemPreviousGaki.HyokaFontSize
			ItemList.HyokaMeyasu = ItemPreviousGaki.HyokaMeyasu
		Next

		' Sorting again is needed because KyokaSort was copied from the previous term, which can
		' leave the list out of order.
		Call Sort(prmNen, prmGaki)
	End Sub

	''' <summary>
	''' データを保存します。
	''' </summary>
	Public Sub Save(prmDB As ComLib.DB.clsDB, strSyoshikiMei As String)
		Dim sql As StringBuilder
		Try

			' Save replaces the format's rows: the first block deletes them, and the second
			' inserts one row per LIST item. The subject-name table is left untouched.
			sql = New StringBuilder
			With sql
				.AppendLine(" DELETE FROM M_TOKUGAKU_YOSU_SAVE")
				.AppendLine(" WHERE")
				.AppendLine("     0 = 0")
				.AppendLine(" AND")
				.AppendLine("     SyoshikiMei = '" & Replace(strSyoshikiMei, "'", "''") & "'")
			End With
			' If this delete throws, the method exits before any insert runs.
			prmDB.Execute(sql.ToString, False)

		Catch ex As Exception
			Throw
		End Try
		Try

			' Every item in LIST is written, whatever its Nen or Gaki, so a load that clears LIST
			' followed by Save replaces all of the format's stored rows.
			For Each ObjList As TC_TOKUGAKU_YOSU_SAVE In LIST

				sql = New StringBuilder
				With sql
					.AppendLine(" INSERT INTO M_TOKUGAKU_YOSU_SAVE (")
					.AppendLine("      SyoshikiMei")		 '書式名
					.AppendLine("     ,Nen ")				 '年
					.AppendLine("     ,Gaki ")				 '学期
					.AppendLine("     ,SubjectCd ")			 '項目CD
					.AppendLine("     ,Komoku")				 '項目名
					.AppendLine("     ,HyojiFlg ")			 '表示フラグ
					.AppendLine("     ,KyokaSort ")			 '教科ソート
					.AppendLine("     ,KomokuFontSize ")	 '項目フォントサイズ
					.AppendLine("     ,KomokuMeyasu ")	 	 '項目目安
					.AppendLine("     ,HyokaFontSize ")		 '評価フォントサイズ
					.AppendLine("     ,HyokaMeyasu ")		 '評価目安
					.AppendLine(") VALUES (")
					' The format name given here is used for every row, not each item's own
					' SyoshikiMei property.
					.AppendLine("      " & clsUtil.gfncNullCnvStr(strSyoshikiMei))
					.AppendLine("     ," & clsUtil.gfncNullCnvInt(ObjList.Nen.ToString()))
					.AppendLine("     ," & clsUtil.gfncNullCnvInt(ObjList.Gaki.ToString()))
					.AppendLine("     ," & clsUtil.gfncNullCnvInt(ObjList.SubjectCd.ToString()))
					.AppendLine("     ," & clsUtil.gfncNullCnvStr(ObjList.Komoku))
					.AppendLine("     ," & clsUtil.gfncNullCnvInt(ObjList.HyojiFlg.ToString()))
					.AppendLine("     ," & clsUtil.gfncNullCnvInt(ObjList.KyokaSort.ToString()))
					.AppendLine("     ," & clsUtil.gfncNullCnvInt(ObjList.KomokuFontSize.ToString()))
					.AppendLine("     ," & clsUtil.gfncNullCnvInt(ObjList.KomokuMeyasu.ToString()))
					.AppendLine("     ," & clsUtil.gfncNullCnvInt(ObjList.HyokaFontSize.ToString()))
					.AppendLine("     ," & clsUtil.gfncNullCnvInt(ObjList.HyokaMeyasu.ToString()))
					.AppendLine(" )")
				End With
				prmDB.Execute(sql.ToString, False)

			Next

		Catch ex As Exception
			Throw
		End Try
	End Sub


End Class
