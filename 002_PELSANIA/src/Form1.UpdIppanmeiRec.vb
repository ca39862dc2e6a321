' Maintains generic-name records in a drug master table through late-bound COM objects: a master
' driver hands out a pool object for the latest version, and the pool's table name is opened with
' pantb table controls on a fixed set of .NDX indexes. UPD_OBBENIA_REC_YJ9_2 walks the comma lists
' of target YJ9 codes and visit values kept on the form, skips pairs listed in YJ9CvtJogaiDict or
' accepted by isUpdGenNameYJ9, and asks the pool to find or register a record for each YJ9 found
' in the KU_KCODE index. UPD_OBBENIA_REC_NAME writes the update strings queued in
' dictUPD_DKMYIDNCODE into records found by ID code whose validity period matches. Both
' dictionaries must be assigned before these routines run. Each routine releases its COM objects
' on normal and error exits, and logs through MakeLogFile.
Option Strict Off
Option Explicit On

Partial Public Class Form1
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Keys are a trimmed YJ9 and a trimmed visit value joined by "-". A pair found here is skipped
	''' by UPD_OBBENIA_REC_YJ9_2. The object must be assigned before that call, or the late-bound
	''' Exists call raises and the function returns -1.
	''' </summary>
	Dim YJ9CvtJogaiDict As Object
    ''' <summary>
    ''' Keys have the form ID3_NCODE-validity period. Each item is a field string that is passed
    ''' unchanged to SetFields in UPD_OBBENIA_REC_NAME.
    ''' </summary>
    Dim dictUPD_DKMYIDNCODE As Object

    ''' <summary>
    ''' Returns 0 when no pool or no targets exist, and -1 from ErrHandler. On a normal end it
    ''' returns i, the number of list entries walked, skipped ones included; i stays 0 when the
    ''' table branch does not run.
    ''' </summary>
    Private Function UPD_OBBENIA_REC_YJ9_2() As Integer
        'YJ9をキーに薬剤マスタに一般名レコードを新規作成
        Dim IDseq As String
        Dim key_str As String
        '一般名レコードを新規作成するYJCODEと一般名に置き換えるYJ9
        '後で解析してリレートする
        Dim UPD_KEY_ARR() As String
        Dim UPD_YJ9_ARRAY() As String
        Dim UPD_NAME_ARRAY() As String
        Dim UPD_CVISIT_ARRAY() As String
        ErrStr = "UPD_OBBENIA_REC_YJ9_2"
        Call MakeLogFile(LOG_FILENAME, Now & " YJ9で一般名レコードを更新 開始")
        On Error GoTo ErrHandler
        'YJ9で一般名レコードを新規作成する機能は何も新規一般名を拾い出しているのではなく
        '俺文が一般名を記載した場合が有って薬剤マスタに新規一般名レコードがある場合にその新規一般名が
        '変換テーブルにYJ9にひも付けられていれば一般名称レコードの作成リレートを実施する必要がある
        Dim ret As Integer
        Dim i As Integer
        Dim targ_yj9_kname_ary() As String
        Dim targ_yj9_cvisit_ary() As String
        Dim k As Integer
        Dim dicKey As String
        Dim retid3ncode As Object
        Dim p_drsolemasdrv As Object
        p_drsolemasdrv = CreateObject("OLEMAS32.DRSOLEDBMAIN")
        Dim PantbDrv As Object
        Dim recDB As Object
        PantbDrv = p_drsolemasdrv.CreateObject("DrsOleMasVerKusuri")
        recDB = PantbDrv.GetPool(LATEST_MASGEN_FROMVST)
        Dim curDate As Long
        Dim strTblName As String
        Dim YJ9_ID3_NCODE_ARRAY() As String
        Dim YJ9_ID3_ARRAY() As String
        Dim YJ9_NCODE_ARRAY() As String
        Dim temp_key1_str As String
        Dim temp_key2_str As String
        Dim key_length As Integer
        Dim pantb As Object
        Dim pantb_ipn As Object '一般名レコードファイル
        Dim pantb_i1 As Object 'IDコード用インデックスファイル
        Dim dummy_int As Integer
        Dim temp_cvisit As String

        If (recDB Is Nothing) Then
            recDB = Nothing
            PantbDrv = Nothing
            p_drsolemasdrv = Nothing
            ' ret has not been assigned yet, so a missing pool returns 0.
            UPD_OBBENIA_REC_YJ9_2 = ret
            Exit Function
        Else
            ret = 0
        End If

        ReDim YJ9_NCODE_ARRAY(0)
        ReDim YJ9_ID3_ARRAY(0)
        ReDim YJ9_ID3_NCODE_ARRAY(0)
        ' Only the _YAKKA lists are walked below. If only TARGET_YJ9_STRING is set, the function
        ' passes this check but processes nothing.
        If Len(TARGET_YJ9_STRING) = 0 And Len(TARGET_YJ9_STRING_YAKKA) = 0 Then
            UPD_OBBENIA_REC_YJ9_2 = ret
            recDB = Nothing
            PantbDrv = Nothing
            p_drsolemasdrv = Nothing
            Exit Function
        End If

        curDate = recDB.startDate
        strTblName = recDB.GetTblName()

        ReDim UPD_KEY_ARR(0)
        ReDim UPD_YJ9_ARRAY(0)
        ReDim UPD_NAME_ARRAY(0)
        ReDim UPD_CVISIT_ARRAY(0)

        ' A pool whose startDate is below this threshold skips all table work and returns 0.
        If (curDate >= 20060301) Then
            pantb = CreateObject("pantb32.CPantbCtrl")
            pantb_ipn = CreateObject("pantb32.CPantbCtrl")

            ' Both controls open the same table. Only pantb is searched, on KU_KCODE; pantb_ipn is
            ' opened here and closed after the loop.
            dummy_int = pantb.OpenDB(strTblName, _
            "KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX," & _
                                    "KUTABA.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX")
            dummy_int = pantb_ipn.OpenDB(strTblName, _
            "KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX," & _
                                    "KUTABA.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX")
            dummy_int = pantb.AttachIndex("KU_KCODE.NDX")
            dummy_int = pantb_ipn.AttachIndex("KU_IDCOD.NDX")

            'YJ9の編集
            Dim YJ9_arr() As String
            ReDim YJ9_arr(0)

            Dim name As String
            Dim dummy_bool As Boolean
            Dummy_bool = False
            If Len(TARGET_YJ9_STRING_YAKKA) Then

                ' The visit list is indexed in parallel with the YJ9 list. If it is shorter, an
                ' index error sends control to ErrHandler.
                Call SplitString(targ_yj9_kname_ary, TARGET_YJ9_STRING_YAKKA, ",")
                Call SplitString(targ_yj9_cvisit_ary, TARGET_YJ9_CVISIT_YAKKA, ",")

                For i = 0 To UBound(targ_yj9_kname_ary)
                    ' For example, YJ9 "123456789" with visit "5" gives the key "123456789-5".
                    dicKey = Trim(targ_yj9_kname_ary(i)) & "-" & Trim(targ_yj9_cvisit_ary(i))
                    If (YJ9CvtJogaiDict.exists(dicKey) = True) Then
                        GoTo NEXT_assum_yjcode_KEY_EDIT
                    ElseIf isUpdGenNameYJ9(targ_yj9_kname_ary(i), Trim(targ_yj9_cvisit_ary(i))) Then
                        GoTo NEXT_assum_yjcode_KEY_EDIT
                    End If
                    ' A -1 from the previous entry's FindAndRegOBBENIARec makes this entry reacquire
                    ' the pool for its own cvisit. SetCvisit above still runs on the old pool
                    ' first.
                    recDB.SetCvisit(Val(targ_yj9_cvisit_ary(i)))
                    If (ret = -1) Then
                        recDB = Nothing
                        recDB = PantbDrv.GetPool(Val(targ_yj9_cvisit_ary(i)))
                    End If
                    ' Builds a low-high hex range over every code that begins with this YJ9. For
                    ' "123456789" the range runs from StrToHex("123456789000") to
                    ' StrToHex("123456789ZZZ"). That makes 9+3 characters, which matches the key
                    ' length of 12 passed below.
                    temp_key1_str = "0x"
                    temp_key1_str = temp_key1_str & StrToHex(targ_yj9_kname_ary(i) & "000")
                    temp_key2_str = "-0x"
                    temp_key2_str = temp_key2_str & StrToHex(targ_yj9_kname_ary(i) & "ZZZ")
                    key_str = temp_key1_str & temp_key2_str

                    ret = pantb.setkeyvalueandkeylength(key_str, 12)
                    ret = pantb.Select(1)

                    ' As in UPD_OBBENIA_REC_NAME, a positive Select result is treated as a match
                    ' count, so the pool is only called for YJ9 codes that exist in the KU_KCODE
                    ' index.
                    If (ret > 0) Then
                        'IDコードを確定
                        ret = recDB.FindAndRegOBBENIARec(0, 0, targ_yj9_kname_ary(i))


                        ' recDB.get(-1), or a missing property on its result, would otherwise jump
                        ' to ErrHandler and abandon the remaining entries just to write a log
                        ' line.
                        On Error Resume Next
                        retid3ncode = recDB.get(ret)
                        Call MakeLogFile(LOG_FILENAME, Now & " UPD_OBBENIA_REC_YJ9_2" & " FindAndRegOBBENIARec(2) YJ9=" & targ_yj9_kname_ary(i) & _
                             ",Ret=" & ret & _
                             ",ID3=" & retid3ncode.id3 & ",NC=" & retid3ncode.ncode & _
                             ",CVT=" & recDB.GetCvisit())


                        On Error GoTo 0
                        ' On Error GoTo 0 alone would leave later errors unhandled; this line
                        ' re-arms the cleanup handler.
                        On Error GoTo ErrHandler
                        If ret = -1 Then
                            Call MakeLogFile(LOG_FILENAME, Now & " UPD_OBBENIA_REC_IDNCODE" & " FindAndRegOBBENIARec(2) Err at YJ9=" & targ_yj9_kname_ary(i) & _
                                 ",Ret=" & ret & _
                                 ",CVT=" & recDB.GetCvisit())
                        End If
                        ' Released for each entry, so the check after the loop only finds an
                        ' object left from an interrupted path.
                        retid3ncode = Nothing
                    End If
NEXT_assum_yjcode_KEY_EDIT:
                Next
            End If
            ret = pantb.CloseDB()
            ret = pantb_ipn.CloseDB()
        End If
        If retid3ncode Is Nothing Then
        Else
            retid3ncode = Nothing
        End If
        recDB = Nothing
        PantbDrv = Nothing
        p_drsolemasdrv = Nothing
        ' After a For loop that completes, i is UBound+1, which is the count of entries.
        UPD_OBBENIA_REC_YJ9_2 = i
        Call MakeLogFile(LOG_FILENAME, Now & " YJ9で一般名レコードを更新 終了")
        Exit Function

' The controls are closed only if they were created, because an error can occur before the table
' branch runs.
ErrHandler:
        Call MakeLogFile(LOG_FILENAME, Now & " " & ErrStr & " " & Err.Description)
        If retid3ncode Is Nothing Then
        Else
            retid3ncode = Nothing
        End If
        recDB = Nothing
        PantbDrv = Nothing
        p_drsolemasdrv = Nothing
        If pantb Is Nothing Then
        Else
            dummy_int = pantb.CloseDB()
            pantb = Nothing
        End If
        If pantb_ipn Is Nothing Then
        Else
            dummy_int = pantb_ipn.CloseDB()
            pantb_ipn = Nothing
        End If
        UPD_OBBENIA_REC_YJ9_2 = -1
        Exit Function
    End Function

    ''' <summary>
    ''' The numeric status is returned as a String: "0" when no pool exists, the final CloseDB
    ''' result on success, and "-1" on error.
    ''' </summary>
    Private Function UPD_OBBENIA_REC_NAME() As String
        ErrStr = "UPD_OBBENIA_REC_NAME"
        Dim recDB As Object
        Dim curDate As Long
        Dim strTblName As String
        On Error GoTo ErrHandler
        Dim p_drsolemasdrv As Object
        p_drsolemasdrv = CreateObject("OLEMAS32.DRSOLEDBMAIN")
        Dim PantbDrv As Object
        Dim ret As Long
        PantbDrv = p_drsolemasdrv.CreateObject("DrsOleMasVerKusuri")

        recDB = PantbDrv.GetPool(LATEST_MASGEN_FROMVST)
        If (recDB Is Nothing) Then
            recDB = Nothing
            PantbDrv = Nothing
            p_drsolemasdrv = Nothing
            UPD_OBBENIA_REC_NAME = ret
            Exit Function
        Else
            ret = 0
        End If

        curDate = recDB.startDate
        strTblName = recDB.GetTblName()

        Dim pantb As Object
        pantb = CreateObject("pantb32.CPantbCtrl")
        Dim dummy_int As Integer
        dummy_int = pantb.OpenDB(strTblName, _
        "KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX," & _
                                "KUTABA.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX")
        ' Records are located by ID code. This differs from UPD_OBBENIA_REC_YJ9_2, which searches
        ' by KU_KCODE.
        dummy_int = pantb.AttachIndex("KU_IDCOD.NDX")

        'Dictionaryを拾う。キーがID3_NCODE-有効年月,アイテムが更新文字列
        Dim dummy_key As Object
        Dim id3_ncode_seq As String
        Dim valid_period As String
        Dim valid_period_st As String
        Dim retStr As String
        Dim Fields As String
        Dim ret2 As Integer
        Dim i As Long
        For Each dummy_key In dictUPD_DKMYIDNCODE.Keys
            ' The key is split at its first "-", so "X-Y" yields "X" and "Y". A key with no "-"
            ' gives Mid a length of -1, which raises and ends in ErrHandler.
            id3_ncode_seq = Mid(dummy_key, 1, InStr(1, dummy_key, "-") - 1)
            valid_period_st = Mid(dummy_key, InStr(1, dummy_key, "-") + 1)
            retStr = dictUPD_DKMYIDNCODE(dummy_key)
            ret = pantb.SetKeyValueAndKeyLength(id3_ncode_seq, 4)
            ret = pantb.Select(1)
            ' Moves to the first selected record before the batch is walked with MoveNext.
            dummy_int = pantb.MoveTop()

            ' Select(1) yields the first count, and Select(2) is called after each batch. The loop
            ' ends once either returns zero or less.
            Do While ret > 0
                ' The For limit is evaluated once, so the SetFields, StoreToDB and MoveNext
                ' results stored in ret do not change the number of records visited.
                For i = 0 To ret - 1
                    Fields = pantb.getFields()
                    ' The period is appended in KU_KIGEN form, so only records whose KU_KIGEN
                    ' matches the period taken from the key are rewritten.
                    If CheckSameValidPeriodOrNot(retStr & ",KU_KIGEN " & valid_period_st, Fields, "KU_KIGEN", True) = True Then
                        ret = pantb.SetFields(retStr)
                        ' Persists the fields just set. Its result is logged but does not stop the
                        ' loop.
                        ret = pantb.StoreToDB(1)
                        Call MakeLogFile(LOG_FILENAME, Now & " " & _
                             "UPD_OBBENIA_REC_NAME" & " ID3_NCODE_SEQ=" & id3_ncode_seq & ",KIGEN=" & valid_period_st & ",Ret=" & ret & _
                             ",SET_STR;" & retStr)
                    End If
                    ret = pantb.MoveNext()
                Next
                ret = pantb.Select(2)
            Loop
        Next
        ret = pantb.CloseDB()
        pantb = Nothing
        recDB = Nothing
        PantbDrv = Nothing
        p_drsolemasdrv = Nothing
        UPD_OBBENIA_REC_NAME = ret

        Exit Function
ErrHandler:
        Call MakeLogFile(LOG_FILENAME, Now & " " & ErrStr & " " & Err.Description)
        If pantb Is Nothing Then
        Else
            dummy_int = pantb.CloseDB()
            pantb = Nothing
        End If
        recDB = Nothing
        PantbDrv = Nothing
        p_drsolemasdrv = Nothing
        UPD_OBBENIA_REC_NAME = -1
    End Function

    ''' <summary>
    ''' Opens the table by the literal name kusuri.dbf rather than through a pool's GetTblName,
    ''' attaches the ID-code index and closes it again. The function assigns no return value, so it
    ''' returns 0.
    ''' </summary>
    Private Function UPD_IPPANMEIREC(ByVal obj As Object) As Integer
        Dim pantb_ipn As Object '一般名レコードファイル
        pantb_ipn = CreateObject("pantb32.CPantbCtrl")
        Dim i As Integer
        Dim ret As Object
        Dim Wstr As String
        ret = pantb_ipn.OpenDB("kusuri.dbf" _
        , "KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX,KUTABA.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX")
        pantb_ipn.AttachIndex("KU_IDCOD.NDX")
        Wstr = "KU_KIGEN 4216913384,KU_ZORO 0x02"
        Wstr = "KU_KIGEN 3876061184,KU_ZORO 0x02"
        Wstr = "KU_KIGEN 4016046080,KU_ZORO 0x02"
        Wstr = "KU_KIGEN 4085776384,KU_ZORO 0x02"
        Wstr = "KU_KIGEN 0,KU_ZORO 0x02"
        ret = pantb_ipn.closeDB
        pantb_ipn = Nothing

    End Function
    ''' <summary>
    ''' Returns Write_Record's result unchanged, after logging the outcomes 2 and -2.
    ''' </summary>
    Private Function UPD_IPPANMEIREC_Core(ByVal obj As Object, ByVal id3_ncode As String, ByVal set_str As String) As Integer
        Dim WRITE_CONT_CNT As Integer
        Dim Dnum As String
        Dim det() As String
        WRITE_CONT_CNT = 1
        ' Fills FieldFlag(1) through FieldFlag(42), with exactly eight entries set to True: 1, 2,
        ' 3, 30, 31, 35, 41 and 42. The shared array is then passed to Write_Record, so it must
        ' have an upper bound of at least 42.
        Do While WRITE_CONT_CNT <= 42
            FieldFlag(WRITE_CONT_CNT) = False
            If (WRITE_CONT_CNT = 1 Or WRITE_CONT_CNT = 2 Or WRITE_CONT_CNT = 3 Or WRITE_CONT_CNT = 30 Or _
                WRITE_CONT_CNT = 31 Or WRITE_CONT_CNT = 35 Or WRITE_CONT_CNT = 41 Or WRITE_CONT_CNT = 42) Then
                FieldFlag(WRITE_CONT_CNT) = True
            End If
            WRITE_CONT_CNT = WRITE_CONT_CNT + 1
        Loop

        ' det is passed to Write_Record with three elements, indexes 0 to 2.
        ReDim det(2)

        Dim ret As Integer
        Dim log_str As String
        Dim FIRMVALUE As Integer
        Dim str_title As String
        Dim i_ret As Integer

        FIRMVALUE = 0
        ' The key passed in is id3_ncode with "33" appended, and FIRMVALUE is passed as 0.
        ret = Write_Record(2, obj, id3_ncode, set_str, FIRMVALUE, FieldFlag, id3_ncode & "33", _
                           2, det, False)

        ' Only 2 and -2 produce a log line. A result of 0, or any other value, reaches the caller
        ' silently.
        If (ret = 2) Then
            Call MakeLogFile(LOG_FILENAME, Now & " UPD_IPPANMEIREC_Core id3_ncode:" & id3_ncode & _
                 " set_str:" & set_str)
        ElseIf (ret = -2) Then
            Call MakeLogFile(LOG_FILENAME, Now & " UPD_IPPANMEIREC_Core failed id3_ncode:" & id3_ncode & _
                 " set_str:" & set_str)
        ElseIf (ret = 0) Then
            'しようがない...
        End If

        UPD_IPPANMEIREC_Core = ret
    End Function
    
End Class
