' Writes imported master records through a buffered record object, and keeps a name log whose hits
' are tracked for each import entry. Write_Record keys the object and counts matches with
' Select(1). From the mode and target kind it then picks an add, update or delete helper; for
' period imports it first cuts the reading and logic entries from the set string so the stored
' values stay. BReadWrite_NewUDLog tags log records, searches sh(s_no) in the log and records hits
' in sh_hit_in_db or sh_hit_in_db_bymas. In mode 1 it also adds or extends a log record whose
' placeholder reading Write_Record later lets the import overwrite.
Imports System.Data.OleDb
Imports System.Convert
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'それぞれのマスタに重複チェック処理をかける場合の重複チェックキーを保持する配列を用意。
    'また、その配列内のデータが重複チェック実施で、かつDBヒットであることを知らせるフラグとしても使用する

    Private Function Write_Record(ByVal APP_or_UPD_or_DEL As Integer, ByVal Obj As Object _
                                    , ByVal ID3_NCODE As String, ByVal LEVEL_KUBUN_EDIT As String, ByVal set_str As String, ByVal Row_num As Integer _
                                    , ByVal taishou As Integer, Inf As BModule5.BFields, ByVal m_i As Integer) As Integer

        ' Returns the helper's result code, 1 for the reserved code range, 2 when only the reading
        ' would be written, 9 when the stored logic value differs from the incoming one,
        ' MODULE_SYSTEM_ERROR on a failed buffer call, and -1 on any runtime error.
        On Error GoTo Err_
        Dim n As Long = 0, lngCheckPos As Integer, lngCheckPos2 As Integer, i As Integer, j As Integer, _
            str_tmp As String, str_size As Integer, OK As Integer, screen_sw As Integer, _
            bOKKAARAYARE As Boolean, bijozan As Boolean
        Dim sHan_sc As String, sHan_yomi As String, sHan_ncode As String

        ' Set when the incoming BY_LOGIC value differs from the stored one; at the end it forces
        ' the result to 9 even after a successful update.
        bijozan = False

        str_size = 0
        OK = 0
        screen_sw = 0

        'バッファヘッダーのキーのセット
        Select Case taishou
            ' Targets 2 and 3 are keyed by LEVEL_KUBUN_EDIT with length KU_MAKER_NUM; every other
            ' target uses ID3_NCODE with key length 3.
            Case 2, 3
                If Obj.SetKeyValueAndKeyLength(LEVEL_KUBUN_EDIT, KU_MAKER_NUM) = MODULE_ERROR Then
                    GoTo err_system
                End If
            Case Else
                If Obj.SetKeyValueAndKeyLength(ID3_NCODE, 3) = MODULE_ERROR Then
                    GoTo err_system
                End If
        End Select
        ' Select(1) loads the first page for the key and returns the hit count n, which every
        ' later branch uses to choose between add, update and delete.
        n = Obj.Select(1)
        If n = MODULE_ERROR Then
            GoTo err_system
        End If

        If APP_or_UPD_or_DEL = Pro_ADD_and_UPD Then
            If n = 0 Then
                OK = AddwhenNoRecord_ZEN_SYOU(Obj, set_str)
                If OK = MODULE_SYSTEM_ERROR Then
                    GoTo err_system
                End If
            Else

                If (taishou = 0) Then
                    ' Codes written as 0x01 followed by a hex value from 4D91 to 4DEC are not
                    ' written at all and the call reports 1; for example 0x014DA0 reads 4DA0,
                    ' which is in range.
                    If Mid(ID3_NCODE, 1, 4) = "0x01" And Val("&H" & Mid(ID3_NCODE, 5)) >= &H4D91 And Val("&H" & Mid(ID3_NCODE, 5)) <= &H4DEC Then
                        OK = 1
                    Else
                        ' Walks the n hits from the top and compares each stored BY_KIGEN period
                        ' with the incoming one; the first match calls the update helper once and
                        ' stops, so at most one helper call happens here.
                        i = Obj.MoveTop
                        '住所末尾の数字比較サポートに伴い、キーが複数件ヒットした場合でも一つのレコードのみを更新する対応
                        'データのKEY比較
                        bOKKAARAYARE = False
                        ' Once a stored record has the same validity period, the update helper runs
                        ' once and rewrites all n records; if none matches, a new record is added below.
                        For j = 1 To n
                            str_tmp = Obj.getFields()
                            sHan_sc = Trim(GetMasterTagData("getstr", str_tmp, "BY_KIGEN", 0))

                            If CheckSameValidPeriodOrNot(set_str, str_tmp, "BY_KIGEN", False) = True Then
                                OK = AddwhenSomeRecord_ZEN_SYOU(Obj, n, set_str)
                                bOKKAARAYARE = True
                                If OK = MODULE_SYSTEM_ERROR Then
                                    GoTo err_system
                                End If
                                Exit For
                            End If
                            i = Obj.MoveNext
                            If i = MODULE_ERROR Then
                                GoTo err_system
                            End If
                        Next
                        ' No stored record shares the incoming period, so the import is added as a
                        ' new record beside the existing ones.
                        If bOKKAARAYARE = False Then
                            OK = AddwhenNoRecord_ZEN_SYOU(Obj, set_str)
                            If OK = MODULE_SYSTEM_ERROR Then
                                GoTo err_system
                            End If
                        End If

                    End If
                ElseIf (taishou = 2 Or taishou = 3 Or taishou = 1) Then

                    ' Targets 1, 2 and 3 pass the hit count, the field info and the target kind to
                    ' one helper; any other target writes nothing and returns 0.
                    OK = AddwhenSomeRecord_NOT_ZEN_SYOU(Obj, n, set_str, Inf, taishou)

                    If OK = MODULE_SYSTEM_ERROR Then
                        GoTo err_system
                    End If

                Else
                    OK = 0
                End If
            End If
        End If

        ' For target 0, only mode 2 updates and mode 3 leaves OK unchanged; other targets delete
        ' through Delete_NOT_ZEN_SYOU in both modes. With no hit the result is 0.
        If APP_or_UPD_or_DEL = 2 Or APP_or_UPD_or_DEL = 3 Then
            If (taishou = 0) Then
                If APP_or_UPD_or_DEL = 2 Then
                    If n > 0 Then

                        '2011/04/07 MASTERパワーアップ対応　20-(2)(7)ふりがな突合処理変更
                        If (m_i = IMPORT_OPTION_MASTER_PATU_KIGEN) And (bUPDATE_FORCE = False) Then
                            ' Reads the current buffer record and compares its reading and logic
                            ' with the set string; when bUPDATE_FORCE is set this is skipped, so
                            ' every incoming field overwrites.
                            str_tmp = Obj.getFields()

                            sHan_yomi = Trim(GetMasterTagData("getstr", str_tmp, "BY_YOMI", 0))

                            sHan_ncode = Trim(GetMasterTagData("getstr", str_tmp, "BY_LOGIC", 0))

                            ' A stored reading other than the placeholder んんん is kept by cutting
                            ' BY_YOMI from the set string; the placeholder written by
                            ' BReadWrite_NewUDLog is overwritten.
                            If sHan_yomi <> "んんん" Then

                                '読みを全更しない

                                lngCheckPos = InStr(1, set_str, "BY_YOMI", CompareMethod.Binary)
                                If lngCheckPos > 0 Then

                                    ' To cut an entry whose tag starts at p and whose next comma
                                    ' is at c, the text before p-1 is joined to the text from c,
                                    ' which drops the entry and one comma; "BY_NAME x,BY_YOMI
                                    ' y,BY_FLAG z" has p=11, c=20 and becomes "BY_NAME x,BY_FLAG
                                    ' z".
                                    lngCheckPos2 = InStr(lngCheckPos, set_str, ",", CompareMethod.Binary)


                                    If lngCheckPos2 > lngCheckPos Then

                                        If lngCheckPos = 1 Then

                                            ' At the start of the string, the entry and its
                                            ' trailing comma go.
                                            set_str = Mid(set_str, lngCheckPos2 + 1)

                                        Else

                                            set_str = Mid(set_str, 1, lngCheckPos - 2) & Mid(set_str, lngCheckPos2)

                                        End If

                                    ElseIf lngCheckPos2 = 0 Then

                                        If lngCheckPos = 1 Then

                                            ' The reading was the only entry, so nothing is left
                                            ' to update and 2 is returned without calling the
                                            ' update helper.
                                            Return 2

                                        Else

                                            ' As the last entry, it is cut off together with the
                                            ' comma before it.
                                            set_str = Mid(set_str, 1, lngCheckPos - 2)
                                        End If

                                    End If

                                End If

                            End If

                            ' A stored logic value of 0 accepts the incoming one; any other stored
                            ' value is kept, and an incoming value that differs is removed and
                            ' marks the result as 9.
                            If sHan_ncode <> "0" Then

                                'LOGICを全更しない

                                lngCheckPos = InStr(1, set_str, "BY_LOGIC", CompareMethod.Binary)
                                If lngCheckPos > 0 Then

                                    lngCheckPos2 = InStr(lngCheckPos, set_str, ",", CompareMethod.Binary)


                                    If lngCheckPos2 > lngCheckPos Then

                                        If lngCheckPos = 1 Then

                                            ' The value is taken from one character after the tag
                                            ' up to the comma; in "BY_LOGIC 12,..." p=1 and c=12,
                                            ' so it reads the 2 characters "12".
                                            str_tmp = Mid(set_str, lngCheckPos + Len("BY_LOGIC") + 1, lngCheckPos2 - lngCheckPos - Len("BY_LOGIC") - 1)
                                            ' An equal value stays in the set string and is
                                            ' written back unchanged.
                                            If sHan_ncode <> str_tmp Then
                                                bijozan = True
                                                set_str = Mid(set_str, lngCheckPos2 + 1)
                                            End If
                                        Else

                                            str_tmp = Mid(set_str, lngCheckPos + Len("BY_LOGIC") + 1, lngCheckPos2 - lngCheckPos - Len("BY_LOGIC") - 1)
                                            If sHan_ncode <> str_tmp Then
                                                bijozan = True
                                                set_str = Mid(set_str, 1, lngCheckPos - 2) & Mid(set_str, lngCheckPos2)
                                            End If

                                        End If

                                    ElseIf lngCheckPos2 = 0 Then

                                        If lngCheckPos = 1 Then

                                            str_tmp = Mid(set_str, lngCheckPos + Len("BY_LOGIC") + 1)
                                            If sHan_ncode <> str_tmp Then
                                                bijozan = True
                                                ' Logic was the only entry and it differs, so 9 is
                                                ' returned at once and no update is made.
                                                Return 9   '一致しなければ違うレコード
                                            End If

                                        Else

                                            str_tmp = Mid(set_str, lngCheckPos + Len("BY_LOGIC") + 1)
                                            If sHan_ncode <> str_tmp Then
                                                bijozan = True
                                                set_str = Mid(set_str, 1, lngCheckPos - 2)
                                            End If
                                        End If

                                    End If

                                End If

                            End If

                        End If
                        '2011/04/07 ここまで

                        OK = Update_ZEN_SYOU(Obj, n, set_str)
                        ' The trimmed set string has gone to the update helper; a system error
                        ' from it ends the call, and any other result becomes OK.
                        If OK = MODULE_SYSTEM_ERROR Then
                            GoTo err_system
                        End If
                    Else
                        OK = 0
                    End If
                End If
            Else
                If n > 0 Then
                    OK = Delete_NOT_ZEN_SYOU(Obj, n, set_str, Inf, taishou, APP_or_UPD_or_DEL)
                    If OK = MODULE_SYSTEM_ERROR Then
                        GoTo err_system
                    End If
                Else
                    OK = 0
                End If
            End If
        End If

        ' 9 overrides whatever the helper returned, so callers see the logic mismatch even when
        ' the other fields were written.
        If bijozan Then
            OK = 9
        End If
        Return OK

Err_:
        ' Runtime errors caught by On Error end here with -1, which is kept apart from
        ' MODULE_SYSTEM_ERROR for failed buffer calls.
        Return -1

err_system:
        Return MODULE_SYSTEM_ERROR

    End Function
    Private Function BReadWrite_NewUDLog(ByVal s_no As Integer, ByVal m_i As Integer, ByVal pantbObj As Object, ByVal rwMode As Integer) As Boolean

        ' Returns True on a log hit for sh(s_no), on a successful add or extend in mode 1, or on
        ' any buffer failure; mode 0 also rebuilds the hit flags for every entry of sh, and mode 2
        ' only reports a flag set earlier.
        Dim sKeyArea As String, ncode As Long
        Dim lmKeyLen As Integer

        Dim lmRtn As Integer, lmRtn2 As Integer, lmRtn3 As Integer, lmSelRtn As Integer, lmRecNo As Integer, sODataArea() As String
        Dim ii As Integer, jj As Integer

        Dim ival As Integer

        Dim sFields As String
        Dim sSetFields As String

        Dim sFi As String, sFncode As String, iFsize As Integer

        ' The search, the key and the new record all use the fixed number 2, so the key becomes
        ' 0x000002 and the code 0x00020000000000.
        ncode = 2

        '項目数分ログファイルハンドル開く
        Dim pro As String, ppos As Integer, pPro As Integer
        pro = pantbObj.getfieldinfo
        ppos = InStr(1, pro, "BY_NAME", CompareMethod.Binary)

        ' The field info is read from 10 characters after the BY_NAME tag up to the next comma,
        ' and that text becomes lmKeyLen, the length limit for appended names.
        pPro = InStr(ppos + 10, pro, ",", CompareMethod.Binary)
        lmKeyLen = CInt(Mid(pro, ppos + 10, pPro - ppos - 10))

        ' Mode 2 answers from the flags alone; if the flag is unset, or the mode or option matches
        ' no branch, the function returns False without touching the table.
        If (rwMode = 2 And m_i = IMPORT_OPTION_MASTER_PATU_SEARCH) Then
            If (sh_hit_in_db_bymas(s_no) = 1) Then
                BReadWrite_NewUDLog = -1
                Exit Function
            End If
        ElseIf (rwMode = 2 And m_i = IMPORT_OPTION_MASTER_PATU_KIGEN) Then
            If (sh_hit_in_db(s_no) = 1) Then
                BReadWrite_NewUDLog = -1
                Exit Function
            End If
        Else
            If (rwMode = 0 Or rwMode = 1) Then

                If (rwMode = 0) Then
                    If m_i = IMPORT_OPTION_MASTER_PATU_KIGEN Then
                        ' Mode 0 sizes this option's flag array to match sh and clears entries
                        ' from 1 onward, since sh is read from index 1.
                        ReDim sh_hit_in_db(UBound(sh))
                    ElseIf m_i = IMPORT_OPTION_MASTER_PATU_SEARCH Then
                        ReDim sh_hit_in_db_bymas(UBound(sh))
                    End If

                    For ii = 1 To UBound(sh)
                        If m_i = IMPORT_OPTION_MASTER_PATU_KIGEN Then
                            sh_hit_in_db(ii) = 0
                        ElseIf m_i = IMPORT_OPTION_MASTER_PATU_SEARCH Then
                            sh_hit_in_db_bymas(ii) = 0
                        End If
                    Next

                    ' Scans every record under key 0x00 page by page; Select(1) loads the first
                    ' page and Select(2) the next one for as long as the buffer comes back full.
                    If pantbObj.SetKeyValueAndKeyLength("0x00", 1) = MODULE_ERROR Then
                        GoTo L_ERROR
                    End If

                    lmRecNo = 1
                    ii = 0
                    Do
                        lmSelRtn = pantbObj.Select(lmRecNo)
                        If lmSelRtn = MODULE_ERROR Then
                            GoTo L_ERROR
                        End If
                        lmRtn2 = pantbObj.MoveTop
                        If lmRtn2 = MODULE_ERROR Then
                            GoTo L_ERROR
                        End If

                        If lmSelRtn = 0 Then
                            Exit Do
                        End If

                        For jj = 1 To pantbObj.getrecordnuminbuf
                            sFields = pantbObj.getFields()
                            sFncode = Trim(GetMasterTagData("getstr", sFields, "BY_NCODE", 0))
                            sFi = Trim(GetMasterTagData("getstr", sFields, "BY_CODE", 0))

                            ' Records with BY_NCODE above 1 whose BY_CODE equals the 14-digit zero
                            ' code get a code built from the hex of BY_NCODE, plus the flag;
                            ' BY_NCODE 10 gives 0x0A00000000.
                            If CLng(sFncode) > 1& And sFi = "0x00000000000000" Then
                                iFsize = 0
                                iFsize = Len(Hex(sFncode))
                                sFi = "0x" & Hex(sFncode).PadLeft(2, "0").PadRight(10, "0")
                                sSetFields = "BY_CODE " & sFi & ",BY_FLAG 0x000001"
                                lmRtn2 = pantbObj.SetFields(sSetFields)
                                If lmRtn2 = MODULE_ERROR Then
                                    GoTo L_ERROR
                                End If
                                ' Only a SetFields result of 0 is stored; other nonzero results
                                ' skip the store.
                                If lmRtn2 = 0 Then
                                    lmRtn2 = pantbObj.StoreToDB(Pro_ADD_and_UPD)
                                    If lmRtn2 = MODULE_ERROR Then
                                        GoTo L_ERROR
                                    End If
                                End If

                            End If
                            lmRtn2 = pantbObj.MoveNext

                            If lmRtn2 = MODULE_ERROR Then
                                GoTo L_ERROR
                            End If
                        Next jj
                        ' A full buffer means more records may follow, so the next pass asks for
                        ' the continuation page.
                        If pantbObj.isbufferfull = True Then
                            lmRecNo = 2
                        End If
                    Loop Until (pantbObj.isbufferfull = False)
                End If

                'キーでセット
                ReDim sODataArea(0)
                ' Searches the log for sh(s_no) with number 2 and the name limit; a nonzero result
                ' flags this entry as found.
                lmRtn = BSearchUDLogInDB(pantbObj, sODataArea, sh(s_no), ncode, lmKeyLen)
                If lmRtn = MODULE_SYSTEM_ERROR Then
                    GoTo L_ERROR
                ElseIf lmRtn <> 0 Then
                    If m_i = IMPORT_OPTION_MASTER_PATU_KIGEN Then
                        sh_hit_in_db(s_no) = 1
                    ElseIf m_i = IMPORT_OPTION_MASTER_PATU_SEARCH Then
                        sh_hit_in_db_bymas(s_no) = 1
                    End If
                End If
                If rwMode = 0 Then
                    ' In mode 0, each name left in sODataArea that equals an entry of sh flags
                    ' that entry too, so later mode 2 calls answer without a table search.
                    For ii = 0 To UBound(sODataArea)
                        For jj = 1 To UBound(sh)
                            If sODataArea(ii) = sh(jj) Then
                                If m_i = IMPORT_OPTION_MASTER_PATU_KIGEN Then
                                    sh_hit_in_db(jj) = 1
                                ElseIf m_i = IMPORT_OPTION_MASTER_PATU_SEARCH Then
                                    sh_hit_in_db_bymas(jj) = 1
                                End If
                            End If
                        Next jj
                    Next ii
                End If

                ' In mode 1 with no hit, a new log record for number 2 is added if none exists;
                ' otherwise the name is appended to an existing record's BY_NAME.
                If (lmRtn = 0 And rwMode = 1) Then
                    iFsize = 0
                    iFsize = Len(Hex(ncode))
                    sKeyArea = "0x00" & Hex(ncode).PadLeft(4, "0")
                    sFi = "0x" & Hex(ncode).PadLeft(4, "0").PadRight(14, "0")
                    If pantbObj.SetKeyValueAndKeyLength(sKeyArea, 3) = MODULE_ERROR Then
                        GoTo L_ERROR
                    End If

                    lmRecNo = 1
                    ii = 0
                    Do
                        lmSelRtn = pantbObj.Select(lmRecNo)
                        If lmSelRtn = MODULE_ERROR Then
                            GoTo L_ERROR
                        End If
                        lmRtn2 = pantbObj.MoveTop
                        If lmRtn2 = MODULE_ERROR Then
                            GoTo L_ERROR
                        End If

                        If lmSelRtn = 0 Then
                            ' The new record gets the placeholder reading んんん, which Write_Record
                            ' treats as overwritable.
                            sSetFields = "BY_ID 0x00,BY_NCODE " & ncode & ",BY_NAME " & ChrW(34) & sh(s_no) & ChrW(34) & ",BY_YOMI " & ChrW(34) & "んんん" & ChrW(34) & ",BY_CODE " & sFi & ",BY_FLAG 0x000001"
                            lmRtn3 = pantbObj.Add
                            If lmRtn3 = MODULE_ERROR Then
                                GoTo L_ERROR
                            End If
                            lmRtn2 = pantbObj.SetFields(sSetFields)
                            If lmRtn2 = MODULE_ERROR Then
                                GoTo L_ERROR
                            End If
                            ival = pantbObj.StoreToDB(0)
                            If ival = MODULE_ERROR Then
                                GoTo L_ERROR
                            End If
                            ' The result becomes True only when add, set and store all return 0.
                            If lmRtn3 = 0 And lmRtn2 = 0 And ival = 0 Then
                                lmRtn = -1
                            End If
                            Exit Do
                        End If
                        sFields = ""
                        For jj = 1 To pantbObj.getrecordnuminbuf
                            sFields = pantbObj.getFields()
                            sFncode = Trim(GetMasterTagData("getstr", sFields, "BY_NAME", 0))
                            ' Since ncode is 2, only the length decides: the name is appended
                            ' after a backslash only if the result fits lmKeyLen; with lmKeyLen
                            ' 10, "abc" plus "de" gives "abc\de" (6 characters) and is stored.
                            If ncode > 1& And Len(sFncode & "\" & sh(s_no)) <= lmKeyLen Then
                                sSetFields = "BY_NAME " & ChrW(34) & sFncode & "\" & sh(s_no) & ChrW(34)
                                lmRtn2 = pantbObj.SetFields(sSetFields)
                                If lmRtn2 = MODULE_ERROR Then
                                    GoTo L_ERROR
                                End If
                                If lmRtn2 = 0 Then
                                    ival = pantbObj.StoreToDB(Pro_ADD_and_UPD)
                                    If ival = MODULE_ERROR Then
                                        GoTo L_ERROR
                                    End If
                                End If
                                If lmRtn2 = 0 And ival = 0 Then
                                    lmRtn = -1
                                End If
                                ' The first record with room takes the name and the scan ends; if
                                ' no record has room, the result stays False.
                                GoTo Continue_
                            End If

                            lmRtn2 = pantbObj.MoveNext
                            If lmRtn2 = MODULE_ERROR Then
                                GoTo L_ERROR
                            End If
                        Next jj
                        If pantbObj.isbufferfull = True Then
                            lmRecNo = 2
                        End If
                    Loop Until (pantbObj.isbufferfull = False)
                End If
            End If
Continue_:
        End If


        ' A nonzero lmRtn, whether from the search or from a successful write, becomes True.
        bReadWrite_NewUDLog = lmRtn <> 0
        Exit Function
L_ERROR:
        ' Failures also return True, the same value as a hit.
        bReadWrite_NewUDLog = True
        Exit Function
    End Function
End Class
