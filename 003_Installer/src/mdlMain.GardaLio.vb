' Runs one-off installer steps that set up a local drs environment. One step adds the drs folder
' as an Excel trusted location for each Office version 11.0 to 16.0 found under the current user.
' Two steps pick a drs_belsadex folder on a local drive and copy the GetuGamen and gardalio
' folders into it; the gardalio step also writes its settings XML and copies a shortcut into a
' start-menu folder. Other steps rewrite CHOYMD date formats in INI files, and back up and then
' delete APPEND and index files under dbf. The routines share only the module-level paths
' (gstrDrsDir, gstrAppPath, gstrBackupDir, gServerDrsDir), which must be set before any routine
' runs.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml.Serialization
Imports IWshRuntimeLibrary

Partial Module mdlMain
    ''' <summary>
    ''' オフィスのセキュリティ設定をレジストリに書く処理
    ''' </summary>
    Private Sub officeRegeditLocation()
        ' Any exception here is swallowed, so a failure on one Office version also stops the
        ' versions after it, and nothing is logged.
        Try
            Dim rgKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office", False)
            ' A user with no Office key under HKCU gets no registry change at all.
            If Not rgKey Is Nothing Then
                'オフィス作成
                Dim i, iLocation As Integer
                ' Format "##.0" turns 11 into "11.0" and 16 into "16.0", which matches the version
                ' subkey names under the Office key.
                For i = 11 To 16

                    'ＯＦＦＩＣＥインストール済みかを判断するためキーを取得
                    rgKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & i.ToString("##.0"), False)
                    If Not rgKey Is Nothing Then

                        'EXCEL を作成するためオープン
                        rgKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & i.ToString("##.0") & "\Excel\Security\Trusted Locations", False)
                        ' Versions that have no Excel Trusted Locations key are skipped, because
                        ' this routine never creates that key.
                        If Not rgKey Is Nothing Then
                            '既にdrsフォルダが登録済みか調べて、なければ新規レジストリ作成
                            iLocation = -1
                            Dim strRegKey As String
                            Dim blnFound As Boolean = False
                            For Each strRegKey In rgKey.GetSubKeyNames()
                                rgKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & i.ToString("##.0") & "\Excel\Security\Trusted Locations\" & strRegKey, False)
                                ' A subkey with no Path value makes ToLower throw, and the outer
                                ' Catch then ends the whole routine. The check is a lowercase
                                ' substring match, so any path containing "\drs" counts as already
                                ' registered.
                                If CType(rgKey.GetValue("Path"), String).ToLower.IndexOf("\drs") >= 0 Then
                                    '既に登録済み？
                                    blnFound = True
                                    Exit For
                                Else
                                    '追加のときは番号を大きくする
                                    If iLocation < ToNumber((strRegKey.ToLower.Replace("location", ""))) Then
                                        iLocation = ToNumber((strRegKey.ToLower.Replace("location", "")))
                                    End If
                                End If
                            Next

                            ' Continuing that example, the new key becomes Location6, which is one
                            ' above the highest suffix and not the first gap.
                            iLocation = iLocation + 1
                            Dim strKey As String = "Software\Microsoft\Office\" & i.ToString("##.0") & "\Excel\Security\Trusted Locations\Location" & iLocation.ToString
                            rgKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strKey, False)
                            ' Nothing is written if a drs path was found or if the chosen
                            ' LocationN key already exists. This keeps repeated installs from
                            ' adding duplicate entries.
                            If rgKey Is Nothing AndAlso Not blnFound Then

                                '新規作成
                                Dim newKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(strKey)
                                ' An Integer passed to SetValue is stored as a REG_DWORD. The
                                ' trailing backslash on Path matches the form Excel stores.
                                newKey.SetValue("AllowSubFolders", 1)
                                newKey.SetValue("Path", gstrDrsDir & "\")
                                Log.Write("レジストリ作成：[" & strKey & "] AllowSubFolders=1,Path=" & gstrDrsDir & "\")
                                ' The Office version loop goes on, so every version from 11.0 upward
                                ' that has a Trusted Locations key and a free LocationN slot gets the entry.
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            '何もしない
        End Try
    End Sub

    '-------------------------------------------------------------------
    '内容)  Wingetu GetuGamen 直接版 に 移行の準備
    '
    '-------------------------------------------------------------------
    Private Sub prepareGetuGamen()
        ' The ↓ and ↑ marker lines bracket this step in the log. The ↑ line is written in Finally,
        ' so it appears even after an error.
        Log.Write("")
        Log.Write("-----   ↓ GetuGamen移行準備用のファイルをコピーしておく    -----")
        Try
            'ファイルコピー
            '   コピー元ファイル
            Dim AppPath As Object = gstrAppPath & "\GetuGamen移行準備"
            '   コピー先フォルダの決定
            Dim prepareDir As String = ""
            Dim drv As DriveInfo
            ' The first ready drive that already has \drs_belsadex wins; once a ready D drive is
            ' reached without one, d:\drs_belsadex is created and later drives are not checked.
            For Each drv In IO.DriveInfo.GetDrives
                ' Drives that are not ready, such as an empty optical drive, are skipped without
                ' changing the current candidate.
                If drv.IsReady Then
                    prepareDir = drv.Name & "\drs_belsadex"
                    If Directory.Exists(prepareDir) Then
                        Exit For
                    ElseIf drv.Name.ToLower.Substring(0, 1) = "d" Then
                        prepareDir = "d:\drs_belsadex"
                        Directory.CreateDirectory(prepareDir)
                        Log.Write("フォルダ作成： " & prepareDir)
                        Exit For
                    Else
                        ' Clearing the candidate lets the c:\drs_belsadex fallback below apply when no
                        ' drive qualified.
                        prepareDir = ""
                    End If
                End If
            Next
            ' Reached only when no ready drive had the folder and no ready D drive exists. C is
            ' then used and its folder created if needed.
            If prepareDir = "" Then
                prepareDir = "c:\drs_belsadex"
                If Directory.Exists(prepareDir) = False Then
                    Directory.CreateDirectory(prepareDir)
                    Log.Write("フォルダ作成： " & prepareDir)
                End If
            End If
            '   フォルダコピー
            If Directory.Exists(prepareDir) Then
                prepareDir = prepareDir + "\GetuGamen移行準備"

                Log.Write("コピー先： " & prepareDir)
                ' If the GetuGamen folder already exists, nothing is copied or merged, so files
                ' from an earlier run are kept unchanged.
                If Directory.Exists(prepareDir) Then
                    Log.Write("既にフォルダありのため、終了。")
                Else
                    ' OnlyErrorDialogs can show a dialog on copy errors. With
                    ' UICancelOption.DoNothing, cancelling that dialog does not raise an
                    ' exception.
                    Try
                        ' Copy errors are logged; the end marker is still logged by Finally.
                        My.Computer.FileSystem.CopyDirectory(AppPath, prepareDir, FileIO.UIOption.OnlyErrorDialogs, FileIO.UICancelOption.DoNothing)
                        Log.Write("フォルダコピー : " + AppPath + " → " + prepareDir)
                    Catch ex As Exception
                        Log.Write(ex.Message)
                    End Try
                End If
            End If
            ' Exit Sub inside Try still runs the Finally block, so the closing marker is logged
            ' exactly once.
            Exit Sub

        Catch ex As Exception
            Log.Write(ex.Message)
        Finally
            Log.Write("-----   ↑ GetuGamen移行準備用のファイルをコピーしておく    -----")
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the CHOYMD key in the HEADER section of MCA04/05/06.INI, but only for listed codes
    ''' and only when a Mcaapp\DIPSWP folder exists. Each file is backed up before it is changed.
    ''' </summary>
    Private Sub McaApp()
        Dim Company() As String = New String() {"661.644.5", "211.925.3", "151.095.7", "02,3050,8", "02.1147.0", "101.820.9", _
                                                       "01.2085.3", "812.393.5", "812.392.7", "812.389.3", "03.1154.7", "01,2876,6", "812.470.1"}
        Try
            Dim homeCode As String = SystemIO.getHomedat(5)
            ' The value from SystemIO.getHomedat(5) must match one of the Company entries exactly.
            ' Otherwise the routine returns before any logging.
            If Array.IndexOf(Company, homeCode) < 0 Then
                Exit Sub
            End If
            Dim Exists As Boolean = False
            Dim DefaultPath As String = "C:\Mcaapp\DIPSWP"
            Dim DefaultPath2 As String = "D:\Mcaapp\DIPSWP"
            Dim McaPath As String = ""
            Dim MCA04_INI As String = "MCA04.INI"
            Dim MCA05_INI As String = "MCA05.INI"
            Dim MCA06_INI As String = "MCA06.INI"
            ' C is tried first and D only when C has no folder. If neither exists, Exists stays
            ' False and the routine ends.
            Exists = Directory.Exists(DefaultPath)
            If Exists = True Then
                McaPath = DefaultPath
            Else
                Exists = Directory.Exists(DefaultPath2)
                If Exists = True Then
                    McaPath = DefaultPath2
                End If
            End If

            If Exists = False Then
                Exit Sub
            End If

            Log.Write("")
            Log.Write("----- ↓ McaApp  -----")
            ' The same read, check, back up and write sequence runs for each of the three INI
            ' files, so any change to one block must be copied to the other two.
            If File.Exists(McaPath & "\" & MCA04_INI) Then
                Dim day As String = IniFile.ReadIni("HEADER", "CHOYMD", McaPath & "\" & MCA04_INI)
                ' Only values containing "g" are rewritten. A value already changed no longer
                ' needs to contain "g", so a rerun usually leaves it alone.
                If day.Contains("g") Then
                    Dim days() As String = day.Split(",")
                    If Not days Is Nothing Then
                        ' IndexOf is 0-based and Mid is 1-based, so the kept text starts at 年
                        ' itself. With a last field of "gggee年MM月", the field becomes " yyyy年MM月".
                        ' If 年 is missing, Mid gets start 0, throws, and the Catch skips the
                        ' remaining files.
                        days(days.Length - 1) = " yyyy" & Mid(days(days.Length - 1), days(days.Length - 1).IndexOf("年") + 1)
                        ' The rebuilt value always starts with two spaces. For "a,gggee年MM月" the
                        ' loop builds "  a, yyyy年MM月," before the trim below.
                        day = "  "
                        For i As Integer = 0 To days.Length - 1
                            day = day & days(i) & ","
                        Next
                        ' Dropping the last character removes the trailing comma that the loop
                        ' adds after every field.
                        day = Mid(day, 1, day.Length - 1)
                        ' The backup name ends in .bak.HHmmss, so two runs in the same second
                        ' would share the same backup name.
                        SystemIO.FileCopy(McaPath & "\" & MCA04_INI, McaPath & "\" & MCA04_INI & ".bak." & System.DateTime.Now.ToString("HHmmss"), "", True)
                        IniFile.WriteIni("HEADER", "CHOYMD", day, McaPath & "\" & MCA04_INI)
                        Log.Write("[変更] " & McaPath & "\" & MCA04_INI & " [HEADER] " & "CHOYMD=" & day)
                    End If
                End If
            End If
            ' This is the same rewrite as for MCA04.INI, applied to MCA05.INI.
            If File.Exists(McaPath & "\" & MCA05_INI) Then
                Dim day As String = IniFile.ReadIni("HEADER", "CHOYMD", McaPath & "\" & MCA05_INI)
                If day.Contains("g") Then
                    Dim days() As String = day.Split(",")
                    If Not days Is Nothing Then
                        days(days.Length - 1) = " yyyy" & Mid(days(days.Length - 1), days(days.Length - 1).IndexOf("年") + 1)
                        day = "  "
                        For i As Integer = 0 To days.Length - 1
                            day = day & days(i) & ","
                        Next
                        day = Mid(day, 1, day.Length - 1)
                        SystemIO.FileCopy(McaPath & "\" & MCA05_INI, McaPath & "\" & MCA05_INI & ".bak." & System.DateTime.Now.ToString("HHmmss"), "", True)
                        IniFile.WriteIni("HEADER", "CHOYMD", day, McaPath & "\" & MCA05_INI)
                        Log.Write("[変更] " & McaPath & "\" & MCA05_INI & " [HEADER] " & "CHOYMD=" & day)
                    End If
                End If
            End If
            ' This is the same rewrite as for MCA04.INI, applied to MCA06.INI.
            If File.Exists(McaPath & "\" & MCA06_INI) Then
                Dim day As String = IniFile.ReadIni("HEADER", "CHOYMD", McaPath & "\" & MCA06_INI)
                If day.Contains("g") Then
                    Dim days() As String = day.Split(",")
                    If Not days Is Nothing Then
                        days(days.Length - 1) = " yyyy" & Mid(days(days.Length - 1), days(days.Length - 1).IndexOf("年") + 1)
                        day = "  "
                        For i As Integer = 0 To days.Length - 1
                            day = day & days(i) & ","
                        Next
                        day = Mid(day, 1, day.Length - 1)
                        SystemIO.FileCopy(McaPath & "\" & MCA06_INI, McaPath & "\" & MCA06_INI & ".bak." & System.DateTime.Now.ToString("HHmmss"), "", True)
                        IniFile.WriteIni("HEADER", "CHOYMD", day, McaPath & "\" & MCA06_INI)
                        Log.Write("[変更] " & McaPath & "\" & MCA06_INI & " [HEADER] " & "CHOYMD=" & day)
                    End If
                End If
            End If
            Log.Write("----- ↑ McaApp  -----")
        Catch ex As Exception
            ' One exception ends the routine, and any INI files not yet reached stay unchanged.
            Log.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the gardalio folder into the chosen drs_belsadex folder and writes
    ''' gardalioSetting.xml if it is missing. If the folder holds the deletion shortcut, it also
    ''' copies that shortcut into the 帳票 subfolder of the first start-menu folder whose name starts
    ''' with BrainsPro.
    ''' </summary>
    Private Sub setGardaLio()
        Log.Write("")
        Log.Write("----- ↓ gardalio  -----")
        Try
            'ファイルコピー
            '   コピー元ファイル
            Dim AppPath As Object = gstrAppPath & "\drs_belsadex\gardalio"
            '   コピー先フォルダの決定
            Dim toolsDir As String = ""
            Dim drv As DriveInfo
            ' Same drive choice as prepareGetuGamen: an existing \drs_belsadex on the first ready
            ' drive, else a newly made d:\drs_belsadex, else c:\drs_belsadex.
            For Each drv In IO.DriveInfo.GetDrives
                If drv.IsReady Then
                    toolsDir = drv.Name & "\drs_belsadex"
                    If Directory.Exists(toolsDir) Then
                        Exit For
                    ElseIf drv.Name.ToLower.Substring(0, 1) = "d" Then
                        toolsDir = "d:\drs_belsadex"
                        Directory.CreateDirectory(toolsDir)
                        Log.Write("フォルダ作成： " & toolsDir)
                        Exit For
                    Else
                        toolsDir = ""
                    End If
                End If
            Next
            If toolsDir = "" Then
                toolsDir = "c:\drs_belsadex"
                If Directory.Exists(toolsDir) = False Then
                    Directory.CreateDirectory(toolsDir)
                    Log.Write("フォルダ作成： " & toolsDir)
                End If
            End If
            '   フォルダコピー
            If Directory.Exists(toolsDir) Then
                ' Unlike prepareGetuGamen, the copy runs even when the gardalio folder already
                ' exists.
                toolsDir = toolsDir + "\gardalio"
                Log.Write("コピー先： " & toolsDir)
                Try
                    ' A copy failure is only logged, and the settings and shortcut steps below
                    ' still run.
                    My.Computer.FileSystem.CopyDirectory(AppPath, toolsDir, FileIO.UIOption.OnlyErrorDialogs, FileIO.UICancelOption.DoNothing)
                    Log.Write("フォルダコピー : " + AppPath + " → " + toolsDir)
                Catch ex As Exception
                    Log.Write(ex.Message)
                End Try
            End If
            '======================================================================
            '　設定ファイル作成 gardalioSetting.xml
            ' gardalio.exe　内でＤＢ接続／データへのアクセスを行う処理用のプロパティ
            '======================================================================
            Dim xmlFile As String = toolsDir & "\gardalioSetting.xml"
            ' An existing settings file is never overwritten, so values set by hand in an earlier
            ' install survive a rerun.
            If (File.Exists(xmlFile) = False) Then
                Dim e As New comfn.EnvXml
                With e
                    .DrsDir = gstrDrsDir
                    .LogDir = toolsDir & "\Log"
                    If Directory.Exists(.LogDir) = False Then
                        Directory.CreateDirectory(.LogDir)
                        Log.Write("フォルダ作成： " & .LogDir)
                    End If
                    '----------- 共有有り 対応 --------------
                    .ServerDrsDir = gServerDrsDir

                    'drs.ini - 指定のキーを読込
                    Dim drsIni As String = gstrDrsDir & "\win3\drs.ini"
                    ' The UseODBC value from drs.ini picks the mode. A value of 0 selects M16, and
                    ' any other number selects Oracle and also copies the ODBC driver, user and
                    ' password.
                    If CInt(ToNumber(IniFile.ReadIni("dbman", "UseODBC", drsIni))) = 0 Then
                        .M16 = True
                        .Oracle = False
                    Else
                        .M16 = False
                        .Oracle = True

                        ' odbc 情報もセットしておく
                        .OraDns = IniFile.ReadIni("dbman", "OdbcDrv", drsIni)
                        .OraUid = IniFile.ReadIni("dbman", "OdbcUID", drsIni)
                        .OraPwd = IniFile.ReadIni("dbman", "OdbcPass", drsIni)

                        'UseTimerはオフにしておく
                        .DrstblInfo_UseTimer = False
                        ' The timer interval is written even though UseTimer is False, so the XML
                        ' always contains both fields in this branch.
                        .DrstblInfo_TimerInterval = 60

                    End If
                End With

                Dim x As New XmlSerializer(GetType(comfn.EnvXml))
                ' Append is False, so the file is created fresh. UTF8Encoding(False) writes UTF-8
                ' without a byte-order mark.
                Using sw As New StreamWriter(xmlFile, False, New System.Text.UTF8Encoding(False))
                    x.Serialize(sw, e)
                    Log.Write("保存： " & xmlFile)
                    sw.Close()
                End Using
            End If
            Log.Write("  ----- ↓ ショートカットをメニューに追加  -----")
            ' The shortcut is expected to arrive with the gardalio folder copy. If it is missing,
            ' the start-menu step is logged and skipped.
            Dim shortcutFile As String = toolsDir + "\00レセ電算データ削除.lnk"
            If Not File.Exists(shortcutFile) Then
                Log.Write("ファイルなし : " & shortcutFile)
            Else
                Dim BrainsPro As String = "BRAINS20"
                Dim MyName As String = Environment.UserName
                Dim AllUserFolderName As String = "C:\ProgramData\Microsoft\Windows\Start Menu\Programs"
                Dim os As String = SystemIO.getOSver()
                Log.Write("os = " & os)
                ' Any OS string other than "7" switches to the per-drive Documents and Settings
                ' start-menu path, built from the root of the system folder's drive.
                If os <> "7" Then
                    AllUserFolderName = Replace(AllUserFolderName, MyName, "All Users")
                    Dim pdi As New DirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System))
                    AllUserFolderName = pdi.Root.FullName & "Documents and Settings\All Users\スタート メニュー\プログラム"
                End If
                Log.Write("AllUserFolderName = " & AllUserFolderName)
                If Directory.Exists(AllUserFolderName) Then
                    Dim BrainsFolderName As String = ""
                    ' GetFileSystemEntries also returns files, so Directory.Exists keeps only
                    ' folders. The first matching folder in the returned order is used.
                    For Each foldername As String In Directory.GetFileSystemEntries(AllUserFolderName, BrainsPro & "*")
                        If Directory.Exists(foldername) Then
                            BrainsFolderName = foldername
                            Exit For
                        End If
                    Next
                    Log.Write("BrainsFolderName = " & BrainsFolderName)
                    If BrainsFolderName <> "" Then
                        ' The 帳票 subfolder is not created here. If it is missing, the copy fails
                        ' and the failure is logged below.
                        Dim sysFolderName As String = BrainsFolderName & "\帳票"

                        ' An existing shortcut in the menu is left untouched, so its target is not
                        ' rewritten again on a rerun.
                        If File.Exists(sysFolderName & "\" & Path.GetFileName(shortcutFile)) Then
                            Log.Write("ファイルあり : " & sysFolderName & "\" & Path.GetFileName(shortcutFile))

                        Else

                            'リンク先がＣドライブの場合、置き換えを行わない
                            If MidB(toolsDir.ToLower(), 1, 2) <> "c:" Then
                                ' When toolsDir is not on C, the shortcut in toolsDir itself is
                                ' edited and saved first. The menu copy below then carries the
                                ' rewritten target and working directory.
                                Dim myShortcut As WshShortcut = CType(New WshShellClass().CreateShortcut(shortcutFile), WshShortcut)
                                Dim oldPath As String = myShortcut.TargetPath
                                ' LCase lowers the whole path and Replace swaps every "c:" in it
                                ' for the drive of toolsDir, e.g. "C:\drs_belsadex\gardalio\a.exe" with
                                ' toolsDir on D becomes "d:\drs_belsadex\gardalio\a.exe".
                                myShortcut.TargetPath = Replace(LCase(myShortcut.TargetPath), "c:", MidB(toolsDir.ToLower(), 1, 2))
                                myShortcut.WorkingDirectory = Replace(LCase(myShortcut.WorkingDirectory), "c:", MidB(toolsDir.ToLower(), 1, 2))
                                myShortcut.Save()
                                Log.Write("リンク先変更 : " & oldPath & " → " & myShortcut.TargetPath)
                            End If

                            Try
                                ' The copy overwrites any file of the same name. Failures are
                                ' logged, and the routine goes on to its closing log lines.
                                File.Copy(shortcutFile, sysFolderName & "\" & Path.GetFileName(shortcutFile), True)
                                Log.Write("コピー : " & shortcutFile & " → " & sysFolderName & "\" & Path.GetFileName(shortcutFile))
                            Catch ex As Exception
                                Log.Write("コピー失敗 : " & ex.Message & " " & shortcutFile & " → " & sysFolderName & "\" & Path.GetFileName(shortcutFile))
                            End Try
                        End If
                    End If
                End If
            End If
            Log.Write("  ----- ↑ ショートカットをメニューに追加  -----")
            ' The Finally block still writes the closing gardalio marker after this Exit Sub.
            Exit Sub
        Catch ex As Exception
            Log.Write(ex.Message)
        Finally
            Log.Write("----- ↑ gardalio  -----")
        End Try
    End Sub


    '-------------------------------------------------------------------
    '内容)  すべてのテーブルの　APPENDキー、APIDXXXXX.NDX、APLOGIC.NDX を退避して削除する。
    '-------------------------------------------------------------------
    Private Sub deleteAPPEND()
        ' Handles four file-name patterns in the top level of gstrDrsDir\dbf. Each file is copied
        ' to the same relative path under gstrBackupDir and then deleted.
        Try

            ' The backup path swaps the gstrDrsDir prefix for gstrBackupDir. With gstrDrsDir
            ' "C:\drs" (length 6) and file "C:\drs\dbf\APPEND1", Mid from 7 gives "\dbf\APPEND1",
            ' so the copy goes to gstrBackupDir & "\dbf\APPEND1".
            For Each sItem As String In Directory.GetFiles(gstrDrsDir + "\dbf", "APPEND*", SearchOption.TopDirectoryOnly)
                If Not Directory.Exists(Path.GetDirectoryName(gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1))) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1)))
                End If
                ' The copy comes before the delete, so a file whose copy fails is never deleted.
                ' That exception reaches the outer Catch and stops all remaining patterns.
                File.Copy(sItem, gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1), True)
                Log.Write("[退避] " & sItem & " → " & gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1) & " " & NowDateTime)

                ' A delete failure is logged, and the loop moves on to the next file. The backup
                ' copy stays in place either way.
                Try
                    File.Delete(sItem)
                    Log.Write("[削除] " & sItem & " " & NowDateTime)

                Catch ex As Exception
                    Log.Write(ex.Message)
                End Try
            Next

            ' The second pattern matches the APIDCOD index files.
            For Each sItem As String In Directory.GetFiles(gstrDrsDir + "\dbf", "APIDCOD*.NDX", SearchOption.TopDirectoryOnly)
                If Not Directory.Exists(Path.GetDirectoryName(gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1))) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1)))
                End If
                File.Copy(sItem, gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1), True)
                Log.Write("[退避] " & sItem & " → " & gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1) & " " & NowDateTime)

                Try
                    File.Delete(sItem)
                    Log.Write("[削除] " & sItem & " " & NowDateTime)
                Catch ex As Exception
                    Log.Write(ex.Message)
                End Try
            Next

            ' The third pattern matches the APIDNCO index files.
            For Each sItem As String In Directory.GetFiles(gstrDrsDir + "\dbf", "APIDNCO*.NDX", SearchOption.TopDirectoryOnly)
                If Not Directory.Exists(Path.GetDirectoryName(gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1))) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1)))
                End If
                File.Copy(sItem, gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1), True)
                Log.Write("[退避] " & sItem & " → " & gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1) & " " & NowDateTime)
                Try
                    File.Delete(sItem)
                    Log.Write("[削除] " & sItem & " " & NowDateTime)

                Catch ex As Exception
                    Log.Write(ex.Message)
                End Try
            Next

            ' The fourth pattern matches the APLOGIC index files.
            For Each sItem As String In Directory.GetFiles(gstrDrsDir + "\dbf", "APLOGIC*.NDX", SearchOption.TopDirectoryOnly)
                If Not Directory.Exists(Path.GetDirectoryName(gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1))) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1)))
                End If
                File.Copy(sItem, gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1), True)
                Log.Write("[退避] " & sItem & " → " & gstrBackupDir & Mid(sItem, Len(gstrDrsDir) + 1) & " " & NowDateTime)

                Try
                    File.Delete(sItem)
                    Log.Write("[削除] " & sItem & " " & NowDateTime)

                Catch ex As Exception
                    Log.Write(ex.Message)
                End Try

            Next

        Catch ex As Exception
            ' Only the message is logged, and the files already processed stay backed up and
            ' deleted.
            Log.Write(ex.Message)
        End Try
    End Sub

End Module
