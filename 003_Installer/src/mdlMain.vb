' Runs one update of the DRS folder from start to finish. MainCheck first logs the launch
' switches. It then calls the checks in this file in a fixed order, most of them switched on by a
' value in Installer.xml, and makes the backup. After that it runs the copy, ini and cleanup steps
' and reports what went wrong from the globals those steps fill (gFailCopyFiles, gstrErr,
' gstrHospCode). Each step depends on globals set by an earlier one: gstrDrsDir comes from
' CheckDrsDrive and gstrBackupDir from ExecBackup. Last, it writes the copied files and tables to
' the install history xml.
Option Strict Off
Option Explicit On

Imports System.Security
Imports System.Security.Principal
Imports System.IO
Imports System.Text
Imports Microsoft.Win32

Partial Module mdlMain

    ''' <summary>
    ''' Set by CheckOffice to the last numeric subkey name found under the configured registry key;
    ''' it stays "" when that check is skipped or the key is missing.
    ''' </summary>
    Private gstrExcelVer As String = ""

    ''' <summary>更新処理を行います。</summary>
    ''' <returns>更新終了した場合はTRUEを返す。</returns>
    Public Function MainCheck(Optional ByVal auto As Boolean = False) As Boolean
        ' Any exception that a step does not catch itself lands in the outer Catch, so the
        ' function ends with the default False; only a run that reaches the end returns True.
        Try
            ' Both buttons stay disabled while the steps run, so the user can neither start a
            ' second run nor close the form; they are enabled again after the log is closed.
            frmMain.btnStart.Enabled = False
            frmMain.btnEnd.Enabled = False

            ' The log is opened before any step runs, because every check and copy below writes
            ' its result line to it.
            Call Log.Create("")
            ' Echoes the launch switches held in globals, one per line, so the log shows how this
            ' run was started; the two paths are written only when they were given.
            Call Log.Write(">>起動オプション")
            If gblnAutoExecute = True Then Call Log.Write("/auto")
            If gblnAutoExecuteUpdAgent = True Then Call Log.Write("/updagent")
            If gblnAutoExecuteUpdAgentNo = True Then Call Log.Write("/noupdagent")
            If gblnAutoExecuteDBUpdate = True Then Call Log.Write("/dbupdate")
            If gblnAutoExecuteDBUpdateOption = True Then Call Log.Write("/dbupdateOption")
            If gblnRecovery = True Then Call Log.Write("/recovery")
            If gstrDrsDir <> "" Then Call Log.Write("/drsdir=" & gstrDrsDir)
            If gServerDrsDir <> "" Then Call Log.Write("/serverdrsdir=" & gServerDrsDir)
            Call Log.Write("")
            ' The auto parameter is separate from the /auto switch; it only suppresses the
            ' completion message boxes further down, not the gstrErr report.
            If auto = True Then Call Log.Write("【自動実行】で開始されました。")
            Call Log.Write("")

            ' 設定ファイル存在チェック
            Call CheckInstallerXml()

            ' DRSドライブチェック
            Call CheckDrsDrive()

            ' ＣＤドライブチェック
            Call CheckCdDrive()

            ' インストールバージョンチェック
            Call CheckInstallerVersion()

            ' DBManプロセスチェック
            Call CheckDBMan()

            ' 前回更新済みチェック
            Call CheckLastInstaller()

            ' プロセスチェック
            Call CheckProcess()

            ' OS情報チェック
            Call CheckOs()

            ' スプレッドファイルチェック
            Call CheckSpread()

            ' オフィスチェック
            Call CheckOffice()

            ' バックアップドライブ書込チェック
            Call ExecBackup()

            '一時ファイル削除
            Call deleteTempFiles()

            'DRSフォルダ内の不要ファイル削除
            Call ExexDeleteDrsFiles()

            '過去のバックアップファイルを削除
            Call deleteOldBackupDir()

            '一部ファイルのコピーを先に行う
            If gstrBackupDir <> "" Then
                ' ExecBackup has just set gstrBackupDir, and these four win3 settings files are
                ' copied into it before the ODBC block below rewrites DRS.ini and before the later
                ' ini and table copy steps replace files, so the backup keeps the pre-update
                ' copies; with no backup folder nothing is copied.
                SystemIO.FileCopy(gstrDrsDir & "\win3\File.tbl", gstrBackupDir & "\win3\File.tbl", "", True)
                SystemIO.FileCopy(gstrDrsDir & "\win3\Drs.ini", gstrBackupDir & "\win3\Drs.ini", "", True)
                SystemIO.FileCopy(gstrDrsDir & "\win3\position.ini", gstrBackupDir & "\win3\position.ini", "", True)
                SystemIO.FileCopy(gstrDrsDir & "\win3\OnlineSK.ini", gstrBackupDir & "\win3\OnlineSK.ini", "", True)
            End If

            'ODBC機能を使用するか
            If CInt(ToNumber(IniFile.ReadIni("dbman", "UseODBC", gstrDrsDir & "\win3\drs.ini"))) = 1 Then
                Dim strID As String
                Dim strPW As String

                'IDとPWを大文字にする
                strID = IniFile.ReadIni("dbman", "OdbcUID", gstrDrsDir & "\win3\DRS.ini")
                ' The ID is written back in upper case, e.g. "drsuser" becomes "DRSUSER", and the
                ' new value is logged.
                Call IniFile.WriteIni("dbman", "OdbcUID", UCase(strID), gstrDrsDir & "\win3\DRS.ini")
                Call Log.Write("置換： OdbcUID = " & UCase(strID))

                strPW = IniFile.ReadIni("dbman", "OdbcPass", gstrDrsDir & "\win3\DRS.ini")
                Call IniFile.WriteIni("dbman", "OdbcPass", UCase(strPW), gstrDrsDir & "\win3\DRS.ini")
                ' The password is upper-cased the same way, but the log shows a mask instead of
                ' the value.
                Call Log.Write("置換： OdbcPass = ********")
            End If

            'オフィス実行ファイルの場所をレジストリに登録する
            'OS用途、次回設定に役立ちます。
            Call officeRegeditLocation()

            'UACオン、エラーになるとダイナミックに対応用
            Call UAC()

            ' バイタルの場合、実行中ならプロセス終了(Verup1.1.0.8)
            Try
                ' If the named link process is running, it is told to end and the code waits three
                ' seconds before looking again; the KILL_PROCESS line is written only when the
                ' process is gone after that wait.
                If CommonModule.clsSystemDiagnostics.GetProcessesByName("METSやまとBRAINSバイタル連携.exe", Nothing) = True Then
                    CommonModule.clsSystemDiagnostics.ProcessEnd("METSやまとBRAINSバイタル連携.exe")

                    ' プロセス終了確認（3秒待つ）
                    System.Threading.Thread.Sleep(3000)
                    If CommonModule.clsSystemDiagnostics.GetProcessesByName("METSやまとBRAINSバイタル連携.exe", Nothing) = False Then
                        Call Log.Write("KILL_PROCESS = " & "METSやまとBRAINSバイタル連携.exe " & NowDateTime())
                    End If
                End If
            Catch ex As Exception
                ' A failure while ending the process is only logged, and the update carries on
                ' with the copy steps.
                Call Log.Write("KILL_PROCESS = " & ex.Message)
            End Try

            ' 電子カルテファイルコピー
            Call ExecCopy()

            ' Ver1.0.9 2012.02.08 ファイルリストiniファイルコピー（CheckServer内で格納先フォルダ作成必要のため、処理順序変更）
            ' ファイルリストiniファイルコピー
            Call ExecFiletbl()

            ' サーバーファイルコピー・診断
            Call CheckServer()

            ' Algopxy.iniコピー
            Call ExecAlgopxy()

            ' 共通ファイルコピー
            Call ExecCopyCommon()

            ' BATファイルコピー
            Call ExecBat()

            ' M16UTI.iniコピー
            Call ExecM16uti()

            ' INIファイルコピー
            Call ExecIni()

            ' OnlineSKIniファイルコピー
            Call ExecOnlineSKIni()

            ' メニューファイル更新
            Call ExexUpdateMenu()

            ' readcheckerxml読み込み
            Call ExexUpdateRecednCheckerxml()

            '鍵更新
            Call ExexCopyeLorronixLicense()

            ' RUNMASPATCHファイルコピー
            Call ExecRunmaspatch()

            ' DRS.MBR置換
            Call setDrs_belsadex()

            'サーバーDRSフォルダコピー
            Call copyServerDrs()

            '一時ファイル削除
            Call deleteTempFiles()

            '不要ファイルを削除
            Call ExexDeleteDrsFiles()

            '一時ファイルを追加（ブレインズファイル更新ダウンローダ内で使用）
            Call prepareBrainsUpdateDownloader()

            ' Keeps the main form in front of other windows while the results are reported below.
            frmMain.TopMost = True

            ' When this is set, the copy-failure summary below is skipped, so the run reports only
            ' the missing hospital code.
            Dim blnFailedCommon As Boolean = False

            ' Ver1.4.0.0 MBRファイルの共通アップデートファイルがコピーできなかった場合、エラーにする
            If CInt(ToNumber(InstallerXml.ReadInstallerXml("EXEC_COPY_COMMON"))) >= 1 Then
                If gstrHospCode = "" Then
                    blnFailedCommon = True

                    Call Log.Write("-----     エラーが発生した処理     -----")
                    Call Log.Write("医療機関番号を取得できませんでした。")

                    If auto = False Then
                        ' The message box appears only in a manual run; the log lines above are
                        ' written in both kinds of run.
                        Call MessageBox.Show("更新は完了しましたが、一部のファイルが更新されていない可能性があります。" & vbCrLf & "お手数ですが、jaltebexまでご連絡下さい。", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            End If

            If Not blnFailedCommon Then
                'ファイルコピーでエラーが発生したら警告する
                Call Log.Write("")
                ' Nothing means no copy failure was recorded; the success box then appears only
                ' when SystemIO.checkCopyHOKENINI() returns True and the run is manual.
                If gFailCopyFiles Is Nothing Then
                    '電子カルテのインストール終了メッセージが有効なら表示 
                    '起動オプション無し　無ければ終了メッセージ出さない。
                    If SystemIO.checkCopyHOKENINI() Then
                        If auto = False Then
                            MessageBox.Show("更新は完了しました。", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If
                Else
                    Call Log.Write("----------------------------------------------")
                    Call Log.Write("コピーに失敗したファイル")
                    Dim FileInfo As String
                    ' Blank entries are skipped, so an array of {"a", "", "b"} writes two lines
                    ' between the dashed rules.
                    For Each FileInfo In gFailCopyFiles
                        If FileInfo <> "" Then
                            Call Log.Write(FileInfo)
                        End If
                    Next
                    Call Log.Write("----------------------------------------------")
                    If auto = False Then
                        MessageBox.Show("更新は完了しましたが、" & vbCrLf _
                        & "CDからファイルのコピーでエラーが発生しています。" & vbCrLf _
                        & "installer.logを確認して下さい。", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            End If

            ' gstrErr collects errors from the steps. It is checked apart from the branches above,
            ' so a run can show two messages. This box is owned by frmMain and appears even in
            ' auto runs.
            If gstrErr <> "" Then
                Call Log.Write("-----     エラーが発生した処理     -----")
                Call Log.Write(gstrErr)

                Call MessageBox.Show(frmMain, _
                                        "更新は完了しましたが、一部以下のエラーが発生しています。" & vbCrLf _
                                            & "お手数ですが、jaltebexまでご連絡下さい。" & vbCrLf _
                                            & "" & vbCrLf _
                                            & "-----     ↓エラーが発生した処理     -----" & vbCrLf _
                                            & gstrErr & vbCrLf _
                                            & "-----     ↑エラーが発生した処理     -----" _
                                        , My.Application.Info.Title _
                                        , MessageBoxButtons.OK _
                                        , MessageBoxIcon.Information _
                                        )
            End If

            ' The log is closed here, after the last summary line and before the log file is
            ' opened for the user further down.
            Call Log.Close("", "")

            ' ブレインズファイル更新ダウンローダがある場合起動
            Dim strStartupPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Startup)
            ' Shortcut to the file-update downloader in the current user's Startup folder, for
            ' which prepareBrainsUpdateDownloader has already added a work file.
            Dim strLinkfile As String = strStartupPath & "\BRAINSファイル更新ダウンローダ.lnk"

            ' The path checked is rebuilt from the Startup folder and the shortcut's file name, so
            ' it is the same path as strLinkfile.
            If System.IO.File.Exists(strStartupPath & "\" & System.IO.Path.GetFileName(strLinkfile)) Then
                Try
                    ' Process.Start opens the .lnk through the shell; any failure to start it is
                    ' ignored and does not change the result.
                    Process.Start(strLinkfile)
                Catch ex As Exception
                End Try
            End If

            frmMain.btnStart.Enabled = True
            frmMain.btnEnd.Enabled = True
            ' Clears the status text left by the last ShowMsg call.
            frmMain.lblMsg.Text = ""

            ' ログファイルを開く
            Call SystemIO.OpenLogFile(0)

            '更新ファイルをインストール履歴xmlに書き込む
            Call SystemIO.OpenFile()
            ' History is written when at least one of gCopyFiles, gNewCopyFiles or gCopyTables is
            ' set. For example, with only gCopyTables set, Not (True And True And False) is True.
            ' A run that filled only the directory or DBUpdate lists writes nothing.
            If Not ((gCopyFiles Is Nothing) And (gNewCopyFiles Is Nothing) And (gCopyTables Is Nothing)) Then
                Try
                    Dim cInstall As New InstallerXml.install
                    ' The year-month and comment are taken from the update xml read with an empty
                    ' argument. Any error while reading it or writing the history is swallowed,
                    ' and the function still returns True.
                    Dim cBrainsUpdate As InstallerXml.BrainsUpdateXml = InstallerXml.readBrainsUpdateXml("")
                    cInstall.Ym = cBrainsUpdate.Ym
                    cInstall.comment = cBrainsUpdate.Comment
                    cInstall.copyFiles = gCopyFiles
                    cInstall.copyNewFiles = gNewCopyFiles
                    cInstall.createDirectory = gCreateDirectory
                    cInstall.copyDBUpdateFiles = gCopyDBUpdateFiles
                    cInstall.copyTables = gCopyTables
                    cInstall.copyDBUpdateTables = gCopyDBUpdateTables

                    InstallerXml.writeInstallXml(cInstall)
                Catch ex As Exception
                End Try
            End If

            MainCheck = True
        Catch ex As Exception
            ' The "Main()" label tells this catch-all apart from the per-step handlers, which pass
            ' their own method names.
            comfn.MessageBoxShow(ex.Message, "Main()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Function

    ''' <summary>
    ''' Writes to the log whether UAC is on (EnableLUA) and whether this run has administrator
    ''' rights, so that a later step that fails for want of rights can be told from the log.
    ''' </summary>
    Private Sub UAC()
        Try
            Dim strLua As String = ""
            ' The key is opened read-only. If it is missing, strLua stays "" and the log says OFF.
            Dim objReg As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System", False)
            If objReg IsNot Nothing Then strLua = CStr(objReg.GetValue("EnableLUA", ""))
            Dim blnAdmin As Boolean = New WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator)
            ' Only the string "1" counts as ON, so an EnableLUA of 0, or no value at all, logs
            ' OFF; the administrator flag comes from the current Windows identity's role.
            Call Log.Write("UAC = " & IIf(strLua = "1", "ON", "OFF") & " 管理者権限 = " & IIf(blnAdmin, "あり", "なし") & NowDateTime())
        Catch ex As Exception
            Call Log.Write("UAC = " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the work files ($*.*) that the utilities and the ini rewrite leave in drs\dbf and
    ''' drs\win3 (win3's *.bad kept), as the restore does when it ends.
    ''' </summary>
    Private Sub deleteTempFiles()
        Try
            Call Log.Write("")
            Call Log.Write("-----     一時ファイル削除      -----")
            ' "$*.*" matches every file whose name starts with "$"; in dbf all of them are
            ' removed.
            For Each strFile As String In Directory.GetFiles(gstrDrsDir & "\dbf", "$*.*")
                File.Delete(strFile)
                Call Log.Write("削除 : " & strFile & NowDateTime())
            Next
            For Each strFile As String In Directory.GetFiles(gstrDrsDir & "\win3", "$*.*")
                ' The extension is lower-cased first, so "$X.BAD" and "$x.bad" are both kept while
                ' "$X.TMP" is deleted.
                If LCase(Path.GetExtension(strFile)) <> ".bad" Then
                    File.Delete(strFile)
                    Call Log.Write("削除 : " & strFile & NowDateTime())
                End If
            Next
        Catch ex As Exception
            ' The first file that can't be deleted ends the whole sweep, including the win3 pass;
            ' the message is logged and the update goes on.
            Call Log.Write(ex.Message)
        End Try
    End Sub

    ' 設定ファイル存在チェック
    Private Sub CheckInstallerXml()

        ' No Installer.xml switch gates this check, because every later check reads its switch
        ' from that file.
        Try
            ' 設定ファイルを取得
            Call ShowMsg("設定ファイルを取得中...")
            If SystemIO.Exists(gstrInstallerIniPath, FolderOrFile.File) = False Then
                Call comfn.MessageBoxShow("Installer.xmlが存在しません。", gstrAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "EXIST_INSTALLER_XML = NG ", 0, True)
                Call SystemIO.OpenLogFile(1)
            End If
            Call Log.Write("EXIST_INSTALLER_XML = OK " & NowDateTime())
            Call ShowMsg("")
        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "Main.CheckInstallerXml()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

    ' DRSドライブチェック
    Private Sub CheckDrsDrive()
        Try
            ' A DRS folder that is already set (for example by /drsdir) and exists takes priority
            ' over both the search and the EXIST_DRS_DRIVE switch.
            If gstrDrsDir <> "" AndAlso System.IO.Directory.Exists(gstrDrsDir) Then
                Call Log.Write("EXIST_DRS_DRIVE = " & gstrDrsDir & " " & NowDateTime())
                Exit Sub
            ElseIf ToNumber(InstallerXml.ReadInstallerXml("EXIST_DRS_DRIVE")) = 1 Then
                ' DRSインストールドライブが存在するか
                Call ShowMsg("DRSインストールパスを取得中...")
                ' The first lookup passes no marker file. Only if that finds nothing is the search
                ' repeated, looking for a folder that holds WIN3\SB.DLL.
                gstrDrsDir = SystemIO.CheckDrsDrive("")
                If gstrDrsDir = "" Then
                    ' D,E,F,Gドライブにインストールフォルダが存在するか
                    gstrDrsDir = SystemIO.CheckDrsDrive("WIN3\SB.DLL")

                    If gstrDrsDir = "" Then
                        ' The typed path is trimmed; pressing Cancel on the InputBox returns "",
                        ' which is handled as not found.
                        gstrDrsDir = Trim(InputBox( _
                                            "DRSフォルダが見つかりません。" & vbCrLf & "DRSフォルダを指定して下さい。（例. C:\DRS）") _
                                            )
                        If gstrDrsDir = "" Then
                            Call comfn.MessageBoxShow("DRSフォルダが存在しません。", gstrAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "EXIST_DRS_DRIVE = NG ", 0, True)
                            Call SystemIO.OpenLogFile(1)
                        Else
                            Call Log.Write("EXIST_DRS_DRIVE = " & gstrDrsDir & "(手入力) " & NowDateTime())
                        End If

                    Else
                        Call Log.Write("EXIST_DRS_DRIVE = " & gstrDrsDir & " " & NowDateTime())
                    End If
                End If
            Else
                ' When the switch is not 1 and no existing folder was given, gstrDrsDir is left as
                ' it was.
                Call Log.Write("EXIST_DRS_DRIVE = SKIP " & NowDateTime())
            End If
            Call ShowMsg("")

        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "Main.CheckDrsDrive()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ' ＣＤドライブチェック
    Private Sub CheckCdDrive()
        Try
            If ToNumber(InstallerXml.ReadInstallerXml("EXIST_CD_DRIVE")) = 1 Then
                ' ＣＤドライブが存在するか
                Call ShowMsg("ＣＤドライブを取得中...")
                ' gstrCdDrive is a global, so later copy steps read the drive found here.
                gstrCdDrive = SystemIO.CheckCdDrive()
                If gstrCdDrive = "" Then
                    Call comfn.MessageBoxShow("ＣＤドライブが存在しません。", gstrAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "EXIST_CD_DRIVE = NG ", 0, True)
                    Call SystemIO.OpenLogFile(1)
                End If
                Call Log.Write("EXIST_CD_DRIVE = " & gstrCdDrive & " " & NowDateTime())
            Else
                Call Log.Write("EXIST_CD_DRIVE = SKIP " & NowDateTime())
            End If
            Call ShowMsg("")

        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "Main.CheckCdDrive()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ' インストールバージョンチェック
    Private Sub CheckInstallerVersion()
        Try

            Dim strVer As Object = InstallerXml.ReadInstallerXml("INSTALLER_VERSION")

            ' That version's log already being in the DRS folder marks this update as done on this
            ' PC; this check has no switch to turn it off.
            If SystemIO.Exists(gstrDrsDir + "\Installer" + strVer + ".log", FolderOrFile.File) Then
                Call comfn.MessageBoxShow("このＰＣは更新が完了しています。", gstrAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information, "", 0, True)
                Call SystemIO.OpenLogFile(1)
            End If
            Call ShowMsg("")
        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "Main.CheckInstallerVersion()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ' DBManプロセスチェック
    Private Sub CheckDBMan()
        Try
            If ToNumber(InstallerXml.ReadInstallerXml("EXIST_DBMAN_PROCESS")) = 1 Then
                ' 開始メッセージ
                Call ShowMsg("DBManプロセスチェック中...")

                ' The check looks for the DBMAN32.EXE process by name and fails if it is running.
                If CommonModule.clsSystemDiagnostics.GetProcessesByName("DBMAN32.EXE", Nothing) = True Then
                    Call comfn.MessageBoxShow("DBManが起動しています。DBManを終了後、再度セットアップを実行して下さい。", gstrAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "EXIST_DBMAN_PROCESS = NG ", 0, True)
                    Call SystemIO.OpenLogFile(1)
                End If
                Call Log.Write("EXIST_DBMAN_PROCESS = OK " & NowDateTime())
            Else
                Call Log.Write("EXIST_DBMAN_PROCESS = SKIP " & NowDateTime())
            End If
            Call ShowMsg("")
        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "Main.CheckDBMan()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ' 前回更新済みチェック
    Private Sub CheckLastInstaller()
        Try
            ' The setting is used directly as a condition, so any nonzero value enables this
            ' check, e.g. 2, not only 1.
            If ToNumber(InstallerXml.ReadInstallerXml("CHECK_LAST_INSTALLER")) Then
                Call ShowMsg("前回更新済みチェック中...")

                ' An empty result means no log from an earlier update was found in the DRS folder.
                Dim strInstallerVer As String = SystemIO.CheckLastInstallerLogFile(gstrDrsDir)

                If strInstallerVer = "" Then
                    Call comfn.MessageBoxShow("このＰＣは前回の更新が完了していません。" & vbCrLf _
                                        & "前回送付したCDを使用し、前回の更新作業が完了してから、今回の更新作業を行って下さい。", gstrAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "CHECK_LAST_INSTALLER = NG ", 0, True)
                    Call SystemIO.OpenLogFile(1)
                End If
                Call Log.Write("CHECK_LAST_INSTALLER = " & strInstallerVer & " " & NowDateTime())
            Else
                Call Log.Write("CHECK_LAST_INSTALLER = SKIP " & NowDateTime())
            End If
            Call ShowMsg("")
        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "Main.CheckLastInstaller()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ' プロセスチェック
    Private Sub CheckProcess()
        Try
            If ToNumber(InstallerXml.ReadInstallerXml("CHECK_PROCESS")) = 1 Then

                ' The process list is pipe-separated. "A.EXE| B.EXE||" yields "A.EXE" and "B.EXE"
                ' after trimming, and the blank entries are skipped.
                Dim strProcessFile As String() = InstallerXml.ReadInstallerXml("CHECK_PROCESS_FILES").Split("|"c)

                For Each strProcess As String In strProcessFile
                    strProcess = Trim(strProcess)

                    If strProcess <> "" Then
                        ' 開始メッセージ
                        Call ShowMsg("プロセスをチェック中...  " & strProcess)

                        ' プロセスチェック
                        If CommonModule.clsSystemDiagnostics.GetProcessesByName(strProcess, Nothing) = True Then
                            ' Every running process on the list gets its own message, and the loop
                            ' goes on to the next name.
                            Call comfn.MessageBoxShow(strProcess & "が起動しています。" & strProcess & "を終了後、再度セットアップを実行して下さい。", gstrAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "CHECK_PROCESS = NG ", 0, True)
                            Call SystemIO.OpenLogFile(1)
                        End If
                        If strProcess <> "" Then Call Log.Write("CHECK_PROCESS = " & strProcess & " OK " & NowDateTime())
                    End If
                Next
            Else
                Call Log.Write("CHECK_PROCESS = SKIP " & NowDateTime())
            End If
            Call ShowMsg("")

        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "Main.CheckProcess()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ' OS情報チェック
    Private Sub CheckOs()
        Try
            Dim strOSVer As String
            ' Mode 1 reads the OS version and may add a registry key. Mode 2 runs the bundled
            ' framework installer in its /research mode. Any other value skips the check.
            Dim dblCheckOs As Double = ToNumber(InstallerXml.ReadInstallerXml("CHECK_OS"))
            If dblCheckOs = 1 Then
                ' OS情報取得
                Call ShowMsg("ＯＳバージョンを取得中...")
                strOSVer = CommonModule.clsSystemEnvironment.GetOsVersion()
                ' On a version string containing "2000", "98" or "ME", AddRegistryKey is called,
                ' and its result picks the NG or OK log line.
                If InStr(strOSVer, "2000") > 0 Or InStr(strOSVer, "98") > 0 Or InStr(UCase(strOSVer), "ME") > 0 Then
                    If CommonModule.clsSystemEnvironment.AddRegistryKey() = False Then
                        Call Log.Write("CHECK_OS = NG " & strOSVer)
                    Else
                        Call Log.Write("CHECK_OS = " & strOSVer & NowDateTime())
                    End If
                Else
                    Call Log.Write("CHECK_OS = " & strOSVer & NowDateTime())
                End If
            ElseIf dblCheckOs = 2 Then
                ' OS情報取得
                Call ShowMsg("ＯＳバージョンを取得中...")

                ' In mode 2, if the installer exe is not next to this program, nothing is run and
                ' nothing is logged.
                If File.Exists(gstrAppPath & "\Framework 3.5 インストーラー.exe") = True Then
                    Dim objRun As Process
                    objRun = Process.Start(gstrAppPath & "\Framework 3.5 インストーラー.exe", " /research")
                    Call Log.Write("CHECK_OS = " & gstrAppPath & "\Framework 3.5 インストーラー.exe /research" & NowDateTime())
                    ' The installer is waited for, so that its log file exists before it is looked
                    ' for.
                    objRun.WaitForExit()

                    ' Only the first ready drive is examined: a missing log file at its root ends
                    ' the search, and a found one is copied whole into this log.
                    For Each drive As DriveInfo In DriveInfo.GetDrives()
                        If drive.IsReady Then
                            Dim strLogFile As String
                            ' Drive.Name already ends with a backslash, so for C: this becomes
                            ' "C:\.NET Framework 3.5 インストーラー.log".
                            strLogFile = drive.Name & ".NET Framework 3.5 インストーラー.log"

                            If File.Exists(strLogFile) = False Then
                                Exit For
                            End If

                            ' The installer's log is read as Shift_JIS.
                            Using sr As New StreamReader(strLogFile, System.Text.Encoding.GetEncoding("shift_jis"))
                                Call Log.Write(sr.ReadToEnd)
                                sr.Close()
                                Exit For
                            End Using
                        End If
                    Next
                End If


            Else
                Call Log.Write("CHECK_OS = SKIP " & NowDateTime())
            End If
            Call ShowMsg("")
        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "Main.CheckOs()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ' スプレッドファイルチェック
    Private Sub CheckSpread()
        Try
            Dim strSpreadFile As String
            If ToNumber(InstallerXml.ReadInstallerXml("CHECK_SPREAD")) = 1 Then
                Call ShowMsg("スプレッドをチェック中...")
                ' An empty result is logged as NG, but the update continues without a message.
                strSpreadFile = SystemIO.CheckSpreadFile()
                If strSpreadFile = "" Then
                    Call Log.Write("CHECK_SPREAD = NG " & NowDateTime())
                Else
                    Call Log.Write("CHECK_SPREAD = " & strSpreadFile & " " & NowDateTime())
                End If
            Else
                Call Log.Write("CHECK_SPREAD = SKIP " & NowDateTime())
            End If
            Call ShowMsg("")
        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "Main.CheckSpread()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ' オフィスバージョンチェック
    Private Sub CheckOffice()
        Try
            If ToNumber(InstallerXml.ReadInstallerXml("CHECK_OFFICE")) = 1 Then
                Call ShowMsg("Excelバージョンをチェック中...")

                ' CHECK_OFFICE_FILE holds a key path under HKEY_LOCAL_MACHINE, opened read-only.
                Dim strKey As String = InstallerXml.ReadInstallerXml("CHECK_OFFICE_FILE")
                Dim objReg As RegistryKey = Registry.LocalMachine.OpenSubKey(strKey, False)
                If objReg Is Nothing Then
                    Call Log.Write("CHECK_OFFICE = NG " & NowDateTime())
                Else
                    Dim strValues() As String = objReg.GetSubKeyNames
                    Dim strOffice As String = ""
                    ' Every numeric subkey name overwrites the last one, so with "14.0", "16.0"
                    ' and "Common", the last numeric name returned ends up in both strOffice and
                    ' gstrExcelVer.
                    For Each v As String In strValues
                        If IsNumeric(v) Then
                            strOffice = v
                            gstrExcelVer = v
                        End If
                    Next

                    ' If no subkey name is numeric, the log shows the key path followed by a bare
                    ' "\".
                    Call Log.Write("CHECK_OFFICE = " & objReg.Name & "\" & strOffice & " " & NowDateTime())
                    objReg.Close()
                End If
            Else
                Call Log.Write("CHECK_OFFICE = SKIP " & NowDateTime())
            End If
            Call ShowMsg("")
        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "Main.CheckOffice()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the backup folder on the backup drive according to EXEC_BACKUP. Mode 0 skips it,
    ''' mode 1 creates an empty dated folder, and mode 2 copies the whole DRS folder into it. The
    ''' chosen path is stored in gstrBackupDir, which MainCheck uses for the early win3 copies.
    ''' </summary>
    Private Sub ExecBackup()
        Try
            Dim blnSuccess As Boolean

            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_BACKUP")) >= 1 Then
                ' バックアップドライブがあるか
                Dim strBackupDriveDrsDir As String = SystemIO.GetBackupDriveDrsDir()
                If strBackupDriveDrsDir = "" Then
                    Call SystemIO.OpenLogFile(1)
                End If

                ' バックアップフォルダ名指定

                Dim strBackupDrsDir As String = strBackupDriveDrsDir & Mid(gstrDrsDir, 4) & Format(Now, "yyyyMMdd")
                ' The DRS path loses its drive part through Mid(gstrDrsDir, 4), so "C:\DRS"
                ' contributes "DRS", and today's yyyyMMdd stamp is appended. If that folder
                ' exists, _01, _02 and so on are tried.
                Dim i As Integer
                If SystemIO.Exists(strBackupDrsDir, FolderOrFile.Folder) Then
                    Do While SystemIO.Exists(strBackupDrsDir, FolderOrFile.Folder)
                        i = i + 1
                        ' After 99 tries the loop stops, leaving the _99 name even when that
                        ' folder already exists.
                        If i > 99 Then Exit Do
                        strBackupDrsDir = strBackupDriveDrsDir & Mid(gstrDrsDir, 4) & Format(Now, "yyyyMMdd") & "_" & Format(i, "00")
                    Loop
                End If
                ' Stored before the folder is created, so gstrBackupDir is set even in mode 1,
                ' where the folder starts out empty.
                gstrBackupDir = strBackupDrsDir

                ' The folder can still exist here only when every suffix up to _99 was taken; it
                ' is then deleted and its name reused.
                If SystemIO.Exists(strBackupDrsDir, FolderOrFile.Folder) Then
                    SystemIO.DeleteDirectory(strBackupDrsDir)
                Else
                    If ToNumber(InstallerXml.ReadInstallerXml("EXEC_BACKUP")) = 1 Then
                        Call System.IO.Directory.CreateDirectory(strBackupDrsDir)
                        ' The new folder takes the DRS folder's attributes; if the DRS folder is
                        ' hidden, for example, the backup folder is hidden too.
                        Call System.IO.File.SetAttributes(strBackupDrsDir, System.IO.File.GetAttributes(gstrDrsDir))
                    End If
                End If

                If ToNumber(InstallerXml.ReadInstallerXml("EXEC_BACKUP")) = 2 Then
                    Call ShowMsg(gstrDrsDir & "を" & strBackupDrsDir & "へバックアップ中...")

                    ' CopyDirectory creates the target folder and overwrites files in it, so mode
                    ' 2 needs no CreateDirectory call beforehand.
                    Call My.Computer.FileSystem.CopyDirectory(gstrDrsDir, strBackupDrsDir, True)

                    Call Log.Write("EXEC_BACKUP = " & strBackupDrsDir & " " & NowDateTime())
                    blnSuccess = True
                Else
                    blnSuccess = True
                    Call Log.Write("EXEC_BACKUP = " & strBackupDrsDir & " " & NowDateTime())
                End If
            Else
                Call Log.Write("EXEC_BACKUP = SKIP " & NowDateTime())
                blnSuccess = True
            End If

            If Not blnSuccess Then
                ' メッセージ出力
                Call comfn.MessageBoxShow("バックアップが完了していません。更新を中止します。", gstrAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "CHECK_LAST_INSTALLER = NG ", 0, True)
                Call SystemIO.OpenLogFile(1)
            End If
        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "Main.ExecBackup()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

End Module
