' Runs optional post-install steps. Each step is gated by a numeric setting read through
' InstallerXml, where 0 means skip. ExecAlgopxy drives SystemIO.ExecM16Uti32 through generated
' Shift-JIS command scripts to check, back up, update and re-index algopxy.dbf, then rereads a
' listing to confirm the result. ExecRunmaspatch confirms with the user, writes a marker file so
' the step is not repeated, backs up the listed tables, restarts or waits on DBMAN, calls
' ExecRegOBBENIA and finally runs the configured patch program and scans its log. Problems are
' appended to the shared gstrErr string or shown through comfn.MessageBoxShow rather than
' rethrown, so callers must inspect gstrErr.
Imports System
Imports System.IO
Imports System.Net
Imports System.Windows.Forms
Imports System.Text
Imports Microsoft.VisualBasic
Imports System.Data.OleDb

Partial Module mdlMain

    '=======================================================================================
    '機能: Algopxy追加(アルゴPXY)
    '
    '戻値: なし
    '
    '備考: 
    '      
    '
    '=======================================================================================
    Private Sub ExecAlgopxy()

        ' Declared outside the Try so that both the NG branch and the outer Catch block can test
        ' it with SystemIO.Exists.
        Dim strAlgopxyErrFile As String = ""

        Try
            ShowMsg("")
            ' A setting of 0 returns at once, leaving algopxy.dbf untouched and gstrErr unchanged.
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_ALGOPXY")) = 0 Then
                Log.Write("EXEC_ALGOPXY = SKIP " & NowDateTime())
                Exit Sub
            End If

            Log.Write("------------------------------------------------------------------------------------")
            Log.Write("EXEC_ALGOPXY = START " & NowDateTime())
            '1.   M16_AGREP(14に同じ)実施

            '①対象検索文字列の確認
            Dim strAlgopxySearchWords As String = InstallerXml.ReadInstallerXml("ALGOPXY_SEARCH_WORDS")
            Dim lines As String() = Nothing
            Try
                ' With no words configured, the default is built from characters 3 and 4 of the YM
                ' value. For example, a YM of "202406" gives "24" and the words "bg24,bn24".
                If strAlgopxySearchWords.Trim() = "" Then
                    ' If YM is shorter than four characters, Substring throws; the empty Catch
                    ' below then leaves lines as Nothing, and the step is skipped instead of
                    ' failing.
                    Dim yyyy As String = InstallerXml.readBrainsUpdateXml("").YM.Substring(2, 2)
                    strAlgopxySearchWords = "bg" & yyyy & ",bn" & yyyy
                End If
                ' Entries are split on commas but not trimmed individually, so "bg24, bn24"
                ' searches for " bn24" with its leading space. A trailing comma adds an empty
                ' entry, which String.Contains always matches.
                lines = strAlgopxySearchWords.Trim().Split(","c)
            Catch ex As Exception
            End Try
            ' Reached only when the default-word construction above threw. A configured value
            ' always yields at least one entry.
            If lines Is Nothing Then
                Log.Write("ALGOPXY.DBF追加 = SKIP (検索文字列がNULLのため)" & NowDateTime())
                Exit Sub
            End If
            Log.Write("ALGOPXY_SEARCH_WORDS = " & strAlgopxySearchWords)

            '②算定データ登録済みか確認
            Log.Write(">1. チェック")
            ' Every utility step follows the same pattern: build a script of setlog, one command
            ' and exit; write it under win3; pass only its file name to SystemIO.ExecM16Uti32.
            ' This first script asks sp_list to write a listing of algopxy.dbf into
            ' $algopxy_check.txt.
            Dim strAlgopxyExec As String = ""
            strAlgopxyExec &= "setlog $splist_algopxy.log" & vbCrLf
            strAlgopxyExec &= "sp_list algopxy.dbf " & gstrDrsDir & "\dbf\$algopxy_check.scm " & gstrDrsDir & "\dbf\$algopxy_check.txt" & vbCrLf
            strAlgopxyExec &= "exit"

            Dim strAlgopxyTxtFild As String = gstrDrsDir & "\win3\$splist_algopxy_check.txt"

            ' Passing False to StreamWriter overwrites any earlier script of the same name. The
            ' final check reuses this exact name.
            Using sw As StreamWriter = New StreamWriter(strAlgopxyTxtFild, False, System.Text.Encoding.GetEncoding("shift_jis"))
                sw.Write(strAlgopxyExec)
                sw.Close()
            End Using
            SystemIO.ExecM16Uti32(System.IO.Path.GetFileName(strAlgopxyTxtFild))

            ' This reads the listing produced by the sp_list run above. If the utility did not
            ' create the file, the reader throws and the outer Catch reports the error.
            Using sr As StreamReader = New StreamReader(gstrDrsDir & "\dbf\$algopxy_check.txt", System.Text.Encoding.GetEncoding("Shift-JIS"))
                Dim inputAlogpxy As String = sr.ReadToEnd()
                sr.Close()

                ' Any single word found, case-insensitively, counts as data already present. For
                ' example, with "bg24,bn24" and a listing containing "BG24", the loop stops at the
                ' first word and the update is skipped.
                Dim dataExists As Boolean = False
                For Each line As String In lines
                    If inputAlogpxy.ToLower().Contains(line.ToLower()) Then
                        dataExists = True
                        Exit For
                    End If
                Next

                '次の条件をチェック
                '2.算定データ(PAPER+LABEL計4行)がない場合、下記以降実施。
                If dataExists Then
                    Log.Write("ALGOPXY.DBF追加 = SKIP （データありのため）" & NowDateTime())
                    Log.Write("-------------------------------------------------------------------------------")
                    Exit Sub
                End If
            End Using

            '③ALGOPXY.DBF
            Log.Write(">2. バックアップ")
            ' The backup folder must exist before dbcpy writes ALGOPXY.DBF into it.
            If Not Directory.Exists(gstrBackupDir & "\dbf") Then
                Directory.CreateDirectory(gstrBackupDir & "\dbf")
            End If

            ' The order is fixed: back up, run dbupdate from the staged $algopxy.dbf, rebuild the
            ' index with yndxmak, then list again. Each step replaces both the script text and the
            ' script path.
            strAlgopxyExec = ""
            strAlgopxyExec &= "setlog $dbcpy_algopxy.log" & vbCrLf
            strAlgopxyExec &= "dbcpy algopxy.dbf " & gstrBackupDir & "\dbf\ALGOPXY.DBF" & vbCrLf
            strAlgopxyExec &= "exit"
            strAlgopxyTxtFild = gstrDrsDir & "\win3\$dbcpy_algopxy.txt"
            Using sw As StreamWriter = New StreamWriter(strAlgopxyTxtFild, False, System.Text.Encoding.GetEncoding("shift_jis"))
                sw.Write(strAlgopxyExec)
                sw.Close()
            End Using
            SystemIO.ExecM16Uti32(System.IO.Path.GetFileName(strAlgopxyTxtFild))

            '③ DBUPDATE算定データ登録
            Log.Write(">3. DBUPDATE")
            strAlgopxyExec = ""
            strAlgopxyExec &= "setlog $dbupdate_algopxy.log" & vbCrLf
            ' The staged source file is $algopxy.dbf in the dbf folder. Its presence is not
            ' checked here, and any failure shows up only in the final listing check.
            strAlgopxyExec &= "dbupdate -A algopxy.dbf algopxy.ndx " & gstrDrsDir & "\dbf\$algopxy.dbf PAPER+LABEL" & vbCrLf
            strAlgopxyExec &= "exit"
            strAlgopxyTxtFild = gstrDrsDir & "\win3\$dbupdate_algopxy.txt"
            Using sw As StreamWriter = New StreamWriter(strAlgopxyTxtFild, False, System.Text.Encoding.GetEncoding("shift_jis"))
                sw.Write(strAlgopxyExec)
                sw.Close()
            End Using
            SystemIO.ExecM16Uti32(System.IO.Path.GetFileName(strAlgopxyTxtFild))

            '③ YNDXMAK算定データ登録
            Log.Write(">4. YNDXMAK")
            strAlgopxyExec = ""
            strAlgopxyExec &= "setlog $yndxmak_algopxy.log" & vbCrLf
            strAlgopxyExec &= "yndxmak algopxy.dbf algopxy.ndx  paper label" & vbCrLf
            strAlgopxyExec &= "exit"
            strAlgopxyTxtFild = gstrDrsDir & "\win3\$yndxmak_algopxy.txt"
            Using sw As StreamWriter = New StreamWriter(strAlgopxyTxtFild, False, System.Text.Encoding.GetEncoding("shift_jis"))
                sw.Write(strAlgopxyExec)
                sw.Close()
            End Using
            SystemIO.ExecM16Uti32(System.IO.Path.GetFileName(strAlgopxyTxtFild))

            '追加確認
            Log.Write(">5. 更新完了チェック")
            ' This is the same script and output file as the first check, so the listing read next
            ' reflects algopxy.dbf after the update.
            strAlgopxyExec = ""
            strAlgopxyExec &= "setlog $splist_algopxy.log" & vbCrLf
            strAlgopxyExec &= "sp_list algopxy.dbf " & gstrDrsDir & "\dbf\$algopxy_check.scm " & gstrDrsDir & "\dbf\$algopxy_check.txt" & vbCrLf
            strAlgopxyExec &= "exit"
            strAlgopxyTxtFild = gstrDrsDir & "\win3\$splist_algopxy_check.txt"
            Using sw As StreamWriter = New StreamWriter(strAlgopxyTxtFild, False, System.Text.Encoding.GetEncoding("shift_jis"))
                sw.Write(strAlgopxyExec)
                sw.Close()
            End Using
            SystemIO.ExecM16Uti32(System.IO.Path.GetFileName(strAlgopxyTxtFild))

            Using sr As StreamReader = New StreamReader(gstrDrsDir & "\dbf\$algopxy_check.txt", System.Text.Encoding.GetEncoding("Shift-JIS"))
                Dim inputAlogpxy As String = sr.ReadToEnd()
                sr.Close()

                ' The rule here is the reverse of the first check: every word must now appear. For
                ' example, with "bg24,bn24" and a listing that contains only bg24, the loop finds
                ' bn24 missing and the result is NG.
                Dim dataNotExists As Boolean = False
                For Each line As String In lines
                    If Not inputAlogpxy.ToLower().Contains(line.ToLower()) Then
                        dataNotExists = True
                        Exit For
                    End If
                Next

                If Not dataNotExists Then
                    Log.Write("ALGOPXY.DBF追加 = OK" & NowDateTime())
                Else
                    If SystemIO.Exists(strAlgopxyErrFile, FolderOrFile.File) Then
                        Try
                            File.Delete(strAlgopxyErrFile)
                        Catch ex As Exception
                        End Try
                    End If
                    Log.Write("ALGOPXY.DBF追加 = NG" & NowDateTime())
                    ' An NG result is reported only through gstrErr. The method returns normally,
                    ' and the backup copy made earlier is not restored here.
                    gstrErr &= ",ExecAlgopxy()," '上位処理にENDを返す
                End If
            End Using
            Log.Write("-------------------------------------------------------------------------------")
            ShowMsg("")
        Catch ex As Exception
            If SystemIO.Exists(strAlgopxyErrFile, FolderOrFile.File) Then
                File.Delete(strAlgopxyErrFile)
            End If
            ' Any exception from writing scripts, running the utility or reading the listing lands
            ' here. It is shown to the user and is not added to gstrErr.
            comfn.MessageBoxShow(ex.Message, "Main.ExecAlgopxy()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, False)
        End Try
    End Sub

    '=======================================================================================
    '機能: 14設定
    '
    '戻値: なし
    '
    '備考: 
    '      
    '
    '=======================================================================================
    Private Sub ExecRegOBBENIA()

        Try
            ' The gating setting is EXEC_REGDKMY, and 0 skips the step. This method is also called
            ' from ExecRunmaspatch, so the same gate applies there.
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_REGDKMY")) = 0 Then
                Log.Write("EXEC_REGDKMY = SKIP " & NowDateTime())
                ShowMsg("")
                Exit Sub
            End If

            Dim strEXE_File As String = gstrDrsDir & "\win3\RegOBBENIARecToKusuriDbf.exe"

            ' A missing tool is logged as a skip, not treated as an error.
            If Not System.IO.File.Exists(strEXE_File) Then
                Log.Write("EXEC_REGDKMY = SKIP (EXEファイルが存在しないため)" & NowDateTime())
                ShowMsg("")
                Exit Sub
            End If

            Log.Write("EXEC_REGDKMY = START  --------------------------------------------------" & NowDateTime())

            Dim strLogFile As String = gstrDrsDir & "\win3\RegOBBENIARecToKusuriDbf.log"

            '前回分をリネーム
            If System.IO.File.Exists(strLogFile) Then
                Try
                    ' The previous log gets a 14-digit yyyyMMddHHmmss suffix, so the log read
                    ' after the run comes only from this run. If the move fails, the error is only
                    ' logged, and the old log may be echoed again below.
                    Dim strFileRename As String = strLogFile & ".bak_" & DateTime.Now.ToString("yyyyMMddHHmmss")
                    Log.Write("退避： " & strLogFile & " → " & strFileRename & " " & NowDateTime())
                    System.IO.File.Move(strLogFile, strFileRename)
                Catch ex As Exception
                    Log.Write(ex.Message)
                End Try
            End If

            ' The folder is derived by splitting on backslashes, rejoining every part except the
            ' last with a leading backslash, then dropping the first character with Mid. For
            ' example, "D:\X\win3\RegOBBENIARecToKusuriDbf.exe" becomes "\D:\X\win3" and then
            ' "D:\X\win3".
            Dim strEXE_Lines As String() = strEXE_File.Split("\"c)
            Dim strEXE_Dir As String = ""
            For intIndex As Integer = 0 To UBound(strEXE_Lines) - 1
                strEXE_Dir &= "\" & strEXE_Lines(intIndex)
            Next
            strEXE_Dir = Mid(strEXE_Dir, 2)
            ' This changes the current directory of the whole installer process, not just the
            ' child. The started tool inherits it, and later relative paths resolve against it.
            Directory.SetCurrentDirectory(strEXE_Dir)

            '実行
            Log.Write(strEXE_File & " /BATCH")
            Dim p As System.Diagnostics.Process
            ' WaitForExit has no timeout, so the installer blocks until the tool ends.
            p = System.Diagnostics.Process.Start(strEXE_File, " /BATCH")
            p.WaitForExit()

            If System.IO.File.Exists(strLogFile) Then
                Dim strLog As String = ""
                ' The tool's log is read as UTF-8, unlike the Shift-JIS scripts used elsewhere in
                ' this module. It is copied verbatim between marker lines in the installer log.
                Using sr As StreamReader = New StreamReader(strLogFile, System.Text.Encoding.GetEncoding("utf-8"))
                    strLog = sr.ReadToEnd()
                    sr.Close()
                End Using
                Log.Write("↓ " & strLogFile & "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
                Log.Write(strLog)
                Log.Write("↑ " & strLogFile & "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
            End If

            Log.Write("EXEC_REGDKMY = END  --------------------------------------------------" & NowDateTime())

            ShowMsg("")
        Catch ex As Exception
            ' Errors are only displayed here; nothing is added to gstrErr, so ExecRunmaspatch
            ' continues after a failure.
            comfn.MessageBoxShow(ex.Message, "Main.ExecRegOBBENIA()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub


    ''' <summary>
    ''' Same as ExecRegOBBENIA, except that it ignores EXEC_REGDKMY and starts the tool without
    ''' "/BATCH".
    ''' </summary>
    Private Sub ExecRegOBBENIA2()

        Try
            Dim strEXE_File As String = gstrDrsDir & "\win3\RegOBBENIARecToKusuriDbf.exe"

            If Not System.IO.File.Exists(strEXE_File) Then
                Log.Write("EXEC_REGDKMY = SKIP (EXEファイルが存在しないため)" & NowDateTime())
                ShowMsg("")
                Exit Sub
            End If

            Log.Write("EXEC_REGDKMY = START  --------------------------------------------------" & NowDateTime())

            Dim strLogFile As String = gstrDrsDir & "\win3\RegOBBENIARecToKusuriDbf.log"

            '前回分をリネーム
            If System.IO.File.Exists(strLogFile) Then
                Try
                    Dim strFileRename As String = strLogFile & ".bak_" & DateTime.Now.ToString("yyyyMMddHHmmss")
                    Log.Write("退避： " & strLogFile & " → " & strFileRename & " " & NowDateTime())
                    System.IO.File.Move(strLogFile, strFileRename)
                Catch ex As Exception
                    Log.Write(ex.Message)
                End Try
            End If

            ' Uses the same folder derivation and current-directory change as ExecRegOBBENIA.
            Dim strEXE_Lines As String() = strEXE_File.Split("\"c)
            Dim strEXE_Dir As String = ""
            For intIndex As Integer = 0 To UBound(strEXE_Lines) - 1
                strEXE_Dir &= "\" & strEXE_Lines(intIndex)
            Next
            strEXE_Dir = Mid(strEXE_Dir, 2)
            Directory.SetCurrentDirectory(strEXE_Dir)

            '実行
            Log.Write(strEXE_File)
            Dim p As System.Diagnostics.Process
            ' Started with no arguments. The tool's behaviour without /BATCH is decided by the
            ' tool itself.
            p = System.Diagnostics.Process.Start(strEXE_File)
            p.WaitForExit()

            If System.IO.File.Exists(strLogFile) Then
                Dim strLog As String = ""
                Using sr As StreamReader = New StreamReader(strLogFile, System.Text.Encoding.GetEncoding("utf-8"))
                    strLog = sr.ReadToEnd()
                    sr.Close()
                End Using
                Log.Write("↓ " & strLogFile & "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
                Log.Write(strLog)
                Log.Write("↑ " & strLogFile & "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
            End If

            Log.Write("EXEC_REGDKMY = END  --------------------------------------------------" & NowDateTime())

            ShowMsg("")
        Catch ex As Exception
            ' The caption matches ExecRegOBBENIA, so error boxes from the two methods look
            ' identical.
            comfn.MessageBoxShow(ex.Message, "Main.ExecRegOBBENIA()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    '=======================================================================================
    '機能: マスタ更新
    '
    '戻値: True=作成した、False=作成しない
    '
    '備考: 
    '=======================================================================================
    Private Function ExecRunmaspatch() As Boolean

        ' The result stays False unless execution reaches the end of the Try. The path where
        ' gstrExcelVer is empty also ends with True.
        ExecRunmaspatch = False

        Try
            ' A setting of 0 returns False. nCnt below reads the same key again.
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_RUNMASPATCH")) = 0 Then
                Log.Write("EXEC_RUNMASPATCH = SKIP " & NowDateTime())
                Exit Function
            End If
            Dim nCnt As Double = ToNumber(InstallerXml.ReadInstallerXml("EXEC_RUNMASPATCH"))

            Log.Write("")
            Log.Write("EXEC_RUNMASPATCH = START " & NowDateTime())

            ' The "No" auto flag is checked first, so it wins even if gblnAutoExecuteUpdAgent is
            ' also set.
            If gblnAutoExecuteUpdAgentNo Then
                Log.Write("EXEC_RUNMASPATCH = No (Auto)" & NowDateTime())
                Exit Function
            End If

            If gblnAutoExecuteUpdAgent Then
                Log.Write("EXEC_RUNMASPATCH = Yes (Auto)" & NowDateTime())
            End If

            ' An empty gstrExcelVer skips the whole update. The user is informed, and the method
            ' still returns True.
            If gstrExcelVer <> "" Then
                Dim intRet As Integer = 0
                Dim strCommonName As String = Trim(SystemIO.GetFiletblCommonName())
                '各マシンで処理を行うのを防ぐため「UPDAGENT.log」が存在した場合処理を行わない
                Dim strLogFileName As String = "UPDAGENT" & InstallerXml.ReadInstallerXml("INSTALLER_VERSION") & ".log"
                ' With no common folder name, the marker goes under gstrDrsDir. If a name is given
                ' but the folder does not exist, the whole block is skipped: no prompt, no marker,
                ' and the patch still runs. For example, with INSTALLER_VERSION "X", the marker is
                ' UPDAGENTX.log.
                If strCommonName = "" Or Directory.Exists(strCommonName) Then
                    If strCommonName = "" Then
                        strLogFileName = gstrDrsDir & "\" & strLogFileName
                    Else
                        strLogFileName = strCommonName & "\" & strLogFileName
                    End If


                    ' An existing marker means a previous run already passed this point, so the
                    ' method returns False without running anything.
                    If Not File.Exists(strLogFileName) Then
                        If gblnAutoExecuteUpdAgent Then
                            ' Auto mode behaves as if the user answered Yes.
                            intRet = vbYes
                        Else
                            intRet = MessageBox.Show("ファイルの更新が終了しました。引き続きマスタの更新を実行しますか?" & vbCrLf & "別のマシンで実行済みであれば必要ありません。", gstrAppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        End If
                        ' vbNo and DialogResult.No share the value 7, and vbCancel and
                        ' DialogResult.Cancel share 2. Comparing the Integer result against these
                        ' VB constants therefore works.
                        If intRet = vbNo Then
                            Log.Write("EXEC_RUNMASPATCH = SKIP (Answer = No)" & NowDateTime())
                            Exit Function
                        End If

                        ' The second confirmation appears only in interactive mode. Auto mode goes
                        ' straight on to create the marker.
                        If gblnAutoExecuteUpdAgent = False Then
                            Log.Write("EXEC_RUNMASPATCH = show Message Dialog" & NowDateTime())
                            intRet = MessageBox.Show("マスタ更新を開始します。" & vbCrLf & "更新が完了するまでBRAINSは操作できません。" & vbCrLf & "全台、カルテ記入画面、DBMANを終了してください。" & vbCrLf & "ＯＫを押すとDBMANを起動後、マスタ更新を開始します。", gstrAppTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                            If intRet = vbCancel Then
                                Log.Write("EXEC_RUNMASPATCH = SKIP (Answer = Cancel)" & NowDateTime())
                                Exit Function
                            End If
                        End If
                        'ファイル作成
                        Using sw As StreamWriter = New StreamWriter(strLogFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
                            ' The marker is written, containing the host name, before any backup
                            ' or patch runs. A failure later still leaves it in place, and the
                            ' next run will skip.
                            sw.WriteLine(Dns.GetHostName())
                            sw.Close()
                        End Using
                        Log.Write("作成 : " & strLogFileName & NowDateTime())
                    Else
                        Log.Write("EXEC_RUNMASPATCH = SKIP (実行済み)" & NowDateTime())
                        Exit Function
                    End If
                End If

                '============================================================================================================================================
                'ファイル更新済みの場合、マスター更新を実施します。
                Dim strRUNMASPATCH_EXE_FILEs As String() = InstallerXml.ReadInstallerXml("RUNMASPATCH_EXE_FILE").Split(" "c)
                ' The setting is split on single spaces. The first token is a path relative to
                ' gstrDrsDir, and the rest are joined with a trailing space as arguments. For
                ' example, "tool\run.exe /B /K" gives gstrDrsDir\tool\run.exe with "/B /K ". The
                ' program path therefore cannot contain spaces.
                Dim strRUNMASPATCH_EXE_FILE As String = gstrDrsDir & "\" & strRUNMASPATCH_EXE_FILEs(0)
                Dim strRUNMASPATCH_EXE_PARAMs As String = ""
                If UBound(strRUNMASPATCH_EXE_FILEs) > 0 Then
                    For i As Integer = 1 To UBound(strRUNMASPATCH_EXE_FILEs)
                        strRUNMASPATCH_EXE_PARAMs &= strRUNMASPATCH_EXE_FILEs(i) & " "
                    Next
                End If

                Dim strRUNMASPATCH_XLS_FILE As String = InstallerXml.ReadInstallerXml("RUNMASPATCH_XLS_FILE")

                ' This uses the same folder derivation as in ExecRegOBBENIA. The folder also
                ' locates RunMaspatch.log later.
                Dim strRunmaspatchExecFile() As String = strRUNMASPATCH_EXE_FILE.Split("\"c)
                Dim strRunmaspatchExecDir As String = ""
                For intIndex As Integer = 0 To UBound(strRunmaspatchExecFile) - 1
                    strRunmaspatchExecDir &= "\" & strRunmaspatchExecFile(intIndex)
                Next
                strRunmaspatchExecDir = Mid(strRunmaspatchExecDir, 2)
                Directory.SetCurrentDirectory(strRunmaspatchExecDir)

                ' The script is backed up and then deleted. Any failure in the copy or the delete
                ' is swallowed; if the copy fails, the delete is skipped and the file stays in
                ' place.
                If System.IO.File.Exists(gstrDrsDir & "\win3\RecednMasterInstall.vbs") Then
                    Try
                        System.IO.File.Copy(gstrDrsDir & "\win3\RecednMasterInstall.vbs", gstrBackupDir & "\win3\RecednMasterInstall.vbs", True)
                        Log.Write("退避 : " & gstrDrsDir & "\win3\RecednMasterInstall.vbs → " & gstrBackupDir & "\win3\RecednMasterInstall.vbs " & NowDateTime())
                        System.IO.File.Delete(gstrDrsDir & "\win3\RecednMasterInstall.vbs")
                        Log.Write("削除 : " & gstrDrsDir & "\win3\RecednMasterInstall.vbs" & NowDateTime())
                    Catch ex As Exception

                    End Try
                End If
                '============================================================================================================================================

                '200710upd
                '明示的に一旦プロセスの開放を行う。　よって必ずドロップを行う。
                'DBMANを落とす
                Dim intODBCEnable As Integer = ToNumber(IniFile.ReadIni("dbman", "UseODBC", gstrDrsDir & "\win3\drs.ini"))

                If intODBCEnable = 1 Then
                    DropBackupTables()
                    execDBMAN_M()
                End If

                ' A case-insensitive "/B" anywhere in the arguments selects the
                ' gUpdAgentBackupFilesByo list. "/K" below selects gUpdAgentBackupFilesKus. Both
                ' lists can run.
                If strRUNMASPATCH_EXE_PARAMs.ToUpper().IndexOf("/B") >= 0 Then
                    If Not gUpdAgentBackupFilesByo Is Nothing Then
                        For Each strDbfName As String In gUpdAgentBackupFilesByo
                            'ロケーションの取得
                            Dim strDbfLocation As String = comfn.getLocationDBF(strDbfName)
                            ' File locations are copied into the backup tree. When the location
                            ' contains gstrDrsDir, that part is replaced by gstrBackupDir, so
                            ' "D:\X\dbf\a.dbf" maps to gstrBackupDir & "\dbf\a.dbf". The rest of
                            ' the mapped path comes out lowercased.
                            If Not strDbfLocation.ToLower() = "oracle" Then
                                Dim strBackupDbfFile As String = ""
                                If strDbfLocation.ToLower().IndexOf(gstrDrsDir.ToLower()) >= 0 Then
                                    strBackupDbfFile = strDbfLocation.ToLower().Replace(gstrDrsDir.ToLower(), gstrBackupDir)
                                Else
                                    strBackupDbfFile = gstrBackupDir & "\" & strDbfLocation
                                End If

                                ' The copy happens only when the source file exists. Missing files
                                ' are passed over silently.
                                If File.Exists(strDbfLocation) And strBackupDbfFile <> "" Then
                                    SystemIO.FileCopy(strDbfLocation, strBackupDbfFile, "", True)
                                End If
                            Else
                                '200710upd -
                                Using oc As OleDbConnection = clsUpdateServer.CreateOraOleDbConnection()
                                    Dim strSQL As String = ""
                                    Dim strOracleBackTable As String = "BACK" & InstallerXml.ReadInstallerXml("INSTALLER_VERSION") & "_UPD_" & strDbfName.Replace(".", "_")
                                    ' The drop runs first and its errors are ignored, so a missing
                                    ' earlier backup table does not stop the create that follows.
                                    Try
                                        strSQL = "drop table " & strOracleBackTable
                                        Dim ocmd As OleDbCommand = oc.CreateCommand()
                                        ocmd.CommandText = strSQL
                                        ocmd.ExecuteNonQuery()
                                        ocmd.Dispose()
                                        Log.Write("SQL >  " & strSQL)
                                    Catch ex As Exception

                                    End Try
                                    Try
                                        strSQL = "create table " & strOracleBackTable & " as select * from " & strDbfName.Replace(".", "_")
                                        Dim ocmd As OleDbCommand = oc.CreateCommand()
                                        ocmd.CommandText = strSQL
                                        ocmd.ExecuteNonQuery()
                                        ocmd.Dispose()
                                        Log.Write("SQL >  " & strSQL)

                                        ' gCopyTables grows by one slot per successful create.
                                        ' Nothing becomes length 1 via ReDim(0), and length n
                                        ' becomes n+1 via ReDim(n). The new last slot receives the
                                        ' name, so failed creates are never recorded.
                                        If gCopyTables Is Nothing Then
                                            ReDim Preserve gCopyTables(0)
                                        Else
                                            ReDim Preserve gCopyTables(gCopyTables.Length)
                                        End If
                                        gCopyTables(gCopyTables.Length - 1) = strOracleBackTable
                                    Catch ex As Exception
                                        Log.Write("SQL >  " & ex.Message)
                                    End Try
                                    oc.Close()
                                    oc.Dispose()
                                End Using
                                '200710upd -
                            End If
                        Next
                    End If
                End If
                ' This applies the same backup logic to gUpdAgentBackupFilesKus. A name present in
                ' both lists is backed up twice: its table is dropped and recreated, and it
                ' appears twice in gCopyTables.
                If strRUNMASPATCH_EXE_PARAMs.ToUpper().IndexOf("/K") >= 0 Then
                    If Not gUpdAgentBackupFilesKus Is Nothing Then
                        For Each strDbfName As String In gUpdAgentBackupFilesKus
                            'ロケーションの取得
                            Dim strDbfLocation As String = comfn.getLocationDBF(strDbfName)
                            If Not strDbfLocation.ToLower() = "oracle" Then
                                Dim strBackupDbfFile As String = ""
                                If strDbfLocation.ToLower().IndexOf(gstrDrsDir.ToLower()) >= 0 Then
                                    strBackupDbfFile = strDbfLocation.ToLower().Replace(gstrDrsDir.ToLower(), gstrBackupDir)
                                Else
                                    strBackupDbfFile = gstrBackupDir & "\" & strDbfLocation
                                End If

                                If File.Exists(strDbfLocation) And strBackupDbfFile <> "" Then
                                    SystemIO.FileCopy(strDbfLocation, strBackupDbfFile, "", True)
                                End If
                            Else
                                '200710upd -
                                Using oc As OleDbConnection = clsUpdateServer.CreateOraOleDbConnection()
                                    Dim strSQL As String = ""
                                    Dim strOracleBackTable As String = "BACK" & InstallerXml.ReadInstallerXml("INSTALLER_VERSION") & "_UPD_" & strDbfName.Replace(".", "_")
                                    Try
                                        strSQL = "drop table " & strOracleBackTable
                                        Dim ocmd As OleDbCommand = oc.CreateCommand()
                                        ocmd.CommandText = strSQL
                                        ocmd.ExecuteNonQuery()
                                        ocmd.Dispose()
                                        Log.Write("SQL >  " & strSQL)
                                    Catch ex As Exception

                                    End Try
                                    Try
                                        strSQL = "create table " & strOracleBackTable & " as select * from " & strDbfName.Replace(".", "_")
                                        Dim ocmd As OleDbCommand = oc.CreateCommand()
                                        ocmd.CommandText = strSQL
                                        ocmd.ExecuteNonQuery()
                                        ocmd.Dispose()
                                        Log.Write("SQL >  " & strSQL)

                                        If gCopyTables Is Nothing Then
                                            ReDim Preserve gCopyTables(0)
                                        Else
                                            ReDim Preserve gCopyTables(gCopyTables.Length)
                                        End If
                                        gCopyTables(gCopyTables.Length - 1) = strOracleBackTable
                                    Catch ex As Exception
                                        Log.Write("SQL >  " & ex.Message)
                                    End Try
                                    oc.Close()
                                    oc.Dispose()
                                End Using
                                '200710upd -
                            End If
                        Next
                    End If
                End If


                ' With UseODBC 0, DBMAN32.EXE is ended and restarted from win3 without waiting on
                ' either process. Fixed sleeps of 5 and 60 seconds stand in for readiness checks.
                ' Any other value waits 120 seconds instead.
                If intODBCEnable = 0 Then
                    Log.Write("DBMAN終了" & NowDateTime())
                    CommonModule.clsSystemDiagnostics.ProcessEnd("DBMAN32.EXE")
                    Threading.Thread.Sleep(5000)

                    Log.Write("DBMAN起動" & NowDateTime())
                    '200710upd -
                    Directory.SetCurrentDirectory(gstrDrsDir & "\win3")
                    System.Diagnostics.Process.Start(gstrDrsDir & "\win3\DBMAN32.exe")

                    Threading.Thread.Sleep(60000)
                Else
                    Threading.Thread.Sleep(120000)
                End If

                Dim strM16_yndxmak As String = gstrDrsDir & "\win3\M16_yndxmak.txt"
                If File.Exists(strM16_yndxmak) Then
                    ' This wraps the path and then strips it again, so ExecM16Uti32 receives just
                    ' "M16_yndxmak.txt", matching how the scripts above are passed.
                    SystemIO.ExecM16Uti32(System.IO.Path.GetFileName(gstrDrsDir & "\win3\" & System.IO.Path.GetFileName(strM16_yndxmak)))
                End If

                '14追加
                ExecRegOBBENIA()

                Dim strRunmaspatchLog As String = strRunmaspatchExecDir & "\RunMaspatch.log"
                ' The previous patch log is moved to backup\win3 so that the log read after the
                ' run is fresh. If the copy fails, the delete in the same Try is skipped and the
                ' old log is read again.
                If SystemIO.Exists(strRunmaspatchLog, FolderOrFile.File) Then
                    '20170615
                    If Not Directory.Exists(gstrBackupDir & "\win3") Then
                        Directory.CreateDirectory(gstrBackupDir & "\win3")
                    End If
                    Try
                        System.IO.File.Copy(strRunmaspatchLog, gstrBackupDir & "\win3\RunMaspatch.log", True)
                        Log.Write("  退避： " & strRunmaspatchLog & " → " & gstrBackupDir & "\win3\RunMaspatch.log " & NowDateTime())
                        System.IO.File.Delete(strRunmaspatchLog)
                    Catch ex As Exception
                    End Try
                End If


                Log.Write(strRUNMASPATCH_EXE_FILE & " " & Trim(strRUNMASPATCH_EXE_PARAMs))

                ' The arguments are trimmed to drop the trailing space left by the join above.
                Dim p As System.Diagnostics.Process = System.Diagnostics.Process.Start(strRUNMASPATCH_EXE_FILE, Trim(strRUNMASPATCH_EXE_PARAMs))

                ' There is a fixed 10-second pause before waiting. WaitForExit then blocks with no
                ' timeout.
                Threading.Thread.Sleep(10000)
                p.WaitForExit()

                If SystemIO.Exists(strRunmaspatchLog, FolderOrFile.File) Then
                    Dim stRd = New StreamReader(strRunmaspatchLog, Encoding.GetEncoding("Shift-JIS"))
                    Dim strContents As String = stRd.ReadToEnd()
                    stRd.Close()
                    Log.Write(strContents)
                    ' A case-insensitive match of "error", or of the Japanese words for error or
                    ' failure, anywhere in the log appends the whole log to gstrErr after a line
                    ' break. For example, a line such as "0 errors" also matches. Or evaluates all
                    ' three tests, with the same result as OrElse.
                    If strContents.ToLower().Contains("error") Or strContents.ToLower().Contains("エラー") Or strContents.ToLower().Contains("失敗") Then
                        gstrErr &= vbCrLf & strContents
                    End If
                End If

            Else
                MessageBox.Show("ファイルの更新が終了しました。" & vbCrLf & "このPCにはExcelがインストールされていないため、マスタ更新は実行できませんでした。" & vbCrLf & "ExcelがインストールされているPCでマスタ更新を実行して下さい。", gstrAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Log.Write("EXEC_RUNMASPATCH = SKIP (Excel = Noting)" & NowDateTime())
            End If

            Log.Write("EXEC_RUNMASPATCH = END " & NowDateTime())
            ShowMsg("")

            ExecRunmaspatch = True

        Catch ex As Exception
            ' Any exception leaves the result False, because True is assigned only as the last
            ' statement of the Try.
            comfn.MessageBoxShow(ex.Message, "Main.ExecRunmaspatch()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Function

    '=======================================================================================
    '機能: メニュー更新
    '
    '戻値: なし
    '
    '備考: 
    '=======================================================================================
    Private Sub ExexUpdateMenu()

        Try
            ' A value of 1 or more calls SystemIO.ExecUpdateMenu. A value of 0 or less only logs a
            ' skip. Exceptions are shown and not added to gstrErr.
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_MENU")) >= 1 Then
                SystemIO.ExecUpdateMenu()
            Else
                Log.Write("EXEC_UPDATE_MENU = SKIP " & NowDateTime())
            End If
            ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExexUpdateMenu()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

End Module
