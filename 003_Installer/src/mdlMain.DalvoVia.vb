' Installer steps that place shortcut files, copy bundled folders onto local and server DRS
' locations, and run a SQL script through sqlplus. The shortcut routines find a Start Menu folder
' whose name begins with BRAINS20. When gstrDrsDir is not on c:, they rewrite a shortcut's drive
' letter, then copy the shortcut to that folder and to the desktop. setDrs_belsadex copies
' installer subfolders onto a folder chosen by drive scan, and copyServerDrs copies them onto
' gServerDrsDir through the recursive CopyDirectory, which only overwrites older files.
' ExecuteXMLWriter3SQL reads credentials from an Access database beside XMLWriter.exe, tests them,
' writes a marker file and runs sqlplus, skipping when the marker already exists. The five
' routines other than CopyDirectory catch and log their own exceptions, and a Finally writes the
' closing log banner.
Option Strict Off
Option Explicit On

Imports System.IO
Partial Module mdlMain
    ''' <summary>
    ''' Makes three passes over SynbolNo. Passes 1 and 2 copy one named .lnk from
    ''' gstrDrsDir\belsadex_tools to the BRAINS20 menu folder and to the desktop. Pass 3 retargets
    ''' the shortcuts already in that folder and in its subfolders, and only when gstrDrsDir is not
    ''' c:\drs. An exception in any pass skips the remaining passes, because the single outer Catch
    ''' only logs it.
    ''' </summary>
    Private Sub setDalvoVia()

        Log.Write("")
        Log.Write("  ----- ↓ ショートカットをメニューに追加  -----")

        Try
            ' Prefix matched against the entry names in the Start Menu programs folder to find the
            ' target menu folder.
            Dim strBrainsKeyWord As String = "BRAINS20"
            Dim userName As String = System.Environment.UserName
            ' This path is used when getOSver returns "7". For any other value it is rebuilt below
            ' from the drive root of the system folder.
            Dim AllUserFolderName As String = "C:\ProgramData\Microsoft\Windows\Start Menu\Programs"
            Dim BrainsFolderName As String = ""
            Dim oSver As String = SystemIO.getOSver()
            Log.Write("os = " & oSver)
            If (oSver <> "7") Then
                AllUserFolderName = Replace(AllUserFolderName, userName, "All Users")

                Dim di As DirectoryInfo = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.System))

                ' The root comes from the system folder, so with C:\Windows\System32 the result is
                ' "C:\Documents and Settings\All Users\スタート メニュー\プログラム".
                AllUserFolderName = di.Root.FullName & "Documents and Settings\All Users\スタート メニュー\プログラム"
            End If
            Log.Write("AllUserFolderName = " & AllUserFolderName)
            ' When the folder is missing, BrainsFolderName stays empty, and the copy branches
            ' below then do nothing for passes 1 and 2.
            If System.IO.Directory.Exists(AllUserFolderName) = True Then
                ' GetFileSystemEntries returns both files and folders matching "BRAINS20*". The
                ' loop keeps the first entry that is a directory, in the order the file system
                ' returns them.
                Dim dirs() = System.IO.Directory.GetFileSystemEntries(AllUserFolderName, strBrainsKeyWord + "*")
                For Each d As String In dirs
                    If System.IO.Directory.Exists(d) = True Then
                        BrainsFolderName = d
                        Exit For
                    End If
                Next d
                Log.Write("BrainsFolderName = " & BrainsFolderName)

            End If
            ' Reused as the For Each variable when the subfolders are retargeted in pass 3.
            Dim LnkSubDir As String = ""
            ' Pass 3 ends the loop with Exit For, so the copy code after the If block only runs
            ' for passes 1 and 2.
            For SynbolNo As Integer = 1 To 3
                Dim symbolLink As String = ""
                If SynbolNo = 1 Then
                    symbolLink = gstrDrsDir + "\belsadex_tools\電算コメント\電算コメントコピー.lnk"
                    Log.Write("----- ↓ dalvoVia  -----")
                ElseIf SynbolNo = 2 Then
                    symbolLink = gstrDrsDir + "\belsadex_tools\電算コメント\電算レセプトコメントチェック.lnk"
                    Log.Write("----- ↓ sollaVan_uke_Checker  -----")
                Else
                    Log.Write("----- ↓ BRAINS202004  -----")
                    ' gstrDrsDir is lowercased before the comparison, so "C:\DRS" also matches and
                    ' retargeting is skipped.
                    If gstrDrsDir.ToLower <> "c:\drs" Then
                        ' If AllUserFolderName does not exist, this call throws
                        ' DirectoryNotFoundException and the outer Catch logs it. If no directory
                        ' matches, BrainsFolderName keeps the value found earlier.
                        Dim dirs() = System.IO.Directory.GetFileSystemEntries(AllUserFolderName, "BRAINS20*")
                        For Each d As String In dirs
                            If SystemIO.Exists(d, FolderOrFile.Folder) = True Then
                                BrainsFolderName = d
                                Exit For
                            End If
                        Next d


                        'ショートカットのシンボリックリンク、対象フォルダよるびき直し
                        SystemIO.ChangeLinkFileTargetPath(BrainsFolderName)

                        ' Subfolders at every depth are retargeted after the top folder itself. An
                        ' empty BrainsFolderName makes GetDirectories throw, which ends in the
                        ' outer Catch.
                        Dim dSubDirs() As String = System.IO.Directory.GetDirectories(BrainsFolderName, "*", IO.SearchOption.AllDirectories)
                        For Each LnkSubDir In dSubDirs
                            SystemIO.ChangeLinkFileTargetPath(LnkSubDir)
                        Next
                    End If

                    Log.Write("----- ↑ BRAINS202004  -----")
                    Exit For
                End If

                ' A missing source shortcut is only logged, and both copies are skipped for this
                ' pass.
                If System.IO.File.Exists(symbolLink) = False Then
                    Log.Write("ファイルなし : " & symbolLink)
                Else
                    ' With no menu folder found, nothing is copied, not even to the desktop.
                    If BrainsFolderName = "" Then
                    Else

                        Dim DestDir As String = BrainsFolderName
                        ' An existing destination file is left untouched. Both the retargeting and
                        ' the copy happen only when the file is absent.
                        If System.IO.File.Exists(DestDir & "\" & System.IO.Path.GetFileName(symbolLink)) = True Then
                            Log.Write("ファイルあり : " & DestDir & "\" & System.IO.Path.GetFileName(symbolLink))
                        Else
                            'ドライブの1バイト目
                            If MidB(gstrDrsDir.ToLower(), 1, 2) <> "c:" Then

                                ' The source .lnk under gstrDrsDir is rewritten in place before
                                ' the copy, so both the menu copy and the desktop copy carry the
                                ' new drive.
                                Dim obj As IWshRuntimeLibrary.WshShellClass = New IWshRuntimeLibrary.WshShellClass()
                                Dim oldPath As String = ""
                                Dim Tshortcut As IWshRuntimeLibrary.WshShortcut

                                ' CreateShortcut on an existing .lnk path loads that shortcut, and
                                ' Save writes the changed properties back to the same file.
                                Tshortcut = obj.CreateShortcut(symbolLink)

                                oldPath = Tshortcut.TargetPath
                                ' LCase lowercases the whole path, and every "c:" in it is
                                ' replaced. With a DRS folder on D:, "C:\drs\belsadex_tools\x.exe"
                                ' becomes "d:\drs\belsadex_tools\x.exe".
                                Tshortcut.TargetPath = Replace(LCase(Tshortcut.TargetPath), "c:", MidB(gstrDrsDir.ToLower(), 1, 2))
                                ' The working directory is lowercased and gets the same drive
                                ' replacement as the target path.
                                Tshortcut.WorkingDirectory = Replace(LCase(Tshortcut.WorkingDirectory), "c:", MidB(gstrDrsDir.ToLower(), 1, 2))
                                Tshortcut.Save()

                                Log.Write("リンク先変更 : " & oldPath & " → " & Tshortcut.TargetPath)
                            End If

                            Try

                                ' Overwrite is passed as True, but this point is only reached when
                                ' the destination file did not exist.
                                System.IO.File.Copy(symbolLink, DestDir & "\" & System.IO.Path.GetFileName(symbolLink), True)
                                Log.Write("コピー : " & symbolLink & " → " & DestDir & "\" & System.IO.Path.GetFileName(symbolLink))

                            Catch ex As Exception
                                Log.Write("コピー失敗 : " & ex.Message & " " & symbolLink & " → " & DestDir & "\" & System.IO.Path.GetFileName(symbolLink))
                            End Try
                        End If



                        Log.Write("  ----- ↓ ショートカットをデスクトップに追加  -----")

                        'デスクトップ
                        DestDir = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

                        If System.IO.File.Exists(DestDir & "\" & System.IO.Path.GetFileName(symbolLink)) = True Then
                            Log.Write("ファイルあり : " & DestDir & "\" & System.IO.Path.GetFileName(symbolLink))
                        Else
                            Try

                                System.IO.File.Copy(symbolLink, DestDir & "\" & System.IO.Path.GetFileName(symbolLink), True)
                                Log.Write("コピー : " & symbolLink & " → " & DestDir & "\" & System.IO.Path.GetFileName(symbolLink))

                            Catch ex As Exception
                                Log.Write("コピー失敗 : " & ex.Message & " " & symbolLink & " → " & DestDir & "\" & System.IO.Path.GetFileName(symbolLink))
                            End Try
                        End If


                        Log.Write("  ----- ↑ ショートカットをデスクトップに追加  -----")
                    End If
                End If

                ' These closing banners are for passes 1 and 2 only; pass 3 writes its own closing
                ' banner before Exit For.
                If SynbolNo = 1 Then
                    Log.Write("----- ↑ dalvoVia  -----")
                ElseIf SynbolNo = 2 Then
                    Log.Write("----- ↑ sollaVan_uke_Checker  -----")
                Else
                End If
            Next
        Catch ex As Exception
            ' Any exception that escapes a pass is only logged, and the passes after it are not
            ' run.
            Log.Write(ex.Message)
        Finally
            Log.Write("  ----- ↑ ショートカットをメニューに追加  -----")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the drs_belsadex folders and files from the installer folder to a drs_belsadex folder chosen by
    ''' drive scan.
    ''' </summary>
    Private Sub setDrs_belsadex()

        Log.Write("")
        Log.Write("----- ↓ drs_belsadex  -----")

        Try
            ' Declared As Object. The source root is "<CommonModule.gstrAppPath>\drs_belsadex",
            ' and this local name hides the unqualified gstrAppPath for the rest of the method.
            Dim gstrAppPath As Object = CommonModule.gstrAppPath & "\" & "drs_belsadex"
            Dim gstrServerDrsDir As String = ""
            ' Drives that are not ready are skipped. The first ready drive that already has
            ' \drs_belsadex wins. Failing that, the first ready D drive gets the folder created, even
            ' if a later drive already has one.
            For Each i As System.IO.DriveInfo In System.IO.DriveInfo.GetDrives
                If i.IsReady = True Then
                    ' DriveInfo.Name already ends with a separator, for example "E:\", so the path
                    ' holds a doubled backslash, which Windows treats as one.
                    gstrServerDrsDir = i.Name + "\drs_belsadex"
                    If System.IO.Directory.Exists(gstrServerDrsDir) = True Then
                        Exit For
                    ElseIf i.Name.ToLower.Substring(0, 1) = "d" Then
                        ' The folder is always created under the fixed lowercase path
                        ' "d:\drs_belsadex", whatever the casing of the drive name.
                        gstrServerDrsDir = "d:\drs_belsadex"
                        System.IO.Directory.CreateDirectory(gstrServerDrsDir)
                        Log.Write("フォルダ作成： " & gstrServerDrsDir)
                        Exit For
                    Else
                        ' Cleared so that a ready non-D drive without the folder leaves no
                        ' candidate behind for the fallback check.
                        gstrServerDrsDir = ""
                    End If
                End If
            Next

            ' If no drive qualified, c:\drs_belsadex is the fallback and is created when absent:
            ' the system drive's (on Mono a path with a drive letter is not one).
            If gstrServerDrsDir = "" Then
                gstrServerDrsDir = Environment.GetEnvironmentVariable("SystemDrive") & "\drs_belsadex"
                If System.IO.Directory.Exists(gstrServerDrsDir) = False Then
                    System.IO.Directory.CreateDirectory(gstrServerDrsDir)
                    Log.Write("フォルダ作成： " & gstrServerDrsDir)
                End If
            End If

            ' Folders are copied first, then top-level files. The file copies have no Catch of
            ' their own, so one failure stops the remaining files and lands in the outer Catch.
            If System.IO.Directory.Exists(gstrServerDrsDir) = True Then

                Dim l_dirs() As String = System.IO.Directory.GetDirectories(gstrAppPath, "*", System.IO.SearchOption.TopDirectoryOnly)
                For Each d As String In l_dirs

                    ' Compared in lowercase. A destination folder whose source name contains
                    ' "brains8sc移行ツール" is deleted first, so its copy replaces the old folder
                    ' instead of merging into it.
                    If System.IO.Directory.Exists(gstrServerDrsDir & d.Replace(gstrAppPath, "")) = True AndAlso
                            d.ToLower.Contains("brains8sc移行ツール") = True Then
                        Try
                            Log.Write("フォルダ削除: " & gstrServerDrsDir & d.Replace(gstrAppPath, ""))
                            SystemIO.DeleteDirectory(gstrServerDrsDir & d.Replace(gstrAppPath, ""))
                        Catch ex As Exception
                            Log.Write(ex.Message)
                        End Try
                    End If

                    ' Copy errors for a folder are logged, and the loop goes on
                    ' to the next folder.
                    Try
                        ' Removing the source root leaves the relative part. For example
                        ' "...\drs_belsadex\tools" becomes "\tools", giving "d:\drs_belsadex\tools".
                        Log.Write("フォルダコピー : " & d & " → " & gstrServerDrsDir & d.Replace(gstrAppPath, ""))
                        ' OnlyErrorDialogs lets the shell show error dialogs during the copy.
                        ' UICancelOption.DoNothing means a cancel in such a dialog raises no
                        ' exception.
                        My.Computer.FileSystem.CopyDirectory(
                            d, gstrServerDrsDir & d.Replace(gstrAppPath, ""),
                            Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs,
                            Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                    Catch ex As Exception
                        Log.Write("コピー失敗 : " & ex.Message & " " & d & " → " & gstrServerDrsDir & d.Replace(gstrAppPath, ""))
                    End Try
                Next

                ' Only top-level files are taken. Removing the source root leaves "\name", so
                ' "...\drs_belsadex\a.ini" goes to "<target>\a.ini" and is overwritten if present.
                Dim l_Fils() As String = Directory.GetFiles(gstrAppPath, "*.*", SearchOption.TopDirectoryOnly)
                For Each f As String In l_Fils
                    Log.Write("ファイルコピー : " & f & " → " & gstrServerDrsDir & f.Replace(gstrAppPath, ""))
                    File.Copy(f, gstrServerDrsDir & f.Replace(gstrAppPath, ""), True)
                Next
            End If

        Catch ex As Exception
            Log.Write(ex.Message)
        Finally
            Log.Write("----- ↑ drs_belsadex  -----")
        End Try

    End Sub
    ''' <summary>
    ''' Runs XMLWRITER3_1.SQL through sqlplus against the Oracle source named in XMLWriter's
    ''' DataFile.mdb. Every failed check jumps to exitSub, so later steps only run when all earlier
    ''' ones passed.
    ''' </summary>
    Private Sub ExecuteXMLWriter3SQL()

        Dim cmnFilePath As String
        Dim recFilePath As String
        Dim instlrXmlCopyfile As String
        Dim oryConnectstring As String

        Log.Write("")
        Log.Write("----- ↓ ExecuteXMLWriter3SQL  -----")
        ' A folder path for the marker file. When it is empty, the marker goes under gstrDrsDir
        ' instead.
        Dim lblCommonName As String = Trim(SystemIO.GetFiletblCommonName())
        ' The marker name includes INSTALLER_VERSION, so the script runs once per installer
        ' version in each marker location.
        instlrXmlCopyfile = "ExecuteXMLWriter3SQL" & InstallerXml.ReadInstallerXml("INSTALLER_VERSION") & ".log"

        Try
            ' A UseODBC value of 0 in win3\drs.ini skips the whole routine.
            If CInt(ToNumber(IniFile.ReadIni("dbman", "UseODBC", gstrDrsDir & "\win3\drs.ini"))) = 0 Then
                Log.Write("M16のためSKIP")
            Else
                ' このSUBはOracleのXMLWriter3のSQLを動かし、
                ' ▲XMLWriter(WinXmlwriter3.1)DataFile.mdb を更新するSUBです
                recFilePath = "C:\Program Files (x86)\XMLWriter\" & "XMLWriter.exe"

                ' The (x86) Program Files folder is checked first, then Program Files.
                If File.Exists(recFilePath) = False Then
                    recFilePath = "C:\Program Files\XMLWriter\" & "XMLWriter.exe"
                    If File.Exists(recFilePath) = False Then
                        Log.Write("XMLWriter.exe無しのためSKIP")
                        GoTo exitSub
                    End If
                End If

                Dim xmlWriterDB As String = Path.GetDirectoryName(recFilePath) & "\" & "DataFile.mdb"

                If File.Exists(xmlWriterDB) = False Then
                    Log.Write("DataFile.mdb無しのためSKIP")
                    GoTo exitSub
                End If

                cmnFilePath = gstrAppPath & "\" & "XMLWRITER3_1.SQL"

                If File.Exists(cmnFilePath) = False Then
                    Log.Write("XMLWRITER3_1.SQL無しのためSKIP")
                    GoTo exitSub
                Else
                    Log.Write("コピー : " & cmnFilePath & " → " & Path.GetDirectoryName(recFilePath) & "\" & "XMLWRITER3_1.SQL")
                    ' The script is copied next to XMLWriter.exe and to win3\$XMLWRITER3_1.SQL,
                    ' and only the win3 copy is appended to and run. Because the copy overwrites
                    ' each time, the EXIT line appended below does not pile up across runs.
                    File.Copy(cmnFilePath, Path.GetDirectoryName(recFilePath) & "\" & "XMLWRITER3_1.SQL", True)
                    Log.Write("コピー : " & cmnFilePath & " → " & gstrDrsDir & "\win3\$XMLWRITER3_1.SQL")
                    File.Copy(cmnFilePath, gstrDrsDir & "\win3\$XMLWRITER3_1.SQL", True)

                    cmnFilePath = gstrDrsDir & "\win3\$XMLWRITER3_1.SQL"

                    If File.Exists(cmnFilePath) = False Then
                        Log.Write("win3\$XMLWRITER3_1.SQL無しのためSKIP")
                        GoTo exitSub
                    End If
                End If

                ' Appends "EXIT;" in Shift_JIS so the sqlplus session ends when the script
                ' finishes. Without it, ReadToEnd below would not return.
                Using fw As New StreamWriter(cmnFilePath, True, System.Text.Encoding.GetEncoding("shift_jis")) 'True:追記 False:上書き
                    fw.WriteLine("EXIT;" & vbCrLf)
                    fw.Close()
                    fw.Dispose()
                End Using

                '実行ユーザーでログファイル作成済みか？
                If lblCommonName = "" Or Directory.Exists(lblCommonName) = True Then
                    If lblCommonName = "" Then
                        instlrXmlCopyfile = gstrDrsDir & "\" & instlrXmlCopyfile
                    Else
                        instlrXmlCopyfile = lblCommonName & "\" & instlrXmlCopyfile
                    End If
                    ' An existing marker means this version already ran here.
                    If File.Exists(instlrXmlCopyfile) = True Then
                        Log.Write("実行済みのためSKIP")
                        GoTo exitSub
                    End If
                Else
                    Log.Write("サーバ不明のためSKIP")
                    GoTo exitSub
                End If

                Dim packRdr As System.Data.OleDb.OleDbDataReader = Nothing
                Dim username As String = ""
                Dim password As String = ""
                Dim Database As String = ""


                'built in connections to specified Database(DataFile.mdb Start=======================
                Using connection As New System.Data.OleDb.OleDbConnection

                    'XMLWriter(WinXmlwriter3.1)DataFile.mdb
                    'データベース接続情報の取得
                    Dim connectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & """" & xmlWriterDB & """" & ";"
                    ' Jet 4.0 provider. The .mdb path is wrapped in double quotes inside the
                    ' connection string.
                    connection.ConnectionString = connectionString
                    'データベース接続
                    connection.Open()
                    'コマンドオブジェクト生成
                    Dim sqlCommand As System.Data.OleDb.OleDbCommand = connection.CreateCommand()
                    ' Only the first row of the 環境 table is read, taking its SrvName, UserName and
                    ' PassWord columns.
                    sqlCommand.CommandText = "select * from 環境"
                    '用意したSQL文を実行し、データセットへ格納
                    packRdr = sqlCommand.ExecuteReader()
                    If packRdr.Read() Then
                        'ログイン＋パスをセット
                        Database = packRdr("SrvName").ToString.Trim
                        username = packRdr("UserName").ToString.Trim
                        password = packRdr("PassWord").ToString.Trim
                    End If
                    packRdr.Close()
                    sqlCommand.Dispose()

                    ' If any of the three values is empty, the run is skipped. Leaving the Using
                    ' block with GoTo still disposes the connection.
                    If Database = "" Or username = "" Or password = "" Then
                        Log.Write("DataFile.mdb環境不明のためSKIP")
                        GoTo exitSub
                    End If

                    connection.Close()
                    connection.Dispose()

                End Using
                'built in connections to specified Database(DataFile.mdb End=======================

                If (Database & username & password).IndexOfAny("&|<>^""%; ".ToCharArray()) >= 0 Then
                    ' The three values go unquoted into an OLE DB connection string and a cmd.exe
                    ' command line. Any of & | < > ^ " % ; or a space in them skips the run.
                    Log.Write("DataFile.mdb環境不正のためSKIP")
                    GoTo exitSub
                End If

                'test connection to Oracle DB Start=================================================
                Using connection As New System.Data.OleDb.OleDbConnection

                    'Oracle接続テスト
                    oryConnectstring = "Provider=OraOLEDB.Oracle;Data Source=" & Database & ";User ID=" & username & ";PassWord=" & password
                    ' Only the logged copy has the password masked; the real connection string
                    ' carries it in clear.
                    Log.Write("oracle接続 : " & "Provider=OraOLEDB.Oracle;Data Source=" & Database & ";User ID=" & username & ";PassWord=********")
                    connection.ConnectionString = oryConnectstring
                    ' The connection is opened and closed only to test the credentials. A failure
                    ' skips the run before any marker is written.
                    Try
                        'データベース接続
                        connection.Open()
                        'データベース接続解除
                        connection.Close()
                    Catch ex As Exception
                        Log.Write("oracle接続失敗のためSKIP: " + ex.Message)
                        GoTo exitSub
                    End Try
                    connection.Dispose()

                End Using
                'test connection to Oracle DB End=================================================

                Try

                    ' The marker is written before sqlplus starts, overwriting any file of that
                    ' name, and holds the host name.
                    Using sw As New StreamWriter(instlrXmlCopyfile, False, System.Text.Encoding.GetEncoding("shift_jis")) 'True:追記 False:上書き
                        sw.WriteLine(System.Net.Dns.GetHostName)

                        sw.Close()
                    End Using
                    Log.Write("作成 : " & instlrXmlCopyfile & NowDateTime())

                    'Oracle稼働chk
                    Dim sqlplusProcess As System.Diagnostics.Process
                    Dim strOrasqlexec As String
                    ' "/c" makes cmd.exe run sqlplus and then exit. The "@" before the path makes
                    ' sqlplus run that script file.
                    strOrasqlexec = "/c sqlplus " & username & "/" & password & "@" & Database & " @" & cmnFilePath
                    Log.Write(">" & "  " & "/c sqlplus " & username & "/********@" & Database & " @" & cmnFilePath & "  -----  " & NowDateTime())
                    'cmd.exe情報設定
                    Dim startInfo As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo()
                    ' ComSpec gives the path of the command interpreter, normally cmd.exe.
                    startInfo.FileName = System.Environment.GetEnvironmentVariable("ComSpec")
                    startInfo.RedirectStandardError = True
                    startInfo.RedirectStandardInput = False
                    startInfo.RedirectStandardOutput = True
                    startInfo.UseShellExecute = False
                    startInfo.CreateNoWindow = True
                    startInfo.Arguments = strOrasqlexec

                    sqlplusProcess = System.Diagnostics.Process.Start(startInfo)
                    ' Standard error is read asynchronously so that a full error pipe cannot block
                    ' the process while standard output is read to the end.
                    sqlplusProcess.BeginErrorReadLine()
                    Application.DoEvents()
                    ' ReadToEnd blocks until sqlplus closes its output, which normally happens
                    ' when it exits after EXIT;.
                    Log.Write(sqlplusProcess.StandardOutput.ReadToEnd())
                    Log.Write("---------------------------------------------------------")


                Catch ex As Exception
                    Log.Write(ex.Message)
                    ' The marker is removed on failure so that a later run tries again. Errors
                    ' from the delete are ignored.
                    If File.Exists(instlrXmlCopyfile) = True Then
                        Try
                            File.Delete(instlrXmlCopyfile)
                        Catch ex2 As Exception
                        End Try
                    End If
                End Try
' Target of every skip. The Finally still writes the closing banner.
exitSub:
            End If
        Catch ex As Exception
            Log.Write(ex.Message)
        Finally
            Log.Write("----- ↑ ExecuteXMLWriter3SQL  -----")
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as setDalvoVia, for the single drug master switch shortcut,
    ''' without the retargeting pass.
    ''' </summary>
    Private Sub set薬剤マスタ切替Link()

        Log.Write("")
        Log.Write("  ----- ↓ ショートカットをメニューに追加  -----")

        Try
            Dim strBrainsKeyWord As String = "BRAINS20"
            Dim userName As String = System.Environment.UserName
            Dim AllUserFolderName As String = "C:\ProgramData\Microsoft\Windows\Start Menu\Programs"
            Dim BrainsFolderName As String = ""
            Dim oSver As String = SystemIO.getOSver()
            Log.Write("os = " & oSver)
            If (oSver <> "7") Then
                AllUserFolderName = Replace(AllUserFolderName, userName, "All Users")

                Dim di As DirectoryInfo = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.System))

                AllUserFolderName = di.Root.FullName & "Documents and Settings\All Users\スタート メニュー\プログラム"
            End If
            Log.Write("AllUserFolderName = " & AllUserFolderName)
            If System.IO.Directory.Exists(AllUserFolderName) = True Then
                Dim dirs() = System.IO.Directory.GetFileSystemEntries(AllUserFolderName, strBrainsKeyWord + "*")
                For Each d As String In dirs
                    If System.IO.Directory.Exists(d) = True Then
                        BrainsFolderName = d
                        Exit For
                    End If
                Next d
                Log.Write("BrainsFolderName = " & BrainsFolderName)

            End If

            ' A single fixed shortcut under gstrDrsDir\belsadex_tools\RunMasptch切替実行; no pass loop
            ' is used.
            Dim symbolLink As String = gstrDrsDir + "\belsadex_tools\RunMasptch切替実行\2021年10月薬剤マスタ切替実行.lnk"
            Log.Write("----- ↓ 2021年10月薬剤マスタ切替実行.lnk  -----")

            If System.IO.File.Exists(symbolLink) = False Then
                Log.Write("ファイルなし : " & symbolLink)
            Else
                ' With no menu folder found, neither the menu copy nor the desktop copy is made.
                If BrainsFolderName = "" Then
                Else
                    Dim DestDir As String = BrainsFolderName
                    If System.IO.File.Exists(DestDir & "\" & System.IO.Path.GetFileName(symbolLink)) = True Then
                        Log.Write("ファイルあり : " & DestDir & "\" & System.IO.Path.GetFileName(symbolLink))
                    Else
                        'ドライブの1バイト目
                        If MidB(gstrDrsDir.ToLower(), 1, 2) <> "c:" Then

                            Dim obj As IWshRuntimeLibrary.WshShellClass = New IWshRuntimeLibrary.WshShellClass()
                            Dim oldPath As String = ""
                            Dim Tshortcut As IWshRuntimeLibrary.WshShortcut

                            Tshortcut = obj.CreateShortcut(symbolLink)

                            oldPath = Tshortcut.TargetPath
                            ' Same lowercase drive replacement as in setDalvoVia, applied to both
                            ' the target path and the working directory.
                            Tshortcut.TargetPath = Replace(LCase(Tshortcut.TargetPath), "c:", MidB(gstrDrsDir.ToLower(), 1, 2))
                            Tshortcut.WorkingDirectory = Replace(LCase(Tshortcut.WorkingDirectory), "c:", MidB(gstrDrsDir.ToLower(), 1, 2))
                            Tshortcut.Save()

                            Log.Write("リンク先変更 : " & oldPath & " → " & Tshortcut.TargetPath)
                        End If

                        Try

                            System.IO.File.Copy(symbolLink, DestDir & "\" & System.IO.Path.GetFileName(symbolLink), True)
                            Log.Write("コピー : " & symbolLink & " → " & DestDir & "\" & System.IO.Path.GetFileName(symbolLink))

                        Catch ex As Exception
                            Log.Write("コピー失敗 : " & ex.Message & " " & symbolLink & " → " & DestDir & "\" & System.IO.Path.GetFileName(symbolLink))
                        End Try
                    End If

                    Log.Write("  ----- ↓ ショートカットをデスクトップに追加  -----")

                    'デスクトップ
                    DestDir = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

                    If System.IO.File.Exists(DestDir & "\" & System.IO.Path.GetFileName(symbolLink)) = True Then
                        Log.Write("ファイルあり : " & DestDir & "\" & System.IO.Path.GetFileName(symbolLink))
                    Else
                        Try

                            System.IO.File.Copy(symbolLink, DestDir & "\" & System.IO.Path.GetFileName(symbolLink), True)
                            Log.Write("コピー : " & symbolLink & " → " & DestDir & "\" & System.IO.Path.GetFileName(symbolLink))

                        Catch ex As Exception
                            Log.Write("コピー失敗 : " & ex.Message & " " & symbolLink & " → " & DestDir & "\" & System.IO.Path.GetFileName(symbolLink))
                        End Try
                    End If
                    Log.Write("  ----- ↑ ショートカットをデスクトップに追加  -----")
                End If
            End If
            Log.Write("----- ↑ 2021年10月薬剤マスタ切替実行.lnk  -----")
        Catch ex As Exception
            Log.Write(ex.Message)
        Finally
            Log.Write("  ----- ↑ ショートカットをメニューに追加  -----")
        End Try
    End Sub

    Private Sub copyServerDrs()

        Log.Write("")
        Log.Write("----- ↓ サーバDRSにコピーしたいファイル  -----")

        Try
            ' Source is the installer subfolder "サーバDRSにコピーしたいファイル"; the destination is
            ' gServerDrsDir as it is set elsewhere.
            Dim gstrAppPath As Object = CommonModule.gstrAppPath & "\" & "サーバDRSにコピーしたいファイル"
            Dim gstrServerDrsDir As String = gServerDrsDir

            ' The copy is recursive and overwrites only destination files older than their source.
            CopyDirectory(gstrAppPath, gstrServerDrsDir)

        Catch ex As Exception
            Log.Write(ex.Message)
        Finally
            Log.Write("----- ↑ サーバDRSにコピーしたいファイル  -----")
        End Try

    End Sub
    ''' <summary>
    ''' Copies a folder tree depth-first. Files are copied first, then each subfolder by recursion,
    ''' and existing files are overwritten only when the source is newer.
    ''' </summary>
    Private Sub CopyDirectory(sourceDirName As String, destDirName As String)
        If Not Directory.Exists(destDirName) Then
            Directory.CreateDirectory(destDirName)
            ' A newly created destination folder takes the source folder's attributes; an existing
            ' folder keeps its own.
            File.SetAttributes(destDirName, File.GetAttributes(sourceDirName))

        End If

        ' Adds a trailing separator so the file and folder names can be appended directly. For
        ' example, "X:\drs" becomes "X:\drs\".
        If destDirName(destDirName.Length - 1) <> Path.DirectorySeparatorChar Then
            destDirName = destDirName & Path.DirectorySeparatorChar
        End If

        For Each fileName As String In Directory.GetFiles(sourceDirName)
            Dim copyFile As Boolean = True
            Dim copyToPath As String
            copyToPath = destDirName & Path.GetFileName(fileName)

            If System.IO.File.Exists(copyToPath) Then
                ' ソースが新しいファイルかどうか調べる
                If System.IO.File.GetLastWriteTime(fileName) <= _
                System.IO.File.GetLastWriteTime(copyToPath) Then
                    copyFile = False
                End If
            End If

            If copyFile Then
                Log.Write("ファイルコピー : " & fileName & " → " & copyToPath)
                File.Copy(fileName, copyToPath, True)
            End If


        Next

        ''     Copy sub-folders.
        For Each dir As String In Directory.GetDirectories(sourceDirName)
            ' Each subfolder keeps its name under the destination and is created by the recursive
            ' call if absent.
            CopyDirectory(dir, destDirName & Path.GetFileName(dir))
        Next
    End Sub


End Module
