' Runs installer maintenance steps against an Oracle database and the local file system, using OLE
' DB connections from clsUpdateServer.CreateOraOleDbConnection and logging each SQL statement and
' step through Log. RecoveryKusuridbf rebuilds KUSURI_DBF with NUMBER columns when KU_TEN0F4 is
' still BINARY_FLOAT. It moves the rows through a kusuri_dbf_taihi copy, which it checks for with
' isExistsTable, and then confirms that a record with KU_ID0B1 '00' and KU_NCODE0I2 0 exists.
' DropBackupTables removes leftover tables whose names match backup patterns, and that copy table
' is among them. prepareBrainsUpdateDownloader installs a downloader folder, fills placeholders in
' its XML file and places a menu shortcut, and execDrsSnap runs a snapshot batch file with a time
' limit.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Text

Partial Module mdlMain


    ''' <summary>
    ''' KUSURI_DBFのカラム型調整
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function RecoveryKusuridbf() As Boolean

        ' The function value starts as False, so an exception caught below, which only logs, ends
        ' the function with False; the explicit Return statements give the other outcomes.
        RecoveryKusuridbf = False
        Log.Write("--- ↓KUSURI_DBFのカラム型調整 ---")

        Try
            Dim blnExec As Boolean = False

            Dim strSql As New StringBuilder

            ' KUSURI_DBFのカラム型調整チェック
            Using OleCn As OleDbConnection = clsUpdateServer.CreateOraOleDbConnection
                ' Only the type of KU_TEN0F4 decides whether the table is rebuilt; the other
                ' columns that become NUMBER below are not checked.
                strSql.Length = 0
                strSql.Append("select ")
                strSql.Append("  DATA_TYPE ")
                strSql.Append("from ")
                strSql.Append("  USER_TAB_COLUMNS ")
                strSql.Append("where ")
                strSql.Append("      TABLE_NAME = 'KUSURI_DBF' ")
                strSql.Append("  and COLUMN_NAME = 'KU_TEN0F4' ")
                Using cmd As New OleDbCommand(strSql.ToString, OleCn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    Using dr As OleDbDataReader = cmd.ExecuteReader
                        ' If the column is missing, dr.Read is False and blnExec stays False, so
                        ' the table is treated as already adjusted and skipped. The type name is
                        ' upper-cased before comparing, so its case does not matter.
                        If dr.Read Then
                            If dr("DATA_TYPE").ToString.ToUpper = "BINARY_FLOAT" Then
                                blnExec = True
                            End If
                        End If
                    End Using
                End Using
            End Using

            ' Returning here makes the step repeatable: once KU_TEN0F4 is no longer BINARY_FLOAT,
            ' later runs log the skip and return True without touching any data.
            If Not blnExec Then
                Log.Write("調整済みのためスキップ")
                Return True
            End If

            ' The rebuild is a chain of DDL statements with no transaction around them, and in
            ' Oracle each DDL commits on its own. A failure part way therefore leaves the steps
            ' already done, while the rows stay in kusuri_dbf_taihi.
            Using Cn As OleDbConnection = clsUpdateServer.CreateOraOleDbConnection
                ' 存在している場合は退避PF_テーブルを削除する
                If isExistsTable(Cn, "kusuri_dbf_taihi") Then
                    Using cmd As New OleDbCommand("drop table kusuri_dbf_taihi", Cn)
                        Log.Write("[SQL] " & cmd.CommandText)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
                ' 退避テーブル作成
                Using cmd As New OleDbCommand("create table kusuri_dbf_taihi as select * from kusuri_dbf", Cn)
                    ' Create table as select copies the rows and column types but not the primary
                    ' key or indexes; those are created again after the reload.
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using
                ' KUSURI_DBF削除
                Using cmd As New OleDbCommand("drop table kusuri_dbf", Cn)
                    ' Dropping KUSURI_DBF also removes its primary key and indexes, which is why
                    ' each one is recreated further down.
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using

                ' KUSURI_DBF作成
                strSql.Length = 0
                ' The column order here must match the original table, because the reload uses
                ' insert ... select * and pairs columns by position. The F4 columns are declared
                ' as plain NUMBER, and the reload converts the copied values into them.
                strSql.Append("CREATE TABLE KUSURI_DBF ( ")
                strSql.Append("  RECNO                NUMBER(10, 0) NOT NULL, ")
                strSql.Append("  DELFLG               CHAR(1), ")
                strSql.Append("  KU_ID0B1             CHAR(2), ")
                strSql.Append("  KU_NCODE0I2          NUMBER(5, 0), ")
                strSql.Append("  KU_NAME0C50          CHAR(50), ")
                strSql.Append("  KU_YOMI0Y3           CHAR(6), ")
                strSql.Append("  KU_KCODE0C12         CHAR(12), ")
                strSql.Append("  KU_TANNI0B2          CHAR(4), ")
                strSql.Append("  KU_TEN0F4            NUMBER, ")
                strSql.Append("  KU_DAYS0B1           CHAR(2), ")
                strSql.Append("  KU_VOL0F4            NUMBER, ")
                strSql.Append("  KU_CC0F4             NUMBER, ")
                strSql.Append("  KU_TIMES0B2          CHAR(4), ")
                strSql.Append("  KU_GENKA0F4          NUMBER, ")
                strSql.Append("  KU_LOGIC0I4          NUMBER(11, 0), ")
                strSql.Append("  KU_FLAG0B2           CHAR(4), ")
                strSql.Append("  KU_FLAG20B4          CHAR(8), ")
                strSql.Append("  KU_LOGIC20I4         NUMBER(11, 0), ")
                strSql.Append("  KU_MAKER0I2          NUMBER(5, 0), ")
                strSql.Append("  KU_DCODE0C6          CHAR(6), ")
                strSql.Append("  KU_KIGEN0I4          NUMBER(11, 0), ")
                strSql.Append("  KU_SEQ0B1            CHAR(2), ")
                strSql.Append("  KU_CDAYS0I2          NUMBER(5, 0), ")
                strSql.Append("  KU_JNVOL0F4          NUMBER, ")
                strSql.Append("  KU_JTVOL0F4          NUMBER, ")
                strSql.Append("  KU_KMAS0C9           CHAR(9), ")
                strSql.Append("  KU_GCODE0C30         CHAR(30), ")
                strSql.Append("  KU_MKUBUN0C15        CHAR(15), ")
                strSql.Append("  KU_DENCD0C9          CHAR(9), ")
                strSql.Append("  ADDTIME0B5           CHAR(10), ")
                strSql.Append("  DBHNDL0I2            NUMBER(5, 0), ")
                strSql.Append("  UPDTIME0B5           CHAR(10), ")
                strSql.Append("  KU_ZORO0B1           CHAR(2))")

                Using cmd As New OleDbCommand(strSql.ToString, Cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using

                ' KUSURI_DBFのデータ削除
                Using cmd As New OleDbCommand("delete from kusuri_dbf", Cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using

                ' 値を戻す
                Using cmd As New OleDbCommand("insert into kusuri_dbf Select * from kusuri_dbf_taihi", Cn)
                    ' All rows come back in one statement. If a value does not fit its new column,
                    ' this statement raises an error and the function returns False; KUSURI_DBF is
                    ' then left empty while kusuri_dbf_taihi still holds the data.
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using

                ' The primary key is added only after the reload. A duplicate RECNO in the copied
                ' rows makes this statement fail, and the function returns False.
                Using cmd As New OleDbCommand("ALTER TABLE KUSURI_DBF ADD CONSTRAINT KUSURI_DBF_RECNO PRIMARY KEY (RECNO)", Cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using

                ' Each unique index ends with RECNO, which is already a non-null primary key, so
                ' these indexes cannot reject a row that the key accepts. They only restore
                ' lookups on their leading columns.
                Using cmd As New OleDbCommand("CREATE UNIQUE INDEX KUTABA_NDX On KUSURI_DBF(KU_LOGIC20I4, RECNO)", Cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using

                Using cmd As New OleDbCommand("CREATE UNIQUE INDEX KU_DCODE_NDX On KUSURI_DBF(KU_DCODE0C6, KU_NCODE0I2, RECNO)", Cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using

                Using cmd As New OleDbCommand("CREATE UNIQUE INDEX KU_IDCOD_NDX On KUSURI_DBF(KU_ID0B1, KU_NCODE0I2, KU_SEQ0B1, RECNO)", Cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using
                Using cmd As New OleDbCommand("CREATE UNIQUE INDEX KU_IDYOM_NDX On KUSURI_DBF(KU_ID0B1, KU_YOMI0Y3, KU_NCODE0I2, RECNO)", Cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using
                Using cmd As New OleDbCommand("CREATE UNIQUE INDEX KU_KCODE_NDX On KUSURI_DBF(KU_KCODE0C12, KU_NCODE0I2, RECNO)", Cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using
                Using cmd As New OleDbCommand("CREATE UNIQUE INDEX KU_MKUBU_NDX On KUSURI_DBF(KU_MKUBUN0C15, KU_NCODE0I2, RECNO)", Cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using
                Using cmd As New OleDbCommand("CREATE UNIQUE INDEX KU_YOMI_NDX On KUSURI_DBF(KU_YOMI0Y3, KU_NCODE0I2, RECNO)", Cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' 有効期間レコード確認
            Using Cn As OleDbConnection = clsUpdateServer.CreateOraOleDbConnection
                ' This check is reached only after a rebuild, because the skip path returned
                ' earlier. It uses a fresh connection, since the rebuild connection has already
                ' been disposed.
                strSql.Length = 0
                strSql.Append("select * ")
                strSql.Append("from ")
                strSql.Append("  KUSURI_DBF ")
                strSql.Append("where ")
                strSql.Append("      KU_ID0B1 = '00' ")
                strSql.Append("  and KU_NCODE0I2 = 0 ")

                ' リカバリしたデータ確認
                Using cmd As New OleDbCommand(strSql.ToString, Cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    Using dr As OleDbDataReader = cmd.ExecuteReader
                        ' HasRows is enough, so no row is read. When no matching record exists,
                        ' the user sees a message and False is returned, but the rebuilt table is
                        ' kept as it is.
                        If Not dr.HasRows Then
                            MessageBox.Show("KUSURI_DBFに有効期間レコードが存在しません。マスタ更新を中止します。")
                            Return False
                        End If
                    End Using
                End Using
            End Using

            Return True

        Catch ex As Exception
            ' Only the message is logged, and the function ends with the False set at the start.
            ' The Finally line closes the log section on every path, the early returns included.
            Log.Write(ex.Message)
        Finally
            Log.Write("--- ↑KUSURI_DBFのカラム型調整 ---")
        End Try

    End Function

    ''' <summary>
    ''' テーブル存在チェック
    ''' </summary>
    ''' <param name="cn"></param>
    ''' <param name="strTableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function isExistsTable(ByVal cn As OleDbConnection, ByVal strTableName As String) As Boolean
        Dim sel As String
        Dim Table As System.Data.DataTable
        Dim r() As DataRow

        ' The filter uses DataTable.Select expression syntax with the name in single quotes.
        ' Oracle stores unquoted table names in upper case while the caller passes lower case, so
        ' the match relies on the returned table's CaseSensitive setting, which is False by
        ' default.
        sel = "TABLE_NAME='" & strTableName & "'"

        ' The restriction array filters on catalog, schema, name and type, in that order. Only the
        ' type is set, so all tables visible to the connection are fetched and the name is matched
        ' in memory, across every schema.
        Table = cn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, _
                                          New Object() {Nothing, _
                                                        Nothing, _
                                                        Nothing, _
                                                        "TABLE"})

        r = Table.Select(sel)

        ' UBound of an empty result array is -1, which gives False. Several matches, such as the
        ' same name in different schemas, still give True.
        If UBound(r) >= 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' BRAINSファイル更新ダウンローダの事前準備
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub prepareBrainsUpdateDownloader()
        Try
            ' The source folder sits under the application path and the destination under the DRS
            ' directory; both come from globals set elsewhere.
            Dim srcDir As String = gstrAppPath & "\BRAINSファイル更新ダウンローダ"
            Dim destDir As String = gstrDrsDir & "\BRAINSファイル更新\BRAINSファイル更新ダウンローダ"

            ' プログラムにバイナリが無ければ何もしない
            If Not System.IO.Directory.Exists(srcDir) Then
                Exit Sub
            End If

            ' 既にインストールしているならば何もしない
            If System.IO.Directory.Exists(destDir) Then
                ' An existing destination ends the whole step, so the server copy, XML rewrite and
                ' shortcut below run only on the run that first creates the folder. A copy that
                ' failed and was removed is tried again on the next run.
                Exit Sub
            End If

            Log.Write("")
            Log.Write("-----   ↓ BRAINSファイル更新ダウンローダ  事前準備    -----")

            ' BRAINSファイル更新ダウンローダフォルダをコピーする
            Try
                Log.Write("フォルダコピー : " & srcDir & " → " & destDir)
                ' Copy errors are logged and the partial folder is removed, and the steps below still run.
                ' OnlyErrorDialogs can still show a dialog to the user.
                My.Computer.FileSystem.CopyDirectory(srcDir, destDir, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
            Catch ex As Exception
                Log.Write(ex.Message)
                If System.IO.Directory.Exists(destDir) Then
                    System.IO.Directory.Delete(destDir, True)
                End If
            End Try

            ' ファイル/フォルダの場所が書いてあるxmlファイルのフォルダ情報を書き換える  - ここから
            Dim servicename As String = "BRAINSファイル更新"
            Dim regKey As Microsoft.Win32.RegistryKey

            ' レジストリを読み込む
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\jaltebex\" & servicename)
            ' The key is looked up first in the native view and then under Wow6432Node. If neither
            ' exists, the server copy and XML rewrite are skipped, but the shortcut part still
            ' runs.
            If regKey Is Nothing Then   ' レジストリが見つからない
                regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\jaltebex\" & servicename, False)
            End If

            If regKey IsNot Nothing Then
                Dim serverFileDir As String = CType(regKey.GetValue("FileDir"), String)
                regKey.Close()

                ' プログラムのBRAINSファイル更新ダウンローダフォルダからserverのフォルダにコピー
                Dim serverDir As String = serverFileDir & "\BRAINSファイル更新ダウンローダ"

                ' Files are found recursively but written flat, because only the file name is
                ' kept: srcDir\sub\a.dll goes to serverDir\a.dll. Existing files are never
                ' replaced, so the first of two same-named files wins. The server folder must
                ' already exist, and copy errors are ignored.
                If System.IO.Directory.Exists(serverDir) Then
                    For Each fileName As String In System.IO.Directory.GetFiles(srcDir, "*", System.IO.SearchOption.AllDirectories)
                        Dim outFileName = serverDir & "\" & System.IO.Path.GetFileName(fileName)
                        If Not System.IO.File.Exists(outFileName) Then
                            Log.Write("コピー : " & fileName & " → " & outFileName)
                            Try
                                System.IO.File.Copy(fileName, outFileName, True)
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                End If

                ' drs_localのBRAINSファイル更新ダウンローダフォルダにあるxmlファイルを書き換える
                Dim xmlFileName As String = destDir & "\BRAINSファイル更新ダウンローダ.xml"
                ' The XML file is read and written back whole as UTF-8. If it is empty, it is
                ' rewritten empty and no placeholder is replaced.
                If System.IO.File.Exists(xmlFileName) Then
                    ' xmlファイルの内容を文字列で読み込む
                    Dim strContent As String = ""
                    Using sr As New System.IO.StreamReader(xmlFileName, System.Text.Encoding.GetEncoding("utf-8"))
                        strContent = sr.ReadToEnd()
                    End Using

                    ' {serverfiledir}, {hospname}, {hosptel}を置き換える
                    If Not String.IsNullOrEmpty(strContent) Then
                        ' FileDir from the registry fills {serverfiledir}, and
                        ' SystemIO.getHomedat(1) and getHomedat(4) fill the other two
                        ' placeholders. Hyphens are removed from the second value, so "012-345"
                        ' becomes "012345". Each Replace changes every occurrence of its
                        ' placeholder.
                        Dim localFilesDir = serverFileDir
                        Dim hospName As String = SystemIO.getHomedat(1)
                        Dim hospTel As String = SystemIO.getHomedat(4).Replace("-", "")

                        ' {serverfiledir} -> サーバーのファイルフォルダ
                        strContent = strContent.Replace("{serverfiledir}", localFilesDir)
                        Log.Write(xmlFileName & ": {serverfiledir} → " & localFilesDir)

                        ' {hospname} -> 病院名
                        strContent = strContent.Replace("{hospname}", hospName)
                        Log.Write(xmlFileName & ": {hospname} → " & hospName)

                        ' {hosptel} -> 電話番号（ハイフンなし）
                        strContent = strContent.Replace("{hosptel}", hospTel)
                        Log.Write(xmlFileName & ": {hosptel} → " & hospTel)

                    End If

                    ' xmlファイルを保存
                    Using sw As New System.IO.StreamWriter(xmlFileName, False, System.Text.Encoding.GetEncoding("utf-8"))
                        sw.Write(strContent)
                    End Using
                End If
            End If
            ' ファイル/フォルダの場所が書いてあるファイルを書き換える   -  ここまで

            Log.Write("  ----- ↓ ショートカットをメニューに追加  -----")
            Try
                Dim strBrainsFolder As String = "BRAINS20"

                Dim userName As String = System.Environment.UserName
                Dim strAllUserFolderName As String = "C:\ProgramData\Microsoft\Windows\Start Menu\Programs"
                Dim strBrainsFolderName As String = ""

                ' Windows7以降はホーム・フォルダの置き場所が変わる
                Dim os As String = SystemIO.getOSver()
                Log.Write("os = " & os)
                ' Only the exact string "7" keeps the ProgramData start-menu path set above; any
                ' other value from getOSver takes this branch.
                If os <> "7" Then
                    strAllUserFolderName = Replace(strAllUserFolderName, userName, "All Users")
                    ' For any version string other than "7", the path is rebuilt under the root of
                    ' the system drive, e.g. "C:\Documents and Settings\All Users\..." (Mono has no
                    ' System folder to take the drive from).
                    strAllUserFolderName = Environment.GetEnvironmentVariable("SystemDrive") & "\Documents and Settings\All Users\スタート メニュー\プログラム"
                End If
                Log.Write("AllUserFolderName = " & strAllUserFolderName)

                ' 固定のフォルダ以下にあるBRAINSファイルフォルダを取得
                If System.IO.Directory.Exists(strAllUserFolderName) Then
                    ' GetFileSystemEntries returns both files and folders whose names start with
                    ' strBrainsFolder, so Directory.Exists keeps folders only and the first one
                    ' returned is used. If none is found, strBrainsFolderName stays empty and no
                    ' shortcut is placed.
                    For Each dirName As String In System.IO.Directory.GetFileSystemEntries(strAllUserFolderName, strBrainsFolder & "*")
                        If System.IO.Directory.Exists(dirName) Then
                            strBrainsFolderName = dirName
                            Exit For
                        End If
                    Next

                    Log.Write("BrainsFolderName = " & strBrainsFolderName)
                End If

                If strBrainsFolderName <> "" Then
                    Dim srcLink As String = destDir & "\BRAINSファイル更新ダウンローダ.lnk"

                    ' A shortcut already in the menu folder is left alone, so the drive change and
                    ' the copy happen only while it is absent.
                    If System.IO.File.Exists(strBrainsFolderName & "\" & System.IO.Path.GetFileName(srcLink)) Then
                        Log.Write("ファイルあり : " & strBrainsFolderName & "\" & System.IO.Path.GetFileName(srcLink))
                    Else
                        ' ショートカットのリンク先が c:\drs* を指していればドライブ名を変更する
                        If MidB(gstrDrsDir.ToLower, 1, 2) <> "c:" Then
                            Dim wsh As New IWshRuntimeLibrary.WshShellClass
                            Dim shortcut As IWshRuntimeLibrary.WshShortcut = CType(wsh.CreateShortcut(srcLink), IWshRuntimeLibrary.WshShortcut)
                            Dim beforeLink As String = shortcut.TargetPath
                            shortcut.TargetPath = Replace(LCase(shortcut.TargetPath), "c:", MidB(gstrDrsDir.ToLower, 1, 2))
                            shortcut.WorkingDirectory = Replace(LCase(shortcut.WorkingDirectory), "c:", MidB(gstrDrsDir.ToLower, 1, 2))
                            shortcut.Save()
                            Log.Write("リンク先変更 : " & beforeLink & " → " & shortcut.TargetPath)
                        End If

                        Try
                            ' Overwrite is True, although this branch is reached only when the
                            ' target is absent. A failure is logged with both paths and does not
                            ' stop the method.
                            System.IO.File.Copy(srcLink, strBrainsFolderName & "\" & System.IO.Path.GetFileName(srcLink), True)
                            Log.Write("コピー : " & srcLink & " → " & strBrainsFolderName & "\" & System.IO.Path.GetFileName(srcLink))
                        Catch ex As Exception
                            Log.Write("コピー失敗 : " & ex.Message & " " & srcLink & " → " & strBrainsFolderName & "\" & System.IO.Path.GetFileName(srcLink))
                        End Try
                    End If
                End If
            Catch ex As Exception
                Log.Write(ex.Message)
            Finally
                Log.Write("  ----- ↑ ショートカットをメニューに追加  -----")
            End Try

        Catch ex As Exception
            Log.Write(ex.Message)
        Finally
            Log.Write("  ----- ↑ BRAINSファイル更新ダウンローダ  -----")
        End Try
    End Sub

    ''' <summary>
    ''' スナップショット取得
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub execDrsSnap()
        ' The batch file path is fixed under the win3 folder of the DRS directory; when the file
        ' is missing, only a log line is written.
        Dim strBatFile As String = gstrDrsDir & "\win3\belsadex_DRSスナップショット＆プロセス一覧.bat"
        ' バッチファイルがあれば実行する
        Try
            If System.IO.File.Exists(strBatFile) Then
                ' WaitForExit(180000) waits at most three minutes. If the batch is still running
                ' then, the call returns False, which is ignored, and installation continues with
                ' the process still running. The log line is written after the wait.
                Process.Start(strBatFile).WaitForExit(180000)
                Log.Write("実行 : " & strBatFile & NowDateTime())
            Else
                Log.Write("実行 : ファイルなしのため未実行 - " & strBatFile & NowDateTime())
            End If
        Catch ex As Exception
            Log.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' 過去の退避テーブルを削除する
    ''' </summary>
    ''' <remarks></remarks>
    Private Function DropBackupTables() As Boolean
        Dim strSql As New StringBuilder

        Log.Write("--- ↓過去の退避テーブル削除 ---")

        Try
            Using OleCn As OleDbConnection = clsUpdateServer.CreateOraOleDbConnection
                strSql.Length = 0
                strSql.Append("select ")
                strSql.Append("    TABLE_NAME ")
                strSql.Append("from ")
                strSql.Append("    USER_TABLES ")
                strSql.Append("where ")
                ' In LIKE, an underscore matches any single character. So '%_TMP%' matches any
                ' name with TMP after at least one character, and '%_TAIHI' matches any name
                ' ending in TAIHI, KUSURI_DBF_TAIHI from RecoveryKusuridbf included. 'BACKUP%' is
                ' already covered by 'BACK%'.
                strSql.Append("      (TABLE_NAME like 'BACK%' ")
                strSql.Append("    or TABLE_NAME like 'BACKUP%' ")
                strSql.Append("    or TABLE_NAME like '%_BAK%' ")
                strSql.Append("    or TABLE_NAME Like '%_BACK%' ")
                strSql.Append("    or TABLE_NAME like '%_BK%' ")
                strSql.Append("    or TABLE_NAME like '%_TMP%' ")
                strSql.Append("    or TABLE_NAME like '%_TAIHI') ")
                ' The four listed names are kept even though they match a pattern above.
                strSql.Append("   and (TABLE_NAME not in('A_TMP一般診断リスト', 'A_TMP病名マスタ', 'EVT_REGISTRY_BACKLOG', 'XML_POOL_BK')) ")
                strSql.Append("order by ")
                strSql.Append("    TABLE_NAME ")

                Using cmd As New OleDbCommand(strSql.ToString, OleCn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    Using dr As OleDbDataReader = cmd.ExecuteReader
                        ' Finding no matching table counts as success, not as an error.
                        If Not dr.HasRows Then
                            Log.Write("該当テーブルなしのため終了")
                            Return True
                        End If
                        Do While dr.Read
                            ' 漢字が含まれているテーブル名を除外する（削除時に問題が発生したため）
                            If System.Text.RegularExpressions.Regex.IsMatch(dr.Item("TABLE_NAME").ToString(), "[\p{IsCJKUnifiedIdeographs}\p{IsCJKCompatibilityIdeographs}\p{IsCJKUnifiedIdeographsExtensionA}]|[\uD840-\uD869][\uDC00-\uDFFF]|\uD869[\uDC00-\uDEDF]") Then
                                Log.Write("[漢字が含まれているので対象外] " & dr.Item("TABLE_NAME").ToString())
                                Continue Do
                            End If

                            ' The name is wrapped in double quotes with any inner quote doubled,
                            ' so Oracle drops the table by its exact stored name, case and symbols
                            ' included.
                            Using cmd2 As New OleDbCommand("drop table """ & dr.Item("TABLE_NAME").ToString.Replace("""", """""") & """", OleCn)
                                Log.Write("[SQL] " & cmd2.CommandText)
                                ' Each drop has its own handler, so a failure is logged and the
                                ' loop moves to the next name. Such failures still leave the
                                ' function returning True.
                                Try
                                    cmd2.ExecuteNonQuery()
                                Catch ex As Exception
                                    Log.Write("[ERR] " & ex.Message)
                                End Try
                            End Using
                        Loop
                    End Using
                End Using
            End Using
            Return True
        Catch ex As Exception
            ' Only a failure of the connection or the query reaches here, and the function then
            ' returns its default False.
            Log.Write(ex.Message)
        Finally
            Log.Write("--- ↑過去の退避テーブル削除 ---")
        End Try

    End Function

End Module
