Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Text
Imports System.Data.OleDb

Partial Public Class clsUpdateServer

    ''' <summary>
    ''' Every field is a String, so any numeric or date value is kept as text. The Old/New pairs
    ''' hold two values of the same item side by side under one strKey.
    ''' </summary>
    Private Structure udtKusuriCom
        Dim strKey As String
        Dim strID As String
        Dim strNCODE As String
        Dim strSEQ As String
        Dim strOldName As String
        Dim strNewName As String
        Dim strOldYomi As String
        Dim strNewYomi As String
        Dim strOldTen As String
        Dim strNewTen As String
        Dim strOldKigen As String
        Dim strNewKigen As String
        Dim strOldLogic2 As String
        Dim strNewLogic2 As String
        Dim strOldMkubun As String
        Dim strNewMkubun As String
        Dim strOldDencd As String
        Dim strNewDencd As String
        Dim strOldGenka As String
        Dim strNewGenka As String
    End Structure

    ''' <summary>
    ''' Sorting an array of these orders by strKey alone; the other fields play no part in the
    ''' order.
    ''' </summary>
    Private Structure CompanyStaff
        Implements System.IComparable
        Dim strKey As String
        Dim strID As String
        Dim strNCODE As String
        Dim strSEQ As String
        Dim strNAME As String
        Dim strYOMI As String
        Dim strTEN As String
        Dim strKIGEN As String
        Dim strLOGIC2 As String
        Dim strMKUBUN As String
        Dim strDENCD As String
        Dim strGENKA As String
        ''' <summary>
        ''' String.CompareTo orders by the current culture. A value that isn't a CompanyStaff throws
        ''' InvalidCastException. Nothing becomes an empty structure whose strKey is Nothing, so
        ''' CompareTo returns 1. A Nothing strKey on this instance throws NullReferenceException.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Return strKey.CompareTo(CType(obj, CompanyStaff).strKey)
        End Function
    End Structure

#Region "Oracle 6"

    ''' <summary>
    ''' The steps run in a fixed order, and each one relies on the one before. First come the
    ''' EXEC_UPDATE_SERVER gate and the check-file guard, then the check file is written and old
    ''' backup tables are dropped. KU_MASTE_DBF is then copied to a backup table and emptied.
    ''' Finally SQL*Loader refills it, and the backup is copied back if the load does not succeed.
    ''' </summary>
    Public Sub ExecuteServerUpdate()
        ' This is set only after this run writes the check file, and cleared only after a
        ' successful load. The Finally block therefore removes the marker on every exit in
        ' between, and leaves one made by an earlier run alone.
        Dim strCheckFile As String = ""
        Try

            ' 最初にイメージ作成（UpdateServer）以外実行しないフラグがされているときは処理しない
            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER")) < 1 Then
                Log.Write("EXEC_UPDATE_SERVER = SKIP" & NowDateTime())
                Exit Sub
            End If

            Dim drs As String = ""
            Dim strUpdateServerCheckFile As String = ""

            drs = SystemIO.GetFiletblCommonName()

            Log.Write("")
            Log.Write("server drs : " & drs)
            Log.Write("")

            ' The check-file name from the XML is joined to the folder from GetFiletblCommonName,
            ' or to gstrDrsDir when that is empty. For example, folder "X" and name "done.chk"
            ' give "X\done.chk".
            If drs <> "" Then
                strUpdateServerCheckFile = drs & "\" & InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")
            Else
                strUpdateServerCheckFile = gstrDrsDir & "\" & InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")
            End If

            ' チェックファイルが存在する場合、すでに実行済みなので、処理は行わない
            If Trim(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")) <> "" AndAlso SystemIO.Exists(strUpdateServerCheckFile, FolderOrFile.File) Then
                ' 自動実行ならばスキップする
                If gblnAutoExecute = True Then
                    Log.Write("EXEC_UPDATE_SERVER = AUTO SKIP （更新済みのため）" & NowDateTime())
                    Exit Sub
                Else
                    ' In a manual run the user is told before leaving. In both branches
                    ' strCheckFile is still empty, so the Finally block keeps the existing check
                    ' file.
                    MessageBox.Show("サーバーの更新は完了していますので、クライアントの更新を開始します。", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Log.Write("EXEC_UPDATE_SERVER = SKIP （更新済みのため）" & NowDateTime())
                    Exit Sub
                End If
            End If

            Log.Write("")
            Log.Write("---------------------------------------------------------------------------------")
            Log.Write("")
            Log.Write("    サーバー更新処理開始  EXEC_UPDATE_SERVER = START  " & NowDateTime())
            Log.Write("")

            ' チェックファイルを作成する
            If Trim(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER_CHECK_FILE")) <> "" Then
            ' The marker holds this machine's host name and is overwritten if it exists. It is
            ' written before any database change. If the write throws, strCheckFile stays empty
            ' and nothing is deleted.
            Using objFs As StreamWriter = New StreamWriter(strUpdateServerCheckFile, False, System.Text.Encoding.GetEncoding("shift_jis"))
                objFs.WriteLine(System.Net.Dns.GetHostName())
                objFs.Close()
            End Using
            ' From here on, any exit that does not reach the end of a successful load deletes this
            ' check file again.
            strCheckFile = strUpdateServerCheckFile

            Log.Write("作成 : " & strUpdateServerCheckFile & NowDateTime())
            End If
            ' This drops every table named BACK20* or BACKUP20*. A backup name built below whose
            ' version begins with 20 is among them, so the previous run's copy is removed before a
            ' new one is made.
            OraDropBackupTable()
            ' For example, INSTALLER_VERSION "2015" gives BACKUP2015_KU_MASTE_DBF.
            Dim strRirekiTable As String = "BACKUP" & InstallerXml.ReadInstallerXml("INSTALLER_VERSION") & "_KU_MASTE_DBF"
            Dim strSql As String = ""
            ' Each statement sits on its own line ending in ";". The drop comes before the create
            ' so that a table of the same name is replaced by a fresh copy of KU_MASTE_DBF.
            strSql = strSql & " SET ECHO ON;" & vbCrLf
            strSql = strSql & " drop table " & strRirekiTable & ";" & vbCrLf
            strSql = strSql & " create table " & strRirekiTable & " as select * from KU_MASTE_DBF;" & vbCrLf
            strSql = strSql & " SET ECHO OFF;"
            Log.Write("退避 : KU_MASTE_DBF → " & strRirekiTable)
            OraExecSqlPlus2("BackupTable_KU_MASTE_DBF.sql", strSql)

            ' Only the table's name is checked here, not its row count. If the table is missing,
            ' the method leaves before KU_MASTE_DBF is touched, and the Finally block deletes the
            ' check file.
            If isExistsTable(strRirekiTable) Then
                strSql = ""
                strSql = strSql & " SET ECHO ON;" & vbCrLf
                strSql = strSql & " delete from KU_MASTE_DBF;" & vbCrLf
                strSql = strSql & " SET ECHO OFF;"
                Log.Write("DELETE : delete from KU_MASTE_DBF")
                ' The master table is now empty. Every failing path from here on calls
                ' OraRestoreBackupTable with the same backup name.
                OraExecSqlPlus2("Delete_KU_MASTE_DBF.sql", strSql)
            Else
                Log.Write("EXEC_UPDATE_SERVER = SKIP （バックアップテーブル作成に失敗しているため）" & NowDateTime())
                Exit Sub
            End If

            ' loading
            Dim blnLoaded As Boolean = False
            ' Errors in the load are caught here, not by the outer handler. blnLoaded then stays
            ' False, and the backup is restored below.
            Try

                Dim strDrsIni As String = gstrDrsDir & "\win3\drs.ini"
                Dim OdbcDrv As Object = IniFile.ReadIni("dbman", "OdbcDrv", strDrsIni)
                Dim OdbcUID As Object = IniFile.ReadIni("dbman", "OdbcUID", strDrsIni)
                Dim OdbcPass As Object = IniFile.ReadIni("dbman", "OdbcPass", strDrsIni)

                Dim strMDBDIR As String = gstrDrsDir & "\win3"
                ' Both paths are taken under gstrCdDrive and copied into win3 under their bare
                ' file names. For example, "data\new.ctl" becomes gstrDrsDir\win3\new.ctl.
                Dim CTL_FILE As String = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_BUILD_CTL_NEW_KUMAST")
                Dim CSV_FILE As String = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_BUILD_CSV_NEW_KUMAST")
                Dim lldrCtl As String = gstrDrsDir & "\win3\" & IO.Path.GetFileName(CTL_FILE)
                Dim lldrCsv As String = gstrDrsDir & "\win3\" & IO.Path.GetFileName(CSV_FILE)

                SystemIO.FileCopy(CTL_FILE, lldrCtl, "", True)
                SystemIO.FileCopy(CSV_FILE, lldrCsv, "", True)

                Dim sr As System.IO.StreamReader = _
                    New System.IO.StreamReader(lldrCtl, _
                        System.Text.Encoding.GetEncoding("Shift-JIS"))
                Dim txt As String = sr.ReadToEnd()
                sr.Close()

                ' Every "?" in the control file becomes the full path of the local CSV copy, so
                ' the loader reads the copy and not the source file.
                txt = txt.Replace("?", lldrCsv)

                Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(lldrCtl, False, System.Text.Encoding.GetEncoding("shift_jis"))

                With sw
                    .Write(txt)
                    .Close()
                End With

                ' The current directory is saved only when none is saved yet, so an earlier value
                ' is kept. Changing to win3 makes the relative LOG=$sqlloader.log land where the
                ' log is read back below.
                If gstrCurrentDirectory = "" Then
                    gstrCurrentDirectory = IO.Directory.GetCurrentDirectory
                End If
                System.IO.Directory.SetCurrentDirectory(strMDBDIR)

                ' The old log is deleted so that only this run's log is copied into the program
                ' log.
                If SystemIO.Exists(gstrDrsDir & "\win3\$sqlloader.log", FolderOrFile.File) Then
                    File.Delete(gstrDrsDir & "\win3\$sqlloader.log")
                End If

                ' SqlLoaderPath is kept between calls, and the search runs only while it is empty.
                ' Fixed locations are tried in order and the first existing file wins. After that
                ' comes a search for sqlldr.exe, then for sqlldr80.exe.
                If SqlLoaderPath = "" Then
                    If SystemIO.Exists("c:\oracle\ora92\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "c:\oracle\ora92\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("d:\oracle\ora92\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "d:\oracle\ora92\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("e:\oracle\ora92\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "e:\oracle\ora92\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("c:\orant\bin\sqlldr80.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "c:\orant\bin\sqlldr80.exe"
                    ElseIf SystemIO.Exists("d:\orant\bin\sqlldr80.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "d:\orant\bin\sqlldr80.exe"
                    ElseIf SystemIO.Exists("e:\orant\bin\sqlldr80.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "e:\orant\bin\sqlldr80.exe"
                    ElseIf SystemIO.Exists("c:\oracle\ora81\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "c:\oracle\ora81\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("d:\oracle\ora81\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "d:\oracle\ora81\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("e:\oracle\ora81\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "e:\oracle\ora81\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("f:\oracle\ora81\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "f:\oracle\ora81\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("g:\oracle\ora81\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "g:\oracle\ora81\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("c:\app\Administrator\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "c:\app\Administrator\product\11.2.0\client_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("d:\app\Administrator\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "d:\app\Administrator\product\11.2.0\client_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("e:\app\Administrator\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "e:\app\Administrator\product\11.2.0\client_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("c:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "c:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("d:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "d:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("e:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "e:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("c:\oracle\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "c:\oracle\product\11.2.0\client_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("d:\oracle\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "d:\oracle\product\11.2.0\client_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("e:\oracle\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "e:\oracle\product\11.2.0\client_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("c:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "c:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("d:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "d:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("e:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "e:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("C:\app\belsadex\product\11.2.0\dbhome_1\BIN\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "C:\app\belsadex\product\11.2.0\dbhome_1\BIN\sqlldr.exe"
                    ElseIf SystemIO.Exists("c:\app\QUABERIX\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "c:\app\QUABERIX\product\11.2.0\client_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("d:\app\QUABERIX\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "d:\app\QUABERIX\product\11.2.0\client_1\bin\sqlldr.exe"
                    ElseIf SystemIO.Exists("e:\app\QUABERIX\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) Then
                        SqlLoaderPath = "e:\app\QUABERIX\product\11.2.0\client_1\bin\sqlldr.exe"
                    Else
                        SqlLoaderPath = SystemIO.SearchFile("sqlldr.exe")

                        If SqlLoaderPath = "" Then
                            SqlLoaderPath = SystemIO.SearchFile("sqlldr80.exe")
                        End If
                    End If

                    If SqlLoaderPath = "" Then
                        Log.Write("sqlldr.exeが見つかりませんでした。")
                        ' The outer Finally still runs after this Exit Sub, so the check file is
                        ' deleted.
                        OraRestoreBackupTable(strRirekiTable)
                        Exit Sub
                    End If
                End If

                ' A path kept from an earlier call may no longer exist. It is cleared so that the
                ' next call searches again. blnLoaded stays False, so the backup is restored.
                If SystemIO.Exists(SqlLoaderPath, FolderOrFile.File) Then
                    Dim StrLoad As String
                    ' The arguments hold the password. The logged copy replaces it with "****".
                    StrLoad = OdbcUID + "/" + OdbcPass + "@" + OdbcDrv + " CONTROL=" + lldrCtl + ", LOG=$sqlloader.log" + vbCrLf
                    Dim StrLoadLog As String
                    StrLoadLog = OdbcUID + "/****@" + OdbcDrv + " CONTROL=" + lldrCtl + ", LOG=$sqlloader.log" + vbCrLf
                    Log.Write(">  " & SqlLoaderPath & " " & StrLoadLog & "  -----  " & NowDateTime())
                    Dim objProc As System.Diagnostics.Process = System.Diagnostics.Process.Start(SqlLoaderPath, StrLoad)
                    ' This has no timeout: the update blocks until the loader exits.
                    objProc.WaitForExit()

                    If SystemIO.Exists(gstrDrsDir & "\win3\$sqlloader.log", FolderOrFile.File) Then
                        Dim sr2 As System.IO.StreamReader = _
                            New System.IO.StreamReader(gstrDrsDir & "\win3\$sqlloader.log", _
                                System.Text.Encoding.GetEncoding("Shift-JIS"))
                        Dim txt2 As String = sr2.ReadToEnd()
                        sr2.Close()
                        Log.Write(txt2)
                    End If

                    ' Only exit code 0 counts as loaded. Any other code is logged and leads to the
                    ' restore below.
                    If objProc.ExitCode = 0 Then
                        blnLoaded = True
                    Else
                        Log.Write("sqlldr ExitCode : " & objProc.ExitCode.ToString())
                    End If
                Else
                    SqlLoaderPath = ""
                End If
            Catch ex As Exception
                ' The working directory goes back only if the saved one still exists. The message
                ' appears before the restore runs.
                If Directory.Exists(gstrCurrentDirectory) Then System.IO.Directory.SetCurrentDirectory(gstrCurrentDirectory)
                comfn.MessageBoxShow(ex.Message, "OraExecSqlLoader()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, , , True)
            End Try

            If Not blnLoaded Then
                OraRestoreBackupTable(strRirekiTable)
                Exit Sub
            End If
            ' Clearing this keeps the check file, which marks the server update as done for later
            ' runs.
            strCheckFile = ""

            Log.Write("")
            Log.Write("    サーバー更新処理終了  EXEC_UPDATE_SERVER = END  " & NowDateTime())
            Log.Write("")
            Log.Write("---------------------------------------------------------------------------------")

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Ora2()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, , , True)
        Finally
            ' This runs on every exit from the Try, including each Exit Sub above.
            If strCheckFile <> "" AndAlso File.Exists(strCheckFile) Then
                File.Delete(strCheckFile)
            End If
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' This deletes every row of KU_MASTE_DBF, then reinserts all rows of the backup table by
    ''' position, so the columns must match in number and order. The backup table itself is left in
    ''' place.
    ''' </summary>
    Private Sub OraRestoreBackupTable(ByVal strRirekiTable As String)
        Dim strSql As String = ""
        strSql = strSql & " SET ECHO ON;" & vbCrLf
        strSql = strSql & " delete from KU_MASTE_DBF;" & vbCrLf
        strSql = strSql & " insert into KU_MASTE_DBF select * from " & strRirekiTable & ";" & vbCrLf
        strSql = strSql & " SET ECHO OFF;"
        Log.Write("復元 : " & strRirekiTable & " → KU_MASTE_DBF")
        OraExecSqlPlus2("Restore_KU_MASTE_DBF.sql", strSql)
    End Sub

    ''' <summary>
    ''' GetOleDbSchemaTable lists tables of type TABLE with no catalog or schema restriction. A
    ''' table of that name in any schema the connection can see therefore counts.
    ''' </summary>
    Private Function isExistsTable(ByVal strTableName As String) As Boolean
        Using objOleConn As OleDbConnection = CreateOraOleDbConnection()
            Dim dt As DataTable = objOleConn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, _
                                                                 New Object() {Nothing, Nothing, Nothing, "TABLE"})
            ' Single quotes in the name are doubled so the filter expression stays valid.
            ' DataTable comparisons ignore case by default.
            Dim strArray As DataRow() = dt.Select("TABLE_NAME='" & Replace(strTableName, "'", "''") & "'")
            If strArray.Length > 0 Then
                Return True
            Else
                Return False
            End If
        End Using
    End Function

End Class
