' Writes one record into the EXYA file through a record object `obj` and converts strings to
' hexadecimal text. `obj` exposes key setting, Select, MoveTop/MoveNext, getFields/SetFields, Add
' and StoreToDB. Write_Record_Exya first sets the key on `obj` and selects the matching rows. It
' may then rewrite the KU_KIGEN value inside a copy of the field string, and branches on
' APP_or_UPD: 1 appends or overwrites, 2 overwrites existing rows, 3 writes "*" into matched rows,
' and 4 does nothing. Successful writes are followed by Write_Record_KULFLAGYA using ObjZEN and
' objSYOU. Any -2 status from a record object is treated as a time-out.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Converts each character's Asc code to hexadecimal and pads single digits with a leading
    ''' zero, so "A" (65) becomes "41" and "AB" becomes "4142". Codes above 255 produce more than
    ''' two digits, so the output is not a fixed width per character.
    ''' </summary>
    Public Function StrToHex(ByRef in_Str As String) As String
        Dim i As Integer
        Dim out_str As String
        Dim work As String

        out_str = ""
        ' Mid is 1-based; an empty input skips the loop and returns "".
        For i = 1 To Len(in_Str)
            work = Mid(in_Str, i, 1)
            work = Hex(Asc(Mid(in_Str, i, 1)))
            If Len(work) = 1 Then
                work = "0" & work
            End If
            out_str = out_str & work
        Next

        StrToHex = out_str
    End Function

    ''' <summary>
    ''' Returns -5 on any time-out status and -1 on a runtime error; -1 also comes from a failed
    ''' new-record write for M_I 4. Otherwise it returns 0, 2, 3 or -2/-3, or the value of
    ''' Write_Record_KULFLAGYA where that call replaces the result.
    ''' </summary>
    Private Function Write_Record_Exya(ByVal APP_or_UPD As Integer, ByVal obj As Object, ByVal ID3_NCODE As String, ByVal set_str As String, ByVal Row_num As Integer, ByVal FieldFlag() As Boolean, _
                ByVal ID3_NCODE_SEQ As String, ByVal M_I As Integer, ByVal ObjZEN As Object, ByVal objSYOU As Object, ByVal KigenFromToStr() As String)
        ' ***********************************************
        '       関数      :Write_Record_Exya
        '       機能      :EXYAファイルの書込み関数
        ' ***********************************************
        On Error GoTo RunTimeError

        ' Starting at 0 means APP_or_UPD values and M_I values not handled below return 0.
        Dim result As Integer = 0
        Dim Master_Count As Integer = 0
        Dim Append_status As Integer
        Dim Update_status As Integer
        Dim Store_status As Integer
        Dim Set_status As Integer

        Dim Logic_status As Integer
        Dim Add_status As Integer
        Dim Field_Count As Integer
        Dim Move_Top_Record As Integer
        Dim Move_Next_Record As Integer
        Dim Tra_find As String

        Dim cnt As Integer
        Dim Exya_cnt As Integer = 0
        Dim Total_String As String = ""

        Dim K_String As String
        Dim num2 As Long, num3 As Long, date2 As String
        Dim set_str_temp As String
        Dim Key_param As String
        Dim KIGEN_start As Integer, KIGEN_end As Integer
        Dim WRITEFLG As Boolean

        ' FieldFlag(3) chooses the lookup: ID3_NCODE with 3 when false, ID3_NCODE_SEQ with 4 when
        ' true. Append_status is later part of the success tests in modes 1 and 2.
        If FieldFlag(3) = False Then
            Append_status = obj.setkeyvalueandkeylength(ID3_NCODE, 3)
            If Append_status = -2 Then
                GoTo TimedOut
            End If
        Else
            Append_status = obj.setkeyvalueandkeylength(ID3_NCODE_SEQ, 4)
            If Append_status = -2 Then
                GoTo TimedOut
            End If
        End If

        ' Master_Count is the number of rows matching the key and drives every loop below.
        Master_Count = obj.Select(1)
        If Master_Count = -2 Then
            GoTo TimedOut
        End If

        ' K_String is a copy that may receive a new KU_KIGEN value; set_str itself is never
        ' changed and is still used by the branches that do not take K_String.
        K_String = set_str

        '2012/01/26 id3_kuis_key
        If FieldFlag(15) = True And (FieldFlag(30) = True Or FieldFlag(31) = True) Then
            ' Only runs when FieldFlag(15) and at least one of FieldFlag(30)/(31) are set. Each
            ' limit stays 0 when its flag is off or its text is empty or "0".
            num2 = 0 : num3 = 0
            If FieldFlag(30) = True Then
                If KigenFromToStr(0) <> "" And KigenFromToStr(0) <> "0" Then
                    set_str_temp = Trim(KigenFromToStr(0))
                    num2 = CStr(DateToKigen(set_str_temp))
                End If
            End If
            If FieldFlag(31) = True Then
                If KigenFromToStr(1) <> "" And KigenFromToStr(1) <> "0" Then
                    set_str_temp = Trim(KigenFromToStr(1))
                    num3 = CStr(DateToKigen(set_str_temp))
                End If
            End If

            ' Packs start and end into one number, with the start multiplied by 65536: num2 = 3
            ' and num3 = 5 give 3*65536+5 = 196613, which becomes text when concatenated.
            date2 = num2 * 256 * 256 + num3
            If InStr(1, K_String, "KU_KIGEN ") > 0 Then
                ' If "KU_KIGEN " starts at position 5, KIGEN_start is 5+9 = 14. If
                ' GetMasterTagData yields "12345", KIGEN_end is 14+5-1 = 18.
                KIGEN_start = InStr(1, K_String, "KU_KIGEN ") + Len("KU_KIGEN ")
                KIGEN_end = KIGEN_start + Len(Trim(GetMasterTagData("setstr", K_String, "KU_KIGEN", 1))) - 1
            End If
            ' Splices the packed value over the old one: in the example, the first 13 characters,
            ' then date2, then everything from position 19.
            K_String = Mid(K_String, 1, KIGEN_start - 1) & date2 & Mid(K_String, KIGEN_end + 1)
        End If

        If APP_or_UPD = 1 Then

            ' With no existing row, only M_I 4 or 6 adds a record; other M_I values zero the
            ' statuses without writing. StoreToDB gets 0 for newly added records and 1 for
            ' existing rows throughout.
            If Master_Count = 0 Then
                If M_I = 4 Or M_I = 6 Then
                    Add_status = obj.Add
                    If Add_status = -2 Then
                        GoTo TimedOut
                    End If

                    Set_status = obj.SetFields(set_str)
                    If Set_status = -2 Then
                        GoTo TimedOut
                    End If
                    MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:0]" & set_str, 2)

                    Store_status = obj.StoreToDB(0)
                    If Store_status = -2 Then
                        GoTo TimedOut
                    End If
                Else
                    Add_status = 0
                    Set_status = 0
                    Store_status = 0
                End If

                ' For M_I 4 success, result is replaced by Write_Record_KULFLAGYA's return. Then
                ' objSYOU is keyed on the first 8 characters of ID3_NCODE_SEQ plus "33", and "*"
                ' is written into each selected row.
                If M_I = 4 Then
                    If Append_status = 0 And Add_status = 0 And Set_status = 0 And Store_status = 0 Then
                        '商品（相手側が発注EXYA)
                        result = 1

                        result = Write_Record_KULFLAGYA(ID3_NCODE, ObjZEN, objSYOU)
                        '発注Tranデータ
                        Append_status = objSYOU.SetKeyValueAndKeyLength(Mid(ID3_NCODE_SEQ, 1, 8) & "33", 4)

                        ' A zero or negative cnt leaves the loop unentered.
                        cnt = objSYOU.Select(1)
                        Dim T_Count As Integer = 0
                        While T_Count < cnt
                            Tra_find = "*"
                            Set_status = objSYOU.SetFields(Tra_find)
                            If Set_status = -2 Then
                                GoTo TimedOut
                            End If
                            MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:1]" & Tra_find, 2)

                            Store_status = objSYOU.StoreToDB(1)
                            T_Count += 1
                            Move_Next_Record = objSYOU.MoveNext

                            If Move_Next_Record = -2 Then
                                GoTo TimedOut
                            End If
                        End While
                    Else
                        result = -1
                    End If
                ElseIf M_I = 5 Then
                    result = 0
                End If

            Else
                ' Existing rows are walked from MoveTop for exactly Master_Count steps.
                Field_Count = 0
                Move_Top_Record = obj.MoveTop
                If Move_Top_Record = -2 Then
                    GoTo TimedOut
                End If

                '2012/07/03 append mode errorlog fix
                WRITEFLG = False
                ' WRITEFLG records whether any row was overwritten, so a new record can be added
                ' after the loop when none matched.
                Do While Field_Count < Master_Count
                    ' With bNewEXYA set, only rows whose KU_KIGEN matches set_str, or is empty,
                    ' get K_String. Without it, every row is overwritten with set_str.
                    If bNewEXYA = True Then
                        Key_param = obj.getFields
                        If CheckSameValidPeriodOrNot(set_str, Key_param, "KU_KIGEN", FieldFlag(3)) Or Trim(GetMasterTagData("getstr", Key_param, "KU_KIGEN", 1)) = "" Then
                            Set_status = obj.SetFields(K_String)
                            If Set_status = -2 Then
                                GoTo TimedOut
                            End If
                            MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:0]" & set_str, 2)

                            Store_status = obj.StoreToDB(1)
                            If Store_status = -2 Then
                                GoTo TimedOut
                            End If

                            '2012/07/03 append mode errorlog fix
                            WRITEFLG = True

                        End If
                    Else
                        Set_status = obj.SetFields(set_str)
                        If Set_status = -2 Then
                            GoTo TimedOut
                        End If

                        MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:0]" & set_str, 2)

                        Store_status = obj.StoreToDB(1)
                        If Store_status = -2 Then
                            GoTo TimedOut
                        End If
                    End If

                    Field_Count += 1
                    Move_Next_Record = obj.MoveNext
                    If Move_Next_Record = -2 Then
                        GoTo TimedOut
                    End If

                    ' A row skipped by the period test leaves the statuses from the previous row
                    ' (0 before the first write). A skipped row therefore still counts toward
                    ' Exya_cnt when earlier writes succeeded.
                    If Append_status = 0 And Set_status = 0 And Store_status = 0 Then
                        Exya_cnt = Exya_cnt + 1
                    End If
                Loop

                '2012/07/03 append mode errorlog fix
                If bNewEXYA = True And WRITEFLG = False Then
                    ' The added record uses set_str, not K_String, and is stored with 0 as a new
                    ' record.
                    Add_status = obj.Add
                    If Add_status = -2 Then
                        GoTo TimedOut
                    End If

                    Set_status = obj.SetFields(set_str)
                    If Set_status = -2 Then
                        GoTo TimedOut
                    End If
                    MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:0]" & set_str, 2)

                    Store_status = obj.StoreToDB(0)
                    If Store_status = -2 Then
                        GoTo TimedOut
                    End If
                End If

                ' Every walked row must count for success; result 2 is then replaced by
                ' Write_Record_KULFLAGYA's return, and any shortfall gives -2.
                If Exya_cnt = Master_Count Then
                    result = 2

                    result = Write_Record_KULFLAGYA(ID3_NCODE, ObjZEN, objSYOU)

                Else
                    result = -2
                End If

            End If

        End If

        ' Mode 2 only rewrites rows that already exist; with none it returns 0.
        If APP_or_UPD = 2 Then

            WRITEFLG = False

            If Master_Count > 0 Then
                Field_Count = 0

                Move_Top_Record = obj.MoveTop
                If Move_Top_Record = -2 Then
                    GoTo TimedOut
                End If

                While Field_Count < Master_Count
                    If bNewEXYA = True Then
                        Key_param = obj.getFields
                        If CheckSameValidPeriodOrNot(set_str, Key_param, "KU_KIGEN", FieldFlag(3)) Or Trim(GetMasterTagData("getstr", Key_param, "KU_KIGEN", 1)) = "" Then
                            Set_status = obj.SetFields(K_String)
                            If Set_status = -2 Then
                                GoTo TimedOut
                            End If

                            ' Set_status is an Integer compared with "0", so the store runs only
                            ' when SetFields returned 0.
                            If Set_status = "0" Then
                                MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:1]" & set_str, 2)

                                Store_status = obj.StoreToDB(1)
                                If Store_status = -2 Then
                                    GoTo TimedOut
                                End If
                            End If

                            WRITEFLG = True

                        End If
                    Else
                        Set_status = obj.SetFields(set_str)
                        If Set_status = -2 Then
                            GoTo TimedOut
                        End If

                        If Set_status = "0" Then
                            MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:1]" & set_str, 2)

                            Store_status = obj.StoreToDB(1)
                            If Store_status = -2 Then
                                GoTo TimedOut
                            End If
                        End If
                    End If
                    Field_Count += 1
                    Move_Next_Record = obj.MoveNext
                    If Move_Next_Record = -2 Then
                        GoTo TimedOut
                    End If
                    ' Rows count only when MoveTop returned 1, so any other MoveTop value makes
                    ' the result -2.
                    If Append_status = 0 And Move_Top_Record = 1 And Set_status = 0 And Store_status = 0 Then
                        Exya_cnt = Exya_cnt + 1
                    End If
                End While

                If Exya_cnt = Master_Count Then
                    result = 2
                    ' M_I 6 skips the flag update. For other M_I values, that call's return lands
                    ' in Append_status, and result stays 2.
                    If M_I = 6 Then
                    Else
                        Append_status = Write_Record_KULFLAGYA(ID3_NCODE, ObjZEN, objSYOU)
                    End If
                Else
                    result = -2
                End If
            Else
                result = 0
            End If

        End If

        ' Append_status holds the MoveTop status here; each row's success test requires it to be
        ' 1.
        If APP_or_UPD = 3 Then
            Field_Count = 0
            ' 2012/07/03 errorlog ope3
            '---------------
            Append_status = obj.MoveTop
            If Append_status = -2 Then
                GoTo TimedOut
            End If
            ' 2012/07/03 errorlog ope3
            '---------------

            While Field_Count < Master_Count
                If bNewEXYA = True Then
                    Key_param = obj.getFields
                    ' Rows qualify by CheckSameValidPeriodOrNot2, or unconditionally when none of
                    ' the period flags 15, 30 or 31 is set.
                    If CheckSameValidPeriodOrNot2(set_str, Key_param, "KU_KIGEN") Or _
                        (FieldFlag(15) = False And FieldFlag(30) = False And FieldFlag(31) = False) Then
                        Tra_find = "*"
                        Set_status = obj.SetFields(Tra_find)
                        If Set_status = -2 Then
                            GoTo TimedOut
                        End If
                        MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:1]" & Tra_find, 2)

                        Update_status = obj.StoreToDB(1)
                        If Update_status = -2 Then
                            GoTo TimedOut
                        End If
                    End If
                Else
                    Tra_find = "*"
                    Set_status = obj.SetFields(Tra_find)
                    If Set_status = -2 Then
                        GoTo TimedOut
                    End If
                    MakeDebugFile(LOG_FILENAME, "[MAST:" & M_I & "][STRAN:" & APP_or_UPD & "][PTRAN:1]" & Tra_find, 2)

                    Update_status = obj.StoreToDB(1)
                    If Update_status = -2 Then
                        GoTo TimedOut
                    End If
                End If

                ' result is overwritten on each row, so the returned value reflects the last row.
                ' Write_Record_KULFLAGYA runs once per successful row.
                If Append_status = 1 And Set_status = 0 And Update_status = 0 Then
                    result = 3
                    Logic_status = Write_Record_KULFLAGYA(ID3_NCODE, ObjZEN, objSYOU)
                Else
                    result = -3
                End If
                obj.moveNext()
                Field_Count += 1
            End While
            ' With no rows, M_I 4 or 6 reports 3 and M_I 5 reports 0.
            If Master_Count = 0 Then
                If M_I = 4 Or M_I = 6 Then
                    result = 3
                ElseIf M_I = 5 Then
                    result = 0
                End If
            End If

        End If
        ' Mode 4 writes nothing, although the key setting and Select above have already run.
        If APP_or_UPD = 4 Then
            result = 0
        End If
        Write_Record_Exya = result
        Exit Function
' On Error sends any runtime error here, giving -1.
RunTimeError:
        Write_Record_Exya = -1
        Exit Function
' Every -2 status from the record objects jumps here and returns -5.
TimedOut:
        Write_Record_Exya = -5
        Exit Function
    End Function

End Class
