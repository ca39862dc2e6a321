' Applies the rows of a disease-name update workbook to the DBF masters and, on migration sheets,
' to the Ikou and UserShitei tables of Taio.mdb. APPEND_AND_UPDATE_BYOUMEI checks the workbook
' header, moves to the drs\win3 folder and takes a lock on by_maste.dbf through a pantb32 control.
' It then walks the sheets from index 2 and reads each sheet's transaction tag, master-type tag
' and field-name row before passing each data row to Write_Record. Tallies of added, updated,
' deleted, failed and missing rows are kept per master and become the closing message and
' MACRORESULT. After the loop the main DBF indexes are rebuilt and Taio.mdb is compacted, and the
' error labels jump or fall through to AfterFinal, which releases the lock and the first control.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports JRO
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb


Imports DAO
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Results go to the log file named by BLOG_FILENAME, to bgWorker progress and to MACRORESULT.
    ''' Shared Form1 state such as sh, sh_hit, BFieldFlag, BFieldPlc, Bfieldname, fExistKigen,
    ''' bUPDATE_FORCE and the two KAKIKAEMOTO_HAISHI_DATE check flags is overwritten here.
    ''' </summary>
    Public Sub APPEND_AND_UPDATE_BYOUMEI()

        ' Starts the total-time stopwatch, which is stopped and logged only at AfterFinal, so the
        ' early Exit Sub paths and AfterFinal2 log no total time.
        sw_reset_start(sw_ttl)

        Dim b_db_session_start As Boolean
        Dim dummy2 As Integer
        Dim curpath As String
        Dim dummy As Long
        Dim curSheetName As String
        Dim ma_nextsheet_errcolor As String
        Dim tim As Long
        Dim logflag As Integer
        dummy2 = 0
        Dim cndFirst, cndSecond As String
        Dim ndx1, ndx2 As String
        Dim ivCount As Long
        Dim RC2, RC3 As Integer
        ' Results of the update-log lookups for by_maste and byoumei; a sheet can be skipped only
        ' when both are True.
        Dim bHitLogMaste, bHitLogByoumei As Boolean
        Dim rsT As Object
        Dim rsTRS As Object
        Dim rsIkou As Object
        Dim curDir As String
        ' Set once Taio.mdb is connected, so the connection and the OLD_NCODE index check happen
        ' only for the first IKOU sheet; it also decides whether the database is compacted at the
        ' end.
        Dim bTAIO_ADO_Open As Boolean = False
        Dim CurNdx As String = ""
        Dim curKey As String = ""
        ' Holds one sheet row: BShokika resets it, it is filled from the columns found in the tag
        ' row, and Make_dbSet turns it into the record written to each master.
        Dim ByMASNewUpd As BModule5.BFields
        Dim AlternativeGRNum As Integer
        Dim NumOfsheet As Integer
        Dim curRecord As String
        Dim logmsg As String
        Dim ExeTrue As Boolean
        Dim j, Column1, k, b, z, Column2 As Integer
        ' HideMessage copies bHideMessage for other code, while the message boxes in this method
        ' test bHideMessage directly.
        HideMessage = bHideMessage
        ' Without DRSDriveLetter the drive is that of the current directory, such as "C:".
        If Len(DRSDriveLetter) = 0 Then
            curpath = PELSANIAMAIN.CurrentDrive()
        Else
            curpath = DRSDriveLetter & ":"
        End If

        Dim UPD_HDL As DataTable = New DataTable()

        ' The header sheet's table is copied before any other sheet is selected because
        ' SelectSheet replaces the current table; the copy is later read by getDebugFileLevel and
        ' getIsNewDll.
        UPDAGENTBYMAS = New ExcelData(ByExcelName)
        UPDAGENTBYMAS.SelectSheet("説明", dummy)
        UPD_HDL = UPDAGENTBYMAS.getCurDataTable.Copy
        ' Cell (3,23) of the header sheet must not be empty; if it is, the message says the
        ' pre-shipment step was not done, and the run stops before any log, lock or folder change.
        LastUPDSheet = UPDAGENTBYMAS.Cells(3, 23)
        If LastUPDSheet = "" Then
            Dim dumy_msgbox As Integer = 0
            dumy_msgbox = MsgBox(ByExcelName + "は出荷前処理がされていません。実行を中止します。")
            Exit Sub
        End If
        DebugFileLevel = getDebugFileLevel(UPD_HDL)

        ' ver_No is fixed at 15 here, so each "ver_No > 8" test in this method sends its text to
        ' bgWorker rather than to show_str_V7.
        ver_No = 15
        ' Slots 1 to 7 of PantbObj line up with the MasterType indexes and with the first index of
        ' the tally arrays; slot 0 is not used.
        Dim PantbObj(7) As Object ' 1-全件 2 小 3俗称4 臨床5ICD
        ' Tallies are indexed by master type (1-7) and operation (1 append, 2 update, 3 delete):
        ' dblcount1 counts rows written, dblcount2 counts rows rejected with -1, -2 or -3, and
        ' dblcount3 counts rows where Write_Record returned 0, filed under the sheet's updatetype.
        Dim dblcount1(7, 3), dblcount2(7, 3), dblcount3(7, 3) As Long
        Dim rcodcount As Integer
        rcodcount = 0
        ' Stays True until a sheet gets through its row loop; when it is still True at the end,
        ' MACRORESULT is left empty.
        NoSheetExecuted = True

        ' Bfieldname maps a field index to the column header expected in the tag row, and
        ' BFieldFlag and BFieldPlc use the same index. Indexes 21, 22, 26 and 28 are never
        ' assigned, so the tag-row search cannot match them, and index 0 lies outside the 1-41
        ' search.
        Bfieldname(0) = "Option" 'マスタを操作するか、病名ごとの移行テーブルを操作するかを表す
        Bfieldname(1) = "BY_ID"
        Bfieldname(2) = "BY_NCODE"
        Bfieldname(3) = "BY_NAME"
        Bfieldname(4) = "BY_YOMI"
        Bfieldname(5) = "BY_SHU"
        Bfieldname(6) = "BY_CODE"
        Bfieldname(7) = "BY_LOGIC"
        Bfieldname(8) = "BY_ID1"
        Bfieldname(9) = "BY_NCODE1"
        Bfieldname(10) = "BY_ID2"
        Bfieldname(11) = "BY_NCODE2"
        Bfieldname(12) = "BY_ID3"
        Bfieldname(13) = "BY_NCODE3"
        Bfieldname(14) = "BY_ID4"
        Bfieldname(15) = "BY_NCODE4"
        Bfieldname(16) = "BY_ICD"
        Bfieldname(17) = "BY_DENCD"
        Bfieldname(18) = "BY_KANRINO"
        Bfieldname(19) = "BY_GROUP"
        Bfieldname(20) = "BY_FLAG"
        Bfieldname(23) = "BY_KUBUN"
        Bfieldname(24) = "BY_EDIT"
        Bfieldname(25) = "BY_LEVEL"
        Bfieldname(27) = "BY_ZTYPE"
        Bfieldname(29) = "IKOU_OLD_ID"
        Bfieldname(30) = "IKOU_OLD_NCODE"
        Bfieldname(36) = "IKOU_OLD_NAME"
        Bfieldname(37) = "IKOU_OLD_DENCD"
        Bfieldname(31) = "IKOU_IKOU_KUBUN"
        Bfieldname(32) = "IKOU_BY_ID"
        Bfieldname(33) = "IKOU_BY_NCODE"
        Bfieldname(34) = "IKOU_BY_NAME"
        Bfieldname(35) = "IKOU_BY_DENCD"
        Bfieldname(38) = "IKOU_KAKIKAEMOTO_HAISHI_DATE"
        Bfieldname(39) = "BY_KIGEN"
        Bfieldname(40) = "BY_KIGEN_FROM"
        Bfieldname(41) = "BY_KIGEN_TO"
        ' Period fields are used only when both by_maste.dbf and byoumei.dbf have BY_KIGEN. If
        ' either lacks it, fExistKigen is False and the BY_KIGEN, BY_KIGEN_FROM and BY_KIGEN_TO
        ' columns of every sheet are ignored.
        If chkFldInDB("BY_MASTE.dbf", "BY_KIGEN", "BYMIDCOD.NDX,BYMCODE.NDX,BYMYOMI.NDX,BYMDENCD.NDX,BYMYOMI2.NDX") = False Or _
        chkFldInDB("BYOUMEI.dbf", "BY_KIGEN", "BY_IDCOD.NDX,BY_YOMI.NDX,BY_CODE.NDX") = False Then
            fExistKigen = False
        Else
            fExistKigen = True
        End If

        ivCount = 0

        ' An empty drive, which happens when CurrentDrive returned nothing, is asked for with C as
        ' the default. A cancelled or empty answer ends the run, silently through AfterFinal2 when
        ' messages are hidden.
        If Len(curpath) = 0 Then
            curpath = InputBox("ドクターソフトのインストールされているドライブを" + vbCrLf + _
                             "指定してください。英半角文字１文字で入力して" + vbCrLf + _
                             "ください。 例）D", "ドライブの指定", "C")
            If curpath = "" Then
                If bHideMessage Then
                    GoTo AfterFinal2
                Else
                    dummy2 = VB.MsgBox("終了します。")
                    Exit Sub
                End If
            End If

        End If
        ' StrConv to Narrow turns a full-width letter typed into the prompt, such as "Ｄ", into "D"
        ' before ChDrive.
        If curpath <> "\" Then
            ChDrive(StrConv(curpath, VbStrConv.Narrow))
        End If
        ' The DBF, index and log names used later carry no folder, and the INI and log paths are
        ' built from curpath, so the working directory is moved to drs\win3 before any database
        ' work.
        ChDir(curpath & "\drs\win3")

        ' The log gets a blank line, the start time and the workbook name. Bcheck_in_logfile then
        ' looks in the same log for SAVESHEETNAMEINDB, and its answer picks how each sheet's
        ' update log is queried and whether that marker is written at the end.
        MakeLogFile(BLOG_FILENAME, "")
        MakeLogFile(BLOG_FILENAME, Now & " 開始")
        MakeLogFile(BLOG_FILENAME, ByExcelName)
        b_db_session_start = Bcheck_in_logfile(BLOG_FILENAME, SAVESHEETNAMEINDB)
        ' sh is cut to one element and sort_sheets is given each sheet name of the workbook. The
        ' sheet loop then walks sh from index 2 to its upper bound, and sh_hit and both
        ' sh_hit_in_db arrays are sized to match.
        ReDim Preserve sh(0)
        ReDim Preserve sh_temp(1)
        Dim sh_t As String
        sh_temp = UPDAGENTBYMAS.SheetNames.ToArray
        Dim sortRet As Integer
        For Each sh_t In sh_temp
            sortRet = sort_sheets(sh_t)
        Next
        ReDim sh_hit(UBound(sh))
        ReDim sh_hit_in_db(UBound(sh))

        ReDim sh_hit_in_db_bymas(UBound(sh))
        ' sh_hit is cleared from index 1; a value of 1 later sends that sheet's log lookup through
        ' mode 1.
        For z = 1 To UBound(sh)
            sh_hit(z) = 0
        Next
        ' BSkipSheet comes from the skip check box and is one of the four conditions that let a
        ' sheet already recorded in both update logs be skipped.
        If IsSkipSheetBy.Checked = True Then
            BSkipSheet = True
        Else
            BSkipSheet = False

        End If

        ' Only rows 1 and 2 are reset here; the counters are newly declared local Long arrays, so
        ' rows 3 to 7 also start at zero.
        For Column2 = 1 To 2
            dblcount1(Column2, 1) = 0
            dblcount2(Column2, 1) = 0
            dblcount3(Column2, 1) = 0
            dblcount1(Column2, 2) = 0
            dblcount2(Column2, 2) = 0
            dblcount3(Column2, 2) = 0
            dblcount1(Column2, 3) = 0
            dblcount2(Column2, 3) = 0
            dblcount3(Column2, 3) = 0
        Next Column2

        If ver_No > 8 Then
            Me.bgWorker.ReportProgress(0)
            Me.bgWorker.ReportProgress(2, "" & ByExcelName & "の自動実行中です。終了までお待ちください。")

        End If

        ' drstype is cleared before getIsNewDll reads the environment. A value of 2 afterwards
        ' leads to the drs.ini message at MACROExit, while 0 and 1 later decide whether a sheet's
        ' cell (2,1) must contain IKA or CHOUZAI.
        drstype = 0
        logflag = 0
        getIsNewDll(curpath, UPD_HDL)
        If drstype = 2 Then
            GoTo MACROExit
        End If

        sw_reset_start(sw_part)
        ' Slots 1 and 2 hold the controls for by_maste.dbf and byoumei.dbf, and all locking goes
        ' through slot 1.
        PantbObj(1) = VB.CreateObject("pantb32.CPantbCtrl")
        PantbObj(2) = VB.CreateObject("pantb32.CPantbCtrl")

        sw_stop_log(BLOG_FILENAME, "Create PANTB OBJ", sw_part)
        MakeLogFile(BLOG_FILENAME, Now & " START DBLOCK")
        sw_reset_start(sw_part)
        Dim lock_set As Boolean
        lock_set = False
        Dim RC As Integer
        ' Lock setup clears earlier lock field data, sets the lock mode and registers the UPDAGNT
        ' group with the value range 0x0000 to 0xFFFF. A -2 from any of these calls is treated as
        ' a database timeout and jumps to AfterSQLError.
        RC = PantbObj(1).ClearLockFldInfos
        MakeLogFile(BLOG_FILENAME, Now & " ClearLockFldInfos")
        If RC = -2 Then GoTo AfterSQLError

        RC = PantbObj(1).SetLockMode(0, 0, 0, 10)
        MakeLogFile(BLOG_FILENAME, Now & " SetLockMode(0, 0, 0, 10)")
        If RC = -2 Then GoTo AfterSQLError

        RC = PantbObj(1).SetLockGroupAndLockValue("UPDAGNT", 2, "0x0000", "0xFFFF")
        MakeLogFile(BLOG_FILENAME, Now & " SetLockGroupAndLockValue(UPDAGNT,2,0x0000,0xFFFF)")
        If RC = -2 Then GoTo AfterSQLError

        ' HDbfLockTest picks the path. The sheet work is reached only when the test returns 0,
        ' HDbfLock returns 0 and LockInfoCount is 0; that path goes through OpenLockTest and falls
        ' out of this If to locka. Each other outcome ends at Lockdbf, or at AfterFinal when
        ' another PC holds lock info.
        RC = PantbObj(1).HDbfLockTest("by_maste.dbf")
        MakeLogFile(BLOG_FILENAME, Now & " HDbfLockTest(by_maste.dbf)")
        If RC = -2 Then GoTo AfterSQLError

        If RC = 0 Then
            RC = PantbObj(1).HDbfLock("by_maste.dbf", 0)
            MakeLogFile(BLOG_FILENAME, Now & " HDbfLock(by_maste.dbf, 0)")
            If RC = -2 Then GoTo AfterSQLError
            If RC = 0 Then
                ' lock_set is raised as soon as HDbfLock succeeds, even on the branch that then
                ' gives up at Lockdbf, so AfterFinal still calls hdbfUNlock.
                lock_set = True
                If PantbObj(1).LockInfoCount <> 0 Then
                    PantbObj(1).DDEFreeAfterHDbfLockTest()
                    MakeLogFile(BLOG_FILENAME, Now & " DDEFreeAfterHDbfLockTest()")
                Else
                    GoTo openlocktest
                End If
                GoTo Lockdbf
            Else
                PantbObj(1).DDEFreeAfterHDbfLockTest()
                MakeLogFile(BLOG_FILENAME, Now & " DDEFreeAfterHDbfLockTest()")
            End If
            GoTo Lockdbf

' Reached only after a successful lock with no lock info: the master is opened and closed once
' through the locking control and the test state is freed, and control then falls through to
' locka.
OpenLockTest:
            RC2 = PantbObj(1).OpenDB("by_maste.dbf", "")
            MakeLogFile(BLOG_FILENAME, Now & " OpenDB(by_maste.dbf)")
            If RC = -2 Then GoTo AfterSQLError

            RC2 = PantbObj(1).CloseDB
            MakeLogFile(BLOG_FILENAME, Now & " CloseDB()")
            If RC = -2 Then GoTo AfterSQLError

            RC2 = PantbObj(1).DDEFreeAfterHDbfLockTest
            MakeLogFile(BLOG_FILENAME, Now & " DDEFreeAfterHDbfLockTest")
            If RC = -2 Then GoTo AfterSQLError
        ElseIf RC = 1 Then
            RC2 = PantbObj(1).decodeLockInfo
            MakeLogFile(BLOG_FILENAME, Now & " decodeLockInfo")
            If RC = -2 Then GoTo AfterSQLError

            If PantbObj(1).LockInfoCount > 0 Then

                RC2 = PantbObj(1).LoadDbmanLockInfo(0)
                MakeLogFile(BLOG_FILENAME, Now & " LoadDbmanLockInfo(0)")

                If bHideMessage = False Then
                    dummy = MsgBox("他のPCが更新中なので処理を中止します。")
                End If
                MakeLogFile(LOG_FILENAME, Now & " 他のPCが更新中なので処理を中止します。")

                PantbObj(1).DDEFreeAfterHDbfLockTest()
                MakeLogFile(BLOG_FILENAME, Now & " DDEFreeAfterHDbfLockTest()")
                GoTo AfterFinal
            Else
                PantbObj(1).DDEFreeAfterHDbfLockTest()
                MakeLogFile(BLOG_FILENAME, Now & " DDEFreeAfterHDbfLockTest")
                GoTo Lockdbf
            End If
        Else
            PantbObj(1).DDEFreeAfterHDbfLockTest()
            MakeLogFile(BLOG_FILENAME, Now & " DDEFreeAfterHDbfLockTest")
            GoTo Lockdbf
        End If

' locka is reached only by falling through from the lock checks. BFoundUnexecSheet starts False,
' so sheets can be skipped until the first one that the logs do not report.
locka:

        sw_stop_log(BLOG_FILENAME, "END DBLOCK", sw_part)
        BFoundUnexecSheet = False

        ' Both main masters are opened with their full index lists and with the ID/code index
        ' attached. A -2 from either call is a timeout; any other non-zero result shows the
        ' support message and ends the run through SheetExitO.
        RC2 = PantbObj(1).OpenDB("BY_MASTE.DBF", "BYMIDCOD.NDX,BYMCODE.NDX,BYMYOMI.NDX,BYMDENCD.NDX,BYMYOMI2.NDX")
        If RC2 = -2 Then GoTo AfterSQLError
        RC3 = PantbObj(1).AttachIndex("BYMIDCOD.NDX")
        If RC3 = -2 Then GoTo AfterSQLError
        If RC2 = 0 And RC3 = 0 Then
        Else
            If bHideMessage = False Then
                dummy = MsgBox("全件マスタへのアクセスが正しく行われませんでした。サポート担当までご連絡下さい。")

            End If
            GoTo SheetExitO
        End If

        ' byoumei.dbf gets the same checks. On failure only its own control is released, so slot 1
        ' is still there for AfterFinal to unlock.
        RC2 = PantbObj(2).OpenDB("byoumei.dbf", "BY_IDCOD.NDX,BY_YOMI.NDX,BY_CODE.NDX")

        If RC2 = -2 Then GoTo AfterSQLError
        RC3 = PantbObj(2).AttachIndex("BY_IDCOD.NDX")

        If RC3 = -2 Then GoTo AfterSQLError
        If RC2 = 0 And RC3 = 0 Then
        Else
            If bHideMessage = False Then
                dummy = MsgBox("小マスタへのアクセスが正しく行われませんでした。サポート担当までご連絡下さい。")

            End If
            PantbObj(2) = Nothing
            GoTo SheetExitO
        End If
        ' The ID/code indexes of both masters are rebuilt before any row is written. ndx1, the key
        ' passed to Write_Record for master types 1 to 3, is built from the same two fields.
        CurNdx = "BYMIDCOD.NDX"
        curKey = "by_id by_ncode"
        If ver_No > 8 Then Me.bgWorker.ReportProgress(1, "" & "BY_MASTE.DBFのインデックス" & CurNdx & "を作成中 暫くお待ちください")
        RC2 = PantbObj(1).CreateIndex(CurNdx, curKey)
        MakeLogFile(BLOG_FILENAME, Now & " " & "BY_MASTE.DBF " & CurNdx & " " & curKey & " 作成終了")

        CurNdx = "BY_IDCOD.NDX"
        curKey = "by_id by_ncode"
        If ver_No > 8 Then Me.bgWorker.ReportProgress(1, "" & "byoumei.DBFのインデックス" & CurNdx & "を作成中 暫くお待ちください")
        RC2 = PantbObj(2).CreateIndex(CurNdx, curKey)
        MakeLogFile(BLOG_FILENAME, Now & " " & "Byoumei.dbf " & CurNdx & " " & curKey & " 作成終了")
        MakeLogFile(BLOG_FILENAME, Now & " START SHEET LOOP")
        sw_reset_start(sw_part)

        ' Sheet loop: each index of sh from 2 is one sheet. A sheet is either skipped or read for
        ' its tags and written row by row, and each path that continues the loop ends at
        ' SheetExit, which keeps this pass's table name for the next one.
        For logflag = 2 To UBound(sh)
            If ver_No > 8 Then
                Me.bgWorker.ReportProgress(1, "" & sh(logflag) & "シート 更新作業準備中・・・")
            Else
                dummy = show_str_V7("" & sh(logflag) & "シート 更新作業準備中・・・")

            End If

            ' ma_nextsheet_errcolor now holds byoumei.dbf's table name and curSheetName holds the
            ' name read on the previous pass (Nothing on the first), so the two agree when the
            ' table has not changed between sheets.
            ma_nextsheet_errcolor = PantbObj(2).GetTablename
            DebugoutLogFile(BLOG_FILENAME, Now & " Check SheetSkip:" & sh(logflag))

            ' The last argument of BReadWrite_NewUDLog is the mode: 1 for a sheet flagged in
            ' sh_hit when the log had no SAVESHEETNAMEINDB marker, otherwise 0 when the table name
            ' differs from the previous pass and 2 when it is the same. The second argument
            ' selects the master, 1 for by_maste and 2 for byoumei.
            If sh_hit(logflag) = 1 And b_db_session_start = False Then
                bHitLogMaste = BReadWrite_NewUDLog(logflag, 1, PantbObj(1), 1)
                If bHitLogMaste = -5 Then GoTo AfterSQLError

                bHitLogByoumei = BReadWrite_NewUDLog(logflag, 2, PantbObj(2), 1)
                If bHitLogByoumei = -5 Then GoTo AfterSQLError
            Else
                If ma_nextsheet_errcolor <> curSheetName Then
                    bHitLogMaste = BReadWrite_NewUDLog(logflag, 1, PantbObj(1), 0)
                    If bHitLogMaste = -5 Then GoTo AfterSQLError

                    bHitLogByoumei = BReadWrite_NewUDLog(logflag, 2, PantbObj(2), 0)
                    If bHitLogByoumei = -5 Then GoTo AfterSQLError
                Else
                    bHitLogMaste = BReadWrite_NewUDLog(logflag, 1, PantbObj(1), 2)
                    If bHitLogMaste = -5 Then GoTo AfterSQLError

                    bHitLogByoumei = BReadWrite_NewUDLog(logflag, 2, PantbObj(2), 2)
                    If bHitLogByoumei = -5 Then GoTo AfterSQLError
                End If


            End If


            ' A sheet is skipped only when both logs report it, no earlier sheet was found
            ' unexecuted and the skip option is on. Once one sheet is missing from either log,
            ' BFoundUnexecSheet stays True and every later sheet is run.
            If (bHitLogByoumei = True And bHitLogMaste = True And BFoundUnexecSheet = False And BSkipSheet = True) Then
            Else

                If bHitLogByoumei = False Or bHitLogMaste = False Then
                    BFoundUnexecSheet = True
                End If
                ' The previous sheet's data is cleared before the next is selected. SelectSheet
                ' returns its load time in dummy, and tim adds these up for the closing load-time
                ' log line.
                UPDAGENTBYMAS.cleardata()

                UPDAGENTBYMAS.SelectSheet(sh(logflag), dummy)
                DebugoutLogFile(BLOG_FILENAME, Now & " SelectSheet " & sh(logflag) & " " & dummy & "msec")
                tim = tim + dummy
                Dim id31 As String
                ' Cell (2,1) must fit the environment: with drstype 0 it must contain IKA and with
                ' 1 CHOUZAI. A mismatch skips the sheet without counting it as executed.
                id31 = UPDAGENTBYMAS.Cells(2, 1)
                If (drstype = 0) Then
                    If InStr(id31, "IKA") <= 0 Then
                        GoTo SheetExit
                    End If
                ElseIf (drstype = 1) Then
                    If InStr(id31, "CHOUZAI") = 0 Then
                        GoTo SheetExit
                    End If
                End If

                Dim KunibetuErrMsg As Boolean = False
                KunibetuErrMsg = False
                Dim MasterType(7) As Integer
                Dim DofAppend As String

                Dim updatetype As Integer
                Dim UpdTrType As String
                ' Cell (3,1) holds the transaction tag and sets updatetype, which Write_Record and
                ' dblcount3 use: APPEND 1, UPDATE 2, UPDATE_FORCE 2 with bUPDATE_FORCE set, DELETE
                ' 3. Any other text stops the whole run at Tagerr1, not only this sheet.
                UpdTrType = UPDAGENTBYMAS.Cells(3, 1)
                bUPDATE_FORCE = False
                If UpdTrType = "<TRANSACTION:APPEND>" Then
                    updatetype = 1
                ElseIf UpdTrType = "<TRANSACTION:UPDATE>" Then
                    updatetype = 2
                ElseIf UpdTrType = "<TRANSACTION:UPDATE_FORCE>" Then
                    updatetype = 2
                    bUPDATE_FORCE = True
                ElseIf UpdTrType = "<TRANSACTION:DELETE>" Then
                    updatetype = 3
                Else
                    GoTo Tagerr1
                End If

                '種別名取得（全件、小、俗称、臨床、ICD
                Dim MasterTypeName As String
                Dim MasterTypeDBName As Integer
                ' Cell (4,1) may name several masters, and each name found sets its MasterType
                ' slot. MasterTypeDBName keeps the group of the last match in this order: 0 for
                ' full and small, 1 for alias, 2 for clinical and ICD10, 3 for the two title
                ' masters. For example, a cell naming both the full and the clinical master writes
                ' to slots 1 and 4 but builds the group-2 key for both.
                MasterTypeName = UPDAGENTBYMAS.Cells(4, 1)
                If (InStr(MasterTypeName, "全件マスター") <> 0) Then
                    MasterType(1) = 1
                    MasterTypeDBName = 0
                Else
                    MasterType(1) = 0
                End If
                If (InStr(MasterTypeName, "小マスター") <> 0) Then
                    MasterType(2) = 1
                    MasterTypeDBName = 0
                Else
                    MasterType(2) = 0
                End If
                If (InStr(MasterTypeName, "俗称マスター") <> 0) Then
                    MasterType(3) = 1
                    MasterTypeDBName = 1
                Else
                    MasterType(3) = 0
                End If
                If (InStr(MasterTypeName, "臨床マスター") <> 0) Then
                    MasterType(4) = 1
                    MasterTypeDBName = 2
                Else
                    MasterType(4) = 0
                End If
                If (InStr(MasterTypeName, "ICD10マスター") <> 0) Then
                    MasterType(5) = 1
                    MasterTypeDBName = 2
                Else
                    MasterType(5) = 0
                End If
                If (InStr(MasterTypeName, "臨床タイトルマスター") <> 0) Then
                    MasterType(6) = 1
                    MasterTypeDBName = 3
                Else
                    MasterType(6) = 0
                End If
                If (InStr(MasterTypeName, "ICD10タイトルマスター") <> 0) Then
                    MasterType(7) = 1
                    MasterTypeDBName = 3
                Else
                    MasterType(7) = 0
                End If

                Dim IKOUCount As Integer
                ' The same cell can carry an <IKOU_MASTER> tag that picks a Taio.mdb action for
                ' each row: DELETE 1, UPDATE 2, APPEND 3, UPDATE_IKOU_ONLY 4. Mode 4 also clears
                ' the two field-check flags so the KAKIKAEMOTO_HAISHI_DATE columns are checked
                ' again on this sheet's first row.
                If InStr(MasterTypeName, "<IKOU_MASTER>") <> 0 Then
                    If InStr(MasterTypeName, "<IKOU_MASTER>DELETE</IKOU_MASTER>") <> 0 Then
                        IKOUCount = 1
                    ElseIf InStr(MasterTypeName, "<IKOU_MASTER>UPDATE</IKOU_MASTER>") <> 0 Then
                        IKOUCount = 2
                    ElseIf InStr(MasterTypeName, "<IKOU_MASTER>APPEND</IKOU_MASTER>") <> 0 Then
                        IKOUCount = 3
                    ElseIf InStr(MasterTypeName, "<IKOU_MASTER>UPDATE_IKOU_ONLY</IKOU_MASTER>") <> 0 Then
                        IKOUCount = 4
                        g_KAKIKAEMOTO_HAISHI_DATE_IKOU = 0
                        g_KAKIKAEMOTO_HAISHI_DATE_UserShitei = 0
                    End If
                Else
                    IKOUCount = 0
                End If
                ' A sheet must name at least one master or one IKOU action; otherwise its tags
                ' count as wrong and the run stops.
                If MasterType(1) <> 1 And MasterType(2) <> 1 And MasterType(3) <> 1 And MasterType(4) <> 1 And MasterType(5) <> 1 And MasterType(6) <> 1 And MasterType(7) <> 1 And IKOUCount <> 2 And IKOUCount <> 1 And IKOUCount <> 3 And IKOUCount <> 4 Then
                    GoTo Tagerr1
                End If
                DebugoutLogFile(BLOG_FILENAME, Now & " mastertype checked")

                ' Masters 3, 4, 5 and 7 get a control on first use and are opened again on each
                ' sheet that names them, and 3 to 5 are closed after each sheet. A -2 from open or
                ' attach is a timeout; any other failure releases the control and ends the run at
                ' SheetExitO.
                If MasterType(3) = 1 Then
                    If (PantbObj(3) Is Nothing) Then
                        PantbObj(3) = VB.CreateObject("pantb32.CPantbCtrl")
                    End If
                    RC2 = PantbObj(3).OpenDB("byzmaste.dbf", "BYZIDCOD.NDX,BYZGROUP.NDX")

                    If RC2 = -2 Then GoTo AfterSQLError
                    RC3 = PantbObj(3).AttachIndex("BYZIDCOD.NDX")

                    If RC3 = -2 Then GoTo AfterSQLError
                    If RC2 = 0 And RC3 = 0 Then
                    Else
                        If bHideMessage = False Then
                            dummy = MsgBox("俗称マスタへのアクセスが正しく行われませんでした。サポート担当までご連絡下さい。")

                        End If
                        PantbObj(3) = Nothing
                        GoTo SheetExitO
                    End If
                End If
                If MasterType(4) = 1 Then
                    If (PantbObj(4) Is Nothing) Then
                        PantbObj(4) = VB.CreateObject("pantb32.CPantbCtrl")
                    End If
                    ' The clinical master attaches BYKRLKED.NDX, not the first index in its list,
                    ' as its active index, and the ICD10 master does the same with BYKILKED.NDX.
                    RC2 = PantbObj(4).OpenDB("bykrin.dbf", "BYKRIDCO.NDX,BYKRKUED.NDX,BYKRLKED.NDX")

                    If RC2 = -2 Then GoTo AfterSQLError
                    RC3 = PantbObj(4).AttachIndex("BYKRLKED.NDX")

                    If RC3 = -2 Then GoTo AfterSQLError
                    If RC2 = 0 And RC3 = 0 Then
                    Else
                        If bHideMessage = False Then
                            dummy = MsgBox("臨床ツリーマスタへのアクセスが正しく行われませんでした。サポート担当までご連絡下さい。")

                        End If
                        PantbObj(4) = Nothing
                        GoTo SheetExitO
                    End If
                End If
                If MasterType(5) = 1 Then
                    If (PantbObj(5) Is Nothing) Then
                        PantbObj(5) = VB.CreateObject("pantb32.CPantbCtrl")
                    End If
                    RC2 = PantbObj(5).OpenDB("bykicd.dbf", "BYKIIDCO.NDX,BYKIKUED.NDX,BYKILKED.NDX")

                    If RC2 = -2 Then GoTo AfterSQLError
                    RC3 = PantbObj(5).AttachIndex("BYKILKED.NDX")

                    If RC3 = -2 Then GoTo AfterSQLError
                    If RC2 = 0 And RC3 = 0 Then
                    Else
                        If bHideMessage = False Then
                            dummy = MsgBox("ＩＣＤ１０ツリーマスタへのアクセスが正しく行われませんでした。サポート担当までご連絡下さい。")

                        End If
                        PantbObj(5) = Nothing
                        GoTo SheetExitO
                    End If
                End If
                ' The clinical title master is opened only while its control is Nothing, so it
                ' stays open across sheets and is closed only after the sheet loop.
                If MasterType(6) = 1 And PantbObj(6) Is Nothing Then
                    If (PantbObj(6) Is Nothing) Then
                        PantbObj(6) = VB.CreateObject("pantb32.CPantbCtrl")
                    End If
                    RC2 = PantbObj(6).OpenDB("bykrinti.dbf", "BYKRLKET.NDX")

                    If RC2 = -2 Then GoTo AfterSQLError
                    RC3 = PantbObj(6).AttachIndex("BYKRLKET.NDX")

                    If RC3 = -2 Then GoTo AfterSQLError
                    If RC2 = 0 And RC3 = 0 Then
                    Else
                        If bHideMessage = False Then
                            dummy = MsgBox("臨床タイトルマスタへのアクセスが正しく行われませんでした。サポート担当までご連絡下さい。")

                        End If
                        PantbObj(6) = Nothing
                        GoTo SheetExitO
                    End If
                End If
                If MasterType(7) = 1 Then
                    If (PantbObj(7) Is Nothing) Then
                        PantbObj(7) = VB.CreateObject("pantb32.CPantbCtrl")
                    End If
                    RC2 = PantbObj(7).OpenDB("bykicdti.dbf", "BYKILKET.NDX")

                    If RC2 = -2 Then GoTo AfterSQLError
                    RC3 = PantbObj(7).AttachIndex("BYKILKET.NDX")

                    If RC3 = -2 Then GoTo AfterSQLError
                    If RC2 = 0 And RC3 = 0 Then
                    Else
                        If bHideMessage = False Then
                            dummy = MsgBox("ICDタイトルマスタへのアクセスが正しく行われませんでした。サポート担当までご連絡下さい。")

                        End If
                        PantbObj(7) = Nothing
                        GoTo SheetExitO
                    End If
                End If

                DebugoutLogFile(BLOG_FILENAME, Now & " TargetDB opened")

                ' Taio.mdb is needed only on IKOU sheets, and curODBC decides its folder. 0 takes
                ' the folder of byoumei.dbf as resolved by a temporary pantb32 control, and 1
                ' reads the first value of TAIO_MDB_PATH.INI under drs\win3. 2 or any other value
                ' shows a message and stops the program with End, which skips the log, the unlock
                ' and AfterFinal.
                If IKOUCount = 2 Or IKOUCount = 1 Or IKOUCount = 3 Or IKOUCount = 4 Then

                    If curODBC = 2 Then
                        If bHideMessage = False Then
                            dummy = MsgBox("drs.iniが無いため、プログラムを終了します。サポート担当までご連絡下さい。")

                        End If
                        End
                    ElseIf curODBC = 0 Then
                        Dim PantbObjTmp As Object
                        Dim curdbname As String
                        PantbObjTmp = VB.CreateObject("pantb32.CPantbCtrl")
                        curdbname = PantbObjTmp.GetFullPathFilename("byoumei.dbf")
                        curDir = Path.GetDirectoryName(Trim(curdbname))
                        PantbObjTmp = Nothing
                    ElseIf curODBC = 1 Then
                        Dim HdlFile As Integer
                        HdlFile = 2
                        FileOpen(HdlFile, curpath + "\drs\win3\TAIO_MDB_PATH.INI", OpenMode.Input)
                        Input(HdlFile, curDir)
                        FileClose(HdlFile)

                    Else
                        If bHideMessage = False Then
                            dummy = MsgBox("ODBC環境か、M16環境か不明なため、プログラムを終了します。サポート担当までご連絡下さい。")
                        End If
                        End
                    End If

                    ' One ADO connection serves the whole run, and bTAIO_ADO_Open keeps later IKOU
                    ' sheets from reconnecting. The Jet 4.0 provider is tried first and the ACE
                    ' 12.0 provider only if that Open throws; an exception from the second Open is
                    ' not caught here.
                    If bTAIO_ADO_Open = False Then
                        rsT = CreateObject("ADODB.Connection")
                        Dim err As String
                        Try

                            err = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + curDir + "\Taio.mdb"
                            rsT.Open(err)
                        Catch ex As Exception

                            err = "Provider=Microsoft.ACE.OLEDB.12.0;Data source=" + curDir + "\Taio.mdb"
                            rsT.Open(err)
                        End Try
                    End If

                    ' When the first IKOU sheet is UPDATE_IKOU_ONLY, the database is also opened
                    ' through DAO to make sure the Ikou table has an index named OLD_NCODE on the
                    ' OLD_NCODE field, and the index is created when absent. The row lookups below
                    ' select Ikou entries by OLD_ID and OLD_NCODE.
                    If IKOUCount = 4 And bTAIO_ADO_Open = False Then
                        Dim dbe As DBEngine


                        Dim DB As DAO.Database
                        dbe = New DAO.DBEngine
                        rsIkouKeika = VB.CreateObject("ADODB.Recordset")
                        rsIkouKeika.ActiveConnection = rsT
                        DB = dbe.Workspaces(0).OpenDatabase(curDir + "\Taio.mdb")
                        Dim tabD As DAO.TableDef = DB.TableDefs("Ikou")
                        Dim idx As DAO.Index
                        Dim i_i As Integer
                        Dim n_IkouNcodeIndex As Integer
                        n_IkouNcodeIndex = 0
                        ' The search stops at the first index named OLD_NCODE, and
                        ' n_IkouNcodeIndex stays 0 when there is none.
                        For i_i = 0 To tabD.Indexes.Count - 1
                            If tabD.Indexes.Item(i_i).Name = "OLD_NCODE" Then
                                n_IkouNcodeIndex = 1
                                GoTo AddOLD_NCODEindexend
                            End If
                        Next
AddOLD_NCODEindexend:

                        If n_IkouNcodeIndex = 0 Then
                            With tabD
                                idx = .CreateIndex("OLD_NCODE")
                                idx.Fields.Append(idx.CreateField("OLD_NCODE"))

                                .Indexes.Append(idx)
                            End With
                        End If
                        DB.Close()
                        tabD = Nothing
                        DB = Nothing


                    End If
                    bTAIO_ADO_Open = True
                    DebugoutLogFile(BLOG_FILENAME, Now & " Taio.mdb connected")
                End If

                ReDim SaveInf(0)
                AlternativeGRNum = 1
                Dim AlternativeDNDeadLine As Integer
                ' KU_KIKAKUS_NUM bounds the columns searched for the tag row and, one less, the
                ' columns searched for field names.
                AlternativeDNDeadLine = KU_KIKAKUS_NUM
                Dim TagAnotherLine As Integer
                TagAnotherLine = 0
                ' The tag row is the first of rows 1 to 10, scanned row by row and then column by
                ' column, that holds BY_ID, or IKOU_OLD_ID on an IKOU sheet, or BY_NAME on a
                ' title-master sheet. If none is found the tags count as wrong and the run stops.
                For j = 1 To 10
                    For Column1 = 1 To AlternativeDNDeadLine
                        If Trim(UPDAGENTBYMAS.Cells(j, Column1)) = Bfieldname(1) Or (IKOUCount > 0 And Trim(UPDAGENTBYMAS.Cells(j, Column1)) = "IKOU_OLD_ID") Or (MasterTypeDBName = 3 And Trim(UPDAGENTBYMAS.Cells(j, Column1)) = "BY_NAME") Then
                            TagAnotherLine = j
                            GoTo nexta
                        End If
                    Next Column1
                Next j
nexta:
                If TagAnotherLine = 0 Then
                    GoTo Tagerr1
                End If
                ' The number of data rows is CountCell's result minus the tag row minus one. For
                ' example, with the tag on row 5 and a result of 12, AlternativeGRNum is 6, and
                ' rows 6 to 11 are read as b runs from 1 to 6.
                AlternativeGRNum = UPDAGENTBYMAS.CountCell(TagAnotherLine, 1, "</MASTER_DATA>") - TagAnotherLine - 1
                ' For each field index from 1 to 41, the tag row is searched in columns 1 to one
                ' less than the limit used above. The first match gives BFieldPlc, and BFieldFlag
                ' tells whether the column exists; the empty-name test keeps unassigned names from
                ' matching blank cells.
                For k = 1 To 41
                    BFieldFlag(k) = False

                    For Column1 = 1 To AlternativeDNDeadLine - 1
                        If Trim(UPDAGENTBYMAS.Cells(TagAnotherLine, Column1)) = Bfieldname(k) And Bfieldname(k) <> "" Then
                            BFieldPlc(k) = Column1
                            BFieldFlag(k) = True
                            GoTo ReadTag
                        End If
                    Next Column1
ReadTag:
                Next k
                ' Plain master sheets, meaning neither IKOU nor title sheets, must have both the
                ' BY_ID and the BY_NCODE columns.
                If IKOUCount <> 1 And IKOUCount <> 2 And IKOUCount <> 3 And IKOUCount <> 4 And MasterTypeDBName <> 3 Then
                    For k = 1 To 2
                        If BFieldFlag(k) = False Then GoTo Tagerr1
                    Next k
                End If
                Dim CountFlag As Integer
                ' Every sheet needs at least one field column beyond BY_ID and BY_NCODE, counted
                ' over indexes 3 to 41.
                CountFlag = 0
                For k = 3 To 41
                    If BFieldFlag(k) = True Then CountFlag = CountFlag + 1
                Next k
                If CountFlag = 0 Then GoTo Tagerr1

                If ver_No > 8 Then
                    Me.bgWorker.ReportProgress(1, "" & "マスタへの書き込み開始・・・")
                Else
                    dummy = show_str_V7("" & "マスタへの書き込み開始・・・")

                End If
                DebugoutLogFile(BLOG_FILENAME, Now & " START LINE LOOP")
                ' In the row loop, NumOfsheet = b + TagAnotherLine is the sheet row read, while
                ' the progress text shows one more than that, over a total of AlternativeGRNum +
                ' TagAnotherLine + 1. For example, tag row 5 and b = 1 read row 6 and report row
                ' 7.
                For b = 1 To AlternativeGRNum
                    If ver_No > 8 Then
                        Me.bgWorker.ReportProgress(1, "" & sh(logflag) & "シートの" & b + TagAnotherLine + 1 & "行／" & AlternativeGRNum + TagAnotherLine + 1 & "行中　実行中････")

                    Else
                        dummy = show_str_V7("" & sh(logflag) & "シートの" & b + TagAnotherLine + 1 & "行／" & AlternativeGRNum + TagAnotherLine + 1 & "行中　実行中････")

                    End If
                    ' BShokika resets the record before each row, so no value carries over from
                    ' the previous row. err_coloring(row, 0) is called before the row is read, and
                    ' err_coloring(row, 1) is called when it fails.
                    RC2 = BShokika(ByMASNewUpd)
                    NumOfsheet = b + TagAnotherLine
                    err_coloring(NumOfsheet, 0)
                    ' Each field is copied from its column, trimmed, only when the tag row has
                    ' that column; fields with no column keep the value BShokika set.
                    If BFieldFlag(1) = True Then
                        ByMASNewUpd.BY_ID = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(1)))
                    End If
                    If BFieldFlag(2) = True Then
                        ByMASNewUpd.BY_NCODE = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(2)))
                    End If
                    If BFieldFlag(3) = True Then
                        ByMASNewUpd.BY_NAME = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(3)))
                    End If
                    If BFieldFlag(4) = True Then
                        ByMASNewUpd.BY_YOMI = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(4)))
                    End If
                    If BFieldFlag(5) = True Then
                        ByMASNewUpd.BY_SHU = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(5)))
                    End If
                    If BFieldFlag(6) = True Then
                        ByMASNewUpd.BY_CODE = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(6)))
                    End If
                    ' A blank BY_LOGIC cell also keeps the reset value, while for the other fields
                    ' a blank cell gives an empty string.
                    If BFieldFlag(7) = True Then
                        If Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(7))) <> "" Then
                            ByMASNewUpd.BY_LOGIC = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(7)))
                        End If

                    End If
                    If BFieldFlag(8) = True Then
                        ByMASNewUpd.BY_ID1 = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(8)))
                    End If
                    If BFieldFlag(9) = True Then
                        ByMASNewUpd.BY_NCODE1 = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(9)))
                    End If
                    If BFieldFlag(10) = True Then
                        ByMASNewUpd.BY_ID2 = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(10)))
                    End If
                    If BFieldFlag(11) = True Then
                        ByMASNewUpd.BY_NCODE2 = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(11)))
                    End If
                    If BFieldFlag(12) = True Then
                        ByMASNewUpd.BY_ID3 = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(12)))
                    End If
                    If BFieldFlag(13) = True Then
                        ByMASNewUpd.BY_NCODE3 = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(13)))
                    End If
                    If BFieldFlag(14) = True Then
                        ByMASNewUpd.BY_ID4 = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(14)))
                    End If
                    If BFieldFlag(15) = True Then
                        ByMASNewUpd.BY_NCODE4 = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(15)))
                    End If
                    If BFieldFlag(16) = True Then
                        ByMASNewUpd.BY_ICD = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(16)))
                    End If
                    If BFieldFlag(17) = True Then
                        ByMASNewUpd.BY_DENCD = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(17)))
                    End If
                    If BFieldFlag(18) = True Then
                        ByMASNewUpd.BY_KANRINO = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(18)))
                    End If
                    If BFieldFlag(19) = True Then
                        ByMASNewUpd.BY_GROUP = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(19)))
                    End If
                    If BFieldFlag(20) = True Then
                        ByMASNewUpd.BY_FLAG = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(20)))
                    End If
                    If BFieldFlag(23) = True Then
                        ByMASNewUpd.BY_KUBUN = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(23)))
                    End If
                    If BFieldFlag(24) = True Then
                        ByMASNewUpd.BY_EDIT = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(24)))
                    End If

                    If BFieldFlag(25) = True Then
                        ByMASNewUpd.BY_LEVEL = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(25)))
                    End If

                    If BFieldFlag(27) = True Then
                        ByMASNewUpd.BY_ZTYPE = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(27)))
                    End If
                    If BFieldFlag(29) = True Then
                        ByMASNewUpd.IKOU_OLD_ID = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(29)))
                    End If
                    If BFieldFlag(30) = True Then
                        ByMASNewUpd.IKOU_OLD_NCODE = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(30)))
                    End If
                    If BFieldFlag(36) = True Then
                        ByMASNewUpd.IKOU_OLD_NAME = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(36)))
                    End If
                    If BFieldFlag(37) = True Then
                        ByMASNewUpd.IKOU_OLD_DENCD = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(37)))
                    End If
                    ' The IKOU kind text becomes a code: 同義語 2, 類義語 3, 参考 4, 移行先無し 5. Any other
                    ' text keeps the reset value.
                    If BFieldFlag(31) = True Then
                        If Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(31))) = "同義語" Then
                            ByMASNewUpd.IKOU_IKOU_KUBUN = 2
                        ElseIf Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(31))) = "類義語" Then
                            ByMASNewUpd.IKOU_IKOU_KUBUN = 3
                        ElseIf Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(31))) = "参考" Then
                            ByMASNewUpd.IKOU_IKOU_KUBUN = 4
                        ElseIf Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(31))) = "移行先無し" Then
                            ByMASNewUpd.IKOU_IKOU_KUBUN = 5
                        End If
                    End If
                    If BFieldFlag(32) = True Then
                        ByMASNewUpd.IKOU_BY_ID = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(32)))
                    End If
                    ' IKOU_BY_NCODE is set to 0 when the kind is 5 or the column is absent, so a
                    ' row marked as having no target carries target code 0.
                    If BFieldFlag(33) = True And ByMASNewUpd.IKOU_IKOU_KUBUN <> 5 Then
                        ByMASNewUpd.IKOU_BY_NCODE = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(33)))
                    Else
                        ByMASNewUpd.IKOU_BY_NCODE = 0
                    End If
                    If BFieldFlag(34) = True Then
                        ByMASNewUpd.IKOU_BY_NAME = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(34)))
                    End If
                    If BFieldFlag(35) = True Then
                        ByMASNewUpd.IKOU_BY_DENCD = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(35)))
                    End If
                    If BFieldFlag(38) = True Then
                        ByMASNewUpd.IKOU_KAKIKAEMOTO_HAISHI_DATE = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(38)))
                    End If

                    ' Period handling runs only when fExistKigen is True. A BY_KIGEN column takes
                    ' precedence, and its blank cell keeps the reset value. Only when that column
                    ' is absent are FROM and TO used, each converted by DateToKigen, with a
                    ' missing column or blank cell counting as 0.
                    If fExistKigen = True Then
                        If BFieldFlag(39) = True Then
                            Dim henkandate As String
                            Dim henkanKigen As Long
                            If UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(39)) <> "" Then
                                henkandate = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(39)))
                                henkanKigen = DateToKigen(henkandate)
                                ByMASNewUpd.BY_KIGEN = henkanKigen
                            End If
                        ElseIf BFieldFlag(40) = True Or BFieldFlag(41) = True Then
                            Dim henkandateF As String
                            Dim henkanKigenF As Long
                            Dim henkandateT As String
                            Dim henkanKigenT As Long
                            ByMASNewUpd.BY_KIGEN = 0
                            If BFieldFlag(40) = True Then
                                If UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(40)) <> "" Then
                                    henkandateF = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(40)))
                                    henkanKigenF = DateToKigen(henkandateF)
                                Else
                                    henkanKigenF = 0
                                End If
                            Else
                                henkanKigenF = 0
                            End If

                            If BFieldFlag(41) = True Then
                                If UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(41)) <> "" Then
                                    henkandateT = Trim(UPDAGENTBYMAS.Cells(NumOfsheet, BFieldPlc(41)))
                                    henkanKigenT = DateToKigen(henkandateT)
                                Else
                                    henkanKigenT = 0
                                End If
                            Else
                                henkanKigenT = 0
                            End If
                            ' The two values are packed into one number as FROM * 65536 + TO. For
                            ' example, FROM 10 and TO 20 give 10 * 65536 + 20 = 655380, and FROM 0
                            ' with TO 20 gives 20.
                            ByMASNewUpd.BY_KIGEN = henkanKigenF * &H100 * &H100 + henkanKigenT
                        End If

                    End If

                    ' Make_dbSet builds the record from the filled fields, the transaction type
                    ' and the column map, and that record is written to each selected master.
                    ByMASNewUpd.Record = Make_dbSet(ByMASNewUpd, updatetype, BFieldFlag, BFieldPlc, NumOfsheet)
                    For Column2 = 1 To 7
                        If MasterType(Column2) = 1 Then
                            ' Groups 2 and 3 build ndx2 from "0x", two hex digits of BY_LEVEL, two
                            ' hex digits of the character code of BY_KUBUN's first letter, and
                            ' BY_EDIT from its third character on. For example, BY_LEVEL 1,
                            ' BY_KUBUN "A" (code 65, hex 41) and BY_EDIT "0x1234" give
                            ' "0x01411234". BY_EDIT needs at least two characters, or the Mid
                            ' length is negative.
                            If MasterTypeDBName = 2 Or MasterTypeDBName = 3 Then 'ICDタイトルマスタの編集区分
                                DofAppend = Hex(ByMASNewUpd.BY_LEVEL)
                                cndFirst = DofAppend.PadLeft(2, "0")

                                DofAppend = Hex(VB.Asc(Trim(ByMASNewUpd.BY_KUBUN)))
                                cndSecond = DofAppend.PadLeft(2, "0")
                                ndx2 = "0x" & cndFirst & cndSecond & Mid(Trim(ByMASNewUpd.BY_EDIT), 3, Len((Trim(ByMASNewUpd.BY_EDIT))) - 2)
                            ElseIf MasterTypeDBName = 0 Or MasterTypeDBName = 1 Then

                                ' Groups 0 and 1 build ndx1 from the trimmed BY_ID followed by
                                ' BY_NCODE in hex, padded to four digits. For example, BY_ID "A"
                                ' and BY_NCODE 300 give "A" & "012C" = "A012C", and because
                                ' PadLeft never shortens, a code above 65535 gives more digits.
                                ' The key that is not built keeps its value from an earlier row.
                                DofAppend = Hex(ByMASNewUpd.BY_NCODE)
                                DofAppend = DofAppend.PadLeft(4, "0")

                                ndx1 = Trim(ByMASNewUpd.BY_ID) & DofAppend
                            End If
                            curRecord = ByMASNewUpd.Record
                            ' Write_Record gets both keys and the group and returns a status. -5
                            ' is a timeout and aborts the run; 1, 2 and 3 count as appended,
                            ' updated and deleted; -1, -2 and -3 count as failures, and the row is
                            ' colored and logged. 0 counts as not found under the sheet's
                            ' updatetype, and 9 counts as an update whose small-master logic code
                            ' was kept, also colored and added to rcodcount.
                            ivCount = Write_Record(updatetype, PantbObj(Column2), ndx1, ndx2, curRecord, b + TagAnotherLine, MasterTypeDBName, ByMASNewUpd, Column2)
                            DebugoutLogFile(BLOG_FILENAME, Now & " WriteRecord Line:" & NumOfsheet)
                            If ivCount = -5 Then
                                GoTo AfterSQLError
                            End If

                            ' On a sheet named exactly 20060708, each row is counted as an update
                            ' whatever Write_Record returned, except -5, which has already left
                            ' the loop.
                            If sh(logflag) = "20060708" Then
                                ivCount = 2
                            End If
                            If ivCount = 1 Then
                                dblcount1(Column2, 1) = dblcount1(Column2, 1) + 1
                            ElseIf ivCount = 2 Then
                                dblcount1(Column2, 2) = dblcount1(Column2, 2) + 1
                            ElseIf ivCount = 3 Then
                                dblcount1(Column2, 3) = dblcount1(Column2, 3) + 1
                            ElseIf ivCount = -1 Then
                                KunibetuErrMsg = True
                                err_coloring(NumOfsheet, 1)
                                MakeLogFile(BLOG_FILENAME, Str(NumOfsheet) & "行をマスタに書き込めませんでした。")
                                dblcount2(Column2, 1) = dblcount2(Column2, 1) + 1
                            ElseIf ivCount = -2 Then
                                KunibetuErrMsg = True
                                err_coloring(NumOfsheet, 1)
                                MakeLogFile(BLOG_FILENAME, Str(NumOfsheet) & "行をマスタに書き込めませんでした。")
                                dblcount2(Column2, 2) = dblcount2(Column2, 2) + 1
                            ElseIf ivCount = -3 Then
                                KunibetuErrMsg = True
                                err_coloring(NumOfsheet, 1)
                                MakeLogFile(BLOG_FILENAME, Str(NumOfsheet) & "行をマスタに書き込めませんでした。")
                                dblcount2(Column2, 3) = dblcount2(Column2, 3) + 1
                            ElseIf ivCount = 0 Then
                                dblcount3(Column2, updatetype) = dblcount3(Column2, updatetype) + 1
                            ElseIf ivCount = 9 Then
                                dblcount1(Column2, 2) = dblcount1(Column2, 2) + 1
                                err_coloring(NumOfsheet, 1)
                                MakeLogFile(BLOG_FILENAME, Str(NumOfsheet) & "行は、論理コードが小マスタに既に設定されているため、小マスタの論理コードは元のまま更新しました。")

                                rcodcount = rcodcount + 1
                            End If
                        End If


                    Next Column2

                    ' IKOU actions run after the master writes for the same row, each in its own
                    ' transaction on the shared connection. OLD_ID is quoted in the SQL with inner
                    ' double quotes doubled, so ab"c becomes "ab""c", while OLD_NCODE goes in as a
                    ' bare number.
                    If IKOUCount > 0 Then
                        If IKOUCount = 1 Then
                            ' DELETE first removes the UserShitei entry for the old name whose
                            ' STATUS is 0 or 4, and then the Ikou entry. Recordset.Delete with no
                            ' argument removes only the current record, so when several rows
                            ' match, only the first of each is deleted.
                            rsT.BeginTrans()
                            rsTRS = VB.CreateObject("ADODB.Recordset")
                            rsTRS.Source = "SELECT UserShitei.* From UserShitei WHERE (((UserShitei.OLD_ID)=" & _
                                        """" & Replace(ByMASNewUpd.IKOU_OLD_ID, """", """""") & """) AND " & _
                                        "((UserShitei.OLD_NCODE)=" & ByMASNewUpd.IKOU_OLD_NCODE & ") AND " & _
                                        "(((UserShitei.STATUS)=0) OR ((UserShitei.STATUS)=4)));"

                            rsTRS.CursorType = adOpenStatic
                            rsTRS.LockType = adLockPessimistic
                            rsTRS.ActiveConnection = rsT
                            rsTRS.Open()
                            If Not (rsTRS.BOF = True And rsTRS.EOF = True) Then
                                rsTRS.Delete()
                                rsTRS.UpdateBatch()
                            End If
                            rsTRS.Close()
                            rsTRS = Nothing
                            If rsIkou Is Nothing Then
                                rsIkou = VB.CreateObject("ADODB.Recordset")
                            End If
                            rsIkou = VB.CreateObject("ADODB.Recordset")
                            rsIkou.Source = "SELECT Ikou.* From Ikou WHERE (((Ikou.OLD_ID)=" & """" & Replace(ByMASNewUpd.IKOU_OLD_ID, """", """""") & """" & ") AND ((Ikou.OLD_NCODE)=" & ByMASNewUpd.IKOU_OLD_NCODE & "));"
                            rsIkou.CursorType = adOpenStatic
                            rsIkou.LockType = adLockPessimistic
                            rsIkou.ActiveConnection = rsT
                            rsIkou.Open()
                            If Not (rsIkou.BOF = True And rsIkou.EOF = True) Then
                                rsIkou.Delete()
                                rsIkou.UpdateBatch()
                            End If
                            rsIkou.Close()
                            rsT.CommitTrans()
                            DebugoutLogFile(BLOG_FILENAME, Now & " Delete Taio.MDB:" & NumOfsheet)

                        ElseIf IKOUCount = 2 Then

                            ' UPDATE reads the UserShitei entry for the old name first. If its
                            ' first record has STATUS 1, 2 or 3, neither table is changed for this
                            ' row. With any other status, or with no entry, the target kind, code,
                            ' ID, number and name are copied into the UserShitei entry and into
                            ' the Ikou entry, each only when it exists.
                            rsT.BeginTrans()

                            rsTRS = VB.CreateObject("ADODB.Recordset")
                            rsTRS.Source = "SELECT UserShitei.* From UserShitei WHERE (((UserShitei.OLD_ID)=" & _
                                        """" & Replace(ByMASNewUpd.IKOU_OLD_ID, """", """""") & """" & ") AND " & _
                                        "((UserShitei.OLD_NCODE)=" & ByMASNewUpd.IKOU_OLD_NCODE & "));"
                            rsTRS.CursorType = adOpenStatic
                            rsTRS.LockType = adLockPessimistic
                            rsTRS.ActiveConnection = rsT
                            rsTRS.Open()
                            Dim cntKAKIKAEMOTO_HAI As Integer
                            cntKAKIKAEMOTO_HAI = 0
                            If Not (rsTRS.BOF = True And rsTRS.EOF = True) Then
                                rsTRS.MoveFirst()
                                If rsTRS.Fields("STATUS") = 1 Or rsTRS.Fields("STATUS") = 2 Or rsTRS.Fields("STATUS") = 3 Then
                                    cntKAKIKAEMOTO_HAI = 1
                                ElseIf rsTRS.Fields("STATUS") = 0 Or rsTRS.Fields("STATUS") = 4 Then
                                    cntKAKIKAEMOTO_HAI = 0
                                End If
                            End If


                            If cntKAKIKAEMOTO_HAI <> 1 Then


                                If Not (rsTRS.BOF = True And rsTRS.EOF = True) Then
                                    rsTRS.Fields("IKOU_KUBUN") = ByMASNewUpd.IKOU_IKOU_KUBUN
                                    rsTRS.Fields("BY_DENCD") = ByMASNewUpd.IKOU_BY_DENCD
                                    rsTRS.Fields("BY_ID") = ByMASNewUpd.IKOU_BY_ID
                                    rsTRS.Fields("BY_NCODE") = ByMASNewUpd.IKOU_BY_NCODE
                                    rsTRS.Fields("BY_NAME") = ByMASNewUpd.IKOU_BY_NAME
                                    rsTRS.Update()

                                End If

                                If rsIkou Is Nothing Then
                                    rsIkou = VB.CreateObject("ADODB.Recordset")
                                End If
                                rsIkou.Source = "SELECT Ikou.* From Ikou WHERE (((Ikou.OLD_ID)=" & """" & Replace(ByMASNewUpd.IKOU_OLD_ID, """", """""") & """" & ") AND ((Ikou.OLD_NCODE)=" & ByMASNewUpd.IKOU_OLD_NCODE & "));"


                                rsIkou.CursorType = adOpenStatic
                                rsIkou.LockType = adLockPessimistic
                                rsIkou.ActiveConnection = rsT
                                rsIkou.Open()
                                If Not (rsIkou.BOF = True And rsIkou.EOF = True) Then
                                    rsIkou.Fields("IKOU_KUBUN") = ByMASNewUpd.IKOU_IKOU_KUBUN
                                    rsIkou.Fields("BY_DENCD") = ByMASNewUpd.IKOU_BY_DENCD
                                    rsIkou.Fields("BY_ID") = ByMASNewUpd.IKOU_BY_ID
                                    rsIkou.Fields("BY_NCODE") = ByMASNewUpd.IKOU_BY_NCODE
                                    rsIkou.Fields("BY_NAME") = ByMASNewUpd.IKOU_BY_NAME
                                    rsIkou.Update()
                                End If
                                rsIkou.Close()
                                DebugoutLogFile(BLOG_FILENAME, Now & " Update Taio.MDB:" & NumOfsheet)
                            End If
                            ' rsTRS is closed and the transaction committed on both branches,
                            ' including when the update was held back by STATUS.
                            rsTRS.Close()
                            rsTRS = Nothing
                            rsT.CommitTrans()
                        ElseIf IKOUCount = 4 Then
                            ' UPDATE_IKOU_ONLY makes sure, once per sheet, that the IKOU and
                            ' UserShitei tables have the KAKIKAEMOTO_HAISHI_DATE column, adding it
                            ' with AddFukugouFields when CheckFields reports it missing. It then
                            ' writes that date into the Ikou entry for the old name, when one
                            ' exists; UserShitei gets no value here.
                            Dim itemp3 As Integer
                            rsT.BeginTrans()
                            If g_KAKIKAEMOTO_HAISHI_DATE_IKOU = 0 Then
                                If CheckFields(rsT, "IKOU", "KAKIKAEMOTO_HAISHI_DATE") = False Then itemp3 = AddFukugouFields(rsT, "IKOU")
                                g_KAKIKAEMOTO_HAISHI_DATE_IKOU = 1
                            End If

                            If g_KAKIKAEMOTO_HAISHI_DATE_UserShitei = 0 Then
                                If CheckFields(rsT, "UserShitei", "KAKIKAEMOTO_HAISHI_DATE") = False Then itemp3 = AddFukugouFields(rsT, "UserShitei")
                                g_KAKIKAEMOTO_HAISHI_DATE_UserShitei = 1
                            End If

                            If rsIkou Is Nothing Then
                                rsIkou = VB.CreateObject("ADODB.Recordset")
                            End If

                            rsIkou.Source = "SELECT Ikou.* From Ikou WHERE (((Ikou.OLD_ID)=" & """" & Replace(ByMASNewUpd.IKOU_OLD_ID, """", """""") & """" & ") AND ((Ikou.OLD_NCODE)=" & ByMASNewUpd.IKOU_OLD_NCODE & "));"
                            rsIkou.CursorType = adOpenStatic
                            rsIkou.LockType = adLockPessimistic
                            rsIkou.ActiveConnection = rsT
                            rsIkou.Open()
                            If Not (rsIkou.BOF = True And rsIkou.EOF = True) Then
                                rsIkou.Fields("KAKIKAEMOTO_HAISHI_DATE") = ByMASNewUpd.IKOU_KAKIKAEMOTO_HAISHI_DATE
                                rsIkou.Update()
                                DebugoutLogFile(BLOG_FILENAME, Now & " Update Kigen Taio.MDB:" & NumOfsheet)
                            End If

                            rsIkou.Close()
                            rsT.CommitTrans()

                        ElseIf IKOUCount = 3 Then
                            ' APPEND adds an Ikou entry for the old name only when none exists; an
                            ' existing entry is left as it is, and nothing is logged or counted
                            ' for it.
                            rsT.BeginTrans()
                            If rsIkou Is Nothing Then
                                rsIkou = VB.CreateObject("ADODB.Recordset")
                            End If
                            rsIkou.Source = "SELECT Ikou.* From Ikou WHERE (((Ikou.OLD_ID)=" & """" & Replace(ByMASNewUpd.IKOU_OLD_ID, """", """""") & """" & ") AND ((Ikou.OLD_NCODE)=" & ByMASNewUpd.IKOU_OLD_NCODE & "));"
                            rsIkou.CursorType = adOpenStatic
                            rsIkou.LockType = adLockPessimistic
                            rsIkou.ActiveConnection = rsT
                            rsIkou.Open()
                            If Not (rsIkou.BOF = True And rsIkou.EOF = True) Then
                            Else
                                rsIkou.AddNew()
                                rsIkou.Fields("OLD_DENCD") = ByMASNewUpd.IKOU_OLD_DENCD
                                rsIkou.Fields("OLD_ID") = ByMASNewUpd.IKOU_OLD_ID
                                rsIkou.Fields("OLD_NCODE") = ByMASNewUpd.IKOU_OLD_NCODE
                                rsIkou.Fields("OLD_NAME") = ByMASNewUpd.IKOU_OLD_NAME
                                rsIkou.Fields("IKOU_KUBUN") = ByMASNewUpd.IKOU_IKOU_KUBUN
                                rsIkou.Fields("BY_DENCD") = ByMASNewUpd.IKOU_BY_DENCD
                                rsIkou.Fields("BY_ID") = ByMASNewUpd.IKOU_BY_ID
                                rsIkou.Fields("BY_NCODE") = ByMASNewUpd.IKOU_BY_NCODE
                                rsIkou.Fields("BY_NAME") = ByMASNewUpd.IKOU_BY_NAME
                                rsIkou.Update()
                                DebugoutLogFile(BLOG_FILENAME, Now & " Append Taio.MDB:" & NumOfsheet)
                            End If

                            rsIkou.Close()
                            rsT.CommitTrans()

                        End If
                    End If
                Next b
                ' After the rows, masters 1 and 2 are recorded in the update log with mode 1 only
                ' when no row failed. Masters 3 to 5 that this sheet opened are closed, while 1
                ' and 2 stay open for the next sheet.
                For Column2 = 1 To 5
                    If (KunibetuErrMsg = False And (Column2 = 1 Or Column2 = 2)) Then
                        RC = BReadWrite_NewUDLog(logflag, Column2, PantbObj(Column2), 1)
                        If RC = -5 Then GoTo AfterSQLError

                    End If
                    If MasterType(Column2) = 1 Then
                        If Column2 <> 6 Then
                            If Column2 <> 1 And Column2 <> 2 Then
                                RC2 = PantbObj(Column2).CloseDB

                            End If
                        End If
                    End If

                Next Column2
                If ver_No > 8 Then
                    Me.bgWorker.ReportProgress(4)
                End If
                ' The sheet name goes to the log, with _failed appended when any row failed.
                ' NoSheetExecuted turns False even for a sheet with failures.
                SheetName = sh(logflag)
                If KunibetuErrMsg = False Then
                    MakeLogFile(BLOG_FILENAME, SheetName)

                Else
                    MakeLogFile(BLOG_FILENAME, SheetName & "_failed")
                    KunibetuErrMsg = False
                End If
                NoSheetExecuted = False
            End If


' Skipped and completed sheets both arrive here, and the table name read at the top of this pass
' becomes the previous name for the next pass.
SheetExit:


            curSheetName = ma_nextsheet_errcolor
        Next logflag


        ' After all sheets, the main masters are closed and reopened on new controls, and their
        ' indexes are rebuilt with CreateIndexEx, five for BY_MASTE.DBF and three for byoumei.dbf.
        ' Any exception in this block is swallowed, so a failed rebuild still lets the run finish
        ' and report.
        Try

            RC2 = PantbObj(1).closeDB
            RC2 = PantbObj(2).closeDB

            Dim PandbObjBYZMASTER As Object

            Dim PandbObjBYKRIN As Object

            PandbObjBYZMASTER = VB.CreateObject("pantb32.CPantbCtrl")
            PandbObjBYKRIN = VB.CreateObject("pantb32.CPantbCtrl")

            RC2 = PandbObjBYZMASTER.OpenDB("BY_MASTE.DBF", "BYMIDCOD.NDX,BYMCODE.NDX,BYMYOMI.NDX,BYMDENCD.NDX,BYMYOMI2.NDX")
            RC2 = PandbObjBYKRIN.OpenDB("byoumei.dbf", "BY_IDCOD.NDX,BY_YOMI.NDX,BY_CODE.NDX")
            CurNdx = "BYMCODE.NDX"
            curKey = "BY_CODE"

            If ver_No > 8 Then Me.bgWorker.ReportProgress(1, "" & "BY_MASTE.DBFのインデックス" & CurNdx & "を作成中 暫くお待ちください")

            RC2 = PandbObjBYZMASTER.CreateIndexEx(CurNdx, curKey, "")
            MakeLogFile(BLOG_FILENAME, Now & " " & "BY_MASTE.DBF " & CurNdx & " " & curKey & " 作成終了")

            CurNdx = "BYMYOMI.NDX"
            curKey = "BY_ID BY_YOMI BY_NCODE"

            If ver_No > 8 Then Me.bgWorker.ReportProgress(1, "" & "BY_MASTE.DBFのインデックス" & CurNdx & "を作成中 暫くお待ちください")

            RC2 = PandbObjBYZMASTER.CreateIndexEx(CurNdx, curKey, "")
            MakeLogFile(BLOG_FILENAME, Now & " " & "BY_MASTE.DBF " & CurNdx & " " & curKey & " 作成終了")
            CurNdx = "BYMIDCOD.NDX"
            curKey = "BY_ID BY_NCODE"

            If ver_No > 8 Then Me.bgWorker.ReportProgress(1, "" & "BY_MASTE.DBFのインデックス" & CurNdx & "を作成中 暫くお待ちください")

            RC2 = PandbObjBYZMASTER.CreateIndexEx(CurNdx, curKey, "")
            MakeLogFile(BLOG_FILENAME, Now & " " & "BY_MASTE.DBF " & CurNdx & " " & curKey & " 作成終了")

            CurNdx = "BYMDENCD.NDX"
            curKey = "BY_DENCD"

            If ver_No > 8 Then Me.bgWorker.ReportProgress(1, "" & "BY_MASTE.DBFのインデックス" & CurNdx & "を作成中 暫くお待ちください")

            RC2 = PandbObjBYZMASTER.CreateIndexEx(CurNdx, curKey, "")
            MakeLogFile(BLOG_FILENAME, Now & " " & "BY_MASTE.DBF " & CurNdx & " " & curKey & " 作成終了")

            CurNdx = "BYMYOMI2.NDX"
            curKey = "BY_YOMI BY_NCODE"

            If ver_No > 8 Then Me.bgWorker.ReportProgress(1, "" & "BY_MASTE.DBFのインデックス" & CurNdx & "を作成中 暫くお待ちください")

            RC2 = PandbObjBYZMASTER.CreateIndexEx(CurNdx, curKey, "")
            MakeLogFile(BLOG_FILENAME, Now & " " & "BY_MASTE.DBF " & CurNdx & " " & curKey & " 作成終了")

            PandbObjBYZMASTER.closeDB()

            PandbObjBYZMASTER = Nothing

            CurNdx = "BY_CODE.NDX"
            curKey = "BY_CODE"

            If ver_No > 8 Then Me.bgWorker.ReportProgress(1, "" & "byoumei.DBFのインデックス" & CurNdx & "を作成中 暫くお待ちください")

            RC2 = PandbObjBYKRIN.CreateIndexEx(CurNdx, curKey, "")
            MakeLogFile(BLOG_FILENAME, Now & " " & "Byoumei.dbf " & CurNdx & " " & curKey & " 作成終了")
            CurNdx = "BY_YOMI.NDX"
            curKey = "BY_ID BY_YOMI"

            If ver_No > 8 Then Me.bgWorker.ReportProgress(1, "" & "byoumei.DBFのインデックス" & CurNdx & "を作成中 暫くお待ちください")

            RC2 = PandbObjBYKRIN.CreateIndexEx(CurNdx, curKey, "")
            MakeLogFile(BLOG_FILENAME, Now & " " & "Byoumei.dbf " & CurNdx & " " & curKey & " 作成終了")
            CurNdx = "BY_IDCOD.NDX"
            curKey = "BY_ID BY_NCODE"

            If ver_No > 8 Then Me.bgWorker.ReportProgress(1, "" & "byoumei.DBFのインデックス" & CurNdx & "を作成中 暫くお待ちください")

            RC2 = PandbObjBYKRIN.CreateIndexEx(CurNdx, curKey, "")
            MakeLogFile(BLOG_FILENAME, Now & " " & "Byoumei.dbf " & CurNdx & " " & curKey & " 作成終了")
            PandbObjBYKRIN.closeDB()
            PandbObjBYKRIN = Nothing

        Catch ex As Exception
        End Try

        PELSANIAMAIN.WriteLog("ALL SHEETS in UPDAGENT_BYMAS ARE CHECKED")
        MakeLogFile(BLOG_FILENAME, "ALL SHEETS in UPDAGENT_BYMAS ARE CHECKED")
        sw_stop_log(BLOG_FILENAME, "SHEET LOOPTIME", sw_part)
        MakeLogFile(BLOG_FILENAME, "SHEET LOADTIME(msec):" & tim)

        ' Taio.mdb is compacted only when it was connected in this run. The connection is closed
        ' first so the file is free, and a leftover Taio_tmp.mdb is deleted because the JRO
        ' compact writes to a new file. The existing TAIO.MDB is removed and the copy renamed only
        ' after the compact returns, so an exception there leaves the existing file in place and
        ' is not reported.
        rsIkou = Nothing
        If bTAIO_ADO_Open = True Then
            rsIkouKeika = Nothing
            If Not (rsT Is Nothing) Then

                rsT.Close()

            End If
            rsT = Nothing
            If ver_No > 8 Then Me.bgWorker.ReportProgress(1, "" & "Taio.MDBの最適化処理中")
            Dim taioName As String
            Dim taioTmpName As String
            taioName = curDir + "\TAIO.MDB"

            taioTmpName = curDir + "\Taio_tmp.mdb"

            If File.Exists(taioTmpName) Then
                File.Delete(taioTmpName)

            End If
            Dim dbe As JRO.JetEngine
            dbe = New JRO.JetEngine
            Try
                MakeLogFile(BLOG_FILENAME, taioName & "の最適化開始 " & Now)
                dbe.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & taioName, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & taioTmpName)
                Kill(taioName)
                My.Computer.FileSystem.RenameFile(taioTmpName, "TAIO.MDB")
                MakeLogFile(BLOG_FILENAME, taioName & "の最適化終了" & Now)

            Catch ex As Exception

            End Try
            If ver_No > 8 Then Me.bgWorker.ReportProgress(1, "" & "Taio.MDBの最適化終了")

        End If
        ' The by_maste lock is released here on the normal path. lock_set is still True, but
        ' PantbObj(1) is set to Nothing just below, so AfterFinal skips its unlock block.
        If lock_set Then
            RC = PantbObj(1).hdbfUNlock
            If RC = -2 Then GoTo AfterSQLError
        End If

        PantbObj(1) = Nothing
        PantbObj(2) = Nothing

        ' The clinical title master is the one extra control kept open across sheets, so it is
        ' closed here.
        If PantbObj(6) Is Nothing Then
        Else
            RC2 = PantbObj(6).CloseDB
            If RC2 = -2 Then GoTo AfterSQLError
            PantbObj(6) = Nothing

        End If
        logmsg = ""

        ' The run counts as successful when every failure tally in dblcount2 and the listed
        ' not-found tallies in dblcount3 for append and update are zero. Not-found deletes do not
        ' fail the run; for masters 3 to 5 they only switch to the longer message that reports
        ' them.
        ExeTrue = False
        If dblcount2(1, 1) = 0 And dblcount2(1, 2) = 0 And dblcount2(2, 1) = 0 And _
           dblcount2(2, 2) = 0 And dblcount2(3, 1) = 0 And dblcount2(3, 2) = 0 And _
           dblcount2(3, 3) = 0 And dblcount2(4, 1) = 0 And dblcount2(4, 2) = 0 And _
           dblcount2(4, 3) = 0 And dblcount2(5, 1) = 0 And dblcount2(5, 2) = 0 And dblcount2(5, 3) = 0 And dblcount2(6, 1) = 0 And dblcount2(6, 2) = 0 And dblcount2(6, 3) = 0 And _
           dblcount2(7, 1) = 0 And dblcount2(7, 2) = 0 And dblcount2(7, 3) = 0 And _
           dblcount3(1, 1) = 0 And dblcount3(1, 2) = 0 And _
           dblcount3(2, 1) = 0 And _
           dblcount3(3, 1) = 0 And dblcount3(3, 2) = 0 And _
           dblcount3(4, 1) = 0 And dblcount3(4, 2) = 0 And _
           dblcount3(5, 1) = 0 And dblcount3(5, 2) = 0 And _
           dblcount3(6, 1) = 0 And dblcount3(6, 2) = 0 And _
           dblcount3(7, 1) = 0 And dblcount3(7, 2) = 0 Then


            If dblcount3(3, 3) = 0 And dblcount3(4, 3) = 0 And dblcount3(5, 3) = 0 Then

                logmsg = "病名マスターの更新は正しく完了しました。" & vbCrLf & vbCrLf & vbCrLf & _
                         "全件マスターに対し、" & (dblcount1(1, 1)) & "件の項目が追加され、" & dblcount1(1, 2) & "件が更新されました。" & vbCrLf & vbCrLf & _
                         "小マスターに対し、" & (dblcount1(2, 1)) & "件の項目が追加され、" & dblcount1(2, 2) & "件が更新されました。" & vbCrLf & vbCrLf & _
                         "俗称マスターに対し、" & (dblcount1(3, 1)) & "件の項目が追加され、" & (dblcount1(3, 2)) & "件が更新され," & (dblcount1(3, 3)) & "件が削除されました。" & vbCrLf & vbCrLf & _
                         "臨床マスターに対し、" & (dblcount1(4, 1)) & "件の項目が追加され、" & (dblcount1(4, 2)) & "件が更新され," & (dblcount1(4, 3)) & "件が削除されました。" & vbCrLf & vbCrLf & _
                         "ＩＣＤマスターに対し、" & (dblcount1(5, 1)) & "件の項目が追加され、" & (dblcount1(5, 2)) & "件が更新され," & (dblcount1(5, 3)) & "件が削除されました。" & vbCrLf & vbCrLf & _
                         "臨床タイトルマスターに対し、" & (dblcount1(6, 1)) & "件の項目が追加され、" & (dblcount1(6, 2)) & "件が更新され," & (dblcount1(6, 3)) & "件が削除されました。" & vbCrLf & vbCrLf & _
                         "ＩＣＤタイトルマスターに対し、" & (dblcount1(7, 1)) & "件の項目が追加され、" & (dblcount1(7, 2)) & "件が更新され," & (dblcount1(7, 3)) & "件が削除されました。"
                If rcodcount > 0 Then
                    logmsg = logmsg + vbCrLf & vbCrLf & "小マスタに対し、" & rcodcount & "件の項目で論理コードが既に異なる値で設定されていたので、論理コードの更新のみスキップしました。詳細はログファイルを見て下さい。"

                End If

            Else
                logmsg = "病名マスターの更新は正しく完了しました。" & vbCrLf & vbCrLf & vbCrLf & _
                         "全件マスターに対し、" & (dblcount1(1, 1)) & "件の項目が追加され、" & dblcount1(1, 2) & "件が更新されました。" & vbCrLf & vbCrLf & _
                         "小マスターに対し、" & (dblcount1(2, 1)) & "件の項目が追加され、" & dblcount1(2, 2) & "件が更新されました。" & vbCrLf & vbCrLf & _
                         "俗称マスターに対し、" & (dblcount1(3, 1)) & "件の項目が追加され、" & _
                                  (dblcount1(3, 2)) & "件が更新され," & (dblcount1(3, 3)) & "件が削除され," & dblcount3(3, 3) & "件がもとのテーブルに存在しませんでした。" & vbCrLf & vbCrLf & _
                         "臨床マスターに対し、" & (dblcount1(4, 1)) & "件の項目が追加され、" & _
                                 (dblcount1(4, 2)) & "件が更新され," & (dblcount1(4, 3)) & "件が削除され," & dblcount3(4, 3) & "件がもとのテーブルに存在しませんでした。" & vbCrLf & vbCrLf & _
                         "ＩＣＤマスターに対し、" & (dblcount1(5, 1)) & "件の項目が追加され、" & _
                                  (dblcount1(5, 2)) & "件が更新され," & (dblcount1(5, 3)) & "件が削除され," & dblcount3(5, 3) & "件がもとのテーブルに存在しませんでした。" & vbCrLf & vbCrLf & _
                         "臨床タイトルマスターに対し、" & (dblcount1(6, 1)) & "件の項目が追加され、" & _
                                         (dblcount1(6, 2)) & "件が更新され," & (dblcount1(6, 3)) & "件が削除され," & dblcount3(6, 3) & "件がもとのテーブルに存在しませんでした。" & vbCrLf & vbCrLf & _
                         "ＩＣＤタイトルマスターに対し、" & (dblcount1(7, 1)) & "件の項目が追加され、" & _
                                         (dblcount1(7, 2)) & "件が更新され," & (dblcount1(7, 3)) & "件が削除され," & dblcount3(7, 3) & "件がもとのテーブルに存在しませんでした。"
            End If
            If rcodcount > 0 Then
                logmsg = logmsg + vbCrLf & vbCrLf & "小マスタに対し、" & rcodcount & "件の項目で論理コードが既に異なる値で設定されていたので、論理コードの更新のみスキップしました。詳細はログファイルを見て下さい。"

            End If
            ExeTrue = True
        Else
            ' On failure, each non-zero failure or not-found tally adds its own sentence, followed
            ' by the log path and a note that failed rows are colored on the sheet.
            logmsg = "病名マスター更新作業は終了しましたが、一部にエラーが発生しました。" + vbCrLf
            If dblcount2(1, 1) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "全件マスターに対する追加で" + (CStr(dblcount2(1, 1)) + "件が追加されませんでした。")
            If dblcount2(1, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "全件マスターに対する更新で" + CStr(dblcount2(1, 2)) + "件が更新されませんでした。"
            If dblcount3(1, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "全件マスターに対する更新で、更新しようとした病名のうち、" + CStr(dblcount3(1, 2)) + "件が存在しません。"

            If dblcount2(2, 1) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "小マスターに対する追加で" + (CStr(dblcount2(2, 1)) + "件が追加されませんでした。")
            If dblcount2(2, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "小マスターに対する更新で" + CStr(dblcount2(2, 2)) + "件が更新されませんでした。"
            If dblcount3(2, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "小マスターに対する更新で、更新しようとした病名のうち、" + CStr(dblcount3(2, 2)) + "件が存在しません。"

            If dblcount2(3, 1) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "俗称マスターに対する追加で" + (CStr(dblcount2(3, 1)) + "件が追加されませんでした。")
            If dblcount2(3, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "俗称マスターに対する更新で" + CStr(dblcount2(3, 2)) + "件が更新されませんでした。"
            If dblcount3(3, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "俗称マスターに対する更新で、更新しようとした病名のうち、" + CStr(dblcount3(3, 2)) + "件が存在しません。"
            If dblcount2(3, 3) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "俗称マスターに対する削除で" + CStr(dblcount2(3, 3)) + "件が削除されませんでした。"
            If dblcount3(3, 3) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "俗称マスターに対する削除で、更新しようとした病名のうち、" + CStr(dblcount3(3, 3)) + "件が存在しません。"

            If dblcount2(4, 1) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "臨床マスターに対する追加で" + (CStr(dblcount2(4, 1)) + "件が追加されませんでした。")
            If dblcount2(4, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "臨床マスターに対する更新で" + CStr(dblcount2(4, 2)) + "件が更新されませんでした。"
            If dblcount3(4, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "臨床マスターに対する更新で、更新しようとした病名のうち、" + CStr(dblcount3(4, 2)) + "件が存在しません。"
            If dblcount2(4, 3) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "臨床マスターに対する削除で" + CStr(dblcount2(4, 3)) + "件が削除されませんでした。"
            If dblcount3(4, 3) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "臨床マスターに対する削除で、削除しようとした病名のうち、" + CStr(dblcount3(4, 3)) + "件が存在しません。"

            If dblcount2(5, 1) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "ＩＣＤマスターに対する追加で" + (CStr(dblcount2(5, 1)) + "件が追加されませんでした。")
            If dblcount2(5, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "ＩＣＤマスターに対する更新で" + CStr(dblcount2(5, 2)) + "件が更新されませんでした。"
            If dblcount3(5, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "ＩＣＤマスターに対する更新で、更新しようとした病名のうち、" + CStr(dblcount3(5, 2)) + "件が存在しません。"
            If dblcount2(5, 3) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "ＩＣＤマスターに対する削除で" + CStr(dblcount2(5, 3)) + "件が削除されませんでした。"
            If dblcount3(5, 3) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "ＩＣＤマスターに対する削除で、削除しようとした病名のうち、" + CStr(dblcount3(5, 3)) + "件が存在しません。"

            If dblcount2(6, 1) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "臨床タイトルマスターに対する追加で" + (CStr(dblcount2(6, 1)) + "件が追加されませんでした。")
            If dblcount2(6, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "臨床タイトルマスターに対する更新で" + CStr(dblcount2(6, 2)) + "件が更新されませんでした。"
            If dblcount3(6, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "臨床タイトルマスターに対する更新で、更新しようとした病名のうち、" + CStr(dblcount3(6, 2)) + "件が存在しません。"
            If dblcount2(6, 3) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "臨床タイトルマスターに対する削除で" + CStr(dblcount2(6, 3)) + "件が削除されませんでした。"
            If dblcount3(6, 3) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "臨床タイトルマスターに対する削除で、削除しようとした病名のうち、" + CStr(dblcount3(6, 3)) + "件が存在しません。"

            If dblcount2(7, 1) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "ＩＣＤタイトルマスターに対する追加で" + (CStr(dblcount2(7, 1)) + "件が追加されませんでした。")
            If dblcount2(7, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "ＩＣＤタイトルマスターに対する更新で" + CStr(dblcount2(7, 2)) + "件が更新されませんでした。"
            If dblcount3(7, 2) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "ＩＣＤタイトルマスターに対する更新で、更新しようとした病名のうち、" + CStr(dblcount3(7, 2)) + "件が存在しません。"
            If dblcount2(7, 3) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "ＩＣＤタイトルマスターに対する削除で" + CStr(dblcount2(7, 3)) + "件が削除されませんでした。"
            If dblcount3(7, 3) > 0 Then logmsg = logmsg + vbCrLf + vbCrLf + "ＩＣＤタイトルマスターに対する削除で、削除しようとした病名のうち、" + CStr(dblcount3(7, 3)) + "件が存在しません。"


            logmsg = logmsg + vbCrLf + vbCrLf + vbCrLf + "失敗の情報は" + curpath + "\drs\win3\BYOUMEI_APPEND_AND_UPDATE_AND_DELETE.LOGに出力しました。" + vbCrLf + _
                        "また、Excelシート上に、色付けしております。" + vbCrLf + _
                        "エラー情報を確認後、サポート担当までご連絡下さい。"
        End If

        ' The SAVESHEETNAMEINDB marker is written only when Bcheck_in_logfile did not report it at
        ' the start.
        If b_db_session_start = False Then MakeLogFile(BLOG_FILENAME, SAVESHEETNAMEINDB)
        MakeLogFile(BLOG_FILENAME, logmsg)
        MakeLogFile(BLOG_FILENAME, Now & " 終了")
        If ver_No > 8 Then Me.bgWorker.ReportProgress(4)
        dummy2 = 0
        ' The summary box appears only when messages are not hidden and either no drive letter was
        ' preset or the run failed. With ExcelC set, it is shown again in the foreground
        ' regardless of bHideMessage, and the application exits after MACRORESULT is set.
        If Len(DRSDriveLetter) = 0 Or ExeTrue = False Then
            If bHideMessage = False Then

                dummy2 = MsgBox(logmsg, , "病名登録と更新、削除")

            End If
        End If

        If ExcelC = True Then
            dummy2 = VB.MsgBox(logmsg, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.OkOnly, "病名登録と更新、削除")

        End If

        ' MACRORESULT stays empty when no sheet got through its row loop, even if the run
        ' otherwise ended normally.
        If NoSheetExecuted = False Then
            If ExeTrue = True Then
                MACRORESULT = "病名マスタを更新しました(実行時ログ=" & curpath & "\drs\win3\BYOUMEI_APPEND_AND_UPDATE_AND_DELETE.LOG)"

            Else
                MACRORESULT = "病名マスタの更新に失敗しました。サポートまでご連絡ください。(実行時ログ=" & curpath & "\drs\win3\BYOUMEI_APPEND_AND_UPDATE_AND_DELETE.LOG)"
            End If
        Else
            MACRORESULT = ""
        End If

        If ExcelC = True Then
            Application.Exit()
        End If
        GoTo AfterFinal

' Tagerr1, SheetExitO and MACROExit set the failure MACRORESULT and jump to AfterFinal. Lockdbf
' and AfterSQLError only show and log their messages, and AfterSQLError falls straight into
' AfterFinal.
Tagerr1:
        If ver_No > 8 Then Me.bgWorker.ReportProgress(4)

        If bHideMessage = False Then
            dummy2 = MsgBox("タグが正しく設定されていません。" + vbCrLf + _
                            "タグを入れなおしてもう一度実行下さい", , "病名登録と更新、削除")

        End If
        MACRORESULT = "病名マスタの更新に失敗しました。サポートまでご連絡ください。(実行時ログ=" & curpath & "\drs\win3\BYOUMEI_APPEND_AND_UPDATE_AND_DELETE.LOG)"
        GoTo AfterFinal

' SheetExitO is reached after an open or attach failure that has already shown its own message, so
' no further box appears.
SheetExitO:
        If ver_No > 8 Then Me.bgWorker.ReportProgress(4)

        MACRORESULT = "病名マスタの更新に失敗しました。サポートまでご連絡ください。(実行時ログ=" & curpath & "\drs\win3\BYOUMEI_APPEND_AND_UPDATE_AND_DELETE.LOG)"
        GoTo AfterFinal

MACROExit:

        If ver_No > 8 Then Me.bgWorker.ReportProgress(4)

        If bHideMessage = False Then
            dummy2 = MsgBox("drs.iniが見つからないため、終了します。", , "病名登録と更新、削除")

        End If
        MACRORESULT = "病名マスタの更新に失敗しました。サポートまでご連絡ください。(実行時ログ=" & curpath & "\drs\win3\BYOUMEI_APPEND_AND_UPDATE_AND_DELETE.LOG)"
        GoTo AfterFinal

Lockdbf:
        If ver_No > 8 Then Me.bgWorker.ReportProgress(4)

        If bHideMessage = False Then
            dummy = MsgBox("DBFのロックに失敗したため、終了します。" + vbCrLf + _
              "他のプログラムやPCがDBFを更新している可能性があります。", , "薬処置登録と更新")

        End If
        MakeLogFile(BLOG_FILENAME, Now & " DBFのロックに失敗したため、終了します。" + vbCrLf + _
                "他のプログラムやPCがDBFを更新している可能性があります。")

        GoTo AfterFinal

AfterSQLError:
        If ver_No > 8 Then Me.bgWorker.ReportProgress(4)

        If bHideMessage = False Then
            dummy = MsgBox("データベースがタイムアウトしたため終了します。", , "薬処置登録と更新")

        End If
        MakeLogFile(BLOG_FILENAME, Now & " データベースがタイムアウトしたため終了します。")
' AfterFinal releases the lock and the first control while that control still exists. lock_set is
' cleared before the -2 check, so a timeout on unlock jumps to AfterSQLError and comes back here
' once without unlocking again.
AfterFinal:
        If ver_No > 8 Then Me.bgWorker.ReportProgress(4)

        If PantbObj(1) Is Nothing Then
        Else
            If lock_set Then
                RC = PantbObj(1).hdbfUNlock
                lock_set = False
                If RC = -2 Then GoTo AfterSQLError
            End If
            ' FinalReleaseComObject drops all runtime references to the COM control at once, so
            ' the component is released here rather than at garbage collection.
            If Marshal.IsComObject(PantbObj(1)) Then Marshal.FinalReleaseComObject(PantbObj(1))
            PantbObj(1) = Nothing
        End If
        sw_stop_log(BLOG_FILENAME, "APPEND_AND_UPDATE_BYOUMEI FINISHED", sw_ttl)
        Exit Sub
' AfterFinal2 is reached only when the drive prompt is cancelled while messages are hidden; it
' skips the log, the timer and AfterFinal.
AfterFinal2:
    End Sub



End Class
