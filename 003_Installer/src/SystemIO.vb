' Provides shared helpers for an installer that updates a drs directory from a CD. They find the
' drs install drive through the registry and the CD by probing each drive for the installer, copy
' CD folders over drs with backup and skip rules, and run batch files and a utility. They also
' rewrite configuration files and Start-menu shortcuts, and collect environment facts such as the
' OS and the Office version. Most paths are built from module globals such as gstrDrsDir,
' gstrCdDrive and gstrBackupDir, so those must be set before the copy and update routines run.
' Copy results build up in gCopyFiles, gNewCopyFiles, gFailCopyFiles and gCreateDirectory. Most
' routines catch their own errors and show or log them instead of throwing.
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports System.Text

''' <summary>
''' Every member is Shared except GetDirectorySize and Recovery, which need an instance of the
''' class.
''' </summary>
Public Class SystemIO
    ''' <summary>
    ''' 存在チェック
    ''' </summary>
    ''' <param name="strTarget"></param>
    ''' <param name="intFileFolder">0:File 1:Folder</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Exists(ByVal strTarget As String, Optional ByVal intFileFolder As Integer = 0) As Boolean
        ' The result stays False when the call throws, so a failed check and a missing path look
        ' the same to the caller. Surrounding spaces are trimmed before the check.
        Exists = False

        Try
            ' Only 1 checks for a folder. Every other value checks for a file, including
            ' FolderOrFile.File and out-of-range numbers, so a folder path checked in file mode
            ' returns False.
            Select Case intFileFolder
                Case 1
                    Exists = IO.Directory.Exists(Trim(strTarget))
                Case Else
                    Exists = IO.File.Exists(Trim(strTarget))
            End Select

        Catch ex As Exception
            ' Errors such as an illegal path character are shown to the user and then reported as
            ' not found.
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.Exists()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' drsディレクトリのドライブ取得
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function CheckDrsDrive(Optional ByVal strTarget As String = "") As String
        Dim driveInfos As DriveInfo() = DriveInfo.GetDrives()
        Dim strKey As String
        Dim strMulti As String
        Dim strARy() As String = Nothing

        ' Returns "" when the check-file setting is empty, when the registry search finds nothing,
        ' when the array is empty or when anything throws.
        CheckDrsDrive = ""
        Try
            ' With no target, all of HKLM\Software\classes is searched for values containing the
            ' configured file name. DRS_DRIVE_CHECK_MULTI defaults to "0", which makes the search
            ' stop at the first hit.
            If strTarget = "" Then
                strKey = InstallerXml.ReadInstallerXml("DRS_DRIVE_CHECK_FILE")
                If strKey = "" Then Exit Try
                strMulti = InstallerXml.ReadInstallerXml("DRS_DRIVE_CHECK_MULTI")
                If strMulti = "" Then strMulti = "0"
                ' Each returned entry is the part of a matching registry value that comes before
                ' the matched name, with its separator dropped, so the entries are directory
                ' paths.
                strARy = GetRegistryValueLocalMachine("Software\classes", strKey, strMulti)
            Else
                ' A caller-given target is searched under HKLM\Software\ in first-hit mode.
                strARy = GetRegistryValueLocalMachine("Software\", strTarget, "0")
            End If
            ' The search adds to the shared gstrDrsDirAry, so a second call can also return
            ' directories found by earlier calls.
            If strARy Is Nothing Then Exit Try


            ' One candidate is returned directly. Two or more open the selection dialog. An empty
            ' array matches no case and leaves "".
            Select Case strARy.Length
                Case 1
                    CheckDrsDrive = strARy(0)
                Case Is >= 2
                    Dim dlg As New frmSelectDrsDrive
                    dlg.Text = "drsドライブ選択"
                    dlg.lblMsg.Text = "更新を行うdrsがインストールされているドライブを選択して下さい。"
                    dlg.cboDrive.DataSource = strARy
                    dlg.ShowDialog()
                    ' The result is whatever the dialog holds in its Tag after it closes.
                    CheckDrsDrive = dlg.Tag
            End Select

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.CheckDrsDrive()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' CDドライブ取得
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function CheckCdDrive() As String
        Dim driveInfos As DriveInfo() = DriveInfo.GetDrives()
        Dim setupDrive As DriveInfo = Nothing
        Dim strInstaller As String
        Dim strTargetFile As String
        Dim intCnt As Integer
        Dim strAry() As String = Nothing
        Dim aryTarget() As String = Nothing
        Dim strDrive As String = ""

        ' Returns the directory that holds the installer on the first matching drive, a choice
        ' among several, or an app-path fallback when no drive matches.
        CheckCdDrive = ""

        Try
            strInstaller = InstallerXml.ReadInstallerXml("INSTALLER_PATH")
            ' The fallback drops the first three characters (the drive root) of the application
            ' path, so "E:\setup\tool" gives "setup\tool\Installer.exe", relative to any drive.
            If strInstaller = "" Then strInstaller = Mid(gstrAppPath & "\Installer.exe", 4)

            'CDファイル読込
            For Each setupDrive In driveInfos
                If setupDrive.IsReady Then
                    ' DriveInfo.Name already ends with a separator, for example "E:\", so the
                    ' relative path is appended directly.
                    strTargetFile = setupDrive.Name & strInstaller

                    If Exists(strTargetFile) Then
                        ' Splitting on "\" and keeping all but the last two segments removes the
                        ' file name and its folder. "E:\setup\tool\Installer.exe" has UBound 3,
                        ' which keeps "E:" and "setup" and gives "E:\setup\".
                        aryTarget = strTargetFile.Split("\"c)
                        strDrive = ""
                        ' Paths with three or fewer segments, such as "E:\Installer.exe" or
                        ' "E:\tool\Installer.exe", give just the drive root "E:\".
                        If UBound(aryTarget) >= 3 Then
                            For i As Integer = 0 To UBound(aryTarget) - 2
                                strDrive = strDrive & aryTarget(i) & "\"
                            Next i
                        Else
                            strDrive = aryTarget(0) & "\"
                        End If

                        ' Each hit adds one element to strAry, which becomes the dialog's list
                        ' when more than one drive holds the installer.
                        intCnt += 1
                        ReDim Preserve strAry(intCnt - 1)
                        strAry(intCnt - 1) = strDrive

                        ' In the single-hit case this assignment is the final result, because Case
                        ' 1 below does nothing.
                        CheckCdDrive = strDrive
                    End If
                End If
            Next

            ' The count decides the result: zero falls back to the app path, one keeps the hit,
            ' two or more ask the user.
            Select Case intCnt
                Case 0      'CDディレクトリｘｘｘしてなければ実行ファイルの存在チェック
                    ' The app path is lowercased and every "tool" is removed, so "E:\Setup\Tool"
                    ' becomes "e:\setup\".
                    CheckCdDrive = LCase(gstrAppPath).Replace("tool", "")
                Case 1
                Case Is >= 2
                    Dim dlg As New frmSelectDrsDrive
                    dlg.Text = "ＣＤドライブ選択"
                    dlg.lblMsg.Text = "更新を行うCDがインストールされているドライブを選択して下さい。"
                    dlg.cboDrive.DataSource = strAry
                    dlg.ShowDialog()
                    CheckCdDrive = dlg.Tag
            End Select
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.CheckDrsDrive()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' インストーラログファイル存在チェック
    ''' </summary>
    ''' <param name="strLogFilePath"></param>
    ''' <remarks></remarks>
    Public Shared Function CheckLastInstallerLogFile(ByVal strLogFilePath As String) As String
        '引数　installer.logが格納されているディレクトリ
        '戻り値　存在する場合ログファイル設置場所

        CheckLastInstallerLogFile = ""
        ' Returns the path of the marker file that shows this update was already applied, or ""
        ' when it is absent, when checking is off, or when an error occurs.
        Try
            Dim strLastInstallerVersion As String
            Dim strInstallerLogName As String
            Dim strInstallerNewLogName As String
            Dim dblInstallerCheckFileKbn As Double

            'CHECK_LAST_INSTALLER	0 = Installer.logの存在はチェックしない
            '                       1 = Installer前回版logファイル存在チェック
            '                           例) Installer222.log があれば更新済み
            '                           INSTALLER_LAST_VERSION＝前回更新版
            '                           現在の場合222
            '                       2 = drsディレクトリ配下にinstaller.logがある場合更新済み
            dblInstallerCheckFileKbn = ToNumber(InstallerXml.ReadInstallerXml("CHECK_LAST_INSTALLER"))
            ' Mode 1 looks in the given directory for a log named after the previous version. Mode
            ' 2 looks in gstrDrsDir for the file named by INSTALLER_CHECK_FILE. Any other value
            ' returns "".
            If dblInstallerCheckFileKbn = 1 Then
                strLastInstallerVersion = InstallerXml.ReadInstallerXml("INSTALLER_LAST_VERSION")
                strInstallerNewLogName = strLogFilePath & "\Installer" & strLastInstallerVersion & ".log"

                If Exists(strInstallerNewLogName) Then CheckLastInstallerLogFile = strInstallerNewLogName
            ElseIf dblInstallerCheckFileKbn = 2 Then
                strInstallerLogName = gstrDrsDir & "\" & InstallerXml.ReadInstallerXml("INSTALLER_CHECK_FILE")
                If Exists(strInstallerLogName) Then CheckLastInstallerLogFile = strInstallerLogName
            End If

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.CheckLastInstallerLogFile()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Returns the path of the spread file in the system folder. When the file is missing, it is
    ''' first copied from the CD's Tool folder and registered. Returns "" when registration reports
    ''' failure or anything throws.
    ''' </summary>
    Public Shared Function CheckSpreadFile() As String
        'ｼｽﾃﾑにスプレットファイルの存在チェック
        CheckSpreadFile = ""
        Dim strSystem32 As String
        Dim strSpdFile As String

        ' The System special folder is the 32- or 64-bit system directory, as Windows reports it
        ' for the running process.
        strSystem32 = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
        Try
            strSpdFile = InstallerXml.ReadInstallerXml("CHECK_SPREAD_FILE")

            'システムフォルダにスプレット存在する？
            If Exists(strSystem32 & "\" & strSpdFile) Then
                ' An existing file is accepted as is, without being registered again.
                CheckSpreadFile = strSystem32 & "\" & strSpdFile
            Else
                'システムフォルダにコピーしてregsrv32で登録
                File.Copy(gstrCdDrive & "\Tool\" & strSpdFile, strSystem32 & "\" & strSpdFile)
                ' The path is returned only when ProcessStart reports success. A copy that worked
                ' but failed to register still returns "", and the copied file stays in place.
                If CommonModule.clsSystemDiagnostics.ProcessStart("Regsvr32 " & strSystem32 & "\" & strSpdFile & " /s") Then
                    CheckSpreadFile = strSystem32 & "\" & strSpdFile
                End If
            End If
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.CheckSpreadFile()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' レジストリからキーを返す
    ''' </summary>
    ''' <param name="strKey"></param>
    ''' <param name="strTarget"></param>
    ''' <param name="strMulti"></param>
    ''' <remarks></remarks>
    Public Shared Function GetRegistryValueLocalMachine(ByVal strKey As String, ByVal strTarget As String, ByVal strMulti As String) As String()
        'strMulti 1=複数返す 0=未使用/未設定だったり見つかったら終わり

        On Error GoTo L_ERROR

        ' The status label shows the key being searched, and DoEvents lets the form repaint during
        ' what can be a long recursive walk.
        frmMain.lblMsg.Text = "drsインストールパスを取得中...  " & strKey
        Application.DoEvents()

        Dim strvalues() As String
        Dim sKey2 As String
        Dim x As Integer
        ' Nothing is returned when the key cannot be opened or when nothing has matched in this
        ' call or any earlier one.
        GetRegistryValueLocalMachine = Nothing

        Dim myRegKey As Microsoft.Win32.RegistryKey
        ' The key is opened read-only. A missing key returns Nothing at once.
        myRegKey = Registry.LocalMachine.OpenSubKey(strKey, False)
        If myRegKey Is Nothing Then Exit Function

        ' Only leaf keys, which have no subkeys, have their values examined. A key with subkeys is
        ' only recursed into, and its own values are never read.
        strvalues = myRegKey.GetSubKeyNames
        If strvalues.Length = 0 Then
            '値を取り出す
            Dim regNames() As String
            Dim regName As String
            regNames = myRegKey.GetValueNames

            For Each regName In regNames
                x = 0
                ' Every value of the key is converted with ToString, whatever its registry type,
                ' and "default" stands in for a value that cannot be read.
                Dim strVal As String = myRegKey.GetValue(regName, "default").ToString
                If strVal <> "" Then
                    ' The test is a case-insensitive substring match, because both sides are
                    ' lowercased and a non-zero InStr position counts as True.
                    If InStr(LCase(strVal), LCase(strTarget)) Then
                        ' The comparison with earlier entries is case-insensitive, so the same
                        ' directory found under several keys is stored once.
                        If Not gstrDrsDirAry Is Nothing Then
                            For Each strDir As String In gstrDrsDirAry
                                ' The candidate directory is the value text before the match, less
                                ' one more character for the separator. "C:\drs\exe\x.dll" with
                                ' target "exe\x.dll" matches at 8 and gives Mid(…, 1, 6) =
                                ' "C:\drs".
                                If LCase(strDir) = LCase(Mid(strVal, 1, InStr(LCase(strVal), LCase(strTarget)) - 2)) Then
                                    x = x + 1
                                End If
                            Next
                            ' A directory not seen before is appended by growing the shared array
                            ' one slot.
                            If x = 0 Then
                                Dim i As Integer = gstrDrsDirAry.Length
                                ReDim Preserve gstrDrsDirAry(i)
                                gstrDrsDirAry(i) = Mid(strVal, 1, InStr(LCase(strVal), LCase(strTarget)) - 2)
                            End If
                        Else
                            ' The first hit ever creates the shared array. In first-hit mode ("0")
                            ' the search ends here, and the key is closed before returning.
                            ReDim Preserve gstrDrsDirAry(0)
                            gstrDrsDirAry(0) = Mid(strVal, 1, InStr(LCase(strVal), LCase(strTarget)) - 2)
                            ' This early exit only happens on the first hit ever. Once
                            ' gstrDrsDirAry exists, later hits in "0" mode are appended without
                            ' stopping.
                            If strMulti = "0" Then
                                GetRegistryValueLocalMachine = gstrDrsDirAry
                                myRegKey.Close()
                                Exit Function
                            End If
                        End If

                    End If
                End If
            Next
            ' The whole shared array is returned, not only what this key added.
            GetRegistryValueLocalMachine = gstrDrsDirAry
        Else
            ' The condition is checked once before the loop. In first-hit mode, a key with subkeys
            ' is skipped entirely once any directory is known, but a key already being walked
            ' still visits all of its subkeys.
            If gstrDrsDirAry Is Nothing Or strMulti <> "0" Then
                For Each sKey2 In strvalues
                    Dim strValues2() As String = GetRegistryValueLocalMachine(strKey & "\" & sKey2, strTarget, strMulti)
                    If Not strValues2 Is Nothing Then
                        ' Each non-Nothing result is the same shared array, so keeping the last
                        ' one loses nothing.
                        GetRegistryValueLocalMachine = strValues2
                    End If
                Next sKey2
            End If
        End If
        myRegKey.Close()
        Exit Function

L_ERROR:
        ' Error 5 (invalid procedure call) resumes at the next statement, so one unreadable value
        ' does not end the walk. Other errors are shown, and whatever result has been set is
        ' returned.
        If Err.Number = 5 Then Resume Next
        comfn.MessageBoxShow(Err.Description, "clsSystemIO.GetRegistryValueLocalMachine()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Function
    ''' <summary>
    ''' レジストリからキーを返す
    ''' </summary>
    ''' <param name="strKey"></param>
    ''' <param name="strTarget"></param>
    ''' <param name="strMulti"></param>
    ''' <remarks></remarks>
    Public Shared Function GetRegistryValueLocalMachine2(ByVal strKey As String, ByVal strTarget As String, ByVal strMulti As String) As String()
        'strMulti 1=複数返す 0=未使用/未設定だったり見つかったら終わり

        On Error GoTo L_ERROR

        ' Works like GetRegistryValueLocalMachine, but fills gstrRegSearchAry and stores each
        ' matching value lowercased with the target text removed.
        frmMain.lblMsg.Text = "レジストリを検索中...  " & strKey
        Application.DoEvents()

        Dim strvalues() As String
        Dim sKey2 As String
        Dim x As Integer
        GetRegistryValueLocalMachine2 = Nothing

        Dim myRegKey As Microsoft.Win32.RegistryKey
        myRegKey = Registry.LocalMachine.OpenSubKey(strKey, False)
        If myRegKey Is Nothing Then Exit Function

        strvalues = myRegKey.GetSubKeyNames
        If strvalues.Length = 0 Then
            '値を取り出す
            Dim regNames() As String
            Dim regName As String
            regNames = myRegKey.GetValueNames

            For Each regName In regNames
                x = 0
                ' As in the first search, each value is read as text, with "default" for values
                ' that cannot be read.
                Dim strVal As String = myRegKey.GetValue(regName, "default").ToString
                If strVal <> "" Then
                    If InStr(LCase(strVal), LCase(strTarget)) Then
                        If Not gstrRegSearchAry Is Nothing Then
                            For Each strDir As String In gstrRegSearchAry
                                ' The candidate is the whole lowercased value with every
                                ' occurrence of the target removed. "C:\Tools\LicenseChk.dll" with
                                ' target "\LicenseChk.dll" gives "c:\tools".
                                If LCase(strDir) = LCase(strVal).Replace(LCase(strTarget), "") Then
                                    x = x + 1
                                End If
                            Next
                            If x = 0 Then
                                Dim i As Integer = gstrRegSearchAry.Length
                                ReDim Preserve gstrRegSearchAry(i)
                                ' New candidates are stored already lowercased, the same form the
                                ' duplicate check compares against.
                                gstrRegSearchAry(i) = LCase(strVal).Replace(LCase(strTarget), "")
                            End If
                        Else
                            ReDim Preserve gstrRegSearchAry(0)
                            gstrRegSearchAry(0) = LCase(strVal).Replace(LCase(strTarget), "")
                            If strMulti = "0" Then
                                GetRegistryValueLocalMachine2 = gstrRegSearchAry
                                myRegKey.Close()
                                Exit Function
                            End If
                        End If

                    End If
                End If
            Next
            ' Like the first search, this returns the shared gstrRegSearchAry, which keeps entries
            ' from earlier calls.
            GetRegistryValueLocalMachine2 = gstrRegSearchAry
        Else
            If gstrRegSearchAry Is Nothing Or strMulti <> "0" Then
                For Each sKey2 In strvalues
                    Dim strValues2() As String = GetRegistryValueLocalMachine2(strKey & "\" & sKey2, strTarget, strMulti)
                    If Not strValues2 Is Nothing Then
                        GetRegistryValueLocalMachine2 = strValues2
                    End If
                Next sKey2
            End If
        End If
        myRegKey.Close()
        Exit Function

L_ERROR:
        If Err.Number = 5 Then Resume Next
        comfn.MessageBoxShow(Err.Description, "clsSystemIO.GetRegistryValueLocalMachine2()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Function

    ''' <summary>
    ''' Adds up the sizes of all files under the folder, depth first. Nothing is caught here, so an
    ''' unreadable subfolder throws to the caller.
    ''' </summary>
    Public Function GetDirectorySize(ByVal dirInfo As System.IO.DirectoryInfo) As Long
        Dim dirSize As Long = 0
        'ディレクトリ内のファイル全ての合計を計算
        For Each fInfo As System.IO.FileInfo In dirInfo.GetFiles()
            dirSize += fInfo.Length
        Next
        'ディレクトリ内のすべてのディレクトリを計算
        For Each dInfo As System.IO.DirectoryInfo In dirInfo.GetDirectories()
            dirSize += GetDirectorySize(dInfo)
        Next
        Return dirSize
    End Function

    ''' <summary>
    ''' Takes a drive name such as "C" and returns the free bytes available to the current user, or
    ''' 0 when the drive is not ready. An invalid name makes the DriveInfo constructor throw to the
    ''' caller.
    ''' </summary>
    Public Shared Function GetDriveSpace(ByVal d As String) As Long
        Dim drive As New DriveInfo(d)
        Dim total As Long
        If drive.IsReady Then
            total = drive.AvailableFreeSpace
        End If
        Return total
    End Function
    ''' <summary>
    ''' drsディレクトリを退避するパスの取得
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function GetBackupDriveDrsDir() As String
        ' Returns the root of the first ready drive with enough free space for the backup, or ""
        ' after telling the user that none qualifies.
        GetBackupDriveDrsDir = ""
        Try
            Dim driveInfos As DriveInfo() = DriveInfo.GetDrives()
            Dim di As System.IO.DriveInfo = Nothing

            Dim diCurrent As New System.IO.DirectoryInfo(gstrDrsDir)
            Dim dbFreeSpace As Double
            ' CHECK_FREESPACE is given in megabytes. A value of 0 turns the check off.
            Dim dbCheckFreeSpace As Double = ToNumber(InstallerXml.ReadInstallerXml("CHECK_FREESPACE"))
            If dbCheckFreeSpace = 0 Then
                Log.Write("CHECK_FREESPACE = SKIP " & NowDateTime())
                ' With the check off, the drive root of gstrDrsDir is used without any space test:
                ' "D:\drs" gives "D:\".
                GetBackupDriveDrsDir = Mid(gstrDrsDir, 1, 3)
                Exit Function
            End If

            ' Megabytes are converted to bytes: 500 becomes 524,288,000.
            dbFreeSpace = dbCheckFreeSpace * 1024 * 1024

            'ドライブの空き容量をチェック
            For Each di In driveInfos
                ' Drives are tried in the order GetDrives returns them, and the first that
                ' qualifies wins, even when it is not the drs drive.
                If di.IsReady Then
                    ' Only the drive letter is passed, and GetDriveSpace builds its own DriveInfo
                    ' from it.
                    If GetDriveSpace(Left(di.Name, 1)) >= dbFreeSpace Then
                        GetBackupDriveDrsDir = di.Name
                        Log.Write("CHECK_FREESPACE = " & Format(GetDriveSpace(Left(di.Name, 1)) / (1024 * 1024), "#,##0") & "MB " & " " & NowDateTime())
                        Exit For
                    End If
                End If
            Next di

            ' An empty result means no drive qualified. The failure is logged, shown, and returned
            ' as "".
            If GetBackupDriveDrsDir = "" Then
                Log.Write("CHECK_FREESPACE = NG " & NowDateTime())
                comfn.MessageBoxShow(Format(dbCheckFreeSpace, "#,##0") & "MB以上、空き容量のあるドライブが見つかりませんでした。" & vbNewLine & "空き容量を増やしたあと、再度Installerを実行して下さい。", _
                                     gstrAppTitle, MessageBoxButtons.OK, _
                                     MessageBoxIcon.Exclamation, "EXEC_BACKUP = NG ")
                Exit Function
            End If
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.GetBackupDriveDrsDir()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Clears read-only attributes and then deletes the folder tree. A successful delete is logged,
    ''' and any failure (missing folder, locked file) is ignored without logging.
    ''' </summary>
    Public Shared Sub DeleteDirectory(ByVal dir As String)
        Try
            Dim di As DirectoryInfo = New DirectoryInfo(dir) ' （DirectoryInfoオブジェクトの作成）

            RemoveReadonlyAttribute(di) '読み取り専用属性を解除

            di.Delete(True) ' （ディレクトリの削除）Trueは中身のあるフォルダも含めて削除
            Log.Write("削除 ： " & dir & " " & NowDateTime())
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resets read-only entries in the tree to Normal. This removes their other attributes, such as
    ''' Hidden, as well. The first error ends the walk silently and leaves the rest unchanged.
    ''' </summary>
    Public Shared Sub RemoveReadonlyAttribute(ByVal dirInfo As System.IO.DirectoryInfo)
        Try
            '対象ディレクトリにあるファイルやサブディレクトリがすべて読み取り専用でない場合は例外が発生し削除できない
            If (dirInfo.Attributes And System.IO.FileAttributes.ReadOnly) = _
                    System.IO.FileAttributes.ReadOnly Then

                ' Only entries that have ReadOnly set are touched.
                dirInfo.Attributes = System.IO.FileAttributes.Normal
            End If
            For Each fInfo As System.IO.FileInfo In dirInfo.GetFiles
                If (fInfo.Attributes And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly _
                Then
                    fInfo.Attributes = System.IO.FileAttributes.Normal
                End If
            Next
            ' Subfolders are handled after this folder's files, depth first.
            For Each subInfo As System.IO.DirectoryInfo In dirInfo.GetDirectories
                RemoveReadonlyAttribute(subInfo)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies a CD folder tree over the drs directory, or over strDestDir when given, skipping the
    ''' names listed in COPY_NOCPY_FILES.
    ''' </summary>
    Public Shared Sub ExecCopyFile(ByVal strCdDir As String, Optional ByVal strDestDir As String = "")
        'strCdDir ｺﾋﾟｰ元ディレクトリ CD上のディレクトリ
        'strDestDir ｺﾋﾟｰ先のディレクトリの指定がある場合はDrs上のディレクトリは"＠DRS"表記にする。
        Try
            Dim strFileAry As String()
            ' File names in the setting are separated by "|". An empty setting gives a single ""
            ' entry, which matches no file.
            strFileAry = InstallerXml.ReadInstallerXml("COPY_NOCPY_FILES").Split("|"c)
            Log.Write("")
            Log.Write("EXEC_COPY = START " & NowDateTime())

            '　　　　　　　　　ファイルのコピー(上書き)

            'ディレクトリコピー時にDrsファイル更新指定ない場合　⇒　sbp2をフルコピー
            If strDestDir = "" Then
                ' Deleting sbp2 first means it is rebuilt from the CD. CopyDirectory lets new
                ' files into a freshly created SBP2 folder, while a folder that already exists
                ' only receives files it already holds.
                If Exists(gstrDrsDir & "\sbp2", FolderOrFile.Folder) Then DeleteDirectory(gstrDrsDir & "\sbp2")
                CopyDirectory(strCdDir, gstrDrsDir, strFileAry)
            Else
                ' With an explicit destination, nothing is deleted beforehand, and the copy rules
                ' in CopyDirectory alone decide what is written.
                CopyDirectory(strCdDir, strDestDir, strFileAry)
            End If

            Log.Write("EXEC_COPY = END " & NowDateTime())
            Log.Write("")

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.ExecCopyFile()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Copies one folder and then its subfolders, deciding file by file whether to copy, backing up
    ''' existing targets, retrying copies and recording results. Updated targets go to gCopyFiles,
    ''' new ones to gNewCopyFiles and failures to gFailCopyFiles. Created folders go to
    ''' gCreateDirectory.
    ''' </summary>
    Public Shared Sub CopyDirectory(ByVal sourceDirName As String, ByVal destDirName As String, Optional ByVal strNoCopyFileAry() As String = Nothing)
        Try
            ' desttemp is only set when the destination folder was just created for a source path
            ' containing SBP2. It turns off the rule that SBP folders only receive files already
            ' present.
            Dim desttemp As String = "" ' drsディレクトリの　sbnあるいはsbpディレクトリのsbpを含んでいた場合値を代入しておく

            'コピー先のディレクトリがないときは作る
            If Not Directory.Exists(destDirName) Then
                ' For an SBP2 source, the last character of destDirName is dropped before the
                ' folder is created, whatever that character is.
                If InStr(UCase(sourceDirName), "SBP2") <> 0 Then
                    desttemp = sourceDirName
                    ' Left takes Len - 1 characters, so "D:\drs\sbp2\" becomes "D:\drs\sbp2".
                    destDirName = Microsoft.VisualBasic.Strings.Left(destDirName, Microsoft.VisualBasic.Len(destDirName) - 1)
                End If

                'ディレクトリの作成
                Directory.CreateDirectory(destDirName)

                ' 一回目のバックアップを除く

                File.SetAttributes(destDirName, _
                File.GetAttributes(sourceDirName))

                ' Folders created for SBP2 sources are not added to gCreateDirectory. All other
                ' created folders are, one slot at a time.
                If sourceDirName.ToUpper().IndexOf("SBP2") < 0 Then
                    If (gCreateDirectory Is Nothing) Then
                        ReDim Preserve gCreateDirectory(0)
                    Else
                        ReDim Preserve gCreateDirectory(gCreateDirectory.Length)
                    End If
                    gCreateDirectory(gCreateDirectory.Length - 1) = destDirName
                End If
            End If

            'フォルダとフォルダ内のファイルも含めてコピー
            '2度手間なので末尾が"\"で終わらない場合のみ付加するへ修正
            If destDirName(destDirName.Length - 1) <> System.IO.Path.DirectorySeparatorChar Then
                ' A trailing separator is required because file names are appended straight to
                ' destDirName below. An empty destDirName fails on the index check above and
                ' reaches the outer catch.
                destDirName = _
                destDirName & System.IO.Path.DirectorySeparatorChar
            End If

            '根本フォルダ内のファイル一覧を取得
            '排他処理組込
            Dim strFile As String
            ' Skip rules are applied in order. Once bolNoCopy is True, no later rule clears it.
            For Each strFile In System.IO.Directory.GetFiles(sourceDirName)
                Dim bolNoCopy As Boolean = False
                ' An excluded name is logged as NOCPY, and the check stops at the first matching
                ' entry.
                If Not strNoCopyFileAry Is Nothing Then
                    For Each strFileName As String In strNoCopyFileAry
                        If strFileName = System.IO.Path.GetFileName(strFile) Then
                            bolNoCopy = True
                            Log.Write("  " & strFile & " → " & "NOCPY " & NowDateTime())
                            Exit For
                        End If
                    Next
                End If
                ' The remaining rules depend on the source folder path and the file name, and each
                ' can only turn a copy into a skip.
                If Not bolNoCopy Then
                    'sbpドライブ内で&Drsディレクトリ内にファイルが非存在の場合はコピー外
                    If InStr(UCase(sourceDirName), "SBP") <> 0 Then
                        ' In a source path containing SBP (including SBP2) whose destination
                        ' already existed, only files already at the destination are updated, and
                        ' others are logged as NOEXIST.
                        If desttemp = "" Then
                            'ファイルがない場合はコピーしない処理
                            If Not Exists(destDirName & System.IO.Path.GetFileName(strFile)) Then
                                bolNoCopy = True
                                Log.Write("  " & strFile & " → " & "NOEXIST " & NowDateTime())
                            End If
                        End If
                    End If
                    ' Rules for COMMON sources treat a destination starting with "\" (a UNC path
                    ' such as "\\server\…") as the shared server copy.
                    If InStr(UCase(sourceDirName), "COMMON") <> 0 Then
                        ' HOME.DAT is never copied to a UNC destination.
                        If UCase(System.IO.Path.GetFileName(strFile)) = "HOME.DAT" Then
                            ' For a local destination, HOME.DAT falls through to the normal copy.
                            If Left(destDirName, 1) = "\" Then bolNoCopy = True
                        ElseIf UCase(System.IO.Path.GetFileName(strFile)) = "KU_MASTE.DBF" _
                            Or UCase(System.IO.Path.GetFileName(strFile)) = "KUMIDCOD.NDX" _
                            Or UCase(System.IO.Path.GetFileName(strFile)) = "KUMIDYOM.NDX" _
                            Or UCase(System.IO.Path.GetFileName(strFile)) = "KUMKCODE.NDX" _
                            Or UCase(System.IO.Path.GetFileName(strFile)) = "KUMMKUBU.NDX" _
                            Or UCase(System.IO.Path.GetFileName(strFile)) = "KUMYOMI.NDX" _
                            Then
                            'RURUCASを比較
                            If Left(destDirName, 1) = "\" Then
                                ' 作成日時を取得
                                If System.DateTime.Compare(System.IO.File.GetLastWriteTime(strFile), _
                                    System.IO.File.GetLastWriteTime(destDirName & System.IO.Path.GetFileName(strFile))) < 0 Then
                                    ' These index and master files are skipped on a UNC
                                    ' destination when the CD copy has the older last-write time.
                                    ' A missing destination reads as a very early date, so the
                                    ' copy goes ahead.
                                    bolNoCopy = True
                                End If
                            End If
                        End If
                    End If
                    '注射箋アップデートにて、領収書アップデートのデータ更新に巻き込まれないため、規則を設ける 20130327
                    If System.IO.Path.GetFileName(strFile).ToLower() = "dalvovia.mdb" Then
                        ' 作成日時を取得
                        If System.DateTime.Compare(System.IO.File.GetLastWriteTime(strFile), _
                            System.IO.File.GetLastWriteTime(destDirName & System.IO.Path.GetFileName(strFile))) < 0 Then
                            ' dalvovia.mdb is skipped on any destination when the CD copy is older
                            ' than the one already there.
                            bolNoCopy = True
                        End If
                    End If
                End If

                ' Backup, copy, retry, recording and verification happen here. Any exception goes
                ' to the catch below, which records the file as failed.
                If Not bolNoCopy Then
                    Try
                        'win3,win98指定の場合drsディレクトリ内のファイル退避
                        If ToNumber(InstallerXml.ReadInstallerXml("EXEC_BACKUP")) = 1 Then
                            'win3,win98共通ディレクトリ以外
                            If InStr(destDirName, gstrDrsDir) <> 0 Or InStr(UCase(sourceDirName), "COMMON") <> 0 Then
                                ' Only files that already exist at the destination are backed up,
                                ' and only when the destination is under gstrDrsDir or the source
                                ' is a COMMON folder.
                                If Exists(destDirName & System.IO.Path.GetFileName(strFile), FolderOrFile.File) Then
                                    ' Backups keep the path below gstrDrsDir. With gstrDrsDir
                                    ' "C:\drs" (length 6), "C:\drs\exe\" gives Mid(…, 7) =
                                    ' "\exe\", so the backup goes to gstrBackupDir & "\exe\".
                                    If InStr(UCase(sourceDirName), "COMMON") = 0 Or InStr(destDirName, ":") <> 0 Then
                                        If Not Exists(gstrBackupDir & Mid(destDirName, Len(gstrDrsDir)), FolderOrFile.Folder) Then
                                            ' The backup folder is created with the destination
                                            ' folder's attributes.
                                            Directory.CreateDirectory(gstrBackupDir & Mid(destDirName, Len(gstrDrsDir) + 1))
                                            File.SetAttributes(gstrBackupDir & Mid(destDirName, Len(gstrDrsDir) + 1), File.GetAttributes(destDirName))
                                        End If
                                        File.Copy(destDirName & System.IO.Path.GetFileName(strFile), gstrBackupDir & Mid(destDirName, Len(gstrDrsDir) + 1) & System.IO.Path.GetFileName(strFile), True)
                                        Log.Write("[退避] " & destDirName & System.IO.Path.GetFileName(strFile) & " → " & gstrBackupDir & Mid(destDirName, Len(gstrDrsDir) + 1) & System.IO.Path.GetFileName(strFile) & " " & NowDateTime())
                                    Else
                                        ' A COMMON file bound for a destination without ":" (a UNC
                                        ' path) is backed up under gstrBackupDir followed by the
                                        ' full destination path.
                                        If Not Exists(gstrBackupDir & destDirName) Then
                                            Directory.CreateDirectory(gstrBackupDir & destDirName)
                                            File.SetAttributes(gstrBackupDir & destDirName, File.GetAttributes(destDirName))
                                        End If
                                        File.Copy(destDirName & System.IO.Path.GetFileName(strFile), gstrBackupDir & destDirName & System.IO.Path.GetFileName(strFile), True)
                                        Log.Write("[退避] " & destDirName & System.IO.Path.GetFileName(strFile) & " → " & gstrBackupDir & destDirName & System.IO.Path.GetFileName(strFile) & " " & NowDateTime())
                                    End If
                                End If
                            End If
                        End If

                        ' An existing target is reset to Normal first, so a read-only or hidden
                        ' target does not stop the overwrite.
                        If Exists(destDirName & System.IO.Path.GetFileName(strFile), FolderOrFile.File) Then File.SetAttributes(destDirName & System.IO.Path.GetFileName(strFile), System.IO.FileAttributes.Normal)

                        '第1引数のファイルを第2引数へコピー、上書き true

                        '2018.03.18
                        Dim cnt As Integer = 0
                        ' Whether the target existed is captured before copying. That decides if a
                        ' successful copy counts as an update (gCopyFiles) or a new file
                        ' (gNewCopyFiles).
                        Dim bolCopyOK As Boolean = False
                        Dim FileExist As Boolean = System.IO.File.Exists(destDirName & System.IO.Path.GetFileName(strFile))
                        ' cnt counts up from 1, and the loop ends once a copy works or cnt passes
                        ' 5, so there are at most six attempts with no pause between them. Each
                        ' failed attempt is logged with its number.
                        While Not (bolCopyOK Or cnt > 5)
                            Try
                                cnt += 1
                                File.Copy(strFile, destDirName & System.IO.Path.GetFileName(strFile), True)
                                bolCopyOK = True
                            Catch ex As Exception
                                Log.Write("[ファイルコピー（" & cnt.ToString & "回目中のERR）] " & ex.Message & " : " & destDirName & System.IO.Path.GetFileName(strFile) & " " & NowDateTime())
                            End Try
                        End While
                        ' Only a successful copy is recorded, under the destination path.
                        If bolCopyOK Then
                            If FileExist Then
                                If gCopyFiles Is Nothing Then
                                    ReDim Preserve gCopyFiles(0)
                                Else
                                    ReDim Preserve gCopyFiles(gCopyFiles.Length)
                                End If
                                gCopyFiles(gCopyFiles.Length - 1) = destDirName & System.IO.Path.GetFileName(strFile)
                            Else
                                If gNewCopyFiles Is Nothing Then
                                    ReDim Preserve gNewCopyFiles(0)
                                Else
                                    ReDim Preserve gNewCopyFiles(gNewCopyFiles.Length)
                                End If
                                gNewCopyFiles(gNewCopyFiles.Length - 1) = destDirName & System.IO.Path.GetFileName(strFile)
                            End If
                        End If

                        '2018.03.18 End

                        If System.DateTime.Compare(System.IO.File.GetLastWriteTime(strFile), _
                            System.IO.File.GetLastWriteTime(destDirName & System.IO.Path.GetFileName(strFile))) = 0 Then
                            ' File.Copy keeps the source's last-write time, so equal times confirm
                            ' the copy. Read-only is then removed from the target with Xor, which
                            ' is only applied when the flag is set.
                            If (File.GetAttributes(destDirName & System.IO.Path.GetFileName(strFile)) And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
                                File.SetAttributes(destDirName & System.IO.Path.GetFileName(strFile), _
                                File.GetAttributes(destDirName & System.IO.Path.GetFileName(strFile)) Xor System.IO.FileAttributes.ReadOnly)
                            End If
                            frmMain.lblMsg.Text = "ＣＤよりファイルをコピー中...  " & strFile
                            Log.Write("[copy] " & strFile & " → " & destDirName & System.IO.Path.GetFileName(strFile) & " " & NowDateTime())
                            Application.DoEvents()
                        Else
                            ' Different times, for example when all six attempts failed and the
                            ' old target remains, are turned into an exception so that the file is
                            ' recorded as failed.
                            Throw New System.Exception("ファイルのコピーに失敗しました。")
                        End If

                    Catch ex As Exception
                        ' Files named HOKENINI, with any extension, are left out of
                        ' gFailCopyFiles. checkCopyHOKENINI checks those separately by comparing
                        ' timestamps.
                        If System.IO.Path.GetFileNameWithoutExtension(strFile).ToUpper() <> "HOKENINI" Then
                            If gFailCopyFiles Is Nothing Then
                                ReDim gFailCopyFiles(0)
                            Else
                                ReDim Preserve gFailCopyFiles(UBound(gFailCopyFiles) + 1)
                            End If
                            gFailCopyFiles(UBound(gFailCopyFiles)) = strFile & "|" & ex.Message
                        End If
                    End Try
                Else
                    Log.Write("[SKIP] " & strFile & " " & NowDateTime())
                End If
            Next

            'コピー元のフォルダのサブフォルダ内のコピー
            Dim subdir As String
            ' Subfolders are copied to the same name under the destination, with the same
            ' exclusion list. A failure in one subfolder is handled in its own call, so the others
            ' still run.
            For Each subdir In System.IO.Directory.GetDirectories(sourceDirName)
                CopyDirectory(subdir, destDirName & _
                System.IO.Path.GetFileName(subdir), strNoCopyFileAry)
            Next
        Catch ex As Exception
            ' Errors outside the per-file catch, such as a missing source folder, are shown, and
            ' the rest of this folder level is abandoned.
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.CopyDirectory()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Copies a single file with retries, creating the destination folder when needed. It throws
    ''' when every attempt fails, and logs the copy under strTitle.
    ''' </summary>
    Public Shared Sub FileCopy(ByVal strSourceFile As String, ByVal strDestFile As String, Optional ByVal strTitle As String = "", Optional ByVal addCopyFiles As Boolean = True)

        ' Directory parts are compared later to tell a backup into gstrBackupDir apart from a copy
        ' within one folder.
        Dim strSource As String = Path.GetDirectoryName(strSourceFile)
        Dim strDest As String = Path.GetDirectoryName(strDestFile)

        ' The destination folder must exist before File.Copy can write into it.
        If IO.Directory.Exists(strDest) = False Then
            IO.Directory.CreateDirectory(strDest)
        End If

        Dim bolCopyOK As Boolean = False
        Dim cnt As Integer = 0
        Dim lastEx As Exception = Nothing
        ' At most six attempts are made, as in CopyDirectory, with no delay. Each failure is
        ' logged, and the last error is raised when every attempt failed.
        While Not (bolCopyOK Or cnt > 5)
            Try
                cnt += 1
                System.IO.File.Copy(strSourceFile, strDestFile, True)
                bolCopyOK = True
            Catch ex As Exception
                lastEx = ex
                Log.Write("[ファイルコピー（" & cnt.ToString & "回目中のERR）] " & ex.Message & " : " & strDestFile & " " & NowDateTime())
            End Try
        End While
        ' After six failures the last exception is rethrown, so callers see the real cause.
        ' Nothing is recorded or logged as a copy in that case.
        If Not bolCopyOK Then Throw lastEx
        ' Reached only after a successful copy.
        If bolCopyOK Then
            If addCopyFiles Then
                Dim bolAdd As Boolean = True
                ' Only copies whose destination folder path contains gstrBackupDir, and whose
                ' source and destination folders differ, add the source path to gCopyFiles.
                If strDest.IndexOf(gstrBackupDir) < 0 Then
                    bolAdd = False
                End If
                If strSource = strDest Then
                    bolAdd = False
                End If

                If bolAdd Then
                    If gCopyFiles Is Nothing Then
                        ReDim Preserve gCopyFiles(0)
                    Else
                        ReDim Preserve gCopyFiles(gCopyFiles.Length)
                    End If
                    gCopyFiles(gCopyFiles.Length - 1) = strSourceFile
                End If
            End If
        End If

        ' The copy may carry a read-only flag from its source. It is removed so that later steps
        ' can overwrite the file.
        If (File.GetAttributes(strDestFile) And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
            File.SetAttributes(strDestFile, File.GetAttributes(strDestFile) Xor System.IO.FileAttributes.ReadOnly)
        End If
        If strTitle = "" Then strTitle = "[copy]"
        Log.Write(strTitle & " " & strSourceFile & " → " & strDestFile & " " & NowDateTime())
    End Sub

    ''' <summary>
    ''' The file's path under the name it has on disk, where that name differs only in case (a file
    ''' system that keeps case); else the path as given.
    ''' </summary>
    Public Shared Function NameOnDisk(ByVal strFile As String) As String
        ' A path that exists as given, or whose folder is missing, is returned unchanged.
        ' Otherwise the folder is scanned for a case-insensitive name match, so
        ' "D:\drs\exe\HOME.DAT" becomes "D:\drs\exe\home.dat" when that is the name on disk.
        If File.Exists(strFile) OrElse Not Directory.Exists(Path.GetDirectoryName(strFile)) Then Return strFile
        For Each strOnDisk As String In Directory.GetFiles(Path.GetDirectoryName(strFile))
            If String.Compare(Path.GetFileName(strOnDisk), Path.GetFileName(strFile), True) = 0 Then Return strOnDisk
        Next
        Return strFile
    End Function

    ''' <summary>
    ''' Runs a batch file from a working folder chosen by intKbn, logs its output where redirected,
    ''' restores the current folder for intKbn 0, and then sleeps.
    ''' </summary>
    Public Shared Sub ExecBatFile(ByVal strBatFileName As String, Optional ByVal strSleep As String = "", Optional ByVal intKbn As Integer = 0)
        'intKbn 0=drsディレクトリに対してBatパス指定 1=ディレクトリを含むフルパス入力 2.Term配下で起動したりする場合フルパス
        Try
            ' BAT_SLEEP is in seconds and is turned into milliseconds, so "2.5" gives 2500. An
            ' empty setting gives 3000, which is 3 s.
            If strSleep = "" Then
                strSleep = InstallerXml.ReadInstallerXml("BAT_SLEEP")
                If strSleep = "" Then
                    strSleep = 3000
                Else
                    strSleep = CDbl(strSleep) * 1000
                End If
            End If
            ' The working folder is the text before the first "\", so "win3\setup.bat" gives
            ' "win3". A name without "\" makes Mid get a negative length, which throws, and the
            ' catch shows the error.
            Dim strWorkDir As String = Mid(strBatFileName, 1, InStr(strBatFileName, "\") - 1)
            If intKbn = 0 Then strBatFileName = gstrDrsDir & "\" & strBatFileName

            If Exists(strBatFileName) Then
                frmMain.lblMsg.Text = "BATファイルを実行中...  " & strBatFileName

                Log.Write("")
                Log.Write("↓----------  " & strBatFileName & "  ----------  " & NowDateTime())

                ' The current folder is saved only the first time, in the global
                ' gstrCurrentDirectory, and later calls restore to that same folder.
                If gstrCurrentDirectory = "" Then gstrCurrentDirectory = System.IO.Directory.GetCurrentDirectory()
                ' intKbn 0 runs in drs\<first folder>, except "exe", which runs in drs\dbf. intKbn
                ' 1 runs in the batch file's own folder. intKbn 2 uses the text before the first
                ' "\" as given.
                If intKbn = 0 Then                                       'Batがある場所をcurrentdirectoryにセット
                    If strWorkDir <> "exe" Then
                        System.IO.Directory.SetCurrentDirectory(gstrDrsDir & "\" & strWorkDir)
                    Else
                        System.IO.Directory.SetCurrentDirectory(gstrDrsDir & "\dbf")
                    End If
                Else
                    If intKbn = 1 Then strWorkDir = Path.GetDirectoryName(strBatFileName)
                    System.IO.Directory.SetCurrentDirectory(strWorkDir)
                End If

                ' Two named batch files get their own handling. Every other file is run hidden,
                ' with its output redirected.
                Select Case Path.GetFileName(strBatFileName).ToLower
                    ' This file is started through the shell and elevated with the RunAs verb
                    ' unless the OS name contains "xp" or "2003". An empty name from a failed
                    ' lookup counts as a newer system.
                    Case "belsadex_all_reg.bat"
                        Dim p As Process = New Process
                        Dim psi As ProcessStartInfo = p.StartInfo
                        psi.FileName = strBatFileName
                        Dim strProductName As String = getRegistryProductName(Dns.GetHostName())
                        If Not (strProductName.ToLower.Contains("xp") Or strProductName.ToLower.Contains("2003")) Then
                            psi.Verb = "RunAs"
                        End If
                        ' Clearing the local variable does not undo the settings already stored in
                        ' p.StartInfo.
                        psi = Nothing

                        ' Process events are raised on frmMain's thread.
                        p.SynchronizingObject = frmMain
                        p.Start()

                        ' After a fixed 90-second pause on this thread, ProcessEnd is called with
                        ' REGSVR32.EXE. Then the code waits for the batch with no time limit.
                        Threading.Thread.Sleep(90000)
                        CommonModule.clsSystemDiagnostics.ProcessEnd("REGSVR32.EXE")
                        p.WaitForExit()
                    Case "belsadex_register_exeserver_nb7sb.bat"
                        ' Output is redirected, so the file runs hidden and without the shell.
                        ' Standard error is read in the background so that a full error pipe
                        ' cannot stall the batch.
                        Dim p As Process = Diagnostics.Process.Start(New ProcessStartInfo() With _
                        {
                            .FileName = strBatFileName,
                            .RedirectStandardError = True,
                            .RedirectStandardInput = False,
                            .RedirectStandardOutput = True,
                            .UseShellExecute = False,
                            .CreateNoWindow = True
                        })
                        p.BeginErrorReadLine()
                        Log.Write(p.StandardOutput.ReadToEnd)
                        ' ReadToEnd already waits until the batch closes its output, so the
                        ' 60-second limit only bounds the wait after that.
                        p.WaitForExit(60000)

                    Case Else

                        ' Under Windows the batch file itself is named as the program. Output is
                        ' captured the same way as for the file above.
                        Dim p As ProcessStartInfo = New ProcessStartInfo
                        With p
                            ' A batch file runs in the command interpreter: cmd on Windows, which starts
                            ' it by its name; the shell on Mono's Unix, which is named with the file.
                            If Environment.OSVersion.Platform = PlatformID.Unix Then
                                .FileName = "sh"
                                .Arguments = """" & strBatFileName.Replace("\", "/") & """"
                            Else
                                .FileName = strBatFileName
                            End If
                            .RedirectStandardError = True
                            .RedirectStandardInput = False
                            .RedirectStandardOutput = True
                            .UseShellExecute = False
                            .CreateNoWindow = True

                            Dim strProductName As String = getRegistryProductName(Dns.GetHostName())
                            If Not (strProductName.ToLower.Contains("xp") Or strProductName.ToLower.Contains("2003")) Then
                                .Verb = "RunAs"
                            End If
                        End With
                        Dim pp As Process = Diagnostics.Process.Start(p)
                        pp.BeginErrorReadLine()
                        ' Output is read fully before waiting. Standard error is drained in the
                        ' background but not logged.
                        Log.Write(pp.StandardOutput.ReadToEnd())

                        pp.WaitForExit()

                End Select

                ' Only intKbn 0 restores the saved folder. Modes 1 and 2 leave the process in the
                ' batch file's folder.
                If intKbn = 0 Then
                    If Directory.Exists(gstrCurrentDirectory) Then
                        System.IO.Directory.SetCurrentDirectory(gstrCurrentDirectory)          '値もどし
                    End If
                End If

                ' The pause comes after every batch that ran, whichever branch ran it.
                Threading.Thread.Sleep(CInt(strSleep))
            Else
                ' A missing batch file is only logged, and there is no pause.
                Log.Write("  " & strBatFileName & " → " & "NOCEXIST " & NowDateTime())
            End If
            Log.Write("↑-------------------------------------------------------------")
            Log.Write("")
        Catch ex As Exception
            ' An error also restores the saved folder for intKbn 0 before it is shown.
            If intKbn = 0 AndAlso Directory.Exists(gstrCurrentDirectory) Then
                System.IO.Directory.SetCurrentDirectory(gstrCurrentDirectory)          '値もどし
            End If
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.ExecCopyFile()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Finds the program-menu folder whose name starts with EXEC_UPDATE_MENU_SEARCH_FOLDERNAME. It
    ''' copies the CD Menu folder there when none exists, then, depending on EXEC_UPDATE_MENU,
    ''' replaces or renames it, and repoints shortcuts when drs is not at c:\drs.
    ''' </summary>
    Public Shared Sub ExecUpdateMenu()

        Log.Write("EXEC_UPDATE_MENU_FOLDER = START " & NowDateTime())
        Try
            ' EXEC_UPDATE_MENU_FOLDER is the folder name the menu should end up with after a copy
            ' or rename.
            Dim strSearchFolderName As String = InstallerXml.ReadInstallerXml("EXEC_UPDATE_MENU_SEARCH_FOLDERNAME")
            Dim strCopyFolderName As String = InstallerXml.ReadInstallerXml("EXEC_UPDATE_MENU_FOLDER")
            Dim strUserName As String = System.Environment.UserName
            ' This starts as the current user's Programs folder, which is what is used when
            ' getOSver returns "7".
            Dim strAllUserFolderName As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Programs)

            'win7判定
            Dim strOS As String = getOSver()

            Log.Write("os = " & strOS)
            ' getOSver returns "7" for every NT version except 5.0, 5.1 and 5.2. Only those
            ' versions, and non-NT platforms, take the shared menu path under Documents and
            ' Settings.
            If strOS <> "7" Then      'win7以外
                strAllUserFolderName = Replace(strAllUserFolderName, strUserName, "All Users", , , vbBinaryCompare)
                ' root 値を取得: the system drive, e.g. C: (Mono has no System folder to take its root from)
                strAllUserFolderName = Environment.GetEnvironmentVariable("SystemDrive") & "\Documents and Settings\All Users\スタート メニュー\プログラム"
            End If

            Log.Write("AllUserFolderName = " & strAllUserFolderName)

            ' A missing menu folder ends the update, with both messages logged.
            If Directory.Exists(strAllUserFolderName) = False Then
                Log.Write("プログラムメニューフォルダが見つかりませんでした。")
                Log.Write("EXEC_UPDATE_MENU_FOLDER = END " & NowDateTime())
                Exit Sub
            End If

            Dim strBrainsFolderName As String = ""
            ' The first entry starting with the search name that is a folder is taken. Files with
            ' the same prefix are passed over.
            For Each strFileName As String In Directory.GetFileSystemEntries(strAllUserFolderName, strSearchFolderName & "*")
                If Exists(strFileName, FolderOrFile.Folder) Then
                    strBrainsFolderName = strFileName
                    Exit For
                End If
            Next strFileName
            'win7対応
            If strBrainsFolderName = "" Then
                ' When the folder is not found in the user's menu on "7", the all-users
                ' ProgramData Start Menu is searched, and strAllUserFolderName keeps pointing
                ' there for the steps below.
                If strOS = "7" Then
                    strAllUserFolderName = MidB(strAllUserFolderName, 1, 1) & ":\ProgramData\Microsoft\Windows\Start Menu\Programs"
                    For Each strFileName As String In Directory.GetFileSystemEntries(strAllUserFolderName, strSearchFolderName & "*")
                        If Exists(strFileName, FolderOrFile.Folder) Then
                            strBrainsFolderName = strFileName
                            Exit For
                        End If
                    Next strFileName
                End If
            End If

            ' With no menu folder yet, the CD Menu tree is copied in, or into drs\BRAINSファイル更新
            ' when the menu root is missing.
            If strBrainsFolderName = "" Then
                'メディブレインフォルダがない場合
                If Directory.Exists(strAllUserFolderName) Then

                    ' Passing a destination keeps ExecCopyFile from deleting sbp2 or targeting
                    ' drs.
                    ExecCopyFile(gstrCdDrive & "Menu", strAllUserFolderName)
                    strBrainsFolderName = strAllUserFolderName & "\" & strCopyFolderName
                Else
                    '管理者権限がなくBRAINSメニューフォルダが作成できない場合
                    ExecCopyFile(gstrCdDrive & "Menu", gstrDrsDir & "\BRAINSファイル更新")   '必ず更新するようコピー
                    strBrainsFolderName = gstrDrsDir & "\BRAINSファイル更新\" & strCopyFolderName
                End If
                Log.Write("BrainsFolderName = " & strBrainsFolderName)
                'lnkファイルのターゲットの位置を修正
                If gstrDrsDir.ToLower <> "c:\drs" Then
                    For Each strFileName As String In Directory.GetFileSystemEntries(strAllUserFolderName, strSearchFolderName & "*")
                        If Exists(strFileName, FolderOrFile.Folder) Then
                            strBrainsFolderName = strFileName
                            Exit For
                        End If
                    Next strFileName
                    ChangeLinkFileTargetPath(strBrainsFolderName)
                    For Each dir As String In Directory.GetDirectories(strBrainsFolderName, "*", SearchOption.AllDirectories)
                        ChangeLinkFileTargetPath(dir)
                    Next
                End If
            Else
                Log.Write("BrainsFolderName = " & strBrainsFolderName)
            End If

            If strBrainsFolderName <> "" Then
                ' Mode 2 deletes the found folder, copies the CD menu again, and repoints the
                ' shortcuts, with errors only logged. This runs after the copy above as well, so a
                ' folder just copied is replaced again.
                If ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_MENU")) = 2 Then      '「Brains」内をいったん削除して更新
                    Try
                        '上書き内のプログラム取得
                        If Directory.Exists(strBrainsFolderName) Then
                            DeleteDirectory(strBrainsFolderName)
                        End If
                        ExecCopyFile(gstrCdDrive & "Menu", strAllUserFolderName)

                        If gstrDrsDir.ToLower <> "c:\drs" Then
                            For Each strFileName As String In Directory.GetFileSystemEntries(strAllUserFolderName, strSearchFolderName & "*")
                                If Exists(strFileName, FolderOrFile.Folder) Then
                                    strBrainsFolderName = strFileName
                                    Exit For
                                End If
                            Next strFileName
                            ChangeLinkFileTargetPath(strBrainsFolderName)
                            For Each dir As String In Directory.GetDirectories(strBrainsFolderName, "*", SearchOption.AllDirectories)
                                ChangeLinkFileTargetPath(dir)
                            Next
                        End If

                    Catch ex As Exception
                        Log.Write("err: " & ex.Message & " " & NowDateTime())
                    End Try
                End If
                ' Mode 3 renames the found folder to the configured name.
                If ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_MENU")) = 3 Then      'このままフォルダ名を変更する。 
                    Try
                        If strBrainsFolderName.Contains(strSearchFolderName) Then
                            Dim aryBrainsFolder() As String
                            Dim strBrainsFolder As String = ""
                            Dim strNewFolderName As String

                            ' The last path segment is the folder's current name.
                            aryBrainsFolder = strBrainsFolderName.Split("\"c)
                            If Not aryBrainsFolder Is Nothing Then strBrainsFolder = aryBrainsFolder(aryBrainsFolder.Length - 1)

                            If strBrainsFolder <> "" Then
                                ' String.Replace changes every occurrence of that name in the full
                                ' path. "…\Programs\Brains2010" with copy name "Brains" gives
                                ' "…\Programs\Brains".
                                strNewFolderName = strBrainsFolderName.Replace(strBrainsFolder, strCopyFolderName)
                                ' When the name already matches, nothing is moved and the folder
                                ' is logged as already updated.
                                If strBrainsFolderName <> strNewFolderName Then
                                    Directory.Move(strBrainsFolderName, strNewFolderName)
                                    Log.Write("[リネーム] " & strBrainsFolderName & " → " & strNewFolderName & " " & NowDateTime())
                                Else
                                    Log.Write("[skip] 更新済み " & NowDateTime())
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        Log.Write("err: " & ex.Message & " " & NowDateTime())
                    End Try
                End If
            Else
                Log.Write("BRAINSメニューフォルダが見つかりませんでした。")
            End If

            Log.Write("EXEC_UPDATE_MENU_FOLDER = END " & NowDateTime())
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.ExecUpdateMenu()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, , , False)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Rewrites drs\win3\RecednChecker.xml so that its \drs paths point at the shared server folder
    ''' from GetFiletblCommonName. The file is backed up first, and nothing is changed when no
    ''' server folder is known.
    ''' </summary>
    Public Shared Sub ExexUpdateRecednCheckerxml()
        Try
            Log.Write("EXEC_UPDATE_RecednCheckerxml = START " & NowDateTime())
            ' A missing file ends the step with a log line only.
            Dim strDestFile As String = gstrDrsDir & "\win3\RecednChecker.xml"
            If Not File.Exists(strDestFile) Then
                Log.Write("EXEC_UPDATE_RecednCheckerxml = 該当ファイルなし " & NowDateTime())
                Exit Sub
            End If

            'バックアップを取る RecednChecker.xmlバックアップは上書きする
            FileCopy(strDestFile, gstrBackupDir & "\win3\RecednChecker.xml")
            ' FileCopy records this backup in gCopyFiles, because its destination is under
            ' gstrBackupDir.
            Dim strPath As String = Trim(GetFiletblCommonName())
            If strPath <> "" Then
                Dim outText As String = ""
                Dim intRowCnt As Integer = 0
                ' The file is read as Shift-JIS, and lines are joined with vbNewLine and no
                ' trailing newline.
                Using sr As StreamReader = New StreamReader(strDestFile, System.Text.Encoding.GetEncoding("Shift-JIS"))
                    While sr.Peek() > -1
                        Dim strLine As String = sr.ReadLine
                        If intRowCnt <> 0 Then outText = outText & vbNewLine
                        ' The match is case-sensitive. A matching line is lowercased in full
                        ' before "\drs" is replaced, so with strPath "\\srv\drs01" the text
                        ' "<Path>\drs\common</Path>" becomes "<path>\\srv\drs01\common</path>".
                        If InStr(strLine, "\drs") <> 0 Then
                            If InStr(strLine, strPath) = 0 Then
                                outText = outText & strLine.ToLower.Replace("\drs", strPath)
                            Else                                    '　　　　　　　　　↑10.28追加 File.TblのCOMMONパスをコピーしてその後RecdnCheckerを取得するたび同じデータ貼付されるため
                                outText = outText & strLine
                            End If
                        Else
                            outText = outText & strLine
                        End If
                        intRowCnt = intRowCnt + 1
                    End While
                    sr.Close()
                End Using

                ' The whole file is rewritten as Shift-JIS, which replaces the original contents.
                Using sw As StreamWriter = New StreamWriter(strDestFile, False, System.Text.Encoding.GetEncoding("shift_jis"))
                    sw.Write(outText)
                    sw.Close()
                End Using

                Log.Write("置換：\drs → " & strPath)
                Log.Write("EXEC_UPDATE_RecednCheckerxml = END " & NowDateTime())
            Else
                Log.Write("EXEC_UPDATE_RecednCheckerxml = 共有フォルダ = 空のためスキップ " & NowDateTime())
            End If
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.ExexUpdateRecednCheckerxml()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, , , False)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Replaces an installed license.ini with the CD's new one, but only when its LICENSE_KEY1
    ''' matches the CD's old copy. It then backs up the original, copies and runs the registration
    ''' batch file, and logs each step.
    ''' </summary>
    Public Shared Sub ExexCopyeKeiyoLicense()

        '介溶サーバのライセンスファイル license.ini 置換

        Try

            ' A fixed path is tried first, and the registry is searched only when no file is
            ' there.
            Dim strLicenFile As String = "c:\gardalio\keiyolicense\license.ini"     '委譲
            Dim strSourceFile As String = gstrCdDrive & "keiyoLicense\old\license.ini"
            Dim strDestFile As String = gstrCdDrive & "keiyoLicense\new\license.ini"

            ' A multi-hit registry search gathers every folder holding a registered
            ' LicenseChk.dll.
            If Not File.Exists(strLicenFile) Then

                frmMain.lblMsg.Text = "レジストリを検索中..."
                Application.DoEvents()

                ' Each result is a lowercased folder path with "\LicenseChk.dll" removed.
                Dim strReg() As String = GetRegistryValueLocalMachine2("Software\classes", "\LicenseChk.dll", "1")
                frmMain.lblMsg.Text = ""
                Application.DoEvents()

                If Not strReg Is Nothing Then
                    For Each d As String In strReg
                        ' The first candidate folder that holds a license.ini is used.
                        If File.Exists(d & "\license.ini") Then
                            strLicenFile = d & "\license.ini"
                            Exit For
                        End If
                    Next
                End If
            End If

            If Not File.Exists(strLicenFile) Then
                Log.Write("ExexCopyeKeiyoLicense = 該当ファイルなしのためスキップ " & strLicenFile & NowDateTime())
                Exit Sub
            End If
            If Not File.Exists(strSourceFile) Then
                Log.Write("ExexCopyeKeiyoLicense = 該当ファイルなしのためスキップ " & strSourceFile & NowDateTime())
                Exit Sub
            End If
            If Not File.Exists(strDestFile) Then
                Log.Write("ExexCopyeKeiyoLicense = 該当ファイルなしのためスキップ " & strDestFile & NowDateTime())
                Exit Sub
            End If

            ' The installed file and both CD copies must exist before these reads. Each missing
            ' one ends the step with a skip log.
            Dim strLICENSE_KEY1_S As Object = IniFile.ReadIni("INIT", "LICENSE_KEY1", strSourceFile)
            Dim strLICENSE_KEY1_D As Object = IniFile.ReadIni("INIT", "LICENSE_KEY1", strDestFile)
            Dim strLICENSE_KEY1 As Object = IniFile.ReadIni("INIT", "LICENSE_KEY1", strLicenFile)

            ' An installed key equal to the new key means the update is already done.
            If strLICENSE_KEY1 = strLICENSE_KEY1_D Then ' 更新済み
                Log.Write("ExexCopyeKeiyoLicense = 更新済みのためスキップ LICENSE_KEY1 = " + strLICENSE_KEY1_D + NowDateTime())
                Exit Sub
            End If
            ' An installed key that differs from the old key belongs to another license, so it is
            ' not touched.
            If strLICENSE_KEY1 <> strLICENSE_KEY1_S Then
                Log.Write("ExexCopyeKeiyoLicense = ライセンス違いのためスキップ LICENSE_KEY1 = " + strLICENSE_KEY1 + NowDateTime())
                Exit Sub
            End If

            If strLICENSE_KEY1 = strLICENSE_KEY1_S Then
                Log.Write("ExexCopyeKeiyoLicense = START " & NowDateTime())

                ' The backup keeps the full path with ":" removed.
                ' "c:\gardalio\keiyolicense\license.ini" goes to gstrBackupDir &
                ' "\c\gardalio\keiyolicense\license.ini".
                FileCopy(strLicenFile, gstrBackupDir & "\" & strLicenFile.Replace(":", ""))  '上書き前バックアップ
                FileCopy(strDestFile, strLicenFile)             '上書き

                ' The batch file is placed next to the installed license.ini.
                Dim strLicenBatFile As String = System.IO.Path.GetDirectoryName(strLicenFile) & "\" & "licenseChk登録.bat"

                FileCopy(gstrCdDrive & "keiyoLicense\licenseChk登録.bat", strLicenBatFile)             'CDにおいてあるbatをコピー

                Log.Write("BAT_FILES = START " & NowDateTime())
                ' intKbn 1 runs the batch file with its own folder as the working folder, and
                ' leaves the current folder there afterwards.
                ExecBatFile(strLicenBatFile, "", 1)                                         'bat実行
                Log.Write("BAT_FILES = END " & NowDateTime())

                Log.Write("ExexCopyeKeiyoLicense = END " & NowDateTime())
            End If


        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.ExexCopyeKeiyoLicense()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, , , False)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Compares the last-write times of HOKENINI.DBF and .NDX on the CD and on the server. A
    ''' mismatch means the copy did not land, and this is logged and shown. The function returns
    ''' True in every case, and the result is reported only through the log and the message.
    ''' </summary>
    Public Shared Function checkCopyHOKENINI() As Boolean
        checkCopyHOKENINI = True

        Try
            ' EXEC_COPY_COMMON 0 means the common files were not copied, so there is nothing to
            ' check.
            If CInt(ToNumber(InstallerXml.ReadInstallerXml("EXEC_COPY_COMMON"))) = 0 Then Exit Function

            ' The hospital-specific folder is used when it exists, and otherwise the standard one.
            Dim strCommon As String = gstrCdDrive & "common\" & gstrHospCode & "\dbf"
            If Not Directory.Exists(strCommon) Then strCommon = gstrCdDrive & "common\standard\dbf"
            ' A server path that does not exist becomes "", so the server file paths below start
            ' with "\" at the root of the current drive.
            Dim strServer As String = Trim(GetFiletblCommonName())
            If strServer <> "" Then
                ' Clearing the server path here means the comparisons below only succeed if a file
                ' happens to exist at that root path.
                If Not Directory.Exists(strServer) Then
                    strServer = ""
                End If
            End If

            Dim strCommonFile As String = strCommon & "\HOKENINI.DBF"
            Dim strCommonIdx As String = strCommon & "\HOKENINI.NDX"
            Dim strServerFile As String = strServer & "\HOKENINI.DBF"
            Dim strServerIdx As String = strServer & "\HOKENINI.NDX"
            Dim bolCheck As Boolean = True

            ' A pair is compared only when both files exist. A missing file on either side counts
            ' as a pass.
            If File.Exists(strCommonFile) And File.Exists(strServerFile) Then
                If Not System.DateTime.Compare(System.IO.File.GetLastWriteTime(strCommonFile), _
                    System.IO.File.GetLastWriteTime(strServerFile)) = 0 Then
                    bolCheck = False
                End If
            End If

            If File.Exists(strCommonIdx) And File.Exists(strServerIdx) Then
                If Not System.DateTime.Compare(System.IO.File.GetLastWriteTime(strCommonIdx), _
                    System.IO.File.GetLastWriteTime(strServerIdx)) = 0 Then
                    bolCheck = False
                End If
            End If
            
            ' All four times are logged for diagnosis, even for files that are missing.
            If Not bolCheck Then
                Log.Write("checkCopyHOKENINI = コピー失敗 " & NowDateTime())
                Log.Write(strCommonFile & " = " & File.GetLastWriteTime(strCommonFile).ToString())
                Log.Write(strServerFile & " = " & File.GetLastWriteTime(strServerFile).ToString())
                Log.Write(strCommonIdx & " = " & File.GetLastWriteTime(strCommonIdx).ToString())
                Log.Write(strServerIdx & " = " & File.GetLastWriteTime(strServerIdx).ToString())

                MessageBox.Show("更新は完了しましたが、" & vbNewLine & _
                                "CDからファイルのコピーでエラーが発生しています。" & vbNewLine & _
                                "installer.logを確認して下さい。", _
                                My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)

            Else
                Log.Write("checkCopyHOKENINI = チェックOK " & NowDateTime())
            End If
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.checkCopyHOKENINI()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, , , False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Runs drs\win3\M16UTI32.exe with a script in drs\win3 and waits for it. It then copies into
    ''' the installer log the contents of every log file that the script names with SETLOG. A fixed
    ''' 10-second pause follows.
    ''' </summary>
    Public Shared Sub ExecM16Uti32(ByVal strArgument As String)
        Try
            strArgument = gstrDrsDir & "\win3\" & strArgument

            Log.Write("> " & gstrDrsDir & "\win3\M16UTI32.exe /e " & strArgument & " --- " & NowDateTime())
            ' The utility is waited for with no timeout. Mono splits the arguments as a shell does,
            ' dropping backslashes, so there the script's path goes with slashes.
            Process.Start(gstrDrsDir & "\win3\M16UTI32.exe", " /e " & IIf(Environment.OSVersion.Platform = PlatformID.Unix, strArgument.Replace("\", "/"), strArgument)).WaitForExit()

            'SETLOGでのログ出力取得　作成しLogに記録
            Dim strLogFileName As String = ""
            ' The script is read as Shift-JIS after the utility exits, so logs it named are
            ' complete by then.
            Dim reader As New System.IO.StreamReader(strArgument, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Dim strLine As String = ""
            While reader.Peek() > -1
                strLine = reader.ReadLine()
                strLogFileName = ""
                ' A line must contain both "setlog" and ".log", in any case. Named log files that
                ' do not exist are skipped.
                If InStr(LCase(strLine), "setlog") <> 0 And InStr(LCase(strLine), ".log") <> 0 Then
                    ' This takes the text after "setlog" up to the end of ".log", trimmed:
                    ' "SETLOG out.log" gives "out.log", which is then read from drs\win3.
                    strLogFileName = gstrDrsDir & "\win3\" & Trim(Mid(strLine, InStr(LCase(strLine), "setlog") + 6, InStr(LCase(strLine), ".log") + 3 - (InStr(LCase(strLine), "setlog") + 6) + 1))
                End If
                If strLogFileName <> "" Then
                    If File.Exists(strLogFileName) Then
                        Dim reader2 As New System.IO.StreamReader(strLogFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
                        Dim strLogData As String = reader2.ReadToEnd()
                        reader2.Close()
                        Log.Write(strLogData)
                    End If
                End If
            End While
            reader.Close()

            ' The pause runs whether or not any log was found.
            Threading.Thread.Sleep(10000)
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.ExecM16Uti32()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites every .lnk shortcut directly in strDir so that targets and working folders under
    ''' c:\drs point at gstrDrsDir. Subfolders are handled by the callers. The first shortcut that
    ''' fails stops the rest of the folder.
    ''' </summary>
    Public Shared Sub ChangeLinkFileTargetPath(ByVal strDir As String)
        'strdirに指定されたディレクトリ内のlnkファイルのtargetpath,workingdlrectory内のｃ:\drs⇒ｇstDrsDir

        Try
            For Each strFile As String In Directory.GetFiles(strDir)
                ' The check is on the last four characters of the full path, as written.
                If Right(strFile, 4) = ".lnk" Then

                    Dim shortcut As IWshRuntimeLibrary.WshShortcut = _
                        CType(New IWshRuntimeLibrary.WshShellClass().CreateShortcut(strFile), IWshRuntimeLibrary.WshShortcut)

                    Dim oldPath As String = shortcut.TargetPath

                    ' Both values are lowercased before replacing, so "C:\DRS\exe\a.exe" with
                    ' gstrDrsDir "D:\drs2" becomes "D:\drs2\exe\a.exe". Text outside the replaced
                    ' part stays lowercased.
                    shortcut.TargetPath = Replace(LCase(shortcut.TargetPath), "c:\drs", gstrDrsDir, , , vbBinaryCompare)
                    shortcut.WorkingDirectory = Replace(LCase(shortcut.WorkingDirectory), "c:\drs", gstrDrsDir, , , vbBinaryCompare)

                    shortcut.Save()
                    Log.Write("[リンク先変更] " & oldPath & " → " & shortcut.TargetPath)
                End If
            Next
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.ChangeLinkFileTargetPath()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, , , False)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Shows logs in Notepad according to OPEN_LOG_FILE, and may first merge extra logs into the
    ''' installer log. A non-zero intKbn then closes frmMain and ends the process.
    ''' </summary>
    Public Shared Sub OpenLogFile(Optional ByVal intKbn As Integer = 0)
        '2013.02.06 Open_Log_File = 1 のときに終了時のみ起動障害処置
        Dim psi As ProcessStartInfo = New ProcessStartInfo
        With psi
            .FileName = "Notepad"
            .Verb = "Open"
            .WindowStyle = ProcessWindowStyle.Maximized
        End With

        ' 1 opens the installer log. 2 and 3 merge the framework and ExecVermng logs before or
        ' after it. 4 opens only the framework log. Any other value opens nothing.
        Select Case ToNumber(InstallerXml.ReadInstallerXml("OPEN_LOG_FILE"))
            Case 1
                psi.Arguments = Log.gstrInstallerLogFileName
                CommonModule.clsSystemDiagnostics.ProcessStartInfo(psi)
            ' Modes 2 to 4 open nothing when the framework log is missing from the system drive
            ' root.
            Case 2 To 4
                Dim di As New System.IO.DirectoryInfo( _
                    System.Environment.GetFolderPath(System.Environment.SpecialFolder.System))
                ' root 値を取得
                Dim strFrameLogPath As String = di.Root.FullName & ".NET Framework 3.5 インストーラー.log"

                If Exists(strFrameLogPath) Then
                    Dim streview As New System.IO.StreamReader(strFrameLogPath, System.Text.Encoding.GetEncoding("Shift-JIS"))
                    Dim strProdReview As String = streview.ReadToEnd
                    streview.Close()

                    If Exists(gstrDrsDir & "\win3\ExecVermng.log") Then
                        Dim streview2 As New System.IO.StreamReader(gstrDrsDir & "\win3\ExecVermng.log", System.Text.Encoding.GetEncoding("Shift-JIS"))
                        Dim strProdReview2 As String = streview2.ReadToEnd
                        streview2.Close()
                        strProdReview = strProdReview & vbNewLine & strProdReview2
                    End If

                    ' Modes 2 and 3 rewrite the installer log itself, so the merged text stays in
                    ' it.
                    If ToNumber(InstallerXml.ReadInstallerXml("OPEN_LOG_FILE")) < 4 Then
                        Dim reader As New System.IO.StreamReader(Log.gstrInstallerLogFileName)
                        Dim strAll As String = reader.ReadToEnd()
                        reader.Close()
                        Dim strOutput As String = ""
                        Select Case ToNumber(InstallerXml.ReadInstallerXml("OPEN_LOG_FILE"))
                            Case 2
                                strOutput = strProdReview & vbNewLine & vbNewLine & strAll
                            Case 3
                                strOutput = strAll & vbNewLine & vbNewLine & strProdReview
                        End Select
                        ' Read-only is cleared only when the attributes are exactly ReadOnly or
                        ' ReadOnly plus Archive, so that the StreamWriter can overwrite the file.
                        If File.GetAttributes(Log.gstrInstallerLogFileName) = System.IO.FileAttributes.ReadOnly Or _
                            File.GetAttributes(Log.gstrInstallerLogFileName) = (System.IO.FileAttributes.ReadOnly Or System.IO.FileAttributes.Archive) Then
                            File.SetAttributes(Log.gstrInstallerLogFileName, File.GetAttributes(Log.gstrInstallerLogFileName) Xor System.IO.FileAttributes.ReadOnly)
                        End If
                        Dim writer As New System.IO.StreamWriter(Log.gstrInstallerLogFileName, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                        writer.Write(strOutput)
                        writer.Close()
                        ' Xor after writing sets ReadOnly in both cases: it was either cleared
                        ' above or never set. The merged log therefore ends up read-only.
                        File.SetAttributes(Log.gstrInstallerLogFileName, File.GetAttributes(Log.gstrInstallerLogFileName) Xor System.IO.FileAttributes.ReadOnly)
                        psi.Arguments = Log.gstrInstallerLogFileName
                        CommonModule.clsSystemDiagnostics.ProcessStartInfo(psi)
                    Else
                        psi.Arguments = strFrameLogPath
                        CommonModule.clsSystemDiagnostics.ProcessStartInfo(psi)
                    End If
                End If
        End Select
        If intKbn <> 0 Then
            frmMain.Close()
            frmMain.Dispose()
            End
        End If
    End Sub

    ''' <summary>
    ''' Returns the shared server drs folder. gServerDrsDir wins when set. Otherwise the value is
    ''' taken from the first UNC line in drs\win3\File.tbl that contains "drs", and any error
    ''' returns "".
    ''' </summary>
    Public Shared Function GetFiletblCommonName() As String
        GetFiletblCommonName = ""
        ' Only an empty gServerDrsDir causes File.tbl to be read.
        If gServerDrsDir = "" Then
            Try
                Dim strPath As String = ""
                Using sr As StreamReader = New StreamReader(gstrDrsDir & "\win3\File.tbl", System.Text.Encoding.GetEncoding("Shift-JIS"))
                    While sr.Peek() > -1
                        Dim strLine As String = sr.ReadLine
                        ' A line qualifies when it contains "\\" but not "\\\". Its text from the
                        ' "\\" onward is kept, even when that text lacks "drs", so the last such
                        ' line is returned if none contains "drs".
                        If InStr(strLine, "\\") <> 0 And InStr(strLine, "\\\") = 0 Then
                            strPath = Mid(strLine, InStr(strLine, "\\"))
                            If InStr(LCase(strPath), "drs") <> 0 Then
                                Dim strDir As String = ""
                                ' The path is cut after the segment that starts with "drs".
                                ' "\\srv\drs01\common\" has "drs" at 7, so it gives "\\srv\drs"
                                ' plus "01", which is "\\srv\drs01".
                                Dim strPath1 As String = Mid(strPath, InStr(strPath, "\\"), InStr(LCase(strPath), "drs") + 2)
                                strPath = Mid(strPath, InStr(LCase(strPath), "drs") + 3)
                                strDir = Mid(strPath, 1, InStr(LCase(strPath), "\") - 1)
                                strPath = strPath1 & strDir
                                Exit While
                            End If
                        End If
                    End While
                    sr.Close()
                    sr.Dispose()
                End Using
                ' With no "\" after the drs segment, Mid gets a negative length and throws, and
                ' the function returns "".
                GetFiletblCommonName = strPath
            Catch ex As Exception
            End Try
        Else
            GetFiletblCommonName = gServerDrsDir
        End If
    End Function
    ''' <summary>
    ''' Handles an aborted run: it resets the UI state, tells the user, makes the log read-only, may
    ''' open the log, and ends the process.
    ''' </summary>
    Public Sub Recovery()
        Try
            gblnRecovery = False
            frmMain.btnEnd.Enabled = True
            frmMain.lblMsg.Text = ""
            MessageBox.Show("エラーが発生したため、処理を中止しました。", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Making the log read-only here matches what OpenLogFile leaves after merging.
            File.SetAttributes(Log.gstrInstallerLogFileName, File.GetAttributes(Log.gstrInstallerLogFileName) Or System.IO.FileAttributes.ReadOnly)
            If InstallerXml.ReadInstallerXml("OPEN_LOG_FILE") = "1" Then
                Diagnostics.Process.Start("Notepad", Log.gstrInstallerLogFileName)
            End If
            frmMain.Close()
            frmMain.Dispose()
            End

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.Recovery()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Searches whole drives in the order GetLogicalDrives returns them. It returns the first match
    ''' on the first drive that has any, or "". The status label is cleared on both paths.
    ''' </summary>
    Public Shared Function SearchFile(strFile As String) As String
        Dim Result As String = ""

        frmMain.lblMsg.Text = strFile & "を検索中..."
        Application.DoEvents()

        ' Each drive is searched fully before its first result is used, so a large drive is walked
        ' completely even when the match is near the top.
        For Each strDrive As String In System.IO.Directory.GetLogicalDrives()
            Dim results() As Object
            results = GetFilesMostDeep(strDrive, strFile)

            If Not results Is Nothing AndAlso results.Length > 0 Then
                frmMain.lblMsg.Text = ""
                Application.DoEvents()

                Result = results(0)
                Return Result
            End If
        Next

        frmMain.lblMsg.Text = ""
        Application.DoEvents()

        Return Result

    End Function

    ''' <summary>
    ''' Returns the matches directly in a folder first, then those of each subfolder in turn, depth
    ''' first. A folder with no matches gives an empty array.
    ''' </summary>
    Public Shared Function GetFilesMostDeep(ByVal stRootPath As String, ByVal stPattern As String) As String()
        ' 再帰関数によるアプローチ. OS時間形成アイドル中でも例外が頻発する

        Dim files As New System.Collections.Specialized.StringCollection()

        GetFilesMostDeep = Nothing

        ' An error listing this folder, for example access denied, returns Nothing for it and
        ' everything below it. Sibling folders are handled in their own calls and are not
        ' affected.
        Try

            '(1) ワイルドカードに適合するファイルを追加
            For Each strFile As String In System.IO.Directory.GetFiles(stRootPath, stPattern)
                files.Add(strFile)
            Next

            '(2) 再帰的に繰り返す

            For Each stSubDir As String In System.IO.Directory.GetDirectories(stRootPath)
                Dim stSubFiles As String() = GetFilesMostDeep(stSubDir, stPattern)
                '適合するファイルがあったら追加.
                If Not stSubFiles Is Nothing Then files.AddRange(stSubFiles)
            Next

            '(3) StringCollection を StringArray へ変換
            Dim objResults(files.Count - 1) As String
            ' An empty collection produces a zero-length array (upper bound -1), which SearchFile
            ' treats as no match.
            files.CopyTo(objResults, 0)
            GetFilesMostDeep = objResults
        Catch oException As Exception
            '読み込む権限のないサブディレクトリは完全黙殺する
        End Try
    End Function

    ''' <summary>
    ''' Copies a CD folder tree into the system folder, or into strDestDir when given, with the
    ''' newer-only rule of CopyDirectorySystem.
    ''' </summary>
    Public Shared Sub ExecCopyFileSystem(ByVal strCdDir As String, Optional ByVal strDestDir As String = "")
        'strCdDir ｺﾋﾟｰ元ディレクトリ CD上のディレクトリ
        'strDestDir ｺﾋﾟｰ先のディレクトリの指定
        Try
            Log.Write("")
            Log.Write("EXEC_COPY_SYSTEM = START " & NowDateTime())

            '　　　　　　　　　ファイルのコピー(上書き)

            If strDestDir = "" Then
                ' The default destination is the System special folder of the running process.
                strDestDir = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
            End If
            CopyDirectorySystem(strCdDir, strDestDir)

            Log.Write("EXEC_COPY_SYSTEM = END " & NowDateTime())
            Log.Write("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.ExecCopyFileSystem()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Copies a file only when the target is missing or older than the source. Existing targets are
    ''' backed up flat into gstrBackupDir\system\, so files from different subfolders share that one
    ''' folder. Unlike CopyDirectory, there is no retry and no timestamp check after the copy.
    ''' </summary>
    Public Shared Sub CopyDirectorySystem(ByVal sourceDirName As String, ByVal destDirName As String)

        Try
            'フォルダとフォルダ内のファイルも含めてコピー
            If destDirName(destDirName.Length - 1) <> System.IO.Path.DirectorySeparatorChar Then
                destDirName = _
                destDirName & System.IO.Path.DirectorySeparatorChar
            End If

            '根本フォルダ内のファイル一覧を取得
            '排他処理組込
            Dim strFile As String
            For Each strFile In System.IO.Directory.GetFiles(sourceDirName)
                Dim strDestFile As String = destDirName & System.IO.Path.GetFileName(strFile)
                Dim bolCopy As Boolean = False

                ' A missing target is always copied. An existing one is replaced only when the
                ' source was written later.
                If Not Exists(strDestFile) Then
                    bolCopy = True
                Else

                    Dim dtSourceFile As DateTime = DateTime.Parse(File.GetLastWriteTime(strFile))
                    Dim dtDestFile As DateTime = DateTime.Parse(File.GetLastWriteTime(strDestFile))

                    If DateTime.Compare(dtSourceFile, dtDestFile) > 0 Then
                        bolCopy = True
                    End If
                End If

                If bolCopy Then
                    ' EXEC_BACKUP 1 turns backups on, and only targets that already exist are
                    ' saved.
                    If ToNumber(InstallerXml.ReadInstallerXml("EXEC_BACKUP")) = 1 Then
                        'win3,win98共通ディレクトリ以外
                        If Exists(strDestFile) Then
                            If Not Exists(gstrBackupDir & destDirName) Then
                                Directory.CreateDirectory(gstrBackupDir & "\system\")
                                File.SetAttributes(gstrBackupDir & "\system\", File.GetAttributes(destDirName))
                            End If
                            ' Backups are overwritten, so the system folder holds one copy per
                            ' file name.
                            File.Copy(strDestFile, gstrBackupDir & "\system\" & System.IO.Path.GetFileName(strFile), True)
                            Log.Write("退避： " & strDestFile & " → " & gstrBackupDir & "\system\" & System.IO.Path.GetFileName(strFile) & " " & NowDateTime())
                        End If
                    End If

                    ' Copy errors are recorded as failures and the loop goes on with the next file.
                    Try
                        If Exists(strDestFile) Then
                            File.SetAttributes(strDestFile, System.IO.FileAttributes.Normal)
                        End If


                        '2018.03.18
                        Dim FileExist As Boolean = System.IO.File.Exists(strDestFile)
                        ' A failure here is recorded in gFailCopyFiles, with no exception for
                        ' HOKENINI, and the loop moves to the next file.
                        System.IO.File.Copy(strFile, strDestFile, True)
                        If FileExist Then
                            If gCopyFiles Is Nothing Then
                                ReDim Preserve gCopyFiles(0)
                            Else
                                ReDim Preserve gCopyFiles(gCopyFiles.Length)
                            End If
                            gCopyFiles(gCopyFiles.Length - 1) = destDirName & System.IO.Path.GetFileName(strFile)
                        Else
                            If gNewCopyFiles Is Nothing Then
                                ReDim Preserve gNewCopyFiles(0)
                            Else
                                ReDim Preserve gNewCopyFiles(gNewCopyFiles.Length)
                            End If
                            gNewCopyFiles(gNewCopyFiles.Length - 1) = destDirName & System.IO.Path.GetFileName(strFile)
                        End If
                        '2018.03.18 End

                        If (File.GetAttributes(strDestFile) And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
                            File.SetAttributes(strDestFile, File.GetAttributes(strDestFile) Xor System.IO.FileAttributes.ReadOnly)
                        End If
                        frmMain.lblMsg.Text = "ＣＤよりsystemファイルをコピー中...  " & strFile
                        Log.Write("copy： " & strFile & " → " & strDestFile & " " & NowDateTime())
                        Application.DoEvents()
                    Catch ex As Exception
                        If gFailCopyFiles Is Nothing Then
                            ReDim gFailCopyFiles(0)
                        Else
                            ReDim Preserve gFailCopyFiles(UBound(gFailCopyFiles) + 1)
                        End If
                        gFailCopyFiles(UBound(gFailCopyFiles)) = strFile & "|" & ex.Message
                    End Try
                End If
            Next

            'コピー元のフォルダのサブフォルダ内のコピー
            Dim subdir As String
            For Each subdir In System.IO.Directory.GetDirectories(sourceDirName)
                CopyDirectorySystem(subdir, destDirName & System.IO.Path.GetFileName(subdir))
            Next
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.CopyDirectorySystem()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns "7" for NT versions other than 5.0, 5.1 and 5.2, so NT 6.1 and NT 10 both give "7".
    ''' NT 5.0 to 5.2 and every non-NT platform return "".
    ''' </summary>
    Public Shared Function getOSver() As String
        getOSver = ""
        Dim os As OperatingSystem = Environment.OSVersion

        Select Case os.Platform
            Case PlatformID.Win32NT
                ' Major version 5 gives "7" only for minor 6. Any other major version gives "7" at
                ' once.
                Select Case os.Version.Major
                    Case 5
                        Select Case os.Version.Minor
                            Case 6
                                getOSver = "7"
                        End Select
                    Case Else
                        getOSver = "7"
                End Select
            Case PlatformID.Win32S
            Case PlatformID.Win32Windows
            Case PlatformID.WinCE
        End Select

    End Function

    ''' <summary>
    ''' Opens OPEN_FILE, taken relative to drs, with whatever the shell associates with it. An empty
    ''' setting or a missing file does nothing.
    ''' </summary>
    Public Shared Sub OpenFile()
        'Installer実行後最後に開くファイル

        Dim strFileName As String = Trim(InstallerXml.ReadInstallerXml("OPEN_FILE"))
        If strFileName <> "" Then
            strFileName = gstrDrsDir & "\" & strFileName
            ' Process.Start with a bare path goes through the shell, so a document opens in its
            ' associated program.
            If Exists(strFileName) Then Diagnostics.Process.Start(strFileName)
        End If
    End Sub

    ''' <summary>
    ''' drs\exe\home.datからhome_str5の内容取得
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function getHomedat(Optional ByVal str As Integer = 5) As String
        ' Returns the value of home_strN from drs\exe\home.dat, or "" when the file or key is
        ' missing. Errors are logged, not shown.
        getHomedat = ""
        Try

            Dim strFile As String = gstrDrsDir & "\exe\home.dat"
            Dim strHomeStr As String = ""

            If Not File.Exists(strFile) Then Exit Try

            ' The trailing "=" keeps str 1 from matching "home_str11=".
            strHomeStr = "home_str" & str.ToString & "="
            Using sr As New System.IO.StreamReader(strFile, System.Text.Encoding.GetEncoding("shift_jis"))
                While sr.Peek() > -1
                    Dim strLine As String = Trim(sr.ReadLine)
                    ' Lines starting with ";" after trimming are comments and are skipped. The
                    ' first line containing the key wins, and every occurrence of the key is
                    ' removed from it, so "home_str5=ABC" gives "ABC".
                    If Mid(strLine, 1, 1) <> ";" Then
                        If InStr(strLine, strHomeStr) Then 'OK
                            getHomedat = strLine.Replace(strHomeStr, "")
                            Exit While
                        End If
                    End If
                End While
                sr.Close()
            End Using
        Catch ex As Exception
            Log.Write("※エラー発生：getHomedat(" & str & ") ⇒ " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the files listed in the [DELETE_FILES] section of the CD file named by
    ''' DELETE_DRS_FILES. Each delete is tried on its own, and missing files or failed deletes are
    ''' passed over silently.
    ''' </summary>
    Public Shared Sub ExexDeleteDrsFiles()
        'Hintdrk.infに記載の全ファイル削除

        Dim strFileName As String = InstallerXml.ReadInstallerXml("DELETE_DRS_FILES")
        If strFileName = "" Then Exit Sub

        Log.Write("EXEC_DELETE_DRS_FILES = START " & NowDateTime())
        Try
            strFileName = gstrCdDrive & "\" & strFileName
            ' Exit Sub inside the Try still runs the Finally, so END is logged on this path as
            ' well.
            If Not File.Exists(strFileName) Then
                Log.Write("ExexDeleteDrsFiles = 該当ファイルなしのためスキップ " & strFileName & NowDateTime())
                Exit Sub
            End If

            Dim strTargetSession As String = "[DELETE_FILES]"
            Dim blnTargetSession As Boolean = False
            Dim sDeleteFiles() As String = Nothing
            Dim intCount As Integer = 0

            Using sr As New System.IO.StreamReader(strFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
                While sr.Peek() > -1
                    Dim strLine As String = sr.ReadLine
                    ' The section header is matched after trimming and uppercasing, and collection
                    ' starts on the following lines.
                    If strLine.Trim.ToUpper = strTargetSession Then
                        blnTargetSession = True
                    End If
                    If blnTargetSession Then
                        If strLine.Trim.ToUpper <> strTargetSession Then
                            ' The next non-blank line whose first character, without trimming, is
                            ' "[" ends the section. An indented "[…]" line is taken as a file
                            ' entry.
                            If blnTargetSession AndAlso strLine.Trim <> "" AndAlso strLine.Substring(0, 1) = "[" Then
                                blnTargetSession = False
                                Exit While
                            End If
                            If blnTargetSession Then
                                ReDim Preserve sDeleteFiles(intCount)
                                ' A leading "\drs", in any case, is replaced by gstrDrsDir; the rest
                                ' stays as written. "\drs\exe\old.dll" with gstrDrsDir "D:\drs" gives
                                ' "D:\drs\exe\old.dll". Blank lines become empty entries, which
                                ' match no file.
                                sDeleteFiles(intCount) = System.Text.RegularExpressions.Regex.Replace(strLine, "^\\drs", gstrDrsDir.Replace("$", "$$"), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                                intCount += 1
                            End If
                        End If
                    End If
                End While
            End Using

            If sDeleteFiles Is Nothing Then
                Log.Write("ExexDeleteDrsFiles = INFに指定ファイルなし " & strFileName & NowDateTime())
                Exit Sub
            End If

            For i As Integer = 0 To sDeleteFiles.Length - 1
                ' Each file has its own Try, so one locked file does not stop the rest.
                Try
                    If System.IO.File.Exists(sDeleteFiles(i)) Then
                        System.IO.File.Delete(sDeleteFiles(i))
                        Log.Write("削除 : " & sDeleteFiles(i) & NowDateTime())
                    End If
                Catch ex As Exception
                End Try
            Next i


        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.ExexDeleteDrsFiles()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, , , False)
        Finally
            Log.Write("EXEC_DELETE_DRS_FILES = END " & NowDateTime())
        End Try
    End Sub

    ''' <summary>
    ''' レジストリからOS判別
    ''' </summary>
    ''' <param name="remoteComputerName">対象PC</param>
    ''' <returns>返却文字列</returns>
    ''' <remarks>
    ''' 例：Microsoft(R) Windows(R) Server 2003, Enterprise Edition Service Pack 1
    ''' </remarks>
    Public Shared Function getRegistryProductName(ByVal remoteComputerName As String) As String
        ' Builds text such as "Windows 7 Professional 64bit Service Pack 1" from ProductName, the
        ' getRegistryx86 result and CSDVersion. Any error returns "".
        getRegistryProductName = ""
        Try
            Dim root As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion"
            'ローカルコンピュータのCurrentVersionレジストリキーを開く
            Using baseKey As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, remoteComputerName)
            Dim regKey As RegistryKey _
                = baseKey.OpenSubKey(root)
            Dim cvList() As String = regKey.GetValueNames
            Dim cv As String = ""
            Dim csd As String = ""
            Dim x86 As String = ""

            For Each strKey As String In cvList
                If strKey.ToLower = "csdversion" Then
                    csd = regKey.GetValue(strKey).ToString.Trim
                End If
                If strKey.ToLower = "productname" Then
                    cv = regKey.GetValue(strKey).ToString.Trim
                End If
            Next
            regKey.Close()
            ' getRegistryx86 returns "64bit" or "", and only a non-empty value is appended.
            x86 = getRegistryx86(remoteComputerName).ToString.Trim
            If x86 <> "" Then
                cv = cv & " " & x86
            End If
            ' A space is always added before CSDVersion, so a system without a service pack ends
            ' with a trailing space.
            getRegistryProductName = cv & " " & csd
            End Using
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Returns "64bit" when PROCESSOR_ARCHITECTURE in the machine environment key is non-empty and
    ''' not x86 (for example "AMD64"). Otherwise, or on any error, it returns "".
    ''' </summary>
    Public Shared Function getRegistryx86(ByVal remoteComputerName As String) As String
        Try
            Dim root As String = "SYSTEM\CurrentControlSet\Control\Session Manager\Environment"
            'ローカルコンピュータのCurrentVersionレジストリキーを開く
            Using baseKey As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, remoteComputerName)
            Using regKey As RegistryKey = baseKey.OpenSubKey(root)
            Dim cvList() As String = regKey.GetValueNames
            For Each strKey As String In cvList
                If strKey.ToUpper = "PROCESSOR_ARCHITECTURE" Then
                    Dim strArchitecture As String = regKey.GetValue(strKey).ToString.Trim.ToLower

                    ' Exit Function inside the Using blocks still disposes both registry keys.
                    If strArchitecture <> "" AndAlso strArchitecture <> "x86" Then
                        getRegistryx86 = "64bit"
                        Exit Function
                    End If
                End If
            Next
            regKey.Close()
            End Using
            End Using
        Catch ex As Exception
        End Try
        getRegistryx86 = ""
    End Function

    ''' <summary>
    ''' Reads the Version property of a started Excel instance through late binding and maps its
    ''' major number to a label. It returns "" when Excel cannot be created or anything throws.
    ''' </summary>
    Public Shared Function getOfficeVersion() As String
        getOfficeVersion = ""
        Dim strver As String = ""
        Try
            ' Excel is started through COM only to read its Version. Without Excel, CreateObject
            ' fails and "" is returned.
            Dim xlsapp As Object = Interaction.CreateObject("Excel.Application")

            If xlsapp Is Nothing Then
                getOfficeVersion = ""
                Exit Function
            End If

            Dim version As Double
            ' The version text is converted with ToNumber, so "14.0" gives 14.
            version = ToNumber(xlsapp.GetType().InvokeMember("Version", System.Reflection.BindingFlags.GetProperty, Nothing, xlsapp, Nothing).ToString())

            ' Bands are checked from the top down, so 15.5 falls in the 15 band. Anything below 9
            ' gets the last label.
            If version >= 16 Then
                strver = "Office 2016以上"
            ElseIf version >= 15 Then
                strver = "Office 2013"
            ElseIf version >= 14 Then
                strver = "Office 2010"
            ElseIf version >= 12 Then
                strver = "Office 2007"
            ElseIf version >= 11 Then
                strver = "Office 2003"
            ElseIf version >= 10 Then
                strver = "Office 2002"
            ElseIf version >= 9 Then
                strver = "Office 2000"
            Else
                strver = "Office 2000以前？"
            End If
        Catch ex As Exception

        End Try
        getOfficeVersion = strver
    End Function

#Region "Tortevel Options"

    ''' <summary>
    ''' Builds a text tree of Program Files, the Desktop and drs, in that order, through getDirList.
    ''' A line of 100 dashes is added when anything was listed.
    ''' </summary>
    Public Shared Function getProgramFilesListAtTortevel() As String
        getProgramFilesListAtTortevel = ""
        Try
            Dim strProgramFiles As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
            Dim strTarget As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            Dim strDrs As String = gstrDrsDir
            ' Folders that do not exist are skipped. An error partway through keeps the text
            ' gathered so far.
            Dim strFolders() As String = {strProgramFiles, strTarget, strDrs}

            For Each strDir As String In strFolders
                If Directory.Exists(strDir) Then
                    getDirList(strDir, getProgramFilesListAtTortevel, "")
                End If
            Next

        Catch ex As Exception
        End Try

        ' The separator is added only when the listing has non-blank text.
        If getProgramFilesListAtTortevel.Trim <> "" Then
            getProgramFilesListAtTortevel = getProgramFilesListAtTortevel & New String("-"c, 100)
        End If
    End Function

#End Region

#Region "getDirList"
    ''' <summary>
    ''' Appends to ret a tab-indented tree: the folder name, its subfolders recursively, and then
    ''' its files. Each line gets one more tab per level.
    ''' </summary>
    Public Shared Sub getDirList(ByVal dir As String, ByRef ret As String, ByVal tab As String, _
                                 Optional ByVal topdir As Boolean = False)

        ' Only the Program Files folder itself is filtered. Just subfolders whose path contains
        ' one of these names, in any case, are entered, and below them everything is listed.
        Dim strProgramFilesTortevelList() As String = Nothing
        If dir.ToLower = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles).ToLower Then
            strProgramFilesTortevelList = {"メディブレイン", "Picture Brains", "検査出力", "InspChanger", "Brains受付システム", _
                                            "AliceMove", "DRS集計", "注射箋", "Hosp_Receipt", "XMLWriter"}
        End If

        Try
            ' Removing the parent path leaves "\name", so "C:\Program Files\App" gives "\App". A
            ' drive root has no parent, so it throws, and nothing is added for it.
            ret = ret & tab & dir.Replace(Directory.GetParent(dir).FullName, "").Replace("/", "\") & vbCrLf

            Dim utab As String = tab & vbTab

            'ディレクトリ一覧取得 
            For Each strDir As String In Directory.GetDirectories(dir, "*", SearchOption.TopDirectoryOnly)
                Dim bolDir As Boolean = False
                If strProgramFilesTortevelList Is Nothing Then
                    bolDir = True
                Else
                    For Each strDir2 As String In strProgramFilesTortevelList
                        ' The loop stops at the first listed name found anywhere in the
                        ' subfolder's full path.
                        bolDir = strDir.ToLower.Contains(strDir2.ToLower)
                        If bolDir Then Exit For
                    Next
                End If
                If bolDir Then
                    '再帰します 
                    getDirList(strDir, ret, utab)
                End If
            Next

            'ファイル一覧取得 
            For Each strFile As String In Directory.GetFiles(dir, "*", SearchOption.TopDirectoryOnly)
                Dim fi As New System.IO.FileInfo(strFile)
                ' Kilobytes are rounded to the nearest whole number, with ties going to the even
                ' number, so 1536 bytes gives 2 KB.
                Dim bsize As Long = fi.Length / 1024
                Dim ShortcutTargetPath As String = ""


                If Path.GetExtension(strFile).ToLower = ".lnk" Then
                    Try
                        ShortcutTargetPath = _
                                        CType(New IWshRuntimeLibrary.WshShellClass().CreateShortcut(strFile), IWshRuntimeLibrary.WshShortcut).TargetPath
                    Catch ex As Exception
                    End Try
                    ' Shortcuts show their target, or an empty target when it cannot be read.
                    ' Other files show their last-write time and size.
                    ret = ret & tab & vbTab & "\" & Path.GetFileName(strFile) & " : [" & ShortcutTargetPath & "]" & vbCrLf
                Else
                    ret = ret & tab & vbTab & "\" & Path.GetFileName(strFile) & " : [" & File.GetLastWriteTime(strFile) & "] [" & bsize.ToString & "KB]" & vbCrLf
                End If

                Application.DoEvents()
            Next
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class

''' <summary>What SystemIO.Exists looks for: its intFileFolder, 0 a file, 1 a folder.</summary>
Public Enum FolderOrFile
    File = 0
    Folder = 1
End Enum
