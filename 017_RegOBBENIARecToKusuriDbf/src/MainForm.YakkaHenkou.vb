' Supports a drug-price revision of the kusuri.dbf drug master. One handler lists brand-name drugs
' with the generic-name records found for them in a CSV file, another runs the generic-name
' update, and helpers back up and overwrite master tables. Dates move between three packed forms:
' kigen values built and split by the native drsutil.dll, CVISIT values counted from January 1985,
' and MakeDate's form of 12 months of 32 days. Table files are located by name through FILE.TBL in
' the current directory. GetPathFromFileTblA finds a matching or wildcard line with FindALineA,
' patches it with ReplaceStr and adds a drive, and BackupKusuriTables and OverwriteKumas2023 copy
' files to and from the paths it returns.
Imports System.IO
Imports System.Text

Partial Public Class MainForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Declared WithEvents so that Button7_Click can attach to it through its Handles clause.
	''' </summary>
	Friend WithEvents Button7 As System.Windows.Forms.Button

	' The month of the drug price revision that Button8 brings into the current master (yyyyMM): April 2024.
	Private m_YakkaHenkouDate As String = "202404"
#Region "Import drsutil.dll Functions"
	''' <summary>
	''' FromKigen splits a kigen value into year, month and day through its ByRef arguments, and
	''' MakeKigen packs them back; Button6_Click passes only the low 16 bits of a stored kigen.
	''' </summary>
	Private Declare Sub FromKigen Lib "drsutil.dll" Alias "fromKIGEN" (ByVal kigen As Integer, ByRef year As Integer, ByRef month As Integer, ByRef day As Integer)
	Private Declare Function MakeKigen Lib "drsutil.dll" Alias "makeKIGEN" (ByVal year As Integer, ByVal month As Integer, ByVal day As Integer) As Integer
#End Region


	''' <summary>
	''' Works in two passes. The first scans kusuri.dbf through the pantb32 control and keeps
	''' brand-name records in seven parallel lists that share one index. The second asks the DRS
	''' pool for each record's generic-name fields and writes one CSV row per match.
	''' </summary>
	Private Sub Button6_Click( _
	ByVal sender As System.Object, _
	ByVal e As System.EventArgs) Handles Button6.Click
		Dim i As Integer
		Dim sta_dat As String
		Dim syo_id3 As List(Of Integer), syo_ncode As List(Of Integer), syo_seq As List(Of Integer), _
		 yak_ten As List(Of Double), yak_name As List(Of String), yak_yj As List(Of String), yak_den As List(Of String), GetCount As Integer
		Dim yyyy As Integer, mm As Integer, dd As Integer
		Dim CVISIT As Object, ten As String
		Dim id As String, ncode As String, seq As String, yomi As String, nam As String, kigen As String, yjcod As String, maker As String, dencd As String
		Dim shid As Integer, mdat As Object, kigenHIGH As Integer, kigenLOW As Integer
		Dim index As Integer, kusuri_db_start_date As Integer, s As StreamWriter
		Dim sw As DateTime
		'# 商品名に一般名がidとncodeで含まれ、sub_idx=0x33でないレコードを読む
		sw = DateTime.Now
		sta_dat = String.Format(sw.ToString & " 一般名レコード一覧作成 ")
		LogOut(sta_dat)
		Dim drswapiOLEDB As Object
		drswapiOLEDB = CreateObject("OLEMAS32.DRSOLEDBMAIN")
		Dim WrkKusuri As Object
		WrkKusuri = drswapiOLEDB.CreateObject("DrsOleMasVerKusuri")

		Dim dbc1 As Object, pantbc1 As Object

		dbc1 = WrkKusuri.GetPoolWithTblName("kusuri.dbf")

		kusuri_db_start_date = dbc1.StartDate '"薬価改定直前の year * 256 * 12 + month * 256 + day"

		pantbc1 = CreateObject("pantb32.CPantbCtrl")
		' A nonzero return from OpenDB ends the handler before any list or file is made.
		i = pantbc1.OpenDB("kusuri.dbf", "ku_idcod")
		If i <> 0 Then
			LogOut("kusuri.dbfのオープンに失敗しました")
			Return
		End If


		pantbc1.AttachIndex("ku_idcod")
		syo_id3 = New List(Of Integer)
		syo_ncode = New List(Of Integer)
		syo_seq = New List(Of Integer)
		yak_ten = New List(Of Double)
		yak_name = New List(Of String)
		yak_yj = New List(Of String)
		yak_den = New List(Of String)

		sw = DateTime.Now
		LogOut(sw.ToString & " 1)kusuri.dbfから商品名薬剤を読み込む")
		Dim sst As Integer : sst = 0
		' Select(1) returns the size of the first batch and Select(2) the size of each later one;
		' the loop ends when a batch is empty, and each batch is walked from MoveTop with
		' MoveNext.
		GetCount = pantbc1.Select(1)
		While GetCount > 0
			i = pantbc1.MoveTop
			For index = 1 To GetCount
				sta_dat = pantbc1.GetFields
				' MoveNext must run before Continue For, or the cursor would stay on the same
				' record; skipped records are not counted in sst.
				If sta_dat.StartsWith("*") Then
					pantbc1.MoveNext()
					Continue For
				End If

				id = GetMasterTagData("getstr", sta_dat, "KU_ID", 0)
				ncode = GetMasterTagData("getstr", sta_dat, "KU_NCODE", 0)
				seq = GetMasterTagData("getstr", sta_dat, "KU_SEQ", 0)
				yomi = GetMasterTagData("getstr", sta_dat, "KU_YOMI", 0)
				nam = GetMasterTagData("getstr", sta_dat, "KU_NAME", 0)
				kigen = GetMasterTagData("getstr", sta_dat, "KU_KIGEN", 0)
				yjcod = GetMasterTagData("getstr", sta_dat, "KU_KCODE", 0)
				maker = GetMasterTagData("getstr", sta_dat, "KU_MAKER", 0)
				dencd = GetMasterTagData("getstr", sta_dat, "KU_DENCD", 0)

				' The kigen splits into two 16-bit halves, and only the low half is decoded and
				' compared: 65537 gives low 1 and high 1.
				kigenLOW = UInteger.Parse(kigen) And &HFFFFUL
				kigenHIGH = UInteger.Parse(kigen) >> 16
				FromKigen(kigenLOW, yyyy, mm, dd)
				CVISIT = make_cvisit(yyyy, mm, dd)
				' KU_ID is hexadecimal, so "96" gives 150 and "a0" gives 160.
				shid = Convert.ToInt32(id, 16)
				mdat = Int32.Parse(ncode)
				' A record is kept only when all five tests pass: sub-index not "0x33", id among
				' the six listed values, reading not "んんん", name not starting with "（旧）", and
				' maker not "30".
				If (seq <> "0x33") And (shid = 150 Or shid = 151 Or shid = 153 Or shid = 160 Or shid = 161 Or shid = 165) And (yomi <> "んんん") And Not nam.StartsWith("（旧）") And maker <> "30" Then

					' A low half of zero skips the date test; otherwise a record dated before the
					' pool's StartDate is dropped.
					If kigenLOW > 0 And CVISIT < kusuri_db_start_date Then
						pantbc1.MoveNext()
						Continue For
					End If
					syo_id3.Add(shid)
					syo_ncode.Add(mdat)
					' Sub-index strings are hexadecimal with a 0x prefix, so "0x10" is stored as
					' 16.
					syo_seq.Add(Convert.ToInt32(seq, 16))
					ten = GetMasterTagData("getstr", sta_dat, "KU_TEN", 0)
					' Double quotes, backslashes and spaces are stripped from both ends of the
					' name, the YJ code and the computer code.
					yak_name.Add(nam.Trim(""""c, "\"c, " "c))
					yak_ten.Add(CovDouble3(Double.Parse(ten)))
					yak_yj.Add(yjcod.Trim(""""c, "\"c, " "c))
					yak_den.Add(dencd.Trim(""""c, "\"c, " "c))
				End If
				pantbc1.MoveNext()
				sst = sst + 1

				UpdStatus("kusuri.dbf読み込み中... " & sst.ToString & "レコード目")
			Next index
			GetCount = pantbc1.Select(2)
		End While
		' The second pass needs only dbc1, so the pantb32 table is closed first.
		pantbc1.CloseDB()

		LogOut("")

		LogOut("kusuri.dbf内に商品名薬剤は" & syo_id3.Count.ToString & "レコードありました。")
		LogOut("")
		sw = DateTime.Now
		sta_dat = String.Format(sw.ToString & " 2)一般名変換、csv作成 ")
		LogOut(sta_dat)
		' False overwrites any earlier ippanmeilist.csv in the current directory.
		s = New StreamWriter("ippanmeilist.csv", False, Encoding.GetEncoding("Shift_JIS"))
		'ヘッダ
		s.WriteLine("商品名id3,商品名ncode,商品名seq,商品名YJコード,商品名電算化コード,一般名id3,一般名ncode,一般名seq,一般名YJコード")

		For index = 0 To syo_id3.Count - 1
			Dim _id3 As Object = syo_id3(index)
			Dim _ncode As Object = syo_ncode(index)

			' A tag string of generic-name fields comes back, or Nothing when there is none; a
			' result whose id3 differs from the brand record's is skipped.
			Dim ip As String = dbc1.FindAndRegOBBENIARecWORegKusuriGetGenFields(_id3, _ncode)
			If Not ip Is Nothing Then
				Dim ipTag = New TagItem(ip)
				If _id3 <> ipTag.Id3 Then
					Continue For
				End If
				' The generic seq column is always 51, the decimal value of the 0x33 sub-index
				' that the first pass excluded.
				Dim str = String.Format("{0},{1},{2},{3},{4},{5},{6},{7},{8}", _
					_id3,
					_ncode,
					syo_seq(index),
					yak_yj(index),
					yak_den(index),
					ipTag.Id3,
					ipTag.Ncode,
					51,
					IppanmeiYJ(ipTag.Kcode)
				)
				s.WriteLine(str)
				' index is zero-based, so the last value shown is one less than the total.
				UpdStatus("一般名変換中... " & index.ToString & "/" & syo_id3.Count.ToString & "レコード目")
			End If
		Next

		s.Close()
		s.Dispose()

		LogOut("処理終了 ippanmeilist.csvに結果を出力しました")

	End Sub

	Private Sub Button7_Click( _
ByVal sender As System.Object, _
ByVal e As System.EventArgs) Handles Button7.Click

		' Disabling the button keeps a second click from starting another update while
		' IppanmeiKoushin runs.
		Button7.Enabled = False

		IppanmeiKoushin(True, False)

		Button7.Enabled = True
	End Sub

	Private Sub WriteToLog(ByVal str As String)
	End Sub

	''' <summary>
	''' 何かわからないが、ReleaseComObjectしないといけない
	''' </summary>
	Public Function ReleaseDRSComObject(ByRef obj As Object) As Boolean
		' Returns True when the object is released, or when ReleaseComObject rejects it with
		' ArgumentException, as it does for a non-COM object; any other exception gives False.
		ReleaseDRSComObject = False

		Try
			System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
			ReleaseDRSComObject = True
		Catch exArg As System.ArgumentException
			ReleaseDRSComObject = True
		Catch ex As Exception
			ReleaseDRSComObject = False

		End Try
	End Function

	''' <summary>
	''' Returns the kigen of day 31 of the month before m_YakkaHenkouDate: "202404" gives
	''' MakeKigen(2024, 3, 31). The substrings become Integers by implicit conversion.
	''' </summary>
	Private Function Kigen_YakkaHenkouBefore() As Integer
		Dim Year, Month, Day As Integer
		Year = m_YakkaHenkouDate.Substring(0, 4)
		Month = m_YakkaHenkouDate.Substring(4)
		Month = Month - 1
		Day = 31
		Return MakeKigen(Year, Month, Day)
	End Function

	''' <summary>
	''' Same date in CVISIT form: 2024-03-31 gives ((39*12+2)*256)+31*8 = 120568.
	''' </summary>
	Private Function Cvisit_YakkaHenkouBefore() As Integer
		Dim Year, Month, Day As Integer
		Year = m_YakkaHenkouDate.Substring(0, 4)
		Month = m_YakkaHenkouDate.Substring(4)
		Month = Month - 1
		Day = 31
		Return DateToCvisit(Year, Month, Day)
	End Function

	''' <summary>
	''' First day of the revision month: "202404" gives MakeKigen(2024, 4, 1).
	''' </summary>
	Private Function Kigen_YakkaHenkouAfter() As Integer
		Dim Year, Month, Day As Integer
		Year = m_YakkaHenkouDate.Substring(0, 4)
		Month = m_YakkaHenkouDate.Substring(4)
		Day = 1
		Return MakeKigen(Year, Month, Day)
	End Function

	''' <summary>
	''' 2024-04-01 gives (471*256)+8 = 120584. Because day*8 stays below 256 for days up to 31, a
	''' later date always gives a larger CVISIT.
	''' </summary>
	Private Function Cvisit_YakkaHenkouAfter() As Integer
		Dim Year, Month, Day As Integer
		Year = m_YakkaHenkouDate.Substring(0, 4)
		Month = m_YakkaHenkouDate.Substring(4)
		Day = 1
		Return DateToCvisit(Year, Month, Day)
	End Function

	'*****************************************************************************
	' FUNCTION: GetDayFromCVISIT
	' 機能：ＣＶＩＳＩＴから日にちだけを返す
	' 戻り値：days
	' 機能説明：
	' 引数： CVISIT
	' 備考：
	'*****************************************************************************
	Function GetDayFromCVISIT(ByRef CVISIT As Integer) As Integer
		Dim day As Integer

		' The day is kept in bits 3 to 7 of the low byte: 120568 Mod 256 = 248, and 248 \ 8 = 31.
		day = (CVISIT Mod 256) \ 8

		GetDayFromCVISIT = day
	End Function

	'*****************************************************************************
	' FUNCTION: GetMonthFromCVISIT
	' 機能：ＣＶＩＳＩＴから月だけを返す
	' 戻り値：month
	' 機能説明：
	' 引数： CVISIT
	' 備考：
	'*****************************************************************************
	Function GetMonthFromCVISIT(ByRef CVISIT As Integer) As Integer
		Dim month As Integer

		' 120568 \ 256 = 470 months since January 1985; 470 Mod 12 = 2, plus one gives March.
		month = ((CVISIT \ 256) Mod 12) + 1

		GetMonthFromCVISIT = month
	End Function

	'*****************************************************************************
	' FUNCTION: GetYearFromCVISIT
	' 機能：ＣＶＩＳＩＴから年だけを返す
	' 戻り値：year
	' 機能説明：
	' 引数： CVISIT
	' 備考：
	'*****************************************************************************
	Function GetYearFromCVISIT(ByRef CVISIT As Integer) As Integer
		Dim year As Integer

		' 470 \ 12 = 39 years after 1985, giving 2024.
		year = ((CVISIT \ 256) \ 12) + 1985

		GetYearFromCVISIT = year
	End Function

	'*****************************************************************************
	' FUNCTION: DateToCvisit
	' 機能：年月日をＣＶＩＳＩＴ値に変換する
	' 戻り値：CVISIT 変換出来ない時　年月日が０の時は　０を返す
	' 機能説明：
	' 引数： y,m,d
	' 備考：
	'*****************************************************************************
	Function DateToCvisit(ByRef y As Integer, ByRef m As Integer, ByRef d As Integer) As Integer
		Dim CVISIT As Integer

		If IsDBNull(y) Or IsDBNull(m) Or IsDBNull(d) Then
			CVISIT = 0
		Else
			' Months since January 1985 are shifted left by 8 bits and the day by 3, so years
			' before 1985 give a negative value.
			CVISIT = (((y - 1985) * 12 + (m - 1)) * 256) + d * 8
		End If

		DateToCvisit = CVISIT

	End Function

	'*****************************************************************************
	' FUNCTION: MakeDate
	' 機能：年月日（32×13×年）を作成します
	' 戻り値：
	' 機能説明：
	' 引数：
	' 備考：20:01 /04/21
	'*****************************************************************************
	Function MakeDate(ByRef nen As Integer, ByRef tuki As Integer, ByRef hi As Integer) As Integer
		' Packs a two-digit year counted from 85 with months of 32 days: nen 90, tuki 4, hi 1
		' gives (5*12+3)*32+1 = 2017.
		MakeDate = ((nen - 85) * 12 + (tuki - 1)) * 32 + hi
	End Function

	''' <summary>
	''' Returns the first line that contains pattern, ignoring case, from a file read as code page
	''' 932. A missing file, no match or any read error gives an empty string, and an error is also
	''' passed to WriteToLog.
	''' </summary>
	Function FindALineA(ByRef FileName As String, ByRef pattern As String) As String
		On Error GoTo catchPoint
		Dim ret As String

		If Dir(FileName) <> "" Then
			Using fp As New StreamReader(FileName, Encoding.GetEncoding(932))
				While fp.Peek() > -1
					ret = fp.ReadLine()
					If InStr(1, ret, pattern, CompareMethod.Text) > 0 Then
						FindALineA = ret
						Exit Function
					End If
				End While
			End Using
		End If

		Return ""

catchPoint:
		WriteToLog("***異常：要連絡*** Error: FindALine finename='" & FileName & "' pattern='" & pattern & "'")
		Return ""

	End Function


	''' <summary>
	''' Joins the two parts with a single backslash: "C:\app" and "FILE.TBL" give "C:\app\FILE.TBL".
	''' </summary>
	Private Function MergePath2(ByRef direc As String, ByRef fNAME As String) As String
		If Microsoft.VisualBasic.Right(direc, 1) = "\" Then
			MergePath2 = Trim(direc) & Trim(fNAME)
		Else
			MergePath2 = Trim(direc) & "\" & Trim(fNAME)
		End If
	End Function

	'****************************************************************ReplaceStr

	Sub ReplaceStr(ByRef dstStr As String, ByVal replFrom As String, ByVal replTo As String)
		' Replaces only the first match of replFrom, ignoring case; with no match dstStr is
		' unchanged. Example: "abXYcd", "xy", "Q" gives pos 3, head "ab", tail length 6-3-2+1 = 2
		' ("cd"), and the result "abQcd".
		Dim pos As Int16, replFmLen As Int16, repltoStr As String
		Dim i16 As Int16, dstLen As Int16

		pos = InStr(1, dstStr, replFrom, CompareMethod.Text)        ' replFrom のあるPosition を求める
		replFmLen = Len(replFrom)               ' replFrom の長さを求める
		dstLen = Len(dstStr)
		If pos <> 0 Then                        ' replFrom　はdstStr の中にあった
			If pos = 1 Then                     ' replFrom　が0番目　からの置換え
				repltoStr = ""
			Else
				' repleFrom の前を設定
				repltoStr = Microsoft.VisualBasic.Left(dstStr, pos - 1)
			End If
			' repleTo　を設定
			repltoStr = repltoStr & replTo
			' repleFrom　より後のPosition を求める
			i16 = CShort(dstLen - pos - replFmLen + 1)
			If i16 > 0 Then
				'  repleFrom より後を設定
				repltoStr = repltoStr & Microsoft.VisualBasic.Right(dstStr, CInt(i16))
			End If
			dstStr = repltoStr                  ' = 置換えてみた
		End If

	End Sub

	''' <summary>
	''' Looks for a FILE.TBL line naming fNAME &amp; fExt, then for a wildcard line containing "\*"
	''' &amp; fExt, in which "*" &amp; fExt is replaced by the name. If neither is found, Retry
	''' rereads the file and Cancel returns an empty string.
	''' </summary>
	Public Function GetPathFromFileTblA(ByRef fNAME As String, ByRef fExt As String) As String
		Dim tblPath As String
		Dim Path As String
		Dim buf As String
		Dim i16 As Short
		Dim ansi As String

		Path = Directory.GetCurrentDirectory

		tblPath = AsOnDisk(MergePath2(Trim(Path), "FILE.TBL"))
		Do
			buf = FindALineA(tblPath, fNAME & fExt)

			If buf <> "" Then Exit Do

			buf = FindALineA(tblPath, "\*" & fExt)

			If buf <> "" Then
				ReplaceStr(buf, "*" & fExt, fNAME & fExt)
				Exit Do
			End If

			i16 = CShort(MsgBox("***異常：要連絡*** FILE.TBLに、" & fNAME & fExt & "の位置が記述されていません。", MsgBoxStyle.RetryCancel + MsgBoxStyle.Exclamation))

			If i16 <> MsgBoxResult.Retry Then
				GetPathFromFileTblA = ""
				Exit Function
			End If
		Loop While i16 = MsgBoxResult.Retry

		' After "#define" is removed, leading characters with codes up to 32 are skipped. Example:
		' the wildcard line "#define \data\*.dbf" looked up for kusuri.dbf becomes
		' "\data\kusuri.dbf".
		ReplaceStr(buf, "#define", "")

		ansi = ""
		i16 = 0
		Do
			i16 = i16 + 1
			ansi = Mid(buf, CInt(i16), 1)
		Loop Until Asc(ansi) > 32

		buf = Mid(buf, CInt(i16))

		buf = Trim(buf)

		' A path without a drive gets the first two characters of the current directory, for
		' example "C:", where paths have drives.
		If InStr(buf, ":") < 1 And IO.Path.VolumeSeparatorChar = ":"c Then
			buf = Microsoft.VisualBasic.Left(Path, 2) & buf
		End If

		GetPathFromFileTblA = buf
	End Function


	''' <summary>
	''' Copies 21 master and index files into subFolderName under the current directory, overwriting
	''' earlier copies. src and xxyy are parallel arrays. An XX, YY or ZZ marker takes the kusuri,
	''' kumas or logic version string; an empty string or no marker keeps the src name. With
	''' vercharKusuri "A", kusuri.dbf becomes kusuriA.dbf.
	''' </summary>
	Private Sub BackupKusuriTables(ByVal subFolderName As String, ByVal vercharKusuri As String, ByVal vercharKumas As String, ByVal vercharLogic As String)
		Dim prePath As String
		Dim dst As New System.Collections.Generic.List(Of String)
		Dim src() As String = { _
			"kusuri.dbf", "kutaba.ndx", "ku_idcod.ndx", "ku_idyom.ndx", "ku_yomi.ndx", "ku_kcode.ndx", "ku_dcode.ndx", "ku_mkubu.ndx", _
			"ku_maste.dbf", "kumidcod.ndx", "kumidyom.ndx", "kumyomi.ndx", "kumkcode.ndx", "kummkubu.ndx", _
			"logic.dbf", "logic.ndx", "tabane.ndx", "kum_ex.dbf", "kum_ex.ndx", "kus_ex.dbf", "kus_ex.ndx" _
		}
		Dim xxyy() As String = { _
			"kusuriXX.dbf", "kuXXtaba.ndx", "kuXXidcod.ndx", "kuXXidyom.ndx", "kuXXyomi.ndx", "kuXXkcode.ndx", "kuXXdcode.ndx", "kuXXmkubu.ndx", _
			"ku_mastYY.dbf", "kuYYmidco.ndx", "kuYYmidyo.ndx", "kuYYmyomi.ndx", "kuYYmkcod.ndx", "kuYYmmkub.ndx", _
			"logicZZ.dbf", "logicZZ.ndx", "tabaneZZ.ndx", "kum_ex.dbf", "kum_ex.ndx", "kus_ex.dbf", "kus_ex.ndx" _
		}
		Dim cnt, i As Integer
		Dim txt() As String
		Dim dname, fname As String
		Dim myDir As IO.DirectoryInfo

		cnt = src.Length
		For i = 0 To cnt - 1
			If xxyy(i).IndexOf("XX") <> -1 Then
				If vercharKusuri = "" Then
					dst.Add(src(i))
				Else
					dst.Add(xxyy(i).Replace("XX", vercharKusuri))
				End If
			ElseIf xxyy(i).IndexOf("YY") <> -1 Then
				If vercharKumas = "" Then
					dst.Add(src(i))
				Else
					dst.Add(xxyy(i).Replace("YY", vercharKumas))
				End If
			ElseIf xxyy(i).IndexOf("ZZ") <> -1 Then
				If vercharLogic = "" Then
					dst.Add(src(i))
				Else
					dst.Add(xxyy(i).Replace("ZZ", vercharLogic))
				End If
			Else
				dst.Add(src(i))
			End If
		Next

		prePath = IO.Directory.GetCurrentDirectory
		For i = 0 To cnt - 1
			txt = dst(i).Split("."c)
			' The source is found through the versioned name, so kusuriA.dbf needs its own
			' FILE.TBL line or a wildcard line for its extension; each name must contain exactly
			' one dot.
			fname = GetPathFromFileTblA(txt(0), "." & txt(1))
			dname = String.Concat(prePath, "\", subFolderName)
			myDir = New IO.DirectoryInfo(dname)
			If Not myDir.Exists Then
				myDir.Create()
			End If
			System.IO.File.Copy(fname, myDir.FullName & "\" & dst(i), True)
		Next
	End Sub

	''' <summary>
	''' Copies six "$..._2023" table and index files, each located through FILE.TBL, over the
	''' ku_maste files, overwriting them. With vercharKumas "B" the targets are ku_mastB.dbf,
	''' kuBmidco.ndx and so on; an empty string targets the plain names. src, dst and xxyy must stay
	''' in the same order.
	''' </summary>
	Private Sub OverwriteKumas2023(ByVal vercharKumas As String)
		Dim i, cnt As Integer
		Dim txt1(), txt2() As String
		Dim fname1, fname2 As String

		Dim src() As String = { _
			  "$ku_maste_2023.dbf", "$KUMIDCOD_2023.NDX", "$KUMIDYOM_2023.NDX", "$KUMYOMI_2023.NDX", "$KUMKCODE_2023.NDX", "$KUMMKUBU_2023.NDX" _
		}
		Dim dst() As String = { _
		 "ku_maste.dbf", "kumidcod.ndx", "kumidyom.ndx", "kumyomi.ndx", "kumkcode.ndx", "kummkubu.ndx" _
		}
		Dim xxyy() As String = { _
			 "ku_mastXX.dbf", "kuXXmidco.ndx", "kuXXmidyo.ndx", "kuXXmyomi.ndx", "kuXXmkcod.ndx", "kuXXmmkub.ndx" _
		}
		Dim dst2() As String
		cnt = src.Length
		If vercharKumas <> "" Then
			' dst2 refers to the xxyy array itself, so the replacements edit xxyy in place; the
			' array is built afresh on each call.
			dst2 = xxyy
			For i = 0 To cnt - 1
				dst2(i) = dst2(i).Replace("XX", vercharKumas)
			Next
		Else
			dst2 = dst
		End If
		For i = 0 To cnt - 1
			txt1 = src(i).Split("."c)
			fname1 = GetPathFromFileTblA(txt1(0), "." & txt1(1))

			txt2 = dst2(i).Split("."c)
			fname2 = GetPathFromFileTblA(txt2(0), "." & txt2(1))
			System.IO.File.Copy(fname1, fname2, True)

		Next
	End Sub

End Class
