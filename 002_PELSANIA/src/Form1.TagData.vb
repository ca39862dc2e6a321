' Checks a requirement table against the installed environment and parses or rewrites label/value
' pairs in master tag strings. The table is a DataTable whose rows list file names, dates, kind
' labels, settings and index-file entries. The file checks either build a message of missing or
' outdated files or set the IsNewDLL field from file timestamps under a drive's drs\win3 folder.
' The index helpers depend on MakeNDXTAIOU running first, because the end-marker row it stores in
' NDXTAIOU_e_row bounds every later lookup from row 1. Other helpers share form arrays
' (SHEETINFOTBL, UsingNDX with its count UsingNDXlen, and strA) or measure and cut strings by
' Shift_JIS byte rather than by character.
Option Strict Off
Option Explicit On
Imports System.io
Imports VB = Microsoft.VisualBasic

Partial Public Class Form1
	Inherits System.Windows.Forms.Form
	
	'***********************************************************
	'  必要環境(モジュール)のチェック
	'  引数:必要モジュールを記載したテーブル
	'  返り値:未存在モジュール
	'
	'  pbase.dll
	'  2004 02 17
	'  にバージョン情報追加
    '*********************************************************
    Private Function check_required_file(ByVal drstype As Integer, ByVal dt_reqenv As System.Data.DataTable) As String
        ' Returns an empty string when every listed entry for the chosen kind is satisfied,
        ' otherwise a header line followed by one line per missing or outdated entry. Only rows
        ' after the row whose first column is "filename" are checked. Column 3 must contain the
        ' kind label picked by drstype (0 or 1), column 0 names the file, column 1 holds its
        ' minimum date and column 2 a logic number. A logic-database timeout returns
        ' FUNC_RET_TIMEOUT.
        Dim flag As Boolean
        Dim logicDb As Object
        Dim ret As Object
        Dim hantei As Integer
        Dim onamae As String
        Dim s As String
        Dim tname As String
        Dim cnt As Integer
        Dim i As Integer
        Dim msg As String
        Dim filename As String
        Dim filedate As Date

        onamae = "reqenv"
        If (drstype = 0) Then
            s = "医科"
        ElseIf drstype = 1 Then
            s = "調剤"
        Else
            check_required_file = msg
            Exit Function
        End If
        i = 0
        Do
            ' The extra increment skips the header row itself, so its text is never treated as a
            ' file name.
            If dt_reqenv.Rows(i)(0).ToString = "filename" Then
                flag = True
                i += 1
            End If

            If (flag And dt_reqenv.Rows(i)(0).ToString <> "") Then
                If InStr(1, dt_reqenv.Rows(i)(3).ToString(), s) > 0 Then
                    If dt_reqenv.Rows(i)(0).ToString = "logic.dbf" Then
                        ' logic.dbf is not checked by date: it is opened through the pantb32 COM
                        ' control with the TABANE.NDX index and searched for the logic number in
                        ' column 2.
                        logicDb = VB.CreateObject("pantb32.CPantbCtrl")
                        ret = logicDb.opendb("logic.dbf", "TABANE.NDX")
                        If (ret = PANTB_RET_TIMEOUT) Then
                            GoTo err_handler
                        End If
                        ret = logicDb.AttachIndex("TABANE.NDX")
                        If (ret = PANTB_RET_TIMEOUT) Then
                            GoTo err_handler
                        End If
                        If (ret = 0) Then
                            ' Column 2 is turned into hexadecimal and padded to four digits with a
                            ' 0x prefix, so a value of 10 becomes "0x000A". The key length passed
                            ' on is 2.
                            tname = Hex(dt_reqenv.Rows(i)(2).ToString)
                            cnt = 0
                            cnt = Len(tname)
                            tname = "0x" & tname.PadLeft(4, "0"c)
                            ret = logicDb.setkeyvalueandkeylength(tname, 2)
                            If (ret = PANTB_RET_TIMEOUT) Then
                                GoTo err_handler
                            End If
                            hantei = 0

                            hantei = logicDb.Select(1)
                            If (hantei = PANTB_RET_TIMEOUT) Then
                                GoTo err_handler
                            End If
                            ' A selection count below 1 means no record carries that logic number,
                            ' so the entry is reported.
                            If (logicDb.Select(1) < 1) Then
                                msg = msg & vbCrLf & " 束ね論理(" & dt_reqenv.Rows(i)(2).ToString & ")の存在する" & dt_reqenv.Rows(i)(0).ToString
                            End If
                            ret = logicDb.closeDB()
                            If (ret = PANTB_RET_TIMEOUT) Then
                                GoTo err_handler
                            End If
                        End If
                        logicDb = Nothing
                    Else
                        filename = ""
                        ' Names beginning with SBP_ are looked for in an SBP folder at the root of
                        ' the current drive, so a current directory of C:\work gives C:\SBP\ plus
                        ' the name. All other names are looked for in the current directory
                        ' itself.
                        If (Mid(dt_reqenv.Rows(i)(0), 1, 4) = "SBP_") Then
                            filename = Mid(CurDir(), 1, 3) & "SBP\" & dt_reqenv.Rows(i)(0).ToString
                        Else
                            filename = CurDir() & "\" & dt_reqenv.Rows(i)(0).ToString
                        End If
                        filedate = Nothing
                        ' Errors are ignored while the timestamp is read, so a file that cannot be
                        ' found leaves filedate at its default earliest date, which gets the file
                        ' reported.
                        On Error Resume Next
                        filedate = FileDateTime(filename)
                        If (filedate < Format(dt_reqenv.Rows(i)(1).ToString, "yyyy/mm/dd hh:mm:ss")) Then
                            msg = msg & vbCrLf & " " & Format(dt_reqenv.Rows(i)(1).ToString, "yyyy/mm/dd hh:mm:ss") & "以降の" & dt_reqenv.Rows(i)(0).ToString
                        End If
                        On Error GoTo 0
                        ' Once this line has run, a later runtime error ends the whole check with
                        ' -1 as text instead of propagating.
                        On Error GoTo err_handler2
                    End If
                End If
            End If
            ' The loop visits rows 0 through Count−2, and its body always runs at least once,
            ' reading row 0.
            i += 1
        Loop While (i < dt_reqenv.Rows.Count - 1)


        ' The header line is added only when something was reported, so an empty result means
        ' nothing is missing.
        If (Len(msg) > 0) Then
            msg = vbCrLf & "下記ファイルがインストールされた環境が必要になります。" & msg
        End If
        check_required_file = msg
        Exit Function

err_handler:
        check_required_file = FUNC_RET_TIMEOUT
        Exit Function

err_handler2:
        check_required_file = -1
	End Function
	
	'=============================================
	'Name   : GetMasterTagData
	'Entry  : mode - "setstr" [self]ku_master.tagstrをセット
	'               "getstr" [self]ku_master.tagstrをゲト
	'       : master_tagstr - マスターのタグ内容
	'       :                 第二引数がsetstrの場合にはセットする値が設定されている
	'       : SrcTag - 取得・設定したい値の存在するラベル名(e.g."WE_")
	'       : dq - 引用符(")を含んで返すかを設定する
	'Purpose: タグエリアの値を取得・設定する
	'Return : [self]mode - "getstr"の場合で該当するタグに値が設定されている場合は値を"",あるいは""で囲まれた文字として返す
	'       :             "getstr"の場合でラベルが存在しない場合は"" "setstr"の場合原文をそのまま返す
	'Date   : 2004.11.18
	'=============================================
    Public Function GetMasterTagData(ByVal mode As String, ByVal master_tagstr As String, ByVal SrcTag As String, ByVal dq As Integer) As String
        ' Finds SrcTag and returns the value after it. In "getstr" mode the search for the
        ' separating space starts three characters past the end of the label; in "setstr" mode it
        ' starts right at the label's end. For "WE_ABC 12,NEXT" and SrcTag "WE_" in getstr mode,
        ' the space is found at position 7 and "12", up to the next comma, is returned. An absent
        ' label returns "".
        Dim start As Integer
        Dim last As Integer
        Dim dmy_LogicLab, LogicLab As Integer

        start = InStr(master_tagstr, SrcTag)
        LogicLab = InStr(master_tagstr, "KU_LOGIC2")
        ' When the first match for KU_LOGIC is the start of KU_LOGIC2, the search resumes one
        ' character later so the shorter label does not return the longer label's value.
        If (start = LogicLab) And (SrcTag = "KU_LOGIC") Then
            start = InStr(LogicLab + 1, master_tagstr, SrcTag)
        End If

        If (start = 0) Then
            GetMasterTagData = ""
            Return GetMasterTagData
        End If

        '値の存在する位置にスタートを移動
        If (mode = "setstr") Then
            start = InStr(start + Len(SrcTag), master_tagstr, " ")
        ElseIf (mode = "getstr") Then
            start = InStr(start + Len(SrcTag) + 3, master_tagstr, " ")
        End If

        '文字列か否か判断
        If (Mid(master_tagstr, start + 1, 1) <> """") Then
            '値が文字列でない場合
            last = InStr(start + 1, master_tagstr, ",") '次のカンマ
            ' Without a following comma the value runs to the end of the string. The Substring
            ' index works out to start, the zero-based position just after the space.
            If (last = 0) Then
                GetMasterTagData = master_tagstr.Substring(master_tagstr.Length() - (Len(master_tagstr) - start))
            Else
                GetMasterTagData = Mid(master_tagstr, start + 1, last - start - 1) '次のカンマまでの長さ
            End If
        Else
            '値が文字列である場合
            last = InStr(start + 2, master_tagstr, """")

            '""があった場合はスキップする
            Do While Mid(master_tagstr, last, 2) = """"""
                last = InStr(last + 2, master_tagstr, """")
            Loop

            ' dq = 0 strips the enclosing quotes, giving a""b in the example, while any other dq
            ' keeps them, giving "a""b". Doubled quotes inside are returned unchanged in both
            ' cases.
            If dq = 0 Then
                GetMasterTagData = Mid(master_tagstr, start + 2, last - start - 2)
            Else
                GetMasterTagData = Mid(master_tagstr, start + 1, last - start)
            End If
        End If

    End Function
	
	'=============================================
	'Name   : GetLogicMasterTagData
	'Entry  : mode - "setstr" [self]ku_master.tagstrをセット
	'               "getstr" [self]ku_master.tagstrをゲト
	'       : master_tagstr - マスターのタグ内容
	'       :                 第二引数がsetstrの場合にはセットする値が設定されている
	'       : SrcTag - 取得・設定したい値の存在するラベル名(e.g."WE_")
	'       : dq - 引用符(")を含んで返すかを設定する
	'Purpose: タグエリアの値を取得・設定する
	'Return : [self]mode - "getstr"の場合で該当するタグに値が設定されている場合は値を"",あるいは""で囲まれた文字として返す
	'       :             "getstr"の場合でラベルが存在しない場合は"" "setstr"の場合原文をそのまま返す
	'Date   : 2004.11.18
	'=============================================
	Public Function GetLogicMasterTagData(ByVal mode As String, ByVal master_tagstr As String, ByVal SrcTag As String, ByVal dq As Integer) As String
		' Parses the same way as GetMasterTagData, but always uses the first occurrence of SrcTag,
		' with no handling of labels that are prefixes of other labels.
		Dim start As Integer
		Dim last As Integer
		
		start = InStr(master_tagstr, SrcTag)
		
		If (start = 0) Then
			GetLogicMasterTagData = ""
			Exit Function
		End If
		
		'値の存在する位置にスタートを移動
		If (mode = "setstr") Then
			start = InStr(start + Len(SrcTag), master_tagstr, " ")
		ElseIf (mode = "getstr") Then 
			start = InStr(start + Len(SrcTag) + 3, master_tagstr, " ")
		End If
		
		'文字列か否か判断
		If (Mid(master_tagstr, start + 1, 1) <> """") Then 
			'値が文字列でない場合
			last = InStr(start + 1, master_tagstr, ",") '次のカンマ
			If (last = 0) Then 
				GetLogicMasterTagData = master_tagstr.Substring(master_tagstr.Length() - (Len(master_tagstr) - start))
			Else
				GetLogicMasterTagData = Mid(master_tagstr, start + 1, last - start - 1) '次のカンマまでの長さ
			End If
		Else
			'値が文字列である場合
			last = InStr(start + 2, master_tagstr, """")
			
			'""があった場合はスキップする
			Do While (Mid(master_tagstr, last, 2) = """""")
				last = InStr(last + 2, master_tagstr, """")
			Loop 
			
			If (dq = 0) Then 
				GetLogicMasterTagData = Mid(master_tagstr, start + 2, last - start - 2)
			Else
				GetLogicMasterTagData = Mid(master_tagstr, start + 1, last - start)
			End If
		End If
    End Function
	
	'=============================================
	'Name   : SetMasterTagData
	'Entry  : mode - "setstr" [self]ku_master.tagstrをセット
	'               "getstr" [self]ku_master.tagstrをゲト
	'       : master_tagstr - マスターのタグ内容
	'       :                 第二引数がsetstrの場合にはセットする値が設定されている
	'       : SrcTag - 取得・設定したい値の存在するラベル名(e.g."WE_")
	'       : tagdat - 設定したい値(e.g.""1"")
	'Purpose: タグエリアの値を取得・設定する
	'Return : [self]mode - "getstr"の場合で該当するタグに値が設定されている場合は値を"",あるいは""で囲まれた文字として返す
	'       :             "getstr"の場合でラベルが存在しない場合は"" "setstr"の場合原文をそのまま返す
	'Date   : 2004.11.18
	'Updata : 2004.11.19 - 設定したい値をマスターのタグに設定できていなかったのを修正
	'=============================================
	Public Sub SetMasterTagData(ByVal mode As String, ByRef master_tagstr As String, ByVal SrcTag As String, ByVal tagdat As String)
		' Replaces the value that follows SrcTag inside master_tagstr, which is passed by
		' reference; an absent label leaves the string untouched. In "setstr" mode the space is
		' searched from one character after the label's first character, so it is the first space
		' after that point.
		Dim start As Integer
		Dim last As Integer
		
		start = InStr(master_tagstr, SrcTag)
		
		If (start = 0) Then 
			Exit Sub
		End If
		
		'値の存在する位置にスタートを移動
		If (mode = "getstr") Then 
			start = InStr(start + Len(SrcTag) + 3, master_tagstr, " ")
		ElseIf (mode = "setstr") Then 
			start = InStr(start + 1, master_tagstr, " ")
		End If
		
		'文字列か否か判断
		If (Mid(master_tagstr, start + 1, 1) <> """") Then 
			'値が文字列でない場合
			last = InStr(start + 1, master_tagstr, ",") '次のカンマ
			If (last = 0) Then 
				' For an unquoted value, everything up to and including the space is kept,
				' followed by tagdat and then the rest of the string from the next comma. So
				' "WE_ABC 12,NEXT" with tagdat "7" becomes "WE_ABC 7,NEXT", and without a comma
				' tagdat simply ends the string.
				master_tagstr = master_tagstr.Substring(0, start) & tagdat
			Else
				master_tagstr = master_tagstr.Substring(0, start) & tagdat & master_tagstr.Substring(master_tagstr.Length() - (Len(master_tagstr) - last + 1))
			End If
		Else
			'値が文字列である場合
			last = InStr(start + 2, master_tagstr, """")
			Do While (Mid(master_tagstr, last, 2) = """""")
				last = InStr(last + 2, master_tagstr, """")
			Loop
			' For a quoted value the opening and closing quotes stay in place and only the text
			' between them is replaced by tagdat. Doubled quotes are skipped when locating the
			' closing quote.
			master_tagstr = master_tagstr.Substring(0, start + 1) & tagdat & master_tagstr.Substring(master_tagstr.Length() - (Len(master_tagstr) - last + 1))
		End If
	End Sub
	
	' pbase.dll
	' 2004 02 17
	' 関数追加
	Private Sub getIsNewDll(ByVal path As String, ByVal dt_reqenv As System.Data.DataTable)
		' Sets IsNewDLL to False when a checked DLL in path\drs\win3 is older than its required
		' date, and otherwise leaves it True. The form field drstype picks sblogic.dll (0) or
		' sblogicph.dll (any other value), and sb.dll is compared whenever the table lists it.
		Dim dllpath As String
		Dim col As Integer
		Dim tbl_date As String
		Dim sbdate As Date
		Dim lGetDate As String
		Dim lGetDate1 As Date
		Dim sbfile As String
		Dim sbdate1 As Date
		Dim s, tname As String
		Dim cnt As Integer
		Dim i As Integer
		
		' path is a drive, for example "C:" gives "C:\drs\win3".
		dllpath = path & "\drs\win3"
		
		col = 0
		tbl_date = ""
		sbfile = ""
		tname = "reqenv"
		i = 0
		
		' Column 0 holds the file name and column 1 its date. The scan stops at the first row with
		' an empty name, so such a row must follow the last entry or the row index runs past the
		' table.
		Do 
			If (drstype = 0) Then 
				If (dt_reqenv.Rows(i)(col).ToString = "sblogic.dll") Then 
					tbl_date = dt_reqenv.Rows(i)(col + 1).ToString
				End If
			Else
				If (dt_reqenv.Rows(i)(col).ToString = "sblogicph.dll") Then 
					tbl_date = dt_reqenv.Rows(i)(col + 1).ToString
				End If
			End If
			
			If (dt_reqenv.Rows(i)(col).ToString = "sb.dll") Then 
				sbfile = dt_reqenv.Rows(i)(col + 1).ToString
			End If
			i += 1
		Loop While (dt_reqenv.Rows(i)(0).ToString <> "")
		' The sblogic comparison below uses this fixed value in place of the date read from the
		' table.
		tbl_date = " 2012年5月9日  22時0分"
		
		IsNewDLL = True
		
		' An empty date for either DLL skips that comparison rather than clearing IsNewDLL.
		If (tbl_date = "") Then
        Else
            If (drstype = 0) Then
                lGetDate = FileDateTime(dllpath & "\sblogic.dll")
            Else
                lGetDate = FileDateTime(dllpath & "\sblogicph.dll")
            End If
            ' Both sides are converted to Date so the comparison is chronological rather than
            ' textual.
            lGetDate1 = CDate(tbl_date)
            sbdate1 = CDate(lGetDate)
            If (lGetDate1 > sbdate1) Then
                IsNewDLL = False
            End If
        End If
        If (sbfile = "") Then
        Else
            lGetDate = FileDateTime(dllpath & "\sb.dll")
            lGetDate1 = Format(sbfile, "yyyy/mm/dd hh:mm:ss")
            sbdate1 = Format(lGetDate, "yyyy/mm/dd hh:mm:ss")
            If (lGetDate1 > sbdate1) Then
                IsNewDLL = False
            End If
        End If
    End Sub
	
	
	''' <summary>
	''' Looks for DebugFileLevel in column 6 of rows 0 through 10 and returns Val of column 7 on
	''' that row. The result is 0 when the setting is absent or its text does not start with a
	''' number, and the table needs at least eleven rows.
	''' </summary>
	Private Function getDebugFileLevel(ByVal dt_reqenv As System.Data.DataTable) As Integer
		Dim col As Integer
		Dim i As Integer
		Dim tname As String
		Dim dr As System.Data.DataRow
		Dim tobj As String
		Dim strval As String
		
		tname = "reqenv"
		col = 6
		i = 0
		tobj = ""
		strval = "0"
		Do 
			dr = dt_reqenv.Rows(i)
			If dr Is Nothing Then
				tobj = ""
			ElseIf Not IsDBNull(dr(col)) Then 
				tobj = dr(col)
				If (tobj = "DebugFileLevel") Then 
					strval = dr(col + 1)
					Exit Do
				End If
			End If
			i += 1
		Loop While i <= 10
		getDebugFileLevel = Val(strval)
    End Function

	
	' *******************************************************
	' * strInputの文字列をstrDelimiterにしたがって分割しstrRet()に返す
	' * In   : strInput     入力Given string
	' *        strDelimiter 分割キーdividing key
	' * Out  : strRet()     分割された要素のStringArrayStringArray with divided components
	' ******************************************************
	Public Sub SplitString(ByRef strRet() As String, ByVal strInput As String, Optional ByVal strDelimiter As String = " ")
		' The delimiter is passed straight to String.Split, and the resulting array replaces
		' strRet.
		strRet = strInput.Split(strDelimiter)
	End Sub ' SplitString
	
	''' <summary>
	''' Counts Shift_JIS bytes, so single-byte characters add 1 and full-width characters add 2:
	''' "aあ" gives 3.
	''' </summary>
	Public Shared Function LenB(ByVal str As String) As Integer
		LenB = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(str)
	End Function
	
	''' <summary>
	''' Returns the zero-based Shift_JIS byte offset of the first occurrence of str2, always
	''' searching from the beginning of str; searching "あb" for "b" gives 2. If str2 does not occur,
	''' IndexOf returns -1 and the Substring call throws.
	''' </summary>
	Public Function InstrMbcs(ByVal Start As Long, ByRef str As String, ByRef str2 As String, Optional ByVal compare As Integer = 0) As Long
		Dim Pos_Char As Integer
		Dim Pos_Byte As Integer
		
		Pos_Char = str.IndexOf(str2)
		Dim strRight As String = str.Substring(0, Pos_Char)
		Pos_Byte = System.Text.Encoding.GetEncoding("SHIFT-JIS").GetByteCount(strRight)
		
		InstrMbcs = Pos_Byte
	End Function
	
	''' <summary>
	''' Start is a 1-based byte position and length a byte count in the Shift_JIS form of str, so
	''' bytMid("あいう", 3, 2) takes the two bytes of い. The bytes are decoded with Encoding.Default,
	''' and a cut through the middle of a two-byte character yields a broken character.
	''' </summary>
	Public Function bytMid(ByVal str As String, ByVal Start As Integer, ByVal length As Integer) As String
		Dim byteValue As Byte()
		byteValue = System.Text.Encoding.GetEncoding("Shift_JIS").GetBytes(str)
		bytMid = System.Text.Encoding.Default.GetString(byteValue, Start - 1, length)
	End Function
	
	''' <summary>
	''' Takes the first length bytes of the Shift_JIS form of str, decoded as in bytMid. A length
	''' beyond the byte count throws.
	''' </summary>
	Public Function bytLeft(ByVal str As String, ByVal length As Integer) As String
		Dim byteValue As Byte()
		byteValue = System.Text.Encoding.GetEncoding("Shift_JIS").GetBytes(str)
		bytLeft = System.Text.Encoding.Default.GetString(byteValue, 0, length)
	End Function
	
	''' <summary>
	''' Stores objAdd at nIndex and advances nIndex, first growing the array by nAddSize slots when
	''' nIndex has reached the upper bound. With UBound 9 and nIndex 9, the array becomes 0–19
	''' before the store, and orgArray must already be allocated.
	''' </summary>
	Public Sub AddStringArray(ByRef orgArray() As String, ByVal objAdd As String, ByRef nIndex As Long, Optional ByVal nAddSize As Long = 10)
		If UBound(orgArray) <= nIndex Then
			ReDim Preserve orgArray(UBound(orgArray) + nAddSize)
		End If
		
		orgArray(nIndex) = objAdd
		nIndex = nIndex + 1
	End Sub


	''' <summary>
	''' Finds the SHEETINFOTBL entry for strSheetName, or claims the last slot for it and adds one
	''' more, so the table keeps a spare element at its end. Mode 0 records the log-record flag and
	''' DBF name, mode 1 the book flag and DBF name, and any other mode only registers the name.
	''' </summary>
	Private Sub SETSHEETINFO(ByVal strSheetName As String, ByVal strDbfName As String, ByVal fSetVal As Boolean, ByVal mode As Integer)
		Dim i As Long
		Dim fFind As Boolean
		
		fFind = False
		For i = 0 To UBound(SHEETINFOTBL)
			If SHEETINFOTBL(i).SHEETNAME = strSheetName Then
				fFind = True
				Exit For
			End If
		Next 
		If fFind = False Then
			' After a full loop without a match, i is one past the upper bound, so it is reset to
			' the last slot.
			i = UBound(SHEETINFOTBL)
			SHEETINFOTBL(i).SHEETNAME = strSheetName
			ReDim Preserve SHEETINFOTBL(i + 1)
		End If
		
		If mode = 0 Then
			SHEETINFOTBL(i).fExistInLogRec = fSetVal
			SHEETINFOTBL(i).LOGREC_DBFNAME = strDbfName
		ElseIf mode = 1 Then 
			SHEETINFOTBL(i).fExistInBook = fSetVal
			SHEETINFOTBL(i).TARGET_DBFNAME = strDbfName
		End If
	End Sub
	''' <summary>
	''' Walks SHEETINFOTBL for named sheets whose log-record DBF is ku_maste.dbf and that appear in
	''' the log record but not in the book, then compares them against a fixed list of sheet names.
	''' </summary>
	Private Sub SHEET_SONZAI_CHECK()
		Dim i As Long
		
		For i = 0 To UBound(SHEETINFOTBL)
			If (SHEETINFOTBL(i).SHEETNAME <> "") And (SHEETINFOTBL(i).LOGREC_DBFNAME = "ku_maste.dbf") Then 
				If (SHEETINFOTBL(i).fExistInBook = False) And (SHEETINFOTBL(i).fExistInLogRec = True) Then 
					'不具合なし1.bookに無いがlogrec.dbfには存在する場合
					If (SHEETINFOTBL(i).SHEETNAME = "20080318_4") Or (SHEETINFOTBL(i).SHEETNAME = "20080318_8") Or (SHEETINFOTBL(i).SHEETNAME = "20100308TEST") Or (SHEETINFOTBL(i).SHEETNAME = "20100312") Or (SHEETINFOTBL(i).SHEETNAME = "20100423") Then
						'2008/03/07は(SHEET)と(DBF)の不一致を許容している
					End If
				End If
			End If
		Next 
	End Sub
	
	''' <summary>
	''' Stores in NDXTAIOU_e_row the first row whose column 8 reads &lt;NDXINFO_E&gt;. With no such
	''' row it stores 0, which makes the lookups that loop from row 1 find nothing.
	''' </summary>
	Private Sub MakeNDXTAIOU(ByVal dt_reqenv As System.Data.DataTable)
		Dim row As Integer
		
		For row = 0 To dt_reqenv.Rows.Count() - 1
			If (dt_reqenv.Rows(row)(8).ToString = "<NDXINFO_E>") Then 
				NDXTAIOU_e_row = row
				Exit Sub
			End If
		Next 
		NDXTAIOU_e_row = 0
	End Sub
	
	''' <summary>
	''' Appends ndx to UsingNDX with the DB name from column 6 and the key name from column 8 of its
	''' table row. UsingNDXlen is both the count and the next free slot, and the index must be
	''' listed, since a lookup result of -1 makes the row read fail.
	''' </summary>
	Private Sub AddUsingNDX(ByVal ndx As String, ByVal dt_reqenv As System.Data.DataTable)
		Dim dbname, keyname As String
		Dim row As Integer
		
		row = GetNDXTAIOURow(ndx, dt_reqenv)
		dbname = GetNDXTAIOUValue(row, 6, dt_reqenv)
		keyname = GetNDXTAIOUValue(row, 8, dt_reqenv)
		
		ReDim Preserve UsingNDX(UsingNDXlen)
		
		UsingNDX(UsingNDXlen).DBName = dbname
		UsingNDX(UsingNDXlen).KeyName = keyname
		UsingNDX(UsingNDXlen).NDXNAME = ndx

        UsingNDXlen = UsingNDXlen + 1
	End Sub
	
	Private Function GetNDXTAIOURow(ByVal ndx As String, ByVal dt_reqenv As System.Data.DataTable) As Integer
		Dim i As Integer
		
		' Rows 1 through the end-marker row are searched, so the marker row is included and row 0
		' never is.
		For i = 1 To NDXTAIOU_e_row Step 1
			' Column 7 may hold the name with or without the .NDX suffix, so ndx "TABANE" matches
			' either "TABANE" or "TABANE.NDX".
			If (dt_reqenv.Rows(i)(7).ToString = ndx) Or (dt_reqenv.Rows(i)(7).ToString = ndx & ".NDX") Then 
				GetNDXTAIOURow = i
				Exit Function
			End If
		Next 
		
		GetNDXTAIOURow = -1
	End Function
	
	Private Function GetNDXTAIOUValue(ByVal row As Integer, ByVal column As Integer, ByVal dt_reqenv As System.Data.DataTable) As String
		' Returns the cell as text; a row of -1 or a column beyond the table throws.
		GetNDXTAIOUValue = dt_reqenv.Rows(row)(column).ToString
	End Function
	
	''' <summary>
	''' Removes duplicates from strA, keeping the first occurrence of each value in its original
	''' order: {"a","b","a","c"} becomes {"a","b","c"}. strA must hold at least one element.
	''' </summary>
	Private Sub Kind()
		Dim i, k As Integer
		Dim flag As Boolean
		Dim sort() As String
		
		For i = 0 To UBound(strA)
			If (i = 0) Then 
				ReDim Preserve sort(0)
				sort(0) = strA(i)
				k = 0
			Else
				Dim max, k1 As Integer
				For k1 = 0 To UBound(sort)
					' flag ends True only if no kept value equals strA(i), because a match exits
					' the loop with flag False.
					If (sort(k1) = strA(i)) Then 
						flag = False
						Exit For
					Else
						flag = True
					End If
				Next 
				If (flag = True) Then 
					k += 1
					ReDim Preserve sort(k)
					sort(k) = strA(i)
				End If
			End If
		Next 
		
		' strA is reallocated to the deduplicated length and refilled from sort.
		ReDim strA(UBound(sort))
		
		For i = 0 To UBound(strA)
			strA(i) = sort(i)
		Next 
    End Sub
	
	''' <summary>
	''' For each name in strA, gathers into NDXTAIOU_Row the numbers of rows 1 through
	''' NDXTAIOU_e_row whose column 6 equals it. It then fills the local ndx array with DB, index
	''' and key columns taken from table rows. MakeNDXTAIOU must have run first.
	''' </summary>
	Private Sub GetIndexToMake(ByVal dt_reqenv As System.Data.DataTable)
		Dim j As Integer
		Dim i As Integer
		Dim cnt_ndx As Integer
		Dim NDXTAIOU_Row() As Integer
		Dim ndx(), ndx2() As ndx
		
		cnt_ndx = 0
		For j = 0 To UBound(strA)
			ReDim NDXTAIOU_Row(0)
			cnt_ndx = 0
			For i = 1 To NDXTAIOU_e_row
				If (dt_reqenv.Rows(i)(6).ToString = strA(j)) Then 
					ReDim Preserve NDXTAIOU_Row(cnt_ndx)
					NDXTAIOU_Row(cnt_ndx) = i
					cnt_ndx += 1
				End If
			Next 
			
			For i = 0 To UBound(NDXTAIOU_Row)
				ReDim Preserve ndx(cnt_ndx)
				ndx(cnt_ndx).DBName = dt_reqenv.Rows(i)(6).ToString
				ndx(cnt_ndx).NDXNAME = dt_reqenv.Rows(i)(7).ToString
				ndx(cnt_ndx).KeyName = dt_reqenv.Rows(i)(8).ToString
				cnt_ndx += 1
			Next 
		Next 
		
		' ndx2 is sized to match ndx and receives each entry in order.
		ReDim ndx2(UBound(ndx))
		For j = 0 To UBound(ndx2)
			ndx2(j) = ndx(j)
		Next 
    End Sub
End Class
