' Runs the server-side database update in one fixed order: it back-ups the current Oracle tables,
' builds the old-generation and new-generation tables from SQL*Plus and loader scripts, restarts
' DBMAN32, then updates each generation's expiry, the points and the recno values. OraGetNumber
' works out the next generation number per master and stores it in gintNumberKumast,
' gintNumberKusuri and gintNumberLogic. OraCreateOldDbf calls it and OraUpdateKigen later reads
' those globals, so the expiry step must follow the old-generation step. A marker file written at
' the start keeps a finished update from running twice. file.tbl is edited for the duration of the
' run and restored afterwards.
Imports System.Data.OleDb
Imports System.IO
Imports System.Text

Partial Public Class clsUpdateServer

    ''' <summary>
    ''' サーバー更新を実行する
    ''' </summary>
    Public Sub RunServerUpdate()
        Dim strCheckFile As String = ""
        Try

            ' A missing or non-numeric setting is assumed to convert below 1, so the whole server
            ' update is skipped. Only values of 1 or more run it.
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER")) < 1 Then
                Log.Write("EXEC_UPDATE_SERVER = SKIP" & NowDateTime()) : Exit Sub
            End If

            Dim strConnectionString As String
            Dim strFullPathAndFileName As String

            Dim strBuf As String
            ' The ODBC user and password in DRS.ini are rewritten in upper case before any
            ' database work. The password is masked in the log while the user name is logged as
            ' written.
            strBuf = IniFile.ReadIni("dbman", "OdbcUID", gstrDrsDir & "\win3\DRS.ini")
            IniFile.WriteIni("dbman", "OdbcUID", UCase(strBuf), gstrDrsDir & "\win3\DRS.ini")
            Log.Write(String.Format("置換： OdbcUID = {0}", UCase(strBuf)))
            strBuf = IniFile.ReadIni("dbman", "OdbcPass", gstrDrsDir & "\win3\DRS.ini")
            IniFile.WriteIni("dbman", "OdbcPass", UCase(strBuf), gstrDrsDir & "\win3\DRS.ini")
            Log.Write("置換： OdbcPass = ********")
            strConnectionString = ""
            strFullPathAndFileName = ""

            ' The marker goes into the directory returned here. When it is empty, the marker goes
            ' under gstrDrsDir instead, so clients sharing that directory see the same marker.
            strConnectionString = SystemIO.GetFiletblCommonName()
            Log.Write("")
            Log.Write("server drs : " & strConnectionString)
            Log.Write("")
            If strConnectionString <> "" Then
                strFullPathAndFileName = strConnectionString & "\" & InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")
            Else
                strFullPathAndFileName = gstrDrsDir & "\" & InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")
            End If

            ' An empty EXEC_UPDATE_SERVER_CHECK_FILE setting turns off both the already-updated
            ' check and the marker creation, so the update then runs on every start.
            If Trim(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")) <> "" Then
                If SystemIO.Exists(strFullPathAndFileName, FolderOrFile.File) = True Then
                    ' An existing marker means another run finished the update. Automatic runs
                    ' skip without a dialog; interactive runs tell the user that the client update
                    ' follows.
                    If gblnAutoExecute = True Then
                        Log.Write("EXEC_UPDATE_SERVER = AUTO SKIP （更新済みのため）" & NowDateTime()) : Exit Sub
                    Else
                        MessageBox.Show("サーバーの更新は完了していますので、クライアントの更新を開始します。", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Log.Write("EXEC_UPDATE_SERVER = SKIP （更新済みのため）" & NowDateTime()) : Exit Sub
                    End If
                End If
            End If

            Log.Write("")
            Log.Write("---------------------------------------------------------------------------------")
            Log.Write("")

            Log.Write("    サーバー更新処理開始  EXEC_UPDATE_SERVER = START  " & NowDateTime())

            Log.Write("")

            ' The marker holds this host's name and is written before any table work. A run that
            ' stops after this point removes it again, so the next start runs the update.
            If Trim(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")) <> "" Then
            Using sw As New StreamWriter(strFullPathAndFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
                'ファイルへ書き込む
                sw.WriteLine(System.Net.Dns.GetHostName())
                sw.Close()
            End Using
            ' strCheckFile is set only after the marker exists. The outer Finally therefore
            ' deletes only a marker this run created, and a failure before this line leaves any
            ' existing file alone.
            strCheckFile = strFullPathAndFileName

            Log.Write("作成 : " & strFullPathAndFileName & NowDateTime())
            End If

            ' Stale backup tables are dropped before OraCreateOldDbf creates new ones and adds
            ' their names to gCopyDBUpdateTables.
            OraDropBackupTable()

            Dim strFileTbl As String = gstrDrsDir & "\win3\file.tbl"
            Dim strFileTblBak As String = gstrDrsDir & "\win3\file.tbl.bak"

            Dim blnBXExist As Boolean = False
            Dim strBuff As String = ""

            ' Every line containing "#define \drs\dbf\logic1" is dropped, case-insensitively, so
            ' logic1 and logic15 lines alike are cut. All other lines are rebuilt with CRLF
            ' endings.
            Using sr As New StreamReader(strFileTbl, System.Text.Encoding.GetEncoding("shift_jis"))
                While sr.Peek() > -1
                    Dim l As String = sr.ReadLine()
                    If l.ToLower.Contains("#define \drs\dbf\logic1") Then
                        blnBXExist = True
                        Log.Write("file.tblより一旦切り取り：　#define \drs\dbf\logic15.dbf")
                    Else
                        strBuff += l + vbCrLf
                    End If
                End While
            End Using

            ' file.tbl is rewritten only when a line was actually cut. The trimmed text is saved
            ' only after the backup copy is confirmed, so the restore in the inner Finally always
            ' has the full original to copy back.
            If blnBXExist Then
                Log.Write("退避：" & strFileTbl & " → " & strFileTblBak)
                File.Copy(strFileTbl, strFileTblBak, True)
                If File.Exists(strFileTblBak) Then
                    Log.Write("切り取った状態で保存：" & strFileTbl)
                    Using sw As New StreamWriter(strFileTbl, False, System.Text.Encoding.GetEncoding("shift_jis"))
                        sw.Write(strBuff)
                    End Using
                End If
            End If

            Try
            ' kus_ex.dbf is checked once, before any table is built, and that result decides for
            ' both the old and the new generation whether kus_ex is processed.
            Dim blnKusExExist As Boolean = (System.IO.File.Exists(gServerDrsDir & "\dbf\kus_ex.dbf"))

            'サーバー サーバーDBF作成
            Log.Write("**********************************************************")
            Log.Write("")
            Log.Write("    旧世代DBF作成")
            Log.Write("")
            Log.Write("**********************************************************")
            ' The flag is cleared here and set by OraCreateOldDbf's error handler. One failed
            ' backup or old-generation build then stops the run before any new-generation table is
            ' built.
            mblnOldDbfFailed = False
            OraCreateOldDbf("ku_mast")
            OraCreateOldDbf("kusuri")
            OraCreateOldDbf("logic")
            M16CreateOldDbf("kum_ex", True)
            If blnKusExExist Then
                M16CreateOldDbf("kus_ex", True)
            End If
            If mblnOldDbfFailed Then
                Log.Write("EXEC_UPDATE_SERVER = STOP （旧世代DBF作成エラー）" & NowDateTime())
                ' Leaving here still runs the inner Finally, which restores file.tbl. strCheckFile
                ' is still set, so the outer Finally deletes the marker and the next start retries
                ' the update.
                Exit Sub
            End If

            Log.Write("**********************************************************")
            Log.Write("")
            Log.Write("    新世代DBF作成")
            Log.Write("")
            Log.Write("**********************************************************")
            ' Only ku_mast, logic and kusuri reach OraCreateNewDbf from here. Of these, only
            ' ku_mast and logic get the loader, copy and index steps.
            OraCreateNewDbf("ku_mast")
            OraCreateNewDbf("logic")
            OraCreateNewDbf("kusuri")
            M16CreateNewDbf("kum_ex", True)
            If blnKusExExist Then
                M16CreateNewDbf("kus_ex", True)
            End If

            'DBMANを終了し在庫のファイルを開放する
            Log.Write(gstrDrsDir & "\win3\DBMAN32.exe /M")
            ' DBMAN32 is ended so it lets go of the stock files. The loop polls every 3 seconds
            ' for at most 100 rounds, about 300 seconds, and then goes on even if the process is
            ' still running.
            CommonModule.clsSystemDiagnostics.ProcessEnd("DBMAN32.EXE")
            Dim i As Integer = 0
            Dim prc As Process = Nothing

            While CommonModule.clsSystemDiagnostics.GetProcessesByName("DBMAN32.EXE", prc)
                System.Threading.Thread.Sleep(3000)
                i += 1
                If i >= 100 Then
                    Exit While
                End If
            End While

            ' An old dbg.txt is deleted first, so the wait loop below can only match text written
            ' by the DBMAN32 started next. A failed delete is ignored.
            If SystemIO.Exists(gstrDrsDir & "\win3\dbg.txt", FolderOrFile.File) = True Then
                Try
                    System.IO.File.Delete(gstrDrsDir & "\win3\dbg.txt")
                Catch ex As Exception

                End Try
            End If

            '在庫を起動
            Directory.SetCurrentDirectory(gstrDrsDir & "\win3")
            ' The working directory is set to win3 first, so DBMAN32 starts with that folder as
            ' its current directory.
            System.Diagnostics.Process.Start(gstrDrsDir & "\win3\DBMAN32.exe", " /M ")

            'ログファイル書き込み待機
            Dim x As Integer = 0
            Dim dbgTxtPath As String = gstrDrsDir & "\win3\dbg.txt"

            ' Polls every 3 seconds, at most 100 times (about 300 seconds), until dbg.txt contains
            ' "dbman32.exe:". A read that fails, for example while the file is still being
            ' written, counts as empty text and the polling goes on.
            While x < 100
                If SystemIO.Exists(dbgTxtPath, FolderOrFile.File) Then
                    Dim strDbgTxtBuf As String = ""

                    Try
                        Using sr As New StreamReader(dbgTxtPath, Encoding.GetEncoding("Shift-JIS"))

                            strDbgTxtBuf = sr.ReadToEnd
                            sr.Close()
                            sr.Dispose()
                        End Using

                    Catch ex As Exception
                    End Try

                    If strDbgTxtBuf.ToLower.IndexOf("dbman32.exe:") >= 0 Then
                        Exit While
                    End If
                End If

                System.Threading.Thread.Sleep(3000)
                x += 1
            End While

            'ファイルを全て閉じきるまで待機した後さらに10秒待つ
            System.Threading.Thread.Sleep(10000)

            ' DBMAN32 is ended again after the extra 10-second wait. The expiry scripts below then
            ' run without it holding the files.
            CommonModule.clsSystemDiagnostics.ProcessEnd("DBMAN32.EXE")

            Log.Write("")
            Log.Write("**********************************************************")
            Log.Write("")
            Log.Write("  世代の有効期限を更新")
            Log.Write("")
            Log.Write("**********************************************************")

            ' The current-generation calls rely on the generation numbers that OraGetNumber stored
            ' during the old-generation step. kus_ex is updated here whether or not kus_ex.dbf
            ' existed.
            OraUpdateKigen("ku_mast")
            OraUpdateKigen("logic")
            OraUpdateKigen("kusuri")
            M16UpdateKigen("kum_ex", True)
            M16UpdateKigen("kus_ex", True)

            ' new_kusuri is run from its script as written, with no generation number put in. Its
            ' KU_ZORO check is handled inside OraUpdateKigen.
            OraUpdateKigen("new_kusuri")
            M16UpdateKigen("new_kum_ex", True)
            M16UpdateKigen("new_kus_ex", True)

            Log.Write("**********************************************************")
            Log.Write("")
            Log.Write("  点数更新                                                                       ")
            Log.Write("")
            Log.Write("**********************************************************")

            'サーバーのみ
            UpdateTen(True)

            Log.Write("**********************************************************")
            Log.Write("")
            Log.Write("  recno振り直し                                                                  ")
            Log.Write("")
            Log.Write("**********************************************************")

            'サーバーのみ
            OraUpdateRecnoKusuri()

            'サーバーのみ
            OraUpdateRecnoNewKusuri()

            Finally
            ' Restoring needs both the cut and the backup, and also runs when a later step ends
            ' this method with an exception.
            If blnBXExist AndAlso File.Exists(strFileTblBak) Then
                Log.Write("元に戻す：" & strFileTblBak & " → " & strFileTbl)
                File.Copy(strFileTblBak, strFileTbl, True)
            End If
            End Try
            ' Clearing the path on a complete run keeps the marker on disk, so later starts see
            ' the update as finished and skip it.
            strCheckFile = ""

            Log.Write("")
            Log.Write("    サーバー更新処理終了  EXEC_UPDATE_SERVER = END  " & NowDateTime())
            Log.Write("")
            Log.Write("---------------------------------------------------------------------------------")

        Catch ex As Exception
            ' The called steps catch and show their own errors. Only failures in this method's own
            ' file and process handling end the run here, and the marker is then removed.
            comfn.MessageBoxShow(ex.Message, "Ora()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        Finally
            ' Reached after a complete run (path already cleared), after the early stop, and after
            ' an exception. The marker is deleted in the last two cases only.
            If strCheckFile <> "" AndAlso File.Exists(strCheckFile) Then
                File.Delete(strCheckFile)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' KUMAST KUSURI LOGICの最大世代番号取得
    ''' </summary>
    ''' <param name="strTarget">KU_MAST LOGIC KUSURI</param>
    ''' <returns>最大世代番号</returns>
    Public Shared Function OraGetNumber(ByVal strTarget As String) As Integer
        ' Each query keeps only tables named <prefix><n>_DBF with a one- or two-digit n. It strips
        ' the prefix and _DBF, takes the highest number and adds 1. For example, KUSURI1_DBF and
        ' KUSURI2_DBF give MAX 2, so 3 is returned and stored in gintNumberKusuri.
        Try
            Dim intReturn As Integer
            Using oleDbConnection As OleDbConnection = CreateOraOleDbConnection()
            Dim strSql As String = ""

            Select Case strTarget
                Case "kusuri"
                    strSql = ""
                    strSql += "SELECT MAX(TO_NUMBER(REPLACE(REPLACE(TABLE_NAME, 'KUSURI', ''),'_DBF',''))) MAXNO "
                    strSql += "FROM USER_TABLES "
                    strSql += "WHERE UPPER(TABLE_NAME) LIKE 'KUSURI%' "
                    strSql += "AND UPPER(TABLE_NAME) LIKE '%_DBF' "
                    strSql += "AND UPPER(TABLE_NAME) <> 'KUSURI_DBF' "
                    ' KUSURI plus _DBF is 10 characters, so lengths 11 to 12 allow one or two
                    ' digits. The exact KUSURI_DBF is excluded, because TO_NUMBER of an empty
                    ' remainder would not give a generation.
                    strSql += "AND LENGTH(TABLE_NAME) >= 11 "
                    strSql += "AND LENGTH(TABLE_NAME) <= 12 "
                Case "ku_mast"
                    strSql = ""
                    strSql += "SELECT MAX(TO_NUMBER(REPLACE(REPLACE(TABLE_NAME, 'KU_MAST', ''),'_DBF',''))) MAXNO "
                    strSql += "FROM USER_TABLES "
                    strSql += "WHERE UPPER(TABLE_NAME) LIKE 'KU_MAST%' "
                    strSql += "AND UPPER(TABLE_NAME) LIKE '%_DBF' "
                    ' KU_MASTE_DBF is 12 characters and would pass the length test, so the
                    ' KU_MASTE prefix is excluded by name. KU_MAST plus _DBF is 11 characters, so
                    ' 12 to 13 means one or two digits.
                    strSql += "AND UPPER(TABLE_NAME) NOT LIKE 'KU_MASTE%' "
                    strSql += "AND LENGTH(TABLE_NAME) >= 12 "
                    strSql += "AND LENGTH(TABLE_NAME) <= 13 "
                Case "logic"
                    strSql = ""
                    strSql += "SELECT MAX(TO_NUMBER(REPLACE(REPLACE(TABLE_NAME, 'LOGIC', ''),'_DBF',''))) MAXNO "
                    strSql += "FROM USER_TABLES "
                    strSql += "WHERE UPPER(TABLE_NAME) LIKE 'LOGIC%' "
                    strSql += "AND UPPER(TABLE_NAME) LIKE '%_DBF' "
                    strSql += "AND UPPER(TABLE_NAME) <> 'LOGIC_DBF' "
                    ' LOGIC plus _DBF is 9 characters, so lengths 10 to 11 mean one or two digits.
                    strSql += "AND LENGTH(TABLE_NAME) >= 10 "
                    strSql += "AND LENGTH(TABLE_NAME) <= 11 "
            End Select

            Using oleDbCommand As OleDbCommand = oleDbConnection.CreateCommand()
            oleDbCommand.CommandText = strSql
            Using oleDbDataReader As OleDbDataReader = oleDbCommand.ExecuteReader()
            oleDbDataReader.Read()
            ' With no generation table, MAX gives NULL, which counts as 0 so generation 1
            ' follows.
            If IsDBNull(oleDbDataReader("MAXNO")) Then
                intReturn = 0
            Else
                intReturn = CInt(oleDbDataReader("MAXNO"))
            End If
            oleDbDataReader.Close()
            End Using
            oleDbCommand.Dispose()
            End Using
            oleDbConnection.Close()
            oleDbConnection.Dispose()
            End Using

            ' The stored and returned value is the next free generation, one above the highest
            ' existing one.
            intReturn += 1

            ' These globals are read later by OraUpdateKigen, which puts the same number into the
            ' expiry scripts.
            Select Case strTarget
                Case "ku_mast"
                    gintNumberKumast = intReturn
                Case "kusuri"
                    gintNumberKusuri = intReturn
                Case "logic"
                    gintNumberLogic = intReturn
            End Select

            Return intReturn

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "OraGetNumber()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Function


    ''' <summary>
    ''' サーバー MASTDBF作成
    ''' </summary>
    Public Sub OraCreateOldDbf(ByVal strTarget As String)
        Try

            ' The number is fetched before the backup and the build, so it describes the tables as
            ' they were before this run.
            Dim intTargetNumber As Integer = OraGetNumber(strTarget)

            Dim strFilePath As String

            ' From here on strTarget holds the current table name, and the second Select Case
            ' below matches these table names rather than the lower-case keys.
            Select Case strTarget
                Case "kusuri"
                    strTarget = "KUSURI_DBF"
                Case "ku_mast"
                    strTarget = "KU_MASTE_DBF"
                Case "logic"
                    strTarget = "LOGIC_DBF"
            End Select

            ' The backup name carries the installer version, for example
            ' BACKUP<version>_KUSURI_DBF. The script drops it first, so a rerun with the same
            ' version creates the copy again.
            Dim strTable As String = "BACKUP" & InstallerXml.ReadInstallerXml("INSTALLER_VERSION") & "_" & strTarget
            Dim strSql As String = ""
            Dim strCopyTo As String
            Dim strBuf As String


            strSql += " SET ECHO ON;" + vbCrLf
            strSql += " drop table " & strTable & ";" & vbCrLf
            strSql += " create table " & strTable & " as select * from " & strTarget & ";" + vbCrLf
            strSql += " SET ECHO OFF;"

            Log.Write("退避 : " & strTarget & " → " & strTable)

            ' The script is written under the name BackupTable_<table>.sql and run through
            ' OraExecSqlPlus2.
            OraExecSqlPlus2("BackupTable_" & strTarget & ".sql", strSql)

            If gCopyDBUpdateTables Is Nothing Then
                ' The array grows by one slot per backup table, keeping earlier names, and the new
                ' name goes into the last slot.
                ReDim Preserve gCopyDBUpdateTables(0)
            Else
                ReDim Preserve gCopyDBUpdateTables(gCopyDBUpdateTables.Length)
            End If
            gCopyDBUpdateTables(gCopyDBUpdateTables.Length - 1) = strTable

            ' The script source comes from the installer medium, at a path read from the installer
            ' XML per table. It is copied into win3 so it can be edited before it runs.
            strFilePath = gstrCdDrive & "\"
            Select Case strTarget
                Case "KU_MASTE_DBF"
                    strFilePath += InstallerXml.ReadInstallerXml("ORA_DBCPY_ARGUMENTS_KUMAST")
                Case "KUSURI_DBF"
                    strFilePath += InstallerXml.ReadInstallerXml("ORA_DBCPY_ARGUMENTS_KUSURI")
                Case "LOGIC_DBF"
                    strFilePath += InstallerXml.ReadInstallerXml("ORA_DBCPY_ARGUMENTS_LOGIC")
            End Select

            strCopyTo = gstrDrsDir & "\win3\" & Path.GetFileName(strFilePath)
            SystemIO.FileCopy(strFilePath, strCopyTo, "", True) 'XMLに再度集約、一日に複数回コードレス修正する可能性があるため

            'copy先のファイルの数字 "?"を置換
            Dim objIni As New StreamReader(strCopyTo, System.Text.Encoding.GetEncoding("Shift-JIS"))
            strBuf = objIni.ReadToEnd()
            objIni.Close()

            ' Every "?" in the copied script becomes the generation number. With intTargetNumber
            ' 3, each ? becomes 3, including any ? the script uses for another purpose.
            strBuf = strBuf.Replace("?", intTargetNumber.ToString)
            Dim objSw As New StreamWriter(strCopyTo, False, System.Text.Encoding.GetEncoding("shift_jis"))
            objSw.Write(strBuf)
            objSw.Close()
            Log.Write("置換 : " & "?" & " → " & intTargetNumber.ToString)

            OraExecSqlPlus2(strCopyTo, "")

        Catch ex As Exception
            ' The flag tells RunServerUpdate to stop before the new-generation build. Any error in
            ' the backup, copy or script step sets it.
            mblnOldDbfFailed = True
            comfn.MessageBoxShow(ex.Message, "OraCreateOldDbf()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' サーバー 新MASTDBF作成　KumastLogicKusuriIndex含
    ''' </summary>
    Public Sub OraCreateNewDbf(ByVal strTarget As String)
        Try

            Dim strFilePath As String = gstrCdDrive & "\"

            Select Case strTarget
                Case "ku_mast"
                    ' The main masters take their script path from the installer XML. The _ex and
                    ' _exya variants use fixed paths under server\dbf on the medium.
                    strFilePath += InstallerXml.ReadInstallerXml("ORA_BUILD_NEW_KUMAST")
                Case "kusuri"
                    strFilePath += InstallerXml.ReadInstallerXml("ORA_BUILD_NEW_KUSURI")
                Case "logic"
                    strFilePath += InstallerXml.ReadInstallerXml("ORA_BUILD_NEW_LOGIC")
                Case "kum_exya"
                    strFilePath = gstrCdDrive & "\server\dbf\ora_build_new_kum_exya.sql"
                Case "kus_ex"
                    strFilePath = gstrCdDrive & "\server\dbf\ora_build_new_kus_ex.sql"
                Case "kus_exya"
                    strFilePath = gstrCdDrive & "\server\dbf\ora_build_new_kus_exya.sql"
            End Select

            If strFilePath <> "" Then
                Dim copyto As String = gstrDrsDir & "\win3\" & Path.GetFileName(strFilePath)

                SystemIO.FileCopy(strFilePath, copyto, "", True)

                ' The build script is copied into win3 first and then run from there.
                OraExecSqlPlus2(copyto, "")

                Select Case strTarget
                    Case "kusuri"
                    Case "ku_mast", "logic", "kum_exya"
                        ' The data copy and the index creation run only when OraExecSqlLoader
                        ' returns an empty string. kusuri stops after the build script.
                        If OraExecSqlLoader(strTarget, "", "") = "" Then

                            Dim strBuf As String = ""
                            Dim strDbcpySrc As String = ""
                            Dim strDbcpySrcFile As String = ""
                            Dim strDbcpySrcVbs As String
                            Select Case strTarget
                                Case "ku_mast"
                                    strDbcpySrc = gstrDrsDir & "\dbf\KU_MASTE.DBF"
                                    strDbcpySrcFile = "KU_MASTE.DBF"
                                Case "logic"
                                    strDbcpySrc = gstrDrsDir & "\dbf\LOGIC.DBF"
                                    strDbcpySrcFile = "LOGIC.DBF"
                            End Select

                            strBuf = ""
                            ' A command file is written holding setlog, dbcpy and exit. The local
                            ' DBF is copied under its own file name, and ExecM16Uti32 receives
                            ' only the file name of this command file.
                            strBuf += "setlog " & gstrDrsDir & "\win3\$dbcopy_" & strDbcpySrcFile & ".log" & vbCrLf
                            strBuf += "dbcpy " & strDbcpySrc & " " & strDbcpySrcFile & vbCrLf
                            strBuf += "exit"
                            strDbcpySrcVbs = gstrDrsDir & "\win3\$dbcopy_" & strDbcpySrcFile & ".txt"
                            Dim objDC_Sw As New StreamWriter(strDbcpySrcVbs, False, System.Text.Encoding.GetEncoding("shift_jis"))
                            objDC_Sw.Write(strBuf)
                            objDC_Sw.Close()
                            SystemIO.ExecM16Uti32(Path.GetFileName(strDbcpySrcVbs))

                            Select Case strTarget
                                Case "ku_mast"
                                    strBuf = ""
                                    strBuf += "set echo on" & vbCrLf
                                    ' The primary key on RECNO is added after the data copy, and
                                    ' each unique index ends with RECNO. Rows with equal key
                                    ' columns therefore stay distinct. All indexes go into
                                    ' IDX_TBLSP.
                                    strBuf += "ALTER TABLE KU_MASTE_DBF ADD CONSTRAINT KU_MASTE_DBF_RECNO PRIMARY KEY (RECNO) USING INDEX TABLESPACE IDX_TBLSP;" & vbCrLf
                                    strBuf += "CREATE UNIQUE INDEX KUMIDCOD_NDX ON KU_MASTE_DBF (KU_ID0B1,KU_NCODE0I2,KU_SEQ0B1,RECNO)" & vbTab & "TABLESPACE IDX_TBLSP;" & vbCrLf
                                    strBuf += "CREATE UNIQUE INDEX KUMIDYOM_NDX ON KU_MASTE_DBF (KU_ID0B1,KU_YOMI0Y3,KU_NCODE0I2,RECNO) TABLESPACE IDX_TBLSP;" & vbCrLf
                                    strBuf += "CREATE UNIQUE INDEX KUMYOMI_NDX  ON KU_MASTE_DBF (KU_YOMI0Y3,KU_NCODE0I2,RECNO) TABLESPACE IDX_TBLSP;" & vbCrLf
                                    strBuf += "CREATE UNIQUE INDEX KUMKCODE_NDX ON KU_MASTE_DBF (KU_KCODE0C12,KU_NCODE0I2,RECNO) TABLESPACE IDX_TBLSP;" & vbCrLf
                                    strBuf += "CREATE UNIQUE INDEX KUMMKUBU_NDX ON KU_MASTE_DBF (KU_MKUBUN0C15,KU_NCODE0I2,RECNO) TABLESPACE IDX_TBLSP;" & vbCrLf
                                    strBuf += "set echo off"
                                    OraExecSqlPlus2(strTarget & "_CREATE_INDEX.sql", strBuf)

                                Case "logic"
                                    strBuf = ""
                                    strBuf += "set echo on" & vbCrLf
                                    ' LOGIC_DBF gets the same pattern: a RECNO primary key and two
                                    ' unique indexes that each end with RECNO.
                                    strBuf += "ALTER TABLE LOGIC_DBF ADD CONSTRAINT LOGIC_DBF_RECNO PRIMARY KEY (RECNO) USING INDEX TABLESPACE IDX_TBLSP;" & vbCrLf
                                    strBuf += "CREATE UNIQUE INDEX LOGIC_NDX  ON LOGIC_DBF (LOGIC0I4,RECNO) TABLESPACE IDX_TBLSP;" & vbCrLf
                                    strBuf += "CREATE UNIQUE INDEX TABANE_NDX ON LOGIC_DBF (TABANELC0I4,RECNO) TABLESPACE IDX_TBLSP;" & vbCrLf
                                    strBuf += "set echo off"
                                    OraExecSqlPlus2(strTarget & "_CREATE_INDEX.sql", strBuf)
                            End Select
                        End If
                End Select
            End If


        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "OraCreateNewDbf()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' 世代の有効期限更新（KUMAST/LOGIC/KUSURI）
    ''' </summary>
    ''' <param name="strTarget">MASTの指定 ku_mast/logic/kusuri</param>
    Public Sub OraUpdateKigen(ByVal strTarget As String)
        Try
            Dim strFilePath As String = ""
            Dim strCopyTo As String = ""
            ' Each target maps to an expiry script on the installer medium. RunServerUpdate passes
            ' only these four keys to this method.
            Select Case strTarget
                Case "ku_mast"
                    strFilePath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_DBUPDATE_KIGEN_KUMAST")
                Case "kusuri"
                    strFilePath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_DBUPDATE_KIGEN_KUSURI")
                Case "logic"
                    strFilePath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_DBUPDATE_KIGEN_LOGIC")
                Case "new_kusuri"
                    strFilePath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_DBUPDATE_KIGEN_NEW_KUSURI")
            End Select
            '↓↓↓　■■■■■■□□□□□□■■■■■■□□□□□□
            If strTarget = "new_kusuri" Then
                ' For new_kusuri, a command file asks the utility to list kusuri.dbf's fields into
                ' $kusuri.scm, and the output is read back in.
                Dim strScmFile As String = gstrDrsDir & "\win3\$kusuri.scm"
                Dim strScmToTextVbs As String = gstrDrsDir & "\win3\$kusuri_scm.txt"

                Using sw As New StreamWriter(strScmToTextVbs, False, System.Text.Encoding.GetEncoding("shift_jis"))
                    sw.WriteLine(String.Format("sp_list kusuri.dbf {0} -s", strScmFile))
                    sw.WriteLine("exit")
                End Using
                SystemIO.ExecM16Uti32(Path.GetFileName(strScmToTextVbs))
                If File.Exists(strScmFile) Then
                    Dim aryScm As String()
                    Using sr As New StreamReader(strScmFile, Encoding.GetEncoding("Shift-JIS"))
                        aryScm = sr.ReadToEnd().Split(vbCrLf)
                    End Using

                    ' The last two pieces are checked because text ending in a line break leaves
                    ' an empty last piece. KU_ZORO in either one counts as the final field.
                    Dim blZoro As Boolean = aryScm(aryScm.Length - 2).ToUpper.Contains("KU_ZORO") Or _
                                            aryScm(aryScm.Length - 1).ToUpper.Contains("KU_ZORO")

                    If blZoro Then
                        Log.Write("KU_ZOROが最後にあるのでパラメータ置換処理実行")
                        If strTarget = "new_kusuri" Then
                            ' When KU_ZORO is last, the _z variant of the expiry DBF is copied
                            ' into the DRS dbf folder. The update command file on the medium is
                            ' then pointed at it.
                            SystemIO.FileCopy(String.Format("{0}\server\dbf\$kigen_new_kusuri_z.dbf", gstrCdDrive), String.Format("{0}\dbf\$kigen_new_kusuri_z.dbf", gstrDrsDir), "", True)

                            Dim dbupdate_Kusuri_1Path As String = String.Format("{0}\server\dbf\$dbupdate_kusuri_1.txt", gstrCdDrive)
                            Dim buf As String

                            Using sr As New StreamReader(dbupdate_Kusuri_1Path, Encoding.GetEncoding("Shift-JIS"))

                                Dim strBefore As String = sr.ReadToEnd()
                                ' The whole command text is lowered before the replace, so the
                                ' file is saved entirely in lower case, not only the replaced
                                ' name.
                                buf = strBefore.ToLower.Replace("$kigen_new_kusuri.dbf", "$kigen_new_kusuri_z.dbf")
                                Log.Write("置換 : " & strBefore & " → " & buf)
                            End Using

                            Using sw As New StreamWriter(dbupdate_Kusuri_1Path, False, System.Text.Encoding.GetEncoding("shift_jis"))
                                sw.Write(buf)
                            End Using
                        End If
                    End If
                End If
            End If
            '↑↑↑　■■■■■■□□□□□□■■■■■■□□□□□□
            strCopyTo = gstrDrsDir & "\win3\" & Path.GetFileName(strFilePath)
            SystemIO.FileCopy(strFilePath, strCopyTo, "", True)

            Dim intTagetNumber As Integer

            ' Only current-generation targets get the generation number. Targets containing "new_"
            ' run their script unchanged.
            If strTarget.ToLower.Contains("new_") = False Then
                Dim strBuf As String
                Select Case strTarget
                    Case "ku_mast"
                        intTagetNumber = gintNumberKumast
                    Case "kusuri"
                        intTagetNumber = gintNumberKusuri
                    Case "logic"
                        intTagetNumber = gintNumberLogic
                End Select

                'copy先のファイルの数字 "?"を置換
                Dim objIni As New StreamReader(strCopyTo, System.Text.Encoding.GetEncoding("Shift-JIS"))
                strBuf = objIni.ReadToEnd()
                objIni.Close()

                ' With gintNumberLogic 4, every "?" in the copied logic script becomes 4. If
                ' OraCreateOldDbf has not run for that target yet, the global is still 0 and 0 is
                ' written.
                strBuf = strBuf.Replace("?", intTagetNumber.ToString)
                Dim objSw As New StreamWriter(strCopyTo, False, System.Text.Encoding.GetEncoding("shift_jis"))
                objSw.Write(strBuf)
                objSw.Close()
                Log.Write("置換 : " & "?" & " → " & intTagetNumber.ToString)
            End If

            ' The edited copy in win3 is run. Errors are shown here and not passed on, so
            ' RunServerUpdate continues with the next target.
            OraExecSqlPlus2(strCopyTo, "")

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "OraUpdateKigen()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

End Class
