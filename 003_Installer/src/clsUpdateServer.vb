' Backs up the dBase tables and index files on the server, then rebuilds them by filling in and
' running configured batch scripts, gated by a marker file that records a finished update.
' UpdateServer confirms with the user unless auto-run is on, then picks a path from the drs.ini
' UseODBC flag and the EXEC_UPDATE_SERVER setting. In the M16 path, ExecuteM16Update calls
' M16CreateOldDbf once for each of five tables. M16CreateOldDbf gets a generation number from
' M16GetNumber and reports failure through mblnOldDbfFailed. The marker file is written last and
' holds the host name; IsServer and later runs read it.
Imports System.IO
Imports System.Data.OleDb
Imports System.Text

Partial Public Class clsUpdateServer
    ''' <summary>
    ''' Generation numbers written by M16GetNumber, one per target name. The first three are Shared,
    ''' so every instance sees the last value written; the other four belong to the instance.
    ''' </summary>
    Public Shared gintNumberKumast As Integer
    Public Shared gintNumberKusuri As Integer
    Public Shared gintNumberLogic As Integer
    Public gintNumberKumexya As Integer
    Public gintNumberKumex As Integer
    Public gintNumberKusexya As Integer
    Public gintNumberKusex As Integer
    'チェック用配列(旧)
    Private mudtKusuriOld() As CompanyStaff
    '更新用配列(新)
    Private mudtKusuriNew() As CompanyStaff
    Private mudtKusuriCom() As udtKusuriCom
    ''' <summary>
    ''' Set by the catch in M16CreateOldDbf and read by ExecuteM16Update after all five old-DBF
    ''' calls. It is reset before those calls because the field outlives a single run on the same
    ''' instance.
    ''' </summary>
    Private mblnOldDbfFailed As Boolean

    Public Tran As OleDbTransaction  ' Oracle用
    Public blnTran As Boolean        ' Oracle用

    Public gstrCreateTableNameKU_MAST As String = ""
    Public gstrCreateTableNameKUSURI As String = ""
    Public gstrCreateTableNameLOGIC As String = ""
    Public bstrMODIFYTABLE As String = ""

    Public gstrSqlPlus As String = ""
    Public SqlLoaderPath As String = ""

    ''' <summary>
    ''' Returns True only when the named file under gstrDrsDir has no run of three backslashes and
    ''' no non-blank marker file exists. If reading the file throws, the catch shows the message and
    ''' Result stays at its default False.
    ''' </summary>
    Public Function IsServer(strTarget As String) As Boolean
        Dim Result As Boolean
        Try
            Dim sr As New StreamReader(gstrDrsDir & "\" & strTarget)
            Dim strBuf As String = sr.ReadToEnd
            sr.Close()
            ' VB string literals have no escapes, so this looks for three literal backslash
            ' characters in the file text.
            If InStr(strBuf, "\\\") > 0 Then
                Result = False
            Else
                Result = True
            End If
            If Result Then
                Dim strFileName As String = ""
                ' The marker is looked for in the folder returned by GetFiletblCommonName when
                ' that is non-empty, otherwise directly under gstrDrsDir.
                Dim strUpdateFile As String = SystemIO.GetFiletblCommonName()
                If strUpdateFile <> "" Then
                    strFileName = strUpdateFile & "\" & InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")
                Else
                    strFileName = gstrDrsDir & "\" & InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")
                End If
                ' With a blank marker name the path is only a folder plus a trailing backslash, so
                ' the existence test is skipped and Result stays True.
                If Trim(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")) <> "" Then
                    If SystemIO.Exists(strFileName, FolderOrFile.File) Then
                        Result = False
                    End If
                End If
            End If
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemIO.IsServer()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
        Return Result
    End Function

    Public Sub UpdateServer()
        Try
            ' Either auto flag skips the Yes/No prompt; otherwise a No answer ends the update
            ' before any configuration is read.
            If gblnAutoExecuteDBUpdate Or gblnAutoExecuteDBUpdateOption Then
                Log.Write("UPDATE_SERVER = Yes (Auto)" & NowDateTime())
            Else
                If MessageBox.Show("Serverの更新を開始しますか？", My.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.No Then
                    Log.Write("UPDATE_SERVER = SKIP （Answer = No）" & NowDateTime())
                    Exit Sub
                End If
            End If
            ' UseODBC=1 sends EXEC_UPDATE_SERVER 1 or 2 to the ODBC routines. Any other value
            ' sends 1 to ExecuteM16Update and 2 to writing only the marker. Other setting values
            ' do nothing.
            If IniFile.ReadIni("dbman", "UseODBC", gstrDrsDir + "\win3\drs.ini") = "1" Then
                '　ODBC接続の場合
                If ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER")) = 1 Then
                    RunServerUpdate()
                ElseIf ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER")) = 2 Then
                    ExecuteServerUpdate()
                End If
            Else
                If ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER")) = 1 Then
                    ExecuteM16Update()
                ElseIf ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER")) = 2 Then
                    ' In mode 2 without ODBC the tables are not rebuilt; only the marker is
                    ' written (overwritten if present), so IsServer and ExecuteM16Update then
                    ' treat the update as done.
                    Dim strUpdateServerCheckFile As String = gstrDrsDir & "\" & InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")
                    If Trim(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")) <> "" Then
                        Using sw As New StreamWriter(strUpdateServerCheckFile, False, Encoding.GetEncoding("shift_jis"))
                            sw.WriteLine(System.Net.Dns.GetHostName)
                            sw.Close()
                        End Using
                        Log.Write("作成 : " & strUpdateServerCheckFile & NowDateTime())
                    End If
                    Log.Write("UPDATE_SERVER = SKIP （M16でKU_MASTE入替え済みなので）" & NowDateTime())
                End If
            End If
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "UpdateServer()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    'Oracleへ接続
    Public Shared Function CreateOraOleDbConnection() As OleDbConnection
        ' Builds an OraOLEDB connection from the [dbman] keys in drs.ini. The connection is
        ' returned even when Open fails, after the message is shown, so callers get a closed
        ' connection in that case.
        Dim cnnOracle As New OleDbConnection
        ' データソース名の取得
        Dim strDrsIniPath As String = gstrDrsDir & "\win3\drs.ini"
        Dim strOraProvider As Object = IniFile.ReadIni("dbman", "OdbcDrv", strDrsIniPath)
        Dim strOraDBUser As Object = IniFile.ReadIni("dbman", "OdbcUID", strDrsIniPath)
        Dim strOraDBPass As Object = IniFile.ReadIni("dbman", "OdbcPass", strDrsIniPath)

        ' The OdbcDrv value is used as the Oracle Data Source, not as a provider name.
        cnnOracle.ConnectionString = "Provider=OraOLEDB.Oracle;Data Source=" + strOraProvider + ";User ID=" + strOraDBUser + ";PassWord=" + strOraDBPass
        Try
            cnnOracle.Open()
        Catch ex As Exception
            comfn.MessageBoxShow("Oracleに接続できませんでした。" & ex.Message, "CreateOraOleDbConnection()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
        Return cnnOracle
    End Function

    Public Sub ExecuteM16Update()
        Try
            ' Zero, or a value ToNumber maps below 1, skips the whole update.
            If Not ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER")) >= 1 Then
                Log.Write("EXEC_UPDATE_SERVER = SKIP" & NowDateTime())
                Exit Sub
            End If

            Dim strUpdateServerCheckFile As String = gstrDrsDir & "\" & InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")
            If Trim(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")) <> "" Then
                ' An existing marker means a finished earlier run. Auto mode always skips, and the
                ' manual prompt defaults to No (Button2), so pressing Enter also skips.
                If SystemIO.Exists(strUpdateServerCheckFile, FolderOrFile.File) Then
                    If gblnAutoExecute Then
                        Log.Write("EXEC_UPDATE_SERVER = AUTO SKIP （更新済みのため）" & NowDateTime())
                        Exit Sub
                    Else
                        If MessageBox.Show("更新は既に完了しています。再度、更新を開始しますか？", My.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                            Log.Write("EXEC_UPDATE_SERVER = SKIP （更新済みのため）" & NowDateTime())
                            Exit Sub
                        End If
                    End If
                End If
            End If

            Log.Write("")
            Log.Write("---------------------------------------------------------------------------------")
            Log.Write("")
            Log.Write("    サーバー更新処理開始  EXEC_UPDATE_SERVER = START  " & NowDateTime())
            Log.Write("")


            'ディレクトリ削除
            M16DeleteBackupFolder()

            '旧世代DBF作成
            Log.Write("")
            Log.Write("**********************************************************")
            Log.Write("")
            Log.Write("  旧世代DBF作成                                        ")
            Log.Write("")
            Log.Write("**********************************************************")
            ' All five targets are attempted even if an early one fails; the flag is checked only
            ' after the last call, and any failure stops the update before new DBFs are built.
            mblnOldDbfFailed = False
            M16CreateOldDbf("ku_mast", False)
            M16CreateOldDbf("kusuri", False)
            M16CreateOldDbf("logic", False)
            M16CreateOldDbf("kum_ex", False)
            M16CreateOldDbf("kus_ex", False)
            If mblnOldDbfFailed Then
                Log.Write("EXEC_UPDATE_SERVER = STOP （旧世代DBF作成エラー）" & NowDateTime())
                Exit Sub
            End If

            '新世代DBF作成
            Log.Write("**********************************************************")
            Log.Write("")
            Log.Write("  新世代DBF作成                                        ")
            Log.Write("")
            Log.Write("**********************************************************")
            M16CreateNewDbf("ku_mast", False)
            M16CreateNewDbf("logic", False)
            M16CreateNewDbf("kum_ex", False)
            M16CreateNewDbf("kus_ex", False)

            '有効期限更新
            Log.Write("**********************************************************")
            Log.Write("")
            Log.Write("  有効期限更新                                         ")
            Log.Write("")
            Log.Write("**********************************************************")
            M16UpdateKigen("ku_mast", False)
            M16UpdateKigen("logic", False)
            M16UpdateKigen("kusuri", False)
            M16UpdateKigen("kum_ex", False)
            M16UpdateKigen("kus_ex", False)
            M16UpdateKigen("new_kusuri", False)
            M16UpdateKigen("new_kum_ex", False)
            M16UpdateKigen("new_kus_ex", False)

            'KUSURI.DBFの更新
            Log.Write("**********************************************************")
            Log.Write("")
            Log.Write("  KUSURI.DBFの更新                                             ")
            Log.Write("")
            Log.Write("**********************************************************")
            UpdateTen(False)

            ' M16CreateOldDbf catches and shows its own errors and then returns normally. A
            ' failure there is recorded and ends the update before the later steps and this marker write.
            If Trim(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")) <> "" Then
                ' Written only after every step has returned. Its presence makes the next
                ' ExecuteM16Update call skip or ask, and makes IsServer return False.
                Using sw As New StreamWriter(strUpdateServerCheckFile, False, Encoding.GetEncoding("shift_jis"))
                    sw.WriteLine(System.Net.Dns.GetHostName)
                    sw.Close()
                End Using
                Log.Write("作成 : " & strUpdateServerCheckFile & NowDateTime())
            End If

            Log.Write("")
            Log.Write("    サーバー更新処理終了  EXEC_UPDATE_SERVER = END  " & NowDateTime())
            Log.Write("")
            Log.Write("---------------------------------------------------------------------------------")

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "M16()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Scans the server dbf folder for .DBF files named as the target plus a one- or two-digit
    ''' suffix. It returns the highest suffix plus one, stores it in the matching number field, and
    ''' uses 0 when exactly one file matched.
    ''' </summary>
    Public Function M16GetNumber(strTarget As String, Optional isOra As Boolean = False) As Integer
        Dim Result As Integer
        Try
            Dim lvntArray() As String = Directory.GetFiles(gServerDrsDir + "\" + "dbf")
            Dim lvnnoCount As Integer = 0
            Dim lvnintWork1 As Integer
            Dim lvnintWork2 As Integer
            For Each strWork1 As String In lvntArray
                ' Case-insensitive substring match plus a .DBF ending. Names such as "kum_exya"
                ' also contain "kum_ex", so the exact stem comparison below does the final
                ' filtering.
                If InStr(UCase(Path.GetFileName(strWork1)), UCase(strTarget)) <> 0 And Right(UCase(Path.GetFileName(strWork1)), 4) = ".DBF" Then
                    ' Any parse failure for one file is swallowed and that file is simply not
                    ' counted.
                    Try
                        Dim strWork2 = Path.GetFileNameWithoutExtension(strWork1)
                        ' Positions are taken from the first "." in the full path. Example: for
                        ' kusuri12.DBF the character two before is "1", non-zero, so "12" is
                        ' parsed and the stem becomes "kusuri". A zero there means a single-digit
                        ' suffix: logic05 yields 5 with stem "logic0", which does not match
                        ' "logic".
                        If ToNumber(Mid(strWork1, InStr(strWork1, ".") - 2, 1)) = 0 Then
                            If IsNumeric(Mid(strWork1, InStr(strWork1, ".") - 1, 1)) Then
                                lvnintWork1 = Integer.Parse(Mid(strWork1, InStr(strWork1, ".") - 1, 1))
                                strWork2 = strWork2.Substring(0, strWork2.Length - 1)
                            End If
                        Else
                            lvnintWork1 = Integer.Parse(Mid(strWork1, InStr(strWork1, ".") - 2, 2))
                            strWork2 = strWork2.Substring(0, strWork2.Length - 2)
                        End If
                        If strWork2.ToLower = strTarget.ToLower Then
                            lvnnoCount = lvnnoCount + 1
                            If lvnintWork2 <= lvnintWork1 Then lvnintWork2 = lvnintWork1
                        End If
                    Catch
                    End Try
                End If
            Next
            ' Example: kusuri10.DBF and kusuri11.DBF give a count of 2 and a maximum of 11, so the
            ' result is 12. With no match the result is 1.
            lvnintWork2 = lvnintWork2 + 1
            ' Exactly one matching file resets the number to 0, whatever its suffix was.
            If lvnnoCount = 1 Then
                lvnintWork2 = 0
            End If
            ' Compared case-sensitively, so a target in another case is returned but not stored in
            ' any field.
            Select Case strTarget
                Case "ku_mast"
                    gintNumberKumast = lvnintWork2
                Case "kusuri"
                    gintNumberKusuri = lvnintWork2
                Case "logic"
                    gintNumberLogic = lvnintWork2
                Case "kum_exya"
                    gintNumberKumexya = lvnintWork2
                Case "kum_ex"
                    gintNumberKumex = lvnintWork2
                Case "kus_exya"
                    gintNumberKusexya = lvnintWork2
                Case "kus_ex"
                    gintNumberKusex = lvnintWork2
            End Select
            Result = lvnintWork2
        Catch ex As Exception
            ' On an unexpected error the caption names M16CreateOldDbf and the function returns 0.
            comfn.MessageBoxShow(ex.Message, "M16CreateOldDbf()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Copies the target's DBF and NDX files into two backup folders, then fills in the
    ''' placeholders of the target's configured script and runs it. Any exception is shown and
    ''' recorded in mblnOldDbfFailed instead of being rethrown.
    ''' </summary>
    Public Sub M16CreateOldDbf(strTarget As String, Optional isOra As Boolean = False)
        Try
            Dim strTyokouDirOld As String = gstrDrsDir
            If isOra Then
                strTyokouDirOld = gServerDrsDir
            End If
            ' The number always comes from a scan of gServerDrsDir, even when isOra is False and
            ' the files are read from gstrDrsDir.
            Dim intNumberOld As Integer = M16GetNumber(strTarget, isOra)

            Dim strBackupDir As String = ""      ' バックアップ先
            Dim strBackupFile() As String = Nothing     ' バックアップファイル
            Dim strCopyFile As String = ""       ' コピー先
            ' Matched after lowercasing. An unrecognised target leaves the list Nothing, so the
            ' For Each throws and the catch marks the run as failed.
            Select Case strTarget.ToLower()
                Case "ku_mast"
                    ReDim Preserve strBackupFile(0 To 5)
                    strBackupFile(0) = "KU_MASTE.DBF"
                    strBackupFile(1) = "KUMIDCOD.NDX"
                    strBackupFile(2) = "KUMIDYOM.NDX"
                    strBackupFile(3) = "KUMYOMI.NDX"
                    strBackupFile(4) = "KUMKCODE.NDX"
                    strBackupFile(5) = "KUMMKUBU.NDX"
                Case "kusuri"
                    ReDim Preserve strBackupFile(0 To 7)
                    strBackupFile(0) = "KUSURI.DBF"
                    strBackupFile(1) = "KUTABA.NDX"
                    strBackupFile(2) = "KU_IDCOD.NDX"
                    strBackupFile(3) = "KU_IDYOM.NDX"
                    strBackupFile(4) = "KU_YOMI.NDX"
                    strBackupFile(5) = "KU_KCODE.NDX"
                    strBackupFile(6) = "KU_DCODE.NDX"
                    strBackupFile(7) = "KU_MKUBU.NDX"
                Case "logic"
                    ReDim Preserve strBackupFile(0 To 2)
                    strBackupFile(0) = "LOGIC.DBF"
                    strBackupFile(1) = "LOGIC.NDX"
                    strBackupFile(2) = "TABANE.NDX"
                Case "kum_exya"
                    ReDim Preserve strBackupFile(0 To 1)
                    strBackupFile(0) = "KUM_EXYA.DBF"
                    strBackupFile(1) = "KUM_EXYA.NDX"
                Case "kum_ex"
                    ReDim Preserve strBackupFile(0 To 1)
                    strBackupFile(0) = "KUM_EX.DBF"
                    strBackupFile(1) = "KUM_EX.NDX"
                Case "kus_exya"
                    ReDim Preserve strBackupFile(0 To 1)
                    strBackupFile(0) = "KUS_EXYA.DBF"
                    strBackupFile(1) = "KUS_EXYA.NDX"
                Case "kus_ex"
                    ReDim Preserve strBackupFile(0 To 1)
                    strBackupFile(0) = "KUS_EX.DBF"
                    strBackupFile(1) = "KUS_EX.NDX"
            End Select

            For Each Target As String In strBackupFile
                ' Each file is copied from the same source into two folders: one under the working
                ' dbf folder and one under gstrBackupDir. Both use the DBF_BACKUP_DIR subfolder
                ' and a "0_更新前" leaf.
                strBackupDir = strTyokouDirOld & "\dbf\" & InstallerXml.ReadInstallerXml("DBF_BACKUP_DIR") & "\0_更新前"
                If Not SystemIO.Exists(strBackupDir, FolderOrFile.Folder) Then
                    Directory.CreateDirectory(strBackupDir)
                End If
                Dim strSourceFile As String = strTyokouDirOld & "\dbf\" & Target
                strCopyFile = strBackupDir & "\" & Target
                SystemIO.FileCopy(strSourceFile, strCopyFile, "退避", False)

                strBackupDir = gstrBackupDir & "\dbf\" & InstallerXml.ReadInstallerXml("DBF_BACKUP_DIR") & "\0_更新前"
                If Not SystemIO.Exists(strBackupDir, FolderOrFile.Folder) Then
                    Directory.CreateDirectory(strBackupDir)
                End If
                strCopyFile = strBackupDir & "\" & Target
                SystemIO.FileCopy(strSourceFile, strCopyFile, "退避", False)

                ' Grows the shared list by one slot per file and records only the gstrBackupDir
                ' copy path.
                If gCopyDBUpdateFiles Is Nothing Then
                    ReDim Preserve gCopyDBUpdateFiles(0 To 0)
                Else
                    ReDim Preserve gCopyDBUpdateFiles(0 To gCopyDBUpdateFiles.Length)
                End If
                gCopyDBUpdateFiles(gCopyDBUpdateFiles.Length - 1) = strCopyFile
            Next

            Dim strPrg As String = gstrCdDrive & "\"
            ' Unlike the list above, this match is case-sensitive. For an unmatched target, strPrg
            ' stays the CD drive root.
            Select Case strTarget
                Case "ku_mast"
                    strPrg = strPrg & InstallerXml.ReadInstallerXml("DBCPY_ARGUMENTS_KUMAST")
                Case "kusuri"
                    strPrg = strPrg & InstallerXml.ReadInstallerXml("DBCPY_ARGUMENTS_KUSURI")
                Case "logic"
                    strPrg = strPrg & InstallerXml.ReadInstallerXml("DBCPY_ARGUMENTS_LOGIC")
                Case "kum_exya"
                    strPrg = strPrg & InstallerXml.ReadInstallerXml("DBCPY_ARGUMENTS_KUMEXYA")
                Case "kum_ex"
                    strPrg = strPrg & InstallerXml.ReadInstallerXml("DBCPY_ARGUMENTS_KUMEX")
                Case "kus_exya"
                    strPrg = strPrg & InstallerXml.ReadInstallerXml("DBCPY_ARGUMENTS_KUSEXYA")
                Case "kus_ex"
                    strPrg = strPrg & InstallerXml.ReadInstallerXml("DBCPY_ARGUMENTS_KUSEX")
            End Select
            ' The script is copied into the local win3 folder, rewritten there, and run from
            ' there, so the source on the CD is never changed.
            Dim strTargetFile As String = gstrDrsDir & "\win3\" & System.IO.Path.GetFileName(strPrg)
            Dim strWorkFile As String = Path.GetFileName(strTargetFile)
            SystemIO.FileCopy(strPrg, strTargetFile, "", True)
            Dim sr As New StreamReader(strTargetFile, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Dim strBuf As String = sr.ReadToEnd
            sr.Close()
            ' Replacements run in this order, so text inserted for "#" is itself scanned for "%".
            ' Example: with generation 12, every "?" in the script becomes "12".
            strBuf = strBuf.Replace("?", intNumberOld.ToString)
            strBuf = strBuf.Replace("#", gstrDrsDir & "\exe")
            strBuf = strBuf.Replace("%", strTyokouDirOld & "\dbf")
            Dim sw As New StreamWriter(strTargetFile, False, Encoding.GetEncoding("shift_jis"))
            sw.Write(strBuf)
            sw.Close()
            Log.Write("置換 : " & "?" & " → " & intNumberOld.ToString)
            ' The script is named relative to win3, not by its full path.
            SystemIO.ExecBatFile("win3\" & Path.GetFileName(strTargetFile), "", 0)
        Catch ex As Exception
            ' Reaching this catch is the only way the flag is set, so a target whose script runs
            ' without an exception counts as success.
            mblnOldDbfFailed = True
            comfn.MessageBoxShow(ex.Message, "M16CreateOldDbf()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

End Class
