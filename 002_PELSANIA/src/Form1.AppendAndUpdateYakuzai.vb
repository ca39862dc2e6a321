Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Applies the update workbook to the drug and procedure masters. It validates the pre-shipment
    ''' marker, locks ku_maste.dbf, and walks the sheets in sorted order. For each sheet and each
    ''' listed table name it opens the matching master generation and writes every data row to the
    ''' tables named in row 4. It then rebuilds indexes, reports the counts, runs the repair tool
    ''' and unlocks. Any row validation error ends the whole run.
    ''' </summary>
    Private Sub APPEND_AND_UPDATE_YAKUZAI()
        ' bTanniErr marks a plain-table row whose unit text could not be converted, and
        ' bTanniErrEx does the same for the extension unit columns. Each flag is set just before
        ' the jump to its own write loop and is cleared right after that loop. A conversion
        ' failure therefore affects only the row that raised it, and the row after it starts
        ' clean.
        Dim bTanniErr As Boolean
        Dim bTanniErrEx As Boolean
        ' kumlock_ku records that this run holds the lock on ku_maste.dbf. The unlock steps check
        ' only this flag. A run that never took the lock, for example one stopped because another
        ' PC is updating, therefore never calls hdbfUNlock on a lock held elsewhere.
        Dim kumlock_ku As Boolean
        Dim bIsErr As Boolean
        ' dbowner is True when the owner marker is already in the log file at start. It chooses
        ' the log mode for hit sheets inside the loop. It also decides whether the marker is
        ' written at the end of a completed run.
        Dim dbowner As Boolean
        Dim dataRows As Integer
        Dim curRow As Integer
        Dim ikk As Integer
        Dim ikk1 As Integer
        Dim ikk2 As Integer
        Dim strmasterdir As String
        Dim tyosasuuNch As Integer
        Dim lT1 As Long
        Dim lT As Long
        Dim rowLargestCount As Long
        Dim kakk As Integer
        Dim kakk1 As Integer
        Dim kakk2 As Integer
        Dim kakk3 As Integer
        Dim kakk4 As Integer
        Dim kakk5 As Integer
        Dim k2kk As Integer
        Dim k2kk1 As Integer
        Dim k2kk2 As Integer
        Dim stkk1 As Integer
        Dim stkk2 As Long
        Dim hh As Integer
        Dim i As Integer
        Dim x2 As Integer
        Dim row As Integer
        Dim tbnm As Hashtable
        Dim stadr As Integer
        Dim tmpKusuriDbf_2 As String
        Dim seqHex As String
        Dim kumasNdxName As String
        Dim kumasNdx() As String
        Dim kumasNdxName1 As String
        Dim kumasTblName As String
        Dim kusuriNdxName As String
        Dim kusuriNdx() As String
        Dim kusuriNdxName1 As String
        Dim kusuriTblName As String
        Dim skkk As Integer
        Dim skkk1 As Integer
        Dim LogicIndexName_1 As String
        Dim LogicIndex() As String
        Dim LogicIndexName As String
        Dim LogicName As String
        Dim iTANNI As Integer
        Dim ResultMsg As String
        ' NotFound stays True until at least one table name of one sheet has gone through its full
        ' row loop. While it is True, the general-name updates, the index rebuild after the loop
        ' and the repair tool are all skipped, and MACRORESULT is left empty.
        Dim NotFound As Boolean
        Dim pos As Integer
        Dim LastUPDKumasTbl As String
        Dim LastUPDIdn As String
        Dim LastUPDDrsTableName As String
        Dim res As Integer
        Dim res2 As Integer
        Dim ShowExcelWindows As Integer
        Dim sortRet As Integer
        Dim unlockres As Integer
        Dim shellRet As Object
        Dim LenBase As Integer
        Dim kk_temp2 As String
        Dim QuestionResult As Object
        Dim tmpStr1 As String
        Dim bunruiStr As String
        Dim BIKO As String
        Dim pkkk As Integer
        Dim pkkk1 As Integer
        Dim pkkk2 As Integer
        Dim workStr As String
        Dim genericStr As String
        Dim fromYear As Long
        Dim fromMonth As Long
        Dim fromDay As Long
        Dim convVST As Long
        Dim ll As Integer
        Dim shName As String
        Dim q3 As Integer
        Dim j As Integer
        Dim convVST1_kusu As Long
        Dim strm As String
        Dim tKna2Flag As String
        Dim kumot1() As String
        ' write_error_1 collects row failures for the current table name of the current sheet. It
        ' decides whether the sheet is recorded in the update logs after its rows. It also decides
        ' whether the sheet name is logged plain or with a "_failed" suffix.
        Dim write_error_1 As Boolean
        Dim tKna1Flag As String
        Dim vst1 As Long
        Dim vstYear As Long
        Dim vstMonth As Long
        Dim vstDay As Long
        ' j6 holds the transaction code read from row 3 of the sheet. It is passed unchanged to
        ' every record builder and writer, and the counting steps use it to choose between the
        ' add, update and delete columns.
        Dim j6 As Integer
        Dim result As Boolean
        Dim result2 As Boolean
        Dim rowdate1 As String
        Dim KugunEXFileNameEx As String
        Dim KugunEXIndexNameEx As String
        Dim convVST_logic As Long
        Dim ks As String
        ' tYakkaFlag(k) is 1 when row 4 of the sheet names table k. It is resized without Preserve
        ' for every table name, so a target chosen for the previous sheet never carries over to
        ' the next one.
        Dim tYakkaFlag() As Integer
        Dim KugunFileCurDate_Cvisit As String
        Dim KugunKcodeFieldName As String
        Dim logicTblName As String
        Dim udLogRet As Boolean
        Dim wshShell As Object
        Dim commandlines As String
        Dim ekk As Integer
        Dim ippanmeiStr As String
        Dim noSenpatsuStr As String
        Dim tmpftcode As String
        Dim nameLen As Integer
        Dim tmpKigen1 As Long
        Dim tmpKigen2 As Long
        Dim selCount As Object
        Dim recIdx As Object
        Dim setKeyRet As Object
        Dim moveRet As Object
        Dim moveNextRet As Object
        Dim fieldsStr As String
        Dim chkkigen As Boolean
        Dim kikakucStr As String
        Dim bValidKu_kikakuc As Boolean
        Dim tmpKigen3 As Long
        Dim tmpKigen4 As Long
        Dim result_accept As Boolean
        Dim kcodeKey As String
        Dim wshShellRepair As Object
        Dim repairCmd As String
        Dim kk_temp As String
        Dim kk_tempSeq As String
        ' Init is the working record for one worksheet row. Shokika resets it before each row, and
        ' the parsing steps fill its fields. Make_dbSet, Make_logic_dbSet or Make_Exya_dbSet then
        ' turn it into the Record text handed to the matching writer.
        Dim Init As Fields
        ' kigen_other_drs carries the raw KU_KIGEN_FROM text in slot 0 and the raw KU_KIGEN_TO
        ' text in slot 1 to Write_Record and Write_Record_Exya. The slots are filled only when a
        ' KU_KIGEN column sits on the sheet together with FROM or TO columns.
        Dim kigen_other_drs() As String
        Dim KugunEXFileName As String
        Dim KugunEXIndexName As String
        Dim KusuriEXFileName As String
        Dim KusuriEXIndexName As String
        Dim tmp_rwcnt As Integer
        ' bOpenDb_ku stays False until the full and small tables of the first generation are open.
        ' This forces the first table name of the run to open them, even though
        ' LastUPDDrsTableName starts out empty.
        Dim bOpenDb_ku As Boolean
        Dim tmpKuyakoName As String

        ' The total timer started here is logged at MACROENDN or ERRUNLOCK_DB. The two early Exit
        ' Sub returns after the pre-shipment checks leave before either label, so those runs log
        ' no total time.
        sw_reset_start(sw_ttl)
        ' These lists are cleared first, so table names recorded by an earlier call in the same
        ' process do not carry over. The InShLoop lists limit the in-loop index work to once per
        ' table per run. The other two lists collect every full and small table touched.
        kusuriDbfList.Clear()
        kumasDbfList.Clear()
        kusuriDbfListInShLoop.Clear()
        kumasDbfListInShLoop.Clear()
        logicDbfListInShLoop.Clear()
        ' A blank entry is written first, so each run starts on its own line in the log. The start
        ' marker and the workbook name follow it.
        MakeLogFile(LOG_FILENAME, "")
        MakeLogFile(LOG_FILENAME, Now & " APPEND_AND_UPDATE_YAKUZAI開始")

        MakeLogFile(LOG_FILENAME, PELSANIAMAIN.KuExcelName)
        ' HideMessage governs most message boxes in this method. The two pre-shipment messages
        ' just below and the second result box shown when PELSANIAMAIN.ExcelC is set do not check
        ' it.
        HideMessage = PELSANIAMAIN.bHideMessage

        ' Without a configured drive letter, the drive of the current directory is used for the
        ' \drs\win3 paths.
        If Len(DRSDriveLetter) = 0 Then
            strmasterdir = PELSANIAMAIN.CurrentDrive()
        Else
            strmasterdir = DRSDriveLetter & ":"
        End If

        ' reqsh is filled below from the reqenv sheet. It is then handed to the debug level
        ' lookup, getIsNewDll, MakeNDXTAIOU, AddUsingNDX, GetIndexToMake and check_required_file.
        Dim reqsh As New DataTable

        sw_reset_start(sw_part)
        ' The workbook is loaded only once. Each later SelectSheet switches the sheet that Cells,
        ' Columns and CountCell read from, so every read of the workbook must follow the
        ' SelectSheet for the intended sheet.
        UPDAGENTKUMAS = New ExcelData(PELSANIAMAIN.KuExcelName)
        Call sw_stop_log(LOG_FILENAME, "ExcelData Class Created", sw_part)
        ' lT1 receives the load time of the selected sheet. The reqenv load is not added to lT, so
        ' the SHEET LOADTIME line written after the loop covers only the data sheets.
        UPDAGENTKUMAS.SelectSheet("reqenv", lT1)
        ' reqsh is read long after other sheets have been selected (indexes, required files). The
        ' Copy keeps it independent of the ExcelData object's current table.
        reqsh = UPDAGENTKUMAS.getCurDataTable.Copy()
        ' Holds the name of the last sheet, set by the pre-shipment step. If it is empty, that
        ' step has not run.
        LastUPDSheet = UPDAGENTKUMAS.Cells(3, 23)
        If LastUPDSheet = "" Then
            MsgBox(PELSANIAMAIN.KuExcelName & "は出荷前処理がされていません。実行を中止します。")
            Exit Sub
        End If
        ' The debug level comes from the copied reqenv table and is read before any table or lock
        ' is touched.
        DebugFileLevel = getDebugFileLevel(reqsh)
        ' ver_No is set to 15 here, so with this value each "ver_No > 8" test below takes the
        ' bgWorker.ReportProgress branch and not the show_str window functions.
        ver_No = 15

        ' Row index is the table (1 full, 2 small, 3 logic, 4 extended full, 5 extended small, 6
        ' extended full 2). Column index is 1 add, 2 update, 3 delete, 6 repaired. Count1 counts
        ' successes, Count2 counts failures, and NoDataCount counts records that were not found.
        Dim TempExecCount1(6, 6) As Integer
        Dim TempExecCount2(6, 6) As Integer
        Dim NoDataCount(6, 6) As Integer
        NotFound = True
        ' kk_tempSeq starts empty. A sheet without a KU_SEQ column that comes before any sheet
        ' with one therefore passes an empty sequence key to the writers.
        kk_tempSeq = ""

        ' LATEST_MASGEN_FROMDATE is read as yyyymmdd: characters 1-4 are the year, 5-6 the month
        ' and 7-8 the day. Val reads leading digits and stops at the first non-digit, so a
        ' malformed part turns into a number instead of raising.
        fromYear = CLng(Val(Mid(LATEST_MASGEN_FROMDATE, 1, 4)))
        fromMonth = CLng(Val(Mid(LATEST_MASGEN_FROMDATE, 5, 2)))
        fromDay = CLng(Val(Mid(LATEST_MASGEN_FROMDATE, 7, 2)))
        ' Dates are packed into one ordered number: ((year - 1985) * 12 + month - 1) * 256 + day *
        ' 8. The month index sits above the low byte, and day * 8 is at most 248, so it always
        ' fits in that byte. For year 1985+1, month 2, day 3 the value is (12 + 1) * 256 + 24 =
        ' 3352. Comparing two packed values compares the dates.
        LATEST_MASGEN_FROMVST = ((fromYear - 1985) * 12 + fromMonth - 1) * 256 + fromDay * 8 + 0

        ' fieldname maps a field index to the header text looked for in the sheet's header row,
        ' and FieldFlag and FieldPlc use the same index. The assignments are not in index order,
        ' and named constants share the array with plain numbers. The range scans below skip an
        ' empty name, so a slot left unassigned is never matched.
        fieldname(0) = "Opt"
        fieldname(1) = "KU_ID"
        fieldname(2) = "KU_NCODE"
        fieldname(4) = "KU_NAME"
        fieldname(5) = "KU_YOMI"
        fieldname(6) = "KU_KCODE"
        fieldname(7) = "KU_TANNI"
        fieldname(14) = "MADOKU"
        fieldname(8) = "KU_TEN"
        fieldname(17) = "KU_DAYS"
        fieldname(18) = "KU_VOL"
        fieldname(19) = "KU_CC"
        fieldname(20) = "KU_TIMES"
        fieldname(KU_GENKA_NUM) = "KU_GENKA"
        fieldname(9) = "KU_LOGIC"
        fieldname(10) = "KU_FLAG"
        fieldname(11) = "KU_FLAG2"
        fieldname(12) = "KU_LOGIC2"
        fieldname(KU_MAKER_NUM) = "KU_MAKER"
        fieldname(13) = "KU_DCODE"
        fieldname(15) = "KU_KIGEN"
        fieldname(3) = "KU_SEQ"
        fieldname(23) = "KU_CDAYS"
        fieldname(24) = "KU_JNVOL"
        fieldname(25) = "KU_JTVOL"
        fieldname(KU_KMAS_NUM) = "KU_KMAS"
        fieldname(27) = "KU_GCODE"
        fieldname(KU_MKUBUN_NUM) = "KU_MKUBUN"
        fieldname(29) = "KU_DENCD"
        fieldname(16) = "KU_ZORO"
        fieldname(30) = "KU_KIGEN_FROM"
        fieldname(31) = "KU_KIGEN_TO"
        fieldname(32) = "KU_LOGIC_GLC"
        fieldname(33) = "KU_LOGIC2_GLC"
        fieldname(34) = "HIGHRISK"
        fieldname(35) = "GENERIC"
        fieldname(40) = "KU_FLAG_FORCE"
        fieldname(41) = "NOSENPATSU"
        fieldname(42) = "IPPANMEIKASAN"
        fieldname(36) = "KU_KMAS_P"
        fieldname(37) = "KU_KMAS_N"
        fieldname(38) = "KOUHATUJOGAI"
        fieldname(39) = "UCHIZEI"
        fieldname(TABANELC_NUM) = "TABANELC"
        fieldname(LOGIC_NUM) = "LOGIC"
        fieldname(TABANELC_GLC_NUM) = "TABANELC_GLC"
        fieldname(LOGIC_GLC_NUM) = "LOGIC_GLC"
        fieldname(KU_SEIBUN_NUM) = "KU_SEIBUN"
        fieldname(KU_STANNI_NUM) = "KU_STANNI"
        fieldname(KU_GROSS_NUM) = "KU_GROSS"
        fieldname(KU_GTANNI_NUM) = "KU_GTANNI"
        fieldname(KU_KIKAKUS_NUM) = "KU_KIKAKUS"
        fieldname(KU_KIKAKUC_NUM) = "KU_KIKAKUC"
        fieldname(KU_NCODEP_NUM) = "KU_NCODEP"
        fieldname(KU_NCODEN_NUM) = "KU_NCODEN"
        fieldname(KU_FULLNAM_NUM) = "KU_FULLNAM"
        fieldname(KU_FULLNA2_NUM) = "KU_FULLNA2"
        ' pos is reused later to walk through the field-info text of each open table.
        pos = 0
        ' strmasterdir is a drive such as "C:" (PELSANIAMAIN.CurrentDrive). A UNC working directory
        ' does not get here: its list XML is not found at start.
        If Not strmasterdir = "\" Then
            ' StrConv with Narrow turns a full-width drive letter into the half-width form before
            ' it is passed to ChDrive.
            ChDrive(StrConv(strmasterdir, VbStrConv.Narrow))
        End If
        ' The table files, index files and tool command below are given without a directory,
        ' relative to this folder. The two tool steps call ChDir to this folder again right before
        ' they run.
        ChDir(strmasterdir & "\drs\win3")

        ' When the owner marker is not yet in the log, it is written at the end of a completed run
        ' so later runs find it.
        dbowner = check_in_logfile(LOG_FILENAME, SAVESHEETNAMEINDB)
        ' The executable path with its last write time, and the OS, CPU and memory lines, are
        ' written on every run that passes the pre-shipment checks.
        MakeLogFile(LOG_FILENAME, Now & " " & Application.ExecutablePath & ":" & System.IO.File.GetLastWriteTime(Application.ExecutablePath))
        MakeLogFile(LOG_FILENAME, Now & " OS:" & GET_OSVERSION())
        MakeLogFile(LOG_FILENAME, Now & " CPU:" & GET_CPU())
        MakeLogFile(LOG_FILENAME, Now & " MEM:" & GET_MEMORY())
        ' FileDateTime raises if any of these three files is missing, and this happens before any
        ' lock is taken.
        MakeLogFile(LOG_FILENAME, Now & " pantb32.dll=" & FileDateTime(strmasterdir & "\drs\win3\pantb32.dll"))
        MakeLogFile(LOG_FILENAME, Now & " olemas32.dll=" & FileDateTime(strmasterdir & "\drs\win3\olemas32.dll"))
        MakeLogFile(LOG_FILENAME, Now & " dbman32.exe=" & FileDateTime(strmasterdir & "\drs\win3\dbman32.exe"))

        ' ReDim Preserve leaves sh with a single slot before sort_sheets extends it. sh_temp is
        ' replaced right afterwards by the workbook's own sheet names.
        ReDim Preserve sh(0)
        ReDim Preserve sh_temp(1)

        sw_reset_start(sw_part)
        ' The workbook's names are the input here. The order of sh, which decides the order in
        ' which sheets are applied, comes from the sort_sheets calls.
        sh_temp = UPDAGENTKUMAS.SheetNames.ToArray()
        For Each shName In sh_temp
            sortRet = sort_sheets(shName)
        Next
        Call sw_stop_log(LOG_FILENAME, "GET AND SORT SHEETNAMES", sw_part)

        ' The last sheet after sort_sheets must equal the name stored in reqenv (row 3, column 23)
        ' by the pre-shipment step. This catches workbooks that were not prepared or were edited
        ' afterwards. sh(0) is unused; every sheet loop starts at 1.
        If Not LastUPDSheet = sh(UBound(sh)) Then
            MsgBox(PELSANIAMAIN.KuExcelName & "は出荷前処理がされていません。実行を中止します。")
            Exit Sub
        End If

        ' The three per-sheet arrays are sized to match sh, so index i in each of them belongs to
        ' sheet sh(i).
        ReDim sh_hit(UBound(sh))
        ReDim sh_hit_in_db(UBound(sh))
        ReDim sh_hit_in_db_kumas(UBound(sh))

        ' sh_hit is set to 0 for every sheet position before the loop reads it in the log-mode
        ' choice.
        For i = 1 To UBound(sh)
            sh_hit(i) = 0
        Next

        ' SkipSheet lets a sheet that is already recorded in both update logs be skipped. The
        ' check inside the loop also requires that no sheet has been applied yet in this run.
        If IsSkipSheetKu.Checked = True Then
            SkipSheet = True
        Else
            SkipSheet = False
        End If

        ' When IsNewDLL is True, NotUseNODRSUPD is set, so the row 6 NODRSUPD marker is not
        ' required on any sheet. When IsNewDLL is False, the flag keeps whatever value it had
        ' before.
        If IsNewDLL = False Then
            If QuestionResult = MsgBoxResult.Yes Then
            ElseIf QuestionResult = MsgBoxResult.No Then
            Else
                QuestionResult = MsgBoxResult.Cancel
            End If
        Else
            NotUseNODRSUPD = True
        End If
        ' Columns 1 to 3 of all three count arrays, and column 6 of the success counts, are set to
        ' 0 for every table. The remaining cells keep the zero they were given by Dim.
        For tmp_rwcnt = 1 To 6
            TempExecCount1(tmp_rwcnt, 1) = 0
            TempExecCount2(tmp_rwcnt, 1) = 0
            NoDataCount(tmp_rwcnt, 1) = 0
            TempExecCount1(tmp_rwcnt, 2) = 0
            TempExecCount2(tmp_rwcnt, 2) = 0
            NoDataCount(tmp_rwcnt, 2) = 0
            TempExecCount1(tmp_rwcnt, 3) = 0
            TempExecCount2(tmp_rwcnt, 3) = 0
            TempExecCount1(tmp_rwcnt, 6) = 0
        Next

        sw_reset_start(sw_part)
        If ver_No > 8 Then
            ' Progress codes in this method: 0 once at the start, 2 for the banner text, 1 for
            ' status text, and 4 on the result path and before most error messages.
            bgWorker.ReportProgress(0)
        End If
        Call sw_stop_log(LOG_FILENAME, "ReporProgress Form Opened", sw_part)
        ' getIsNewDll runs before MakeNDXTAIOU and before any control object or lock exists.
        Call getIsNewDll(strmasterdir, reqsh)

        sw_reset_start(sw_part)
        ' MakeNDXTAIOU works only from reqsh and runs before any table is opened. Its time is
        ' logged separately.
        Call MakeNDXTAIOU(reqsh)
        Call sw_stop_log(LOG_FILENAME, "MakeNDXTAIOU", sw_part)

        ' Every table step lives inside this If. A drstype of 2 goes straight to the Else near the
        ' end, which reports that drs.ini was not found. The run then ends without creating any
        ' object or taking any lock.
        If Not drstype = 2 Then
            rowLargestCount = 0
            If ver_No > 8 Then
                ' A configured drive letter is treated as an automatic run, so the banner asks the
                ' user to wait until it ends. Otherwise the banner only names the workbook being
                ' run.
                If Len(DRSDriveLetter) Then
                    bgWorker.ReportProgress(2, String.Format(PELSANIAMAIN.KuExcelName & "の自動実行中です。終了までお待ちください。"))
                Else
                    bgWorker.ReportProgress(2, String.Format(PELSANIAMAIN.KuExcelName & "の実行中"))
                End If
            Else
                If Len(DRSDriveLetter) Then
                    ShowExcelWindows = show_str2_V7(PELSANIAMAIN.KuExcelName & "の自動実行中です。終了までお待ちください。")
                Else
                    ShowExcelWindows = show_str2_V7(PELSANIAMAIN.KuExcelName & "の実行中")
                End If
            End If

            ' FoundUnexecSheet turns True after the first sheet whose rows are processed. The
            ' special sheet name inside the loop is the only step that clears it again.
            FoundUnexecSheet = False

            MakeLogFile(LOG_FILENAME, Now & " Create OLEMAS/PANTB OBJ")
            ' The tables are never opened if the master manager cannot be created.
            sw_reset_start(sw_part)
            ' tbnm maps each full-master table name to its kcode index name. It is filled inside
            ' the sheet loop and read after the loop when kcode indexes are rebuilt.
            tbnm = New Hashtable
            On Error Resume Next
            ' 薬処置全件マスタを管理するクラス
            dbmain = CreateObject("OLEMAS32.DRSOLEDBMAIN")
            ' Error 429 is VB's "cannot create object" error. The DLL is registered silently and
            ' creation is retried once. Errors are ignored only up to On Error GoTo 0, and a
            ' second failure leaves dbmain as Nothing, which the check below catches.
            If Err.Number = 429 Then
                shellRet = Shell("regsvr32 olemas32.dll /s", AppWinStyle.MinimizedFocus)
                dbmain = CreateObject("OLEMAS32.DRSOLEDBMAIN")
            End If
            On Error GoTo 0

            ' No lock has been taken at this point, so this exit and the two manager checks below
            ' reach cleanup with kumlock_ku still False.
            If dbmain Is Nothing Then
                GoTo NOT_CREATE_MASVER_OBJ
            End If

            MasVerKumas = dbmain.CreateObject("DrsOleMasVerKumas")
            If MasVerKumas Is Nothing Then
                GoTo NOT_CREATE_MASVER_OBJKUD
            End If

            ' 薬処置小マスタを管理するクラス
            masverkusuri = dbmain.CreateObject("DrsOleMasVerKusuri")
            If masverkusuri Is Nothing Then
                GoTo NOTCREATE_MASVER_OBJKU
            End If

            ' 論理マスタを管理するクラス
            MasVerLogic = dbmain.CreateObject("DrsOleMasVerLogic")

            ' Each obj(k) serves table k of tYakkaFlag and of the count arrays: 1 full, 2 small, 3
            ' logic, 4 extended full, 5 extended small and 6 extended full 2. obj(1) also carries
            ' the lock on ku_maste.dbf.
            obj(1) = CreateObject("pantb32.CPantbCtrl")
            obj(2) = CreateObject("pantb32.CPantbCtrl")
            obj(3) = CreateObject("pantb32.CPantbCtrl")
            obj(4) = CreateObject("pantb32.CPantbCtrl")
            obj(5) = CreateObject("pantb32.CPantbCtrl")
            obj(6) = CreateObject("pantb32.CPantbCtrl")

            Call sw_stop_log(LOG_FILENAME, "Create OLEMAS/PANTB OBJ", sw_part)

            MakeLogFile(LOG_FILENAME, Now & " START DBLOCK")
            sw_reset_start(sw_part)

            kumlock_ku = False

            ' The lock setup runs in a fixed order: clear old lock info, set the mode, set the
            ' lock group and value range, test, and then lock. Each call is checked for -2 at
            ' once. A timeout here reaches cleanup with kumlock_ku still False, so no unlock is
            ' tried.
            unlockres = obj(1).ClearLockFldInfos()
            MakeLogFile(LOG_FILENAME, Now & " " & "START DBLOCK")
            If unlockres = -2 Then
                GoTo TIMEOUTMSG
            End If
            unlockres = obj(1).SetLockMode(0, 0, 0, 10)
            MakeLogFile(LOG_FILENAME, Now & " " & "SetLockMode(0, 0, 0, 10)")
            If unlockres = -2 Then
                GoTo TIMEOUTMSG
            End If
            unlockres = obj(1).SetLockGroupAndLockValue("UPDAGNT", 2, "0x0000", "0xFFFF")
            MakeLogFile(LOG_FILENAME, Now & " " & "SetLockGroupAndLockValue(UPDAGNT,2,0x0000,0xFFFF)")
            If unlockres = -2 Then
                GoTo TIMEOUTMSG
            End If
            unlockres = obj(1).HDbfLockTest("ku_maste.dbf")
            MakeLogFile(LOG_FILENAME, Now & " " & "HDbfLockTest(ku_maste.dbf)")
            If unlockres = -2 Then
                GoTo TIMEOUTMSG
            End If
            ' 0 from the test means ku_maste.dbf can be locked. 1 means another holder exists. Any
            ' other value is treated as a lock failure. -2 from any lock call means a database
            ' timeout.
            If unlockres = 0 Then
                ' The lock call is made only after the test returned 0. The run continues only if
                ' HDbfLock returns 0 and LockInfoCount is then 0. Otherwise the lock information
                ' is freed and the run ends at DBFLOCK_FAILED_LABEL.
                unlockres = obj(1).HDbfLock("ku_maste.dbf", 0)
                MakeLogFile(LOG_FILENAME, Now & " " & "HDbfLock(ku_maste.dbf, 0)")
                If unlockres = -2 Then
                    GoTo TIMEOUTMSG
                End If
                ' kumlock_ku is set as soon as HDbfLock succeeds. If the LockInfoCount check below
                ' then fails, the cleanup path still releases the lock.
                If unlockres = 0 Then
                    kumlock_ku = True
                    If obj(1).LockInfoCount <> 0 Then
                        obj(1).DDEFreeAfterHDbfLockTest()
                        MakeLogFile(LOG_FILENAME, Now & " " & "DDEFreeAfterHDbfLockTest()")
                        GoTo DBFLOCK_FAILED_LABEL
                    End If
                Else
                    obj(1).DDEFreeAfterHDbfLockTest()
                    MakeLogFile(LOG_FILENAME, Now & " " & "DDEFreeAfterHDbfLockTest()")
                    GoTo DBFLOCK_FAILED_LABEL
                End If

                ' ku_maste.dbf is opened once and closed again while the lock is held. The lock
                ' itself stays in place until hdbfUNlock.
                res = obj(1).opendb("ku_maste.dbf", "")
                MakeLogFile(LOG_FILENAME, Now & " " & "opendb(ku_maste.dbf,)")
                If unlockres = -2 Then
                    GoTo TIMEOUTMSG
                End If
                res = obj(1).closeDB()
                MakeLogFile(LOG_FILENAME, Now & " " & "closeDB")
                If unlockres = -2 Then
                    GoTo TIMEOUTMSG
                End If
            ElseIf unlockres = 1 Then
                ' A test result of 1 reads the lock information, and LockInfoCount then shows
                ' whether a holder was actually found.
                res = obj(1).decodeLockInfo()
                MakeLogFile(LOG_FILENAME, Now & " " & "decodeLockInfo")
                If unlockres = -2 Then
                    GoTo TIMEOUTMSG
                End If
                ' Another PC holds the lock. The run stops through MACROEND0 without setting
                ' MACRORESULT and without unlocking, because this process never took the lock.
                If obj(1).LockInfoCount > 0 Then
                    res = obj(1).LoadDbmanLockInfo(0)
                    MakeLogFile(LOG_FILENAME, Now & " " & "LoadDbmanLockInfo(0)")
                    If HideMessage = False Then
                        MsgBox("他のPCが更新中なので処理を中止します。")
                    End If
                    MakeLogFile(LOG_FILENAME, Now & " " & "他のPCが更新中なので処理を中止します。")
                    obj(1).DDEFreeAfterHDbfLockTest()
                    GoTo MACROEND0
                Else
                    obj(1).DDEFreeAfterHDbfLockTest()
                    GoTo DBFLOCK_FAILED_LABEL
                End If
            Else
                obj(1).DDEFreeAfterHDbfLockTest()
                GoTo DBFLOCK_FAILED_LABEL
            End If

            Call sw_stop_log(LOG_FILENAME, "END DBLOCK", sw_part)

            ' create_ndx_ku is called with True here, before any sheet, and with False after the
            ' loop. Only the later call's result decides whether the run goes on to the logic
            ' indexes.
            res = create_ndx_ku(True)

            ' Empty values force the first sheet to count as a table change.
            LastUPDIdn = ""
            LastUPDKumasTbl = ""

            ' SHEETINFOTBL starts with one slot on each run. SETSHEETINFO adds to it for every
            ' table name that reaches the sheet-info step in the loop.
            ReDim SHEETINFOTBL(0)
            du = CreateObject("DrsUtilCom.DrsUtil")
            ' Slot 0 of kumasNdx, kusuriNdx and LogicIndex stays empty. The pools fill slots 1 to
            ' 8 of the first two arrays and slots 1 to 2 of the logic array.
            ReDim kumasNdx(8)
            kumasTblName = ""
            kumasNdxName1 = ""
            kumasNdxName = ""
            ReDim kusuriNdx(8)
            kusuriTblName = ""
            kusuriNdxName1 = ""
            kusuriNdxName = ""
            ReDim LogicIndex(2)
            LogicName = ""
            LogicIndexName = ""
            LogicIndexName_1 = ""

            ' Each run starts with empty dictionaries created through Scripting.Dictionary, so
            ' entries from an earlier call are not seen.
            YJ9CvtJogaiDict = CreateObject("Scripting.Dictionary")
            dictTARGET_YJ9_CVISIT = CreateObject("Scripting.Dictionary")
            dictTARGET_YJ9_CVISIT_YAKKA = CreateObject("Scripting.Dictionary")
            dictTARGET_IDNCODE_CVISIT = CreateObject("Scripting.Dictionary")
            dictTARGET_IDNCODE_CVISIT_YAKKA = CreateObject("Scripting.Dictionary")
            dictUPD_DKMYIDNCODE = CreateObject("Scripting.Dictionary")
            dictUPD_DKMYYJ9 = CreateObject("Scripting.Dictionary")

            ' bNewEXYA chooses the index lists opened on the extension tables. It also decides
            ' whether NCODEP, NCODEN and KIGEN columns are accepted on extension sheets, and
            ' whether a plain row can also be written to the extension tables through ekk.
            bNewEXYA = chkNewExya()
            ' gInvalidKUVOL is cleared before the check, so its value comes only from this run's
            ' check.
            gInvalidKUVOL = False
            '全件マスタ単位、数量の個別指定によるVOL数制約チェック
            chkInvalidKUVOL()

            MakeLogFile(LOG_FILENAME, Now & " " & "START SHEET LOOP")
            sw_reset_start(sw_part)

            ' All three start empty or False, so the first table name of the run always opens the
            ' pool tables.
            LastUPDDrsTableName = ""
            tmpKuyakoName = ""
            bOpenDb_ku = False
            For i = 1 To UBound(sh)
                ' Every sheet, reqenv included, ends at NEXTSHEET, where the last table names are
                ' stored for the next sheet.
                If sh(i) = "reqenv" Then 'Excel_ichiranシートの場合はコンバート対象外
                Else
                    If ver_No > 8 Then
                        bgWorker.ReportProgress(1, String.Format(sh(i) & "シート 更新作業準備中・・・"))
                    Else
                        ShowExcelWindows = show_str_V7(sh(i) & "シート 更新作業準備中・・・")
                    End If

                    ' Reset for each sheet. It is also cleared right after a failed sheet has been
                    ' logged.
                    write_error_1 = False

                    ' Sheets with this name prefix are applied only when the VOL check has set
                    ' gInvalidKUVOL.
                    If Mid(Trim(sh(i)), 1, 8) = "20160317" And Not gInvalidKUVOL Then
                        GoTo NEXTSHEET
                    End If
                    ' The previous sheet's data is cleared before the next sheet is selected, so
                    ' Cells never returns values left over from another sheet.
                    UPDAGENTKUMAS.cleardata()
                    UPDAGENTKUMAS.SelectSheet(sh(i), lT1)
                    lT = lT + lT1
                    ' SheetName is read by the update-log calls and by every sheet-name test
                    ' inside the loop.
                    SheetName = sh(i)

                    ReDim kumot1(0)
                    strm = UPDAGENTKUMAS.Cells(5, 1)
                    ' Takes the text between the first ">" and the first "</". For example
                    ' "<T>A_1,B</T>" gives "A_1,B", which is then split on commas into table
                    ' names.
                    strm = Mid(strm, InStr(strm, ">", CompareMethod.Binary) + 1, InStr(strm, "</", CompareMethod.Binary) - 1 - InStr(strm, ">", CompareMethod.Binary))
                    Call SplitString(kumot1, strm, ",")
                    ' Every name in the row 5 list replays the whole sheet against the master
                    ' generation picked by that name's date, so a sheet listing two dates is
                    ' written twice. Each Exit For below also abandons the remaining names of this
                    ' sheet.
                    For j = 0 To UBound(kumot1)
                        tmpKuyakoName = kumot1(j)
                        ' Anything from the first "_" on is dropped, so "A_1" and "A" name the
                        ' same table prefix. Only the leading eight characters are parsed as the
                        ' date.
                        If InStr(tmpKuyakoName, "_", CompareMethod.Binary) > 0 Then
                            tmpKuyakoName = Mid(tmpKuyakoName, 1, InStr(tmpKuyakoName, "_", CompareMethod.Binary) - 1)
                        End If
                        workStr = tmpKuyakoName
                        vstYear = CLng(Val(Mid(workStr, 1, 4)))
                        vstMonth = CLng(Val(Mid(workStr, 5, 2)))
                        vstDay = CLng(Val(Mid(workStr, 7, 2)))
                        ' The leading yyyymmdd of the table name is packed the same way as
                        ' LATEST_MASGEN_FROMVST. vst1 picks which master generation (pool) the
                        ' sheet is applied to, so the packing must match the one above exactly.
                        vst1 = ((vstYear - 1985) * 12 + vstMonth - 1) * 256 + vstDay * 8 + 0
                        ' Unless NotUseNODRSUPD is set, only sheets whose row 6 cell is exactly
                        ' "<NODRSUPD>TRUE</NODRSUPD>" are applied.
                        If Not NotUseNODRSUPD Then
                            rowdate1 = UPDAGENTKUMAS.Cells(6, 1)
                            If Not rowdate1 = "<NODRSUPD>TRUE</NODRSUPD>" Then
                                ' A sheet without the marker is skipped without a message, is not
                                ' logged as applied and does not clear NotFound.
                                Exit For
                            End If
                        End If

                        ' Row 2 holds the product type tags that the drstype test below matches as
                        ' substrings. Despite the variable's name, the value is tag text, not a
                        ' date.
                        rowdate1 = UPDAGENTKUMAS.Cells(2, 1)

                        ' Pools and the kumas/kusuri tables are reopened only when the table-name
                        ' prefix changes or nothing is open yet. Consecutive names with the same
                        ' prefix reuse the open tables and indexes.
                        If Not LastUPDDrsTableName = tmpKuyakoName Or Not bOpenDb_ku Then
                            ' Before switching to another generation, the open full and small
                            ' tables are closed. A -2 on either close ends the run as a timeout.
                            If bOpenDb_ku Then
                                res = obj(1).closeDB()
                                If res = -2 Then
                                    GoTo TIMEOUTMSG
                                End If
                                res = obj(2).closeDB()
                                If res = -2 Then
                                    GoTo TIMEOUTMSG
                                End If
                            End If
                            ' GetPool picks the generation for the packed date vst1. A missing
                            ' pool for any of the three managers goes to the full-master label, so
                            ' its message names the full-master manager even when the small or
                            ' logic pool is the one missing.
                            KumasPool = MasVerKumas.GetPool(vst1)
                            If KumasPool Is Nothing Then
                                GoTo NOT_CREATE_MASVER_OBJKUD
                            End If
                            ' convVST is the start date of the returned full-master generation,
                            ' packed the same way. The generation check below compares it with
                            ' LATEST_MASGEN_FROMVST.
                            convVST = KumasPool.startDate
                            KusuriPool = masverkusuri.GetPool(vst1)
                            If KusuriPool Is Nothing Then
                                GoTo NOT_CREATE_MASVER_OBJKUD
                            End If
                            convVST1_kusu = KusuriPool.startDate
                            kumasTblName = KumasPool.GetTblName
                            kusuriTblName = KusuriPool.GetTblName

                            ' make_index receives the eight pool index names and fills
                            ' kumasNdxName1 and kumasNdxName. kumasNdxName is what opendb and
                            ' AttachIndex receive below; the small master is handled the same way
                            ' with its own names.
                            For q3 = 1 To 8
                                kumasNdx(q3) = KumasPool.GetNdxName(q3)
                            Next
                            res = make_index(kumasNdx, kumasNdxName1, kumasNdxName, 1)

                            For q3 = 1 To 8
                                kusuriNdx(q3) = KusuriPool.GetNdxName(q3)
                            Next
                            res = make_index(kusuriNdx, kusuriNdxName1, kusuriNdxName, 2)
                            res = obj(1).opendb(kumasTblName, kumasNdxName)
                            If res = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            res2 = obj(1).AttachIndex(kumasNdxName)
                            If res2 = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            ' Both opendb and AttachIndex must return 0. Any other nonzero value
                            ' goes to CONTINUE_PROCESS_3, which sets a failure MACRORESULT but
                            ' shows no message of its own. The only message is the one shown here,
                            ' and only when messages are not hidden.
                            If res = 0 And res2 = 0 Then
                            Else
                                If Not HideMessage Then
                                    MsgBox("全件マスタへのアクセスが正しく行われませんでした。calbefenまでご連絡下さい。")
                                End If
                                GoTo CONTINUE_PROCESS_3
                            End If
                            res = obj(2).opendb(kusuriTblName, kusuriNdxName)
                            If res = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            res2 = obj(2).AttachIndex(kusuriNdxName)
                            If res2 = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            If res = 0 And res2 = 0 Then
                            Else
                                If Not HideMessage Then
                                    MsgBox("小マスタへのアクセスが正しく行われませんでした。calbefenまでご連絡下さい。")
                                End If
                                obj(2) = Nothing
                                GoTo CONTINUE_PROCESS_3
                            End If
                            ' AddUsingNDX records each opened index name together with reqsh.
                            ' After the loop, the recorded UsingNDX entries are copied into strA.
                            Call AddUsingNDX(kumasNdxName, reqsh)
                            Call AddUsingNDX(kusuriNdxName, reqsh)
                            bOpenDb_ku = True
                        End If

                        ' A different kusuri table from the previous one resets both old-log
                        ' flags, so ReadWrite_NewUDLogALL treats the table as new.
                        If Not kusuriTblName = LastUPDIdn Then
                            fOldUDLogExistZEN = True
                            fOldUDLogExistSYOU = True
                        End If

                        ' The last argument selects the log mode: 1 when this sheet is marked hit
                        ' and the owner marker is absent, 0 when the table changed since the last
                        ' sheet, and 2 otherwise.
                        If sh_hit(i) = 1 And dbowner = 0 Then
                            result = ReadWrite_NewUDLogALL(SheetName, 1, obj(1), 1)
                            If result = -5 Then
                                GoTo TIMEOUTMSG
                            End If
                            result2 = ReadWrite_NewUDLogALL(SheetName, 2, obj(2), 1)
                            If result2 = -5 Then
                                GoTo TIMEOUTMSG
                            End If
                        Else
                            If Not kusuriTblName = LastUPDIdn Then
                                result = ReadWrite_NewUDLogALL(SheetName, 1, obj(1), 0)
                                If result = -5 Then
                                    GoTo TIMEOUTMSG
                                End If
                                result2 = ReadWrite_NewUDLogALL(SheetName, 2, obj(2), 0)
                                If result2 = -5 Then
                                    GoTo TIMEOUTMSG
                                End If
                            Else
                                result = ReadWrite_NewUDLogALL(SheetName, 1, obj(1), 2)
                                If result = -5 Then
                                    GoTo TIMEOUTMSG
                                End If
                                result2 = ReadWrite_NewUDLogALL(SheetName, 2, obj(2), 2)
                                If result2 = -5 Then
                                    GoTo TIMEOUTMSG
                                End If
                            End If
                        End If
                        ' drstype 0 accepts IKA sheets (not CHOUZAIKAIGO), and KAIGO sheets when
                        ' usekaigo = 1. drstype 1 accepts any sheet containing CHOUZAI. Exit For
                        ' leaves the table-name loop, so the rest of the sheet is skipped and it
                        ' is not logged as applied.
                        If drstype = 0 Then
                            If (InStr(rowdate1, "IKA") > 0) And (InStr(rowdate1, "CHOUZAIKAIGO") = 0) Then
                            ElseIf ((InStr(rowdate1, "KAIGO") > 0) And (usekaigo = 1) And (InStr(rowdate1, "CHOUZAIKAIGO") = 0)) Then
                            Else
                                Exit For
                            End If
                        ElseIf drstype = 1 Then
                            If Not InStr(rowdate1, "CHOUZAI") = 0 Then
                            ElseIf ((InStr(rowdate1, "CHOUZAIKAIGO") > 0) And (usekaigo = 1)) Then
                            Else
                                Exit For
                            End If
                        End If

                        ' A sheet dated on or after the latest generation start is skipped if the
                        ' pool returned for it still starts before that date. Otherwise its rows
                        ' would land in the older generation's tables.
                        If vst1 >= LATEST_MASGEN_FROMVST Then
                            ' For example, a sheet whose date packs to at least the latest
                            ' generation start may still get a pool that starts earlier. convVST
                            ' is then below LATEST_MASGEN_FROMVST, and the name is skipped without
                            ' a message.
                            If convVST < LATEST_MASGEN_FROMVST Then
                                Exit For
                            End If
                        End If

                        ' The sheet and the current full-master table name are recorded before the
                        ' skip checks. Names skipped below as already applied, or by the special
                        ' sheet name, are therefore still recorded.
                        Call SETSHEETINFO(sh(i), obj(1).gettablename, True, 1)

                        ' True from both update logs means the sheet is already recorded for these
                        ' tables. The sheet is skipped only while skipping is enabled and no
                        ' earlier sheet in this run has been applied. Once one sheet is applied,
                        ' every later sheet is applied again even if it is logged.
                        If result2 And result And Not FoundUnexecSheet And SkipSheet Then
                            Exit For
                        End If
                        ' The start marker is logged whenever a name is missing from either update
                        ' log while no sheet has been applied yet in this run.
                        If Not result2 Or Not result Then
                            If FoundUnexecSheet = False Then
                                MakeLogFile(LOG_FILENAME, Now & " " & "マスタ更新開始")
                            End If
                        End If
                        ' This sheet name is never applied. It also clears FoundUnexecSheet, so
                        ' logged sheets after it can be skipped again.
                        If SheetName = "20120717" Then
                            FoundUnexecSheet = False
                            Exit For
                        End If

                        ReDim tYakkaFlag(6)
                        tKna1Flag = UPDAGENTKUMAS.Cells(3, 1)
                        ' j6 codes used everywhere below: 1 append, 2 update, 3 delete, 4 KIGEN
                        ' update, 5 logic update, 6 recover renamed, 7 batch OBBENIA registration. An
                        ' unknown tag aborts the whole run through CONTINUE_PROCESS_1.
                        If tKna1Flag = "<TRANSACTION:APPEND>" Then
                            j6 = 1
                        ElseIf tKna1Flag = "<TRANSACTION:UPDATE>" Then
                            j6 = 2
                        ElseIf tKna1Flag = "<TRANSACTION:DELETE>" Then
                            j6 = 3
                        ElseIf tKna1Flag = "<TRANSACTION:UPDATE_KIGEN>" Then
                            j6 = 4
                        ElseIf tKna1Flag = "<TRANSACTION:UPDATE_YAKUZAI_LOGIC>" Then
                            j6 = 5
                        ElseIf tKna1Flag = "<TRANSACTION:RECOVERHENMEI>" Then
                            j6 = 6
                        ElseIf tKna1Flag = "<TRANSACTION:REGDKMYRECTOKUSURIDBF_BATCH>" Then
                            j6 = 7
                        Else
                            GoTo CONTINUE_PROCESS_1
                        End If
                        '全件,小,Logicマスタフィールドの位置を指定
                        tKna2Flag = UPDAGENTKUMAS.Cells(4, 1)

                        ' Targets are found by substring. "拡張全件マスター" also contains "全件マスター", so it
                        ' is excluded here, and the extended checks below clear the plain flag
                        ' again. Index 1-6 of tYakkaFlag matches obj(1-6) and the first index of
                        ' the count arrays.
                        If tKna2Flag.IndexOf("全件マスター") >= 0 And tKna2Flag.IndexOf("拡張全件マスター") < 0 Then
                            tYakkaFlag(1) = 1
                        Else
                            tYakkaFlag(1) = 0
                        End If

                        If tKna2Flag.IndexOf("小マスター") >= 0 And tKna2Flag.IndexOf("拡張小マスター") < 0 Then
                            tYakkaFlag(2) = 1
                        Else
                            tYakkaFlag(2) = 0
                        End If

                        If tKna2Flag.IndexOf("論理マスター") >= 0 Then
                            tYakkaFlag(3) = 1
                        Else
                            tYakkaFlag(3) = 0
                        End If

                        If tKna2Flag.IndexOf("拡張全件マスター") >= 0 Then
                            tYakkaFlag(4) = 1
                            tYakkaFlag(1) = 0
                        Else
                            tYakkaFlag(4) = 0
                        End If

                        If tKna2Flag.IndexOf("拡張小マスター") >= 0 Then
                            tYakkaFlag(5) = 1
                            tYakkaFlag(2) = 0
                        Else
                            tYakkaFlag(5) = 0
                        End If
                        ' "拡張全件マスタ２" targets the second extended table kum_ex.dbf, and it also
                        ' switches off the plain table.
                        If tKna2Flag.IndexOf("拡張全件マスタ２") >= 0 Then
                            tYakkaFlag(6) = 1
                            tYakkaFlag(1) = 0
                        Else
                            tYakkaFlag(6) = 0
                        End If

                        ' A row 4 that names none of the six tables is treated like an unknown
                        ' transaction tag and ends the run.
                        If tYakkaFlag(1) = 1 Or _
                        tYakkaFlag(2) = 1 Or _
                        tYakkaFlag(3) = 1 Or _
                        tYakkaFlag(4) = 1 Or _
                        tYakkaFlag(5) = 1 Or _
                        tYakkaFlag(6) = 1 Then
                        Else
                            GoTo CONTINUE_PROCESS_1
                        End If

                        ' Row 7 may carry an "<UPDDKMYREC>" tag, and the eight characters after
                        ' the first ">" are then taken as yyyymmdd. Without the tag, the first
                        ' eight characters of the sheet name are used, so such a sheet name must
                        ' be at least eight characters long for Substring. The date is packed
                        ' exactly like vst1.
                        KugunFileCurDate_Cvisit = UPDAGENTKUMAS.Cells(7, 1)
                        If InStr(KugunFileCurDate_Cvisit, "<UPDDKMYREC>") > 0 Then
                            KugunFileCurDate_Cvisit = Mid(KugunFileCurDate_Cvisit, InStr(KugunFileCurDate_Cvisit, ">") + 1, 8)
                        Else
                            KugunFileCurDate_Cvisit = sh(i).Substring(0, 8)
                        End If
                        vstYear = CLng(Val(Mid(KugunFileCurDate_Cvisit, 1, 4)))
                        vstMonth = CLng(Val(Mid(KugunFileCurDate_Cvisit, 5, 2)))
                        vstDay = CLng(Val(Mid(KugunFileCurDate_Cvisit, 7, 2)))
                        currentUpdObbeniaRecCvisit = ((vstYear - 1985) * 12 + vstMonth - 1) * 256 + vstDay * 8 + 0
                        ' Remembers, for each full-master table, the first index name containing
                        ' "KCOD" (case-insensitive). The kcode indexes are rebuilt from this list
                        ' after the loop.
                        If Not tbnm.ContainsKey(kumasTblName) Then
                            For q3 = 1 To 8
                                KugunKcodeFieldName = KumasPool.GetNdxName(q3)
                                If InStr(1, KugunKcodeFieldName, "KCOD", CompareMethod.Text) > 0 Then
                                    tbnm.Add(kumasTblName, KugunKcodeFieldName)
                                    Exit For
                                End If
                            Next
                        End If
                        'logic.dbfのpool
                        LogicPool = MasVerLogic.GetPool(vst1)
                        If LogicPool Is Nothing Then
                            GoTo NOT_CREATE_MASVER_OBJKUD
                        End If
                        convVST_logic = LogicPool.startDate
                        LogicName = LogicPool.GetTblName
                        For q3 = 1 To 2
                            LogicIndex(q3) = LogicPool.GetNdxName(q3)
                        Next

                        ' make_logic_index receives the two pool index names and fills
                        ' LogicIndexName for opendb and LogicIndexName_1 for AttachIndex.
                        res = make_logic_index(LogicIndex, LogicIndexName, LogicIndexName_1)

                        If tYakkaFlag(3) = 1 Then
                            '論理マスタのopendb
                            res = obj(3).opendb(LogicName, LogicIndexName)
                            If res = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            res2 = obj(3).AttachIndex(LogicIndexName_1)
                            If res2 = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            If res = 0 And res2 = 0 Then
                            Else
                                If Not HideMessage Then
                                    MsgBox("論理マスタへのアクセスが正しく行われませんでした。calbefenまでご連絡下さい。")
                                End If
                                obj(3) = Nothing
                                GoTo CONTINUE_PROCESS_3
                            End If
                        End If

                        ' The extension tables have fixed file names, not pool names, so every
                        ' generation writes to the same extension files. Tables 4 and 5 are opened
                        ' for every table name, targeted or not, because plain rows marked by ekk
                        ' are also written to them.
                        KugunEXFileName = "kum_exya.dbf"
                        KusuriEXFileName = "kus_exya.dbf"

                        ' The new layout opens the two extra NCODEP/NCODEN indexes along with the
                        ' main one.
                        If bNewEXYA = True Then
                            KusuriEXIndexName = "kus_exya.ndx,kusex_ncp.ndx,kusex_ncn.ndx"
                            KugunEXIndexName = "kum_exya.ndx,kumex_ncp.ndx,kumex_ncn.ndx"
                        Else
                            KusuriEXIndexName = "kus_exya.ndx"
                            KugunEXIndexName = "kum_exya.ndx"
                        End If

                        KugunEXFileNameEx = "kum_ex.dbf"
                        KugunEXIndexNameEx = "kum_ex.ndx"

                        ' For tables 4 and 5, opendb receives the whole index list, while
                        ' AttachIndex receives only the main index file.
                        res = obj(4).opendb(KugunEXFileName, KugunEXIndexName)
                        If res = -2 Then
                            GoTo TIMEOUTMSG
                        End If
                        res2 = obj(4).AttachIndex("KUM_EXYA.NDX")
                        If res2 = -2 Then
                            GoTo TIMEOUTMSG
                        End If
                        If res = 0 And res2 = 0 Then
                        Else
                            If Not HideMessage Then
                                MsgBox("拡張全件マスタへのアクセスが正しく行われませんでした。calbefenまでご連絡下さい。")
                            End If
                            obj(4) = Nothing
                            GoTo CONTINUE_PROCESS_3
                        End If

                        res = obj(5).opendb(KusuriEXFileName, KusuriEXIndexName)
                        If res = -2 Then
                            GoTo TIMEOUTMSG
                        End If
                        res2 = obj(5).AttachIndex("kus_exya.ndx")
                        If res2 = -2 Then
                            GoTo TIMEOUTMSG
                        End If
                        If res = 0 And res2 = 0 Then
                        Else
                            If Not HideMessage Then
                                MsgBox("拡張小マスタへのアクセスが正しく行われませんでした。calbefenまでご連絡下さい。")
                            End If
                            obj(5) = Nothing
                            GoTo CONTINUE_PROCESS_3
                        End If

                        ' A fresh control object is created for kum_ex.dbf on each sheet that
                        ' targets it.
                        If tYakkaFlag(6) = 1 Then
                            obj(6) = CreateObject("pantb32.CPantbCtrl")
                            res = obj(6).opendb(KugunEXFileNameEx, KugunEXIndexNameEx)
                            If res = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            res2 = obj(6).AttachIndex("KUM_EX.NDX")
                            If res2 = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            ' An open failure on kum_ex.dbf leaves the remaining names of this
                            ' sheet without a message and without a failure result, and the sheet
                            ' name is not logged.
                            If res = 0 And res2 = 0 Then
                            Else
                                Exit For
                            End If
                        End If

                        ' ks is set for each targeted table. Tables 1, 2, 4 and 5 look up KU_LOGIC
                        ' in their field info, while the logic table looks up LOGIC.
                        ks = ""
                        For hh = 1 To 5
                            If tYakkaFlag(hh) = 1 Then
                                Select Case hh
                                    Case 1
                                        ks = "KU_LOGIC"
                                    Case 2
                                        ks = "KU_LOGIC"
                                    Case 3
                                        ks = "LOGIC"
                                    Case 4
                                        ks = "KU_LOGIC"
                                    Case 5
                                        ks = "KU_LOGIC"
                                    Case 6
                                        ks = "KU_LOGIC"
                                End Select

                                ' Reads the character after the second space that follows the
                                ' logic field name in the field info. "2" marks the table as not
                                ' LC4, and anything else as LC4. LC4 controls the GLC handling and
                                ' the eight-digit TABANELC key below.
                                tmpStr1 = obj(hh).GetFieldInfo()
                                pos = InStr(tmpStr1, ks)
                                pos = InStr(pos + 1, tmpStr1, " ")
                                pos = InStr(pos + 1, tmpStr1, " ")
                                tmpStr1 = Mid(tmpStr1, pos + 1, 1)

                                If tmpStr1 = "2" Then
                                    IsLC4(hh) = False
                                Else
                                    IsLC4(hh) = True
                                End If
                            End If
                        Next

                        ' Index rebuilds, the closeDB and the reopen run only the first time a
                        ' kusuri table is met in this run. The InShLoop lists make sure each table
                        ' is rebuilt at most once even if it recurs later.
                        If Not kusuriTblName = LastUPDIdn Then
                            ' kumasDbfList and kusuriDbfList collect every full and small table
                            ' met in this run, whether or not its indexes were rebuilt in the
                            ' loop.
                            If Not (kumasDbfList.Contains(kumasTblName)) Then
                                kumasDbfList.Add(kumasTblName)
                            End If
                            If Not (kusuriDbfList.Contains(kusuriTblName)) Then
                                kusuriDbfList.Add(kusuriTblName)
                            End If

                            If Not (kumasDbfListInShLoop.Contains(kumasTblName)) Then
                                ' create_ndx_ku_new_2 works on the open full table only the first
                                ' time that table is met in this run.
                                res = create_ndx_ku_new_2(obj(1))
                                kumasDbfListInShLoop.Add(kumasTblName)
                            End If
                            If res <> 0 Then
                                GoTo CREATE_NDXERR
                            End If
                            ' After the rebuild step, the full table is closed and opened again
                            ' with the same index list and index name as at the first open, and
                            ' the index is recorded again through AddUsingNDX.
                            res = obj(1).closeDB()
                            If res = -2 Then
                                GoTo TIMEOUTMSG
                            End If

                            '全件コントロールクラス
                            res = obj(1).opendb(kumasTblName, kumasNdxName)
                            If res = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            res2 = obj(1).AttachIndex(kumasNdxName)
                            If res2 = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            Call AddUsingNDX(kumasNdxName, reqsh)
                            If res = 0 And res2 = 0 Then
                            Else
                                If Not HideMessage Then
                                    MsgBox("全件マスタへのアクセスが正しく行われませんでした。calbefenまでご連絡下さい。")
                                End If
                                GoTo CONTINUE_PROCESS_3
                            End If

                            ' The small table follows the same sequence: rebuild once per run,
                            ' then close and open again with its own index names.
                            If Not (kusuriDbfListInShLoop.Contains(kusuriTblName)) Then
                                res = create_ndx_ku_new_2(obj(2))
                                kusuriDbfListInShLoop.Add(kusuriTblName)
                            End If
                            If res <> 0 Then
                                GoTo CREATE_NDXERR
                            End If
                            res = obj(2).closeDB()
                            If res = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            res = obj(2).opendb(kusuriTblName, kusuriNdxName)
                            If res = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            res2 = obj(2).AttachIndex(kusuriNdxName)
                            If res2 = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            Call AddUsingNDX(kusuriNdxName, reqsh)
                            If res = 0 And res2 = 0 Then
                            Else
                                If Not HideMessage Then
                                    MsgBox("小マスタへのアクセスが正しく行われませんでした。calbefenまでご連絡下さい。")
                                End If
                                obj(2) = Nothing
                                GoTo CONTINUE_PROCESS_3
                            End If

                            '論理マスタ
                            logicTblName = obj(3).gettablename
                            If Not (logicDbfListInShLoop.Contains(logicTblName)) Then
                                res = create_ndx_ku_new(obj(3))
                                logicDbfListInShLoop.Add(logicTblName)
                            End If
                            If res <> 0 Then
                                GoTo CREATE_NDXERR
                            End If
                            res = obj(3).closeDB()
                            If res = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            res = obj(3).opendb(LogicName, LogicIndexName)
                            If res = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            res2 = obj(3).AttachIndex(LogicIndexName_1)
                            If res2 = -2 Then
                                GoTo TIMEOUTMSG
                            End If
                            If res = 0 And res2 = 0 Then
                            Else
                                If Not HideMessage Then
                                    MsgBox("論理マスタへのアクセスが正しく行われませんでした。calbefenまでご連絡下さい。")
                                End If
                                obj(3) = Nothing
                                GoTo CONTINUE_PROCESS_3
                            End If
                        End If

                        ' The external tool runs synchronously (the third Run argument waits).
                        ' After it returns, both update logs are written in mode 1 and the sheet's
                        ' rows are not read.
                        If j6 = 7 Then
                            ' The tool command has no path, so the folder is set again right
                            ' before the tool runs.
                            ChDir(strmasterdir & "\drs\win3")
                            commandlines = "RegOBBENIARecToKusuriDbf.exe /BATCH"
                            wshShell = CreateObject("WScript.Shell")
                            wshShell.Run(commandlines, AppWinStyle.NormalFocus, True)
                            wshShell = Nothing

                            ' Both plain tables are logged in mode 1 for this batch sheet.
                            For tmp_rwcnt = 1 To 2
                                udLogRet = ReadWrite_NewUDLog(i, tmp_rwcnt, obj(tmp_rwcnt), 1)
                            Next
                            If udLogRet = -5 Then
                                GoTo TIMEOUTMSG
                            End If
                            MakeLogFile(LOG_FILENAME, SheetName)
                            ' The batch sheet's name is logged as applied, and the remaining table
                            ' names are skipped. This path changes neither FoundUnexecSheet nor
                            ' NotFound.
                            Exit For
                        End If

                        ' Flags and positions from the previous sheet must not carry over, because
                        ' each sheet has its own column layout.
                        For ll = 0 To TABANELC_GLC_NUM
                            FieldFlag(ll) = False
                            FieldPlc(ll) = 0
                        Next ll

                        ' Plain-table layout: the header row is found first, the data rows are
                        ' counted up to the end marker, and each plain field's column is then
                        ' looked up by its header text.
                        If tYakkaFlag(1) = 1 Or tYakkaFlag(2) = 1 Then
                            ReDim SaveInf(0)
                            Name_Col = 0

                            ' Name_Col is a row number. It is the first of rows 1-12 holding
                            ' "KU_ID" in any column, and data starts on the row after it.
                            For row = 1 To 12
                                ' Every cell of rows 1 to 12, up to UPDAGENTKUMAS.Columns, is
                                ' tested until the first KU_ID header is found.
                                For x2 = 1 To UPDAGENTKUMAS.Columns
                                    If Not UPDAGENTKUMAS.Cells(row, x2) = "" Then
                                        If Trim(UPDAGENTKUMAS.Cells(row, x2)) = fieldname(1) Then
                                            Name_Col = row
                                            GoTo NAMECOL_FOUND_1
                                        End If
                                    End If
                                Next
                            Next
NAMECOL_FOUND_1:
                            If Name_Col = 0 Then
                                GoTo CONTINUE_PROCESS_1
                            End If

                            ' Data rows are those between the header row and the </MASTER_DATA>
                            ' marker. For example, if CountCell gives 20 for a header at row 8,
                            ' dataRows is 20 - 8 - 1 = 11.
                            dataRows = UPDAGENTKUMAS.CountCell(Name_Col, 1, "</MASTER_DATA>") - Name_Col - 1

                            ' For each index from 1 to 42, the first header cell that matches its
                            ' name gives the column. Names are compared after Trim, so stray
                            ' spaces around a header still match.
                            For hh = 1 To 42
                                FieldFlag(hh) = False
                                For x2 = 1 To UPDAGENTKUMAS.Columns
                                    If Not UPDAGENTKUMAS.Cells(Name_Col, x2) = "" Then
                                        If Trim(UPDAGENTKUMAS.Cells(Name_Col, x2)) = fieldname(hh) And Not fieldname(hh) = "" Then
                                            FieldPlc(hh) = x2
                                            FieldFlag(hh) = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            Next

                            tmpStr1 = ""
                            ' KU_ID and KU_NCODE are required to build the record key.
                            For hh = 1 To 2
                                ' Without KU_ID or KU_NCODE the sheet cannot form a record key,
                                ' and the run ends as a tag error.
                                If FieldFlag(hh) = False Then
                                    GoTo CONTINUE_PROCESS_1
                                End If
                            Next
                            ' KU_SEQ has index 3 and is counted here too. A sheet holding only
                            ' KU_ID, KU_NCODE and KU_SEQ therefore already passes this test.
                            tyosasuuNch = 0
                            For hh = 3 To 42
                                If FieldFlag(hh) = True Then
                                    tyosasuuNch = tyosasuuNch + 1
                                End If
                            Next
                            ' A sheet with only the key columns is rejected, except for logic
                            ' updates (5) and renamed-drug recovery (6), which need no data
                            ' columns.
                            If tyosasuuNch = 0 Then
                                If (Not j6 = 5) And (Not j6 = 6) Then
                                    GoTo CONTINUE_PROCESS_1
                                End If
                            End If
                        End If

                        ' The logic header search differs from the plain one. It stops at row 11
                        ' and compares cells without Trim, so the TABANELC header must match
                        ' exactly.
                        If tYakkaFlag(3) = 1 Then
                            ReDim SaveInf(0)
                            dataRows = 1
                            LenBase = 8
                            Name_Col = 0
                            For row = 1 To 11
                                For x2 = 1 To UPDAGENTKUMAS.Columns
                                    If UPDAGENTKUMAS.Cells(row, x2).ToString = fieldname(TABANELC_NUM) Then
                                        Name_Col = row
                                        GoTo NAMECOL_FOUND_2
                                    End If
                                Next
                            Next
NAMECOL_FOUND_2:
                            If Name_Col = 0 Then
                                GoTo CONTINUE_PROCESS_1
                            End If
                            dataRows = UPDAGENTKUMAS.CountCell(Name_Col, 1, "</MASTER_DATA>") - Name_Col - 1

                            ' The scan covers every index from TABANELC_NUM through LOGIC_GLC_NUM,
                            ' so all four logic field indexes must lie in that range.
                            For hh = TABANELC_NUM To LOGIC_GLC_NUM
                                FieldFlag(hh) = False
                                For x2 = 1 To UPDAGENTKUMAS.Columns
                                    If Not UPDAGENTKUMAS.Cells(Name_Col, x2) = "" Then
                                        If Trim(UPDAGENTKUMAS.Cells(Name_Col, x2).ToString) = fieldname(hh) And Not fieldname(hh) = "" Then
                                            FieldPlc(hh) = x2
                                            FieldFlag(hh) = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            Next

                            tmpStr1 = ""
                            ' TABANELC and LOGIC are both required because they form the logic
                            ' table key.
                            For hh = TABANELC_NUM To LOGIC_NUM
                                If FieldFlag(hh) = False Then
                                    GoTo CONTINUE_PROCESS_1
                                End If
                            Next
                        End If

                        ' When a sheet targets several kinds of table, each header block that runs
                        ' overwrites Name_Col and dataRows. The block that runs last decides the
                        ' row range used for all targets of the sheet.
                        If tYakkaFlag(4) = 1 Or tYakkaFlag(5) = 1 Or tYakkaFlag(6) = 1 Then
                            ReDim SaveInf(0)
                            dataRows = 1
                            LenBase = 30

                            Name_Col = 0

                            For row = 1 To 12
                                For x2 = 1 To UPDAGENTKUMAS.Columns
                                    If Trim(UPDAGENTKUMAS.Cells(row, x2)) = fieldname(1) Then
                                        Name_Col = row
                                        GoTo NAMECOL_FOUND_3
                                    End If
                                Next
                            Next
NAMECOL_FOUND_3:
                            If Name_Col = 0 Then
                                GoTo CONTINUE_PROCESS_1
                            End If

                            dataRows = UPDAGENTKUMAS.CountCell(Name_Col, 1, "</MASTER_DATA>") - Name_Col - 1

                            ' Only KU_ID, KU_NCODE and KU_SEQ are looked up here from the plain
                            ' field names. The extension fields are searched below by their own
                            ' index range.
                            For hh = 1 To 3
                                FieldFlag(hh) = False
                                For x2 = 1 To UPDAGENTKUMAS.Columns
                                    If Not UPDAGENTKUMAS.Cells(Name_Col, x2) = "" Then
                                        If Trim(UPDAGENTKUMAS.Cells(Name_Col, x2)) = fieldname(hh) And Not fieldname(hh) = "" Then
                                            FieldPlc(hh) = x2
                                            FieldFlag(hh) = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            Next
                            tmpStr1 = ""
                            FieldFlag(15) = False
                            FieldFlag(30) = False
                            FieldFlag(31) = False

                            ' KU_KIGEN and its FROM/TO columns are searched only in columns 1 to
                            ' LenBase - 1 (29) of extension sheets. If a name appears twice in
                            ' that range, the later column wins.
                            For x2 = 1 To LenBase - 1
                                If Trim(UPDAGENTKUMAS.Cells(Name_Col, x2)) = fieldname(15) And Not fieldname(15) = "" Then
                                    FieldPlc(15) = x2
                                    FieldFlag(15) = True
                                ElseIf Trim(UPDAGENTKUMAS.Cells(Name_Col, x2)) = fieldname(30) And Not fieldname(30) = "" Then
                                    FieldPlc(30) = x2
                                    FieldFlag(30) = True
                                ElseIf Trim(UPDAGENTKUMAS.Cells(Name_Col, x2)) = fieldname(31) And Not fieldname(31) = "" Then
                                    FieldPlc(31) = x2
                                    FieldFlag(31) = True
                                End If
                            Next x2
                            ' The extension field scan covers KU_SEIBUN_NUM through
                            ' KU_FULLNA2_NUM, so every extension field index must sit in that
                            ' range.
                            For hh = KU_SEIBUN_NUM To KU_FULLNA2_NUM
                                FieldFlag(hh) = False
                                For x2 = 1 To UPDAGENTKUMAS.Columns
                                    If Not UPDAGENTKUMAS.Cells(Name_Col, x2) = "" Then
                                        If Trim(UPDAGENTKUMAS.Cells(Name_Col, x2)) = fieldname(hh) And Not fieldname(hh) = "" Then
                                            FieldPlc(hh) = x2
                                            FieldFlag(hh) = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            Next

                            tmpStr1 = ""

                            For hh = 1 To 2
                                If FieldFlag(hh) = False Then
                                    GoTo CONTINUE_PROCESS_1
                                End If
                            Next
                        End If

                        If ver_No > 8 Then
                            bgWorker.ReportProgress(1, String.Format("マスタへの書き込み開始・・・"))
                        Else
                            ShowExcelWindows = show_str_V7("マスタへの書き込み開始・・・")
                        End If

                        ' hh counts data rows from 1, and the worksheet row is hh + Name_Col.
                        For hh = 1 To dataRows

                            If ver_No > 8 Then
                                If ver_No > 8 Then
                                    ' The row numbers shown are curRow + 1 and the last data row +
                                    ' 1.
                                    bgWorker.ReportProgress(1, String.Format(sh(i) & "シートの" & hh + Name_Col + 1 & "行／" & dataRows + Name_Col + 1 & "行中　実行中････"))
                                Else
                                    ShowExcelWindows = show_str_V7(sh(i) & "シートの" & hh + Name_Col + 1 & "行／" & dataRows + Name_Col + 1 & "行中　実行中････")
                                End If
                            End If
                            ' Init is reset for each row so values from the previous row do not
                            ' leak into columns this row lacks.
                            res = Shokika(Init)
                            ekk = 0

                            ' curRow is the worksheet row of the current data row. Every Cells
                            ' call for this row reads it.
                            curRow = hh + Name_Col

                            If tYakkaFlag(1) = 1 Or tYakkaFlag(2) = 1 Then
                                If FieldFlag(1) Then

                                    ' For example, "注射薬" or "153" gives id 153 and logic 137 in
                                    ' both fields. A KU_LOGIC cell holding 200 then changes only
                                    ' KU_LOGIC to 200, and KU_LOGIC2 stays 137.
                                    bunruiStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(1)))
                                    ' Known category names or codes set default logic codes for
                                    ' both logic fields. Non-blank KU_LOGIC or KU_LOGIC2 cells
                                    ' then override those defaults.
                                    If (Trim(bunruiStr) = "内服薬") Or (Trim(bunruiStr) = "150") Then
                                        Init.ku_id = 150
                                        Init.KU_LOGIC = 134
                                        Init.KU_LOGIC2 = 134
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf (Trim(bunruiStr) = "外用薬") Or (Trim(bunruiStr) = "151") Then
                                        Init.ku_id = 151
                                        Init.KU_LOGIC = 135
                                        Init.KU_LOGIC2 = 135
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf (Trim(bunruiStr) = "注射薬") Or (Trim(bunruiStr) = "153") Then
                                        Init.ku_id = 153
                                        Init.KU_LOGIC = 137
                                        Init.KU_LOGIC2 = 137
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf (Trim(bunruiStr) = "造影剤") Or (Trim(bunruiStr) = "160") Then
                                        Init.ku_id = 160
                                        Init.KU_LOGIC = 144
                                        Init.KU_LOGIC2 = 144
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf (Trim(bunruiStr) = "造影補助剤") Or (Trim(bunruiStr) = "161") Then
                                        Init.ku_id = 161
                                        Init.KU_LOGIC = 145
                                        Init.KU_LOGIC2 = 145
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf (Trim(bunruiStr) = "特定検査薬") Or (Trim(bunruiStr) = "165") Then
                                        Init.ku_id = 165
                                        Init.KU_LOGIC = 149
                                        Init.KU_LOGIC2 = 149
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf (Trim(bunruiStr) = "特定治療材料") Or (Trim(bunruiStr) = "159") Then
                                        ' Category 159 gets no default logic codes; only the
                                        ' sheet's own columns set them.
                                        Init.ku_id = 159
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf Trim(bunruiStr) <> "" Then
                                        Init.ku_id = Trim(bunruiStr)
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    Else
                                        ' A blank category ends the whole run through
                                        ' CONTINUE_PROCESS_2. Rows already written earlier in this
                                        ' run stay written, but this sheet is not added to the
                                        ' update logs, so it is applied again on the next run.
                                        Err_Message_Show(curRow + 1 & "行目の分類コードの列に不正な値があります")
                                        MakeLogFile(LOG_FILENAME, curRow + 1 & "行目の分類の値が不正です。")
                                        GoTo CONTINUE_PROCESS_2
                                    End If

                                    ' The id becomes lowercase hex with a "0x" prefix. For example
                                    ' 150 gives "0x96" and 161 gives "0xa1". The lowercase
                                    ' matters: the category test for ekk compares against
                                    ' lowercase literals such as "0xa0". A custom category text
                                    ' must be numeric for Hex to accept it.
                                    workStr = StrConv(Hex(Init.ku_id), VbStrConv.Lowercase)
                                    stadr = 0
                                    stadr = Len(workStr)
                                    Init.ku_id = "0x" & workStr.PadLeft(2, CChar("0"))
                                End If

                                If FieldFlag(6) Then
                                    tmpftcode = Mid(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(6))), 1, 4)
                                    ' This runs after the category defaults and the column
                                    ' overrides, so kcodes starting 6341 or 6342 always end with
                                    ' logic 140 in both fields.
                                    If tmpftcode = "6341" Or tmpftcode = "6342" Then
                                        Init.KU_LOGIC = 140
                                        Init.KU_LOGIC2 = 140
                                    End If
                                End If

                                If FieldFlag(2) Then
                                    ' The internal code must be numeric because it is converted to
                                    ' hex for the key.
                                    Init.KU_NCODE = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(2)))
                                    If Not IsNumeric(Init.KU_NCODE) Then
                                        Err_Message_Show(curRow + 1 & "行目の 内部コードの値が不正です。")
                                        MakeLogFile(LOG_FILENAME, curRow + 1 & "行目の 内部コードの値が不正です。")
                                        GoTo CONTINUE_PROCESS_2
                                    End If
                                End If

                                If FieldFlag(4) Then
                                    Init.KU_NAME = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(4)))
                                    ' LenMbcs gives the name length that is checked against the
                                    ' limit. An over-long name sets ErrStr, which is neither shown
                                    ' nor logged here; only the generic message of
                                    ' CONTINUE_PROCESS_2 appears.
                                    nameLen = LenMbcs(Init.KU_NAME)
                                    If nameLen > KU_GTANNI_NUM Then
                                        ErrStr = curRow & "行目のKU_NAMEが50バイトを超えています"
                                        GoTo CONTINUE_PROCESS_2
                                    End If
                                End If
                                If FieldFlag(3) Then
                                    Init.KU_SEQ = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(3)))
                                End If

                                If FieldFlag(5) Then
                                    Init.KU_YOMI = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(5)))
                                End If

                                '厚生コード
                                If FieldFlag(6) Then
                                    ' The kcode is converted to half-width first. Accepted lengths
                                    ' are 0, 6, 7, 9 and 12, or the NOCHANGE marker. Any other
                                    ' length aborts the run.
                                    Init.KU_KCODE = StrConv(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(6))), VbStrConv.Narrow)
                                    If Init.KU_KCODE = NOCHANGE Then
                                    ElseIf Not (Trim(Len(Init.KU_KCODE)) = 12) And Not (Trim(Len(Init.KU_KCODE)) = 0) Then
                                        If Not (Trim(Len(Init.KU_KCODE)) = 7) And Not (Trim(Len(Init.KU_KCODE)) = 9) And Not (Trim(Len(Init.KU_KCODE)) = 6) Then
                                            Err_Message_Show(curRow & "行目の厚生コードの桁数が不正です")
                                            MakeLogFile(LOG_FILENAME, curRow & "行目の厚生コードの桁数が不正です")
                                            GoTo CONTINUE_PROCESS_2
                                        End If
                                    End If
                                End If

                                If FieldFlag(7) Then
                                    iTANNI = 0
                                    CurTanniStr = ""
                                    ' The unit cell is not trimmed, so "錠" and "カプセル" are only
                                    ' mapped when the cell holds exactly that text.
                                    CurTanniStr = UPDAGENTKUMAS.Cells(curRow, FieldPlc(7))
                                    If CurTanniStr = "錠" Then
                                        CurTanniStr = "T"
                                    ElseIf CurTanniStr = "カプセル" Then
                                        CurTanniStr = "C"
                                    End If
                                    If CurTanniStr = NOCHANGE Then
                                        Init.ku_tanni = CurTanniStr
                                    ElseIf CurTanniStr = "" Then
                                        ' A blank unit cell stores the same default unit word used
                                        ' when the sheet has no unit column.
                                        Init.ku_tanni = "0x1300"
                                    ElseIf Mid(CurTanniStr, 1, 2) = "0x" And Len(CurTanniStr) = 6 Then
                                        Init.ku_tanni = CurTanniStr
                                    Else
                                        ' drsutil.DRSGetTanniCode returns a negative value for
                                        ' text it cannot map, and that case is handled just below.
                                        iTANNI = drsutil.DRSGetTanniCode(CurTanniStr)
                                        ' An unknown unit skips the rest of this row's parsing and
                                        ' goes straight to the write loop. There the row is
                                        ' counted as a failure for each target table and is not
                                        ' written.
                                        If iTANNI < 0 Then
                                            Call MakeLogFile(LOG_FILENAME, curRow & "行目 [" & CurTanniStr & "]をDRSの単位コードに変換できませんでした")
                                            bTanniErr = True
                                            GoTo WRITE_KU_RECORD
                                        End If
                                        workStr = Hex(iTANNI)
                                        stadr = Len(workStr)
                                        ' Unit codes are stored as "0x", the unit as two hex
                                        ' digits, then "00". The low byte is left for the MADOKU
                                        ' code. For example code 5 gives "0x0500".
                                        Init.ku_tanni = "0x" & workStr.PadLeft(2, CChar("0")) & "00"
                                    End If

                                    If IsNumeric(Init.ku_tanni) Then
                                        If Init.ku_tanni = "" Or Init.ku_tanni < 0 Then
                                            Err_Message_Show(curRow + 1 & "行目の単位に有効な値がありません。")
                                            MakeLogFile(LOG_FILENAME, curRow + 1 & "行目に有効な単位の値がありません。")
                                            GoTo CONTINUE_PROCESS_2
                                        End If
                                    End If
                                End If

                                If FieldFlag(14) Then
                                    workStr = UPDAGENTKUMAS.Cells(curRow, FieldPlc(14))
                                    stkk1 = 0
                                    ' Combined marks only match with the half-width middle dot
                                    ' "･". Any other text, blank included, leaves the low byte 00.
                                    If Trim(workStr) = "向" Then
                                        stkk1 = 1
                                    ElseIf Trim(workStr) = "ビ" Then
                                        stkk1 = 2
                                    ElseIf Trim(workStr) = "麻" Then
                                        stkk1 = 32
                                    ElseIf Trim(workStr) = "覚" Then
                                        stkk1 = 64
                                    ElseIf Trim(workStr) = "毒" Then
                                        stkk1 = 96
                                    ElseIf Trim(workStr) = "生" Then
                                        stkk1 = 128
                                    ElseIf Trim(workStr) = "劇" Then
                                        stkk1 = 160
                                    ElseIf Trim(workStr.ToLower()) = "向･劇" Then
                                        stkk1 = 161
                                    ElseIf Trim(workStr.ToLower()) = "劇･向" Then
                                        stkk1 = 161
                                    ElseIf Trim(workStr.ToLower()) = "麻･劇" Then
                                        stkk1 = 192
                                    ElseIf Trim(workStr.ToLower()) = "劇･麻" Then
                                        stkk1 = 192
                                    ElseIf Trim(workStr.ToLower()) = "覚･劇" Then
                                        stkk1 = 224
                                    ElseIf Trim(workStr.ToLower()) = "劇･覚" Then
                                        stkk1 = 224
                                    End If
                                    ' Without a unit column, the default unit word is used as the
                                    ' base before the MADOKU byte is added.
                                    If FieldFlag(7) = False Then
                                        Init.ku_tanni = "0x1300"
                                    End If
                                    stadr = Len(Hex(stkk1))
                                    ' Keeps the unit byte (characters 3-4) and replaces the low
                                    ' byte with the MADOKU code. For example unit "0x1300" with 劇
                                    ' (160 = A0) gives "0x13A0". Without a unit column the unit
                                    ' byte defaults to 13.
                                    Init.ku_tanni = "0x" & Mid(Init.ku_tanni, 3, 2) & Hex(stkk1).PadLeft(2, CChar("0"))
                                End If
                                If FieldFlag(8) Then
                                    Init.KU_TEN = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(8)))
                                End If

                                If FieldFlag(17) Then
                                    Init.KU_DAYS = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(17)))
                                End If
                                If FieldFlag(18) Then
                                    Init.KU_VOL = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(18)))
                                End If
                                If FieldFlag(19) Then
                                    Init.KU_CC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(19)))
                                End If
                                If FieldFlag(20) Then
                                    Init.KU_TIMES = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(20)))
                                End If

                                If FieldFlag(KU_GENKA_NUM) Then
                                    Init.KU_GENKA = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_GENKA_NUM)))
                                End If

                                If FieldFlag(10) Then
                                    ' KU_FLAG text is taken as it stands. The HIGHRISK and
                                    ' KOUHATUJOGAI steps below read it as "0x" followed by four
                                    ' hex digits.
                                    Init.ku_flag = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(10)))
                                End If

                                If FieldFlag(34) Then
                                    workStr = UPDAGENTKUMAS.Cells(curRow, FieldPlc(34))
                                    stkk1 = 0
                                    If Trim(workStr) = "ハイリスク薬" Or Trim(workStr.ToLower()) = "1" Or Trim(workStr.ToLower()) = "h" Then
                                        stkk1 = 256
                                    End If

                                    If FieldFlag(10) = False Then
                                        Init.ku_flag = "0x0000"
                                    End If

                                    ' 256 equals &H0100. So "ハイリスク薬", "1" or "h" OR bit 0x0100
                                    ' into the four-digit ku_flag; any other text takes the
                                    ' masking branch. Without a KU_FLAG column the base flag is
                                    ' "0x0000".
                                    If (stkk1 And henkanfunction.Hex2Lng("0x0100")) <> 0 Then
                                        ' For example, with base "0x0004" the mark gives 4 Or 256
                                        ' = 260 (hex 104), written back with four hex digits.
                                        ' Without the mark, 260 And &HFEFF = 4, so the bit is
                                        ' cleared again.
                                        stadr = Len(henkanfunction.Lng2Hex(CLng("&H" & Mid(Init.ku_flag, 3, 4)) Or CLng("&H0100")))
                                        Init.ku_flag = "0x" & henkanfunction.Lng2Hex(CLng("&H" & Mid(Init.ku_flag, 3, 4)) Or CLng("&H0100")).PadLeft(4, CChar("0"))
                                    Else
                                        stadr = Len(henkanfunction.Lng2Hex(CLng("&H" & Mid(Init.ku_flag, 3, 4)) And CLng("&HFEFF")))
                                        Init.ku_flag = "0x" & henkanfunction.Lng2Hex(CLng("&H" & Mid(Init.ku_flag, 3, 4)) And CLng("&HFEFF")).PadLeft(4, CChar("0"))
                                    End If
                                End If

                                If FieldFlag(38) Then
                                    workStr = UPDAGENTKUMAS.Cells(curRow, FieldPlc(38))
                                    stkk1 = 0
                                    If Trim(workStr) = "☆" Or Trim(workStr) = "★" Or Trim(workStr) = "1" Then
                                        stkk1 = 512
                                    End If

                                    If FieldFlag(10) = False And FieldFlag(34) = False Then
                                        Init.ku_flag = "0x0000"
                                    End If

                                    ' 512 equals &H0200, the bit tested here. The base flag is
                                    ' reset to "0x0000" only if neither KU_FLAG nor HIGHRISK was
                                    ' read for this row, so the HIGHRISK bit set just above is
                                    ' kept.
                                    If (stkk1 And henkanfunction.Hex2Lng("0x0200")) <> 0 Then
                                        stadr = Len(henkanfunction.Lng2Hex(CLng("&H" & Mid(Init.ku_flag, 3, 4)) Or CLng("&H0200")))
                                        Init.ku_flag = "0x" & henkanfunction.Lng2Hex(CLng("&H" & Mid(Init.ku_flag, 3, 4)) Or CLng("&H0200")).PadLeft(4, CChar("0"))
                                    Else
                                        stadr = Len(henkanfunction.Lng2Hex(CLng("&H" & Mid(Init.ku_flag, 3, 4)) And CLng("&HFDFF")))
                                        Init.ku_flag = "0x" & henkanfunction.Lng2Hex(CLng("&H" & Mid(Init.ku_flag, 3, 4)) And CLng("&HFDFF")).PadLeft(4, CChar("0"))
                                    End If
                                End If

                                If FieldFlag(11) Then
                                    Init.KU_FLAG2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(11)))
                                End If

                                If FieldFlag(39) Then
                                    workStr = UPDAGENTKUMAS.Cells(curRow, FieldPlc(39))
                                    stkk2 = 0
                                    If Trim(workStr) = "内税" Or Trim(workStr) = "内" Or Trim(workStr) = "1" Then
                                        stkk2 = 134217728
                                    End If

                                    If FieldFlag(11) = False Then
                                        Init.KU_FLAG2 = "0x00000000"
                                    End If

                                    ' 134217728 equals &H08000000, so "内税", "内" or "1" OR that bit
                                    ' into the eight-digit KU_FLAG2. Without a KU_FLAG2 column the
                                    ' base is "0x00000000".
                                    If (stkk2 And henkanfunction.Hex2Lng("0x08000000")) <> 0 Then
                                        stadr = Len(henkanfunction.Lng2Hex(CLng("&H" & Mid(Init.KU_FLAG2, 3, 8)) Or CLng("&H08000000")))
                                        Init.KU_FLAG2 = "0x" & henkanfunction.Lng2Hex(CLng("&H" & Mid(Init.KU_FLAG2, 3, 8)) Or CLng("&H08000000")).PadLeft(8, CChar("0"))
                                    Else
                                        stadr = Len(henkanfunction.Lng2Hex(CLng("&H" & Mid(Init.KU_FLAG2, 3, 8)) And CLng("&HF7FFFFFF")))
                                        Init.KU_FLAG2 = "0x" & henkanfunction.Lng2Hex(CLng("&H" & Mid(Init.KU_FLAG2, 3, 8)) And CLng("&HF7FFFFFF")).PadLeft(8, CChar("0"))
                                    End If
                                End If

                                If FieldFlag(KU_MAKER_NUM) Then
                                    Init.KU_MAKER = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_MAKER_NUM)))
                                End If
                                If FieldFlag(13) Then
                                    Init.KU_DCODE = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(13)))
                                End If

                                ' Cleared for each row so FROM/TO texts from the previous row are
                                ' not reused.
                                ReDim kigen_other_drs(2)
                                ' With FROM/TO columns, KU_KIGEN is taken as raw text (blank gives
                                ' 0) and the FROM/TO texts go to Write_Record unconverted. Without
                                ' them, a date-formatted KIGEN is converted and any other text is
                                ' stored as is.
                                If FieldFlag(15) Then
                                    If FieldFlag(30) Or FieldFlag(31) Then
                                        workStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(15)))
                                        If workStr = "" Then
                                            Init.KU_KIGEN = 0
                                        Else
                                            Init.KU_KIGEN = workStr
                                        End If
                                        If FieldFlag(30) Then
                                            kigen_other_drs(0) = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(30)))
                                        End If
                                        If FieldFlag(31) Then
                                            kigen_other_drs(1) = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(31)))
                                        End If
                                    ElseIf UPDAGENTKUMAS.Cells(curRow, FieldPlc(15)) <> "" Then
                                        workStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(15)))
                                        If isKukigenDateFmt(workStr) Then
                                            ' isKukigenDateFmt decides whether the text is
                                            ' converted with DateToKigen. Any other text is stored
                                            ' unconverted.
                                            Init.KU_KIGEN = henkanfunction.DateToKigen(workStr)
                                        Else
                                            Init.KU_KIGEN = workStr
                                        End If
                                    End If
                                ElseIf FieldFlag(30) Or FieldFlag(31) Then
                                    Init.KU_KIGEN = 0
                                    tmpKigen1 = 0
                                    tmpKigen2 = 0
                                    If FieldFlag(30) Then
                                        If UPDAGENTKUMAS.Cells(curRow, FieldPlc(30)) <> "" Then
                                            workStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(30)))
                                            ' DateToKigen's result goes through CStr and back into
                                            ' a Long, so tmpKigen1 ends up holding the converted
                                            ' number.
                                            tmpKigen1 = CStr(henkanfunction.DateToKigen(workStr))
                                        Else
                                            tmpKigen1 = 0
                                        End If
                                    Else
                                        tmpKigen1 = 0
                                    End If

                                    If FieldFlag(31) Then
                                        If UPDAGENTKUMAS.Cells(curRow, FieldPlc(31)) <> "" Then
                                            workStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(31)))
                                            tmpKigen2 = CStr(henkanfunction.DateToKigen(workStr))
                                        Else
                                            tmpKigen2 = 0
                                        End If
                                    Else
                                        tmpKigen2 = 0
                                    End If
                                    ' FROM goes in the upper 16 bits and TO in the lower 16 bits.
                                    ' For example FROM = 3 and TO = 5 give 3 * 65536 + 5 = 196613.
                                    ' A blank or absent side contributes 0.
                                    Init.KU_KIGEN = tmpKigen1 * 256 * 256 + tmpKigen2
                                End If
                                If FieldFlag(23) Then
                                    Init.KU_CDAYS = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(23)))
                                End If
                                If FieldFlag(24) Then
                                    Init.KU_JNVOL = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(24)))
                                End If
                                If FieldFlag(25) Then
                                    Init.KU_JTVOL = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(25)))
                                End If
                                If FieldFlag(KU_KMAS_NUM) Then
                                    Init.KU_KMAS = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_KMAS_NUM)))
                                ElseIf FieldFlag(36) And FieldFlag(37) Then
                                    ' Each half is padded to four characters so that the split by
                                    ' Mid(...,1,4) and Mid(...,5,4) reads it back correctly. A
                                    ' missing P or N column becomes "0000" in its half. A KU_KMAS
                                    ' column, when present, wins over both.
                                    Init.KU_KMAS = henkanfunction.Lng2Hex0Pad(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(36))), 4) _
                                                 & henkanfunction.Lng2Hex0Pad(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(37))), 4)
                                ElseIf FieldFlag(36) And Not FieldFlag(37) Then
                                    Init.KU_KMAS = henkanfunction.Lng2Hex0Pad(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(36))), 4) & "0000"
                                ElseIf Not FieldFlag(36) And FieldFlag(37) Then
                                    Init.KU_KMAS = "0000" & henkanfunction.Lng2Hex0Pad(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(37))), 4)
                                End If

                                If FieldFlag(27) Then
                                    Init.KU_GCODE = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(27)))
                                End If
                                If FieldFlag(KU_MKUBUN_NUM) Then
                                    Init.KU_MKUBUN = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_MKUBUN_NUM)))
                                End If
                                If FieldFlag(29) Then
                                    Init.KU_DENCD = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(29)))
                                End If

                                If FieldFlag(16) Then
                                    workStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(16)))
                                    If FieldFlag(35) Then
                                        genericStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(35)))
                                    Else
                                        genericStr = ""
                                    End If

                                    ' A generic-name mark (般 or 一般) adds 0x80 to the category
                                    ' code. For example 後発 alone gives 0x02, and 後発 with 般 gives
                                    ' 0x82. Any unrecognised kind still gets 0x80 when marked
                                    ' generic. NOCHANGE in either column is only honoured when the
                                    ' row is not marked generic.
                                    If genericStr = "般" Or genericStr = "一般" Then
                                        If workStr = "先発品" Or workStr = "先発" Then
                                            Init.KU_ZORO = "0x81"
                                        ElseIf workStr = "後発品" Or workStr = "後発" Then
                                            Init.KU_ZORO = "0x82"
                                        ElseIf workStr = "局方品" Or workStr = "局方" Then
                                            Init.KU_ZORO = "0x83"
                                        ElseIf workStr = "その他" Then
                                            Init.KU_ZORO = "0x84"
                                        Else
                                            Init.KU_ZORO = "0x80"
                                        End If
                                    ElseIf workStr = NOCHANGE Or genericStr = NOCHANGE Then
                                        Init.KU_ZORO = NOCHANGE
                                    ElseIf workStr = "先発品" Or workStr = "先発" Then
                                        Init.KU_ZORO = "0x01"
                                    ElseIf workStr = "後発品" Or workStr = "後発" Then
                                        Init.KU_ZORO = "0x02"
                                    ElseIf workStr = "局方品" Or workStr = "局方" Then
                                        Init.KU_ZORO = "0x03"
                                    ElseIf workStr = "その他" Then
                                        Init.KU_ZORO = "0x04"
                                    Else
                                        Init.KU_ZORO = "0x00"
                                    End If
                                ElseIf FieldFlag(35) Then
                                    genericStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(35)))
                                    If genericStr = NOCHANGE Then
                                        Init.KU_ZORO = NOCHANGE
                                    ElseIf genericStr = "般" Or genericStr = "一般" Then
                                        Init.KU_ZORO = "0x80"
                                    Else
                                        Init.KU_ZORO = "0x00"
                                    End If
                                End If
                                noSenpatsuStr = ""
                                If FieldFlag(41) Then
                                    noSenpatsuStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(41)))
                                    If noSenpatsuStr = "1" Or noSenpatsuStr = "○" Then
                                        ' NOSENPATSU sets bit 0x40 for "1" or "○" and clears it
                                        ' for any other text. It works on whatever KU_ZORO already
                                        ' holds, so it must run after the ZORO/GENERIC mapping.
                                        Init.KU_ZORO = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(Init.KU_ZORO) Or henkanfunction.Hex2Lng("0x40"), 2)
                                    Else
                                        Init.KU_ZORO = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(Init.KU_ZORO) And henkanfunction.Hex2Lng("0xBF"), 2)
                                    End If
                                End If

                                ippanmeiStr = ""
                                If FieldFlag(42) Then
                                    ippanmeiStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(42)))
                                    ' "加算1" sets both 0x40 and 0x80. The "加算1,2" forms clear 0x40
                                    ' and set 0x80. This runs after NOSENPATSU, so these two cases
                                    ' override its 0x40 choice. Any other text leaves KU_ZORO
                                    ' unchanged.
                                    If ippanmeiStr = "加算1" Or ippanmeiStr = "1" Then
                                        Init.KU_ZORO = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(Init.KU_ZORO) Or henkanfunction.Hex2Lng("0x40"), 2)
                                        Init.KU_ZORO = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(Init.KU_ZORO) Or henkanfunction.Hex2Lng("0x80"), 2)
                                    ElseIf ippanmeiStr = "加算1,2" Or ippanmeiStr = "加算12" Or ippanmeiStr = "1,2" Or ippanmeiStr = "12" Then
                                        Init.KU_ZORO = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(Init.KU_ZORO) And henkanfunction.Hex2Lng("0xBF"), 2)
                                        Init.KU_ZORO = "0x" & henkanfunction.Lng2Hex0Pad(henkanfunction.Hex2Lng(Init.KU_ZORO) Or henkanfunction.Hex2Lng("0x80"), 2)
                                    End If
                                End If

                                If FieldFlag(40) Then
                                    workStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(40)))
                                    ' Compared numerically, so a cell holding 1 sets the force
                                    ' flag and any other number, text or a blank clears it.
                                    If Val(workStr) = 1 Then
                                        Init.KU_FLAG_FORCE = True
                                    Else
                                        Init.KU_FLAG_FORCE = False
                                    End If
                                End If

                                ' For LC4 tables the GLC columns are combined into the logic
                                ' fields by GetLogicFieldStr. NOCHANGE in either the plain or the
                                ' GLC column wins.
                                If IsLC4(1) Then
                                    If FieldFlag(9) Then
                                        If Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9))) = NOCHANGE Then
                                            Init.KU_LOGIC = NOCHANGE
                                        ElseIf Len(Init.KU_LOGIC) = 0 Then
                                            Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                        End If
                                        If FieldFlag(32) Then
                                            tmpStr1 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(32)))
                                            If tmpStr1 = NOCHANGE Then
                                                Init.KU_LOGIC = NOCHANGE
                                            ElseIf Len(tmpStr1) > 0 Then
                                                Init.KU_LOGIC = GetLogicFieldStr(tmpStr1, Init.KU_LOGIC, 4)
                                            End If
                                        End If
                                    End If

                                    If FieldFlag(12) Then
                                        If Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12))) = NOCHANGE Then
                                            Init.KU_LOGIC2 = NOCHANGE
                                        ElseIf Len(Init.KU_LOGIC2) = 0 Then
                                            Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                        End If
                                        If FieldFlag(33) Then
                                            tmpStr1 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(33)))
                                            If tmpStr1 = NOCHANGE Then
                                                Init.KU_LOGIC2 = NOCHANGE
                                            ElseIf Len(tmpStr1) > 0 Then
                                                Init.KU_LOGIC2 = GetLogicFieldStr(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(33))), Init.KU_LOGIC2, 4)
                                            End If
                                        End If
                                    End If
                                End If

                                ' A unit error jumps past this line to WRITE_KU_RECORD, so
                                ' Init.Record is not rebuilt for that row.
                                Init.Record = Make_dbSet(Init, j6, FieldFlag)
WRITE_KU_RECORD:
                                For tmp_rwcnt = 1 To 2
                                    If tYakkaFlag(tmp_rwcnt) = 1 Then
                                        If bTanniErr Then
                                            write_error_1 = True
                                            ' Unit failures are counted by transaction. Append
                                            ' counts only on the full master, while update, KIGEN
                                            ' update and logic update count on each target table.
                                            ' Delete and recovery rows mark the sheet failed but
                                            ' add no count.
                                            If j6 = 1 And tmp_rwcnt = 1 Then
                                                TempExecCount2(tmp_rwcnt, 1) = TempExecCount2(tmp_rwcnt, 1) + 1
                                            ElseIf j6 = 2 Or j6 = 4 Or j6 = 5 Then
                                                TempExecCount2(tmp_rwcnt, 2) = TempExecCount2(tmp_rwcnt, 2) + 1
                                            End If
                                            MakeLogFile(LOG_FILENAME, curRow & "行の単位を単位コードに変換できませんでした。")
                                        Else
                                            ' The record key is the hex category id followed by
                                            ' the internal code as at least four uppercase hex
                                            ' digits. For example id "0x96" with KU_NCODE 300
                                            ' gives "0x96012C". A code above 65535 yields more
                                            ' than four digits.
                                            workStr = Hex(Init.KU_NCODE)
                                            stadr = 0
                                            stadr = Len(workStr)
                                            workStr = workStr.PadLeft(4, CChar("0"))
                                            ' Init.ku_id is already "0x" plus lowercase hex, while
                                            ' Hex gives uppercase digits for KU_NCODE, so a key
                                            ' can mix cases. For example, category 161 with code
                                            ' 300 gives "0xa1012C".
                                            kk_temp = Trim(Init.ku_id) & workStr
                                            If FieldFlag(3) Then
                                                ' The sequence is appended as at least two hex
                                                ' digits. For example KU_SEQ 5 gives key & "05".
                                                ' kk_tempSeq is only rebuilt when a KU_SEQ column
                                                ' exists; otherwise it keeps its earlier value.
                                                seqHex = Hex(Init.KU_SEQ).PadLeft(2, CChar("0"))
                                                kk_tempSeq = kk_temp & Trim(seqHex)
                                            End If
                                            kk_temp2 = Init.Record

                                            ' On these sheets an existing record under the
                                            ' three-part key prefix that has the KU_KIGEN value
                                            ' checked below counts as added, and no write takes
                                            ' place.
                                            If sh(i) = "20061229_2r" Or sh(i) = "20061229_3" Or sh(i) = "20070914" Then
                                                ' The scan selects the records that match the key,
                                                ' moves to the first one and reads each record's
                                                ' fields with GetFields. GetMasterTagData then pulls
                                                ' out the KU_KIGEN text for the comparison.
                                                setKeyRet = obj(tmp_rwcnt).setkeyvalueandkeylength(kk_temp, 3)
                                                selCount = obj(tmp_rwcnt).[Select](1)
                                                moveRet = obj(tmp_rwcnt).MoveTop()
                                                For recIdx = 1 To selCount
                                                    fieldsStr = obj(tmp_rwcnt).GetFields()
                                                    Select Case SheetName
                                                        Case "20061229_2r", "20061229_3"
                                                            If Trim(GetMasterTagData("getstr", fieldsStr, "KU_KIGEN", 1)) = "2416481016" Then
                                                                res = 1
                                                                GoTo COUNT_WRITE_RESULT
                                                            End If
                                                        Case "20070914"
                                                            If Trim(GetMasterTagData("getstr", fieldsStr, "KU_KIGEN", 1)) = "2517145840" Then
                                                                res = 1
                                                                GoTo COUNT_WRITE_RESULT
                                                            End If
                                                    End Select
                                                    moveNextRet = obj(tmp_rwcnt).MoveNext()
                                                Next
                                            End If
                                            curSHEETNAME = sh(i)

                                            ' Write_Record receives the key, the record text, the
                                            ' worksheet row (hh + Name_Col, equal to curRow), the
                                            ' table index and the force flag, and it returns one
                                            ' of the codes listed below.
                                            res = Write_Record(j6, obj(tmp_rwcnt), kk_temp, kk_temp2, hh + Name_Col, FieldFlag, kk_tempSeq, tmp_rwcnt, kigen_other_drs, Init.KU_FLAG_FORCE)
                                            If res = -5 Then
                                                GoTo TIMEOUTMSG
                                            End If
' Write_Record codes: 1 added, 2 updated, 3 deleted, 4 repaired (counted in column 6), -1/-2/-3
' failed add/update/delete, 0 record not found, -5 timeout.
COUNT_WRITE_RESULT:
                                            If res = 1 Then
                                                TempExecCount1(tmp_rwcnt, 1) = TempExecCount1(tmp_rwcnt, 1) + 1
                                            ElseIf res = 2 Then
                                                TempExecCount1(tmp_rwcnt, 2) = TempExecCount1(tmp_rwcnt, 2) + 1
                                            ElseIf res = -1 Then
                                                write_error_1 = True
                                                MakeLogFile(LOG_FILENAME, curRow + 1 & "行をマスタに書き込めませんでした。")
                                                TempExecCount2(tmp_rwcnt, 1) = TempExecCount2(tmp_rwcnt, 1) + 1
                                            ElseIf res = -2 Then
                                                MakeLogFile(LOG_FILENAME, curRow + 1 & "行をマスタに書き込めませんでした。")

                                                '暫定処置
                                                'WRITE_RECORDの中で更新の場合にレコードがみつからない場合を許容する
                                                If SheetName = "20100314" Or SheetName = "20100314_2" Or SheetName = "20100314_3" Then
                                                    GoTo SKIP_COUNT
                                                End If
                                                If SheetName = "20120319" Or SheetName = "20120319_2" Or SheetName = "20120321" Then
                                                    GoTo SKIP_COUNT
                                                End If
                                                write_error_1 = True
                                                TempExecCount2(tmp_rwcnt, 2) = TempExecCount2(tmp_rwcnt, 2) + 1
                                            ElseIf res = 3 Then
                                                TempExecCount1(tmp_rwcnt, 3) = TempExecCount1(tmp_rwcnt, 3) + 1
                                            ElseIf res = -3 Then
                                                write_error_1 = True
                                                MakeLogFile(LOG_FILENAME, curRow + 1 & "行をマスタから削除できませんでした。")
                                                TempExecCount2(tmp_rwcnt, 3) = TempExecCount2(tmp_rwcnt, 3) + 1
                                            ElseIf res = 4 Then
                                                TempExecCount1(tmp_rwcnt, 6) = TempExecCount1(tmp_rwcnt, 6) + 1
                                            ElseIf res = 0 Then
                                                ' A missing record marks the sheet failed only for
                                                ' the full master (table 1) and only outside the
                                                ' listed sheet names. The small master's miss is
                                                ' counted but never fails the sheet.
                                                If tmp_rwcnt = 1 Then
                                                    If Not SheetName = "20060325_2" And Not SheetName = "20060415" And _
                                                       Not SheetName = "20080315" And Not SheetName = "20100314" And _
                                                       Not SheetName = "20100314_2" And Not SheetName = "20100314_3" And _
                                                       Not SheetName = "20120319" And Not SheetName = "20120319_2" And _
                                                       Not SheetName = "20120321" And Not SheetName = "20120525_7" Then
                                                        write_error_1 = True
                                                    End If
                                                    MakeLogFile(LOG_FILENAME, curRow + 1 & "行のデータが全件マスターに無く、更新できませんでした。")
                                                End If

                                                ' A missing record on append is counted only for the
                                                ' full master. Update, KIGEN update and logic update
                                                ' misses are counted further down, also for the full
                                                ' master only, after the sheet-specific tests.
                                                If j6 = 1 And tmp_rwcnt = 1 Then
                                                    NoDataCount(tmp_rwcnt, 1) = NoDataCount(tmp_rwcnt, 1) + 1
                                                ElseIf j6 = 2 Or j6 = 4 Or j6 = 5 Then
                                                    ' Each of these sheet-specific tests jumps to
                                                    ' SKIP_COUNT, which leaves NoDataCount unchanged for
                                                    ' that row.
                                                    If SheetName = "20060325_2" And (Not curRow = 9 Or Not curRow = 10 Or Not curRow = 11) Then
                                                        GoTo SKIP_COUNT
                                                    End If
                                                    If SheetName = "20100314" And (Not curRow = KU_KIKAKUC_NUM Or Not curRow = 101 Or Not curRow = 102 Or _
                                                       Not curRow = 137 Or Not curRow = 142 Or Not curRow = 181 Or Not curRow = 183 Or _
                                                       Not curRow = 188 Or Not curRow = 189 Or Not curRow = 191 Or Not curRow = 278 Or _
                                                       Not curRow = 295 Or Not curRow = 296 Or Not curRow = 297) Then
                                                        GoTo SKIP_COUNT
                                                    End If
                                                    If SheetName = "20100314_2" And (Not curRow = 33 Or Not curRow = 34 Or Not curRow = 95 Or _
                                                       Not curRow = 96 Or Not curRow = 248 Or Not curRow = 288 Or Not curRow = 303 Or _
                                                       Not curRow = 336 Or Not curRow = 370 Or Not curRow = 400 Or Not curRow = 429 Or _
                                                       Not curRow = 437 Or Not curRow = 476 Or Not curRow = 527 Or Not curRow = 529 Or _
                                                       Not curRow = 554 Or Not curRow = 574 Or Not curRow = 575 Or Not curRow = 597 Or _
                                                       Not curRow = 608 Or Not curRow = 989 Or Not curRow = 995 Or Not curRow = 1008 Or _
                                                       Not curRow = 1009 Or Not curRow = 1036 Or Not curRow = 1059 Or Not curRow = 1072 Or _
                                                       Not curRow = 1073 Or Not curRow = 1119 Or Not curRow = 1121 Or Not curRow = 1177 Or _
                                                       Not curRow = 1178 Or Not curRow = 1179 Or Not curRow = 1180 Or Not curRow = 1223 Or _
                                                       Not curRow = 1277 Or Not curRow = 1278 Or Not curRow = 1287 Or Not curRow = 1300 Or _
                                                       Not curRow = 1301 Or Not curRow = 1368 Or Not curRow = 1461 Or Not curRow = 1472 Or _
                                                       Not curRow = 1500 Or Not curRow = 1501 Or Not curRow = 1503 Or Not curRow = 1504 Or _
                                                       Not curRow = 1568 Or Not curRow = 1559 Or Not curRow = 1560 Or Not curRow = 1561 Or _
                                                       Not curRow = 1562 Or Not curRow = 1582 Or Not curRow = 1583 Or Not curRow = 1623 Or _
                                                       Not curRow = 1689 Or Not curRow = 1715 Or Not curRow = 1721) Then
                                                        GoTo SKIP_COUNT
                                                    End If
                                                    If SheetName = "20100314_3" And (Not curRow = 265 Or Not curRow = 424 Or Not curRow = 425 Or _
                                                       Not curRow = 427 Or Not curRow = 755 Or Not curRow = 837 Or Not curRow = 838) Then
                                                        GoTo SKIP_COUNT
                                                    End If
                                                    If SheetName = "20120319" Then
                                                        GoTo SKIP_COUNT
                                                    End If
                                                    If SheetName = "20120319_2" Then
                                                        GoTo SKIP_COUNT
                                                    End If
                                                    If SheetName = "20120321" Then
                                                        GoTo SKIP_COUNT
                                                    End If
                                                    ' On this sheet only worksheet row 91 goes to
                                                    ' SKIP_COUNT.
                                                    If SheetName = "20160414_2" And curRow = 91 Then
                                                        GoTo SKIP_COUNT
                                                    End If
                                                    If tmp_rwcnt = 1 Then
                                                        NoDataCount(tmp_rwcnt, 2) = NoDataCount(tmp_rwcnt, 2) + 1
                                                    End If
                                                End If
                                            End If
SKIP_COUNT:
                                            ' The six ids compared here are categories 150, 151,
                                            ' 153, 160, 161 and 165 after the lowercase hex
                                            ' conversion above. Category 159 and custom ids never
                                            ' qualify. And binds tighter than Or, so the last
                                            ' group reads as (KIGEN not NOCHANGE and not "0") or a
                                            ' FROM/TO column exists or KU_KMAS is set. When ekk
                                            ' becomes 1, the extension block below also runs for
                                            ' this row, even on a sheet that targets only the
                                            ' plain tables.
                                            If bNewEXYA And _
                                               (Init.ku_id = "0x96" Or _
                                                Init.ku_id = "0x97" Or _
                                                Init.ku_id = "0x99" Or _
                                                Init.ku_id = "0xa0" Or _
                                                Init.ku_id = "0xa1" Or _
                                                Init.ku_id = "0xa5") And _
                                               (Not Init.KU_KIGEN = NOCHANGE And Not Init.KU_KIGEN = "0" Or _
                                                FieldFlag(30) Or FieldFlag(31) Or Not Init.KU_KMAS = "") Then
                                                ekk = 1
                                                If Init.KU_KMAS <> "" Then
                                                    ' KU_KMAS holds two four-character hex halves. For
                                                    ' example "000A0014" gives KU_NCODEP = 10 and
                                                    ' KU_NCODEN = 20. This split must stay in step with
                                                    ' how KU_KMAS is assembled from the P and N columns.
                                                    Init.KU_NCODEP = CLng("&H" & Mid(Init.KU_KMAS, 1, 4))
                                                    Init.KU_NCODEN = CLng("&H" & Mid(Init.KU_KMAS, 5, 4))
                                                End If
                                            End If
                                        End If
                                    End If
                                Next tmp_rwcnt
                                ' Cleared for each row so a unit failure does not carry into the
                                ' next row.
                                bTanniErr = False
                            End If

                            ' tmp_rwcnt is set to 3 so that the counters and IsLC4 below address
                            ' the logic table.
                            If tYakkaFlag(3) = 1 Then
                                tmp_rwcnt = 3
                                Init.TABANELC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(TABANELC_NUM)))
                                ' Both logic codes must be numeric, because TABANELC becomes the
                                ' hex key and LOGIC is passed to the writer.
                                If Not IsNumeric(Init.TABANELC) Then
                                    Err_Message_Show(curRow + 1 & "行目の 束ね論理コードの値が不正です。")
                                    MakeLogFile(LOG_FILENAME, curRow + 1 & "行目の 束ね論理コードの値が不正です。")
                                    GoTo CONTINUE_PROCESS_2
                                End If
                                Init.logic = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(LOGIC_NUM)))
                                If Not IsNumeric(Init.logic) Then
                                    Err_Message_Show(curRow + 1 & "行目の 個別論理コードの値が不正です。")
                                    MakeLogFile(LOG_FILENAME, curRow + 1 & "行目の 個別論理コードの値が不正です。")
                                    GoTo CONTINUE_PROCESS_2
                                End If
                                If IsLC4(tmp_rwcnt) Then
                                    If FieldFlag(TABANELC_GLC_NUM) Then
                                        tmpStr1 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(TABANELC_GLC_NUM)))
                                        If Len(tmpStr1) > 0 Then
                                            Init.TABANELC = GetLogicFieldStr(tmpStr1, Init.TABANELC, 4)
                                        End If
                                    End If
                                    If FieldFlag(LOGIC_GLC_NUM) Then
                                        tmpStr1 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(LOGIC_GLC_NUM)))
                                        If Len(tmpStr1) > 0 Then
                                            Init.logic = GetLogicFieldStr(tmpStr1, Init.logic, 4)
                                        End If
                                    End If
                                End If
                                Init.Record = Make_logic_dbSet(Init, j6, FieldFlag)

                                ' The logic key is TABANELC as hex: eight digits for LC4 tables,
                                ' four otherwise. For example 255 gives "0x000000FF" or "0x00FF".
                                workStr = Hex(Init.TABANELC)
                                stadr = 0
                                stadr = Len(workStr)
                                If IsLC4(3) Then
                                    tmpKusuriDbf_2 = "0x" & workStr.PadLeft(8, CChar("0"))
                                Else
                                    tmpKusuriDbf_2 = "0x" & workStr.PadLeft(4, CChar("0"))
                                End If

                                kk_temp2 = Init.Record
                                ' Write_Record_Logic receives the TABANELC key and the logic code
                                ' separately from the record text.
                                res = Write_Record_Logic(j6, obj(3), tmpKusuriDbf_2, Init.logic, kk_temp2, hh + Name_Col, FieldFlag)
                                If res = -5 Then
                                    GoTo TIMEOUTMSG
                                End If

                                ' Only add and delete results are counted for the logic table. The
                                ' all-clear test at the end looks only at its add failures and add
                                ' misses.
                                If res = 1 Then
                                    TempExecCount1(tmp_rwcnt, 1) = TempExecCount1(tmp_rwcnt, 1) + 1
                                ElseIf res = -1 Then
                                    write_error_1 = True
                                    MakeLogFile(LOG_FILENAME, curRow + 1 & "行をマスタに書き込めませんでした。")
                                    TempExecCount2(tmp_rwcnt, 1) = TempExecCount2(tmp_rwcnt, 1) + 1
                                ElseIf res = 3 Then
                                    TempExecCount1(tmp_rwcnt, 3) = TempExecCount1(tmp_rwcnt, 3) + 1
                                ElseIf res = -3 Then
                                    write_error_1 = True
                                    MakeLogFile(LOG_FILENAME, curRow + 1 & "行をマスタから削除できませんでした。")
                                    TempExecCount2(tmp_rwcnt, 3) = TempExecCount2(tmp_rwcnt, 3) + 1
                                ElseIf res = 0 Then
                                    ' A missing logic record is counted as missing only for append
                                    ' and delete. For other transactions it is logged only.
                                    MakeLogFile(LOG_FILENAME, curRow + 1 & "行のデータが論理マスターに無く、削除できませんでした。")
                                    If j6 = 1 Then
                                        NoDataCount(tmp_rwcnt, 1) = NoDataCount(tmp_rwcnt, 1) + 1
                                    End If
                                    If j6 = 3 Then
                                        NoDataCount(tmp_rwcnt, 3) = NoDataCount(tmp_rwcnt, 3) + 1
                                    End If
                                End If
                            End If

                            ' This block runs for extension sheets and for rows marked by ekk. It
                            ' parses the category and internal code again because an
                            ' extension-only sheet never ran the plain block. For rows marked by
                            ' ekk, it reads the same cells a second time.
                            If tYakkaFlag(4) = 1 Or tYakkaFlag(5) = 1 Or tYakkaFlag(6) = 1 Or ekk = 1 Then
                                If FieldFlag(1) Then
                                    bunruiStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(1)))
                                    If (Trim(bunruiStr) = "内服薬") Or (Trim(bunruiStr) = "150") Then
                                        Init.ku_id = 150
                                        Init.KU_LOGIC = 134
                                        Init.KU_LOGIC2 = 134
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf (Trim(bunruiStr) = "外用薬") Or (Trim(bunruiStr) = "151") Then
                                        Init.ku_id = 151
                                        Init.KU_LOGIC = 135
                                        Init.KU_LOGIC2 = 135
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf (Trim(bunruiStr) = "注射薬") Or (Trim(bunruiStr) = "153") Then
                                        Init.ku_id = 153
                                        Init.KU_LOGIC = 137
                                        Init.KU_LOGIC2 = 137
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf (Trim(bunruiStr) = "造影剤") Or (Trim(bunruiStr) = "160") Then
                                        Init.ku_id = 160
                                        Init.KU_LOGIC = 144
                                        Init.KU_LOGIC2 = 144
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf (Trim(bunruiStr) = "造影補助剤") Or (Trim(bunruiStr) = "161") Then
                                        Init.ku_id = 161
                                        Init.KU_LOGIC = 145
                                        Init.KU_LOGIC2 = 145
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf (Trim(bunruiStr) = "特定検査薬") Or (Trim(bunruiStr) = "165") Then
                                        Init.ku_id = 165
                                        Init.KU_LOGIC = 149
                                        Init.KU_LOGIC2 = 149
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf (Trim(bunruiStr) = "特定治療材料") Or (Trim(bunruiStr) = "159") Then
                                        Init.ku_id = 159
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    ElseIf Trim(bunruiStr) <> "" Then
                                        Init.ku_id = Trim(bunruiStr)
                                        If FieldFlag(9) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))) > 0 Then
                                                Init.KU_LOGIC = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(9)))
                                            End If
                                        End If
                                        If FieldFlag(12) Then
                                            If Len(Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))) > 0 Then
                                                Init.KU_LOGIC2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(12)))
                                            End If
                                        End If
                                    Else
                                        ' This is the same abort as the plain category check: the
                                        ' run ends and the sheet is not logged as applied.
                                        Err_Message_Show(curRow + 1 & "行目の分類コードの列に不正な値があります")
                                        MakeLogFile(LOG_FILENAME, curRow + 1 & "行目の分類の値が不正です。")
                                        GoTo CONTINUE_PROCESS_2
                                    End If

                                    workStr = StrConv(Hex(Init.ku_id), VbStrConv.Lowercase)
                                    stadr = 0
                                    stadr = Len(workStr)
                                    Init.ku_id = "0x" & workStr.PadLeft(2, CChar("0"))
                                End If

                                If FieldFlag(2) Then
                                    Init.KU_NCODE = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(2)))
                                    If Not IsNumeric(Init.KU_NCODE) Then
                                        Err_Message_Show(curRow + 1 & "行目の 内部コードの値が不正です。")
                                        MakeLogFile(LOG_FILENAME, curRow + 1 & "行目の 内部コードの値が不正です。")
                                        GoTo CONTINUE_PROCESS_2
                                    End If
                                End If
                                If FieldFlag(3) Then
                                    Init.KU_SEQ = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(3)))
                                End If
                                If FieldFlag(KU_SEIBUN_NUM) Then
                                    Init.KU_SEIBUN = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_SEIBUN_NUM)))
                                End If
                                ' Rows that reach this block only through ekk skip the unit and
                                ' KIKAKUC columns, so those values are not written to the
                                ' extension tables for them.
                                If FieldFlag(KU_STANNI_NUM) And ekk = 0 Then
                                    iTANNI = 0
                                    CurTanniStr = ""
                                    CurTanniStr = UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_STANNI_NUM))
                                    If CurTanniStr = "錠" Then
                                        CurTanniStr = "T"
                                    ElseIf CurTanniStr = "カプセル" Then
                                        CurTanniStr = "C"
                                    End If

                                    ' An empty KU_STANNI cell stores "0x00". Otherwise the code
                                    ' becomes one hex byte, for example code 5 gives "0x05", with
                                    ' no MADOKU byte as in the plain unit word.
                                    If CurTanniStr = "" Then
                                        Init.KU_STANNI = "0x00"
                                    Else
                                        iTANNI = drsutil.DRSGetTanniCode(CurTanniStr)
                                        If iTANNI < 0 Then
                                            Call MakeLogFile(LOG_FILENAME, curRow + 1 & "行目 [" & CurTanniStr & "]をDRSの単位コードに変換できませんでした")
                                            bTanniErrEx = True
                                            GoTo WRITE_EXYA_RECORD
                                        End If
                                        workStr = Hex(iTANNI)
                                        stadr = Len(workStr)
                                        Init.KU_STANNI = "0x" & workStr.PadLeft(2, CChar("0"))
                                    End If
                                    If IsNumeric(Init.KU_STANNI) Then
                                        If Init.KU_STANNI = "" Or Init.KU_STANNI < 0 Then
                                            Err_Message_Show(curRow + 1 & "行目の単位に有効な値がありません。")
                                            MakeLogFile(LOG_FILENAME, curRow + 1 & "行目に有効な単位の値がありません。")
                                            GoTo CONTINUE_PROCESS_2
                                        End If
                                    End If
                                End If
                                If FieldFlag(KU_GROSS_NUM) Then
                                    Init.KU_GROSS = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_GROSS_NUM)))
                                End If
                                If FieldFlag(KU_GTANNI_NUM) Then
                                    iTANNI = 0
                                    CurTanniStr = ""
                                    CurTanniStr = UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_GTANNI_NUM))
                                    If CurTanniStr = "錠" Then
                                        CurTanniStr = "T"
                                    ElseIf CurTanniStr = "カプセル" Then
                                        CurTanniStr = "C"
                                    End If

                                    ' KU_GTANNI follows the same rules as KU_STANNI, but it is
                                    ' also parsed for rows that arrive through ekk.
                                    If CurTanniStr = "" Then
                                        Init.KU_GTANNI = "0x00"
                                    Else
                                        iTANNI = drsutil.DRSGetTanniCode(CurTanniStr)
                                        If iTANNI < 0 Then
                                            Call MakeLogFile(LOG_FILENAME, curRow + 1 & "行目 [" & CurTanniStr & "]をDRSの単位コードに変換できませんでした")
                                            bTanniErrEx = True
                                            GoTo WRITE_EXYA_RECORD
                                        End If
                                        workStr = Hex(iTANNI)
                                        stadr = Len(workStr)
                                        Init.KU_GTANNI = "0x" & workStr.PadLeft(2, CChar("0"))
                                    End If
                                    If IsNumeric(Init.KU_GTANNI) Then
                                        If Init.KU_GTANNI = "" Or Init.KU_GTANNI < 0 Then
                                            Err_Message_Show(curRow + 1 & "行目の単位に有効な値がありません。")
                                            MakeLogFile(LOG_FILENAME, curRow + 1 & "行目に有効な単位の値がありません。")
                                            GoTo CONTINUE_PROCESS_2
                                        End If
                                    End If
                                End If
                                If FieldFlag(KU_KIKAKUS_NUM) Then
                                    Init.KU_KIKAKUS = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_KIKAKUS_NUM)))
                                End If
                                'KU_KIKAKUC
                                If FieldFlag(KU_KIKAKUC_NUM) And ekk = 0 Then
                                    bValidKu_kikakuc = False
                                    kikakucStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_KIKAKUC_NUM)))

                                    If kikakucStr = "" Or kikakucStr = "0" Then
                                        Init.KU_KIKAKUC = "0x00"
                                        bValidKu_kikakuc = True
                                    End If
                                    ' KIKAKUC must be blank, "0", or "0x" plus two hex digits.
                                    ' Anything else aborts the run.
                                    If Len(kikakucStr) = 4 And InStr(kikakucStr, "0x") = 1 Then
                                        If IsNumeric("&H" & Mid(kikakucStr, 3, 2)) Then
                                            Init.KU_KIKAKUC = kikakucStr
                                            bValidKu_kikakuc = True
                                        End If
                                    End If
                                    If Not bValidKu_kikakuc Then
                                        Err_Message_Show(curRow + 1 & "行目のKIKAKUCに有効な値がありません。")
                                        MakeLogFile(LOG_FILENAME, curRow + 1 & "行目に有効なKIKAKUCの値がありません。")
                                        GoTo CONTINUE_PROCESS_2
                                    End If
                                End If
                                chkkigen = False
                                ' NCODEP/NCODEN and KIGEN columns need the new extension layout.
                                ' Without it the rest of the sheet is abandoned at NEXTSHEET: rows
                                ' already written stay, but the sheet is not logged as applied.
                                If FieldFlag(KU_NCODEP_NUM) Then
                                    If Not bNewEXYA Then
                                        GoTo NEXTSHEET
                                    End If
                                    Init.KU_NCODEP = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_NCODEP_NUM)))
                                    If Not IsNumeric(Init.KU_NCODEP) Then
                                        Err_Message_Show(curRow & "行目の KU_NCODEPの値が不正です。")
                                        MakeLogFile(LOG_FILENAME, curRow & "行目の KU_NCODEPの値が不正です。")
                                        ' err_coloring2 receives the row and the column of the
                                        ' rejected cell before the run ends.
                                        err_coloring2(curRow, FieldPlc(KU_NCODEP_NUM))
                                        GoTo CONTINUE_PROCESS_2
                                    End If
                                End If
                                If FieldFlag(KU_NCODEN_NUM) Then
                                    If Not bNewEXYA Then
                                        GoTo NEXTSHEET
                                    End If
                                    Init.KU_NCODEN = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_NCODEN_NUM)))
                                    If Not IsNumeric(Init.KU_NCODEN) Then
                                        Err_Message_Show(curRow & "行目の KU_NCODENの値が不正です。")
                                        MakeLogFile(LOG_FILENAME, curRow & "行目の KU_NCODENの値が不正です。")
                                        err_coloring2(curRow, FieldPlc(KU_NCODEN_NUM))
                                        GoTo CONTINUE_PROCESS_2
                                    End If
                                End If
                                If FieldFlag(KU_FULLNAM_NUM) Then
                                    Init.KU_FULLNAM = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_FULLNAM_NUM)))
                                End If
                                If FieldFlag(KU_FULLNA2_NUM) Then
                                    Init.KU_FULLNA2 = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(KU_FULLNA2_NUM)))
                                End If

                                ' Cleared for each row, so FROM/TO text from the plain block or
                                ' from the previous row is not reused.
                                ReDim kigen_other_drs(2)
                                If FieldFlag(15) Then
                                    chkkigen = True
                                    If Not bNewEXYA Then
                                        GoTo NEXTSHEET
                                    End If
                                    If FieldFlag(30) Or FieldFlag(31) Then
                                        workStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(15)))
                                        If workStr = "" Then
                                            Init.KU_KIGEN = 0
                                        Else
                                            Init.KU_KIGEN = workStr
                                        End If
                                        If FieldFlag(30) Then
                                            kigen_other_drs(0) = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(30)))
                                        End If
                                        If FieldFlag(31) Then
                                            kigen_other_drs(1) = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(31)))
                                        End If
                                    ElseIf UPDAGENTKUMAS.Cells(curRow, FieldPlc(15)) <> "" Then
                                        workStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(15)))
                                        If isKukigenDateFmt(workStr) Then
                                            Init.KU_KIGEN = henkanfunction.DateToKigen(workStr)
                                        Else
                                            Init.KU_KIGEN = workStr
                                        End If
                                    End If
                                ElseIf FieldFlag(30) Or FieldFlag(31) Then
                                    chkkigen = True
                                    If Not bNewEXYA Then
                                        GoTo NEXTSHEET
                                    End If
                                    Init.KU_KIGEN = 0
                                    tmpKigen3 = 0
                                    tmpKigen4 = 0
                                    If FieldFlag(30) Then
                                        If UPDAGENTKUMAS.Cells(curRow, FieldPlc(30)) <> "" Then
                                            workStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(30)))
                                            tmpKigen3 = henkanfunction.DateToKigen(workStr)
                                        Else
                                            tmpKigen3 = 0
                                        End If
                                    Else
                                        tmpKigen3 = 0
                                    End If

                                    If FieldFlag(31) Then
                                        If UPDAGENTKUMAS.Cells(curRow, FieldPlc(31)) <> "" Then
                                            workStr = Trim(UPDAGENTKUMAS.Cells(curRow, FieldPlc(31)))
                                            tmpKigen4 = henkanfunction.DateToKigen(workStr)
                                        Else
                                            tmpKigen4 = 0
                                        End If
                                    Else
                                        tmpKigen4 = 0
                                    End If
                                    ' Same packing as for the plain tables: FROM * 65536 + TO,
                                    ' with a missing side counted as 0.
                                    Init.KU_KIGEN = tmpKigen3 * 256 * 256 + tmpKigen4
                                End If
                                ' A unit error in the extension columns jumps past this line to
                                ' WRITE_EXYA_RECORD, so the extension record is not rebuilt for
                                ' that row.
                                Init.Record = Make_Exya_dbSet(Init, j6, FieldFlag, ekk)
WRITE_EXYA_RECORD:
                                For tmp_rwcnt = 4 To 6
                                    ' = binds tighter than And, and And binds tighter than Or, so
                                    ' this reads flag(k) = 1 Or (ekk And flag(k-3) = 1). With ekk
                                    ' = 1 and a True comparison (-1), 1 And -1 = 1, which is
                                    ' nonzero. So table 4 follows table 1 and table 5 follows
                                    ' table 2 for rows marked by ekk.
                                    If tYakkaFlag(tmp_rwcnt) = 1 Or ekk And tYakkaFlag(tmp_rwcnt - 3) = 1 Then
                                        If bTanniErrEx Then
                                            write_error_1 = True
                                            If j6 = 1 Then
                                                TempExecCount2(tmp_rwcnt, 1) = TempExecCount2(tmp_rwcnt, 1) + 1
                                            ElseIf j6 = 2 Then
                                                TempExecCount2(tmp_rwcnt, 2) = TempExecCount2(tmp_rwcnt, 2) + 1
                                            End If
                                            MakeLogFile(LOG_FILENAME, curRow & "行の単位を単位コードに変換できませんでした。")
                                        Else
                                            ' The key is built exactly as for the plain tables, so
                                            ' one drug gets the same key in every table.
                                            workStr = Hex(Init.KU_NCODE)
                                            stadr = 0
                                            stadr = Len(workStr)
                                            workStr = workStr.PadLeft(4, CChar("0"))
                                            kk_temp = Trim(Init.ku_id) & workStr
                                            If FieldFlag(3) Then
                                                seqHex = Hex(Init.KU_SEQ).PadLeft(2, CChar("0"))
                                                kk_tempSeq = kk_temp & Trim(seqHex)
                                            End If
                                            kk_temp2 = Init.Record

                                            ' Write_Record_Exya also receives obj(1) and obj(2),
                                            ' the open full and small tables, along with the
                                            ' extension table being written.
                                            res = Write_Record_Exya(j6, obj(tmp_rwcnt), kk_temp, kk_temp2, hh + Name_Col, FieldFlag, kk_tempSeq, tmp_rwcnt, obj(1), obj(2), kigen_other_drs)
                                            If res = -5 Then
                                                GoTo TIMEOUTMSG
                                            End If

                                            ' Result codes are read as for Write_Record, except
                                            ' that code 4 is not counted here and -2 always fails
                                            ' the sheet.
                                            If res = 1 Then
                                                TempExecCount1(tmp_rwcnt, 1) = TempExecCount1(tmp_rwcnt, 1) + 1
                                            ElseIf res = 2 Then
                                                TempExecCount1(tmp_rwcnt, 2) = TempExecCount1(tmp_rwcnt, 2) + 1
                                            ElseIf res = -1 Then
                                                write_error_1 = True
                                                MakeLogFile(LOG_FILENAME, curRow + 1 & "行をマスタに書き込めませんでした。")
                                                TempExecCount2(tmp_rwcnt, 1) = TempExecCount2(tmp_rwcnt, 1) + 1
                                            ElseIf res = -2 Then
                                                MakeLogFile(LOG_FILENAME, curRow + 1 & "行をマスタに書き込めませんでした。")
                                                write_error_1 = True
                                                TempExecCount2(tmp_rwcnt, 2) = TempExecCount2(tmp_rwcnt, 2) + 1
                                            ElseIf res = 3 Then
                                                TempExecCount1(tmp_rwcnt, 3) = TempExecCount1(tmp_rwcnt, 3) + 1
                                            ElseIf res = -3 Then
                                                write_error_1 = True
                                                MakeLogFile(LOG_FILENAME, curRow + 1 & "行をマスタから削除できませんでした。")
                                                TempExecCount2(tmp_rwcnt, 3) = TempExecCount2(tmp_rwcnt, 3) + 1
                                            ElseIf res = 0 Then
                                                ' A missing extension record counts as a failure
                                                ' only for the extended full master (table 4).
                                                If tmp_rwcnt = 4 Then
                                                    err_coloring(curRow, 1)
                                                    If j6 = 1 Then
                                                        TempExecCount2(tmp_rwcnt, 1) = TempExecCount2(tmp_rwcnt, 1) + 1
                                                    ElseIf j6 = 2 Then
                                                        TempExecCount2(tmp_rwcnt, 2) = TempExecCount2(tmp_rwcnt, 2) + 1
                                                    End If
                                                    write_error_1 = True
                                                End If
                                            End If
                                        End If
                                    End If
                                Next tmp_rwcnt
                                ' Cleared for each row, like bTanniErr.
                                bTanniErrEx = False
                            End If
                        Next hh

                        For tmp_rwcnt = 1 To 3
                            ' The sheet is recorded in the update log only when every row
                            ' succeeded. The logic table (3) never gets an entry here, so a sheet
                            ' with any failed row is applied again on the next run.
                            If write_error_1 = False And Not tmp_rwcnt = 3 Then
                                result_accept = ReadWrite_NewUDLogALL(SheetName, tmp_rwcnt, obj(tmp_rwcnt), 1)
                                If result_accept = -5 Then
                                    GoTo TIMEOUTMSG
                                End If
                            End If
                        Next tmp_rwcnt
                        ' The extension tables this name targeted are closed here. Tables 4 and 5
                        ' are opened again for the next table name.
                        If tYakkaFlag(4) = 1 Then
                            res = obj(4).closeDB()
                        End If
                        If tYakkaFlag(5) = 1 Then
                            res = obj(5).closeDB()
                        End If
                        If tYakkaFlag(6) = 1 Then
                            res = obj(6).closeDB()
                        End If
                        ' From here on no later sheet can be skipped as already applied. Only the
                        ' special sheet name checked above clears this flag again.
                        FoundUnexecSheet = True

                        If write_error_1 = False Then
                            MakeLogFile(LOG_FILENAME, SheetName)
                        Else
                            MakeLogFile(LOG_FILENAME, SheetName & "_failed")
                            write_error_1 = False
                        End If

                        ' Only names that reach the end of their rows clear NotFound here. Names
                        ' left by Exit For fall through to NEXTSHEET, which stores the table names
                        ' after the sheet.
                        NotFound = False
                        LastUPDIdn = kusuriTblName
                        LastUPDKumasTbl = kumasTblName
                        LastUPDDrsTableName = tmpKuyakoName
                    Next j
                End If
' Also reached by Exit For and by GoTo from inside a row. The table names are remembered so the
' next sheet can tell whether the tables changed.
NEXTSHEET:
                ' The names stored here belong to the last table name handled, so the next sheet
                ' compares against them.
                LastUPDIdn = kusuriTblName
                LastUPDKumasTbl = kumasTblName
                LastUPDDrsTableName = tmpKuyakoName
            Next i

            PELSANIAMAIN.WriteLog("ALL SHEETS in UPDAGENT_KUMAS ARE CHECKED")
            MakeLogFile(LOG_FILENAME, Now & " " & "ALL SHEETS in UPDAGENT_KUMAS ARE CHECKED")
            Call sw_stop_log(LOG_FILENAME, "SHEET LOOPTIME", sw_part)

            MakeLogFile(LOG_FILENAME, "SHEET LOADTIME:" & lT & "msec")

            ' The small-master pool and its manager are released here; the cleanup later only sets
            ' the remaining references to Nothing.
            If System.Runtime.InteropServices.Marshal.IsComObject(KusuriPool) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(KusuriPool)
            KusuriPool = Nothing
            If System.Runtime.InteropServices.Marshal.IsComObject(masverkusuri) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(masverkusuri)
            masverkusuri = Nothing

            '全件コントロールクラスの開放
            obj(1).CloseDB()
            '小コントロールクラスの開放
            obj(2).CloseDB()
            '論理マスタコントロールクラスの開放
            obj(3).closeDB()

            ' kcode indexes are rebuilt only when one of the target strings is set.
            If Len(TARGET_YJ9_STRING) > 0 Or Len(TARGET_YJ9_STRING_YAKKA) > 0 Or Len(TARGET_IDNCODE_STRING) > 0 Or Len(TARGET_IDNCODE_STRING_YAKKA) Then
                For Each kcodeKey In tbnm.Keys
                    ' create_ndx_ku_new_kcode receives each recorded full-master table name
                    ' together with its kcode index name.
                    res = create_ndx_ku_new_kcode(kcodeKey, tbnm(kcodeKey))
                Next
            End If

            sw_reset_start(sw_part)
            ' Only the small table of the last table name handled is checked here.
            CheckDuplicatedIppanmeiRec(kusuriTblName)
            Call sw_stop_log(LOG_FILENAME, "CheckDuplicatedIppenmeiRec", sw_part)
            If Not NotFound Then
                If ver_No > 8 Then
                    bgWorker.ReportProgress(1, String.Format("一般名更新作業準備中・・・"))
                Else
                    ShowExcelWindows = show_str_V7(sh(i) & "一般名更新作業準備中・・・")
                End If
                sw_reset_start(sw_part)
                ' A failure in any of these three steps skips the index rebuild, the report and
                ' the repair, and goes straight to cleanup.
                If UPD_OBBENIA_REC_IDNCODE() = -1 Then
                    KusuriPool = Nothing
                    masverkusuri = Nothing
                    GoTo READ_CHECK_FAILED
                End If
                If UPD_OBBENIA_REC_YJ9_2() = -1 Then
                    KusuriPool = Nothing
                    masverkusuri = Nothing
                    GoTo READ_CHECK_FAILED
                End If
                If UPD_OBBENIA_REC_NAME() = -1 Then
                    KusuriPool = Nothing
                    masverkusuri = Nothing
                    GoTo READ_CHECK_FAILED
                End If
                Call sw_stop_log(LOG_FILENAME, "UPD IPPANMEI", sw_part)
                PELSANIAMAIN.WriteLog("ALL GENERIC NAME ARE UPDATED")
            End If
            du = Nothing

            ReDim strA(0)
            ' strA receives the database name of every index used in this run, in UsingNDX order.
            For hh = 0 To UBound(UsingNDX)
                ReDim Preserve strA(hh)
                strA(hh) = UsingNDX(hh).DBName
            Next

            Kind()

            GetIndexToMake(reqsh)

            ' Indexes are rebuilt only if at least one sheet was applied.
            If Not NotFound Then
                Call sw_reset_start(sw_part)
                ' This runs only after at least one sheet was applied. -5 is a timeout. Any other
                ' nonzero result, like a failing create_ndx_logic, ends the run at CREATE_NDXERR
                ' after the tables have already been written.
                res = create_ndx_ku(False)
                If res = -5 Then
                    GoTo TIMEOUTMSG
                End If
                If res <> 0 Then
                    GoTo CREATE_NDXERR
                End If
                res = create_ndx_logic()
                If res = -5 Then
                    GoTo TIMEOUTMSG
                End If
                If res <> 0 Then
                    GoTo CREATE_NDXERR
                End If

                Call sw_stop_log(LOG_FILENAME, "create index", sw_part)
            End If

            BIKO = ""
            ' The managers and pools are dropped before the report. The control objects are kept,
            ' because obj(1) still holds the lock.
            KumasPool = Nothing
            KusuriPool = Nothing
            MasVerKumas = Nothing
            masverkusuri = Nothing
            LogicPool = Nothing
            MasVerLogic = Nothing
            dbmain = Nothing

            ' Each total adds successes, failures and misses for one table and one transaction
            ' column. For example, 3 adds, 1 failed add and 0 misses on the full master give ikk =
            ' 4.
            ikk = TempExecCount1(1, 1) + TempExecCount2(1, 1) + NoDataCount(1, 1)
            ikk1 = TempExecCount1(1, 2) + TempExecCount2(1, 2) + NoDataCount(1, 2)
            pkkk = TempExecCount1(2, 1) + TempExecCount2(2, 1) + NoDataCount(2, 1)
            pkkk1 = TempExecCount1(2, 2) + TempExecCount2(2, 2) + NoDataCount(2, 2)
            ikk2 = TempExecCount1(1, 3) + TempExecCount2(1, 3) + NoDataCount(1, 3)
            pkkk2 = TempExecCount1(2, 3) + TempExecCount2(2, 3) + NoDataCount(2, 3)

            skkk = TempExecCount1(3, 1) + TempExecCount2(3, 1) + NoDataCount(3, 1)
            skkk1 = TempExecCount1(3, 3) + TempExecCount2(3, 3) + NoDataCount(3, 3)

            kakk = TempExecCount1(4, 1) + TempExecCount2(4, 1) + NoDataCount(4, 1)
            kakk1 = TempExecCount1(4, 2) + TempExecCount2(4, 2) + NoDataCount(4, 2)

            k2kk = TempExecCount1(5, 1) + TempExecCount2(5, 1) + NoDataCount(5, 1)
            k2kk1 = TempExecCount1(5, 2) + TempExecCount2(5, 2) + NoDataCount(5, 2)

            kakk2 = TempExecCount1(4, 3) + TempExecCount2(4, 3) + NoDataCount(4, 3)
            k2kk2 = TempExecCount1(5, 3) + TempExecCount2(5, 3) + NoDataCount(5, 3)
            kakk3 = TempExecCount1(6, 1) + TempExecCount2(6, 1) + NoDataCount(6, 1)
            kakk4 = TempExecCount1(6, 2) + TempExecCount2(6, 2) + NoDataCount(6, 2)
            kakk5 = TempExecCount1(6, 3) + TempExecCount2(6, 3) + NoDataCount(6, 3)

            bIsErr = False

            ' Failed or missing adds and updates decide the outcome. Delete failures (column 3) do
            ' not, although the error text below lists them.
            If TempExecCount2(1, 1) = 0 And TempExecCount2(1, 2) = 0 And _
            TempExecCount2(2, 1) = 0 And TempExecCount2(2, 2) = 0 And _
            TempExecCount2(3, 1) = 0 And _
            TempExecCount2(4, 1) = 0 And TempExecCount2(4, 2) = 0 And _
            TempExecCount2(5, 1) = 0 And TempExecCount2(5, 2) = 0 And _
            NoDataCount(1, 1) = 0 And NoDataCount(1, 2) = 0 And _
            NoDataCount(2, 1) = 0 And _
            NoDataCount(3, 1) = 0 And _
            NoDataCount(4, 1) = 0 And NoDataCount(4, 2) = 0 And _
            NoDataCount(5, 1) = 0 And NoDataCount(5, 2) = 0 And _
            TempExecCount2(6, 1) = 0 And TempExecCount2(6, 2) = 0 And _
            NoDataCount(6, 1) = 0 And NoDataCount(6, 2) = 0 Then
                ' The success message always lists adds and updates for the full, small, logic and
                ' extended tables. Deletes, repairs and the second extended table are listed only
                ' when their counts are nonzero.
                ResultMsg = "薬処置マスターの更新は正しく完了しました。"

                ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "全件マスターに対し、" & TempExecCount1(1, 1) & "件の項目が追加され、" & _
                       TempExecCount1(1, 2) & "件が更新されました。"
                If TempExecCount1(1, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                           "全件マスターに対し、" & TempExecCount1(1, 3) & "件が削除されました。"
                End If

                ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "小マスターに対し、" & TempExecCount1(2, 1) & "件の項目が追加され、" & _
                       TempExecCount1(2, 2) & "件が更新されました。"

                If TempExecCount1(2, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                           "小マスターに対し、" & TempExecCount1(2, 3) & "件が削除されました。"
                End If

                ' Column 6 holds the repaired count, Write_Record result 4. It is reported only
                ' for the small master.
                If TempExecCount1(2, 6) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                           "小マスターに対し、" & TempExecCount1(2, 6) & "件の変名登録薬剤の単位・cc換算係数が修復されました。"
                End If

                ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "論理マスターに対し、" & TempExecCount1(3, 1) & "件の項目が追加されました。"

                If TempExecCount1(3, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                           "論理マスターに対し、" & TempExecCount1(3, 3) & "件が削除されました。"
                End If

                ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                       "拡張全件マスターに対し、" & TempExecCount1(4, 1) & "件の項目が追加され、" & _
                       TempExecCount1(4, 2) & "件が更新されました。"

                If TempExecCount1(4, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                           "拡張全件マスターに対し、" & TempExecCount1(4, 3) & "件が削除されました。"
                End If

                ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                       "拡張小マスターに対し、" & TempExecCount1(5, 1) & "件の項目が追加され、" & _
                       TempExecCount1(5, 2) & "件が更新されました。"

                If TempExecCount1(5, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                           "拡張小マスターに対し、" & TempExecCount1(5, 3) & "件が削除されました。"
                End If

                If TempExecCount1(6, 1) > 0 Or TempExecCount1(6, 2) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                                 "拡張全件マスタ２に対し、" & TempExecCount1(6, 1) & "件の項目が追加され、" & _
                                 TempExecCount1(6, 2) & "件が更新されました。"
                End If
                If TempExecCount1(6, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                                "拡張全件マスタ２に対し、" & TempExecCount1(6, 3) & "件が削除されました。"
                End If

                ' check_required_file returns either text, which is appended to the message, or a
                ' number. A value of -5 is treated as a timeout.
                tmpStr1 = check_required_file(drstype, reqsh)
                If IsNumeric(tmpStr1) Then
                    If tmpStr1 = -5 Then
                        GoTo TIMEOUTMSG
                    End If
                End If
                ResultMsg = ResultMsg & tmpStr1
                ' The notice about updating the calculation program is added when the DLL is not
                ' new while NotUseNODRSUPD is set.
                If Not IsNewDLL And NotUseNODRSUPD Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "点数計算プログラムの更新が同時に必要となる項目の更新を行っています。下記URLより点数計算プログラムを更新してください。" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "http://www.rendalix.com/DRSINST/drsinst3.html"
                End If
                ResultMsg = ResultMsg & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                            "更新後のマスタで点数計算を行うには、カルテプログラム,月末計算プログラムを再起動してください。"

                ' Despite its name, bIsErr is True only on this all-clear branch. The tests below
                ' use it to mean success.
                bIsErr = True
            Else
                ' The failure message lists each nonzero failure or miss count, then the log path
                ' and a note that the errors are coloured in the sheet.
                ResultMsg = "薬処置マスター更新作業は終了しましたが、一部にエラーが発生しました。"

                If TempExecCount2(1, 1) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "全件マスターに対する追加で" & TempExecCount2(1, 1) & "件が追加されませんでした。"
                End If

                If TempExecCount2(1, 2) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "全件マスターに対する更新で" & TempExecCount2(1, 2) & "件が更新されませんでした。"
                End If
                If NoDataCount(1, 2) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "全件マスターに対する更新で、更新しようとした薬剤のうち、" & NoDataCount(1, 2) & "件が存在しません。"
                End If
                If TempExecCount2(1, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "全件マスターに対する削除で" & TempExecCount2(1, 3) & "件が削除されませんでした。"
                End If

                If TempExecCount2(2, 1) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "小マスターに対する追加で" & TempExecCount2(2, 1) & "件が追加されませんでした。"
                End If

                If TempExecCount2(2, 2) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "小マスターに対する更新で" & TempExecCount2(2, 2) & "件が更新されませんでした。"
                End If
                If NoDataCount(2, 2) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "小マスターに対する更新で、更新しようとした薬剤のうち、" & NoDataCount(2, 2) & "件が存在しません。"
                End If

                If TempExecCount2(2, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "小マスターに対する削除で" & TempExecCount2(2, 3) & "件が削除されませんでした。"
                End If

                If TempExecCount2(3, 1) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "論理マスターに対する追加で" & TempExecCount2(3, 1) & "件が追加されませんでした。"
                End If

                If TempExecCount2(3, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "論理マスターに対する削除で" & TempExecCount2(3, 3) & "件が削除されませんでした。"
                End If
                If NoDataCount(3, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "論理マスターに対する削除で、削除しようとした薬剤のうち、" & NoDataCount(3, 3) & "件が存在しません。"
                End If

                If TempExecCount2(4, 1) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "拡張全件マスターに対する追加で" & TempExecCount2(4, 1) & "件が追加されませんでした。"
                End If

                If TempExecCount2(4, 2) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "拡張全件マスターに対する更新で" & TempExecCount2(4, 2) & "件が更新されませんでした。"
                End If
                If NoDataCount(4, 2) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "拡張全件マスターに対する更新で、更新しようとした薬剤のうち、" & NoDataCount(4, 2) & "件が存在しません。"
                End If
                If TempExecCount2(4, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "拡張全件マスターに対する削除で" & TempExecCount2(4, 3) & "件が削除されませんでした。"
                End If

                If TempExecCount2(5, 1) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "拡張小マスターに対する追加で" & TempExecCount2(5, 1) & "件が追加されませんでした。"
                End If

                If TempExecCount2(5, 2) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "拡張小マスターに対する更新で" & TempExecCount2(5, 2) & "件が更新されませんでした。"
                End If
                If NoDataCount(5, 2) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "拡張小マスターに対する更新で、更新しようとした薬剤のうち、" & NoDataCount(5, 2) & "件が存在しません。"
                End If

                If TempExecCount2(5, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "拡張小マスターに対する削除で" & TempExecCount2(5, 3) & "件が削除されませんでした。"
                End If

                If TempExecCount2(6, 1) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "拡張全件マスタ２に対する追加で" & TempExecCount2(6, 1) & "件が追加されませんでした。"
                End If

                If TempExecCount2(6, 2) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "拡張全件マスタ２に対する更新で" & TempExecCount2(6, 2) & "件が更新されませんでした。"
                End If
                If NoDataCount(6, 2) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "拡張全件マスタ２に対する更新で、更新しようとした薬剤のうち、" & NoDataCount(6, 2) & "件が存在しません。"
                End If
                If TempExecCount2(6, 3) > 0 Then
                    ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                      "拡張全件マスタ２に対する削除で" & TempExecCount2(6, 3) & "件が削除されませんでした。"
                End If

                ResultMsg = ResultMsg & Chr(13) & Chr(10) & _
                "失敗の情報は" & strmasterdir & "\drs\win3\YAKUZAI_APPEND_AND_UPDATE.LOGに出力しました。" & Chr(13) & Chr(10) & _
                "また、Excelシート上に、色付けしております。" & Chr(13) & Chr(10) & _
                "エラー情報を確認後、サポートまでご連絡下さい。"
            End If
            If Len(Trim(BIKO)) <> 0 Then
                ResultMsg = ResultMsg & Chr(13) & Chr(10) & BIKO
            End If

            ' Writes the owner marker only if it was not already logged at start.
            If dbowner = 0 Then
                MakeLogFile(LOG_FILENAME, SAVESHEETNAMEINDB)
            End If
            MakeLogFile(LOG_FILENAME, ResultMsg)

            MakeLogFile(LOG_FILENAME, Now & " " & "終了")
            Call sw_reset_start(sw_part)
            ' SHEET_SONZAI_CHECK runs after the result has been logged and before any result box
            ' is shown.
            SHEET_SONZAI_CHECK()
            Call sw_stop_log(LOG_FILENAME, "SHEET_SONZAI_CHECK", sw_part)

            If ver_No > 8 Then
                bgWorker.ReportProgress(4)
            End If
            ' The result box is shown unless messages are hidden and the run succeeded, so errors
            ' are always shown.
            If HideMessage = False Or bIsErr = False Then
                res = MsgBox(ResultMsg, MsgBoxStyle.OkOnly, "薬処置登録と更新")
            End If

            ' When PELSANIAMAIN.ExcelC is set, a second result box is shown in the foreground,
            ' whatever HideMessage says.
            If PELSANIAMAIN.ExcelC Then
                res = MsgBox(ResultMsg, MsgBoxStyle.MsgBoxSetForeground, "薬処置登録と更新")
            End If

            ' MACRORESULT stays empty when no sheet was applied. Otherwise it reports success or
            ' failure together with the log path.
            If NotFound = False Then
                If bIsErr Then
                    MACRORESULT = "薬処置マスタを更新しました(実行時ログ=" & strmasterdir & "\drs\win3\YAKUZAI_APPEND_AND_UPDATE.LOG)"
                Else
                    MACRORESULT = "薬処置マスタの更新に失敗しました。サポートまでご連絡ください。(実行時ログ=" & strmasterdir & "\drs\win3\YAKUZAI_APPEND_AND_UPDATE.LOG)"
                End If
            Else
                MACRORESULT = ""
            End If

            If PELSANIAMAIN.ExcelC Then
                ' Application.Exit returns to the caller, so the repair runs and the lock is
                ' released below in this call.
                Application.Exit()
            End If

            ' The repair tool runs synchronously, and only when at least one sheet was applied.
            If NotFound = False Then
                ChDir(strmasterdir & "\drs\win3")
                repairCmd = "RegOBBENIARecToKusuriDbf.exe /REPAIR"
                wshShellRepair = CreateObject("WScript.Shell")
                Call sw_reset_start(sw_part)
                wshShellRepair.Run(repairCmd, AppWinStyle.NormalFocus, True)
                Call sw_stop_log(LOG_FILENAME, "RegOBBENIARecToKusuriDbf.exe /REPAIR", sw_part)
                ' The second run of the tool passes a second mode argument. Both runs wait for the
                ' tool to finish.
                repairCmd = "RegOBBENIARecToKusuriDbf.exe /REPAIR202304"
                Call sw_reset_start(sw_part)
                wshShellRepair.Run(repairCmd, AppWinStyle.NormalFocus, True)
                Call sw_stop_log(LOG_FILENAME, "RegOBBENIARecToKusuriDbf.exe /REPAIR202304", sw_part)
                wshShellRepair = Nothing
            End If

            ' The lock taken before the sheet loop is released only by this call and by the
            ' cleanup at MACROENDN.
            If kumlock_ku Then
                ' obj(1) is released and set to Nothing right after this. The MACROENDN test then
                ' finds it Nothing and does not unlock a second time, even though kumlock_ku is
                ' still True.
                unlockres = obj(1).hdbfUNlock()
                If unlockres = -2 Then
                    GoTo TIMEOUTMSG
                End If
            End If

            ' FinalReleaseComObject drops the runtime's COM references at once instead of waiting
            ' for garbage collection.
            If System.Runtime.InteropServices.Marshal.IsComObject(obj(1)) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(obj(1))
            obj(1) = Nothing
            If System.Runtime.InteropServices.Marshal.IsComObject(obj(2)) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(obj(2))
            obj(2) = Nothing
            GoTo MACROEND0
' Reached for unknown transaction tags, sheets with no target table, missing header rows, missing
' key columns, and plain sheets without data columns. The message asks the user to set the tags
' again.
CONTINUE_PROCESS_1:
            If ver_No > 8 Then
                bgWorker.ReportProgress(4)
            End If
            If HideMessage = False Then
                res = MsgBox("タグが正しく設定されていません。" & Chr(13) & Chr(10) & "タグを入れなおしてもう一度実行下さい", MsgBoxStyle.OkOnly, "薬処置登録と更新")
            End If
            MACRORESULT = "薬処置マスタの更新に失敗しました。サポートまでご連絡ください。(実行時ログ=" & strmasterdir & "\drs\win3\YAKUZAI_APPEND_AND_UPDATE.LOG)"
            GoTo MACROEND0
' Reached from row validation errors. Rows already written stay in the tables, and the sheet is
' not added to the update logs.
CONTINUE_PROCESS_2:
            If ver_No > 8 Then
                bgWorker.ReportProgress(4)
            End If
            If HideMessage = False Then
                res = MsgBox("データ修正後、マクロを再実行下さい。マクロ終了します。", MsgBoxStyle.OkOnly, "薬処置登録と更新")
            End If
            MACRORESULT = "薬処置マスタの更新に失敗しました。サポートまでご連絡ください。(実行時ログ=" & strmasterdir & "\drs\win3\YAKUZAI_APPEND_AND_UPDATE.LOG)"
            GoTo MACROEND0
' Reached when a table cannot be opened. The only message, if any, was shown at the open that
' failed.
CONTINUE_PROCESS_3:
            If ver_No > 8 Then
                bgWorker.ReportProgress(4)
            End If
            MACRORESULT = "薬処置マスタの更新に失敗しました。サポートまでご連絡ください。(実行時ログ=" & strmasterdir & "\drs\win3\YAKUZAI_APPEND_AND_UPDATE.LOG)"
            GoTo MACROEND0
        Else
            If ver_No > 8 Then
                bgWorker.ReportProgress(4)
            End If
            If Not HideMessage Then
                res = MsgBox("drs.iniが見つからないため、終了します。", MsgBoxStyle.OkOnly, "薬処置登録と更新")
            End If
            MACRORESULT = "薬処置マスタの更新に失敗しました。サポートまでご連絡ください。(実行時ログ=" & strmasterdir & "\drs\win3\YAKUZAI_APPEND_AND_UPDATE.LOG)"
            GoTo MACROEND0
        End If
' Reached from the in-loop index step and from the index rebuild after the loop. Cleanup still
' releases the lock when this run holds it.
CREATE_NDXERR:
        If ver_No > 8 Then
            bgWorker.ReportProgress(4)
        End If
        If Not HideMessage Then
            res = MsgBox("インデックスの作成に失敗したため、終了します。", MsgBoxStyle.OkOnly, "薬処置登録と更新")
        End If
        MACRORESULT = "薬処置マスタの更新に失敗しました。サポートまでご連絡ください。(実行時ログ=" & strmasterdir & "\drs\win3\YAKUZAI_APPEND_AND_UPDATE.LOG)"
        GoTo MACROEND0
' Reached when the lock test or the lock call fails. If HDbfLock had succeeded, kumlock_ku is True
' and cleanup releases the lock. MACRORESULT carries the lock message text itself.
DBFLOCK_FAILED_LABEL:
        If ver_No > 8 Then
            bgWorker.ReportProgress(4)
        End If
        If Not HideMessage Then
            res = MsgBox("DBFのロックに失敗したため、終了します。" & Chr(13) & Chr(10) & _
                        "他のプログラムやPCがDBFを更新している可能性があります。", MsgBoxStyle.OkOnly, "薬処置登録と更新")
        End If
        MACRORESULT = "DBFのロックに失敗したため、終了します。" & Chr(13) & Chr(10) & "他のプログラムやPCがDBFを更新している可能性があります。"
        MakeLogFile(LOG_FILENAME, Now & " " & "DBFのロックに失敗したため、終了します。" & Chr(13) & Chr(10) & _
                    "他のプログラムやPCがDBFを更新している可能性があります。")
        GoTo MACROEND0
' Reached when dbmain cannot be created. No lock has been taken yet.
NOT_CREATE_MASVER_OBJ:
        If ver_No > 8 Then
            bgWorker.ReportProgress(4)
        End If
        If Not HideMessage Then
            res = MsgBox("OLEMAS32の生成に失敗したため終了します。", MsgBoxStyle.OkOnly, "薬処置登録と更新")
        End If
        MACRORESULT = "OLEMAS32の生成に失敗したため終了します。"
        MakeLogFile(LOG_FILENAME, Now & "OLEMAS32の生成に失敗したため終了します。"" OLEMAS32の生成に失敗したため終了します。")
        GoTo MACROEND0
' Reached when the full-master manager is missing before the lock, or when a generation pool is
' missing inside the sheet loop after the lock was taken. In the second case cleanup releases the
' lock.
NOT_CREATE_MASVER_OBJKUD:
        If ver_No > 8 Then
            bgWorker.ReportProgress(4)
        End If
        If Not HideMessage Then
            res = MsgBox("薬処置全件マスタ管理クラスの初期化に失敗したため終了します。", MsgBoxStyle.OkOnly, "薬処置登録と更新")
        End If
        MACRORESULT = "薬処置全件マスタ管理クラスの初期化に失敗したため終了します。"
        MakeLogFile(LOG_FILENAME, Now & " " & "薬処置全件マスタ管理クラスの初期化に失敗したため終了します。")
        GoTo MACROEND0
' Reached when the small-master manager is missing, before any lock. It falls straight through to
' MACROEND0.
NOTCREATE_MASVER_OBJKU:
        If ver_No > 8 Then
            bgWorker.ReportProgress(4)
        End If
        If Not HideMessage Then
            res = MsgBox("薬処置小マスタ管理クラスの初期化に失敗したため終了します。", MsgBoxStyle.OkOnly, "薬処置登録と更新")
        End If
        MACRORESULT = "薬処置小マスタ管理クラスの初期化に失敗したため終了します。"
        MakeLogFile(LOG_FILENAME, Now & " " & "薬処置小マスタ管理クラスの初期化に失敗したため終了します。")
' All labels above end here and continue to the shared cleanup.
MACROEND0:
        GoTo MACROENDN
' A timeout can also come from the unlock inside MACROENDN. kumlock_ku is cleared before that
' test, so the second pass through cleanup skips the unlock and cannot loop.
TIMEOUTMSG:
        If ver_No > 8 Then
            bgWorker.ReportProgress(4)
        End If
        If Not HideMessage Then
            res = MsgBox("データベースがタイムアウトしたため終了します。", MsgBoxStyle.OkOnly, "薬処置登録と更新")
        End If
        MACRORESULT = "データベースがタイムアウトしたため終了します。"
        MakeLogFile(LOG_FILENAME, Now & " " & "データベースがタイムアウトしたため終了します。")
        GoTo MACROENDN
' Shows a message only. MACRORESULT keeps the value it already had, and the code falls into
' cleanup.
READ_CHECK_FAILED:
        If Not HideMessage Then
            res = MsgBox("実行中エラーが発生したので終了します。", MsgBoxStyle.OkOnly, "薬処置登録と更新")
        End If
' Every exit path ends here. obj(1) is unlocked only if this run took the lock, and obj(2) to
' obj(5) are closed when still set.
MACROENDN:
        ' From here on a runtime error skips the remaining cleanup and only logs the error text.
        On Error GoTo ERRUNLOCK_DB
        If obj(1) Is Nothing Then
        ElseIf kumlock_ku Then
            unlockres = obj(1).hdbfUNlock()
            kumlock_ku = False
            If unlockres = -2 Then
                GoTo TIMEOUTMSG
            End If
            obj(1).closeDB()
            obj(1) = Nothing
        End If
        ' A pause of KU_GTANNI_NUM milliseconds follows each table step of the cleanup.
        System.Threading.Thread.Sleep(KU_GTANNI_NUM)
        If obj(2) Is Nothing Then
        Else
            obj(2).closeDB()
            obj(2) = Nothing
        End If
        System.Threading.Thread.Sleep(KU_GTANNI_NUM)
        If obj(3) Is Nothing Then
        Else
            obj(3).closeDB()
            obj(3) = Nothing
        End If
        System.Threading.Thread.Sleep(KU_GTANNI_NUM)
        If obj(4) Is Nothing Then
        Else
            obj(4).closeDB()
            obj(4) = Nothing
        End If
        System.Threading.Thread.Sleep(KU_GTANNI_NUM)
        If obj(5) Is Nothing Then
        Else
            obj(5).closeDB()
            obj(5) = Nothing
        End If
        System.Threading.Thread.Sleep(KU_GTANNI_NUM)
        ' The manager and pool references are cleared again here, because error paths can arrive
        ' before the earlier release after the sheet loop.
        KumasPool = Nothing
        KusuriPool = Nothing
        MasVerKumas = Nothing
        masverkusuri = Nothing
        LogicPool = Nothing
        MasVerLogic = Nothing
        dbmain = Nothing
        du = Nothing
        If UPDAGENTKUMAS Is Nothing Then
        Else
            UPDAGENTKUMAS = Nothing
        End If
        ' GC.Collect lets the runtime collect COM wrappers whose references were only set to
        ' Nothing.
        GC.Collect()

        sw_stop_log(LOG_FILENAME, "APPEND_AND_UPDATE_YAKUZAI FINISHED", sw_ttl)
        Exit Sub
ERRUNLOCK_DB:
        ' Reached only through a runtime error inside the cleanup. The timer and the error text
        ' are logged, and the remaining cleanup steps are skipped.
        sw_stop_log(LOG_FILENAME, "APPEND_AND_UPDATE_YAKUZAI FINISHED ERRUNLOCK_DB", sw_ttl)
        MakeLogFile(LOG_FILENAME, Now & " " & Err.ToString)
    End Sub

End Class
