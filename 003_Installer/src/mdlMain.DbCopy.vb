' Runs a series of installer steps, most of them wrapped so that a failure is shown in a message
' box or written to the log instead of stopping the caller. Several steps read a numeric flag from
' the installer XML and then either call the matching SystemIO routine or log a SKIP line.
' ExecAddhojikoge2 first has ExecDBCOPY back up HOKNAME.DBF through ExecM16Uti32, which writes a
' script file and waits for M16UTI32.exe. It then runs a batch file and AddHojikoge2.exe and
' copies that tool's log into the installer log. Other routines back up a table over OLE DB,
' insert a missing A_HOKEN_NAME row using settings found in a TransHokenB2A installation, place
' shortcuts in a BRAINS folder of the all-users Start Menu, and delete dated DRS20* folders older
' than a cutoff, with paths taken from the shared globals gstrDrsDir, gstrBackupDir and
' gstrCdDrive.
Imports System.IO
Imports System.Runtime.InteropServices

Partial Module mdlMain


    ''' <summary>
    ''' 05-受給者因果関係レセコン判定結果ファイル作成処理
    ''' </summary>
    Private Sub ExexUpdateRecednCheckerxml()
        ' Runs only when the EXEC_UPDATE_RecednCheckerxml setting converts to 1 or more; a lower
        ' value logs a SKIP line instead. ShowMsg("") runs on both paths, and any exception is
        ' shown in a message box rather than passed up, so the calling sequence continues.
        Try
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_RecednCheckerxml")) >= 1 Then
                SystemIO.ExexUpdateRecednCheckerxml()
            Else
                Log.Write("EXEC_UPDATE_RecednCheckerxml = SKIP " & NowDateTime())
            End If
            Call ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExexUpdateRecednCheckerxml()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' 06-免許情報コピー処理
    ''' </summary>
    Private Sub ExexCopyeLorronixLicense()
        ' Uses the same gate as the previous step, keyed on EXEC_COPY_KEIYOLICENSE, and the work
        ' itself is SystemIO.ExexCopyeKeiyoLicense. A failure ends in a message box, not in an
        ' exception to the caller.
        Try
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_COPY_KEIYOLICENSE")) >= 1 Then
                SystemIO.ExexCopyeKeiyoLicense()
            Else
                Log.Write("EXEC_COPY_KEIYOLICENSE = SKIP " & NowDateTime())
            End If
            Call ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.EXEC_COPY_KEIYOLICENSE()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' 補助項目コード自動入力V2 転送処理
    ''' </summary>
    Private Sub ExecDBCOPY(ByVal strDbfFileName As String)
        Try
            ' The dbf subfolder of the backup directory must exist before the utility is asked to
            ' write its copy there.
            If Directory.Exists(gstrBackupDir & "\dbf") = False Then
                Call Directory.CreateDirectory(gstrBackupDir & "\dbf")
            End If

            Dim strBackupDBF As Object
            ' For example, a backup directory D:\bk and the file name HOKNAME.DBF give
            ' D:\bk\dbf\HOKNAME.DBF as the copy's destination.
            strBackupDBF = gstrBackupDir & "\dbf\" & strDbfFileName

            Call Log.Write("dbcpy : " & strBackupDBF & NowDateTime())

            Dim strCommand As String = ""
            strCommand = ""
            ' The name is lowercased before ".dbf" is removed, so an upper-case extension also
            ' matches: HOKNAME.DBF yields dbcpy_hokname.log in the backup directory, and each DBF
            ' file gets its own log.
            strCommand &= "setlog " & gstrBackupDir & "\dbcpy_" & LCase(strDbfFileName).Replace(".dbf", "") & ".log" & vbCrLf
            ' The source is passed as a bare file name, and ExecM16Uti32 starts the utility with
            ' win3 as its working directory.
            strCommand &= "dbcpy " & strDbfFileName & " " & strBackupDBF
            strCommand &= vbCrLf
            strCommand &= "exit"

            ' The returned process id is not used here, and errors inside ExecM16Uti32 are
            ' reported there, not raised to this method.
            Call ExecM16Uti32(strCommand)

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecDBCOPY()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the script to a fixed argument file under win3, runs M16UTI32.exe on it and blocks
    ''' until the utility exits. It returns the finished process's Id, or 0 when any step throws, in
    ''' which case a message box has already been shown. The argument file is overwritten on every
    ''' call.
    ''' </summary>
    Public Function ExecM16Uti32(ByVal strCommand As String) As Integer
        Dim idProcess As Integer = 0
        Try

            ' An exit line is appended to whatever the caller passed, so the script ends with exit
            ' even when the caller left it out.
            strCommand &= vbCrLf
            strCommand &= "exit"

            Dim strFileName As Object = gstrDrsDir & "\win3\$M16Argument.txt"
            Dim writer As StreamWriter
            ' The script is encoded in Shift-JIS, so Japanese characters in paths are written in
            ' that code page rather than in UTF-8.
            writer = New StreamWriter(CStr(strFileName), False, System.Text.Encoding.GetEncoding("shift_jis"))
            writer.Write(strCommand)

            '書き込むファイルが既に存在している場合は、上書きする
            writer.Close()

            Dim startInfo As ProcessStartInfo
            Dim proc As Process

            startInfo = New ProcessStartInfo()

            startInfo.FileName = gstrDrsDir & "\win3\M16UTI32.exe"
            ' The file path is wrapped in quotes so that a DRS directory containing spaces still
            ' reaches the utility as one argument after /e.
            startInfo.Arguments = " /e """ & strFileName & """"
            startInfo.CreateNoWindow = True
            startInfo.WorkingDirectory = gstrDrsDir & "\win3\"
            startInfo.WindowStyle = ProcessWindowStyle.Minimized

            '起動
            proc = Process.Start(startInfo)

            ' Waiting makes the call synchronous, so the utility has finished before callers such
            ' as ExecAddhojikoge2 move on to the next step.
            proc.WaitForExit()
            idProcess = proc.Id

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecDBCOPY()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
        Return idProcess
    End Function


    ''' <summary>
    ''' 補助項目コード自動入力V2 転送処理
    ''' </summary>
    Private Function ExecAddhojikoge2() As Boolean
        ' ret stays False unless every step through the log copy completes. The early SKIP path
        ' returns True because there is nothing to do.
        Dim ret As Boolean = False
        Try

            Dim DbmanDatabase As Integer = 0
            ' The [dbman] UseODBC value in drs.ini selects the branch. A value of 1 logs the step
            ' as skipped (oracle) and runs none of the transfer, and any other value runs the DBF
            ' backup, the batch file and the executable.
            DbmanDatabase = CInt(ToNumber(IniFile.ReadIni("dbman", "UseODBC", gstrDrsDir & "\win3\drs.ini")))

            If DbmanDatabase = 1 Then
                Call Log.Write("EXEC_ADDHOJIKOGE2 = SKIP (oracle)" & NowDateTime())
                Return True
            End If

            ' dbcopy実行
            Call ExecDBCOPY("HOKNAME.DBF")

            ' By this point HOKNAME.DBF has been copied to the backup dbf folder, before the batch
            ' file and the executable run.
            Dim strProcessPath As String = ""
            Dim strBatch As String = ""
            Dim strExe As String = ""
            Dim strLog As String = ""

            ' The batch path is relative (win3\AddHojikoge2.bat) and is handed to
            ' SystemIO.ExecBatFile, while the exe and log paths are absolute under gstrDrsDir.
            strBatch = "win3\" & "AddHojikoge2.bat"
            strExe = gstrDrsDir & "\win3\" & "AddHojikoge2.exe"
            strLog = gstrDrsDir & "\win3\" & "AddHojikoge2.log"


            ' 補助項目コード自動入力V2用 ファイルコピー(中身空)
            Call Log.Write("")
            ' START and END lines with timestamps surround the batch call, so its duration can be
            ' read from the installer log.
            Call Log.Write("BAT_ADDHOJIKOGE2_FILES = START " & NowDateTime())
            Call SystemIO.ExecBatFile(strBatch, "", 0)
            Call Log.Write("BAT_ADDHOJIKOGE2_FILES = END   " & NowDateTime())

            ' 本体実行
            Call Log.Write("EXEC_ADDHOJIKOGE2 = START " & NowDateTime())
            ' Process.Start with only a path starts the child in the current directory, so this
            ' makes win3 the working directory of AddHojikoge2.exe. The change applies to the
            ' whole installer process and is not undone afterwards.
            Call Directory.SetCurrentDirectory(gstrDrsDir & "\win3")
            Dim proc As System.Diagnostics.Process
            proc = System.Diagnostics.Process.Start(strExe)
            ' Blocks until the executable exits, so its log file is complete before it is read.
            proc.WaitForExit()

            ' Log出力
            If SystemIO.Exists(strLog, FolderOrFile.File) Then
                Dim strRead As String = ""

                ' The tool's log is read as Shift-JIS and appended whole to the installer log.
                ' When no log file exists, this part is skipped without a message.
                Dim sr As New System.IO.StreamReader(strLog, System.Text.Encoding.GetEncoding("Shift-JIS"))
                strRead = sr.ReadToEnd()
                sr.Close()

                Call Log.Write(strRead)
            End If
            Call Log.Write("EXEC_ADDHOJIKOGE2 = END   " & NowDateTime())

            ret = True
        Catch ex As Exception
            ' Any failure, including a missing executable, shows a message box and leaves ret
            ' False.
            comfn.MessageBoxShow(ex.Message, "Main.ExecAddhojikoge2()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
        Return ret
    End Function


    ''' <summary>
    ''' ファイルコピー
    ''' </summary>
    Private Sub ExecCopySystem()
        Try
            ' Unlike the other gated steps, this one requires the setting to equal exactly 1, so a
            ' value of 2 logs SKIP. The source folder is Files\system under gstrCdDrive.
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_COPY")) = 1 Then
                Call SystemIO.ExecCopyFileSystem(gstrCdDrive & "Files\system", "")
            Else
                Call Log.Write("EXEC_COPY = SKIP " & NowDateTime())
            End If
            Call ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.ExecCopy2()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' テーブルバックアップ
    ''' </summary>
    ''' <param name="strTableName">バックアップするテーブル名</param>
    ''' <remarks>OLEDB使用。</remarks>
    Public Sub backupTable(ByVal strTableName As String, Optional ByVal fix As String = "")
        ' A blank or whitespace-only name returns before any connection is created.
        If Trim(strTableName) = "" Then
            Exit Sub
        End If

        Dim BackUpTableName As Object
        ' For example, " A_HOKEN_NAME " with fix "2" becomes A_HOKEN_NAME_bak2, so fix lets
        ' callers keep several backups side by side.
        BackUpTableName = Trim(strTableName) & "_bak" & fix
        Dim OleDbCon As System.Data.OleDb.OleDbConnection = clsUpdateServer.CreateOraOleDbConnection()
        Dim strSQL As String = ""

        'テーブルの削除
        Try
            ' Dropping first lets the create below reuse the name. An error here, such as the
            ' backup table not existing yet, is caught without any log line.
            strSQL = "drop table " & BackUpTableName
            Dim OleDbCmd As System.Data.OleDb.OleDbCommand = OleDbCon.CreateCommand
            OleDbCmd.CommandText = strSQL
            OleDbCmd.ExecuteNonQuery()
            OleDbCmd.Dispose()
            Log.Write(strSQL)
        Catch ex As Exception

        End Try

        Try
            strSQL = ""
            ' A failed backup leaves no table; the error is logged, but the caller is not told.
            strSQL &= "create table " & BackUpTableName
            ' Create-as-select builds the new table from the source's columns and copies its rows
            ' in one statement.
            strSQL &= " as select * from " & Trim(strTableName)
            Dim OleDbCmd As System.Data.OleDb.OleDbCommand = OleDbCon.CreateCommand
            OleDbCmd.CommandText = strSQL
            OleDbCmd.ExecuteNonQuery()
            OleDbCmd.Dispose()
            Log.Write(strSQL)
        Catch ex As Exception
            Log.Write(ex.Message & " " & strSQL)
        End Try

        ' Both statements catch all their errors, so execution always reaches this close.
        OleDbCon.Close()
        OleDbCon.Dispose()
    End Sub


    ''' <summary>
    ''' Adds the row HO_SYURUI 108, HO_NUM 54 to A_HOKEN_NAME on the server recorded by a
    ''' TransHokenB2A installation, and only when no row with HO_SYURUI 108 is there yet. Every
    ''' early exit and every error ends the step without a message.
    ''' </summary>
    Private Sub UpdateA_HOKEN_NAME()

        'TransHokenB2Aがインストールされているか否か

        Dim oleDbCnn2 As New System.Data.OleDb.OleDbConnection()
        Try
            'Program Files\TransHokenB2A
            Dim strPath As String

            Dim Flg As Boolean = False

            strPath = "C:\Program Files\TransHokenB2A"
            ' The 64-bit Program Files folder is checked first and then the x86 one. When neither
            ' exists, the step ends.
            Flg = Directory.Exists(strPath)

            If Flg = False Then
                strPath = "C:\Program Files (x86)\TransHokenB2A"
                Flg = Directory.Exists(strPath)
            End If

            If Flg = False Then
                Exit Sub
            End If


            '存在する場合は -> INSERT 

            'DataFile.mdb参照
            strPath = strPath & "\DataFile.mdb"

            ' The installation's DataFile.mdb holds the server connection settings, so without it
            ' there is nothing to connect with.
            If File.Exists(strPath) = False Then
                Exit Sub
            End If

            Dim strCnn As String
            ' Jet 4.0 opens the .mdb file, and the path is quoted so that spaces in Program Files
            ' do not split it.
            strCnn = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                        "Data Source=""" & strPath & """;"

            oleDbCnn2.ConnectionString = strCnn
            oleDbCnn2.Open()

            Dim iReader As System.Data.OleDb.OleDbDataReader = Nothing
            Dim oleDbCom As System.Data.OleDb.OleDbCommand
            Dim strSQL As String = ""

            Dim UserName As String = ""
            Dim Password As String = ""
            Dim Tnsname As String = ""

            strSQL = ""
            strSQL = strSQL & " select *"
            strSQL = strSQL & "   from 環境"
            oleDbCom = oleDbCnn2.CreateCommand
            oleDbCom.CommandText = strSQL
            iReader = oleDbCom.ExecuteReader()
            ' Only the first row of the 環境 table is read. An empty table leaves all three values
            ' blank, and the step stops below.
            If iReader.Read = True Then

                Tnsname = (Trim(iReader("サーバー名").ToString))
                UserName = (Trim(iReader("ユーザー名").ToString))
                Password = (Trim(iReader("パスワード").ToString))
            End If
            iReader.Close()
            oleDbCom.Dispose()

            ' Server, user and password must all be non-blank before a server connection is tried.
            If Tnsname = "" Or UserName = "" Or Password = "" Then
                Exit Sub
            End If

            Flg = False


            Dim oleDbCnn3 As New System.Data.OleDb.OleDbConnection()
            ' The values read from the .mdb go directly into an OraOLEDB connection string, with
            ' Tnsname used as the data source.
            strCnn = "Provider=OraOLEDB.Oracle;" _
                        & "Data Source=" & Tnsname & ";" _
                        & "User ID=" & UserName & ";" _
                        & "PassWord=" & Password

            oleDbCnn3.ConnectionString = strCnn
            oleDbCnn3.Open()

            strSQL = ""
            strSQL = strSQL & " select *"
            strSQL = strSQL & "   from A_HOKEN_NAME"
            strSQL = strSQL & "  where HO_SYURUI = 108"
            oleDbCom = oleDbCnn3.CreateCommand
            oleDbCom.CommandText = strSQL
            iReader = oleDbCom.ExecuteReader()
            ' HasRows only tests whether a matching row exists; the rows themselves are not read.
            Flg = iReader.HasRows
            iReader.Close()
            oleDbCom.Dispose()

            ' The insert runs only when no HO_SYURUI 108 row was found, so running the installer
            ' again does not add a duplicate.
            If Flg = False Then
                strSQL = ""
                strSQL = strSQL & " insert into A_HOKEN_NAME"
                strSQL = strSQL & " (HO_SYURUI,HO_NUM,NAME) values (108,54,'難病特定疾患')"
                oleDbCom = oleDbCnn3.CreateCommand
                oleDbCom.CommandText = strSQL
                oleDbCom.ExecuteNonQuery()
                oleDbCom.Dispose()

                Call Log.Write("保険転送PG対応")
                ' The password is hidden by replacing the exact "PassWord=" text plus the password
                ' before the connection string is logged.
                Call Log.Write("  " & Replace(strCnn, "PassWord=" & Password, "PassWord=****"))
                Call Log.Write("  " & strSQL)
            End If

            oleDbCnn3.Close()
            oleDbCnn3.Dispose()

        Catch ex As Exception

        Finally
            ' Finally also runs on the early Exit Sub paths above, so the .mdb connection is
            ' disposed whichever way the method leaves.
            oleDbCnn2.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' GetuGamen.exeのショートカットをメニューに追加
    ''' </summary>
    Private Sub addShortCut1()

        Log.Write("")
        Log.Write("----- ↓ GetuGamen.exeのショートカットをメニューに追加  -----")

        ' The shortcut must already exist in win3. This method only retargets and copies it and
        ' never creates it from nothing.
        Dim ShortcutPath As String = gstrDrsDir & "\win3\新月末計算.lnk"

        If File.Exists(ShortcutPath) = False Then
            Log.Write("ファイルなし : " & ShortcutPath)
        Else

            Dim BRAINS As String = ""
            BRAINS = "BRAINS201604"

            Dim userName As String = ""
            userName = System.Environment.UserName

            Dim tmpBrainsPath As String = ""
            tmpBrainsPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Programs)

            ' When getOSver does not return "7", the target becomes the older all-users Start Menu
            ' path (スタート メニュー\プログラム) under the root of the System folder's drive. On "7" the
            ' ProgramData Start Menu path is used instead.
            If SystemIO.getOSver() <> "7" Then
                tmpBrainsPath = Replace(tmpBrainsPath, userName, "All Users")

                Dim di As New System.IO.DirectoryInfo( _
                    System.Environment.GetFolderPath( _
                    Environment.SpecialFolder.System))
                tmpBrainsPath = di.Root.FullName() & "Documents and Settings\All Users\スタート メニュー\プログラム"
            Else
                ' MidB(…, 1, 1) supplies the drive letter, so a per-user Programs path on C: gives
                ' C:\ProgramData\Microsoft\Windows\Start Menu\Programs.
                tmpBrainsPath = MidB(tmpBrainsPath, 1, 1) & ":\ProgramData\Microsoft\Windows\Start Menu\Programs"
            End If

            If Directory.Exists(tmpBrainsPath) = True Then

                Dim BrainsFolderName As String = ""
                ' Entries matching BRAINS201604* can be files or folders, and the first directory
                ' among them is taken. When none is found, BrainsFolderName stays blank and
                ' nothing is copied.
                For Each tmpFolderName As String In System.IO.Directory.GetFileSystemEntries( _
                                tmpBrainsPath, BRAINS & "*")
                    If Directory.Exists(tmpFolderName) Then
                        BrainsFolderName = tmpFolderName
                        Exit For
                    End If
                Next
                Log.Write("BrainsFolderName = " & BrainsFolderName)

                If BrainsFolderName <> "" Then

                    ' スタートメニューの参照先以下、ドキュメントフォルダ
                    Dim DocPath As String = BrainsFolderName & "\帳票"

                    ' ショートカットファイルの存在チェック
                    If File.Exists(DocPath & "\" & Path.GetFileName(ShortcutPath)) Then
                        Log.Write("ファイルあり : " & DocPath & "\" & Path.GetFileName(ShortcutPath))
                    Else

                        ' Retargeting happens only when the DRS directory is not c:\drs, compared
                        ' case-insensitively. The win3 shortcut itself is then loaded, changed and
                        ' saved in place before it is copied.
                        If gstrDrsDir.ToLower <> "c:\drs" Then
                            'ショートカットファイルが存在しない場合は作成
                            Dim objShortcut As IWshRuntimeLibrary.WshShortcut
                            objShortcut = CType(New IWshRuntimeLibrary.WshShell().CreateShortcut(ShortcutPath), IWshRuntimeLibrary.WshShortcut)
                            With objShortcut
                                Dim oldPath As String = .TargetPath
                                ' The whole path is lowercased before c:\drs is replaced, so the
                                ' match ignores case but the rest of the path ends up in lower
                                ' case. For example, with D:\DRS2 as the DRS directory,
                                ' C:\DRS\win3\GetuGamen.exe becomes D:\DRS2\win3\getugamen.exe.
                                .TargetPath = Replace(LCase(.TargetPath), "c:\drs", gstrDrsDir)
                                .WorkingDirectory = Replace(LCase(.WorkingDirectory), "c:\drs", gstrDrsDir)
                                .Save()
                                Log.Write("リンク先変更 : " & oldPath & " → " & .TargetPath)
                            End With
                        End If

                        Try
                            ' A failed copy, for example when the 帳票 subfolder does not exist, is
                            ' logged and not raised, and the method still writes its closing log
                            ' line.
                            System.IO.File.Copy(ShortcutPath, DocPath & "\" & Path.GetFileName(ShortcutPath), True)
                            Log.Write("コピー : " & ShortcutPath & " → " & DocPath & "\" & Path.GetFileName(ShortcutPath))
                        Catch ex As Exception
                            Log.Write("コピー失敗 : " & ex.Message & " " & ShortcutPath & " → " & DocPath & "\" & Path.GetFileName(ShortcutPath))
                        End Try

                    End If

                End If

            End If

        End If

        Log.Write("----- ↑ GetuGamen.exeのショートカットをメニューに追加  -----")

    End Sub


    ''' <summary>
    ''' 病院種類設定手順.pdfのショートカットをメニューに追加
    ''' </summary>
    Private Sub addShortCut2()

        Log.Write("")
        Log.Write("----- ↓ 病院種類設定手順.pdfのショートカットをメニューに追加  -----")

        ' Follows the same steps as the GetuGamen shortcut, except for the shortcut's name and the
        ' destination subfolder, which is ドキュメント instead of 帳票.
        Dim ShortcutPath As String = gstrDrsDir & "\win3\病院種類設定手順.lnk"

        If File.Exists(ShortcutPath) = False Then
            Log.Write("ファイルなし : " & ShortcutPath)
        Else

            Dim BRAINS As String = ""
            BRAINS = "BRAINS201604"

            Dim userName As String = ""
            userName = System.Environment.UserName

            Dim tmpBrainsPath As String = ""
            tmpBrainsPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Programs)

            If SystemIO.getOSver() <> "7" Then
                tmpBrainsPath = Replace(tmpBrainsPath, userName, "All Users")

                Dim di As New System.IO.DirectoryInfo( _
                    System.Environment.GetFolderPath( _
                    Environment.SpecialFolder.System))
                tmpBrainsPath = di.Root.FullName() & "Documents and Settings\All Users\スタート メニュー\プログラム"
            Else
                tmpBrainsPath = MidB(tmpBrainsPath, 1, 1) & ":\ProgramData\Microsoft\Windows\Start Menu\Programs"
            End If

            If Directory.Exists(tmpBrainsPath) = True Then

                Dim BrainsFolderName As String = ""
                For Each tmpFolderName As String In System.IO.Directory.GetFileSystemEntries( _
                                tmpBrainsPath, BRAINS & "*")
                    If Directory.Exists(tmpFolderName) Then
                        BrainsFolderName = tmpFolderName
                        Exit For
                    End If
                Next
                Log.Write("BrainsFolderName = " & BrainsFolderName)

                If BrainsFolderName <> "" Then

                    ' スタートメニューの参照先以下、ドキュメントフォルダ
                    Dim DocPath As String = BrainsFolderName & "\ドキュメント"

                    ' ショートカットファイルの存在チェック
                    If File.Exists(DocPath & "\" & Path.GetFileName(ShortcutPath)) Then
                        Log.Write("ファイルあり : " & DocPath & "\" & Path.GetFileName(ShortcutPath))
                    Else

                        If gstrDrsDir.ToLower <> "c:\drs" Then
                            'ショートカットファイルが存在しない場合は作成
                            Dim objShortcut As IWshRuntimeLibrary.WshShortcut
                            objShortcut = CType(New IWshRuntimeLibrary.WshShell().CreateShortcut(ShortcutPath), IWshRuntimeLibrary.WshShortcut)
                            With objShortcut
                                Dim oldPath As String = .TargetPath
                                .TargetPath = Replace(LCase(.TargetPath), "c:\drs", gstrDrsDir)
                                .WorkingDirectory = Replace(LCase(.WorkingDirectory), "c:\drs", gstrDrsDir)
                                .Save()
                                Log.Write("リンク先変更 : " & oldPath & " → " & .TargetPath)
                            End With
                        End If

                        Try
                            System.IO.File.Copy(ShortcutPath, DocPath & "\" & Path.GetFileName(ShortcutPath), True)
                            Log.Write("コピー : " & ShortcutPath & " → " & DocPath & "\" & Path.GetFileName(ShortcutPath))
                        Catch ex As Exception
                            Log.Write("コピー失敗 : " & ex.Message & " " & ShortcutPath & " → " & DocPath & "\" & Path.GetFileName(ShortcutPath))
                        End Try

                    End If

                End If

            End If

        End If

        Log.Write("----- ↑ 病院種類設定手順のショートカットをメニューに追加  -----")

    End Sub

    ''' <summary>
    ''' 改訂版：別表Ⅰ診療報酬明細書の「摘要」欄への記載事項等一覧（医科）.pdfのショートカットをメニューに追加
    ''' </summary>
    ''' <remarks>
    ''' 【当分の処理仕様】
    ''' PDFファイルは、環境construction\ドキュメントに格納されているので、ショートカットファイルを
    ''' 上記以下に作成する。
    ''' ショートカットファイル作成時の参照先は、C:\DRS\ドキュメント\改訂版：別表Ⅰ診療報酬明細書の「摘要」欄への記載事項等一覧　（医科）　.pdf
    ''' </remarks>
    Private Sub addShortCut3()

        Log.Write("")
        Log.Write("----- ↓ 改訂版：別表Ⅰ診療報酬明細書の「摘要」欄への記載事項等一覧（医科）.pdfのショートカットをメニューに追加  -----")

        ' Each missing prerequisite logs a reason and leaves through Exit Try, which still runs
        ' the Finally, so the closing log line is written on every path.
        Try

            'リンク先ファイルの存在チェック（現状は、日レセドキュメントフォルダにはなし）
            Dim LinkFilePath As String = gstrDrsDir & "\ドキュメント\改訂版：別表Ⅰ診療報酬明細書の「摘要」欄への記載事項等一覧　（医科）　.pdf"
            ' The shortcut's target must exist under gstrDrsDir\ドキュメント. Unlike the two methods
            ' above, this one builds a new shortcut rather than copying a prepared one.
            If File.Exists(LinkFilePath) = False Then
                Log.Write("ファイルなし : " & LinkFilePath)
                Exit Try
            End If

            ' ブレインズフォルダにあるドキュメントフォルダにショートカットファイルを作成
            Dim BRAINS As String = "BRAINS202204"

            Dim userName As String = ""
            userName = System.Environment.UserName

            Dim tmpBrainsPath As String = ""
            tmpBrainsPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Programs)

            If SystemIO.getOSver() <> "7" Then
                tmpBrainsPath = Replace(tmpBrainsPath, userName, "All Users")
                Dim di As New System.IO.DirectoryInfo(System.Environment.GetFolderPath(Environment.SpecialFolder.System))
                tmpBrainsPath = di.Root.FullName() & "Documents and Settings\All Users\スタート メニュー\プログラム"
            Else
                tmpBrainsPath = MidB(tmpBrainsPath, 1, 1) & ":\ProgramData\Microsoft\Windows\Start Menu\Programs"
            End If

            If Directory.Exists(tmpBrainsPath) = False Then
                Log.Write("スタートメニューのプログラムフォルダが見つかりませんでした : " & tmpBrainsPath)
                Exit Try
            End If

            ' ブレインズのフォルダを特定する
            Dim BrainsFolderName As String = ""
            ' This search uses the BRAINS202204 prefix, not BRAINS201604, and takes the first
            ' matching entry that is a directory.
            For Each tmpFolderName As String In System.IO.Directory.GetFileSystemEntries(tmpBrainsPath, BRAINS & "*")
                If Directory.Exists(tmpFolderName) Then
                    BrainsFolderName = tmpFolderName
                    Exit For
                End If
            Next
            If BrainsFolderName = "" Then
                Log.Write("BRAINS202204フォルダが見つかりませんでした。")
                Exit Try
            End If
            Log.Write("BrainsFolderName = " & BrainsFolderName)

            ' ブレインズフォルダのメニュー参照先を特定する
            Dim DocPath As String = BrainsFolderName & "\ドキュメント"
            ' The destination folder is checked before anything is written, so a missing ドキュメント
            ' folder is logged instead of causing an error when the shortcut is saved.
            If Directory.Exists(DocPath) = False Then
                Log.Write("フォルダ「" & DocPath & "」が見つかりませんでした。")
                Exit Try
            End If

            ' ショートカットファイル名をチェック
            Dim ShortcutPath As String = BrainsFolderName & "\ドキュメント\改訂版：別表Ⅰ診療報酬明細書の「摘要」欄への記載事項等一覧　（医科）　.lnk"
            ' An existing shortcut ends the step, so the old-file cleanup below runs only in the
            ' run that creates the new shortcut.
            If File.Exists(ShortcutPath) = True Then
                Log.Write("ファイルあり : " & ShortcutPath)
                Exit Try
            End If

            ' メニューにショートカットを作成する
            Dim objShell As New IWshRuntimeLibrary.WshShell()
            ' CreateShortcut gives an in-memory object for a path that does not exist yet, and
            ' nothing is written to disk until Save.
            Dim objShortcut As IWshRuntimeLibrary.IWshShortcut = CType(objShell.CreateShortcut(ShortcutPath), IWshRuntimeLibrary.IWshShortcut)
            objShortcut.TargetPath = LinkFilePath
            objShortcut.WorkingDirectory = Path.GetDirectoryName(LinkFilePath)
            objShortcut.Save()
            ' The COM shortcut object is released as soon as it has been saved.
            Marshal.ReleaseComObject(objShortcut)

            ' 旧ファイルを削除
            Dim DeleteFilePath As String = gstrDrsDir & "\ドキュメント\別表1　診療報酬明細書の「摘要」欄.pdf"
            ' After the new shortcut is made, the older PDF in the DRS ドキュメント folder and its menu
            ' shortcut are removed. Each deletion is tried on its own, and a failure is only
            ' logged.
            If File.Exists(DeleteFilePath) = False Then
                Log.Write("ファイルなし : " & DeleteFilePath)
            Else
                Try
                    Log.Write("削除 : " & DeleteFilePath)
                    File.Delete(DeleteFilePath)
                Catch ex As Exception
                    Log.Write(ex.Message)
                End Try
            End If
            DeleteFilePath = BrainsFolderName & "\ドキュメント\別表1　診療報酬明細書の「摘要」欄.pdf.lnk"
            If File.Exists(DeleteFilePath) = False Then
                Log.Write("ファイルなし : " & DeleteFilePath)
            Else
                Try
                    Log.Write("削除 : " & DeleteFilePath)
                    File.Delete(DeleteFilePath)
                Catch ex As Exception
                    Log.Write(ex.Message)
                End Try
            End If

        Catch ex As Exception
            Log.Write(ex.Message)
        Finally
            Log.Write("----- ↑ 改訂版：別表Ⅰ診療報酬明細書の「摘要」欄への記載事項等一覧（医科）.pdfのショートカットをメニューに追加  -----")
        End Try

    End Sub

    Private Sub ExexDeleteDrsFiles()
        Try
            ' Uses the same gate as the other flag-driven steps, keyed on EXEC_DELETE_DRS_FILES
            ' with a threshold of 1, and the work itself is done by SystemIO.ExexDeleteDrsFiles.
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_DELETE_DRS_FILES")) >= 1 Then
                SystemIO.ExexDeleteDrsFiles()
            Else
                Log.Write("EXEC_DELETE_DRS_FILES = SKIP " & NowDateTime())
            End If

            Call ShowMsg("")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Main.EXEC_DELETE_DRS_FILES()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub


    ''' <summary>
    ''' 古いバックアップフォルダー(現状183日以前)を削除
    ''' </summary>
    Private Sub deleteOldBackupDir()
        Try
            Dim borderdtstr As String = ""
            Dim borderdtprev As Double = 0

            Dim tmpVersion() As String
            ' INSTALLER_VERSION is expected to begin with a six-digit year and month before the
            ' first underscore.
            tmpVersion = InstallerXml.ReadInstallerXml("INSTALLER_VERSION").Split("_"c)
            If Not tmpVersion Is Nothing Then
                Try
                    ' Multiplying by 100 and adding 1 gives the first day of that month: 202304
                    ' becomes 20230401, which the "0000/00/00" format renders as 2023/04/01 for
                    ' DateTime.Parse. A version shorter than six characters, or one that is not a
                    ' date, throws here, is logged and leaves borderdtstr empty.
                    borderdtprev = ToNumber(tmpVersion(0).Substring(0, 6)) * 100 + 1
                    Dim borderdt As DateTime = DateTime.Parse(borderdtprev.ToString("0000/00/00"))
                    borderdtstr = borderdt.ToString("yyyy/MM/dd")
                Catch ex As Exception
                    Call Log.Write(ex.Message)
                End Try
            End If


            ' With no cutoff date, no folder is examined or deleted.
            If borderdtstr <> "" Then
                ' C:DRSドライブの場合
                ' The drive is the folder that holds the DRS folder (C:\ for C:\DRS), the paths on Mono
                ' having no drive letter.
                Dim drc As String() = Directory.GetDirectories(Path.GetDirectoryName(gstrDrsDir), "DRS20*", SearchOption.TopDirectoryOnly)
                ' Only direct subfolders of the DRS directory's parent whose names match DRS20*
                ' are candidates.
                For Each drcStrFullPath As String In drc
                    ' フルパス名後半の日付から削除判定
                    Dim ckeckcd() As String
                    ckeckcd = drcStrFullPath.Split("_"c)

                    If Not ckeckcd Is Nothing Then
                        ' For example, C:\DRS20230915_1200 splits to C:\DRS20230915, whose folder name
                        ' is stripped to 20230915.
                        Dim ckdt As Double = ToNumber(Path.GetFileName(ckeckcd(0)).ToLower.Replace("drs", ""))
                        ' The cutoff is six months before the start of the version's month. With
                        ' 2023/04/01 it is 20221001, so DRS20220915_1200 is deleted, and
                        ' DRS20221001_0800 is kept because the test is strictly less than. A name
                        ' that converts to 0 is never deleted.
                        If ckdt <> 0 AndAlso ckdt < ToNumber(DateTime.Parse(borderdtstr).AddMonths(-6).ToString("yyyyMMdd")) Then
                            Call SystemIO.DeleteDirectory(drcStrFullPath)
                        End If
                    End If

                Next
            End If
        Catch ex As Exception
            ' Any failure ends the sweep with a log line, and folders already deleted stay
            ' deleted.
            Log.Write(ex.Message)
        End Try

    End Sub


End Module
