''' <summary>
''' Restores the state saved before a file update, using the highest-numbered top-level "DRS*"
''' backup folder that holds an install*.xml. It first refuses to run while any process named in the
''' installer settings is running. After the user confirms, it undoes what that XML records: it
''' copies overwritten files back, removes added files and empty added folders, and refills tables
''' from their backup tables. It then optionally restores DBF files and further tables, removes the
''' update's registry value, rebuilds indexes when asked to, and deletes temporary "$" files.
''' checkOraTable runs before each table restore so that a missing backup table is skipped, and the
''' log opened by Log.Create is closed by Log.Close only when every step finishes, which is also the
''' only case that returns True.
''' </summary>
Public Class Recovery

    ''' <summary>
    ''' 復元プログラム
    ''' </summary>
    ''' <returns>有効/無効</returns>
    Public Shared Function RestoreBackup() As Boolean

        '変数宣言
        Dim wno As Integer
        ' Stays False on every early exit (running process, no backup, No or Cancel, any
        ' exception) and is set True only after the whole restore completes.
        Dim wret As Boolean = False
        ' Chosen backup folder and its first install*.xml; an empty wDir after the scan means no
        ' usable backup exists.
        Dim wDir As String = ""
        Dim wXmlFile As String = ""

        ' The outer Try catches every exception, including those from the process check and the
        ' folder scan, shows its message and returns False.
        Try
            '実行中のアプリケーションのプロセスをチェックする
            Dim wProcess() As String = InstallerXml.ReadInstallerXml("CHECK_PROCESS_FILES").Split("|")
            ' Entries of the pipe-separated list are trimmed and blanks are ignored, so "a.exe|
            ' |b.exe" checks only a.exe and b.exe.
            For Each wStr As String In wProcess
                wStr = wStr.Trim
                If wStr <> "" Then
                    ShowMsg("プロセスをチェック中...  " & wStr)
                    If CommonModule.clsSystemDiagnostics.GetProcessesByName(wStr, Nothing) = True Then
                        comfn.MessageBoxShow(wStr & "が起動しています。" & wStr & "を終了後、再度セットアップを実行して下さい。", _
                            gstrAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "CHECK_PROCESS = NG ", 0, True)
                        ' Leaves the outer Try with wret still False, so no backup scan or restore
                        ' happens while a listed process is running.
                        Exit Try
                    End If
                End If
            Next
            ' Clears the progress text left by the process check.
            ShowMsg("")

            '最もディレクトリ番号が大きいフォルダを探す
            Dim MaxDirNo As Integer = 0
            ' Drives that are not ready are skipped, so an empty removable drive cannot raise an
            ' error here.
            For Each wDrive As System.IO.DriveInfo In System.IO.DriveInfo.GetDrives()
                If wDrive.IsReady Then
                    ' The drive's root. Mono has the one drive "/", where the system drive (%SystemDrive%)
                    ' stands for C:.
                    Dim wRoot As String = IIf(wDrive.Name = "/", Environment.GetEnvironmentVariable("SystemDrive") & "/", wDrive.Name)
                    For Each wPath As String In System.IO.Directory.GetDirectories(wRoot, "DRS*", IO.SearchOption.TopDirectoryOnly)
                        ' The number comes from the path with the root, "drs" and underscores
                        ' removed (lowercased), so "C:\DRS_12" gives 12 and "C:\DRS12" gives 12 as
                        ' well.
                        Dim wDirNo As Double = ToNumber(wPath.ToLower.Replace(wRoot.ToLower, "").Replace("drs", "").Replace("_", ""))
                        ' A path without any underscore is scaled by 100, so "DRS5" (500) outranks
                        ' "DRS_12" (12); the rank thus depends on both the digits and the naming
                        ' form.
                        If wPath.ToLower.IndexOf("_") < 0 Then wDirNo = wDirNo * 100
                        ' MaxDirNo starts at 0, so a folder whose number works out to 0 or less is
                        ' never chosen, and on equal numbers the first folder found is kept.
                        If MaxDirNo < wDirNo Then
                            ' A higher-numbered folder without any install*.xml is passed over,
                            ' and the scan keeps looking for a lower one that has one.
                            Dim wFiles As String() = IO.Directory.GetFiles(wPath, "install*.xml")
                            If wFiles.Length > 0 Then
                                MaxDirNo = wDirNo
                                wDir = wPath
                                ' When several files match, only the first one that GetFiles
                                ' returns is used.
                                wXmlFile = wFiles(0)
                            End If
                        End If
                    Next
                End If
            Next
            ' Returns before any log is created or any file is touched.
            If wDir = "" Then
                MessageBox.Show("復元元になる退避フォルダが見つかりませんでした。", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            ' The installer name is the XML file name without extension, lowercased, with
            ' "install" removed ("install_x1.xml" gives "_x1"). It selects the update description,
            ' names the registry value to delete and is passed to Log.Close.
            Dim wInstallerName As String = IO.Path.GetFileNameWithoutExtension(wXmlFile).ToLower.Replace("install", "")
            ' Supplies the Ym and Comment values shown to the user and written to the log.
            Dim wXmlData As InstallerXml.BrainsUpdateXml = InstallerXml.readBrainsUpdateXml(wInstallerName)

            '法改正の前の状態に戻すための情報を取得する
            Dim wAns As Integer = 0
            Dim wMsg As String = ""
            wMsg &= "以下のファイル更新時の退避フォルダが見つかりました。" & vbCrLf & vbCrLf
            wMsg &= "ファイル更新： " & wXmlData.Ym & "【" & wXmlData.Comment & "】" & vbCrLf
            wMsg &= "退避フォルダ： " & wDir & vbCrLf & vbCrLf
            wMsg &= "上記ファイル更新前の状態に戻しますか？"
            wAns = MessageBox.Show(wMsg, "BRAINSファイル更新【復元】", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ' Any answer other than Yes returns False with nothing changed.
            If wAns <> vbYes Then Return False

            ' Must be set before the copy loop, because it decides which recorded paths lie in the
            ' local tree and how they map into the backup folder.
            gstrDrsDir = InstallerXml.ReadEnvXml.DrsDir
            ' Each list in the install XML may be Nothing, and that restore step is then skipped.
            Dim objInstallXml As InstallerXml.install = InstallerXml.readInstallXml(wXmlFile)

            'ログファイル作成
            Log.Create("")

            '法改正の前の状態へ戻す
            Try

                ' From here on, an exception is only written to the log (inner Catch) and the
                ' method returns False without showing a message.
                Log.Write("【※※※　復元モード　※※※】")
                Log.Write("以下のファイル更新前の状態に復元します。")
                Log.Write("ファイル更新： " & wXmlData.Ym & "【" & wXmlData.Comment & "】")
                Log.Write("退避フォルダ： " & wDir)
                Log.Write("----- 復元開始 ----- ")

                If objInstallXml.copyFiles IsNot Nothing Then
                    Log.Write(">>上書きしたファイルを戻します")
                    ' Remembers an "apply to all" answer for shared files across the loop; once
                    ' either flag is set, the per-file prompt no longer appears.
                    Dim wAllCopy As Boolean = False
                    Dim wNoCopy As Boolean = False
                    For Each strSrc As String In objInstallXml.copyFiles
                        ' Files inside gstrDrsDir are always restored without asking; only paths
                        ' outside it reach the prompts below.
                        Dim wCopyFlg As Boolean = True
                        ' Files under gstrDrsDir are mapped into the backup folder by swapping
                        ' that prefix, whatever its case. For example, with gstrDrsDir "C:\drs" and
                        ' backup "D:\DRS_12", "C:\DRS\win3\a.exe" maps to "D:\DRS_12\win3\a.exe". The
                        ' rest keeps its case, as paths on Mono do not ignore it.
                        Dim wBackupDir As String = System.Text.RegularExpressions.Regex.Replace(strSrc, System.Text.RegularExpressions.Regex.Escape(gstrDrsDir), wDir.Replace("$", "$$"), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        '共有フォルダのファイルか？
                        If strSrc.ToLower.IndexOf(gstrDrsDir.ToLower) < 0 Then
                            '共有フォルダのファイル
                            If wNoCopy = True Then
                                ' A file skipped under "skip all" keeps its updated content.
                                wCopyFlg = False
                                Log.Write("次のファイルの復元の際、スキップされました。= " & strSrc)
                            Else
                                'まとめての確認があるか
                                If wAllCopy = True Then
                                    wCopyFlg = True
                                    ' The backup holds the file under its path without the drive's
                                    ' colon (as the licence file's copy is made).
                                    wBackupDir = wDir & "\" & strSrc.Replace(":", "")
                                Else
                                    '個別に確認する
                                    wMsg = ""
                                    ' Yes restores this file and then asks once whether to restore
                                    ' all further shared files. No skips it and asks once whether
                                    ' to skip all. Cancel, at any of these prompts, stops at once.
                                    wMsg &= "次のファイルはサーバーの共有ファイルです。このファイルを復元しますか？" & vbCrLf
                                    wMsg &= strSrc & vbCrLf
                                    wMsg &= "【はい】：　復元します。" & vbCrLf
                                    wMsg &= "【いいえ】：　このファイルをスキップします。" & vbCrLf
                                    wMsg &= "【キャンセル】：　復元処理を中止します。" & vbCrLf
                                    wAns = MessageBox.Show(wMsg, "BRAINSファイル更新【復元】", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                                    If wAns = vbYes Then
                                        If wAllCopy = False Then
                                            '全てに適用する確認
                                            wMsg = ""
                                            wMsg &= "以降、サーバーの共有ファイルはすべて復元しますか？" & vbCrLf
                                            wMsg &= "【はい】：　復元します。" & vbCrLf
                                            wMsg &= "【いいえ】：　毎回確認します。" & vbCrLf
                                            wMsg &= "【キャンセル】：　復元処理を中止します。" & vbCrLf
                                            wAns = MessageBox.Show(wMsg, "BRAINSファイル更新【復元】", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                                            ' Answering No here keeps the per-file prompts but
                                            ' still restores the current file.
                                            If wAns = vbYes Then
                                                wAllCopy = True
                                            ElseIf wAns = vbCancel Then
                                                wCopyFlg = False
                                                Log.Write("次のファイルの復元の際、キャンセルされました。= " & strSrc)
                                                ' Files already restored stay restored; the
                                                ' remaining lists, the registry and the index steps
                                                ' are not run, and the method returns False.
                                                Return wret
                                            End If
                                        End If
                                        wCopyFlg = True
                                        ' For example, with backup "D:\DRS_12", shared file
                                        ' "S:\share\x.dat" is read from "D:\DRS_12\S\share\x.dat".
                                        wBackupDir = wDir & "\" & strSrc.Replace(":", "")
                                    ElseIf wAns = vbNo Then
                                        If wNoCopy = False Then
                                            '全てに適用する確認
                                            wMsg = ""
                                            wMsg &= "以降、サーバーの共有ファイルはすべてスキップしますか？" & vbCrLf
                                            wMsg &= "【はい】：　スキップします。" & vbCrLf
                                            wMsg &= "【いいえ】：　毎回確認します。" & vbCrLf
                                            wMsg &= "【キャンセル】：　復元処理を中止します。" & vbCrLf
                                            wAns = MessageBox.Show(wMsg, "BRAINSファイル更新【復元】", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                                            If wAns = vbYes Then
                                                wNoCopy = True
                                            ElseIf wAns = vbCancel Then
                                                wCopyFlg = False
                                                Log.Write("次のファイルの復元の際、キャンセルされました。= " & strSrc)
                                                Return wret
                                            End If
                                        End If
                                        ' Answering No to the follow-up still skips this file but
                                        ' keeps asking for the next ones.
                                        wCopyFlg = False
                                        Log.Write("次のファイルの復元の際、スキップされました。= " & strSrc)
                                    ElseIf wAns = vbCancel Then
                                        wCopyFlg = False
                                        Log.Write("次のファイルの復元の際、キャンセルされました。= " & strSrc)
                                        Return wret
                                    End If
                                End If
                            End If
                        End If
                        If wCopyFlg = True Then
                            ' The backup copy overwrites the target. A missing backup file throws,
                            ' which ends the restore through the inner Catch.
                            Dim wSrcFile As String = SystemIO.NameOnDisk(strSrc)
                            System.IO.File.Copy(wBackupDir, wSrcFile, True)
                            Log.Write("[copy] " & wBackupDir & " → " & wSrcFile)
                        End If
                    Next
                End If

                If objInstallXml.copyNewFiles IsNot Nothing Then
                    Log.Write(">>追加したファイルを削除します")
                    ' Files added by the update are deleted if present; paths that no longer exist
                    ' are passed over without a log line.
                    For Each strSrc As String In objInstallXml.copyNewFiles
                        If System.IO.File.Exists(strSrc) = True Then
                            System.IO.File.Delete(strSrc)
                            Log.Write("[delete] " & strSrc)
                        End If
                    Next
                End If

                If objInstallXml.createDirectory IsNot Nothing Then
                    Log.Write(">>追加したフォルダを削除します")
                    For Each wCreateDir As String In objInstallXml.createDirectory
                        'フォルダが空っぽか確認する
                        If System.IO.Directory.Exists(wCreateDir) = True AndAlso _
                           System.IO.Directory.GetFiles(wCreateDir, "*", IO.SearchOption.AllDirectories).Length = 0 Then
                            ' Runs after the file deletions, so folders emptied by them qualify. A
                            ' folder with only empty subfolders is removed recursively, while one
                            ' holding any file at any depth is kept.
                            System.IO.Directory.Delete(wCreateDir, True)
                            Log.Write("[delete] " & wCreateDir)
                        End If
                    Next
                End If

                If objInstallXml.copyTables IsNot Nothing Then
                    Log.Write(">>更新したテーブルを復元します")
                    ' Separate "apply to all" flags for tables, independent of the answers given
                    ' for shared files.
                    Dim wAllCopy As Boolean = False
                    Dim wNoCopy As Boolean = False
                    For Each strTable As String In objInstallXml.copyTables
                        ' checkOraTable also returns False on any database error, so a failed
                        ' lookup skips the table instead of aborting the restore.
                        If checkOraTable(strTable) = False Then
                            Log.Write("次の退避テーブルが存在しないため、このテーブルの復元をスキップしました。= " & strTable)
                            Continue For
                        End If
                        Dim wCopyFlg As Boolean = True
                        Dim wStr As String = ""
                        ' The target name drops every "_UPD" and the first underscore-separated
                        ' segment: "X1_ABC_DEF_UPD" gives "X1_ABC_DEF", then "ABC_DEF". A backup
                        ' name without an underscore yields "" and is skipped without a log line.
                        Dim a() As String = strTable.Replace("_UPD", "").Split("_")
                        If a IsNot Nothing AndAlso _
                           a.Length >= 2 Then
                            For wstack As Integer = 1 To a.Length - 1
                                If wstack <> a.Length - 1 Then
                                    wStr &= a(wstack) & "_"
                                Else
                                    wStr &= a(wstack)
                                End If
                            Next
                        End If

                        '共有テーブルか？
                        If wStr <> "" Then
                            ' Every table whose name yields a target goes through the same
                            ' skip-all, restore-all and per-table prompts used for shared files.
                            If wNoCopy = True Then
                                wCopyFlg = False
                                Log.Write("次のテーブルの復元の際、スキップされました。= " & wStr)
                            Else
                                'まとめての確認があるか
                                If wAllCopy = True Then
                                    wCopyFlg = True
                                Else
                                    '個別に確認する
                                    wMsg = ""
                                    wMsg &= "次の共有テーブルを復元しますか？" & vbCrLf
                                    wMsg &= wStr & vbCrLf
                                    wMsg &= "【はい】：　復元します。" & vbCrLf
                                    wMsg &= "【いいえ】：　このテーブルをスキップします。" & vbCrLf
                                    wMsg &= "【キャンセル】：　復元処理を中止します。" & vbCrLf
                                    wAns = MessageBox.Show(wMsg, "BRAINSファイル更新【復元】", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                                    If wAns = vbYes Then
                                        If wAllCopy = False Then
                                            '全てに適用する確認
                                            wMsg = ""
                                            wMsg &= "以降、共有テーブルをすべて復元しますか？" & vbCrLf
                                            wMsg &= "【はい】：　復元します。" & vbCrLf
                                            wMsg &= "【いいえ】：　毎回確認します。" & vbCrLf
                                            wMsg &= "【キャンセル】：　復元処理を中止します。" & vbCrLf
                                            wAns = MessageBox.Show(wMsg, "BRAINSファイル更新【復元】", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                                            If wAns = vbYes Then
                                                wAllCopy = True
                                            ElseIf wAns = vbCancel Then
                                                wCopyFlg = False
                                                Log.Write("次のテーブルの復元の際、キャンセルされました。= " & wStr)
                                                Return wret
                                            End If
                                        End If
                                        wCopyFlg = True
                                    ElseIf wAns = vbNo Then
                                        If wNoCopy = False Then
                                            '全てに適用する確認
                                            wMsg = ""
                                            wMsg &= "以降、共有テーブルはすべてスキップしますか？" & vbCrLf
                                            wMsg &= "【はい】：　スキップします。" & vbCrLf
                                            wMsg &= "【いいえ】：　毎回確認します。" & vbCrLf
                                            wMsg &= "【キャンセル】：　復元処理を中止します。" & vbCrLf
                                            wAns = MessageBox.Show(wMsg, "BRAINSファイル更新【復元】", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                                            If wAns = vbYes Then
                                                wNoCopy = True
                                            ElseIf wAns = vbCancel Then
                                                wCopyFlg = False
                                                Log.Write("次のテーブルの復元の際、キャンセルされました。= " & wStr)
                                                Return wret
                                            End If
                                        End If
                                        wCopyFlg = False
                                        Log.Write("次のテーブルの復元の際、スキップされました。= " & wStr)
                                    ElseIf wAns = vbCancel Then
                                        wCopyFlg = False
                                        Log.Write("次のテーブルの復元の際、キャンセルされました。= " & wStr)
                                        Return wret
                                    End If
                                End If
                            End If
                            If wCopyFlg = True Then
                                ' データベースへの接続
                                Using conn As OleDb.OleDbConnection = clsUpdateServer.CreateOraOleDbConnection
                                    Dim strSql As String = ""
                                    ' The target is emptied and then refilled with every column of
                                    ' the backup table, so both tables need the same column layout
                                    ' and order. If the insert fails after the truncate, the
                                    ' target stays emptied and the restore ends through the inner
                                    ' Catch.
                                    strSql = "truncate table " & wStr
                                    Log.Write("[SQL] " & strSql)
                                    With conn.CreateCommand
                                        .CommandText = strSql
                                        .ExecuteNonQuery()
                                        .Dispose()
                                    End With
                                    strSql = "insert into " & wStr & " select * from " & strTable
                                    Log.Write("[SQL] " & strSql)
                                    With conn.CreateCommand
                                        .CommandText = strSql
                                        .ExecuteNonQuery()
                                        .Dispose()
                                    End With
                                    ' データベースから切断
                                    conn.Close()
                                    conn.Dispose()
                                End Using
                            End If
                        End If
                    Next
                End If

                '【以下法改正対応】
                If objInstallXml.copyDBUpdateFiles IsNot Nothing Then
                    ' A single Yes/No covers every DBF file; No skips them all without writing a
                    ' log line.
                    wMsg = ""
                    wMsg &= "法改正対応前のDBFファイルがあります。これらのファイルを復元しますか？" & vbCrLf
                    wAns = MessageBox.Show(wMsg, "BRAINSファイル更新【復元】", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If wAns = vbYes Then
                        Log.Write(">>法改正対応で更新したDBFファイルを戻します")
                        For Each strSrc As String In objInstallXml.copyDBUpdateFiles
                            ' One answer covers all DBF files. Each goes to gstrDrsDir\dbf under
                            ' its own file name (in the case the DRS has it), whatever folder it came from.
                            Dim strDest As String = SystemIO.NameOnDisk(gstrDrsDir & "\dbf\" & IO.Path.GetFileName(strSrc))
                            ' Overwrites the current DBF file; a missing source file throws and
                            ' ends the restore through the inner Catch.
                            System.IO.File.Copy(strSrc, strDest, True)
                            Log.Write("[copy] " & strSrc & " → " & strDest)
                        Next
                    End If
                End If

                If objInstallXml.copyDBUpdateTables IsNot Nothing Then
                    wMsg = ""
                    wMsg &= "法改正対応前のテーブルがあります。これらのテーブルを復元しますか？" & vbCrLf
                    wAns = MessageBox.Show(wMsg, "BRAINSファイル更新【復元】", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If wAns = vbYes Then
                        Log.Write(">>法改正対応で更新したテーブルを戻します")
                        For Each strTable As String In objInstallXml.copyDBUpdateTables
                            If checkOraTable(strTable) = False Then
                                Log.Write("次の退避テーブルが存在しないため、このテーブルの復元をスキップしました。= " & strTable)
                                Continue For
                            End If
                            Dim wStr As String = ""
                            ' Unlike the earlier table loop, "_UPD" is not removed here, and there
                            ' are no per-table prompts: "X1_ABC_DEF" restores into "ABC_DEF" once
                            ' the single Yes is given.
                            Dim a() As String = strTable.Split("_")
                            If a IsNot Nothing AndAlso _
                               a.Length >= 2 Then
                                For wstack As Integer = 1 To a.Length - 1
                                    If wstack <> a.Length - 1 Then
                                        wStr &= a(wstack) & "_"
                                    Else
                                        wStr &= a(wstack)
                                    End If
                                Next
                            End If
                            If wStr <> "" Then
                                ' データベースへの接続
                                Using conn As OleDb.OleDbConnection = clsUpdateServer.CreateOraOleDbConnection
                                    Dim strSql As String = ""
                                    strSql = "truncate table " & wStr
                                    Log.Write("[SQL] " & strSql)
                                    With conn.CreateCommand
                                        .CommandText = strSql
                                        .ExecuteNonQuery()
                                        .Dispose()
                                    End With
                                    strSql = "insert into " & wStr & " select * from " & strTable
                                    Log.Write("[SQL] " & strSql)
                                    With conn.CreateCommand
                                        .CommandText = strSql
                                        .ExecuteNonQuery()
                                        .Dispose()
                                    End With
                                    ' データベースから切断
                                    conn.Close()
                                    conn.Dispose()
                                End Using
                            End If
                        Next
                    End If
                End If

                '次のレジストリキーに登録されている情報を消す
                Dim wName As String = "BRAINSファイル更新"
                ' Opens the update's key under HKLM for writing and falls back to the 32-bit view
                ' under Wow6432Node; if neither exists, this step is skipped silently.
                Dim regkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\jaltebex\" & wName, True)
                If regkey Is Nothing Then
                    regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\jaltebex\" & wName, True)
                End If
                If regkey IsNot Nothing Then
                    Log.Write(">>レジストリキーを削除します")
                    ' The False argument makes a missing value a no-op instead of an exception.
                    regkey.DeleteValue(wInstallerName, False)
                    Log.Write("[delete] " & regkey.ToString & "\" & wInstallerName)
                    regkey.Close()
                End If

                'INDEX更新
                Dim wIndexFile As String = gstrDrsDir & "\win3\m16_yndxmak_recovery.txt"
                ' Index rebuilding only happens when the recovery index list exists in win3.
                If System.IO.File.Exists(wIndexFile) = True Then
                    Log.Write(">>indexを振り直します")
                    ' Only when UseODBC in the [dbman] section of drs.ini is 1 does the DBMAN32
                    ' restart below run; the index utility at the end runs in either case.
                    If CInt(ToNumber(IniFile.ReadIni("dbman", "UseODBC", gstrDrsDir & "\win3\drs.ini"))) = 1 Then
                        backupTable("DRSTBL_INFO", "")
                        Log.Write(gstrDrsDir & "\win3\DBMAN32.exe" & " /M")
                        ' Ends DBMAN32.EXE and then polls every 3 seconds, at most 100 times
                        ' (about 5 minutes), until it is gone. After the limit, the code continues
                        ' anyway.
                        CommonModule.clsSystemDiagnostics.ProcessEnd("DBMAN32.EXE")
                        Do
                            If CommonModule.clsSystemDiagnostics.GetProcessesByName("DBMAN32.EXE", Nothing) = False Then Exit Do
                            System.Threading.Thread.Sleep(3000)
                            wno = wno + 1
                            If wno >= 100 Then
                                Exit Do
                            End If
                        Loop

                        '一旦dbg.txtを消す
                        Try
                            ' Waits 5 seconds and removes the old dbg.txt, so the poll below only
                            ' sees output from the new process. Failures here are ignored.
                            System.Threading.Thread.Sleep(5000)
                            If SystemIO.Exists(gstrDrsDir & "\win3\dbg.txt", FolderOrFile.File) = True Then
                                Try
                                    System.IO.File.Delete(gstrDrsDir & "\win3\dbg.txt")
                                Catch ex As Exception
                                End Try
                            End If
                        Catch ex As Exception
                        End Try

                        ' The working directory is switched to win3 before DBMAN32.exe is started
                        ' with "/M".
                        System.IO.Directory.SetCurrentDirectory(gstrDrsDir & "\win3")
                        System.Diagnostics.Process.Start(gstrDrsDir & "\win3\DBMAN32.exe", " /M ")
                        ' Resets the counter used by the first wait loop so that the second loop
                        ' gets its own limit of 100 polls.
                        wno = 0
                        ' Waits, every 3 seconds and at most 100 times, for dbg.txt (read as
                        ' Shift-JIS) to contain "dbman32.exe:" in any case; the restore continues
                        ' either way.
                        Do
                            If SystemIO.Exists(gstrDrsDir & "\win3\dbg.txt", FolderOrFile.File) = True Then
                                Using hFile As New System.IO.StreamReader(gstrDrsDir & "\win3\dbg.txt", System.Text.Encoding.GetEncoding("Shift-JIS"))
                                    Dim lin As String = hFile.ReadToEnd() ' 行データ取得
                                    hFile.Close()
                                    '起動している場合
                                    If InStr(LCase(lin), "dbman32.exe:") <> 0 Then
                                        Exit Do
                                    End If
                                End Using
                            End If
                            System.Threading.Thread.Sleep(3000)
                            wno = wno + 1
                            If wno >= 100 Then
                                Exit Do
                            End If
                        Loop
                    End If
                    ' Only the file name "m16_yndxmak_recovery.txt" is passed, not its full path.
                    SystemIO.ExecM16Uti32(IO.Path.GetFileName(wIndexFile))
                End If

                ' Failures while deleting temporary files are swallowed, so they never prevent the
                ' restore from being reported as complete.
                Try
                    Log.Write("")
                    Log.Write("-----     一時ファイル削除      -----")
                    ' Files whose names start with "$" in dbf go to the recycle bin. Error dialogs
                    ' are shown only on failure, and a cancelled dialog is ignored.
                    Dim wFiles As String() = System.IO.Directory.GetFiles(gstrDrsDir & "\dbf", "$*.*")
                    For Each wStr As String In wFiles
                        My.Computer.FileSystem.DeleteFile(wStr, _
                                                          FileIO.UIOption.OnlyErrorDialogs, _
                                                          FileIO.RecycleOption.SendToRecycleBin, _
                                                          FileIO.UICancelOption.DoNothing)
                        Log.Write("削除 : " & wStr & NowDateTime())
                    Next
                    wFiles = System.IO.Directory.GetFiles(gstrDrsDir & "\win3", "$*.*")
                    For Each wStr As String In wFiles
                        ' In win3 the same "$" files are removed except those with the extension
                        ' ".bad", which are kept.
                        If LCase(IO.Path.GetExtension(wStr)) <> ".bad" Then
                            My.Computer.FileSystem.DeleteFile(wStr, _
                                                          FileIO.UIOption.OnlyErrorDialogs, _
                                                          FileIO.RecycleOption.SendToRecycleBin, _
                                                          FileIO.UICancelOption.DoNothing)
                            Log.Write("削除 : " & wStr & NowDateTime())
                        End If
                    Next
                Catch ex As Exception
                End Try

                Log.Write("----- 復元完了 ----- ")
                ' The log is closed only on this path, with the installer name; it is the last
                ' step before wret becomes True.
                Log.Close("", wInstallerName)
                wret = True
            Catch ex As Exception
                ' The error is recorded in the log, and wret stays False.
                Log.Write("※※error = " & ex.Message)
            End Try
        Catch ex As Exception
            ' Errors raised before the restore starts, such as in the process check, the backup
            ' scan or the XML reads, are shown in a message box instead.
            MessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return wret
    End Function

    ''' <summary>
    ''' Returns True when user_tables has a row whose table_name equals the argument exactly. Any
    ''' exception, including a failed connection, yields False, so callers treat errors as a missing
    ''' backup table.
    ''' </summary>
    Public Shared Function checkOraTable(table As String) As Boolean
        Dim ret As Boolean = False
        Try
            ' データベースへの接続
            Using conn As OleDb.OleDbConnection = clsUpdateServer.CreateOraOleDbConnection
                Dim str As String = ""
                str = "select * from user_tables where table_name = ?"
                Dim cmd As OleDb.OleDbCommand = conn.CreateCommand
                cmd.CommandText = str
                ' OleDb binds "?" placeholders by position, so this single value fills the one
                ' placeholder whatever name is given.
                cmd.Parameters.AddWithValue("table_name", table)
                Dim reader As OleDb.OleDbDataReader = cmd.ExecuteReader()
                ret = reader.HasRows
                reader.Close()
                cmd.Dispose()
                ' データベースから切断
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
        End Try
        Return ret
    End Function

End Class
