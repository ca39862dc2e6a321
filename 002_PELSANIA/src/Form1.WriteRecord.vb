' Writes one incoming record, given as a field string, into a master table through the object
' passed in, and picks the action by APP_or_UPD: 1 appends or merges, 2 and 5 merge into records
' of the same valid period, 3 writes a KU_LOGIC marker into selected records, 4 overwrites every
' matched record, and 6 copies KU_CC and KU_TANNI between related records. The key is set and
' Select is run once, before any action. Each action then walks the found records with MoveTop,
' GetFields and MoveNext, and writes through SetFields followed by StoreToDB. Successful writes in
' actions 1 to 5 report the codes they touched through APPEND_YJ9_LIST and
' APPEND_IDNCODE_LIST_WRAP2. Any object call that returns -2 ends the function with -5, and a
' run-time error ends it with -1.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
#Region "SUBroutine of Write Record"

    ''' <summary>
    ''' The result is 1 after a complete append, 2 after a complete update, 3 after action 3, 4 when
    ''' action 6 wrote something, and 0 when there was nothing to do. The values -1, -2 and -3
    ''' report failure, and -5 reports a database error. FieldFlag is read in step with fieldname,
    ''' so FieldFlag(j) true means fieldname(j) takes its value from set_str. FieldFlag(3) also
    ''' picks the key. KigenFromToStr holds a from date and a to date, and only actions 2 and 5 read
    ''' them.
    ''' </summary>
    Private Function Write_Record(ByVal APP_or_UPD As Integer, ByVal obj As Object, ByVal ID3_NCODE As String, ByVal set_str As String, ByVal Row_num As Integer, ByVal FieldFlag() As Boolean, ByVal ID3_NCODE_SEQ As String, ByVal M_I As Integer, ByVal KigenFromToStr() As String, ByVal bkuflagforce As Boolean)

        ' On Error catches run-time errors only. Results of -2 from the object are tested after
        ' each call and jump to DBError.
        On Error GoTo ErrTrap
        Dim Rec_other() As String
        Dim NumRecOther As Integer
        Dim array_rec_before() As Fields
        Dim num_rec_before As Integer = 0
        Dim old_kmas, old_flag2, old_flag, old_tanni, old_zoro As String
        Dim kcode_str As String = ""
        Dim i, j, n, o, p As Integer
        Dim new_kmas, new_flag2, new_flag, new_tanni, new_zoro As String
        Dim iret As Integer = 0
        Dim ret_key, ret_move, ret_set, ret_store, ret_next As Integer
        Dim num_kensu_before As Integer = 0
        Dim num_added As Integer
        Dim field_val As String
        Dim ret_set_str As String = ""
        Dim TMP_str, cur_fields, yomi_str As String
        Dim bSame, bExist As Boolean
        Dim TMP_setstr, kigen_str As String
        Dim pos_end, pos_start As Integer
        Dim date_str As String
        Dim kigen_from, kigen_to As Long
        Dim dict_key, rec_str As String
        Dim NumHenmei As Integer
        Dim henmei_list() As HENMEIINFO
        Dim henmei_base As HENMEIINFO
        Dim kikan_val As Double
        Dim seq_num As Integer
        Dim kigen_val As String
        Dim bUpdate As Boolean
        Dim seq_num2 As Integer
        Dim kigen_val2 As String
        Dim KU_kigen As Fields
        Dim Seq_kigen() As String
        Dim NumSeqKigen As Integer
        Dim Insert_str As String

        ' With FieldFlag(3) unset, the key is ID3_NCODE with 3 as the second argument. With it
        ' set, the key is ID3_NCODE_SEQ with 4, so every later loop sees the records found for
        ' that key.
        If Not FieldFlag(3) Then
            ret_key = obj.setkeyvalueandkeylength(ID3_NCODE, 3)
        Else
            ret_key = obj.setkeyvalueandkeylength(ID3_NCODE_SEQ, 4)
        End If
        If ret_key = -2 Then GoTo DBError

        ' Select returns the number of records found for the key, and every later loop runs that
        ' many times. With zero records, action 1 does a plain add, actions 2, 4 and 5 return 0,
        ' and action 6 is skipped.
        num_rec_before = obj.Select(1)
        If num_rec_before = -2 Then GoTo DBError

        ' Action 1 either adds a new row or merges into the existing rows, then adds copies for
        ' any other periods.
        If APP_or_UPD = 1 Then
            ' When FieldFlag(3) and FieldFlag(5) are both set, an empty KU_YOMI in set_str ends
            ' the call with -1 before anything is written.
            If FieldFlag(3) And FieldFlag(5) Then
                yomi_str = Trim(GetMasterTagData("setstr", set_str, "KU_YOMI", 0))
                If yomi_str = "" Then
                    iret = -1
                    GoTo ExitProc
                End If
            End If
            ' With no existing record, only M_I 1 adds a row. M_I 2 returns 0 without writing. Any
            ' other M_I also returns 0, because iret is never changed.
            If num_rec_before = 0 Then
                If M_I = 1 Then
                    ret_move = obj.Add()
                    If ret_move = -2 Then GoTo DBError
                    ret_set = obj.SetFields(set_str)
                    If ret_set = -2 Then GoTo DBError
                    MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:0]" & set_str, 2)
                    If ID3_NCODE = DebugIDNCODE Then
                        MakeLogFile(LOG_FILENAME, "[write_record] APP:" & set_str)
                    End If
                    ' Rows created by Add are stored with StoreToDB(0), and rows reached by moving
                    ' through the found set are stored with StoreToDB(1). This holds all through
                    ' the function.
                    ret_store = obj.StoreToDB(0)
                    If ret_store = -2 Then GoTo DBError
                Else
                    ret_move = 0
                    ret_set = 0
                    ret_store = 0
                End If
                If M_I = 1 Then
                    ' In this branch ret_move holds the result of Add. Success needs all four
                    ' results to be 0.
                    If ret_key = 0 And ret_move = 0 And ret_set = 0 And ret_store = 0 Then
                        iret = 1
                        kcode_str = GetMasterTagData("setstr", set_str, "KU_KCODE", 1)
                        ' The KU_KCODE written and the ID3_NCODE are passed on to the two lists,
                        ' as after each successful write in actions 1 to 5.
                        APPEND_YJ9_LIST(kcode_str, 2)
                        APPEND_IDNCODE_LIST_WRAP2(ID3_NCODE, 2)
                    Else
                        iret = -1
                    End If
                ElseIf M_I = 2 Then
                    iret = 0
                End If
            Else
                ' Each existing record is either merged in place, when its period matches the
                ' incoming one, or kept in Rec_other so that a copy carrying the new period can be
                ' added after this loop.
                ret_move = obj.MoveTop()
                If ret_move = -2 Then GoTo DBError
                ' Rec_other is grown with ReDim Preserve to NumRecOther, so it always has one
                ' spare slot past the last stored string. Only the first NumRecOther entries are
                ' read.
                ReDim Rec_other(1)
                NumRecOther = 0
                ' array_rec_before keeps the trimmed KU_ID, KU_NCODE, KU_SEQ and KU_KIGEN of every
                ' existing record. The duplicate check on new copies further down compares against
                ' them.
                ReDim array_rec_before(num_rec_before)
                For i = 1 To num_rec_before
                    TMP_str = obj.GetFields()
                    ' For IsLC4 masters, GetNewSetStr rewrites set_str itself with this record's
                    ' KU_LOGIC and KU_LOGIC2. The rewritten string carries over to later records
                    ' and to the copies built after the loop. Actions 2 and 5 instead start from a
                    ' fresh copy for each record.
                    If IsLC4(M_I) Then
                        set_str = GetNewSetStr("KU_LOGIC", TMP_str, set_str)
                        set_str = GetNewSetStr("KU_LOGIC2", TMP_str, set_str)
                    End If
                    MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][RECCT:" & i & "/" & num_rec_before & "]" & TMP_str, 3)
                    ' Values are trimmed so that they compare equal to the trimmed identity fields
                    ' of the new copies further down.
                    array_rec_before(i - 1).ku_id = Trim(GetMasterTagData("getstr", TMP_str, "KU_ID", 1))
                    array_rec_before(i - 1).KU_NCODE = Trim(GetMasterTagData("getstr", TMP_str, "KU_NCODE", 1))
                    array_rec_before(i - 1).KU_SEQ = Trim(GetMasterTagData("getstr", TMP_str, "KU_SEQ", 1))
                    ' [1.4.11.0] 2006.12.14 同一期間、および期間の開始が同じ物件に書き込む際、KU_KCODEの決定にKU_KIGENの値が用いられるため、
                    ' KU_KIGEN の値を追加
                    array_rec_before(i - 1).KU_KIGEN = Trim(GetMasterTagData("getstr", TMP_str, "KU_KIGEN", 1))
                    ' CheckSameValidPeriodOrNot compares KU_KIGEN in the incoming and existing
                    ' strings, together with FieldFlag(3), to decide whether this record is merged
                    ' in place.
                    If Module7.CheckSameValidPeriodOrNot(set_str, TMP_str, "KU_KIGEN", FieldFlag(3)) Then
                        cur_fields = obj.GetFields()
                        ' A record for which check_ku_flag is true is left unchanged unless
                        ' FieldFlag(10) or bkuflagforce is set. It still counts as success,
                        ' because ret_set and ret_store are forced to 0.
                        If check_ku_flag(cur_fields) And Not FieldFlag(10) And Not bkuflagforce Then
                            ret_set = 0
                            ret_store = 0
                        Else
                            ' The merged string is built over field indices 1 to 42, and every
                            ' name containing KU_KIGEN is skipped. Supplied fields come from
                            ' set_str, and all others are copied from the existing record.
                            Insert_str = ""
                            For j = 1 To 42
                                field_val = ""
                                If InStr(1, fieldname(j), "KU_KIGEN") = 0 Then
                                    ' KU_NAME, KU_YOMI, KU_TANNI and KU_CC are taken from set_str
                                    ' only when FieldFlag(3) is also set. Otherwise the existing
                                    ' record keeps its own values even when they were supplied.
                                    If FieldFlag(j) And (fieldname(j) <> "KU_NAME" And fieldname(j) <> "KU_YOMI" And fieldname(j) <> "KU_TANNI" And fieldname(j) <> "KU_CC") Then
                                        field_val = GetMasterTagData("setstr", set_str, fieldname(j), 1)
                                    ElseIf FieldFlag(j) And (fieldname(j) = "KU_NAME" Or fieldname(j) = "KU_YOMI" Or fieldname(j) = "KU_TANNI" Or fieldname(j) = "KU_CC") And FieldFlag(3) Then
                                        field_val = GetMasterTagData("setstr", set_str, fieldname(j), 1)
                                    Else
                                        field_val = Trim(GetMasterTagData("getstr", TMP_str, fieldname(j), 1))
                                    End If
                                    ' KU_KMAS is merged in four-character halves, chosen by
                                    ' FieldFlag(36) for the first half and FieldFlag(37) for the
                                    ' second. Example: with only 37 set, old 12345678 and new
                                    ' 87654321 give 12344321. With only 36 set they give 87655678.
                                    ' With both flags set, the new value is used whole. With
                                    ' neither flag, or an old value that is neither empty nor
                                    ' eight characters long, field_val stays as chosen above.
                                    If j = KU_KMAS_NUM Then
                                        If FieldFlag(36) And FieldFlag(37) Then
                                            new_kmas = GetMasterTagData("setstr", set_str, "KU_KMAS", 0)
                                            field_val = """" & new_kmas & """"
                                        ElseIf Not FieldFlag(36) And FieldFlag(37) Then
                                            old_kmas = Trim(GetMasterTagData("getstr", cur_fields, "KU_KMAS", 0))
                                            new_kmas = GetMasterTagData("setstr", set_str, "KU_KMAS", 0)
                                            If Len(old_kmas) = 0 Then
                                                field_val = """" & new_kmas & """"
                                            ElseIf Len(old_kmas) = 8 Then
                                                field_val = """" & Mid(old_kmas, 1, 4) & Mid(new_kmas, 5, 4) & """"
                                            End If
                                        ElseIf FieldFlag(36) And Not FieldFlag(37) Then
                                            old_kmas = Trim(GetMasterTagData("getstr", cur_fields, "KU_KMAS", 0))
                                            new_kmas = GetMasterTagData("setstr", set_str, "KU_KMAS", 0)
                                            If Len(old_kmas) = 0 Then
                                                field_val = """" & new_kmas & """"
                                            ElseIf Len(old_kmas) = 8 Then
                                                field_val = """" & Mid(new_kmas, 1, 4) & Mid(old_kmas, 5, 4) & """"
                                            End If
                                        End If
                                    End If
                                    ' Values that are empty or consist of just two quote
                                    ' characters are left out. Each kept field is followed by a
                                    ' comma, except the one at index 42, so the string normally
                                    ' ends with a comma here.
                                    If Trim(field_val) <> """""" AndAlso Trim(field_val) <> "" Then
                                        Insert_str = Insert_str & fieldname(j) & " " & field_val
                                        If j < 42 Then
                                            Insert_str = Insert_str & ","
                                        End If
                                    End If
                                End If
                            Next j
                            field_val = ""
                            ' The incoming KU_KIGEN is appended after that trailing comma. Without
                            ' one, Substring removes the last character so that no dangling comma
                            ' is written.
                            field_val = GetMasterTagData("setstr", set_str, "KU_KIGEN", 1)
                            If field_val <> "" Then
                                Insert_str = Insert_str & "KU_KIGEN " & field_val
                            Else
                                Insert_str = Insert_str.Substring(0, Len(Insert_str) - 1)
                            End If
                            ' With FieldFlag(3) unset, an existing record whose KU_SEQ is 0x33 is
                            ' not written. It still counts as success, and the lists below are
                            ' still updated for it.
                            If Not FieldFlag(3) And GetMasterTagData("getstr", TMP_str, "KU_SEQ", 1) = "0x33" Then
                                ret_set = 0
                                ret_store = 0
                            Else
                                ret_set = obj.SetFields(Insert_str)
                                If ID3_NCODE = DebugIDNCODE Then
                                    MakeLogFile(LOG_FILENAME, "[write_record] APP:" & TMP_str & " on " & Insert_str)
                                End If
                                If ret_set = -2 Then GoTo DBError
                                MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:1]" & Insert_str, 2)
                                ret_store = obj.StoreToDB(1)
                                If ret_store = -2 Then GoTo DBError
                            End If
                            ' KU_KCODE is reported from the merged string when it is present
                            ' there. Otherwise it comes from cur_fields, which was read before the
                            ' write.
                            If InStr(Insert_str, "KU_KCODE") <> 0 Then
                                kcode_str = GetMasterTagData("setstr", Insert_str, "KU_KCODE", 1)
                                APPEND_IDNCODE_LIST_WRAP2(ID3_NCODE, 2)
                            Else
                                kcode_str = GetMasterTagData("getstr", cur_fields, "KU_KCODE", 1)
                                APPEND_IDNCODE_LIST_WRAP2(ID3_NCODE, 2)
                            End If
                            APPEND_YJ9_LIST(kcode_str, 2)
                        End If
                    Else
                        ' Records whose period differs are stored whole so that a copy can be
                        ' built from them after all in-place merges succeed.
                        NumRecOther = NumRecOther + 1
                        Rec_other(NumRecOther - 1) = TMP_str
                        ReDim Preserve Rec_other(NumRecOther)
                        ret_set = 0
                        ret_store = 0
                    End If
                    ' ret_move still holds the MoveTop result here. A record is therefore counted
                    ' only when MoveTop returned 1 and its set and store results were both 0.
                    ret_next = obj.MoveNext()
                    If ret_next = -2 Then GoTo DBError
                    If ret_key = 0 And ret_move = 1 And ret_set = 0 And ret_store = 0 Then
                        num_kensu_before = num_kensu_before + 1
                    End If
                Next i
                ' Copies are added only if every existing record was counted. Otherwise the call
                ' returns -1 and adds nothing.
                If num_rec_before = num_kensu_before Then
                    num_added = 0
                    ' Each other-period record is rebuilt the same way as above. Here, values of
                    ' two quote characters are not filtered out, and KU_KMAS is not merged by
                    ' halves.
                    For n = 1 To NumRecOther
                        Insert_str = ""
                        For j = 1 To 42
                            field_val = ""
                            If InStr(1, fieldname(j), "KU_KIGEN") = 0 Then
                                If FieldFlag(j) And (fieldname(j) <> "KU_NAME" And fieldname(j) <> "KU_YOMI" And fieldname(j) <> "KU_TANNI" And fieldname(j) <> "KU_CC") Then
                                    field_val = GetMasterTagData("setstr", set_str, fieldname(j), 1)
                                ElseIf FieldFlag(j) And (fieldname(j) = "KU_NAME" Or fieldname(j) = "KU_YOMI" Or fieldname(j) = "KU_TANNI" Or fieldname(j) = "KU_CC") And FieldFlag(3) Then
                                    field_val = GetMasterTagData("setstr", set_str, fieldname(j), 1)
                                Else
                                    field_val = Trim(GetMasterTagData("getstr", Rec_other(n - 1), fieldname(j), 1))
                                End If
                                If Trim(field_val) <> "" Then
                                    Insert_str = Insert_str & fieldname(j) & " " & field_val
                                    If j < 42 Then
                                        Insert_str = Insert_str & ","
                                    End If
                                End If
                            End If
                        Next j
                        field_val = ""
                        field_val = GetMasterTagData("setstr", set_str, "KU_KIGEN", 1)
                        If field_val <> "" Then
                            Insert_str = Insert_str & "KU_KIGEN " & field_val
                        Else
                            Insert_str = Insert_str.Substring(0, Len(Insert_str) - 1)
                        End If
                        ' KU_kigen holds the candidate's identity. An empty KU_KIGEN becomes "0",
                        ' which makes the check below drop the candidate.
                        bSame = False
                        KU_kigen.ku_id = Trim(GetMasterTagData("setstr", Insert_str, "KU_ID", 1))
                        KU_kigen.KU_NCODE = Trim(GetMasterTagData("setstr", Insert_str, "KU_NCODE", 1))
                        KU_kigen.KU_SEQ = Trim(GetMasterTagData("setstr", Insert_str, "KU_SEQ", 1))
                        field_val = ""
                        field_val = Trim(GetMasterTagData("setstr", Insert_str, "KU_KIGEN", 1))
                        If field_val <> "" Then
                            KU_kigen.KU_KIGEN = field_val
                        Else
                            KU_kigen.KU_KIGEN = CStr(0)
                        End If
                        ' A candidate is dropped when an existing record has the same KU_ID,
                        ' KU_NCODE and KU_SEQ and either the same KU_KIGEN or, by
                        ' CheckSameKaishibiOrNot, the same start. This keeps a period that is
                        ' already stored from being added twice.
                        For o = 1 To num_rec_before
                            If array_rec_before(o - 1).ku_id = KU_kigen.ku_id And array_rec_before(o - 1).KU_NCODE = KU_kigen.KU_NCODE And array_rec_before(o - 1).KU_SEQ = KU_kigen.KU_SEQ And array_rec_before(o - 1).KU_KIGEN = KU_kigen.KU_KIGEN Then
                                bSame = True
                                Exit For
                            End If
                            If array_rec_before(o - 1).ku_id = KU_kigen.ku_id And array_rec_before(o - 1).KU_NCODE = KU_kigen.KU_NCODE And array_rec_before(o - 1).KU_SEQ = KU_kigen.KU_SEQ AndAlso Module7.CheckSameKaishibiOrNot(array_rec_before(o - 1).KU_KIGEN, KU_kigen.KU_KIGEN) Then
                                bSame = True
                                Exit For
                            End If
                        Next o
                        ' Under Option Strict Off, KU_KIGEN = 0 compares the string numerically,
                        ' so "0" matches.
                        If bSame Or KU_kigen.KU_KIGEN = 0 Then
                            ret_move = 0
                            ret_set = 0
                            ret_store = 0
                        Else
                            ' Seq_kigen collects distinct candidates. Two other-period records
                            ' that produce the same string, or the same KU_KIGEN, KU_ID, KU_NCODE
                            ' and KU_SEQ, lead to a single add. ReDim Preserve keeps UBound equal
                            ' to NumSeqKigen, so index p - 1 covers exactly the stored entries.
                            bExist = False
                            If NumSeqKigen > 0 Then
                                For p = 1 To UBound(Seq_kigen)
                                    If StrComp(Seq_kigen(p - 1), Insert_str) = 0 Then
                                        bExist = True
                                        Exit For
                                    End If
                                    If Trim(GetMasterTagData("setstr", Seq_kigen(p - 1), "KU_KIGEN", 1)) = Trim(GetMasterTagData("setstr", Insert_str, "KU_KIGEN", 1)) And Trim(GetMasterTagData("setstr", Seq_kigen(p - 1), "KU_ID", 1)) = Trim(GetMasterTagData("setstr", Insert_str, "KU_ID", 1)) And Trim(GetMasterTagData("setstr", Seq_kigen(p - 1), "KU_NCODE", 1)) = Trim(GetMasterTagData("setstr", Insert_str, "KU_NCODE", 1)) And Trim(GetMasterTagData("setstr", Seq_kigen(p - 1), "KU_SEQ", 1)) = Trim(GetMasterTagData("setstr", Insert_str, "KU_SEQ", 1)) Then
                                        bExist = True
                                        Exit For
                                    End If
                                Next p
                            End If
                            If Not bExist Then
                                NumSeqKigen = NumSeqKigen + 1
                                ReDim Preserve Seq_kigen(NumSeqKigen)
                                Seq_kigen(NumSeqKigen - 1) = Insert_str
                            End If
                        End If
                    Next n
                    ' Each distinct candidate becomes a new row through Add, SetFields and
                    ' StoreToDB(0).
                    If NumSeqKigen > 0 Then
                        For p = 1 To UBound(Seq_kigen)
                            ' The 0x33 rule used for in-place merges applies here to the
                            ' candidate's KU_SEQ. Such a candidate is counted as added but not
                            ' written.
                            If Not FieldFlag(3) And GetMasterTagData("setstr", Seq_kigen(p - 1), "KU_SEQ", 1) = "0x33" Then
                                num_added = num_added + 1
                            Else
                                ret_move = obj.Add()
                                If ret_move = -2 Then GoTo DBError
                                ret_set = obj.SetFields(Seq_kigen(p - 1))
                                If ID3_NCODE = DebugIDNCODE Then
                                    MakeLogFile(LOG_FILENAME, "[write_record] APP SEQ:" & Seq_kigen(p - 1))
                                End If
                                If ret_set = -2 Then GoTo DBError
                                MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:0]" & Seq_kigen(p - 1), 2)
                                ret_store = obj.StoreToDB(0)
                                If ret_store = -2 Then GoTo DBError
                                ' Here ret_move is the result of Add, so every result must be 0
                                ' for the row to count.
                                If ret_key = 0 And ret_move = 0 And ret_set = 0 And ret_store = 0 Then
                                    num_added = num_added + 1
                                    kcode_str = GetMasterTagData("setstr", Seq_kigen(p - 1), "KU_KCODE", 1)
                                    APPEND_YJ9_LIST(kcode_str, 2)
                                    APPEND_IDNCODE_LIST_WRAP2(ID3_NCODE, 2)
                                End If
                            End If
                        Next p
                    End If
                    ' The result is 1 only when every candidate was counted. With no candidates,
                    ' both counts are 0, so the result is also 1.
                    If num_added = NumSeqKigen Then
                        iret = 1
                    Else
                        iret = -1
                    End If
                Else
                    ' Reached when some existing record was not counted during the in-place pass.
                    iret = -1
                End If
            End If
        End If

        ' Actions 2 and 5 share this merge into records whose period matches. Records with another
        ' period are left alone and counted as success.
        If APP_or_UPD = 2 Or APP_or_UPD = 5 Then
            If num_rec_before > 0 Then
                i = 0
                ret_move = obj.MoveTop()
                If ret_move = -2 Then GoTo DBError
                Do While i < num_rec_before
                    ' TMP_setstr restarts from set_str for each record, so values merged for one
                    ' record do not carry over to the next.
                    TMP_setstr = set_str
                    TMP_str = obj.GetFields()
                    MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][RECCT:" & i + 1 & "/" & num_rec_before & "]" & TMP_str, 3)
                    If Module7.CheckSameValidPeriodOrNot(set_str, TMP_str, "KU_KIGEN", FieldFlag(3)) Then
                        cur_fields = obj.GetFields()
                        ' For IsLC4 masters, this record's KU_LOGIC and KU_LOGIC2 are folded into
                        ' TMP_setstr only.
                        If IsLC4(M_I) Then
                            TMP_setstr = GetNewSetStr("KU_LOGIC", cur_fields, set_str)
                            TMP_setstr = GetNewSetStr("KU_LOGIC2", cur_fields, TMP_setstr)
                        End If
                        cur_fields = obj.GetFields()
                        If check_ku_flag(cur_fields) And Not FieldFlag(10) And Not bkuflagforce Then
                            ret_set = 0
                            ret_store = 0
                        Else
                            ' When FieldFlag(15) and either date flag are set, KU_KIGEN in
                            ' TMP_setstr is rebuilt from KigenFromToStr. A missing or "0" date
                            ' gives 0 for that part. Example: DateToKigen results of 100 and 200
                            ' give 100*65536+200 = 6553800, and only the from date gives 6553600.
                            If FieldFlag(15) And (FieldFlag(30) Or FieldFlag(31)) Then
                                kigen_str = ""
                                kigen_from = 0
                                kigen_to = 0
                                If FieldFlag(30) AndAlso (KigenFromToStr(0) <> "" And KigenFromToStr(0) <> "0") Then
                                    date_str = Trim(KigenFromToStr(0))
                                    kigen_from = CStr(henkanfunction.DateToKigen(CLng(date_str)))
                                End If
                                If FieldFlag(31) AndAlso (KigenFromToStr(1) <> "" And KigenFromToStr(1) <> "0") Then
                                    date_str = Trim(KigenFromToStr(1))
                                    kigen_to = CStr(henkanfunction.DateToKigen(CLng(date_str)))
                                End If
                                kigen_str = CStr(kigen_from * 256 * 256 + kigen_to)
                                ' The value after "KU_KIGEN " is replaced in place. pos_start is
                                ' its first character, and pos_end is found from the trimmed
                                ' length of the old value. If TMP_setstr has no "KU_KIGEN " text,
                                ' it is left as it was.
                                If InStr(1, TMP_setstr, "KU_KIGEN ") > 0 Then
                                    pos_start = InStr(1, TMP_setstr, "KU_KIGEN ") + Len("KU_KIGEN ")
                                    pos_end = pos_start + Len(Trim(GetMasterTagData("setstr", TMP_setstr, "KU_KIGEN", 1))) - 1
                                    TMP_setstr = Mid(TMP_setstr, 1, pos_start - 1) & kigen_str & Mid(TMP_setstr, pos_end + 1)
                                End If
                            End If
                            ' KU_TANNI is split into its first four characters and characters 5
                            ' and 6. With only FieldFlag(14) set, the old first four are kept and
                            ' the new 5 and 6 are taken. With only FieldFlag(7) set, it is the
                            ' reverse. Example: old ABCDEF and new UVWXYZ give ABCDYZ or UVWXEF.
                            ' The merge is applied only if TMP_setstr already names KU_TANNI.
                            If Not FieldFlag(7) And FieldFlag(14) Then
                                old_tanni = ""
                                new_tanni = ""
                                old_tanni = Trim(GetMasterTagData("getstr", cur_fields, "KU_TANNI", 1))
                                new_tanni = Trim(GetMasterTagData("setstr", TMP_setstr, "KU_TANNI", 1))
                                new_tanni = Mid(old_tanni, 1, 4) & Mid(new_tanni, 5, 2)
                                If InStr(1, TMP_setstr, "KU_TANNI") > 0 Then
                                    SetMasterTagData("setstr", TMP_setstr, "KU_TANNI", new_tanni)
                                End If
                            ElseIf FieldFlag(7) And Not FieldFlag(14) Then
                                old_tanni = ""
                                new_tanni = ""
                                old_tanni = Trim(GetMasterTagData("getstr", cur_fields, "KU_TANNI", 1))
                                new_tanni = Trim(GetMasterTagData("setstr", TMP_setstr, "KU_TANNI", 1))
                                new_tanni = Mid(new_tanni, 1, 4) & Mid(old_tanni, 5, 2)
                                If InStr(1, TMP_setstr, "KU_TANNI") > 0 Then
                                    SetMasterTagData("setstr", TMP_setstr, "KU_TANNI", new_tanni)
                                End If
                            End If
                            ' Only bit 0x0100 of KU_FLAG comes from the incoming value. The other
                            ' bits are the existing record's four hex digits after "0x". Example:
                            ' old 0x1034 with the incoming bit set gives 1034 Or 0100 = 1134. With
                            ' the bit clear, 1034 And FEFF = 1034.
                            If Not FieldFlag(10) And FieldFlag(34) Then
                                old_flag = ""
                                new_flag = ""
                                old_flag = Trim(GetMasterTagData("getstr", cur_fields, "KU_FLAG", 1))
                                new_flag = Trim(GetMasterTagData("setstr", TMP_setstr, "KU_FLAG", 1))
                                If (henkanfunction.Hex2Lng(new_flag) And henkanfunction.Hex2Lng("0x0100")) <> 0 Then
                                    new_flag = "0x" & henkanfunction.Lng2Hex0Pad(CLng("&H" & Mid(old_flag, 3, 4)) Or CLng("&H0100"), 4)
                                Else
                                    new_flag = "0x" & henkanfunction.Lng2Hex0Pad(CLng("&H" & Mid(old_flag, 3, 4)) And CLng("&HFEFF"), 4)
                                End If
                                If InStr(1, TMP_setstr, "KU_FLAG") > 0 Then
                                    SetMasterTagData("setstr", TMP_setstr, "KU_FLAG", new_flag)
                                End If
                            End If
                            ' Bit 0x0200 is merged the same way. When the 0x0100 merge above ran,
                            ' this one starts from its result so that both bits survive.
                            ' Continuing the example, 1134 with the incoming bit set gives 1334.
                            If Not FieldFlag(10) And FieldFlag(38) Then
                                old_flag = ""
                                If Not FieldFlag(10) And FieldFlag(34) Then
                                    old_flag = new_flag
                                Else
                                    old_flag = Trim(GetMasterTagData("getstr", cur_fields, "KU_FLAG", 1))
                                End If
                                new_flag = Trim(GetMasterTagData("setstr", TMP_setstr, "KU_FLAG", 1))
                                If (henkanfunction.Hex2Lng(new_flag) And henkanfunction.Hex2Lng("0x0200")) <> 0 Then
                                    new_flag = "0x" & henkanfunction.Lng2Hex0Pad(CLng("&H" & Mid(old_flag, 3, 4)) Or CLng("&H0200"), 4)
                                Else
                                    new_flag = "0x" & henkanfunction.Lng2Hex0Pad(CLng("&H" & Mid(old_flag, 3, 4)) And CLng("&HFDFF"), 4)
                                End If
                                If InStr(1, TMP_setstr, "KU_FLAG") > 0 Then
                                    SetMasterTagData("setstr", TMP_setstr, "KU_FLAG", new_flag)
                                End If
                            End If
                            ' Only bit 0x08000000 of KU_FLAG2 is taken from set_str. The other
                            ' bits come from the existing record's eight hex digits.
                            If Not FieldFlag(11) And FieldFlag(39) Then
                                old_flag2 = ""
                                new_flag2 = ""
                                new_flag2 = Trim(GetMasterTagData("setstr", set_str, "KU_FLAG2", 1))
                                old_flag2 = Trim(GetMasterTagData("getstr", cur_fields, "KU_FLAG2", 1))
                                If (henkanfunction.Hex2Lng(new_flag2) And henkanfunction.Hex2Lng("0x08000000")) <> 0 Then
                                    new_flag2 = "0x" & henkanfunction.Lng2Hex0Pad(CLng("&H" & Mid(old_flag2, 3, 8)) Or CLng("&H08000000"), 8)
                                Else
                                    new_flag2 = "0x" & henkanfunction.Lng2Hex0Pad(CLng("&H" & Mid(old_flag2, 3, 8)) And CLng("&HF7FFFFFF"), 8)
                                End If
                                If InStr(1, TMP_setstr, "KU_FLAG2") > 0 Then
                                    SetMasterTagData("setstr", TMP_setstr, "KU_FLAG2", new_flag2)
                                End If
                            End If
                            ' KU_ZORO bits 0x80 and 0x40 are merged by FieldFlag(16), 35, 41 and
                            ' 42, and the first matching branch wins. In this branch the existing
                            ' value takes bit 0x80 and then bit 0x40 from the incoming value.
                            ' Example: old 0x05 and incoming 0xC0 give 0x85, then 0xC5.
                            If Not FieldFlag(16) And FieldFlag(42) Then
                                old_zoro = ""
                                new_zoro = ""
                                old_zoro = Trim(GetMasterTagData("getstr", cur_fields, "KU_ZORO", 1))
                                new_zoro = Trim(GetMasterTagData("setstr", TMP_setstr, "KU_ZORO", 1))
                                If (henkanfunction.Hex2Lng(new_zoro) And henkanfunction.Hex2Lng("0x80")) <> 0 Then
                                    new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(CLng("&H" & Mid(old_zoro, 3, 2)) Or CLng("&H80"), 2)
                                Else
                                    new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(CLng("&H" & Mid(old_zoro, 3, 2)) And CLng("&H7F"), 2)
                                End If
                                ' TMP_setstr still holds the incoming KU_ZORO here, because the
                                ' merged value is written back only afterwards.
                                If (henkanfunction.Hex2Lng(Trim(GetMasterTagData("setstr", TMP_setstr, "KU_ZORO", 1))) And henkanfunction.Hex2Lng("0x40")) <> 0 Then
                                    new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(new_zoro) Or henkanfunction.Hex2Lng("0x40"), 2)
                                Else
                                    new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(new_zoro) And henkanfunction.Hex2Lng("0xBF"), 2)
                                End If
                                If InStr(1, TMP_setstr, "KU_ZORO") > 0 Then
                                    SetMasterTagData("setstr", TMP_setstr, "KU_ZORO", new_zoro)
                                End If
                            ElseIf Not FieldFlag(16) And FieldFlag(35) And Not FieldFlag(42) Then
                                old_zoro = ""
                                new_zoro = ""
                                old_zoro = Trim(GetMasterTagData("getstr", cur_fields, "KU_ZORO", 1))
                                new_zoro = Trim(GetMasterTagData("setstr", TMP_setstr, "KU_ZORO", 1))
                                If (henkanfunction.Hex2Lng(new_zoro) And henkanfunction.Hex2Lng("0x80")) <> 0 Then
                                    new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(CLng("&H" & Mid(old_zoro, 3, 2)) Or CLng("&H80"), 2)
                                Else
                                    new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(CLng("&H" & Mid(old_zoro, 3, 2)) And CLng("&H7F"), 2)
                                End If
                                If FieldFlag(41) Then
                                    If (henkanfunction.Hex2Lng(Trim(GetMasterTagData("setstr", TMP_setstr, "KU_ZORO", 1))) And henkanfunction.Hex2Lng("0x40")) <> 0 Then
                                        new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(new_zoro) Or henkanfunction.Hex2Lng("0x40"), 2)
                                    Else
                                        new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(new_zoro) And henkanfunction.Hex2Lng("0xBF"), 2)
                                    End If
                                End If
                                If InStr(1, TMP_setstr, "KU_ZORO") > 0 Then
                                    SetMasterTagData("setstr", TMP_setstr, "KU_ZORO", new_zoro)
                                End If
                            ElseIf FieldFlag(16) And Not FieldFlag(35) And Not FieldFlag(42) Then
                                old_zoro = ""
                                new_zoro = ""
                                old_zoro = Trim(GetMasterTagData("getstr", cur_fields, "KU_ZORO", 1))
                                new_zoro = Trim(GetMasterTagData("setstr", TMP_setstr, "KU_ZORO", 1))
                                If (henkanfunction.Hex2Lng(old_zoro) And henkanfunction.Hex2Lng("0x80")) <> 0 Then
                                    new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(CLng("&H" & Mid(new_zoro, 3, 2)) Or CLng("&H80"), 2)
                                Else
                                    new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(CLng("&H" & Mid(new_zoro, 3, 2)) And CLng("&H7F"), 2)
                                End If
                                If FieldFlag(41) Then
                                    If (henkanfunction.Hex2Lng(Trim(GetMasterTagData("setstr", TMP_setstr, "KU_ZORO", 1))) And henkanfunction.Hex2Lng("0x40")) <> 0 Then
                                        new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(new_zoro) Or henkanfunction.Hex2Lng("0x40"), 2)
                                    Else
                                        new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(new_zoro) And henkanfunction.Hex2Lng("0xBF"), 2)
                                    End If
                                End If
                                If InStr(1, TMP_setstr, "KU_ZORO") > 0 Then
                                    SetMasterTagData("setstr", TMP_setstr, "KU_ZORO", new_zoro)
                                End If
                            ElseIf Not FieldFlag(41) And FieldFlag(16) And FieldFlag(35) And Not FieldFlag(42) Then
                                old_zoro = ""
                                new_zoro = ""
                                old_zoro = Trim(GetMasterTagData("getstr", cur_fields, "KU_ZORO", 1))
                                new_zoro = Trim(GetMasterTagData("setstr", TMP_setstr, "KU_ZORO", 1))
                                If (henkanfunction.Hex2Lng(old_zoro) And henkanfunction.Hex2Lng("0x40")) <> 0 Then
                                    new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(new_zoro) Or henkanfunction.Hex2Lng("0x40"), 2)
                                Else
                                    new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(new_zoro) And henkanfunction.Hex2Lng("0xBF"), 2)
                                End If
                                If InStr(1, TMP_setstr, "KU_ZORO") > 0 Then
                                    SetMasterTagData("setstr", TMP_setstr, "KU_ZORO", new_zoro)
                                End If
                            ElseIf FieldFlag(41) And Not FieldFlag(16) And Not FieldFlag(35) And Not FieldFlag(42) Then
                                old_zoro = ""
                                new_zoro = ""
                                old_zoro = Trim(GetMasterTagData("getstr", cur_fields, "KU_ZORO", 1))
                                new_zoro = Trim(GetMasterTagData("setstr", TMP_setstr, "KU_ZORO", 1))
                                If (henkanfunction.Hex2Lng(new_zoro) And henkanfunction.Hex2Lng("0x40")) <> 0 Then
                                    new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(old_zoro) Or henkanfunction.Hex2Lng("0x40"), 2)
                                Else
                                    new_zoro = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(old_zoro) And henkanfunction.Hex2Lng("0xBF"), 2)
                                End If
                                If InStr(1, TMP_setstr, "KU_ZORO") > 0 Then
                                    SetMasterTagData("setstr", TMP_setstr, "KU_ZORO", new_zoro)
                                End If
                            End If
                            ' KU_KMAS is merged by halves as in action 1, but only when the old
                            ' value has eight characters. Otherwise the new value as read is
                            ' written back. With both flags or neither, TMP_setstr is not touched.
                            old_kmas = ""
                            new_kmas = ""
                            If Not FieldFlag(36) And FieldFlag(37) Then
                                old_kmas = Trim(GetMasterTagData("getstr", cur_fields, "KU_KMAS", 0))
                                new_kmas = GetMasterTagData("setstr", TMP_setstr, "KU_KMAS", 0)
                                If Len(old_kmas) = 8 Then
                                    new_kmas = Mid(old_kmas, 1, 4) & Mid(new_kmas, 5, 4)
                                End If
                                If InStr(1, TMP_setstr, "KU_KMAS") > 0 Then
                                    SetMasterTagData("setstr", TMP_setstr, "KU_KMAS", new_kmas)
                                End If
                            ElseIf FieldFlag(36) And Not FieldFlag(37) Then
                                old_kmas = Trim(GetMasterTagData("getstr", cur_fields, "KU_KMAS", 0))
                                new_kmas = GetMasterTagData("setstr", TMP_setstr, "KU_KMAS", 0)
                                If Len(old_kmas) = 8 Then
                                    new_kmas = Mid(new_kmas, 1, 4) & Mid(old_kmas, 5, 4)
                                End If
                                If InStr(1, TMP_setstr, "KU_KMAS") > 0 Then
                                    SetMasterTagData("setstr", TMP_setstr, "KU_KMAS", new_kmas)
                                End If
                            End If
                            ' Under Option Strict Off, ret_set = "0" compares numerically. The
                            ' store happens only when SetFields returned 0. Any other result that
                            ' is not -2 skips the store, and the record is not counted.
                            ret_set = obj.SetFields(TMP_setstr)
                            If ret_set = -2 Then GoTo DBError
                            If ret_set = "0" Then
                                ' The debug entry shows set_str, while TMP_setstr is the string
                                ' actually written.
                                MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:1]" & set_str, 2)
                                ret_store = obj.StoreToDB(1)
                                If ID3_NCODE = DebugIDNCODE Then
                                    MakeLogFile(LOG_FILENAME, "[write_record] UPD:" & TMP_str & " with" & TMP_setstr)
                                End If
                                If ret_store = -2 Then GoTo DBError
                                ' With FieldFlag(4) and 3 set and an existing KU_SEQ of 0x33, the
                                ' written string is kept in dictUPD_DKMYIDNCODE under
                                ' ID3_NCODE_SEQ, a dash and KU_KIGEN, for example "ABC-123". A
                                ' later write with the same key replaces it, and the lists are not
                                ' updated in this case.
                                If FieldFlag(4) And FieldFlag(3) And Trim(GetMasterTagData("getstr", cur_fields, "KU_SEQ", 1)) = "0x33" Then
                                    dict_key = ID3_NCODE_SEQ & "-" & GetMasterTagData("setstr", TMP_setstr, "KU_KIGEN", 1)
                                    If dictUPD_DKMYIDNCODE.Exists(dict_key) = True Then
                                        dictUPD_DKMYIDNCODE(dict_key) = TMP_setstr
                                    Else
                                        dictUPD_DKMYIDNCODE.Add(dict_key, TMP_setstr)
                                    End If
                                Else
                                    If InStr(TMP_setstr, "KU_KCODE") <> 0 Then
                                        kcode_str = GetMasterTagData("setstr", TMP_setstr, "KU_KCODE", 1)
                                        APPEND_IDNCODE_LIST_WRAP2(ID3_NCODE, 2)
                                    Else
                                        kcode_str = GetMasterTagData("getstr", cur_fields, "KU_KCODE", 1)
                                        APPEND_IDNCODE_LIST_WRAP2(ID3_NCODE, 2)
                                    End If
                                    APPEND_YJ9_LIST(kcode_str, 2)
                                End If
                            End If
                        End If
                    Else
                        ret_set = 0
                        ret_store = 0
                    End If
                    i = i + 1
                    ret_next = obj.MoveNext()
                    If ret_next = -2 Then GoTo DBError
                    ' The count follows the same rule as action 1: ret_move is the MoveTop result,
                    ' and the record's set and store results must both be 0.
                    If ret_key = 0 And ret_move = 1 And ret_set = 0 And ret_store = 0 Then
                        num_kensu_before = num_kensu_before + 1
                    End If
                Loop
                ' The result is 2 only when every found record was counted, and -2 otherwise.
                If num_kensu_before = num_rec_before Then
                    iret = 2
                Else
                    iret = -2
                End If
            Else
                iret = 0
            End If
        End If

        ' Action 3 writes "*KU_LOGIC 996" into each record it selects, and none are removed here.
        ' It has no check for zero records; the loop simply does not run.
        If APP_or_UPD = 3 Then
            i = 0
            ' ret_key is reused for the MoveTop result, and the success test below expects it to
            ' be 1.
            ret_key = obj.MoveTop()
            If ret_key = -2 Then GoTo DBError
            Do While i < num_rec_before
                cur_fields = "*KU_LOGIC 996"
                rec_str = obj.GetFields()
                ' A record is selected when CheckSameValidPeriodOrNot2 finds the same period, or
                ' for every record when none of FieldFlag(15), 30 and 31 is set.
                If Module7.CheckSameValidPeriodOrNot2(set_str, rec_str, "KU_KIGEN") Or (Not FieldFlag(15) And Not FieldFlag(30) And Not FieldFlag(31)) Then
                    ret_move = obj.SetFields(cur_fields)
                    If ret_move = -2 Then GoTo DBError
                    MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:1]" & cur_fields, 2)
                    ret_set = obj.StoreToDB(1)
                    If ret_set = -2 Then GoTo DBError
                    ' In this action ret_move holds the SetFields result and ret_set the StoreToDB
                    ' result.
                    If ret_key = 1 And ret_move = 0 And ret_set = 0 Then
                        iret = 3
                        kcode_str = GetMasterTagData("getstr", rec_str, "KU_KCODE", 1)
                        APPEND_YJ9_LIST(kcode_str, 2)
                        APPEND_IDNCODE_LIST_WRAP2(ID3_NCODE, 2)
                    Else
                        iret = -3
                    End If
                Else
                    iret = 3
                End If
                ret_next = obj.MoveNext()
                If ret_next = -2 Then GoTo DBError
                i = i + 1
            Loop
            ' iret is reset for each record, so before this point it reflects the last record
            ' only. M_I 1 then forces 3 and M_I 2 forces 0, so -3 survives only for other M_I
            ' values.
            If M_I = 1 Then
                iret = 3
            ElseIf M_I = 2 Then
                iret = 0
            End If
        End If

        ' Action 4 writes set_str unchanged into every found record, with no period check and no
        ' field merging. The check_ku_flag guard is the only filter.
        If APP_or_UPD = 4 Then
            If num_rec_before > 0 Then
                i = 0
                ret_move = obj.MoveTop()
                If ret_move = -2 Then GoTo DBError
                Do While i < num_rec_before
                    TMP_str = obj.GetFields()
                    MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][RECCT:" & i + 1 & "/" & num_rec_before & "]" & TMP_str, 3)
                    cur_fields = obj.GetFields()
                    If check_ku_flag(cur_fields) And Not FieldFlag(10) And Not bkuflagforce Then
                        ret_set = 0
                        ret_store = 0
                    Else
                        ret_set = obj.SetFields(set_str)
                        If ID3_NCODE = DebugIDNCODE Then
                            MakeLogFile(LOG_FILENAME, "[write_record] UPD KIGEN:" & TMP_str & " with" & set_str)
                        End If
                        If ret_set = -2 Then GoTo DBError
                        ' As in action 2, the store runs only when SetFields returned 0.
                        If ret_set = "0" Then
                            MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:1]" & set_str, 2)
                            ret_store = obj.StoreToDB(1)
                            If ret_store = -2 Then GoTo DBError
                            If InStr(set_str, "KU_KCODE") <> 0 Then
                                kcode_str = GetMasterTagData("setstr", set_str, "KU_KCODE", 1)
                                APPEND_IDNCODE_LIST_WRAP2(ID3_NCODE, 2)
                            Else
                                kcode_str = GetMasterTagData("getstr", cur_fields, "KU_KCODE", 1)
                                APPEND_IDNCODE_LIST_WRAP2(ID3_NCODE, 2)
                            End If
                            APPEND_YJ9_LIST(kcode_str, 2)
                        End If
                    End If
                    i = i + 1
                    ret_next = obj.MoveNext()
                    If ret_next = -2 Then GoTo DBError
                    ' The count rule and the 2, -2 or 0 result are the same as in action 2.
                    If ret_key = 0 And ret_move = 1 And ret_set = 0 And ret_store = 0 Then
                        num_kensu_before = num_kensu_before + 1
                    End If
                Loop
                If num_kensu_before = num_rec_before Then
                    iret = 2
                Else
                    iret = -2
                End If
            Else
                iret = 0
            End If
        End If

        ' Action 6 reads the found records twice. The first pass collects a base record and the
        ' entries with KU_SEQ of 150 or more. The second pass rewrites the entries that were
        ' marked for update.
        If APP_or_UPD = 6 AndAlso num_rec_before > 0 Then
            ' henmei_list starts with one empty slot. The first entry fills it, because ReDim
            ' Preserve to NumHenmei - 1 keeps the size at one.
            ReDim henmei_list(0)
            NumHenmei = 0
            i = 0
            ret_move = obj.MoveTop()
            If ret_move = -2 Then GoTo DBError
            Do While i < num_rec_before
                cur_fields = obj.getFields()
                ' KU_SEQ is stored as a hex string and is converted to an integer for the range
                ' tests below.
                seq_num = CInt(henkanfunction.Hex2Lng(GetMasterTagData("getstr", cur_fields, "KU_SEQ", 1)))
                ' A KU_SEQ 0 record becomes the base only when the KIGEN_TO_FROMSTRING value is 0
                ' modulo 65536. If several qualify, the last one read wins. If none does,
                ' henmei_base keeps its initial values.
                If seq_num = 0 Then
                    kigen_val = GetMasterTagData("getstr", cur_fields, "KU_KIGEN", 1)
                    kikan_val = KIGEN_TO_FROMSTRING(kigen_val)
                    If kikan_val Mod 65536 = 0 Then
                        henmei_base.kikanTo = 0
                        henmei_base.ku_cc = GetMasterTagData("getstr", cur_fields, "KU_CC", 1)
                        henmei_base.ku_tanni = GetMasterTagData("getstr", cur_fields, "KU_TANNI", 1)
                        henmei_base.ku_seq = 0
                        henmei_base.bNeedUpdate = False
                    End If
                ElseIf seq_num >= 150 Then
                    NumHenmei = NumHenmei + 1
                    ReDim Preserve henmei_list(NumHenmei - 1)
                    kigen_val = GetMasterTagData("getstr", cur_fields, "KU_KIGEN", 1)
                    henmei_list(NumHenmei - 1).kikanTo = KIGEN_TO_FROMSTRING(kigen_val)
                    henmei_list(NumHenmei - 1).ku_cc = GetMasterTagData("getstr", cur_fields, "KU_CC", 1)
                    henmei_list(NumHenmei - 1).ku_tanni = GetMasterTagData("getstr", cur_fields, "KU_TANNI", 1)
                    henmei_list(NumHenmei - 1).ku_seq = seq_num
                    henmei_list(NumHenmei - 1).bNeedUpdate = False
                End If
                i = i + 1
                ret_next = obj.MoveNext()
                If ret_next = -2 Then GoTo DBError
            Loop
            If NumHenmei > 0 Then
                ' After SortHenmeiInfo orders the list, each entry is compared with the one before
                ' it.
                SortHenmeiInfo(henmei_list)
                bUpdate = False
                For i = 1 To UBound(henmei_list)
                    ' An entry takes the previous entry's KU_CC and KU_TANNI when both have the
                    ' same KU_SEQ, differ in either field, and the later one still equals the
                    ' base. Entries are updated in order, so a change carries forward. Example:
                    ' with A holding X and B and C holding the base values, B gets X, and then C,
                    ' compared with the updated B, also gets X.
                    If henmei_list(i - 1).ku_seq = henmei_list(i).ku_seq AndAlso (henmei_list(i - 1).ku_cc <> henmei_list(i).ku_cc Or henmei_list(i - 1).ku_tanni <> henmei_list(i).ku_tanni) AndAlso (henmei_list(i).ku_cc = henmei_base.ku_cc And henmei_list(i).ku_tanni = henmei_base.ku_tanni) Then
                        henmei_list(i).ku_cc = henmei_list(i - 1).ku_cc
                        henmei_list(i).ku_tanni = henmei_list(i - 1).ku_tanni
                        henmei_list(i).bNeedUpdate = True
                        bUpdate = True
                    End If
                Next i
                ' The second pass runs only if some entry changed.
                If bUpdate Then
                    ret_move = obj.MoveTop()
                    If ret_move = -2 Then GoTo DBError
                    i = 0
                    Do While i < num_rec_before
                        cur_fields = obj.getFields()
                        seq_num2 = CInt(henkanfunction.Hex2Lng(GetMasterTagData("getstr", cur_fields, "KU_SEQ", 1)))
                        kigen_val2 = GetMasterTagData("getstr", cur_fields, "KU_KIGEN", 1)
                        ' The loop starts at 1 because entry 0 is never marked. A record matches
                        ' an entry when KU_SEQ and the KIGEN_TO_FROMSTRING value are equal, and
                        ' only KU_CC and KU_TANNI are written. iret becomes 4 once any such write
                        ' is issued.
                        For j = 1 To UBound(henmei_list)
                            If (henmei_list(j).ku_seq = seq_num2 And henmei_list(j).kikanTo = KIGEN_TO_FROMSTRING(kigen_val2)) AndAlso henmei_list(j).bNeedUpdate Then
                                ' set_str is replaced here, and nothing after this point reads the
                                ' incoming value.
                                set_str = "KU_CC " & henmei_list(j).ku_cc & ",KU_TANNI " & henmei_list(j).ku_tanni
                                MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:1][ID3NCODE:" & ID3_NCODE & "][SEQ:" & seq_num2 & "]" & set_str, 2)
                                obj.SetFields(set_str)
                                If ID3_NCODE = DebugIDNCODE Then
                                    MakeLogFile(LOG_FILENAME, "[write_record] HENMEIMOD:" & cur_fields & " with" & set_str)
                                End If
                                obj.StoreToDB(1)
                                iret = 4
                            End If
                        Next j
                        i = i + 1
                        ret_next = obj.MoveNext()
                        If ret_next = -2 Then GoTo DBError
                    Loop
                End If
            End If
        End If

' Normal end of every action, and the target of the KU_YOMI check.
ExitProc:
        Write_Record = iret
        Exit Function

    ' Any run-time error gives -1, whatever the action. In action 2, for example, an error gives
    ' -1 rather than -2.
    ErrTrap:
        Write_Record = -1
        Exit Function

' Reached when Select, a move, Add, SetFields or StoreToDB returned -2. The writes in action 6 do
' not jump here.
DBError:
        Write_Record = -5
    End Function
#End Region
End Class
