' Sets bit 0x0400 in the KU_FLAG field of every record that matches an ID/NCODE key, and later
' removes records whose KU_KIGEN validity ranges clash. The work is done through late-bound
' database objects: a key and key length are set, Select returns a count, and a cursor is walked
' with MoveTop and MoveNext while GetFields, SetFields, StoreToDB and RemoveFromDB act on the
' current record. Write_Record_KULFLAGYA updates two tables in turn and, when every record in a
' table succeeds, calls APPEND_YJ9_LIST and APPEND_IDNCODE_LIST_WRAP2. CheckDuplicatedIppanmeiRec
' reads the comma-separated TARGET_YJ9_STRING and TARGET_IDNCODE_STRING, selects the records for
' each entry, marks the clashing rows and then deletes them. Record fields are read from tagged
' text with GetMasterTagData.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic


Partial Public Class Form1
	Inherits System.Windows.Forms.Form
#Region "Windowsフォーム デザイナーで生成されたコード "


	''' <summary>
	''' Has an empty body, so any caller gets Nothing back.
	''' </summary>
	Private Function err_coloring(ByVal cI As Integer, ByVal swC As Integer)

	End Function


	''' <summary>
	''' Has an empty body, so any caller gets Nothing back.
	''' </summary>
	Private Function err_coloring2(ByVal cI As Integer, ByVal cJ As Integer)

	End Function


	''' <summary>
	''' Does nothing unless ver_No is greater than 8. In that case it writes err_str into
	''' UserForm1.Label1 and closes UserForm1 in the same call. No return value is assigned.
	''' </summary>
	Private Function Err_Message_Show(ByVal err_str As String)

		If ver_No > 8 Then
			UserForm1.Label1.Text = ""
			UserForm1.Label1.Text = err_str
			UserForm1.Close()
		End If

	End Function

	''' <summary>
	''' Runs two passes that each select, by ID3_NCODE, the records in one table (ObjZEN first, then
	''' objSYOU) and OR 0x0400 into each record's KU_FLAG. The second pass decides the result. The
	''' first pass only matters when objSYOU has no match.
	''' </summary>
	Private Function Write_Record_KULFLAGYA(ByVal ID3_NCODE As String, ByVal ObjZEN As Object, ByVal objSYOU As Object)



		Dim cnt_all As Integer
        Dim cnt_Sel As Integer
        Dim cnt_Mov As Integer
        Dim cnt_Next As Integer
        Dim cnt_Put As Integer
        Dim ret_code As Integer
        Dim ret_Set As Integer
        Dim cnt_ALL_OK As Integer
        Dim yaku9 As String
		Dim strBuf As String
		Dim strDat As String
		Dim strkuFlag As String
		Dim StrTG9 As String
		Dim intLen As Integer


		Dim OK As Integer

        ' Values 2 and -2 only appear while the first pass is running. The second pass always
        ' replaces them with 1 or -1.
        Const UPDATE_WITH_KANGEN_YAKUZAI As Integer = 2
        Const UPDATE_KANGEN_YAKUZAI As Integer = 1
        Const NO_UPDATE_KANGEN_YAKUZAI As Integer = 0



		OK = 0
		
        ' Stores this routine's name in the shared ErrStr field before any database call is made.
        ErrStr = "Write_Record_KULFLAGYA"

        cnt_Put = 0
		' Key length 3 is the same length CheckDuplicatedIppanmeiRec uses for its KU_IDCOD
		' lookups.
		ret_code = ObjZEN.setkeyvalueandkeylength(ID3_NCODE, 3)

        cnt_all = ObjZEN.Select(1)  'KU_IDCOD,KU_IDCODとID3とで
		'レコードを選択する
        'IDとNCODEでレコードが存在する場合

        If cnt_all > 0 Then

            cnt_Sel = 0
            ' cnt_Mov keeps the MoveTop result for the whole loop. The success test below requires
            ' it to be 1, so if MoveTop fails, no record is counted.
            cnt_Mov = ObjZEN.MoveTop  'ポインタを先頭に移す

            Do Until cnt_Sel >= cnt_all  '選択件数の数だけ繰り返し
                strBuf = ObjZEN.GetFields  '選択されているレコードを読み込む

                yaku9 = ""
                strDat = ""

                yaku9 = Trim(GetMasterTagData("getstr", strBuf, "KU_FLAG", 1))
                ' The OR keeps the existing bits and adds 0x0400. For example, a KU_FLAG of 0x0012
                ' gives 0x12 Or 0x400 = 0x412.
                strDat = Lng2Hex(Hex2Lng(yaku9) Or Hex2Lng("0x0400"))
                StrTG9 = GetMasterTagData("getstr", strBuf, "KU_KCODE", 1)

                intLen = Len(strDat)

                ' The value is padded to at least four hex digits. If Lng2Hex returns "412", the
                ' field text becomes "KU_FLAG 0x0412".
                strDat = "0x" & strDat.PadLeft(4, "0")


                strkuFlag = "KU_FLAG " + strDat
                '9コードに追加記録をしてフラグをたてる
                ret_Set = ObjZEN.SetFields(strkuFlag)
                'AV対応が完了していない場合。
                If ret_Set = 0 Then

                    ' StoreToDB runs only after SetFields returns 0. Its own result must also be 0
                    ' for the record to count as a success.
                    cnt_Put = ObjZEN.StoreToDB(1)
                Else

                    ' Both values are reset to 0, so a record whose SetFields returned nonzero
                    ' still passes the success test below.
                    ret_Set = 0
                    cnt_Put = 0

                End If
                cnt_Sel = cnt_Sel + 1
                cnt_Next = ObjZEN.MoveNext


                'OKの条件
                '1.KU_FLAG12項目が1に更新されている
                '2.レコードが更新できている。
                'OKの条件に合うものをカウントする
                If ret_code = 0 And cnt_Mov = 1 And ret_Set = 0 And cnt_Put = 0 Then


                    ' ret_code here is the result of setkeyvalueandkeylength. The test therefore
                    ' combines the key setup, MoveTop, SetFields and StoreToDB results.
                    cnt_ALL_OK = cnt_ALL_OK + 1

                End If


            Loop


            ' Only a full count triggers the list appends. StrTG9 holds the KU_KCODE of the last
            ' record read, so when there are several matches only that code is passed to
            ' APPEND_YJ9_LIST.
            If cnt_ALL_OK = cnt_all Then

                OK = UPDATE_WITH_KANGEN_YAKUZAI
                '済み薬リスト作成
                APPEND_YJ9_LIST(StrTG9, 1)  'append when existed.
                APPEND_IDNCODE_LIST_WRAP2(ID3_NCODE, 1)  'append when existed.


            Else

                'AV対応データ
                OK = -UPDATE_WITH_KANGEN_YAKUZAI

            End If

        Else
            'データ無し
            'IDとNCODEでレコードが存在しない場合
            '9コードだけのファイルがない時
            OK = NO_UPDATE_KANGEN_YAKUZAI

        End If


        'KUTABANが0の時もレコセットする
        ret_code = objSYOU.setkeyvalueandkeylength(ID3_NCODE, 3)

        ' The second table is handled with the same steps, using the same ID3_NCODE key and key
        ' length.
        cnt_all = objSYOU.Select(1)
        ' Must be reset here, because the first pass leaves its count in this variable.
        cnt_ALL_OK = 0   '項目を更新できたかを数える
        If cnt_all > 0 Then



            cnt_Sel = 0
            cnt_Mov = objSYOU.MoveTop  '一件目に設定

            Do Until cnt_Sel >= cnt_all  '存在するレコードがなくなるまで

                strBuf = objSYOU.GetFields
                StrTG9 = GetMasterTagData("getstr", strBuf, "KU_KCODE", 1)
                yaku9 = ""
                strDat = ""

                yaku9 = Trim(GetMasterTagData("getstr", strBuf, "KU_FLAG", 1))
                strDat = Lng2Hex(Hex2Lng(yaku9) Or Hex2Lng("0x0400"))
                intLen = Len(strDat)

                strDat = "0x" & strDat.PadLeft(4, "0")
                strkuFlag = "KU_FLAG " + strDat
                '9コードに追加記録をしてフラグをたてる
                ret_Set = objSYOU.SetFields(strkuFlag)
                'AV対応が完了していない場合。
                If ret_Set = 0 Then

                    cnt_Put = objSYOU.StoreToDB(1)
                Else

                    ret_Set = 0
                    cnt_Put = 0
                End If

                cnt_Sel = cnt_Sel + 1
                cnt_Next = objSYOU.MoveNext


                'OKの条件
                '1.KU_FLAG12項目が1に更新されている
                '2.レコードが更新できている。
                'OKの条件に合うものをカウントする
                If ret_code = 0 And cnt_Mov = 1 And ret_Set = 0 And cnt_Put = 0 Then

                    cnt_ALL_OK = cnt_ALL_OK + 1

                End If


            Loop

            ' This result overwrites the first pass's OK whenever objSYOU has at least one
            ' matching record.
            If cnt_ALL_OK = cnt_all Then

                OK = UPDATE_KANGEN_YAKUZAI
                APPEND_YJ9_LIST(StrTG9, 1)  'append when existed.
                '済み薬リスト作成
                APPEND_IDNCODE_LIST_WRAP2(ID3_NCODE, 1)  'append when existed.
            Else

                'AV対応データ
                OK = -UPDATE_KANGEN_YAKUZAI

            End If
            'データ無し
            '9コードを持たないIDとNCODEの時。

        Else
            ' This branch is also reached when objSYOU has no matching record. A failure in
            ' ObjZEN is reported as -1; otherwise the result is 1.
            If OK < 0 Then OK = -UPDATE_KANGEN_YAKUZAI Else OK = UPDATE_KANGEN_YAKUZAI
        End If


        ' The result is 1 or -1 from objSYOU when it has matching records. Otherwise it is -1 when
        ' ObjZEN failed and 1 when it succeeded or had no matching record.
        Write_Record_KULFLAGYA = OK

	End Function

#Region "重複レコードを削除する関数"

	''' <summary>
	''' Treats each range as starting at start and ending before end, with an end of 0 meaning
	''' open-ended. For example, (10,20) and (15,30) overlap because 15 &lt; 20. (10,20) and (20,30)
	''' do not overlap, because touching ranges are not counted. (10,0) and (50,60) overlap because
	''' the first range has no end.
	''' </summary>
	Private Function IsKigenOverlapped(ByVal start1 As Long, ByVal end1 As Long, ByVal start2 As Long, ByVal end2 As Long) As Boolean
		'戻り値：True--期限が重複している。
		'        False--期限が重複していない。

		IsKigenOverlapped = False
		' The range that starts later is tested against the end of the other range. Only that one
		' end decides the result.
		If start1 <= start2 Then
			If start2 < end1 Or (start2 > 0 And end1 = 0) Then
				IsKigenOverlapped = True
			End If
		Else
			If start1 < end2 Or (start1 > 0 And end2 = 0) Then
				IsKigenOverlapped = True
			End If
		End If
	End Function

	''' <summary>
	''' Removes duplicate records in kusuri_table in two passes. The first pass selects by KU_KCODE
	''' for each entry of TARGET_YJ9_STRING. The second pass selects by KU_IDCOD for each ID-NCODE
	''' entry of TARGET_IDNCODE_STRING. Each pass first marks the rows to drop and then deletes
	''' them.
	''' </summary>
	Private Function CheckDuplicatedIppanmeiRec(ByRef kusuri_table As String) As Integer

		Dim kusuri2() As YAKUINFO

        Dim cnt_all As Integer
        Dim ret_code As Integer

		Dim k As Integer

		Dim strBuf As String
		Dim strKigen As String
		Dim dblKigen As Double
		Dim i As Integer
		Dim j As Integer
		Dim strID As String
		Dim strKigen_s As Long
		Dim strKigen_e As Long
		Dim strNcode As String
		Dim strSeq As String
		Dim strKmas As String
		Dim objZEN As Object
		Dim v As String
		Dim arrYj9() As String
		Dim strKey As String

		Dim strIDNCDLIST As String
		Dim arrIDCODE() As String

		Dim wk_long As Long
		Dim wk_long2 As Long
		Dim wk_pos As Integer

        Dim wkString As String
		Dim wkString2 As String
		Dim wkInteger1 As Integer

		Dim cnt_kansya As Integer

		v = TARGET_YJ9_STRING

		strIDNCDLIST = TARGET_IDNCODE_STRING

		cnt_kansya = 0
		' A single COM object serves both passes. It is opened and closed separately for each pass
		' and released at the end.
		objZEN = CreateObject("pantb32.CPantbCtrl")

		' An empty code list skips the first pass, including its OpenDB and CloseDB calls.
		If Len(v) = 0 Then
			GoTo Zen
		End If


        ReDim arrYj9(0)  '重複を取り除いた９コードだけを入れた配列
        SplitString(arrYj9, v, ",")


        '-----------------------------------------------------------------------追加 2019/12/02
        ReDim kusuri2(0)

        ret_code = objZEN.OpenDB(kusuri_table, "KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX,KUTABA.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX")


        ret_code = objZEN.AttachIndex("KU_KCODE.NDX") 'KU_KCODEのインデックスを締結する
        'arrYj9の要素の条件に合うレコードをデータベースから見つける
        For i = 0 To UBound(arrYj9)
            ReDim kusuri2(0)

            ' The key is a range that runs from the code followed by "000" to the code followed by
            ' "ZZZ", both hex-encoded. It selects every KU_KCODE that begins with the code. Key
            ' length 12 covers the code plus the three suffix characters.
            strKey = "0x" + StrToHex(arrYj9(i) + "000") + "-0x" + StrToHex(arrYj9(i) + "ZZZ")

            ret_code = objZEN.setkeyvalueandkeylength(strKey, 12)
            cnt_all = objZEN.Select(1)          'KEYにヒットする全て数の取得
            ret_code = objZEN.MoveTop           '一番先頭のレコードにポイント
            ' The array is sized from the selection count so that index j lines up with the j-th
            ' record the cursor visits.
            ReDim Preserve kusuri2(cnt_all + 1)


            For j = 0 To cnt_all - 1

                '取り出す

                strBuf = objZEN.GetFields


                strID = GetMasterTagData("getstr", strBuf, "KU_ID", 1)
                strNcode = GetMasterTagData("getstr", strBuf, "KU_NCODE", 1)
                strSeq = GetMasterTagData("getstr", strBuf, "KU_SEQ", 1)
                strKigen = GetMasterTagData("getstr", strBuf, "KU_KIGEN", 1)    '期限マスターNO

                kusuri2(j).ku_id = strID            'KU_ID
                kusuri2(j).KU_NCODE = strNcode      'KU_NCODE
                kusuri2(j).ku_seq = strSeq   'KU_SEQ
                kusuri2(j).ku_kigen = strKigen     'KU_KIGEN
                kusuri2(j).deleteFlag = False  '削除フラグ

                strKmas = GetMasterTagData("getstr", strBuf, "KU_KMAS", 1)      '期限区分
                kusuri2(j).ku_kmas = Trim(strKmas)   'KU_KMAS

                ' The KU_KIGEN value packs the start period in its upper 16 bits and the end
                ' period in its lower 16 bits. For example, 6553720 gives a start of
                ' Int(6553720/65536) = 100 and an end of 6553720 Mod 65536 = 120.
                dblKigen = CDbl(strKigen)
                ' Values above Int32.MaxValue have 2^31 subtracted, which clears the top bit
                ' before the split. So 0x80640078 yields start 100 and end 120.
                If dblKigen > 2147483647 Then
                    dblKigen = dblKigen - 2147483647
                    dblKigen = dblKigen - 1
                End If
                strKigen_s = Int(dblKigen / 65536)   '始期
                strKigen_e = dblKigen Mod 65536      '終期

                kusuri2(j).ku_kigen_s = strKigen_s
                kusuri2(j).ku_kigen_e = strKigen_e

                ' Only seq 0x33 records are compared, and only with earlier rows that share the
                ' same ID, NCODE and seq, are not yet marked, and have an empty or all-zero
                ' KU_KMAS. When the end values are equal, the row with the later start is dropped,
                ' so (100,200) is kept and (150,200) is dropped.
                If strSeq = "0x33" Then
                    For k = 0 To j - 1
                        'IDに重複があるもの、一般名であるもの、削除するものを検索する
                        If strID = kusuri2(k).ku_id And _
                                strNcode = kusuri2(k).KU_NCODE And _
                                strSeq = kusuri2(k).ku_seq And _
                                kusuri2(k).deleteFlag = False And _
                                (kusuri2(k).ku_kmas = "00000000" Or kusuri2(k).ku_kmas = "0000" Or kusuri2(k).ku_kmas = "") Then

                            '一般名行あり
                            If strKigen_e = kusuri2(k).ku_kigen_e Then
                                '期限の終期が同じ
                                If kusuri2(k).ku_kigen_s < strKigen_s Then
                                    '新しい方の一般名レコードが急ぎではないので、削除マークを付ける。
                                    kusuri2(j).deleteFlag = True
                                Else
                                    ' When the start values are equal, the earlier row k is the
                                    ' one marked.
                                    kusuri2(k).deleteFlag = True
                                End If
                            ElseIf IsKigenOverlapped(strKigen_s, strKigen_e, kusuri2(k).ku_kigen_s, kusuri2(k).ku_kigen_e) = True Then
                                '期限が重複している。
                                If strKigen_e > 0 And (strKigen_e < kusuri2(k).ku_kigen_e Or _
                                       kusuri2(k).ku_kigen_e = 0) Then

                                    '削除対象の一般名行が急ぎである。
                                    kusuri2(j).deleteFlag = True
                                Else
                                    ' When the ranges overlap, the row with the later end is kept,
                                    ' with an end of 0 counting as latest. For example, j(100,150)
                                    ' against k(120,200) marks j. Rows that do not overlap are
                                    ' both kept.
                                    kusuri2(k).deleteFlag = True
                                End If
                            End If
                        End If
                    Next
                End If

                ret_code = objZEN.MoveNext
            Next


            ' Flags are matched to records by position only. The cursor is moved with MoveNext
            ' only after a kept row; after RemoveFromDB the loop continues without moving it.
            ret_code = objZEN.MoveTop
            For j = 0 To cnt_all - 1
                If kusuri2(j).deleteFlag = True Then

                    '削除する
                    ret_code = objZEN.RemoveFromDB

                    ' Each deleted row is logged with its code, ID, NCODE, seq, KU_KIGEN value and
                    ' KU_KMAS.
                    MakeLogFile(LOG_FILENAME, Now & " CheckDuplicatedIppanmeiRec YJ9=" & arrYj9(i) & _
                        ",ID3=" & kusuri2(j).ku_id & _
                        ",NC=" & kusuri2(j).KU_NCODE & _
                        ",seq=" & kusuri2(j).ku_seq & _
                        ",kigen=" & kusuri2(j).ku_kigen & _
                        ",kmas=" & kusuri2(j).ku_kmas)

                Else
                    ret_code = objZEN.MoveNext
                End If
            Next j


        Next

        ret_code = objZEN.CloseDB
' The second pass runs even when the first pass was skipped.
Zen:


        ReDim arrIDCODE(0)  '重複を取り除いたID3NCODEだけを入れた配列
        If Len(strIDNCDLIST) = 0 Then
            GoTo Zen2
        End If
        ' Each entry must be two decimal numbers joined by "-". If the "-" is missing, InStr
        ' returns 0 and Mid is called with a length of -1, which raises an error.
        SplitString(arrIDCODE, strIDNCDLIST, ",")

        '-----------------------------------------------------------------------追加 2019/12/02
        'グループ重複削除
        '-----------------------------------------------------------------------追加 2019/12/02
        ReDim kusuri2(0)

        ret_code = objZEN.OpenDB(kusuri_table, "KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX,KUTABA.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX")


        ret_code = objZEN.AttachIndex("KU_IDCOD.NDX") 'KU_IDCODのインデックスを締結する
        'arrIDCODEの要素の条件に合うレコードをデータベースから見つける
        For i = 0 To UBound(arrIDCODE)
            ReDim kusuri2(0)


            ' For example, "5-300" becomes ID "05" and NCODE "012C". This builds the key
            ' "0x05012C": one byte of ID and two bytes of NCODE, which gives key length 3.
            wk_pos = InStr(1, arrIDCODE(i), "-")
            wk_long = CLng(Mid(arrIDCODE(i), 1, wk_pos - 1))
            wk_long2 = CLng(Mid(arrIDCODE(i), wk_pos + 1))

            wkString = Hex(wk_long)

            wkInteger1 = 0
            wkInteger1 = Len(wkString)

            wkString = wkString.PadLeft(2, "0")


            wkString2 = Hex(wk_long2)

            wkInteger1 = 0
            wkInteger1 = Len(wkString2)

            wkString2 = wkString2.PadLeft(4, "0")

            strKey = "0x" + wkString + wkString2


            ' The key is an exact match on KU_IDCOD rather than a range, so only one ID-NCODE pair
            ' is selected.
            ret_code = objZEN.setkeyvalueandkeylength(strKey, 3)
            cnt_all = objZEN.Select(1)          'KEYにヒットする全て数の取得
            ReDim Preserve kusuri2(cnt_all + 1)
            ret_code = objZEN.MoveTop           '一番先頭のレコードにポイント


            For j = 0 To cnt_all - 1

                '取り出す

                strBuf = objZEN.GetFields

                strID = GetMasterTagData("getstr", strBuf, "KU_ID", 1)
                strNcode = GetMasterTagData("getstr", strBuf, "KU_NCODE", 1)
                strSeq = GetMasterTagData("getstr", strBuf, "KU_SEQ", 1)
                strKigen = GetMasterTagData("getstr", strBuf, "KU_KIGEN", 1)   '期限マスターNO

                kusuri2(j).ku_id = strID            'KU_ID
                kusuri2(j).KU_NCODE = strNcode      'KU_NCODE
                kusuri2(j).ku_seq = strSeq   'KU_SEQ
                kusuri2(j).ku_kigen = strKigen     'KU_KIGEN
                kusuri2(j).deleteFlag = False  '削除フラグ

                dblKigen = CDbl(strKigen)
                If dblKigen > 2147483647 Then
                    dblKigen = dblKigen - 2147483647
                    dblKigen = dblKigen - 1
                End If
                strKigen_s = Int(dblKigen / 65536)   '始期
                strKigen_e = dblKigen Mod 65536      '終期

                kusuri2(j).ku_kigen_s = strKigen_s
                kusuri2(j).ku_kigen_e = strKigen_e

                strKigen = GetMasterTagData("getstr", strBuf, "KU_KIGEN", 1)    '期限マスターNO
                strKmas = GetMasterTagData("getstr", strBuf, "KU_KMAS", 1)      '期限区分
                kusuri2(j).ku_kmas = Trim(strKmas)   'KU_KMAS

                ' The same marking rules as the first pass apply, but here they are limited to the
                ' records of one ID-NCODE pair.
                If strSeq = "0x33" Then
                    For k = 0 To j - 1

                        'IDに重複があるもの、一般名であるもの、削除するものを検索する
                        If strID = kusuri2(k).ku_id And _
                                strNcode = kusuri2(k).KU_NCODE And _
                                strSeq = kusuri2(k).ku_seq And _
                                kusuri2(k).deleteFlag = False And _
                                (kusuri2(k).ku_kmas = "00000000" Or kusuri2(k).ku_kmas = "0000" Or kusuri2(k).ku_kmas = "") Then

                            '一般名行あり
                            If strKigen_e = kusuri2(k).ku_kigen_e Then
                                '期限の終期が同じ
                                If kusuri2(k).ku_kigen_s < strKigen_s Then
                                    '新しい方の一般名レコードが急ぎではないので、削除マークを付ける。
                                    kusuri2(j).deleteFlag = True
                                Else
                                    kusuri2(k).deleteFlag = True
                                End If
                            ElseIf IsKigenOverlapped(strKigen_s, strKigen_e, kusuri2(k).ku_kigen_s, kusuri2(k).ku_kigen_e) = True Then
                                '期限が重複している。
                                If strKigen_e > 0 And (strKigen_e < kusuri2(k).ku_kigen_e Or _
                                       kusuri2(k).ku_kigen_e = 0) Then

                                    '削除対象の一般名行が急ぎである。
                                    kusuri2(j).deleteFlag = True
                                Else
                                    kusuri2(k).deleteFlag = True
                                End If
                            End If
                        End If
                    Next
                End If

                ret_code = objZEN.MoveNext
            Next


            ' Deleting works the same way as in the first pass: rows are matched by position, and
            ' the cursor is moved only after rows that are kept.
            ret_code = objZEN.MoveTop
            For j = 0 To cnt_all - 1
                If kusuri2(j).deleteFlag = True Then

                    '削除する
                    ret_code = objZEN.RemoveFromDB

                    MakeLogFile(LOG_FILENAME, Now & " CheckDuplicatedIppanmeiRec ID3=" & _
                        kusuri2(j).ku_id & _
                        ",NC=" & kusuri2(j).KU_NCODE & _
                        ",seq=" & kusuri2(j).ku_seq & _
                        ",kigen=" & kusuri2(j).ku_kigen & _
                        ",kmas=" & kusuri2(j).ku_kmas)

                Else
                    ret_code = objZEN.MoveNext
                End If
            Next j


        Next

        ret_code = objZEN.CloseDB
        '-----------------------------------------------------------------------追加 2019/12/02
Zen2:

        ' The object is released on every path, including when both lists are empty and it was
        ' never opened.
        objZEN = Nothing

        CheckDuplicatedIppanmeiRec = cnt_kansya

    End Function

#End Region

#End Region

End Class
