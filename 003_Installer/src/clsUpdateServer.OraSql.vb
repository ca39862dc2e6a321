' Imports data into Oracle tables and runs SQL scripts over OleDb during installation.
' OraExecSqlLoader copies a control file and a CSV into the win3 folder under gstrDrsDir, points
' the control file at the copied CSV, finds a SQL*Loader executable, runs it and copies its log
' into Log. OraExecSqlLoader2 does the same import without the external tool: it takes the column
' list and table name from the control file, asks OraGetColumnType for each column's type, and
' issues one INSERT per CSV line. OraExecSqlPlus2 splits a script into statements and runs each
' one, logging failures and going on. The methods share gstrDrsDir, gstrCdDrive,
' gstrCurrentDirectory and the cached SqlLoaderPath.
Imports System.Data.OleDb
Imports System.IO

Partial Public Class clsUpdateServer

    ''' <summary>
    ''' Returns the loader path it ran, or "" when no loader was found or an exception occurred;
    ''' errors are shown in a message box rather than thrown. On success the process current
    ''' directory is left set to win3, because only the Catch block switches back to
    ''' gstrCurrentDirectory.
    ''' </summary>
    Public Function OraExecSqlLoader(ByVal strTarget As String, _
                                     Optional ByVal strCtlFileName As String = "", _
                                     Optional ByVal strCsvFileName As String = "" _
                                     ) As String
        '----- <機能説明> -----------------------------------------------
        '   SQL*Loader で csv ファイルをインポート
        '
        '   <引数>
        '     1.(input)  strTarget       = テーブル選択
        '                                  "ku_mast", "logic", "kum_exya" のいずれか
        '     2.(input)  strCtlFileName  = 指定した .ctl ファイルのパス
        '                                  省略時は strTarget に応じた既定のファイルを使用
        '     3.(input)  strCsvFileName  = インポート元の .csv ファイルのパス
        '                                  省略時は strTarget に応じた既定のファイルを使用
        '   <戻り値>
        '     成功   : sqlldr.exe の場所
        '     失敗   : ""
        '----------------------------------------------------------------
        Dim strDrive As String
        Dim strDrsIni As String
        Dim strComm As String
        Dim strOdbcDrv As Object
        Dim strOdbcUID As Object
        Dim strOdbcPass As Object
        Dim strBatSleep As String

        Dim objWrt As StreamWriter
        Dim objRead As StreamReader

        Dim strNewCtlFileName As String = ""
        Dim strNewCsvFileName As String = ""
        Dim strResult As String              'sqlloader ログファイル

        Dim strDestWin3Dir As String 'sqlloader が実行される win3 フォルダ
        Dim strNewFileData As String

        OraExecSqlLoader = ""

        Try
            strDrive = Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System))

            'ODBC接続情報を drs.ini から取得
            strDrsIni = gstrDrsDir & "\win3\drs.ini"
            ' The connect identifier, user ID and password from the [dbman] section of
            ' win3\drs.ini become the user/password@connect argument for the loader.
            strOdbcDrv = IniFile.ReadIni("dbman", "OdbcDrv", strDrsIni)
            strOdbcUID = IniFile.ReadIni("dbman", "OdbcUID", strDrsIni)
            strOdbcPass = IniFile.ReadIni("dbman", "OdbcPass", strDrsIni)

            ' BAT_SLEEP is in seconds and is turned into milliseconds, e.g. "1.5" gives "1500" and
            ' a missing entry gives "3000"; a non-numeric value makes CDbl throw and ends in the
            ' Catch block.
            strBatSleep = InstallerXml.ReadInstallerXml("BAT_SLEEP") 'XMLに項目がない場合 3 sec
            If strBatSleep = "" Then
                strBatSleep = CStr(3 * 1000)
            Else
                strBatSleep = CStr(CDbl(strBatSleep) * 1000)
            End If

            strDestWin3Dir = gstrDrsDir & "\win3"

            ' Defaults are applied only when both paths are omitted; if just one is given, the
            ' other stays "" and no default is filled in. An unknown strTarget also leaves both
            ' paths empty.
            If strCtlFileName = "" And strCsvFileName = "" Then
                Select Case strTarget
                    Case "ku_mast"          '区分医薬品
                        strCtlFileName = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_BUILD_CTL_NEW_KUMAST")
                        strCsvFileName = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_BUILD_CSV_NEW_KUMAST")
                    Case "logic"            '検査値判定
                        strCtlFileName = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_BUILD_CTL_NEW_LOGIC")
                        strCsvFileName = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_BUILD_CSV_NEW_LOGIC")
                    Case "kum_exya"         '区分医薬品
                        ' kum_exya uses fixed file names on the CD drive instead of installer XML
                        ' keys; these names start with "$", unlike the ones OraExecSqlLoader2 uses
                        ' for the same target.
                        strCtlFileName = gstrCdDrive & "\server\dbf\$ora_build_new_kum_exya.ctl"
                        strCsvFileName = gstrCdDrive & "\server\dbf\$ora_build_new_kum_exya.csv"
                End Select
            End If

            'ctl, csv ファイルを win3 にコピー
            strNewCtlFileName = gstrDrsDir & "\win3\" & Path.GetFileName(strCtlFileName)
            strNewCsvFileName = gstrDrsDir & "\win3\" & Path.GetFileName(strCsvFileName)

            ' The files keep their original names in win3, so only the copies are changed later
            ' and the loader, run from win3, finds them there.
            SystemIO.FileCopy(strCtlFileName, strNewCtlFileName, "", True)
            SystemIO.FileCopy(strCsvFileName, strNewCsvFileName, "", True)

            'sqlloader 実行時に参照する csv fileのファイル名を絶対パスに差し替える
            objRead = New StreamReader(strNewCtlFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
            strNewFileData = objRead.ReadToEnd()
            objRead.Close()

            strNewFileData = strNewFileData.Replace("?", strNewCsvFileName)

            ' Append is False, so the rewritten text replaces the copied control file.
            objWrt = New StreamWriter(strNewCtlFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
            objWrt.Write(strNewFileData)
            objWrt.Close()

            ' The original directory is saved only once, so repeated calls keep the first value.
            ' Switching to win3 makes the relative LOG=$sqlloader.log land in win3, where it is
            ' read back after the run.
            If gstrCurrentDirectory = "" Then gstrCurrentDirectory = System.IO.Directory.GetCurrentDirectory()
            System.IO.Directory.SetCurrentDirectory(strDestWin3Dir)

            ' Removing the old log ensures that the log read after the run comes from this run
            ' only.
            If SystemIO.Exists(gstrDrsDir & "\win3\$sqlloader.log", FolderOrFile.File) = True Then
                File.Delete(gstrDrsDir & "\win3\$sqlloader.log")
            End If

            strComm = ""

            ' SqlLoaderPath is cached, so the search runs only while it is empty. Fixed install
            ' locations on drives c: to g: are tried in order and the first existing file wins;
            ' only if none exists does SystemIO.SearchFile look for sqlldr.exe and then
            ' sqlldr80.exe.
            If SqlLoaderPath = "" Then
                If SystemIO.Exists("c:\oracle\ora92\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "c:\oracle\ora92\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("d:\oracle\ora92\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "d:\oracle\ora92\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("e:\oracle\ora92\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "e:\oracle\ora92\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("c:\orant\bin\sqlldr80.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "c:\orant\bin\sqlldr80.exe"
                ElseIf SystemIO.Exists("d:\orant\bin\sqlldr80.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "d:\orant\bin\sqlldr80.exe"
                ElseIf SystemIO.Exists("e:\orant\bin\sqlldr80.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "e:\orant\bin\sqlldr80.exe"
                ElseIf SystemIO.Exists("c:\oracle\ora81\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "c:\oracle\ora81\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("d:\oracle\ora81\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "d:\oracle\ora81\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("e:\oracle\ora81\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "e:\oracle\ora81\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("f:\oracle\ora81\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "f:\oracle\ora81\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("g:\oracle\ora81\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "g:\oracle\ora81\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("c:\app\Administrator\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "c:\app\Administrator\product\11.2.0\client_1\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("d:\app\Administrator\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "d:\app\Administrator\product\11.2.0\client_1\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("e:\app\Administrator\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "e:\app\Administrator\product\11.2.0\client_1\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("c:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "c:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("d:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "d:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("e:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "e:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe"

                ElseIf SystemIO.Exists("c:\oracle\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "c:\oracle\product\11.2.0\client_1\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("d:\oracle\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "d:\oracle\product\11.2.0\client_1\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("e:\oracle\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "e:\oracle\product\11.2.0\client_1\bin\sqlldr.exe"

                ElseIf SystemIO.Exists("c:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "c:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("d:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "d:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("e:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "e:\app\Administrator\product\11.2.0\dbhome_1\bin\sqlldr.exe"

                ElseIf SystemIO.Exists("C:\app\dbadmin\product\11.2.0\dbhome_1\BIN\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "C:\app\dbadmin\product\11.2.0\dbhome_1\BIN\sqlldr.exe"

                ElseIf SystemIO.Exists("c:\app\pharmuser\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "c:\app\pharmuser\product\11.2.0\client_1\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("d:\app\pharmuser\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "d:\app\pharmuser\product\11.2.0\client_1\bin\sqlldr.exe"
                ElseIf SystemIO.Exists("e:\app\pharmuser\product\11.2.0\client_1\bin\sqlldr.exe", FolderOrFile.File) = True Then
                    SqlLoaderPath = "e:\app\pharmuser\product\11.2.0\client_1\bin\sqlldr.exe"

                Else
                    SqlLoaderPath = SystemIO.SearchFile("sqlldr.exe")
                    If SqlLoaderPath = "" Then
                        SqlLoaderPath = SystemIO.SearchFile("sqlldr80.exe")
                    End If
                End If
                ' With no loader found the failure is logged and Exit Try returns the initial "",
                ' leaving the current directory at win3.
                If SqlLoaderPath = "" Then
                    Call Log.Write("sqlldr.exeが見つかりませんでした。")
                    Exit Try
                End If
            End If
            ' A cached path is checked again; if the file is gone the cache is cleared, so the
            ' function returns "" and the next call searches again.
            If SystemIO.Exists(SqlLoaderPath, FolderOrFile.File) = True Then
                ' The argument string is user/password@connect followed by CONTROL with the
                ' absolute control path and LOG with the relative log name.
                strComm += strOdbcUID + "/" + strOdbcPass + "@" + strOdbcDrv + " CONTROL=" + strNewCtlFileName + ", LOG=$sqlloader.log" + vbCrLf

                ' The logged command line masks the password with asterisks and adds the current
                ' timestamp.
                Call Log.Write(">" & "  " & SqlLoaderPath & " " & strOdbcUID & "/********@" & strOdbcDrv & " CONTROL=" & strNewCtlFileName & ", LOG=$sqlloader.log" & "  -----  " & NowDateTime())

                Dim cmd As Process
                ' WaitForExit blocks until the loader ends. The exit code is not checked, so a
                ' non-empty return means the loader ran, and the log is the only record of how
                ' many rows loaded.
                cmd = Process.Start(SqlLoaderPath, strComm)
                cmd.WaitForExit()

                ' The loader log is read as Shift-JIS and copied whole into the installer log.
                If SystemIO.Exists(gstrDrsDir & "\win3\$sqlloader.log", FolderOrFile.File) = True Then
                    objRead = New StreamReader(gstrDrsDir & "\win3\$sqlloader.log", System.Text.Encoding.GetEncoding("Shift-JIS"))
                    strResult = objRead.ReadToEnd()
                    objRead.Close()

                    Call Log.Write(strResult)
                End If
            Else
                SqlLoaderPath = ""
            End If

            OraExecSqlLoader = SqlLoaderPath

        Catch ex As Exception
            '---------------------------------------
            ' 共通関数がエラーとなった時の処理
            '---------------------------------------
            Call System.IO.Directory.SetCurrentDirectory(gstrCurrentDirectory)

            ' After the message box the function returns the "" set at the start.
            Call comfn.MessageBoxShow(ex.Message, "OraExecSqlLoader()", _
                         MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)

        End Try
    End Function

    ''' <summary>
    ''' Runs each statement of a script file over one OleDb connection. When strSQL is given it is
    ''' first written to win3\strTargetFile, overwriting that file; otherwise strTargetFile is read
    ''' as given. A failing statement is logged and the rest still run; nothing is returned.
    ''' </summary>
    Public Sub OraExecSqlPlus2(ByVal strTargetFile As String, _
                               Optional ByVal strSQL As String = "")
        '----- <機能説明> -----------------------------------------------
        '   SQL ファイルの実行
        '
        '   <引数>
        '     1.(input)  実行するSQLファイル名
        '     2.(input)  実行SQL文 (指定時は win3 フォルダのファイルに書き込んでから実行)
        '
        '   <戻り値>
        '     なし
        '
        '   <備考>
        '     実行SQL文の終わりは ';' を含む行 または '/' のみの行で判断します。
        '     SET ECHO ON / SET ECHO OFF の行は無視します。
        '----------------------------------------------------------------
        Dim s() As String
        Dim objWrt As StreamWriter
        Dim objRead As StreamReader
        Dim strWork As String
        Dim strReadData As String
        Dim intCount As Integer

        Dim chkRazyComment As Boolean

        Try

            ' s stays Nothing if no terminator is found, and then nothing runs; text after the
            ' last terminator is never executed.
            s = Nothing

            '----- SQL文の整理 -------------------------------------------
            If strSQL <> "" Then
                ' Only in this branch is the file name made relative to win3.
                strTargetFile = gstrDrsDir & "\win3\" & strTargetFile

                objWrt = New StreamWriter(strTargetFile, False, System.Text.Encoding.GetEncoding("shift_jis"))
                objWrt.Write(strSQL)
                objWrt.Close()
            End If


            'strTargetFileの情報を配列sに入れる ---------------
            strWork = ""
            strReadData = ""
            chkRazyComment = False

            ' Each line is judged on its own; statement text builds up in strReadData until a
            ' terminator line moves it into s.
            objRead = New StreamReader(strTargetFile, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Do While objRead.Peek() > -1
                strWork = objRead.ReadLine()

                ' Lines containing " SET ECHO ON" or " SET ECHO OFF" in any case, with the leading
                ' space, are dropped entirely; a line that starts with SET at column one fails
                ' this test and is handled by the SET filter below.
                If InStr(UCase(strWork), " SET ECHO ON", CompareMethod.Binary) = 0 _
                      And InStr(UCase(strWork), " SET ECHO OFF", CompareMethod.Binary) = 0 Then

                    ' A line holding only "/" (spaces and tabs ignored) closes the gathered
                    ' statement and is itself left out.
                    If Trim(Replace(strWork, vbTab, "")) = "/" Then

                        ReDim Preserve s(intCount)
                        s(intCount) = strReadData
                        strReadData = ""
                        intCount += 1

                    ElseIf InStr(strWork, ";", CompareMethod.Binary) <> 0 Then

                        ' Any line containing ";" closes the statement; the line is appended with
                        ' every ";" removed and without a newline, and no "--" stripping is done
                        ' on it. E.g. "select a" then "from t;" gives "select a" + newline + "from
                        ' t".
                        ReDim Preserve s(intCount)
                        s(intCount) = strReadData & strWork.Replace(";", "")
                        strReadData = ""
                        intCount += 1

                    Else

                        If Left(Trim(Replace(strWork, vbTab, "")), 2) = "/*" Then chkRazyComment = True
                        ' A SET or SPOOL line before a statement, such as "set echo on", is an
                        ' SQL*Plus command and is not gathered into the statement that follows.
                        Dim strHead As String = UCase(Trim(Replace(strWork, vbTab, " ")))
                        ' Lines are skipped while in a block comment, when they start with "--",
                        ' or when they are SET or SPOOL commands and no statement text is pending
                        ' yet; Like "SET *" needs a space after the keyword, and tabs count as
                        ' spaces here.
                        If chkRazyComment = False AndAlso Left(Trim(Replace(strWork, vbTab, "")), 2) <> "--" _
                           AndAlso Not (strReadData = "" AndAlso (strHead Like "SET *" Or strHead Like "SPOOL *")) Then
                            ' A trailing "--" comment is cut off unless the line also contains
                            ' "!-" or "->", e.g. "select a -- note" becomes "select a ".
                            If InStr(strWork, "!-", CompareMethod.Binary) = 0 And _
                               InStr(strWork, "->", CompareMethod.Binary) = 0 And _
                               InStr(strWork, "--", CompareMethod.Binary) <> 0 Then
                                strWork = Mid(strWork, 1, InStr(strWork, "--", CompareMethod.Binary) - 1)
                            End If
                            ' Kept lines are joined with newlines so multi-line statements keep
                            ' their layout.
                            strReadData = strReadData & strWork & vbNewLine
                        End If
                        If Right(Trim(Replace(strWork, vbTab, "")), 2) = "*/" Then chkRazyComment = False

                    End If


                End If
            Loop
            objRead.Close()

            '----- SQLの実行 ----------------------------------------------
            If Not s Is Nothing Then
                ' One connection from CreateOraOleDbConnection serves every statement and is
                ' disposed when the Using block ends.
                Using con As OleDbConnection = CreateOraOleDbConnection()
                    For i As Integer = 0 To UBound(s)
                        Call Log.Write("SQL >" & "  " & s(i))

                        ' The per-statement Try lets one failing statement be logged while the
                        ' following statements still run.
                        Try
                            Dim cmd As OleDbCommand = con.CreateCommand()
                            cmd.CommandText = s(i)
                            cmd.ExecuteNonQuery()
                            cmd.Dispose()

                        Catch ex As Exception
                            Call Log.Write("SQL >" & "  " & ex.Message)
                        End Try

                    Next
                    con.Close()
                    con.Dispose()
                End Using
            End If

        Catch ex As Exception

            Call comfn.MessageBoxShow(ex.Message, "OraExecSqlPlus2()", _
                         MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)

        End Try

    End Sub

    ''' <summary>
    ''' Imports a CSV with one INSERT per line and returns the number of lines inserted as a string,
    ''' or "" on error. Only the column list and the table name are taken from the control file; its
    ''' other directives have no effect here. Rows inserted before an error stay in the table.
    ''' </summary>
    Public Function OraExecSqlLoader2(ByVal strTarget As String, _
                                     Optional ByVal strCtlFileName As String = "", _
                                     Optional ByVal strCsvFileName As String = "" _
                                     ) As String
        '----- <機能説明> -----------------------------------------------
        '   ctl ファイルの定義に従い csv ファイルを INSERT文で取込み
        '
        '   <引数>
        '     1.(input)  strTarget       = テーブル選択
        '                                  "ku_mast", "logic", "kum_exya" のいずれか
        '     2.(input)  strCtlFileName  = 指定した .ctl ファイルのパス
        '                                  省略時は strTarget に応じた既定のファイルを使用
        '     3.(input)  strCsvFileName  = インポート元の .csv ファイルのパス
        '                                  省略時は strTarget に応じた既定のファイルを使用
        '   <戻り値>
        '     成功   : 書き込み件数
        '     失敗   : ""
        '
        '   <入力仕様>
        '     ctl ファイル (テキスト)
        '       load data
        '       into table KU_MASTE_DBF
        '       truncate
        '       fields terminated by ','optionally enclosed by '"'
        '       trailing nullcols
        '       (col1   ,col2   ,col3   ,col4   ,col5   ,col6   ...)
        '
        '     テーブル名 : "into table " の後
        '     列名       : カッコ内をカンマで区切ったもの
        '
        '     csv ファイル (テキスト)
        '       各行はテーブルの1レコードに相当する。
        '       各項目はダブルクォートで囲み、カンマで区切る。
        '       各項目の値にカンマ、ダブルクォートは含めない。
        '----------------------------------------------------------------
        Dim objRead As StreamReader
        Dim strWork1 As String

        Dim strNewCtlFileName As String = ""      'win3 にコピーされた ctl ファイル名
        Dim strNewCsvFileName As String = ""      'win3 にコピーされた csv ファイル名

        Dim strNewFileData As String

        Dim strInsertColumnList As String                      'INSERT対象列リスト
        Dim strTargetTable As String                           'インポート先テーブル
        Dim strInsertValues As String = ""                     'INSERTコマンドのValue部分
        Dim objRead2 As StreamReader
        Dim strColumnNames() As String

        OraExecSqlLoader2 = ""
        Dim drInsert As OleDbCommand
        Dim conInsert As OleDbConnection = Nothing
        Dim objRead3 As StreamReader = Nothing

        Try
            If strCtlFileName = "" And strCsvFileName = "" Then
                Select Case strTarget
                    Case "ku_mast"          '区分医薬品
                        strCtlFileName = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_BUILD_CTL_NEW_KUMAST")
                        strCsvFileName = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_BUILD_CSV_NEW_KUMAST")
                    Case "logic"            '検査値判定
                        strCtlFileName = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_BUILD_CTL_NEW_LOGIC")
                        strCsvFileName = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_BUILD_CSV_NEW_LOGIC")
                    Case "kum_exya"         '区分医薬品
                        ' These kum_exya names have no "$" prefix, unlike the ones in
                        ' OraExecSqlLoader.
                        strCtlFileName = gstrCdDrive & "\server\dbf\ora_build_new_kum_exya.ctl"
                        strCsvFileName = gstrCdDrive & "\server\dbf\ora_build_new_kum_exya.csv"
                End Select
            End If

            Call Log.Write("■データのインポート")

            'ctl, csv ファイルを win3 にコピー
            strNewCtlFileName = gstrDrsDir + "\win3\" + Path.GetFileName(strCtlFileName)
            strNewCsvFileName = gstrDrsDir + "\win3\" + Path.GetFileName(strCsvFileName)

            SystemIO.FileCopy(strCtlFileName, strNewCtlFileName, "", True)
            SystemIO.FileCopy(strCsvFileName, strNewCsvFileName, "", True)

            objRead = New StreamReader(strNewCtlFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
            strNewFileData = objRead.ReadToEnd
            objRead.Close()

            '(　col1　,　col2　, ..)　の部分を取り出す
            strInsertColumnList = MidB(strNewFileData, InStr(strNewFileData, "("), InStr(strNewFileData, ")") - InStr(strNewFileData, "(") + 1)
            'カラム名を()部分から抜き出す
            strColumnNames = strInsertColumnList.Replace("(", "").Replace(")", "").Split(",")

            strTargetTable = ""

            'テーブル名を取得する (例: into table KU_MASTE_DBF)
            objRead2 = New StreamReader(strNewCtlFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
            ' The table name comes from the first line containing lowercase "into table ", with
            ' that text removed and the rest trimmed, e.g. "into table KU_MASTE_DBF" gives
            ' KU_MASTE_DBF; the match is case-sensitive.
            Do While objRead2.Peek() > -1
                strWork1 = objRead2.ReadLine() '1行入力
                If InStr(strWork1, "into table ") <> 0 Then
                    strTargetTable = Trim(strWork1.Replace("into table ", ""))
                    Exit Do
                End If
            Loop
            objRead2.Close()

            Dim strColumnType() As String
            strColumnType = Nothing

            ' Each column is looked up separately and its type upper-cased; a lookup that finds
            ' nothing gives "", which is handled as an unquoted value below.
            For i As Integer = 0 To UBound(strColumnNames)
                ReDim Preserve strColumnType(i)
                strColumnType(i) = UCase(OraGetColumnType(strTargetTable, strColumnNames(i)))
            Next

            'INSERT文の先頭部分を作成する
            strInsertValues = ""
            ' The prefix has the form " insert into T (col1,col2) values  (", and each row's
            ' values are appended to a copy of it.
            strInsertValues &= " insert into " + strTargetTable
            strInsertValues &= " " + strInsertColumnList
            strInsertValues &= " values "
            strInsertValues &= " ("

            Dim dblRecordCount As Double
            frmMain.lblMsg.Text = "データをインポート中...  "
            ' One connection is held for every row and is closed in Finally.
            conInsert = CreateOraOleDbConnection()

            objRead3 = New StreamReader(strNewCsvFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Do While objRead3.Peek() > -1
                Dim strCsvData() As String
                '","で区切られた1行を項目に分割する
                strCsvData = objRead3.ReadLine.Replace(""",""", vbTab).Split(vbTab)

                Dim strSQL As String
                strSQL = strInsertValues

                drInsert = conInsert.CreateCommand()

                ' Fields are matched to column types by position, so the CSV field order must
                ' follow the control file's column list.
                For i2 As Integer = 0 To UBound(strCsvData)
                    strCsvData(i2) = strCsvData(i2).Replace("""", "")
                    ' For KU_MASTE_DBF every single quote becomes "~" here; only the KU_NAME0C50
                    ' column is turned back after the loop, so "~" stays in other columns.
                    If strTargetTable = "KU_MASTE_DBF" Then
                        strCsvData(i2) = strCsvData(i2).Replace("'", "~")
                    End If

                    Dim strColumnName As String
                    strColumnName = strColumnType(i2)

                    ' Character and date columns become quoted literals with inner quotes doubled;
                    ' every other type is inserted as the raw text.
                    Select Case strColumnName
                        Case "CHAR", "VARCHAR2", "DATE"
                            strSQL &= "'" + strCsvData(i2).Replace("'", "''") + "',"
                        Case Else
                            strSQL &= strCsvData(i2) + ","
                    End Select

                Next
                '一番最後の","を削除する
                strSQL = MidB(strSQL, 1, LenB(strSQL) - 1)
                ' The trailing comma is cut before the list is closed, e.g. " insert into T (a,b)
                ' values  ('x',1 )".
                strSQL &= " )"

                'インポートの実行
                drInsert.CommandText = strSQL
                ' A failing row throws out of the loop into Catch, so no count is returned even
                ' though earlier rows were inserted.
                drInsert.ExecuteNonQuery()
                drInsert.Dispose()

                dblRecordCount += 1

                ' The label shows a running count with separators, e.g. 12345 as "12,345".
                frmMain.lblMsg.Text = "データをインポート中...  " & dblRecordCount.ToString("#,##0")

                ' DoEvents lets the form repaint the progress label during a long import.
                System.Windows.Forms.Application.DoEvents()
            Loop
            objRead3.Close()


            frmMain.lblMsg.Text = ""

            If strTargetTable = "KU_MASTE_DBF" Then
                Dim strSql1 As String
                ' This turns every "~" in KU_NAME0C50 into a single quote, including any "~" that
                ' was in the CSV itself.
                strSql1 = "update KU_MASTE_DBF set KU_NAME0C50 = REPLACE(KU_NAME0C50, '~', '''')"
                drInsert = conInsert.CreateCommand()
                drInsert.CommandText = strSql1
                drInsert.ExecuteNonQuery()
                drInsert.Dispose()
            End If

            Call Log.Write("  テーブル名    : " + strTargetTable)
            Call Log.Write("  csvファイル名 : " + strNewCsvFileName)
            Call Log.Write("  書き込み件数  : " + dblRecordCount.ToString("#,##0") + "件")
            Call Log.Write("----------------------------------------------------------")

            ' The return value has no separators, e.g. "12345".
            OraExecSqlLoader2 = dblRecordCount.ToString()

        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "OraExecSqlLoader2()", _
                         MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        Finally
            ' Finally releases the CSV reader and the connection even after an error.
            If objRead3 IsNot Nothing Then objRead3.Close()
            If conInsert IsNot Nothing Then
                conInsert.Close()
                conInsert.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the DATA_TYPE of one column from USER_TAB_COLUMNS, which covers only tables owned by
    ''' the connected user, or "" when no row matches or an error occurs. Names must match the
    ''' dictionary exactly, which for unquoted Oracle identifiers means upper case. Each call opens
    ''' its own connection.
    ''' </summary>
    Public Function OraGetColumnType(ByVal strTableName As String, _
                                 ByVal strColumnName As String) As String
        '----- <機能説明> -----------------------------------------------
        '   テーブルの列の型情報取得
        '   <引数>
        '     1.(input)  対象テーブル名
        '     2.(input)  Column名
        '   <戻り値>
        '     "VARCHAR2", "CHAR", "DATE", "NUMBER" などの型名
        '     ""            取得失敗
        '----------------------------------------------------------------

        Dim strResult As String = ""

        Dim conSelect As OleDbConnection = Nothing
        Dim drSelect As OleDbCommand = Nothing
        Dim drsSelect As OleDbDataReader = Nothing
        Dim strSQL As String

        Try

            conSelect = CreateOraOleDbConnection()
            drSelect = conSelect.CreateCommand()

            strSQL = ""
            strSQL &= " select *"
            strSQL &= "   from USER_TAB_COLUMNS"
            ' OleDb binds the "?" markers by position, so the parameters must be added in
            ' TABLE_NAME, COLUMN_NAME order.
            strSQL &= "  where TABLE_NAME  = ?"
            strSQL &= "    and COLUMN_NAME = ?"

            drSelect.CommandText = strSQL
            drSelect.Parameters.AddWithValue("TABLE_NAME", Trim(strTableName))
            ' Tabs and line breaks are removed from the column name, and it is trimmed, because
            ' names split from the control file carry that layout.
            drSelect.Parameters.AddWithValue("COLUMN_NAME", Trim(strColumnName.Replace(vbTab, "").Replace(vbNewLine, "")))
            drsSelect = drSelect.ExecuteReader()
            If drsSelect.Read = True Then
                strResult = Trim(drsSelect.Item("DATA_TYPE").ToString())
            End If
            drsSelect.Close()
            drSelect.Dispose()
            conSelect.Close()
            conSelect.Dispose()

        Catch ex As Exception
            Call comfn.MessageBoxShow(ex.Message, "OraGetColumnType()", _
                         MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)

        Finally
            ' The cleanup is repeated in Finally so the reader, command and connection are also
            ' released when the query throws.
            If drsSelect IsNot Nothing Then drsSelect.Close()
            If drSelect IsNot Nothing Then drSelect.Dispose()
            If conSelect IsNot Nothing Then
                conSelect.Close()
                conSelect.Dispose()
            End If
        End Try

        Return strResult
    End Function

End Class
