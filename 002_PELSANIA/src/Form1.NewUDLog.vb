' Keeps customer records in a database table, reached through the late-bound object passed in as
' pantbObj, in step with the customer names in the form's sh array. Per sheet row, it tracks
' whether a name already has a record, using sh_hit_in_db when M_I is 2 and sh_hit_in_db_kumas
' when M_I is 1. ReadWrite_NewUDLog either answers from those flags or writes; for writing,
' IsOldUDLogExist decides between repacking every found name into new records and adding one name
' to an existing or new record. The table object is driven in a fixed order: set a key, Select,
' MoveTop, read or change buffered records with MoveNext, and call Select(2) again while
' isBufferFull is True. A -2 from the table object and a -5 from the helper routines both lead to
' the error exit.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class Form1
	Inherits System.Windows.Forms.Form

#Region "ReadWriteNewUDLog（顧客）"

    '***********************************************************************************************
    '*  Module Name         : ReadWrite_NewUDLog                                                   *
    '*                                                                                             *
    '*  Creation Date       : 2007/12/12                                                            *
    '*                                                                                             *
    '*  Comment             : Excelシートの内容から顧客クエリを作成しレプラへ書き込む              *
    '*                        rwMode = 0 書き込み（シートに該当する顧客が存在しない場合）          *
    '*                        rwMode = 1 書き込み                                                  *
    '*                        rwMode = 2 Read                                                      *
    '*                                 該当クエリが1件でもHITすればTrue                            *
    '*                                 該当するクエリがレプラに1件も存在しない場合にFalse          *
    '*                                                                                             *
    '***********************************************************************************************
    Private Function ReadWrite_NewUDLog(ByVal s_no As Integer, ByVal M_I As Integer, _
        ByVal pantbObj As Object, ByVal rwMode As Integer) As Boolean

        ' Puts this routine's name in the shared ErrStr field before any table access.
        ErrStr = "ReadWrite_NewUDLog"

        Dim i As Long
        Dim row As Integer
        Dim su_ct As Integer
        Dim uncod As String
        Dim ret_GetUnCode As Integer = 0
        Dim ret_IsOld As Integer
        Dim ret_SetKey As Integer
        Dim ret_MoveTop As Integer
        Dim ret_Add As Integer
        Dim retSetFields As Integer
        Dim ret_StoreToDB As Integer
        Dim udno() As String
        Dim unm As String
        ' Holds the KU_NCODE number: it starts at 1 and rises per packed record on the repack
        ' path, is set to 2 before the search on the single-name path, and is passed to
        ' SearchUDLogInDB.
        Dim unym_hit As Long
        Dim unm_all As Long
        Dim isLastrec As Boolean
        Dim hit_ctr_unm As Long
        Dim su_wk As Integer
        Dim scancnt As Long
        Dim retNumMax As Long = 2
        Dim recName As String
        Dim kekka As String
        Dim PanField As String
        Dim DashPoint As Integer
        Dim SearchPoint As Integer
        ' Maximum KU_NAME length, compared with LenMbcs results whenever names are joined with a
        ' backslash.
        Dim KU_NAME_Col As Integer
        Dim sTableName As String

        '■phase②対応■
        PanField = pantbObj.getFieldInfo
        ' If "KU_NAME" is absent, InStr returns 0 and the slice below starts at position 10 of the
        ' field description.
        SearchPoint = VB.InStr(1, PanField, "KU_NAME")

        DashPoint = VB.InStr((SearchPoint + 10), PanField, ",")
        ' The width is the text from ten characters after the start of "KU_NAME" up to the next
        ' comma; with Option Strict Off, the Mid result is converted to Integer implicitly, so a
        ' non-numeric slice raises a conversion error.
        KU_NAME_Col = Mid(PanField, SearchPoint + 10, DashPoint - (SearchPoint + 10))
        '■phase②対応■

        If rwMode = 2 Then
            '********************************************
            '*   Read
            '********************************************
            If M_I = 2 Then
                ' Read mode touches no table and only reports the flag left for row s_no by an
                ' earlier write call with the same M_I.
                If sh_hit_in_db(s_no) = 1 Then
                    ret_GetUnCode = -1
                End If
            ElseIf M_I = 1 Then
                If sh_hit_in_db_kumas(s_no) = 1 Then
                    ret_GetUnCode = -1
                End If
            End If

        ElseIf rwMode = 1 Or rwMode = 0 Then
            '********************************************
            '*   書き込み
            '********************************************
            If rwMode = 0 Then
                '*******************************************
                '*   書き込み（シートに該当する顧客が存在しない場合）
                '*******************************************
                If M_I = 2 Then
                    ' Mode 0 starts from cleared flags sized to sh; the loop clears indexes 1
                    ' through the upper bound, which are the indexes the sh loops below use.
                    ReDim sh_hit_in_db(UBound(sh))
                    For i = 1 To UBound(sh)
                        sh_hit_in_db(i) = 0
                    Next i
                ElseIf M_I = 1 Then
                    ReDim sh_hit_in_db_kumas(UBound(sh))
                    For i = 1 To UBound(sh)
                        sh_hit_in_db_kumas(i) = 0
                    Next i
                End If
            End If

            ' The old-log check runs only while the flag is still True, so once IsOldUDLogExist
            ' returns -1 the flag stays False and later calls skip the check; any other result,
            ' such as -5, goes to ErrHandler.
            If M_I = 2 And fOldUDLogExistSYOU Then
                ret_IsOld = IsOldUDLogExist(pantbObj)
                If ret_IsOld = 0 Then
                    fOldUDLogExistSYOU = True
                ElseIf ret_IsOld = -1 Then
                    fOldUDLogExistSYOU = False
                Else
                    GoTo ErrHandler
                End If
            End If

            If M_I = 1 And fOldUDLogExistZEN Then
                ret_IsOld = IsOldUDLogExist(pantbObj)
                If ret_IsOld = 0 Then
                    fOldUDLogExistZEN = True
                ElseIf ret_IsOld = -1 Then
                    fOldUDLogExistZEN = False
                Else
                    GoTo ErrHandler
                End If
            End If

            ' Repack path: every name the search returns is written into fresh records, numbered
            ' from KU_NCODE 1.
            If (M_I = 2 And fOldUDLogExistSYOU) Or (M_I = 1 And fOldUDLogExistZEN) Then
                '■2011/08/31 ここから
                ReDim udno(0)
                unym_hit = 1

                ' Fills udno with the names found for sh(s_no); -5 means the search failed.
                ret_GetUnCode = SearchUDLogInDB(pantbObj, udno, sh(s_no), unym_hit, KU_NAME_Col)

                If ret_GetUnCode = -5 Then
                    GoTo ErrHandler
                End If

                ' Each name first marks every sheet row holding the same text, then joins the
                ' running backslash-separated list.
                For i = 0 To UBound(udno)
                    For row = 1 To UBound(sh)
                        If udno(i) = sh(row) Then
                            If M_I = 2 Then
                                sh_hit_in_db(row) = 1
                            ElseIf M_I = 1 Then
                                sh_hit_in_db_kumas(row) = 1
                            End If
                        End If
                    Next row

                    If LenMbcs(unm) = 0 Then
                        unm = udno(i)
                    Else
                        If LenMbcs(unm & "\" & udno(i)) <= KU_NAME_Col Then
                            unm = unm & "\" & udno(i)
                        End If
                    End If

                    ' The record text is rebuilt for each name but stored only when the record is
                    ' closed; KU_ID, KU_SEQ and KU_YOMI always get the same fixed values.
                    uncod = "KU_ID 0x00,KU_NCODE " & unym_hit & ",KU_NAME " & Chr(34) & unm & Chr(34) & ",KU_YOMI " & Chr(34) & "んんん" & Chr(34) & ",KU_SEQ 0x00"
                    unm_all = unm_all + 1

                    ' A record is closed on the last name, or when adding the next name plus its
                    ' separator would exceed KU_NAME_Col. With KU_NAME_Col 10 and names AAAA,
                    ' BBBB, CCC: AAAA\BBBB (9) stays open, AAAA\BBBB\CCC (13) is too long, so
                    ' record 1 holds AAAA\BBBB and record 2 holds CCC. A single name longer than
                    ' the width is still written alone, because an empty list takes it whole.
                    If i = UBound(udno) Then
                        isLastrec = True
                    Else
                        If LenMbcs(unm & "\" & udno(i + 1)) > KU_NAME_Col Then
                            isLastrec = True
                        End If
                    End If

                    If isLastrec = True Then

                        ' Add, SetFields and StoreToDB(0) run in this order to create one record,
                        ' and -2 from any of them aborts. The record's names are counted, and the
                        ' result marked as a hit, only when all three return 0.
                        ret_Add = pantbObj.Add
                        If ret_Add = -2 Then
                            GoTo ErrHandler
                        End If

                        retSetFields = pantbObj.SetFields(uncod)
                        If retSetFields = -2 Then
                            GoTo ErrHandler
                        End If

                        ret_StoreToDB = pantbObj.StoreToDB(0)

                        If ret_StoreToDB = -2 Then
                            GoTo ErrHandler
                        End If

                        If ret_Add = 0 And retSetFields = 0 And ret_StoreToDB = 0 Then
                            hit_ctr_unm = hit_ctr_unm + unm_all
                            ret_GetUnCode = -1
                        End If

                        ' Resets for the next record: the next KU_NCODE, an empty name list and a
                        ' zero name count.
                        unym_hit = unym_hit + 1
                        unm = ""
                        isLastrec = False
                        unm_all = 0


                    End If

                Next i


                ' Removal runs only if every found name went into a successfully stored record;
                ' one unsuccessful store leaves the selected records in place.
                If hit_ctr_unm = UBound(udno) + 1 Then
                    '********************************************
                    '* I 顧客 全件該当ログ有りの場合の処理
                    '********************************************
                    kekka = "0x000001"
                    ' Records matching key "0x000001" are fetched a buffer at a time: the first
                    ' pass calls Select(1), later passes call Select(2) while isBufferFull is
                    ' True, and each buffered record is removed before the cursor moves on.
                    ret_SetKey = pantbObj.SetKeyValueAndKeyLength(kekka, 3)
                    If ret_SetKey = -2 Then
                        GoTo ErrHandler
                    End If

                    su_wk = 1
                    i = 0
                    Do
                        i = pantbObj.Select(su_wk)

                        If i = -2 Then
                            GoTo ErrHandler
                        End If

                        ret_MoveTop = pantbObj.MoveTop
                        If ret_MoveTop = -2 Then
                            GoTo ErrHandler
                        End If

                        For scancnt = 1 To pantbObj.getrecordnuminbuf
                            ret_Add = pantbObj.RemoveFromDB

                            If ret_Add = -2 Then
                                GoTo ErrHandler
                            End If

                            pantbObj.MoveNext

                        Next scancnt
                        If pantbObj.isBufferFull = True Then
                            su_wk = 2
                        End If

                    Loop Until pantbObj.isBufferFull = False


                End If

                If ret_GetUnCode <> 0 Then
                    ReadWrite_NewUDLog = True
                Else
                    ReadWrite_NewUDLog = False
                End If
                ' Exits here, so the sheet update near the end of the routine does not run on this
                ' path.
                Exit Function
            Else

                '********************************************
                '*  I 件数指定なし（slimit<>1件）
                '********************************************

                '***************************************************************
                '*  レプラに対象顧客名が存在するか？存在した場合は全ての顧客名称を取得
                '***************************************************************
                unym_hit = 2
                ReDim udno(0)
                ' Single-name path: the search runs with unym_hit 2, and a nonzero result marks
                ' row s_no as already present.
                ret_GetUnCode = SearchUDLogInDB(pantbObj, udno, sh(s_no), unym_hit, KU_NAME_Col)

                If ret_GetUnCode = -5 Then
                    GoTo ErrHandler
                End If

                If ret_GetUnCode <> 0 Then
                    If M_I = 2 Then
                        sh_hit_in_db(s_no) = 1
                    ElseIf M_I = 1 Then
                        sh_hit_in_db_kumas(s_no) = 1
                    End If
                End If


                ' In mode 0, every sheet row whose text equals a found name is marked, not only
                ' row s_no.
                If rwMode = 0 Then
                    For i = 0 To UBound(udno)
                        For row = 1 To UBound(sh)
                            If M_I = 2 Then
                                If udno(i) = sh(row) Then
                                    sh_hit_in_db(row) = 1
                                End If
                            ElseIf M_I = 1 Then
                                If udno(i) = sh(row) Then
                                    sh_hit_in_db_kumas(row) = 1
                                End If
                            End If
                        Next row
                    Next i

                End If

                ' Writing happens only in mode 1, and only when the search found nothing.
                If ret_GetUnCode = 0 And rwMode = 1 Then
                    su_ct = 0
                    su_ct = Len(Hex(unym_hit))
                    ' The key is 0x00 followed by unym_hit in hexadecimal, padded to four digits:
                    ' 2 gives 0x000002 and 26 gives 0x00001A.
                    uncod = "0x00" & Hex(unym_hit).PadLeft(4, "0")

                    ret_SetKey = pantbObj.SetKeyValueAndKeyLength(uncod, 3)
                    If ret_SetKey = -2 Then
                        GoTo ErrHandler
                    End If


                    '************************************************
                    '* レプラから顧客が無事取得（update）の場合
                    '************************************************
                    su_wk = 1
                    i = 0

                    Do
                        i = pantbObj.Select(su_wk)

                        If i = -2 Then
                            GoTo ErrHandler
                        End If

                        ret_MoveTop = pantbObj.MoveTop
                        If ret_MoveTop = -2 Then
                            GoTo ErrHandler
                        End If

                        '.....................................
                        '　データベース内に顧客が無かった
                        '.....................................
                        If i = 0 Then
                            ' Select found no records, so a new record is created holding only
                            ' sh(s_no) under KU_NCODE unym_hit, and the loop ends.
                            uncod = "KU_ID 0x00,KU_NCODE " & unym_hit & ",KU_NAME " & Chr(34) _
                            & sh(s_no) & Chr(34) & ",KU_YOMI " & Chr(34) & "んんん" _
                            & Chr(34) & ",KU_SEQ 0x00"

                            ret_Add = pantbObj.Add
                            If ret_Add = -2 Then
                                GoTo ErrHandler
                            End If

                            retSetFields = pantbObj.SetFields(uncod)
                            If retSetFields = -2 Then
                                GoTo ErrHandler
                            End If

                            ret_StoreToDB = pantbObj.StoreToDB(0)

                            If ret_StoreToDB = -2 Then
                                GoTo ErrHandler
                            End If

                            If ret_Add = 0 And retSetFields = 0 And ret_StoreToDB = 0 Then
                                ret_GetUnCode = -1
                            End If
                            Exit Do
                        Else

                            '.....................................
                            '　データベース内に顧客有り→修正
                            '.....................................
                            unm = ""


                            For scancnt = 1 To pantbObj.getrecordnuminbuf
                                recName = pantbObj.getFields
                                unm = Trim(GetMasterTagData("getstr", recName, "KU_NAME", 0))

                                ' Buffered records are scanned for the first one whose KU_NAME
                                ' still has room for a backslash plus sh(s_no); that record is
                                ' updated through StoreToDB(1) and the loop ends. Records without
                                ' room are skipped with MoveNext, and if no record in any batch
                                ' has room, nothing is written and the result stays False.
                                If unym_hit > 1 And (LenMbcs(unm & "\" & sh(s_no))) <= KU_NAME_Col Then
                                    uncod = "KU_NAME " & Chr(34) & unm & "\" & sh(s_no) & Chr(34)
                                    ret_Add = pantbObj.SetFields(uncod)
                                    If ret_Add = -2 Then
                                        GoTo ErrHandler
                                    End If

                                    If ret_Add = 0 Then
                                        retSetFields = pantbObj.StoreToDB(1)
                                        If retSetFields = -2 Then
                                            GoTo ErrHandler
                                        End If
                                    End If

                                    If ret_Add = 0 And retSetFields = 0 Then
                                        ret_GetUnCode = -1
                                    End If
                                    Exit Do
                                Else
                                    pantbObj.MoveNext
                                End If

                            Next scancnt

                            ' A full buffer means more matching records may remain, so the next
                            ' pass calls Select(2).
                            If pantbObj.isBufferFull = True Then
                                su_wk = 2
                            End If
                        End If

                    Loop Until pantbObj.isBufferFull = False

                End If
            End If

        End If

        '***************************************
        '   Excelシートへ追記して 後 DBを書き直す
        '***************************************
        If rwMode = 0 And M_I = 1 Then

            ' For M_I 1 in mode 0, each found name is passed to SETSHEETINFO together with the
            ' table's name; udno here comes only from the single-name search, because the repack
            ' path exits earlier.
            sTableName = pantbObj.gettablename

            For i = 0 To UBound(udno)
                SETSHEETINFO(udno(i), sTableName, 1, 0)
            Next i

        End If

        ' True means a hit was recorded or a write succeeded.
        If ret_GetUnCode <> 0 Then
            ReadWrite_NewUDLog = True
        Else
            ReadWrite_NewUDLog = False
        End If
        Exit Function

ErrHandler:
        ' Every failure also returns True, so the Boolean alone does not separate a failure from a
        ' hit.
        ReadWrite_NewUDLog = True
        Exit Function

    End Function

    ''' <summary>
    ''' Returns 0 when a record selected by key "0x000001" is not marked with a leading "*" and has
    ''' KU_NCODE 1, -1 when no such record exists in any buffer batch, and -5 when the table object
    ''' returns -2.
    ''' </summary>
    Private Function IsOldUDLogExist(ByVal pantbObj As Object) As Integer
        Dim uncod As String
        Dim ret_GetUnCode, su_wk As Integer
        Dim unym_hit As Long
        Dim recName As String
        Dim kokyaku_no As String
        Dim ret_MoveNext As Integer
        Dim ret_MoveTop As Integer
        Dim is_exist As Boolean

        is_exist = False
        '********************************************
        '*   ログインデータ検索開始
        '********************************************
        uncod = "0x000001"
        ' Same key and key-length pair as the removal step in ReadWrite_NewUDLog, so both work on
        ' the same selection.
        ret_GetUnCode = pantbObj.setkeyvalueandkeylength(uncod, 3)
        '第2引数を3にすると、書式指定に等しい
        If ret_GetUnCode = -2 Then
            GoTo IsOldUDLogExistEnd
        End If

        su_wk = 1

        Do
            ' unym_hit holds the Select result here and is then reused as the counter over the
            ' buffered records.
            unym_hit = pantbObj.Select(su_wk)

            If unym_hit = -2 Then
                GoTo IsOldUDLogExistEnd
            End If

            ret_MoveTop = pantbObj.MoveTop
            If ret_MoveTop = -2 Then
                GoTo IsOldUDLogExistEnd
            End If
            ' Zero selected records means no old log, and the result falls through to -1.
            If unym_hit = 0 Then
                Exit Do
            Else
                For unym_hit = 1 To pantbObj.getrecordnuminbuf
                    recName = pantbObj.GetFields
                    kokyaku_no = Trim(GetMasterTagData("getstr", recName, "KU_NCODE", 0))
                    ' Not applies to the whole comparison, so records whose text starts with "*"
                    ' are skipped; And does not short-circuit, so CLng still runs on their
                    ' KU_NCODE.
                    If Not Mid(recName, 1, 1) = "*" And CLng(kokyaku_no) = 1 Then
                        is_exist = True
                        ' The first match jumps straight to the result and leaves the cursor on
                        ' that record.
                        GoTo IsOldUDLogExistExit
                    End If
                    ret_MoveNext = pantbObj.MoveNext
                    If ret_MoveNext = -2 Then
                        GoTo IsOldUDLogExistEnd
                    End If
                Next unym_hit
            End If

            ' A full buffer triggers another pass with Select(2); otherwise the loop ends and the
            ' result is -1.
            If pantbObj.isBufferFull = True Then
                su_wk = 2
            End If
        Loop Until pantbObj.isBufferFull = False

IsOldUDLogExistExit:
        If is_exist = True Then
            IsOldUDLogExist = 0
        Else
            IsOldUDLogExist = -1
        End If
        Exit Function
IsOldUDLogExistEnd:
        IsOldUDLogExist = -5
        Exit Function
    End Function

    Private Function CountCell(ByVal Name_Col As Integer) As Integer

    End Function
#End Region
End Class
