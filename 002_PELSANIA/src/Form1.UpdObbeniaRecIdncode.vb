' Updates general-name (一般名) records in a drug master for ID3/NCODE pairs taken from two
' comma-separated lists of "ID3-NCODE" entries, each paired by position with a conversion value.
' For each pair the master is switched to that conversion value, a hex key is looked up in the
' KU_IDCOD index, and found pairs are written through whichever update method the master object
' supports, falling back when a call raises error 438. The second list registers records only and
' adds a KCODE-based key to YJ9CvtJogaiDict. The master pool, two index handles and the log file
' are shared across both passes, and the COM objects are released on both the normal exit and the
' error handler.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns 0 when it finishes or has nothing to do, and -1 when an error reaches the SQLError
    ''' handler.
    ''' </summary>
    Private Function UPD_OBBENIA_REC_IDNCODE() As Integer
        'ID,NCODEで一般名レコードを更新
        MakeLogFile(LOG_FILENAME, (Now & " ID,NCODEで一般名レコードを更新 開始"))
        ' Stored so the handler's log line can name the routine where the error happened.
        ErrStr = "UPD_OBBENIA_REC_IDNCODE"
        ' Inside the loops this is swapped for On Error Resume Next around risky calls and then
        ' restored, so only errors outside those blocks reach SQLError.
        On Error GoTo SQLError

        Dim KuChk As Boolean, DupIDNCODE As Boolean
        Dim selrc As Integer
        Dim Sqlstr As String
        Dim RecIndex As Integer
        Dim RetCode As Integer, RetKind As Integer, RetStore As Integer
        Dim FldCnt As Integer
        Dim SubIDNCODE As Integer
        Dim TmpPosChar As String

        Dim DrsOleMasterOdbc As Object
        DrsOleMasterOdbc = CreateObject("OLEMAS32.DRSOLEDBMAIN")
        Dim VstMasterVer As Object
        VstMasterVer = DrsOleMasterOdbc.CreateObject("DrsOleMasVerKusuri")
        Dim MASTER As Object
        ' The pool fetched here may later be replaced by a pool for a specific conversion value,
        ' and that replacement stays in MASTER for the pairs that follow.
        MASTER = VstMasterVer.GetPool(LATEST_MASGEN_FROMVST)

        Dim Ret As Integer
        Dim newOBBENIA As Object
        Dim SearchID3 As Object
        Dim SearchKindFile As Object

        ' If no pool is available, the routine returns the Integer default of 0 without touching
        ' any index.
        If MASTER Is Nothing Then
            VstMasterVer = Nothing
            DrsOleMasterOdbc = Nothing
            Exit Function
        End If
        Ret = 0

        If MASTER Is Nothing Then
            VstMasterVer = Nothing
            DrsOleMasterOdbc = Nothing
            UPD_OBBENIA_REC_IDNCODE = -1
            Exit Function
        End If

        ' When both target lists are empty, the routine returns 0 before any index is opened.
        If Len(TARGET_IDNCODE_STRING) = 0 And Len(TARGET_IDNCODE_STRING_YAKKA) = 0 Then
            UPD_OBBENIA_REC_IDNCODE = Ret
            MASTER = Nothing
            VstMasterVer = Nothing
            DrsOleMasterOdbc = Nothing
            Exit Function
        End If

        Dim TmpMasterStartDate As Long
        ' The whole update runs only when this start date is at or above 83720; otherwise the
        ' routine returns 0 with no changes.
        TmpMasterStartDate = CLng(MASTER.startDate)

        Dim MASTER_TABLENAME As String
        MASTER_TABLENAME = MASTER.GetTblName

        Dim TmpOmoteID3NC() As String, TmpOmoteID3NCYakka() As String      '表ID3,NCODE
        ReDim TmpOmoteID3NC(0)
        ReDim TmpOmoteID3NCYakka(0)

        Dim TmpID3NC() As String, TmpID3NCYakka() As String                '変換元ID3,NCODE
        ReDim TmpID3NC(0)
        ReDim TmpID3NCYakka(0)

        If TmpMasterStartDate >= 83720 Then
            ' Two handles are opened on the same table and index so that reading kind records
            ' through SearchKindFile cannot move SearchID3's selection.
            SearchID3 = CreateObject("pantb32.CPantbCtrl")
            SearchKindFile = CreateObject("pantb32.CPantbCtrl")
            RetCode = SearchID3.OpenDB(MASTER_TABLENAME, "KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX,KUTABA.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX")
            RetCode = SearchKindFile.OpenDB(MASTER_TABLENAME, "KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX,KUTABA.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX")
            RetCode = SearchID3.AttachIndex("KU_IDCOD.NDX")       '表検索用
            RetCode = SearchKindFile.AttachIndex("KU_IDCOD.NDX")  '種類検索用

            ' Both flags persist across every pair of the first list, so a fallback chosen for one
            ' pair is reused for all later pairs.
            KuChk = False
            DupIDNCODE = False
            If Len(TARGET_IDNCODE_STRING) <> 0 Then

                Call SplitString(TmpID3NC, TARGET_IDNCODE_STRING, ",")
                Call SplitString(TmpOmoteID3NC, TARGET_IDNCODE_CVISIT, ",")

                ' TmpOmoteID3NC is read with the same RecIndex, so entry i of each list belongs
                ' together, and the conversion list must be at least as long.
                For RecIndex = 0 To UBound(TmpID3NC)
                    Dim TmpID3 As Long, TmpNCD As Long
                    Dim TmpNcdTen As Integer
                    Dim PosChar As String
                    Dim ResKey As String

                    ' The entry is split at its first "-": "10-300" gives TmpNcdTen=3, TmpID3=10
                    ' and TmpNCD=300. An entry without "-" makes the Mid length -1, which raises
                    ' and sends control to SQLError.
                    TmpNcdTen = InStr(1, TmpID3NC(RecIndex), "-")
                    TmpID3 = CLng(Mid(TmpID3NC(RecIndex), 1, TmpNcdTen - 1))
                    TmpNCD = CLng(Mid(TmpID3NC(RecIndex), TmpNcdTen + 1))

                    ' Pairs accepted by isUpdGenNameIdcod are skipped entirely in this pass. The
                    ' second pass uses the same test to send them to the exclusion dictionary
                    ' instead.
                    If isUpdGenNameIdcod(TmpID3, TmpNCD, CLng(TmpOmoteID3NC(RecIndex))) = True Then
                        GoTo CountContinue2
                    End If
                    ' If SetCvisit returns -1, the current pool is dropped and one is fetched for
                    ' this conversion value. The repeated SetCvisit call below has its result
                    ' ignored.
                    RetCode = MASTER.SetCvisit(Val(TmpOmoteID3NC(RecIndex)))
                    If RetCode = -1 Then
                        MASTER = Nothing
                        MASTER = VstMasterVer.GetPool(Val(TmpOmoteID3NC(RecIndex)))
                    End If
                    MASTER.SetCvisit(Val(TmpOmoteID3NC(RecIndex)))    '外来使用変換表
                    'KEYセット用PosChar生成
                    PosChar = Hex(TmpID3)
                    SubIDNCODE = 0
                    SubIDNCODE = Len(PosChar)
                    PosChar = PosChar.PadLeft(2, "0")

                    Dim TmpHexNcd As String
                    TmpHexNcd = Hex(TmpNCD)
                    SubIDNCODE = 0
                    SubIDNCODE = Len(TmpHexNcd)
                    TmpHexNcd = TmpHexNcd.PadLeft(4, "0")
                    ' ID3 is padded to two hex digits and NCODE to four. ID3=10 and NCODE=300 give
                    ' "0x0A012C", which is searched with key length 3.
                    ResKey = "0x" & PosChar & TmpHexNcd

                    RetCode = SearchID3.setkeyvalueandkeylength(ResKey, 3)
                    ' A positive result from Select(1) is taken to mean the pair exists in the
                    ' index. Other pairs are neither updated nor registered.
                    RetCode = SearchID3.Select(1)
                    If RetCode > 0 Then
                        ' UpdateOBBENIARec2 is tried first. Any error 438 (method not supported) in
                        ' this block sets KuChk, and that flag stays set for every later pair. The
                        ' same pair then falls through to UpdateOBBENIARec below.
                        If KuChk = False Then
                            On Error Resume Next
                            RetCode = MASTER.UpdateOBBENIARec2(TmpID3, TmpNCD, "")  'ID3,STARTDATE,ENDDATEで一般名レコードを更新
                            ' Any error other than 438 forces RetCode to -1. The get call and the
                            ' log line that follow still run under Resume Next, so a failure there
                            ' does not abort the loop.
                            If Err.Number <> 0 And Err.Number <> 438 Then RetCode = -1
                            newOBBENIA = MASTER.get(RetCode)
                            MakeLogFile(LOG_FILENAME, (Now & " UPD_OBBENIA_REC_IDNCODE UpdateOBBENIARec2 CurID3=" & TmpID3 & ",CurNC=" & TmpNCD & ",Ret=" & RetCode & ",ID3=" & CStr(newOBBENIA.id3) & ",NC=" & CStr(newOBBENIA.ncode) & ",CVT=" & CStr(MASTER.GetCvisit())))
                            If Err.Number = 438 Then
                                KuChk = True
                            End If
                            ' Any On Error statement clears Err, so no error number from this
                            ' block carries over into the next check.
                            On Error GoTo 0
                            On Error GoTo SQLError
                            If RetCode = -1 Then
                                MakeLogFile(LOG_FILENAME, (Now & " UPD_OBBENIA_REC_IDNCODE UpdateOBBENIARec2 CurID3=" & TmpID3 & ",CurNC=" & TmpNCD & ",Ret=" & RetCode & ",CVT=" & CStr(MASTER.GetCvisit())))
                            End If
                            newOBBENIA = Nothing                      '変数解放
                        End If
                        ' UpdateOBBENIARec is tried only after UpdateOBBENIARec2 proved
                        ' unsupported. If it also raises 438, DupIDNCODE switches every later pair
                        ' to the find-and-register path.
                        If DupIDNCODE = False And KuChk = True Then
                            On Error Resume Next
                            RetCode = MASTER.UpdateOBBENIARec(TmpID3, TmpNCD, "")  'ID3,STARTDATE,ENDDATEで一般名レコードを更新
                            If Err.Number <> 0 And Err.Number <> 438 Then RetCode = -1
                            newOBBENIA = MASTER.get(RetCode)
                            MakeLogFile(LOG_FILENAME, (Now & " UPD_OBBENIA_REC_IDNCODE UpdateOBBENIARec CurID3=" & TmpID3 & ",CurNC=" & TmpNCD & ",Ret=" & RetCode & ",ID3=" & CStr(newOBBENIA.id3) & ",NC=" & CStr(newOBBENIA.ncode) & ",CVT=" & CStr(MASTER.GetCvisit())))
                            If Err.Number = 438 Then
                                DupIDNCODE = True
                            End If
                            On Error GoTo 0
                            On Error GoTo SQLError
                            If RetCode = -1 Then
                                MakeLogFile(LOG_FILENAME, (Now & " UPD_OBBENIA_REC_IDNCODE UpdateOBBENIARec CurID3=" & TmpID3 & ",CurNC=" & TmpNCD & ",Ret=" & RetCode & ",CVT=" & CStr(MASTER.GetCvisit())))
                            End If
                            newOBBENIA = Nothing                  '変数解放
                        End If
                        ' This is the last fallback, used once neither update method is supported
                        ' by the pool object.
                        If KuChk = True And DupIDNCODE = True Then
                            RetCode = MASTER.FindOBBENIARec(TmpID3, TmpNCD, "")   'ID3,STARTDATE,ENDDATEに該当するレコードが既存データにあるか？
                            If RetCode >= 0 Then
                                ' NCODE, ID3 and SEQ for the kind key are read from MASTER's
                                ' current properties after FindOBBENIARec, not from the parsed
                                ' pair.
                                TmpPosChar = Hex(MASTER.ncode)            ': KUTABA

                                SubIDNCODE = 0
                                SubIDNCODE = Len(TmpPosChar)
                                TmpPosChar = TmpPosChar.PadLeft(4, "0")

                                ' The kind key pads ID3 and SEQ to two digits and NCODE to four.
                                ' ID3=10, NCODE=300, SEQ=1 gives "0x0A012C01", which is searched
                                ' with key length 4.
                                Sqlstr = "0x" & Trim(Hex(MASTER.id3)).PadLeft(2, "0") & TmpPosChar & Trim(Hex(MASTER.seq)).PadLeft(2, "0")
                                RetKind = SearchKindFile.setkeyvalueandkeylength(Sqlstr, 4)
                                ' A return of 0 from setkeyvalueandkeylength is treated as success
                                ' here, unlike Select, where a positive count means records were
                                ' found.
                                If RetKind = 0 Then
                                    ' Select(1) starts the search and Select(2) fetches further
                                    ' batches. Within each batch of selrc records, every record is
                                    ' stored with StoreToDB(1) before moving on, and the loop
                                    ' stops when Select returns 0 or less.
                                    selrc = SearchKindFile.Select(1)
                                    RetKind = SearchKindFile.MoveTop()
                                    Do While selrc > 0
                                        FldCnt = 0
                                        Do While FldCnt < selrc
                                            RetStore = SearchKindFile.SetFields("*")
                                            RetStore = SearchKindFile.StoreToDB(1)
                                            RetStore = SearchKindFile.MoveNext()
                                            FldCnt = FldCnt + 1
                                        Loop
                                        selrc = SearchKindFile.Select(2)
                                    Loop
                                End If
                            End If

                            ' Runs even when FindOBBENIARec found nothing, so a missing record is
                            ' registered without any kind records being copied.
                            RetCode = MASTER.FindAndRegOBBENIARec(TmpID3, TmpNCD, "")   'ID3,STARTDATE,ENDDATEに該当するレコードが既存データにあるか？なければ追加
                            ' Resume Next keeps a failed get, for example after RetCode -1, from
                            ' aborting the loop through the log line that reads newOBBENIA's
                            ' fields.
                            On Error Resume Next
                            newOBBENIA = MASTER.get(RetCode)
                            MakeLogFile(LOG_FILENAME, (Now & " UPD_OBBENIA_REC_IDNCODE FindAndRegOBBENIARec(1) CurID3=" & TmpID3 & ",CurNC=" & TmpNCD & ",Ret=" & RetCode & ",ID3=" & CStr(newOBBENIA.id3) & ",NC=" & CStr(newOBBENIA.ncode) & ",CVT=" & CStr(MASTER.GetCvisit())))
                            On Error GoTo 0
                            On Error GoTo SQLError
                            If RetCode = -1 Then
                                MakeLogFile(LOG_FILENAME, (Now & " UPD_OBBENIA_REC_IDNCODE FindAndRegOBBENIARec(1) Err at CurID3=" & TmpID3 & ",CurNC=" & TmpNCD & ",Ret=" & RetCode & ",CVT=" & CStr(MASTER.GetCvisit())))
                            End If
                            newOBBENIA = Nothing                         '変数解放

                        End If
                    End If
' Pairs skipped by isUpdGenNameIdcod jump here to continue with the next entry.
CountContinue2:
                Next

            End If
            ' The second list runs whatever flags the first pass set. It never calls the update
            ' methods, only FindAndRegOBBENIARec.
            If Len(TARGET_IDNCODE_STRING_YAKKA) <> 0 Then

                Call SplitString(TmpID3NCYakka, TARGET_IDNCODE_STRING_YAKKA, ",")
                Call SplitString(TmpOmoteID3NCYakka, TARGET_IDNCODE_CVISIT_YAKKA, ",")

                ' The loop variables are declared again in this loop's own scope, and its
                ' conversion list must be at least as long as TmpID3NCYakka.
                For RecIndex = 0 To UBound(TmpID3NCYakka)
                    Dim TmpID3 As Long, TmpNCD As Long
                    Dim TmpNcdTen As Integer
                    Dim PosChar As String
                    Dim ResKey As String

                    TmpNcdTen = InStr(1, TmpID3NCYakka(RecIndex), "-")
                    TmpID3 = CLng(Mid(TmpID3NCYakka(RecIndex), 1, TmpNcdTen - 1))
                    TmpNCD = CLng(Mid(TmpID3NCYakka(RecIndex), TmpNcdTen + 1))

                    RetCode = MASTER.SetCvisit(Val(TmpOmoteID3NCYakka(RecIndex)))
                    If RetCode = -1 Then
                        MASTER = Nothing
                        MASTER = VstMasterVer.GetPool(Val(TmpOmoteID3NCYakka(RecIndex)))
                    End If
                    MASTER.SetCvisit(Val(TmpOmoteID3NCYakka(RecIndex)))    '外来使用変換表
                    'KEYセット用PosChar生成
                    PosChar = Hex(TmpID3)
                    SubIDNCODE = 0
                    SubIDNCODE = Len(PosChar)
                    PosChar = PosChar.PadLeft(2, "0")

                    Dim TmpHexNcd As String
                    TmpHexNcd = Hex(TmpNCD)
                    SubIDNCODE = 0
                    SubIDNCODE = Len(TmpHexNcd)
                    TmpHexNcd = TmpHexNcd.PadLeft(4, "0")
                    ResKey = "0x" & PosChar & TmpHexNcd

                    RetCode = SearchID3.setkeyvalueandkeylength(ResKey, 3)
                    RetCode = SearchID3.Select(1)
                    ' A found pair that isUpdGenNameIdcod accepts is only recorded in the
                    ' exclusion dictionary and is not registered.
                    If RetCode > 0 And isUpdGenNameIdcod(TmpID3, TmpNCD, CLng(TmpOmoteID3NCYakka(RecIndex))) = True Then

                        Dim strFields As String
                        Dim strKCODE As String
                        Dim strTmp As String
                        strFields = SearchID3.getFields()
                        ' The key uses the first nine characters of KU_KCODE from the record
                        ' SearchID3 selected. A KCODE starting "123456789" with conversion value "
                        ' 7 " gives "123456789-7".
                        strKCODE = Mid(GetMasterTagData("getstr", strFields, "KU_KCODE", 0), 1, 9)
                        strTmp = strKCODE & "-" & Trim(TmpOmoteID3NCYakka(RecIndex))
                        ' The Exists check keeps one entry per KCODE and conversion pair, even
                        ' when several ID3/NCODE entries share them.
                        If YJ9CvtJogaiDict.Exists(strTmp) = False Then
                            YJ9CvtJogaiDict.Item(strTmp) = strTmp
                        End If
                    ElseIf RetCode > 0 Then
                        RetCode = MASTER.FindAndRegOBBENIARec(TmpID3, TmpNCD, "")   'ID3,STARTDATE,ENDDATEに該当するレコードが既存データにあるか？
                        On Error Resume Next
                        newOBBENIA = MASTER.get(RetCode)
                        MakeLogFile(LOG_FILENAME, (Now & " UPD_OBBENIA_REC_IDNCODE FindAndRegOBBENIARec(2) CurID3=" & TmpID3 & ",CurNC=" & TmpNCD & ",Ret=" & RetCode & ",ID3=" & CStr(newOBBENIA.id3) & ",NC=" & CStr(newOBBENIA.ncode) & ",CVT=" & CStr(MASTER.GetCvisit())))
                        On Error GoTo 0
                        On Error GoTo SQLError
                        If RetCode = -1 Then
                            MakeLogFile(LOG_FILENAME, (Now & " UPD_OBBENIA_REC_IDNCODE FindAndRegOBBENIARec(2) Err at CurID3=" & TmpID3 & ",CurNC=" & TmpNCD & ",Ret=" & RetCode & ",CVT=" & CStr(MASTER.GetCvisit())))
                        End If
                        Dim strFields As String
                        Dim strKCODE As String
                        Dim strTmp As String
                        ' SearchID3 still holds the selection from the key search above, because
                        ' registration goes through MASTER, not through this handle.
                        strFields = SearchID3.GetFields()
                        strKCODE = Mid(GetMasterTagData("getstr", strFields, "KU_KCODE", 0), 1, 9)
                        strTmp = strKCODE & "-" & Trim(TmpOmoteID3NCYakka(RecIndex))
                        If YJ9CvtJogaiDict.exists(strTmp) = False Then
                            YJ9CvtJogaiDict.Item(strTmp) = strTmp
                        End If

                        newOBBENIA = Nothing                         '変数解放
                    End If
                Next
            End If
            ' Both handles are closed only after both passes. Below the start-date threshold they
            ' were never opened, so nothing needs closing.
            RetCode = SearchID3.CloseDB()
            RetCode = SearchKindFile.CloseDB()
        End If

        If newOBBENIA Is Nothing = False Then '変数解放
            newOBBENIA = Nothing
        End If

        MASTER = Nothing                 'クラス解放（これでB-Masterが解放される）
        VstMasterVer = Nothing
        DrsOleMasterOdbc = Nothing

        ' Ret is never changed after its initial 0, so a completed run always returns 0.
        UPD_OBBENIA_REC_IDNCODE = Ret

        MakeLogFile(LOG_FILENAME, (Now & " ID,NCODEで一般名レコードを更新 終了"))

        Exit Function
SQLError:
        MakeLogFile(LOG_FILENAME, Now & " " & ErrStr & " " & Err.Description)
        ' The handles may still be Nothing if the error happened before they were created, so each
        ' is checked before CloseDB.
        If SearchID3 Is Nothing = False Then
            RetCode = SearchID3.CloseDB()
        End If
        If SearchKindFile Is Nothing = False Then
            RetCode = SearchKindFile.CloseDB()
        End If
        If newOBBENIA Is Nothing = False Then '変数解放
            newOBBENIA = Nothing
        End If
        MASTER = Nothing                 'クラス解放（これでB-Masterが解放される）
        VstMasterVer = Nothing
        DrsOleMasterOdbc = Nothing
        ' Every error that reaches this handler is reported to the caller as -1, after the same
        ' objects as the normal exit have been released.
        UPD_OBBENIA_REC_IDNCODE = -1
    End Function


End Class
