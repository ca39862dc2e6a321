' Maintains generic-name records (KU_SEQ "0x33") in kusuri.dbf through a pantb COM control. Each
' table method opens the table itself, reads records as field strings, pulls fields out with
' GetMasterTagData and closes the table again. KU_KIGEN packs a start value in its high 16 bits
' and an end value in its low 16 bits. FromKigen and make_cvisit turn each half into a cvisit
' number, so periods can be compared as plain integers. LogOut appends progress to a text log and
' shows it on the status label, and LogOutCsv records before/after pairs in a Shift_JIS CSV.
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices

Partial Public Class MainForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Status label written by UpdStatus, so every LogOut line is also shown on the form.
	''' </summary>
	Friend WithEvents labelStatus As System.Windows.Forms.Label

	''' <summary>
	''' Returns True only when a record with the same name, KU_KIGEN and rounded price exists and no
	''' more than one record for this ID3/NCODE has a period that covers startCvisit. A second
	''' covering record forces False. The table is opened and closed here, so pantb must not already
	''' hold an open table.
	''' </summary>
	Private Function ExistIppanmei(ByVal id3 As Integer, ByVal ncode As Integer, ByVal in_kuname As String, ByVal in_kigen As Integer, ByVal in_yakka As Double, ByVal startCvisit As Integer, ByRef pantb As Object) As Boolean
		' 同じ名称・期限・薬価の一般名レコードがあるかを確認します
		Dim day As Integer
		Dim uKigen As UInteger
		Dim i As Integer
		Dim key As String
		Dim month As Integer
		Dim cnt As Integer
		Dim findFlag As Boolean
		Dim year As Integer
		Dim hitCnt As Integer
		Dim endCvisit As Integer
		Dim kulrec As String
		Dim kigen As UInteger
		Dim d2, d1 As Integer
		Dim kuname As String
		Dim staCvisit As Object
		Dim yakka As Double

		pantb.OpenDB("kusuri.dbf", "ku_idcod.ndx")
		pantb.AttachIndex("ku_idcod.ndx")
		' For example, id3=150 and ncode=1 give "0x96000133": one ID3 byte, two NCODE bytes and
		' the generic-name SEQ byte, which is why the key length is 4.
		key = String.Format("0x{0:x2}{1:x4}{2:x2}", id3, ncode, &H33)
		pantb.SetKeyValueAndKeyLength(key, 4)
		cnt = pantb.Select(1)
		findFlag = False
		' The caller's Integer keeps its bit pattern, so -1 becomes 4294967295 and compares
		' directly with the unsigned KU_KIGEN read from the record.
		uKigen = CUIntUnchecked(in_kigen)
		hitCnt = 0
		If cnt > 0 Then
			pantb.MoveTop()
			For i = 0 To cnt - 1
				kulrec = pantb.GetFields()
				' Quotes, backslashes and spaces are trimmed from both ends so the stored text
				' matches in_kuname.
				kuname = GetMasterTagData("getstr", kulrec, "KU_NAME", 0).Trim(New Char() {""""c, "\"c, " "c})
				' KU_KIGEN is decimal text. A value outside the UInteger range makes CUInt throw.
				kigen = CUInt(Long.Parse(GetMasterTagData("getstr", kulrec, "KU_KIGEN", 0)))
				' Rounding to 7 significant digits lets the equality test ignore tiny
				' floating-point differences in the stored price.
				yakka = CovDouble3(Double.Parse(GetKuTenStr(kulrec)))
				If kuname = in_kuname And kigen = uKigen And yakka = in_yakka Then
					findFlag = True
				End If
				' 終期
				d2 = CInt(UInteger.Parse(CStr(kigen)) And &HFFFF)
				FromKigen(d2, year, month, day)
				endCvisit = make_cvisit(year, month, day)
				' 始期
				d1 = CInt(UInteger.Parse(CStr(kigen)) >> 16)
				FromKigen(d1, year, month, day)
				staCvisit = make_cvisit(year, month, day)
				' A zero half means an open end. The period covers startCvisit when the start is
				' at or before it and the end is strictly after it.
				If (d2 = 0 Or endCvisit > startCvisit) And (d1 = 0 Or staCvisit <= startCvisit) Then
					hitCnt += 1
					If hitCnt >= 2 Then
						findFlag = False
						Exit For
					End If
					If d1 > 0 And staCvisit > startCvisit Then
						startCvisit = staCvisit
					End If
				End If
				pantb.MoveNext()
			Next
		End If
		pantb.CloseDB()
		Return findFlag
	End Function

	''' <summary>
	''' Turns each character code into two hex digits behind "0x", so "AB" becomes "0x4142". Codes
	''' above 0xFF give more digits.
	''' </summary>
	Private Function MakeCharKey(ByVal keyStr As String) As String
		' 文字列を16進のキー文字列に変換します
		Dim c As Char
		Dim key As String = "0x"
		For Each c In keyStr
			key &= String.Format("{0:x2}", Asc(c))
		Next
		Return key
	End Function

	''' <summary>
	''' Splits fields at commas, and each item at spaces, ignoring separators inside double quotes.
	''' Each item is rebuilt from its first word and the words from the fourth onward. KU_KIGEN
	''' (when kigen is not empty) and KU_TEN instead take the given values. For example, the item `A
	''' b c "x y"` yields `A "x y"`.
	''' </summary>
	Private Function MakeSetStr(ByVal fields As String, ByVal kigen As String, ByVal ku_ten As String) As String
		' 更新項目の文字列を作成します
		Dim items As Object = New List(Of String)
		Dim item As String
		Dim i As Integer
		Dim inQuote As Boolean = False
		Dim st, j, p As Integer
		Dim setStr As String = ""
		' A trailing comma makes the loop below also emit the last item. The trailing space added
		' to each item does the same for the last word.
		If Strings.Right(fields, 1) <> "," Then
			fields &= ","
		End If
		st = 1
		inQuote = False
		Dim words As Object
		For p = 1 To fields.Length
			If Mid(fields, p, 1) = "," And Not inQuote Then
				items.Add(Mid(fields, st, p - st))
				st = p + 1
			ElseIf Mid(fields, p, 1) = """" Then
				If inQuote Then
					inQuote = False
				Else
					inQuote = True
				End If
			End If
		Next
		For i = 0 To items.Count - 1
			item = items(i)
			words = New List(Of String)
			If Strings.Right(item, 1) <> " " Then
				item &= " "
			End If
			st = 1
			inQuote = False
			For p = 1 To item.Length
				If Mid(item, p, 1) = " " And Not inQuote Then
					words.Add(Mid(item, st, p - st))
					st = p + 1
				ElseIf Mid(item, p, 1) = """" Then
					If inQuote Then
						inQuote = False
					Else
						inQuote = True
					End If
				End If
			Next
			If setStr.Length > 0 Then
				setStr &= ","
			End If
			If words.Count = 1 Then
				setStr += words(0)
			ElseIf kigen <> "" And words(0) = "KU_KIGEN" Then
				setStr += words(0) & " " & kigen
			ElseIf words(0) = "KU_TEN" Then
				setStr += words(0) & " " & ku_ten
			Else
				setStr += words(0) & " " & words(3)
				If words.Count > 4 Then
					For j = 4 To words.Count - 1
						setStr += " " & words(j)
					Next
				End If
			End If
		Next
		Return setStr
	End Function

	Private Sub LogOut(ByVal log As String)
		' 更新されるログ情報をRegOBBENIARecToKusuriDbf.logに書き込みます
		Dim sw As New System.IO.StreamWriter("RegOBBENIARecToKusuriDbf.log", True)
		sw.WriteLine(log)
		sw.Close()
		sw.Dispose()
		' The same text then goes to the status label.
		UpdStatus(log)
	End Sub

	Private Sub LogOutCsv(ByVal id3Before As Integer, ByVal ncodeBefore As Integer, ByVal nameBefore As String, ByVal yj9Before As String, ByVal kigenBefore As UInt32, ByVal yakkaBefore As Double, ByVal id3After As Integer, ByVal ncodeAfter As Integer, ByVal nameAfter As String, ByVal yj9After As String, ByVal kigenAfter As UInt32, ByVal yakkaAfter As Double)
		' 変更内容をRegOBBENIARecToKusuri_ChangeList.csvに書き込みます
		Dim sw As New System.IO.StreamWriter("RegOBBENIARecToKusuri_ChangeList.csv", True, System.Text.Encoding.GetEncoding("shift_jis"))
		Dim log As String = String.Format("{0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11},{12}", _
			id3Before, ncodeBefore, nameBefore, yj9Before, KigenToStr(kigenBefore), CovDouble3(yakkaBefore), _
			id3After, ncodeAfter, nameAfter, yj9After, KigenToStr(kigenAfter), CovDouble3(yakkaAfter), DateTime.Now.ToString)
		sw.WriteLine(log)
		sw.Close()
		sw.Dispose()
	End Sub
	
	''' <summary>
	''' Returns "" for 0, otherwise "start～end" with each half as yyyy/MM/dd. A zero half is left
	''' blank, so a record with only an end value gives "～yyyy/MM/dd".
	''' </summary>
	Private Function KigenToStr(ByVal kigen As UInt32) As String
		' 期限値を変換します
		Dim d2 As Integer = CInt(UInteger.Parse(CStr(kigen)) And &HFFFF)
		Dim d1 As Integer = CInt(UInteger.Parse(CStr(kigen)) >> 16)
		Dim year, month, day As Integer
		Dim str As String = ""
		If kigen = 0 Then
			Return ""
		End If
		' 始期
		If d1 <> 0 Then
			FromKigen(d1, year, month, day)
			str = String.Format("{0:D4}/{1:D2}/{2:D2}", year, month, day)
		End If
		str &= "～"
		' 終期
		If d2 <> 0 Then
			FromKigen(d2, year, month, day)
			str &= String.Format("{0:D4}/{1:D2}/{2:D2}", year, month, day)
		End If
		Return str
	End Function

	Private Sub UpdStatus(ByVal str As String)
		' 状況表示を更新します
		labelStatus.Text = str
		' Lets the label repaint and the form respond while long loops run on the UI thread.
		Application.DoEvents()
	End Sub

	Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
		RepairGenRec_IppanmeiOnly(False)
	End Sub

	''' <summary>
	''' Counts months from 1985 (or year 85 when the year is given as an offset from 1900) and packs
	''' them with the day. For 2000-04-15: year 15, month index 183, so 183*256+15*8 = 46968. Since
	''' day*8 never reaches 256, larger values are always later dates.
	''' </summary>
	Private Function make_cvisit(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer) As Integer
		' 年月日をcvisit値に変換します
		If year > 1900 Then
			year = year - 1900
		End If
		year = year - 85
		Return (year * 12 + (month - 1)) * 256 + day * 8
	End Function

	''' <summary>
	''' Works in two passes per ID prefix. The first pass scans every generic-name record, including
	''' deleted ones. It collects deleted ones whose end date is not zero and is at or before
	''' masStaCvisit, keeping the newest UPDTIME for each ID3/NCODE, and drops any pair that also
	''' has a live record. The second pass undeletes the deleted record carrying that UPDTIME.
	''' </summary>
	Private Sub EnableKigengireRecord(ByVal masStaCvisit As Integer)
		' マスタの終了日以前に期限切れとなっている一般名レコードのうち、削除レコードを復活します
		Dim idPrefix As String
		Dim idPrefixes() As String
		Dim AttachIdxNames As String = "KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX,KUTABA.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX"
		Dim key As String
		Dim k As Object
		Dim i, i2 As Integer
		Dim r2, r3 As Integer
		Dim addcnt As Integer
		Dim log As String
		Dim FindFlag As Boolean

		LogOut("削除済みの期限切れ一般名レコードを復活します")
		Dim pantb As Object = CreateObject("pantb32.CPantbCtrl")
		' 履歴より一般名を持つ品目コードの順にレコードを取得します
		pantb.OpenDB("kusuri.dbf", AttachIdxNames)
		pantb.AttachIndex("ku_idcod.ndx")
		idPrefixes = New String() {"0x96", "0x97", "0x99", "0xa0", "0xa1", "0xa5"}
		For Each idPrefix In idPrefixes
			Dim idCods As New List(Of String)
			Dim ncodes As New List(Of String)
			Dim updtimes As New List(Of String)
			Dim idCodesGen As New List(Of String)
			Dim ncodesGen As New List(Of String)
			pantb.SetKeyValueAndKeyLength(idPrefix, 1)
			' Deleted records must be read as well, or there would be nothing to restore.
			pantb.fReadDeletedRecord = 1
			k = pantb.Select(1)
			' Records arrive in batches: Select(1) gives the first count, and Select(2) gives the
			' next until it returns zero.
			Do While k > 0
				pantb.MoveTop()
				For i = 1 To k
					Dim kulrec As String = pantb.GetFields()
					' ID3
					Dim idCod As String = GetMasterTagData("getstr", kulrec, "KU_ID", 0)
					Dim ncode As String = GetMasterTagData("getstr", kulrec, "KU_NCODE", 0)
					' Seq
					Dim Seq As String = GetMasterTagData("getstr", kulrec, "KU_SEQ", 0)
					If Seq = "0x33" Then ' 一般名の場合
						If pantb.GetDeleteMark() = 0 Then
							' 一般名が生きている
							idCodesGen.Add(idCod)
							ncodesGen.Add(ncode)
							' Handles a live record found after a deleted one. The check at 274
							' handles the reverse order.
							For r2 = 0 To idCods.Count - 1
								If idCods(r2) = idCod And ncodes(r2) = ncode Then
									' 削除履歴からは消去する
									idCods.RemoveAt(r2)
									ncodes.RemoveAt(r2)
									updtimes.RemoveAt(r2)
									Exit For
								End If
							Next
						Else
							' 一般名が削除されている
							Dim kigen As String = GetMasterTagData("getstr", kulrec, "KU_KIGEN", 0)
							Dim d2kigen As Integer = CInt(UInteger.Parse(kigen) And &HFFFF)
							Dim year, month, day As Integer
							FromKigen(d2kigen, year, month, day)
							Dim cvisit As Integer = make_cvisit(year, month, day)
							If d2kigen <> 0 And cvisit <= masStaCvisit Then
								' マスタの終了日より前の期限切れ一般名
								' まだ生きている一般名かどうかを確認する
								FindFlag = False
								For r3 = 0 To idCodesGen.Count - 1
									If idCodesGen(r3) = idCod And ncodesGen(r3) = ncode Then
										FindFlag = True
									End If
								Next
								If FindFlag = False Then
									' すでに一般名が消去されている
									Dim updtime2 As String = GetMasterTagData("getstr", kulrec, "UPDTIME", 0)
									'すでにリストに登録されている一般名かを確認する
									Dim alreadyFind As Boolean = False
									For r3 = 0 To idCods.Count - 1
										If idCods(r3) = idCod And ncodes(r3) = ncode Then
											alreadyFind = True
											' UPDTIME values are compared as text.
											If updtimes(r3) < updtime2 Then
												' より新しい更新日でレコードを検出したときは置き換える
												updtimes(r3) = updtime2
											End If
											Exit For
										End If
									Next
									If alreadyFind = False Then
										idCods.Add(idCod)
										ncodes.Add(ncode)
										updtimes.Add(updtime2)
									End If
								End If
							End If
						End If
					End If
					pantb.MoveNext()
				Next
				k = pantb.Select(2)
			Loop

			' 期限切れの一般名のレコードを蘇生する
			For i2 = 0 To idCods.Count - 1
				' 一般名のキー
				key = idCods(i2) & String.Format("{0:x4}", Integer.Parse(ncodes(i2)))
				pantb.SetKeyValueAndKeyLength(key, 3)
				pantb.fReadDeletedRecord = 1
				k = pantb.Select(1)
				Do While k > 0
					pantb.MoveTop()
					For i = 1 To k
						Dim kulrec As String = pantb.GetFields()
						' ID3
						Dim idCod As String = GetMasterTagData("getstr", kulrec, "KU_ID", 0)
						Dim ncode As String = GetMasterTagData("getstr", kulrec, "KU_NCODE", 0)
						' Seq
						Dim Seq As String = GetMasterTagData("getstr", kulrec, "KU_SEQ", 0)
						If Seq = "0x33" And pantb.GetDeleteMark() > 0 Then ' 一般名の場合
							Dim updtime As String = GetMasterTagData("getstr", kulrec, "UPDTIME", 0)
							Dim kigen As String = GetMasterTagData("getstr", kulrec, "KU_KIGEN", 0)
							If updtimes(i2) = updtime Then
								' マスタの終了日より前の期限切れ一般名
								' 復活させる
								pantb.SetDeleteMark(0)
								pantb.StoreToDB(0)
								addcnt += 1
								log = String.Format("Add Deleted Ippanmei ID3={0} NCODE={1} KU_KIGEN={2} total={3}", _
									idCod, ncode, kigen, addcnt)
								LogOut(log)
								' Stops scanning the current batch once the record with the newest
								' UPDTIME has been restored.
								Exit For
							End If

						End If
						pantb.MoveNext()
					Next
					k = pantb.Select(2)
				Loop
			Next
		Next
		pantb.CloseDB()
		LogOut("削除済みの期限切れ一般名を" & addcnt.ToString & "件追加しました。")
		ReleaseDRSComObject(pantb)
		pantb = Nothing
	End Sub

	''' <summary>
	''' Reverses make_cvisit, but the year comes back as an offset from 1900. So 46968 gives year
	''' 100, month 4, day 15.
	''' </summary>
	Public Sub re_cvisit(ByVal cvisit As Integer, ByRef year As Integer, ByRef month As Integer, ByRef day As Integer)
		year = CInt(Math.Floor((cvisit >> 8) / 12 + 85))
		month = (cvisit >> 8) Mod 12 + 1
		day = (cvisit And 255) >> 3
	End Sub
	
	''' <summary>
	''' Pauses about one second in 100 ms steps while keeping the window responsive.
	''' </summary>
	Private Sub DoEvents10()
		' Applacation.DoEventsを10回実行します
		Dim i As Integer
		For i = 1 To 10
			System.Threading.Thread.Sleep(100)
			Application.DoEvents()
		Next
	End Sub

	''' <summary>
	''' Formatting with "e6" keeps one digit before the point and six after. For example, 123.45678
	''' gives "1.234568e+002", which parses back to 123.4568. If parsing fails, the input is
	''' returned unchanged.
	''' </summary>
	Public Function CovDouble3(ByVal fnum As Double) As Double
		' 数値を有効桁数７桁の数値にします
		Dim str As String
		Dim d As Double
		str = String.Format("{0:e6}", fnum)
		If Double.TryParse(str, d) = True Then
			Return d
		End If
		Return fnum
	End Function

	Public Function CUIntUnchecked(ByVal i As Integer) As UInteger
		' Integerの値をビット列のままUIntegerに変換します
		If 0 <= i Then
			Return CUInt(i)
		End If
		' Adds 2^31 to the low 31 bits, so -1 becomes &HFFFFFFFF and Integer.MinValue becomes
		' &H80000000.
		Dim l As Long = (i And &H7FFFFFFFL) + &H7FFFFFFFL + 1L
		Return CUInt(l)
	End Function

End Class
