' Runs the installer's individual steps. Each step is gated by a switch read through
' InstallerXml.ReadInstallerXml and converted with ToNumber. The steps copy setup files, run
' helper executables and M16UTI32 scripts, check and update a server, patch win3\file.tbl, copy
' common folders to a shared or local target, run batch files and apply INI settings. They share
' module-level state such as gstrCdDrive, gstrAppPath, gstrDrsDir, gstrBackupDir, gstrHospCode and
' gstrErr, and they report progress through Log.Write. Every step catches its own exceptions and
' shows them through comfn.MessageBoxShow with the step's name as the caption. Most steps clear
' the status message with ShowMsg("") only after finishing without an exception.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.IO

Partial Module mdlMain


    Private Sub ExecCopy()

        Try
            ' The switch must be exactly 1, so 2 or any other value only logs a skip. The folder
            ' name "Files" is appended straight onto gstrCdDrive with no separator added.
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_COPY")) = 1 Then
                SystemIO.ExecCopyFile(gstrCdDrive & "Files", "")
            Else
                Log.Write("EXEC_COPY = SKIP " & NowDateTime())
            End If

            ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecCopy()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

    Private Sub ExecUpdateLogic0()

        Try
            Log.Write("UpdateLogic0 = START " & NowDateTime())
            Dim proc As Process
            ' Starts UpdateLogic0.exe from the installer's own folder with gstrDrsDir as its only
            ' argument, and blocks until it exits so that its log is complete before it is read.
            proc = System.Diagnostics.Process.Start(gstrAppPath & "\UpdateLogic0.exe", gstrDrsDir)
            proc.WaitForExit()
            ' The helper's own log is copied into the installer log, read as Shift-JIS. If the
            ' helper wrote no log, only the START and END lines appear.
            If SystemIO.Exists(gstrDrsDir & "\win3\ExecUpdateLogic0.log", FolderOrFile.File) Then
                Using sr As New StreamReader(gstrDrsDir & "\win3\ExecUpdateLogic0.log", Encoding.GetEncoding("Shift-JIS"))
                    Log.Write(sr.ReadToEnd)
                End Using
            End If
            Log.Write("UpdateLogic0 = END   " & NowDateTime())

            ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecUpdateLogic0()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

    Private Sub ExecVermng()

        Try
            Log.Write("ExecVermng = START " & NowDateTime())
            Dim proc As Process
            ' Same start-and-wait pattern as ExecUpdateLogic0, passing gstrDrsDir, but no helper
            ' log is collected.
            proc = System.Diagnostics.Process.Start(gstrAppPath & "\ExecVermng.exe", gstrDrsDir)
            proc.WaitForExit()
            Log.Write("ExecVermng = END   " & NowDateTime())

            ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecVermng()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

    Private Sub CheckServer()

        '2007/06/11
        Try
            ' Three gates nest here. CHECK_SERVER must be exactly 1, IsServer must accept the file
            ' named by CHECK_SERVER_FILE, and EXEC_UPDATE_SERVER must be 1 or more. When IsServer
            ' returns False, nothing at all is logged.
            If ToNumber(InstallerXml.ReadInstallerXml("CHECK_SERVER")) = 1 Then
                If CommonModule.clsUpdateServer.IsServer(InstallerXml.ReadInstallerXml("CHECK_SERVER_FILE")) Then
                    If ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER")) >= 1 Then
                        CommonModule.clsUpdateServer.UpdateServer()
                    Else
                        Log.Write("EXEC_UPDATE_SERVER = SKIP " & NowDateTime())
                    End If
                End If
            Else
                Log.Write("CHECK_SERVER = SKIP " & NowDateTime())
            End If

            ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.CheckServer()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

    Private Sub ExecFiletbl()

        Try
            ' This test is "= 0", so any nonzero value runs the step, not only 1. ExecFiletbl2
            ' reads this same switch.
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_FILETBL")) = 0 Then
                Log.Write("EXEC_FILETBL = SKIP " & NowDateTime())
                Exit Sub
            End If

            'セットアップ対象ではない場合、なにもしない（2007/01/31）
            If CInt(ToNumber(IniFile.ReadIni("dbman", "UseODBC", gstrDrsDir & "\win3\drs.ini"))) = 0 Then
                ' Reached when UseODBC in the [dbman] section of win3\drs.ini converts to 0.
                ' Unlike the other exits, this one writes no log line.
                Exit Sub
            End If

            'フォルダーとファイル名の設定
            Dim FN As String
            ' Each non-blank line of this file is an entry that file.tbl must contain; the step
            ' ends quietly with a log line if the file is absent.
            FN = gstrAppPath & "\filetbl追加.txt"

            If Not File.Exists(FN) Then
                Log.Write("EXEC_FILETBL = " & FN & "なしのためスキップ " & NowDateTime())
                Exit Sub
            End If

            '追記する行の配列宣言
            Dim strTbl() As String = Nothing
            Dim bTbl() As Boolean = Nothing

            '追記ファイルの読み込み
            Dim k As Integer = 0
            ' Whitespace-only lines are dropped, and {serverdrs} is replaced by gServerDrsDir. For
            ' example, the line "#define {serverdrs}\x.dbf" becomes the entry with gServerDrsDir
            ' in its place. Both arrays grow together, so index k pairs each entry with its found
            ' flag.
            Using sr As New StreamReader(FN, Encoding.GetEncoding("shift_jis"))
                Do While sr.Peek() > -1
                    Dim s As String = sr.ReadLine()
                    If Not String.IsNullOrEmpty(s.Trim) Then
                        ReDim Preserve strTbl(k)
                        ReDim Preserve bTbl(k)
                        strTbl(k) = s.Replace("{serverdrs}", gServerDrsDir)
                        bTbl(k) = False 'まだ存在しない
                        k = k + 1
                    End If
                Loop
            End Using
            ' strTbl stays Nothing when every line was blank, which also keeps the loops below
            ' from running over an unset array.
            If strTbl Is Nothing Then
                Exit Sub
            End If

            'File.tblの既存チェック
            Dim TblFName As String = gstrDrsDir & "\win3\file.tbl"
            ' An entry counts as present when its text appears anywhere in file.tbl, compared
            ' case-insensitively, even inside a longer line. The whole file is reopened and read
            ' once for each entry.
            For i As Integer = 0 To strTbl.Length - 1
                Using sr As New StreamReader(TblFName, Encoding.GetEncoding("shift_jis"))
                    Dim s As String = sr.ReadToEnd
                    bTbl(i) = s.ToUpper.Contains(strTbl(i).ToUpper) '既存チェック
                End Using
            Next

            'すべて存在している場合は、File.tblの変更は行わない
            Dim bchk As Boolean = True
            ' bchk ends True only if every flag is True, because the loop stops at the first False
            ' with bchk False. Example: flags True, False, True give False, so the file is
            ' rewritten.
            For i As Integer = 0 To bTbl.Length - 1
                bchk = bTbl(i)
                If Not (bchk) Then
                    Exit For
                End If
            Next
            If bchk = True Then
                Log.Write("EXEC_FILETBL = 記述ありのためスキップ " & NowDateTime())
                Exit Sub
            End If

            '-------------------- ここからfile.tblの書き換え開始 --------------------
            Log.Write("EXEC_FILETBL = START " & NowDateTime())

            'File.tbl を退避
            If gstrBackupDir <> "" Then
                ' Runs only when gstrBackupDir is set. The copy overwrites any earlier backup of
                ' File.tbl in that folder.
                If Not Directory.Exists(gstrBackupDir & "\win3") Then
                    Directory.CreateDirectory(gstrBackupDir & "\win3")
                End If
                File.Copy(gstrDrsDir & "\win3\File.tbl", gstrBackupDir & "\win3\File.tbl", True)
                Log.Write("  退避： " & gstrDrsDir & "\win3\File.tbl → " & gstrBackupDir & "\win3\File.tbl " & NowDateTime())
            End If

            '書き直す
            ' #define \odbc\*.dbf で一旦あげしたのち、追記してから書き戻す
            Dim OldBfbl As String = ""
            Dim NewTbl As String = ""
            Dim IsNewline As Boolean = False


            ' Splits file.tbl at the first line that, trimmed and lowercased, equals "#define
            ' \odbc\*.dbf". Lines before it go to OldBfbl; that line and everything after go to
            ' NewTbl, since IsNewline is never reset. If no such line exists, all lines go to
            ' OldBfbl and NewTbl stays empty.
            Using sr As New StreamReader(TblFName, Encoding.GetEncoding("shift_jis"))
                Dim Line As String
                Do While sr.Peek() > -1
                    Line = sr.ReadLine()
                    If Line.ToLower.Trim = "#define \odbc\*.dbf" Then
                        IsNewline = True '追加開始
                    End If
                    If IsNewline Then '追加開始の後の行
                        NewTbl = NewTbl & Line & vbCrLf
                    Else
                        OldBfbl = OldBfbl & Line & vbCrLf
                    End If
                Loop
            End Using

            '改行追加
            OldBfbl = OldBfbl & vbCrLf

            '追加
            For i As Integer = 0 To bTbl.Length - 1
                ' Only the entries not already found are added, in the order they appear in the
                ' additions file.
                If Not bTbl(i) Then
                    OldBfbl = OldBfbl & strTbl(i) & vbCrLf
                    Log.Write("追記： " & strTbl(i))
                End If
            Next

            '書き戻す
            Using sw As New StreamWriter(TblFName, False, Encoding.GetEncoding("shift_jis"))
                ' Writes the head, a blank line, the missing entries, another blank line, then the
                ' marker section. Example: lines A, "#define \odbc\*.dbf", B with X missing become
                ' A, blank, X, blank, #define line, B.
                sw.Write(OldBfbl & vbCrLf & NewTbl)
            End Using

            Log.Write("EXEC_FILETBL = END   " & NowDateTime())

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecFiletbl()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

    ''' <summary>
    ''' Rewrites every file.tbl line that mentions logic1 so that it names the table number returned
    ''' by clsUpdateServer.OraGetNumber("logic"), under the same switches as ExecFiletbl.
    ''' </summary>
    Private Sub ExecFiletbl2()

        Try
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_FILETBL")) = 0 Then
                Log.Write("EXEC_FILETBL2 = SKIP " & NowDateTime())
                Exit Sub
            End If

            'セットアップ対象ではない場合、なにもしない（2007/01/31）
            If CInt(ToNumber(IniFile.ReadIni("dbman", "UseODBC", gstrDrsDir & "\win3\drs.ini"))) = 0 Then
                Exit Sub
            End If

            Dim TblFName As String = gstrDrsDir & "\win3\file.tbl"

            '判定
            Dim bchk As Boolean = False
            ' The first pass only decides whether any line contains the text, compared
            ' case-insensitively. It stops at the first hit.
            Using sr As New StreamReader(TblFName, Encoding.GetEncoding("shift_jis"))
                Dim Line As String
                Do While sr.Peek() > -1
                    Line = sr.ReadLine()
                    If Line.ToLower.Contains("#define \drs\dbf\logic1") Then
                        bchk = True '対象
                        Exit Do
                    End If
                Loop
            End Using
            If Not (bchk) Then
                Log.Write("EXEC_FILETBL2 = SKIP（logic1*.DBFの記述なしのため） " & NowDateTime())
                Exit Sub
            End If

            '-------------------- ここからfile.tblの書き換え開始 --------------------
            Log.Write("EXEC_FILETBL = START " & NowDateTime())

            Dim NewTbl As String = ""
            Dim newn As Object

            ' On the second pass each matching line is replaced whole, so any other text on that
            ' line is dropped. OraGetNumber is called once per matching line. Example: "#define
            ' \drs\dbf\logic1*.dbf" with number 5 becomes "#define \drs\dbf\logic5.dbf".
            Using sr As New StreamReader(TblFName, Encoding.GetEncoding("shift_jis"))
                Dim Line, NewLine As String
                Do While sr.Peek() > -1
                    Line = sr.ReadLine()
                    NewLine = Line
                    If Line.ToLower.Contains("#define \drs\dbf\logic1") Then
                        newn = clsUpdateServer.OraGetNumber("logic")
                        NewLine = "#define \drs\dbf\logic" & newn.ToString & ".dbf"
                        Log.Write("書き換え：　" & NewLine)
                    End If
                    ' Every line is rejoined with CrLf, so the written file always ends with a
                    ' line break. No backup copy is made in this method.
                    NewTbl = NewTbl & NewLine & vbCrLf
                Loop
            End Using

            Log.Write("保存：" & TblFName)
            Using sw As New StreamWriter(TblFName, False, Encoding.GetEncoding("shift_jis"))
                sw.Write(NewTbl)
            End Using
            Log.Write("EXEC_FILETBL = END   " & NowDateTime())

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecFiletbl()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

    Private Sub ExecCopyCommon()

        Try
            ' n picks the copy mode. A value of 0 or less skips the whole step; 1, 2 and 3 are
            ' told apart below.
            Dim n As Integer = ToNumber(InstallerXml.ReadInstallerXml("EXEC_COPY_COMMON"))
            If n >= 1 Then
                Log.Write("EXEC_COPY_COMMON = START " & NowDateTime())

                '----------------------------------------------------------------------------------
                '病院コードをもとに、共有フォルダーをコピー
                '----------------------------------------------------------------------------------
                '医療機関名を取得する
                '   homedat.txtを参照し、医療機関名及び番号を取得する
                '   該当する機関名が無ければ、standardフォルダのpcstartup_forall.batを参照する
                Dim HospCode As String = SystemIO.getHomedat(5)
                ' The hospital code is kept in gstrHospCode so that other steps can read it.
                gstrHospCode = HospCode
                Log.Write("医療機関番号 = " & HospCode)

                '共有フォルダーの設定
                Dim ComDir As String = gstrCdDrive & "common"
                ' The source is common\<HospCode>, falling back to common\standard when that
                ' folder is missing, so later Directory.Exists(ComDir) tests check the fallback.
                ' With an empty code the path ends in "common\", which is why the local copies
                ' also require a non-empty HospCode.
                ComDir = ComDir & "\" & HospCode
                If Directory.Exists(ComDir) = False Then
                    ComDir = gstrCdDrive & "common\standard"
                End If
                Dim CmmonFolder As String = SystemIO.GetFiletblCommonName
                CmmonFolder = CmmonFolder.Trim
                Log.Write("参照先 = " & CmmonFolder)
                ' A configured shared folder that does not exist is treated as unset. This sends
                ' the copies below to the local gstrDrsDir instead.
                If CmmonFolder <> "" AndAlso Not Directory.Exists(CmmonFolder) Then
                    CmmonFolder = ""
                End If

                'ローカルのcommonへはコピーしないファイルの配列
                Dim AryComFiles() As String = InstallerXml.ReadInstallerXml("COPY_NOCPY_FILES").Split("|")

                If CmmonFolder <> "" Then

                    If SystemIO.Exists(CmmonFolder, FolderOrFile.Folder) Then

                        '共有にコピー
                        Select Case n
                            ' Modes 2 and 3 push only the hospital or standard folder to the
                            ' shared folder. Any other n of 1 or more pushes the whole common
                            ' tree, subject to the COPY_NOCPY_FILES exclusions.
                            Case 2, 3
                                If HospCode <> "" AndAlso Directory.Exists(ComDir) Then
                                    '店舗独自のファイルをコピー
                                    SystemIO.CopyDirectory(ComDir, CmmonFolder, AryComFiles)
                                End If

                            Case Else
                                SystemIO.CopyDirectory(gstrCdDrive & "common", CmmonFolder, AryComFiles)
                        End Select
                    Else
                        Log.Write("参照先（\\）? = " & CmmonFolder)
                        ' A failed folder check is recorded by appending a marker to gstrErr
                        ' instead of raising an exception, and the step goes on.
                        gstrErr = gstrErr & ",ExecCopyCommon(),"
                    End If
                End If

                ' A local copy happens when there is no shared folder, or when n = 2. With a
                ' shared folder, n=1 or n=3 copy to the shared folder only, while n=2 copies to
                ' both. Without a shared folder, any n of 1 or more copies locally.
                If CmmonFolder = "" Or (CmmonFolder <> "" And n = 2) Then

                    'ローカルにコピー
                    If HospCode <> "" AndAlso Directory.Exists(ComDir) Then
                        '追加 （店舗カスタマイズができていないものがあります）
                        SystemIO.CopyDirectory(ComDir, gstrDrsDir, AryComFiles)
                    End If

                End If

                ' common\all goes through the same shared-then-local rules. Its local copy also
                ' needs a non-empty HospCode, even though this path does not use the code.
                ComDir = gstrCdDrive & "common\all"

                If CmmonFolder <> "" Then

                    '共有にコピー
                    If SystemIO.Exists(CmmonFolder, FolderOrFile.Folder) Then
                        '共有にコピー
                        If Directory.Exists(ComDir) Then
                            SystemIO.CopyDirectory(ComDir, CmmonFolder, AryComFiles)
                        End If
                    Else
                        Log.Write("参照先（\\）? = " & CmmonFolder)
                        gstrErr = gstrErr & ",ExecCopyCommon(),"
                    End If
                End If


                If CmmonFolder = "" Or (CmmonFolder <> "" And n = 2) Then

                    'ローカルにコピー
                    If HospCode <> "" AndAlso Directory.Exists(ComDir) Then
                        SystemIO.CopyDirectory(ComDir, gstrDrsDir, AryComFiles)
                    End If

                End If

                Log.Write("EXEC_COPY_COMMON = END   " & NowDateTime())
            Else
                Log.Write("EXEC_COPY_COMMON = SKIP " & NowDateTime())
            End If

            ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecCopyCommon()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

    Private Sub ExecBat()

        Dim cnt As Integer
        Dim cnt2 As Integer
        Try
            ' The switch must be exactly 1. A fixed 30-second wait precedes any process handling.
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_BAT")) = 1 Then
                Log.Write("BAT_FILES = START " & NowDateTime())
                '2007/10/19 30秒待機
                Threading.Thread.Sleep(30000)

                'DBMAN32のkill
                If CommonModule.clsSystemDiagnostics.GetProcessesByName("DBMAN32.EXE", Nothing) Then
                    ' Termination is requested once, then polled every 3 seconds for at most 10
                    ' checks, about 30 seconds. The KILL line is logged even if the process is
                    ' still running after that.
                    CommonModule.clsSystemDiagnostics.ProcessEnd("DBMAN32.EXE")
                    While CommonModule.clsSystemDiagnostics.GetProcessesByName("DBMAN32.EXE", Nothing)
                        Threading.Thread.Sleep(3000)
                        cnt = cnt + 1
                        If cnt >= 10 Then
                            Exit While
                        End If
                    End While
                    Log.Write("  KILL：DBMAN32.EXE " & NowDateTime())
                End If

                'DRSLOGINのkill
                If CommonModule.clsSystemDiagnostics.GetProcessesByName("DRSLOGIN.EXE", Nothing) Then
                    ' Same request-and-poll sequence, with its own counter cnt2, so the two waits
                    ' do not share a limit.
                    CommonModule.clsSystemDiagnostics.ProcessEnd("DRSLOGIN.EXE")
                    While CommonModule.clsSystemDiagnostics.GetProcessesByName("DRSLOGIN.EXE", Nothing)
                        Threading.Thread.Sleep(3000)
                        cnt2 = cnt2 + 1
                        If cnt2 >= 10 Then
                            Exit While
                        End If
                    End While
                    Log.Write("  KILL：DRSLOGIN.EXE " & NowDateTime())
                End If

                'バッチファイル実行
                Dim AryBat() As String = InstallerXml.ReadInstallerXml("BAT_FILES").Split("|")
                ' Each "|"-separated entry of BAT_FILES runs in order. An empty setting still
                ' yields one empty entry, which is passed to ExecBatFile.
                For i As Integer = 0 To AryBat.Length - 1
                    'App.Path\Filesはカレントフォルダとしてバッチを実行する
                    SystemIO.ExecBatFile(AryBat(i), "", 0)

                    'バッチ実行時に4度起動する場合があるため
                    'DBMAN32が存在する場合、kill（2007/01/25）
                    If CommonModule.clsSystemDiagnostics.GetProcessesByName("DBMAN32.EXE", Nothing) Then
                        ' killCount has no initializer. VB keeps a block-local variable's value
                        ' across passes of the enclosing For, so the 50-attempt budget is shared
                        ' by all batch files instead of restarting. The Do body always runs once,
                        ' so at least one termination request is sent.
                        Dim killCount As Integer
                        Do
                            CommonModule.clsSystemDiagnostics.ProcessEnd("DBMAN32.EXE")
                            If Not CommonModule.clsSystemDiagnostics.GetProcessesByName("DBMAN32.EXE", Nothing) Then
                                Exit Do
                            End If
                            Threading.Thread.Sleep(3000)
                            killCount = killCount + 1
                        Loop While killCount < 50
                        Log.Write("  KILL：DBMAN32.EXE " & NowDateTime())
                    End If
                    If CommonModule.clsSystemDiagnostics.GetProcessesByName("DRSLOGIN.EXE", Nothing) Then
                        ' A separate killCount with the same carry-over; each failed check waits 3
                        ' seconds, up to about 150 seconds in total.
                        Dim killCount As Integer
                        Do
                            CommonModule.clsSystemDiagnostics.ProcessEnd("DRSLOGIN.EXE")
                            If Not CommonModule.clsSystemDiagnostics.GetProcessesByName("DRSLOGIN.EXE", Nothing) Then
                                Exit Do
                            End If
                            Threading.Thread.Sleep(3000)
                            killCount = killCount + 1
                        Loop While killCount < 50
                        Log.Write("  KILL：DRSLOGIN.EXE " & NowDateTime())
                    End If
                Next

                Log.Write("BAT_FILES = END " & NowDateTime())
            Else
                Log.Write("EXEC_BAT = SKIP " & NowDateTime())
            End If

            ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecBat()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

    Private Sub ExecM16uti()

        Try
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_M16UTI")) = 1 Then
                ' Each "|"-separated entry names an M16UTI32 script path, relative to gstrCdDrive.
                Dim AryArg() As String = InstallerXml.ReadInstallerXml("M16UTI_ARGUMENTS").Split("|")
                Log.Write("EXEC_M16UTI = START  " & NowDateTime())
                For Each Arg1 As String In AryArg
                    Arg1 = gstrCdDrive & "\" & Arg1
                    If SystemIO.Exists(Arg1, FolderOrFile.File) Then
                        Dim proc As Process
                        ' Mono splits the arguments as a shell does, dropping backslashes: there the
                        ' script's path goes with slashes.
                        proc = System.Diagnostics.Process.Start(gstrDrsDir & "\win3\M16UTI32.exe", " /e " & IIf(Environment.OSVersion.Platform = PlatformID.Unix, Arg1.Replace("\", "/"), Arg1))
                        ' The wait lets the script's log be complete before it is read.
                        proc.WaitForExit()

                        'M16UTIのログファイル取得
                        Dim tLog As String = ""
                        Using st As New StreamReader(Arg1, Encoding.GetEncoding("Shift-JIS"))
                            Dim WkSr As String = ""
                            Do While st.Peek() > -1
                                WkSr = st.ReadLine
                                If InStr(LCase(WkSr), "setlog", CompareMethod.Binary) <> 0 _
                                And InStr(LCase(WkSr), ".log", CompareMethod.Binary) <> 0 Then
                                    ' The log name is the text from just after the first "setlog"
                                    ' through the end of the first ".log" on the line, trimmed and
                                    ' placed under win3. Example: "setlog abc.log" gives start 7
                                    ' and length 11+3-7+1 = 8, so " abc.log" trims to "abc.log".
                                    ' If that log is missing, StreamReader throws and the
                                    ' remaining scripts are not run.
                                    tLog = gstrDrsDir & "\win3\" & Trim(Mid(WkSr, InStr(LCase(WkSr), "setlog", CompareMethod.Binary) + 6, InStr(LCase(WkSr), ".log", CompareMethod.Binary) + 3 - (InStr(LCase(WkSr), "setlog", CompareMethod.Binary) + 6) + 1))
                                    Using logSr As New StreamReader(tLog, Encoding.GetEncoding("Shift-JIS"))
                                        Dim tmpTxt As String = logSr.ReadToEnd()
                                        logSr.Close()
                                        Log.Write(tmpTxt)
                                    End Using
                                End If
                            Loop
                            st.Close()
                        End Using
                    Else
                        ' A missing script is only logged, and the loop moves on to the next
                        ' entry.
                        Log.Write("EXEC_M16UTI = SKIP (" & Arg1 & " が見つかりませんでした)" & NowDateTime())
                    End If
                Next
                Log.Write("-----------------------------------------------------------------------------")
                Log.Write("EXEC_M16UTI = END  " & NowDateTime())
            Else
                Log.Write("EXEC_M16UTI = SKIP " & NowDateTime())
            End If

            ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecM16uti()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

    Private Sub ExecIni()

        Try
            ' The switch must be exactly 1; the INI changes themselves are made by
            ' IniFile.ExecIniFile.
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_INI")) = 1 Then
                IniFile.ExecIniFile()
            Else
                Log.Write("EXEC_INI = SKIP " & NowDateTime())
            End If

            ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecIni()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

    Private Sub ExecOnlineSKIni()

        Try
            ' The switch must be exactly 1; the work is done by IniFile.ExecOnlineSKIniFile.
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_ONLINESK_INI")) = 1 Then
                IniFile.ExecOnlineSKIniFile()
            Else
                Log.Write("EXEC_ONLINESK_INI = SKIP " & NowDateTime())
            End If

            ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecOnlineSKIni()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try


    End Sub


End Module
