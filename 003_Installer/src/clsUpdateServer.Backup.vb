' Holds the Oracle maintenance steps of the server update: running a script of slash-terminated
' SQL statements, sizing the version count from DRSTBL_INFO, checking for the USER_NDX index,
' taking a full export with exp, restoring tables from their backup copies, and removing leftover
' backup tables and folders. Each database method opens its own connection through
' CreateOraOleDbConnection and closes it before returning, so the methods share no open
' connection. They do share the global paths gstrDrsDir and gstrCdDrive, and the backup table
' names in the gstrCreateTableName fields. Errors are reported through MessageBoxShow or the log
' rather than rethrown, so callers continue after a failed step.
Imports System.Text.RegularExpressions
Imports System.Data.OleDb
Imports System.IO
Imports System.IO.Path
Imports System.Text
Imports Microsoft.Win32

Partial Public Class clsUpdateServer

    ''' <summary>
    ''' Runs a Shift-JIS script made of statements that each end with a line holding only "/". When
    ''' strSQL is given, it is first saved under gstrDrsDir\win3 with the given file name, and that
    ''' file is read back. Otherwise strTargetFile must already be a full path.
    ''' </summary>
    Public Sub OraExecSqlPlus3(ByVal strTargetFile As String, Optional ByVal strSQL As String = "")

        Try

            Dim OraExecSqlStatement As String() = Nothing
            ' Reassigning strTargetFile here makes the reader below open the file just written,
            ' not the bare name the caller passed.
            If strSQL <> "" Then
                strTargetFile = gstrDrsDir & "\win3\" & strTargetFile
                Dim sw As StreamWriter = New StreamWriter(strTargetFile, False, System.Text.Encoding.GetEncoding("shift_jis"))
                sw.Write(strSQL)
                sw.Close()
            End If

            Dim strLine As String = ""
            Dim strSQLStatement As String = ""
            Dim iCont As Integer
            Dim NowCommentOut As Boolean = False

            Dim sd As StreamReader = New StreamReader(strTargetFile, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Do Until sd.Peek() = -1
                strLine = sd.ReadLine()
                ' Echo lines are matched only with a leading space, for example "  SET ECHO OFF".
                ' A line that starts with "SET ECHO" in its first column is kept as SQL.
                If InStr(UCase(strLine), " SET ECHO ON") = 0 And InStr(UCase(strLine), " SET ECHO OFF") = 0 Then

                    ' Tabs are removed and the line is trimmed before testing, so a line of "\t/ "
                    ' still closes the statement. Text after the last "/" is never stored and is
                    ' not executed.
                    If Trim(Replace(strLine, vbTab, "")) = "/" Then
                        'スラッシュ単独行は、ＳＱＬ文の終わり
                        ReDim Preserve OraExecSqlStatement(iCont)
                        ' Each stored statement keeps the vbCrLf appended to every one of its
                        ' lines.
                        OraExecSqlStatement(iCont) = strSQLStatement
                        strSQLStatement = ""
                        iCont = iCont + 1

                    Else
                        '/* で始まる行からコメント開始
                        If Left(Trim(Replace(strLine, vbTab, "")), 2) = "/*" Then
                            NowCommentOut = True
                        End If
                        'コメント中でない場合（または）コメント－ではじまらない場合
                        If NowCommentOut = False AndAlso _
                            Left(Trim(Replace(strLine, vbTab, "")), 2) <> "--" Then

                            'ファイル名にもハイフンはつかうので'-や->を含む時は無視
                            '--が含まれている場合は、そこから先はコメントなので捨てる
                            If InStr(strLine, "!-") = 0 And _
                                InStr(strLine, "->") = 0 And _
                                InStr(strLine, "--") <> 0 Then
                                strLine = Mid(strLine, 1, InStr(strLine, "--") - 1)
                            End If

                            strSQLStatement = strSQLStatement & strLine & vbCrLf
                        End If
                        '*/ と見なした行でコメント解除（終了）
                        If Right(Trim(Replace(strLine, vbTab, "")), 2) = "*/" Then
                            NowCommentOut = False
                        End If

                    End If

                End If

            Loop
            sd.Close()

            ' A file with no "/" line gives no statements, so no connection is opened.
            If OraExecSqlStatement Is Nothing Then Exit Sub

            Dim cn As OleDbConnection = CreateOraOleDbConnection()

            Dim i As Integer
            For i = 0 To UBound(OraExecSqlStatement)
                Log.Write("SQL >  " & OraExecSqlStatement(i))
                ' Each statement runs in its own Try, so a failing statement is only logged and
                ' the rest still run.
                Try
                    Dim cm As OleDbCommand = cn.CreateCommand()
                    cm.CommandText = OraExecSqlStatement(i)
                    cm.ExecuteNonQuery()
                    cm.Dispose()
                Catch ex As Exception
                    Log.Write("SQL >  " & ex.Message)
                End Try
            Next i

            cn.Close()
            cn.Dispose()

        Catch ex As Exception
            ' Read errors, or a failure to open the connection, end up here: the user is shown a
            ' message and nothing is rethrown.
            MessageBoxShow(ex.Message, "OraExecSqlPlus3()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Sub

    ''' <summary>
    ''' Gives the largest number of distinct DBFNAME0C15 values found in DRSTBL_INFO for each of the
    ''' three prefixes KU_MAST, LOGIC and KUSURI. Matching is case-insensitive because of UPPER.
    ''' Example: 3, 5 and 4 distinct names give 5. On any error it returns 0.
    ''' </summary>
    Public Function getMAX_VER_NUM() As Integer
        Dim sql As String
        Dim dr As OleDbDataReader
        Dim ret As Integer = 0

        Try

            Using cn As OleDbConnection = CreateOraOleDbConnection()

            Dim cm As OleDbCommand = cn.CreateCommand()
            sql = ""
            ' COUNT(*) over the grouped subquery counts distinct file names, not rows. NVL keeps
            ' the result numeric.
            sql += " select NVL(COUNT(*),0) CNT"
            sql += "   from ("
            sql += "         select DBFNAME0C15"
            sql += "           from DRSTBL_INFO"
            sql += "          where UPPER(DBFNAME0C15) like 'KU_MAST%'"
            sql += "         group by DBFNAME0C15"
            sql += "        )"
            cm.CommandText = sql
            dr = cm.ExecuteReader()
            If (dr.Read() = True) Then
                ret = CInt(ToNumber(dr("cnt").ToString()))
            End If
            dr.Close()
            cm.Dispose()

            cm = cn.CreateCommand()
            sql = ""
            sql += " select NVL(COUNT(*),0) CNT"
            sql += "   from ("
            sql += "         select DBFNAME0C15"
            sql += "           from DRSTBL_INFO"
            sql += "          where UPPER(DBFNAME0C15) like 'LOGIC%'"
            sql += "         group by DBFNAME0C15"
            sql += "        )"
            cm.CommandText = sql
            dr = cm.ExecuteReader()
            If (dr.Read() = True) Then
                ' Later counts replace ret only when they are strictly larger, so ret ends as the
                ' maximum of the three.
                If ret < ToNumber(dr("cnt").ToString()) Then
                    ret = CInt(ToNumber(dr("cnt").ToString()))
                End If
            End If
            dr.Close()
            cm.Dispose()

            cm = cn.CreateCommand()
            sql = ""
            sql += " select NVL(COUNT(*),0) CNT"
            sql += "   from ("
            sql += "         select DBFNAME0C15"
            sql += "           from DRSTBL_INFO"
            sql += "          where UPPER(DBFNAME0C15) like 'KUSURI%'"
            sql += "         group by DBFNAME0C15"
            sql += "        )"
            cm.CommandText = sql
            dr = cm.ExecuteReader()
            If (dr.Read() = True) Then
                If ret < ToNumber(dr("cnt").ToString()) Then
                    ret = CInt(ToNumber(dr("cnt").ToString()))
                End If
            End If
            dr.Close()
            cm.Dispose()


            cn.Close()
            cn.Dispose()
            End Using

            ' The function result is set only after all three queries succeed, so an exception
            ' leaves the default of 0 in place.
            getMAX_VER_NUM = ret

        Catch ex As Exception
            MessageBoxShow(ex.Message, "getMAX_VER_NUM()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
        Return getMAX_VER_NUM
    End Function

    ''' <summary>
    ''' Returns True when the current schema owns an index named USER_NDX. On an error it shows a
    ''' message and returns False, the default value of the function.
    ''' </summary>
    Public Function OraExistUserNdx() As Boolean
        Try
            Using cn As OleDbConnection = CreateOraOleDbConnection()

            Dim selectSql As String = ""
            selectSql += " select count(*) 件数"
            selectSql += "   from USER_INDEXES"
            selectSql += "  where INDEX_NAME = 'USER_NDX'"
            Dim cmd As OleDbCommand = cn.CreateCommand()
            cmd.CommandText = selectSql
            Dim ldr As OleDbDataReader = cmd.ExecuteReader()

            ' A COUNT query always returns one row, so Read is not checked.
            ldr.Read()
            ' インデックスが見つかった場合
            If Integer.Parse(ldr("件数").ToString()) <> 0 Then
                Return True
            End If
            Return False
            End Using

        Catch ex As Exception
            MessageBoxShow(ex.Message, "OraExistUserNdx()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Function

    ''' <summary>
    ''' Exports the whole database by writing a two-line batch file to the root of the system drive,
    ''' running it, waiting for it to finish, and then deleting it. The connect string comes from
    ''' the dbman section of drs.ini.
    ''' </summary>
    Public Sub OraExecBackup()
        Dim RegDmpPath As String = "c:\test.dmp"

        Try
            ' GetPathRoot of the system folder gives the drive root, for example
            ' "C:\Windows\system32" gives "C:\".
            Dim DrivePath As String = GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System))
            Dim strIniFile As String = gstrDrsDir & "\win3\drs.ini"
            Dim Odbc_Driver As Object = ReadIni("dbman", "OdbcDrv", strIniFile)
            Dim Odbc_UID As Object = ReadIni("dbman", "OdbcUID", strIniFile)
            Dim Odbc_PASS As Object = ReadIni("dbman", "OdbcPass", strIniFile)

            ' ORACLEのレジストリキー
            Dim myRegKey80 As RegistryKey
            Dim OraHome As String = ""
            myRegKey80 = Registry.LocalMachine.OpenSubKey("SOFTWARE\ORACLE", False)
            If Not myRegKey80 Is Nothing Then
                ' ORACLE_HOME_NAMEを取得する
                Dim path As String = CType(myRegKey80.GetValue("ORACLE_HOME_NAME"), String)
                If Not path Is Nothing Then
                    ' The home name must be "OraHome" followed by digits. For example, "OraHome92"
                    ' gives 92, which selects exp, while "OraHome81" falls back to exp80. A value
                    ' that does not parse throws, and the catch block then skips the backup.
                    If Integer.Parse(Replace(path, "OraHome", "")) >= 90 Then
                        OraHome = path
                    End If
                End If
            End If

            Dim ExecString As String = ""
            If OraHome <> "" Then
                ExecString += "exp "
            Else
                ExecString += "exp80 "
            End If
            ' "full = y" exports every schema to the dump file named in RegDmpPath. The "exit"
            ' line closes the console window so WaitForExit can return.
            ExecString += Odbc_UID + "/" + Odbc_PASS + "@" + Odbc_Driver + " file = " + RegDmpPath + " full = y" + vbCrLf
            ExecString += "exit"

            ' Only the log and status text mask the password. The batch file itself holds the full
            ' connect string.
            Dim LogString As String = Replace(ExecString, Odbc_UID & "/" & Odbc_PASS & "@", Odbc_UID & "/****@")
            Log.Write(">  " & LogString & "  -----  " & NowDateTime)
            ShowMsg("バックアップ中...  " & LogString)

            ' Create and close first so the file exists before the writer below overwrites it.
            File.Create(DrivePath & "Backup.bat").Close()

            ' システムドライブの基底に「Backup.bat」を作り直す
            Dim sw As StreamWriter = New StreamWriter(DrivePath & "Backup.bat", False, Encoding.GetEncoding("Shift_Jis"))
            sw.WriteLine(ExecString)      ' コマンドを書き込む 
            sw.Close()

            Dim prs As Process
            prs = System.Diagnostics.Process.Start(DrivePath & "Backup.bat")
            Application.DoEvents()     ' 他の処理をさせる
            ' The batch file is deleted only after exp ends, because deleting it earlier could
            ' disturb the running script.
            prs.WaitForExit()          ' 終了するまで待機する

            Dim fi As New FileInfo(DrivePath & "Backup.bat")
            fi.Delete()

        Catch ex As Exception
            ' Restores the working directory kept in gstrCurrentDirectory before the error is
            ' reported.
            IO.Directory.SetCurrentDirectory(gstrCurrentDirectory)
            MessageBoxShow(ex.Message, "OraExecBackup()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Restores KU_MASTE_DBF and LOGIC_DBF from the backup tables named in the global fields,
    ''' copies the expiry and logic values back from the matching "1" tables, and then drops all the
    ''' backup tables. All steps share one Try block, so the first failing statement stops every
    ''' later step.
    ''' </summary>
    Public Sub OraExecRecovery()
        Try
            Dim strSQL As String
            Using cn As OleDbConnection = CreateOraOleDbConnection()

            Log.Write("")
            Dim cm As OleDbCommand = cn.CreateCommand()

            ' An empty global name means that table was not backed up, so its restore steps are
            ' skipped.
            If gstrCreateTableNameKU_MAST <> "" Then
                strSQL = "TRUNCATE TABLE KU_MASTE_DBF"
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()

                ' SELECT * requires the backup table to have the same columns in the same order as
                ' KU_MASTE_DBF.
                strSQL = "INSERT INTO KU_MASTE_DBF SELECT * FROM " & gstrCreateTableNameKU_MAST
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()
            End If

            If gstrCreateTableNameLOGIC <> "" Then
                strSQL = "TRUNCATE TABLE LOGIC_DBF"
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()

                strSQL = "INSERT INTO LOGIC_DBF SELECT * FROM " & gstrCreateTableNameLOGIC
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()
            End If

            ' The KUSURI backup is dropped here but never copied back, unlike KU_MAST and LOGIC.
            If gstrCreateTableNameKU_MAST <> "" Then
                strSQL = "DROP TABLE " & gstrCreateTableNameKU_MAST
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()
            End If
            If gstrCreateTableNameKUSURI <> "" Then
                strSQL = "DROP TABLE " & gstrCreateTableNameKUSURI
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()
            End If

            If gstrCreateTableNameLOGIC <> "" Then
                strSQL = "DROP TABLE " & gstrCreateTableNameLOGIC
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()
            End If

            If gstrCreateTableNameKU_MAST <> "" Then
                ' The "1" tables are still read at this point, so they must not be dropped before
                ' these updates run. Only the rows with KU_ID0B1 '00' are updated.
                strSQL = "UPDATE KU_MASTE_DBF A SET A.KU_KIGEN0I4=(SELECT KU_KIGEN0I4 FROM " & gstrCreateTableNameKU_MAST & "1) WHERE A.KU_ID0B1='00'"
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()
            End If
            If gstrCreateTableNameKUSURI <> "" Then
                strSQL = "UPDATE KUSURI_DBF A SET A.KU_KIGEN0I4=(SELECT KU_KIGEN0I4 FROM " & gstrCreateTableNameKUSURI & "1) WHERE A.KU_ID0B1='00'"
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()
            End If

            If gstrCreateTableNameLOGIC <> "" Then
                ' This is a correlated update: each LOGIC_DBF row with TABANELC0I2 of 0 or 1 takes
                ' LOGIC0I2 from the "1" table row with the same TABANELC0I2.
                strSQL = "UPDATE LOGIC_DBF A SET LOGIC0I2=(SELECT LOGIC0I2 FROM " & gstrCreateTableNameLOGIC & "1"
                strSQL = strSQL & " WHERE TABANELC0I2=A.TABANELC0I2) WHERE A.TABANELC0I2 IN(0,1)"
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()
            End If

            If gstrCreateTableNameKU_MAST <> "" Then
                strSQL = "DROP TABLE " & gstrCreateTableNameKU_MAST & "1"
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()
            End If
            If gstrCreateTableNameKUSURI <> "" Then
                strSQL = "DROP TABLE " & gstrCreateTableNameKUSURI & "1"
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()
            End If

            If gstrCreateTableNameLOGIC <> "" Then
                strSQL = "DROP TABLE " & gstrCreateTableNameLOGIC & "1"
                Log.Write(strSQL & NowDateTime)
                cm.CommandText = strSQL
                cm.ExecuteNonQuery()
            End If

            ' An installer setting of 1 means a pipe-separated list of statements, run in order. A
            ' setting of 2 means a script file on the CD drive, run by OraExecSqlPlus2. Any other
            ' value does nothing.
            If bstrMODIFYTABLE <> "" Then
                Dim lMODIFYTABLE As Double = ToNumber(ReadInstallerXml("EXEC_UPDATE_SERVER_MODIFYTABLE"))
                If lMODIFYTABLE = 1 Then
                    Dim paraSql() As String = ReadInstallerXml("EXEC_UPDATE_SERVER_MODIFYTABLE_ORA_SQL_RECOVERY").Split("|"c)
                    Log.Write("")
                    cm = cn.CreateCommand()
                    For Each strSQL In paraSql
                        Log.Write(strSQL & NowDateTime)
                        cm.CommandText = strSQL
                        cm.ExecuteNonQuery()
                    Next
                ElseIf lMODIFYTABLE = 2 Then
                    Dim strFileName As String = ReadInstallerXml("EXEC_UPDATE_SERVER_MODIFYTABLE_ORA_SQL_RECOVERY")
                    If strFileName <> "" Then
                        OraExecSqlPlus2(gstrCdDrive & strFileName, "")
                    End If
                End If
            End If

            cm.Dispose()
            cn.Close()
            cn.Dispose()
            End Using
        Catch ex As Exception
            MessageBoxShow(ex.Message, "OraExecRecovery()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Drops every table in the current schema whose name starts with BACK20 or BACKUP20. Errors go
    ''' to the log, not to a message box.
    ''' </summary>
    Public Sub OraDropBackupTable()
        Log.Write("---------------------------------------------------------------------------------")
        Log.Write("")
        Log.Write("  バックアップテーブル削除")
        Log.Write("")
        Try
            Using cn As OleDbConnection = CreateOraOleDbConnection()
                Dim cm As OleDbCommand = cn.CreateCommand()

                cm.CommandText = "select table_name from user_tables where table_name like 'BACK20%' or table_name like 'BACKUP20%'"
                Dim dr As OleDbDataReader = cm.ExecuteReader()

                ' The drops run on the same connection while the reader is still open. The first
                ' failure ends the loop and leaves the remaining tables in place.
                While dr.Read = True
                    Dim cmd As OleDbCommand = cn.CreateCommand
                    cmd.CommandText = "drop table " + dr("table_name")
                    Log.Write(cmd.CommandText)
                    cmd.ExecuteNonQuery()
                    cmd.Dispose()
                End While

                dr.Close()
                cm.Dispose()

                cn.Close()
                cn.Dispose()
            End Using
        Catch ex As Exception
            Log.Write(ex.Message)
        End Try
        Log.Write("---------------------------------------------------------------------------------")
    End Sub

    ''' <summary>
    ''' Deletes the top-level folders under gstrDrsDir\dbf whose names start with BACKUP_DBF20. The
    ''' first error is logged and stops the loop.
    ''' </summary>
    Public Sub M16DeleteBackupFolder()

        Log.Write("---------------------------------------------------------------------------------")
        Log.Write("")
        Log.Write(" バックアップフォルダ削除")
        Log.Write("")
        Try
            ' TopDirectoryOnly limits the search to direct children of dbf, so nested folders with
            ' matching names are left in place.
            For Each stFolder As String In Directory.GetDirectories(gstrDrsDir & "\dbf\", "BACKUP_DBF20*", SearchOption.TopDirectoryOnly)
                Dim item() As String = stFolder.Split("_"c)
                If Not item Is Nothing Then
                    ' Each matching folder is passed to DeleteDirectory along with its contents.
                    DeleteDirectory(stFolder)
                End If
            Next
        Catch ex As Exception
            Log.Write(ex.Message)
        End Try
        Log.Write("---------------------------------------------------------------------------------")

    End Sub

End Class
