' Post-install housekeeping for mdlMain: it adds a launch argument to matching shortcuts, copies a
' tools shortcut into the Start menu and onto the desktop, points a key in onlinesk.ini at a
' folder on the request server, and rebuilds the DRSTBL_INFO catalogue table from the database's
' table and index metadata. Every path is derived from the module-level gstrDrsDir. Progress and
' failures go to Log rather than to the caller, except in execDBMAN_M, which rethrows. The two
' shortcut routines locate the all-users programs folder the same way, branching on whether
' SystemIO.getOSver() returns "7". None of the four members calls another, so their order is left
' to the caller.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.InteropServices
Imports IWshRuntimeLibrary

Partial Module mdlMain
    '8SCに起動オプションを設定
    Private Sub addOptionShortcut8SC()

        ' Looks for .lnk files under the first matching program-menu folder and then under the
        ' current user's desktop. Each shortcut whose target is gstrDrsDir\win3\nb8sc.exe and
        ' whose arguments are blank gets the argument /CNVTMPLTSBL2SC and is saved. Shortcuts that
        ' already carry any argument are left alone, so running this again changes nothing.
        Log.Write("")
        Log.Write("----- ↓ 8SCショートカットに起動オプションを設定  -----")

        Dim strUserName As String = System.Environment.UserName
        ' Starts from the current user's Programs folder; both branches below replace it with an
        ' all-users location.
        Dim strAllUserFolderName As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs)

        If SystemIO.getOSver() <> "7" Then
            strAllUserFolderName = Replace(strAllUserFolderName, strUserName, "All Users")

            '「C:\Documents and Settings\All Users」が隠しファイルで見えないため現在のシステムドライブを使う
            Dim di As New System.IO.DirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System))
            ' The root of the system folder, e.g. C:\ for C:\Windows\system32, gives C:\Documents
            ' and Settings\All Users\スタート メニュー\プログラム; this overwrites the Replace result just
            ' above.
            strAllUserFolderName = di.Root.FullName & "Documents and Settings\All Users\スタート メニュー\プログラム"
        Else
            ' When getOSver returns "7", the folder is built from the MidB result followed by
            ' :\ProgramData\Microsoft\Windows\Start Menu\Programs.
            strAllUserFolderName = MidB(strAllUserFolderName, 1, 1) & ":\ProgramData\Microsoft\Windows\Start Menu\Programs"
        End If

        ' Both the menu scan and the desktop scan sit inside this test, so if the all-users folder
        ' is missing no shortcut is touched, not even on the desktop.
        If System.IO.Directory.Exists(strAllUserFolderName) Then

            Dim astr20xxFolder As String = "BRAINS202004"
            Dim strBrainsFolderName As String = ""
            ' Takes the first entry matching the prefix that is a directory, passing over files
            ' with the same prefix; if several folders match, only the one listed first is
            ' scanned.
            For Each d As String In System.IO.Directory.GetFileSystemEntries(strAllUserFolderName, astr20xxFolder & "*")
                If System.IO.Directory.Exists(d) Then
                    strBrainsFolderName = d
                    Exit For
                End If
            Next
            Log.Write("> BRAINSメニュー = " & strBrainsFolderName)

            ' With no matching folder the name stays empty and the menu scan is skipped, but the
            ' desktop scan below still runs.
            If System.IO.Directory.Exists(strBrainsFolderName) Then
                ' AllDirectories includes shortcuts in subfolders of the menu folder.
                For Each f As String In System.IO.Directory.GetFiles(strBrainsFolderName, "*.lnk", System.IO.SearchOption.AllDirectories)

                    Dim sc As IWshRuntimeLibrary.WshShellClass
                    Dim link As IWshRuntimeLibrary.WshShortcut

                    sc = New IWshRuntimeLibrary.WshShellClass
                    ' CreateShortcut on an existing .lnk path loads that shortcut, so its
                    ' TargetPath and Arguments can be read and saved back.
                    link = CType(sc.CreateShortcut(f), IWshRuntimeLibrary.WshShortcut)

                    Try
                        ' The shortcut side is lower-cased and trimmed and the expected path only
                        ' lower-cased, so case differences match: e.g. a target of
                        ' D:\DRS\WIN3\NB8SC.EXE with gstrDrsDir d:\drs compares equal to
                        ' d:\drs\win3\nb8sc.exe.
                        If link.TargetPath.ToLower.Trim = (gstrDrsDir & "\win3" & "\" & "nb8sc.exe").ToLower AndAlso
                           link.Arguments.Trim = "" Then
                            link.Arguments = "/CNVTMPLTSBL2SC"
                            link.Save()
                            Log.Write("リンク先オプション追加 : " & f & "(" & link.TargetPath & " " & link.Arguments & ")")
                        End If
                    Catch ex As Exception
                        ' A failure on one shortcut is logged and the loop moves on to the next
                        ' file.
                        Log.Write("リンク先オプション追加失敗 : " & f & "(" & ex.Message & ")")
                    Finally
                        ' Both COM objects are released for every file, since each iteration
                        ' creates its own shell object and shortcut.
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(link)
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(sc)
                    End Try
                Next f
            End If

            ' DesktopDirectory is the current user's desktop; the same match-and-set rule as the
            ' menu loop applies to every shortcut found here, including subfolders.
            Dim strDeskTopFolderName As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)
            Log.Write("> デスクトップ = " & strDeskTopFolderName)

            If System.IO.Directory.Exists(strDeskTopFolderName) Then
                For Each f As String In System.IO.Directory.GetFiles(strDeskTopFolderName, "*.lnk", System.IO.SearchOption.AllDirectories)

                    Dim sc As IWshRuntimeLibrary.WshShellClass
                    Dim link As IWshRuntimeLibrary.WshShortcut

                    sc = New IWshRuntimeLibrary.WshShellClass
                    link = CType(sc.CreateShortcut(f), IWshRuntimeLibrary.WshShortcut)

                    Try
                        If link.TargetPath.ToLower.Trim = (gstrDrsDir & "\win3" & "\" & "nb8sc.exe").ToLower AndAlso
                           link.Arguments.Trim = "" Then
                            link.Arguments = "/CNVTMPLTSBL2SC"
                            link.Save()
                            Log.Write("リンク先オプション追加 : " & f & "(" & link.TargetPath & " " & link.Arguments & ")")
                        End If
                    Catch ex As Exception
                        Log.Write("リンク先オプション追加失敗 : " & f & "(" & ex.Message & ")")
                    Finally
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(link)
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(sc)
                    End Try
                Next f
            End If

        End If

        Log.Write("----- ↑ 8SCショートカットに起動オプションを設定  -----")

    End Sub

    '「UkeCheckResultチェック.lnk」があり、「c:」でない場合、メニューとデスクトップの両方から利用ができるようにする
    Private Sub setUkeCheckResultチェックLink()

        ' Copies gstrDrsDir\belsadex_tools\UkeCheckResultチェック.lnk into the first all-users menu
        ' folder whose name starts with the prefix in str20xxFolder and onto the current user's
        ' desktop. Any destination that already holds a file of that name is skipped.
        Log.Write("")
        Log.Write("  ----- ↓ ショートカットをメニューに追加  -----")
        Try
            ' This prefix is shorter than the one in addOptionShortcut8SC, so any folder whose
            ' name starts with these eight characters qualifies.
            Dim str20xxFolder As String = "BRAINS20"
            Dim strUserName As String = System.Environment.UserName

            '全ユーザのメニューに追加 - HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders\Common Programs	C:\ProgramData\Microsoft\Windows\Start Menu\Programs
            Dim strAllUserFolderName As String = "C:\ProgramData\Microsoft\Windows\Start Menu\Programs"
            Dim strBrainsFolderName As String = ""

            ' The hard-coded path above is used unchanged when getOSver returns "7"; for any other
            ' value it is rebuilt below from the system drive root.
            Dim strOSVER As String = SystemIO.getOSver()
            Log.Write("os = " & strOSVER)

            If strOSVER <> "7" Then
                strAllUserFolderName = Replace(strAllUserFolderName, strUserName, "All Users")

                '「C:\Documents and Settings\All Users」が隠しファイルで見えないため現在のシステムドライブを使う
                Dim di As New System.IO.DirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System))
                strAllUserFolderName = di.Root.FullName & "Documents and Settings\All Users\スタート メニュー\プログラム"
            End If
            Log.Write("AllUserFolderName = " & strAllUserFolderName)
            ' If the all-users folder is missing, strBrainsFolderName stays empty and the later
            ' test skips both the menu copy and the desktop copy.
            If System.IO.Directory.Exists(strAllUserFolderName) Then
                For Each d As String In System.IO.Directory.GetFileSystemEntries(strAllUserFolderName, str20xxFolder & "*")
                    If System.IO.Directory.Exists(d) Then
                        strBrainsFolderName = d
                        Exit For
                    End If
                Next
                Log.Write("BrainsFolderName = " & strBrainsFolderName)
            End If

            Dim strLink As String = gstrDrsDir & "\belsadex_tools\UkeCheckResultチェック.lnk"
            Log.Write("----- ↓ UkeCheckResultチェック.lnk  -----")
            If System.IO.File.Exists(strLink) = False Then

                Log.Write("ファイルなし : " & strLink)

            Else

                ' The desktop copy is also inside this test, so nothing is copied anywhere unless
                ' a menu folder was found.
                If strBrainsFolderName <> "" Then
                    Dim strCopyToFolder As String = strBrainsFolderName

                    ' An existing file in the menu folder stops both the link rewrite and the menu
                    ' copy; the desktop copy below is decided separately.
                    If System.IO.File.Exists(strCopyToFolder & "\" & System.IO.Path.GetFileName(strLink)) Then
                        Log.Write("ファイルあり : " & strCopyToFolder & "\" & System.IO.Path.GetFileName(strLink))
                    Else
                        ' Rewriting happens only when the MidB value for the first two positions
                        ' of the lower-cased gstrDrsDir is not "c:"; otherwise the shortcut is
                        ' copied as it is.
                        If MidB(gstrDrsDir.ToLower, 1, 2) <> "c:" Then

                            'ショートカットのリンク先を書き換える
                            Dim lnk As WshShortcut
                            lnk = CType(New WshShellClass().CreateShortcut(strLink), WshShortcut)
                            Dim strBeforeTarget As String = lnk.TargetPath
                            ' This rewrites the source shortcut in belsadex_tools itself before it is
                            ' copied. The whole path is lower-cased and every "c:" is replaced,
                            ' e.g. "C:\Drs\x.exe" with the directory on D: becomes "d:\drs\x.exe".
                            lnk.TargetPath = Replace(LCase(lnk.TargetPath), "c:", MidB(gstrDrsDir.ToLower, 1, 2))
                            ' The working directory gets the same lower-casing and replacement as
                            ' the target.
                            lnk.WorkingDirectory = Replace(LCase(lnk.WorkingDirectory), "c:", MidB(gstrDrsDir.ToLower, 1, 2))
                            ' Saving writes back to the source file, so the desktop copy below
                            ' also carries the rewritten target.
                            lnk.Save()

                            Log.Write("リンク先変更 : " & strBeforeTarget & " → " & lnk.TargetPath)

                        End If

                        'ファイルのコピー
                        Try
                            ' A failed copy is logged and the desktop step still runs.
                            System.IO.File.Copy(strLink, strCopyToFolder & "\" & System.IO.Path.GetFileName(strLink), True)
                            Log.Write("コピー : " & strLink & " → " & strCopyToFolder & "\" & System.IO.Path.GetFileName(strLink))
                        Catch ex As Exception
                            Log.Write("コピー失敗 : " & ex.Message & " " & strLink & " → " & strCopyToFolder & "\" & System.IO.Path.GetFileName(strLink))
                        End Try

                    End If

                    Log.Write("  ----- ↓ ショートカットをデスクトップに追加  -----")
                    Dim strCopyToFolder2 As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)
                    ' An existing desktop file of the same name is kept as it is, even if the menu
                    ' copy was just rewritten.
                    If System.IO.File.Exists(strCopyToFolder2 & "\" & System.IO.Path.GetFileName(strLink)) Then
                        Log.Write("ファイルあり : " & strCopyToFolder2 & "\" & System.IO.Path.GetFileName(strLink))
                    Else
                        'ファイルのコピー
                        Try
                            System.IO.File.Copy(strLink, strCopyToFolder2 & "\" & System.IO.Path.GetFileName(strLink), True)
                            Log.Write("コピー : " & strLink & " → " & strCopyToFolder2 & "\" & System.IO.Path.GetFileName(strLink))
                        Catch ex As Exception
                            Log.Write("コピー失敗 : " & ex.Message & " " & strLink & " → " & strCopyToFolder2 & "\" & System.IO.Path.GetFileName(strLink))
                        End Try
                    End If
                    Log.Write("  ----- ↑ ショートカットをデスクトップに追加  -----")

                End If
            End If
            Log.Write("----- ↑ UkeCheckResultチェック.lnk  -----")

        Catch ex As Exception
            ' A failure outside the two copy blocks ends the method here with only its message
            ' logged; Finally still writes the closing marker.
            Log.Write(ex.Message)
        Finally
            Log.Write("  ----- ↑ ショートカットをメニューに追加  -----")
        End Try
    End Sub

    ''' <summary>
    ''' Points the YakuzaiFolder key of gstrDrsDir\win3\onlinesk.ini at \\server\OQS\yakuzai, where
    ''' server is taken from the RequestFolder key, creating that folder if needed. Each failed
    ''' check logs a message and returns early without changing the key; only the final write
    ''' changes it.
    ''' </summary>
    Private Sub addOnlineSKini()

        Log.Write("")
        Log.Write("  ----- ↓ onlinesk.iniの書き換え  -----")
        Try
            Dim file_path As String = gstrDrsDir & "\win3\onlinesk.ini"

            'ファイルがなければ終了
            If System.IO.File.Exists(file_path) = False Then
                Log.Write(file_path & "が存在しませんでした。処理を終了します。")
                Exit Sub
            End If

            'UTF-8で読み込む
            Log.Write("[UTF-8 → SHIFT-JIS] " & file_path)
            Dim stm As String = ""
            ' The file is read and saved as UTF-8 so the line scans below read it as UTF-8 and an
            ' early exit leaves it in UTF-8. The final save also writes UTF-8.
            Using sr As New System.IO.StreamReader(file_path, System.Text.Encoding.GetEncoding("UTF-8"))
                stm = sr.ReadToEnd()
                sr.Close()
            End Using
            Using sw As New System.IO.StreamWriter(file_path, False, System.Text.Encoding.GetEncoding("UTF-8"))
                sw.Write(stm)
                sw.Close()
            End Using
            ' The text read here is tested for yakuzaifolder= case-insensitively, including
            ' commented lines, while the RequestFolder and YakuzaiFolder matches below are
            ' case-sensitive and skip lines starting with ";".
            Using sr As New System.IO.StreamReader(file_path, System.Text.Encoding.GetEncoding("UTF-8"))
                stm = sr.ReadToEnd()
                sr.Close()
            End Using

            'YakuzaiFolderがなければ終了
            If stm.ToLower.Contains("yakuzaifolder=") = False Then
                Log.Write("対象のキー[yakuzaifolder]が存在しませんでした。処理を終了します。")
                Exit Sub
            End If

            'iniからRequestFolderを取得
            Dim RequestFolder As String = ""
            Using sr As New System.IO.StreamReader(file_path, System.Text.Encoding.GetEncoding("UTF-8"))
                'すべてのデータを読み込むまでループ
                While sr.Peek() > -1
                    ' Lines whose first character is ";" are ignored; the first other line
                    ' containing RequestFolder= supplies the value.
                    Dim line As String = sr.ReadLine()
                    '1行読み込む
                    If Mid(line, 1, 1) <> ";" Then
                        If line.Contains("RequestFolder=") Then
                            ' Removing the key text and trimming gives the value, e.g.
                            ' "RequestFolder=\\srv01\req\in " becomes "\\srv01\req\in".
                            RequestFolder = line.Replace("RequestFolder=", "").Trim
                            Log.Write("[取得] " & line & " → " & RequestFolder)
                            Exit While
                        End If
                    End If
                End While
                '閉じる
                sr.Close()
            End Using

            'RequestFolderが設定されていなければ終了
            If RequestFolder = "" Then
                Log.Write("RequestFolderが設定されていませんでした。処理を終了します。")
                Exit Sub
            End If

            ' Only UNC paths are accepted, since the server name is cut from between the leading
            ' \\ and the next backslash.
            If Mid(RequestFolder, 1, 2) <> "\\" Then
                Log.Write("RequestFolderに「\\」が設定されていませんでした。処理を終了します。")
                Exit Sub
            End If

            'RequestFolderのサーバーへのアクセス権を頼りに\\サーバー名\OQS\yakuzai へアクセスする．
            '無ければそのフォルダを作成する．

            Dim yakuzaiFolder As String = "\\"
            ' Copies characters from position 3 up to the next backslash, e.g. \\srv01\req\in
            ' yields \\srv01; a value with no further backslash yields the whole string.
            For i As Integer = 3 To Len(RequestFolder)
                Dim [char] As String = Mid(RequestFolder, i, 1)
                '「\」あれば中断してアクセスできるか見る
                If [char] = "\" Then
                    Exit For
                End If
                yakuzaiFolder &= [char]
            Next i

            ' Being able to see \\server\OQS is the test of access to the server; if it is not
            ' visible nothing is created or changed.
            If System.IO.Directory.Exists(yakuzaiFolder & "\OQS") = False Then
                Log.Write(yakuzaiFolder & "\OQSに接続できませんでした。。処理を終了します。")
                Exit Sub
            End If

            yakuzaiFolder &= "\OQS\yakuzai"
            ' Only the yakuzai subfolder is created, so OQS must already exist; a creation failure
            ' ends the method without touching the key.
            If System.IO.Directory.Exists(yakuzaiFolder) = False Then
                Try
                    System.IO.Directory.CreateDirectory(yakuzaiFolder)
                    Log.Write("[フォルダ作成] " & yakuzaiFolder)
                Catch ex As Exception
                    Log.Write(ex.Message & vbCrLf & "フォルダ" & yakuzaiFolder & "を作成できませんでした。処理を終了します。")
                    Exit Sub
                End Try
            End If

            'ファイルを再作成するためのテキスト
            Dim WriteIniText As String = ""

            'iniのYakuzaiFolderを書き換える
            Using sr As New System.IO.StreamReader(file_path, System.Text.Encoding.GetEncoding("UTF-8"))
                'すべてのデータを読み込むまでループ
                While sr.Peek() > -1
                    ' Each line is re-emitted with CRLF, so the rewritten file uses CRLF
                    ' throughout and ends with a line break even if the source did not.
                    Dim line As String = sr.ReadLine()
                    If Mid(line, 1, 1) <> ";" Then
                        ' Every non-comment line containing YakuzaiFolder= is replaced in full,
                        ' dropping any text around the key; e.g. it becomes
                        ' YakuzaiFolder=\\srv01\OQS\yakuzai. Other lines, comments included, are
                        ' copied unchanged.
                        If line.Contains("YakuzaiFolder=") Then
                            WriteIniText &= "YakuzaiFolder=" & yakuzaiFolder & vbCrLf
                            Log.Write("[追記] YakuzaiFolder=" & yakuzaiFolder)
                        Else
                            WriteIniText &= line & vbCrLf
                        End If
                    Else
                        WriteIniText &= line & vbCrLf
                    End If
                End While
                '閉じる
                sr.Close()
            End Using

            'ファイルを再作成してUTF-8保存
            Log.Write("[SHIFT-JIS → UTF-8] " & file_path)
            ' Overwrites the file with the rebuilt text in one write; an exception here is caught
            ' below and only logged.
            Using sw As New System.IO.StreamWriter(file_path, False, System.Text.Encoding.GetEncoding("UTF-8"))
                sw.Write(WriteIniText)
                sw.Close()
            End Using

        Catch ex As Exception
            Log.Write(ex.Message)
        Finally
            Log.Write("  ----- ↑ onlinesk.iniの書き換え  -----")
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds DRSTBL_INFO: keeps a dated copy, empties the table, writes a header row as RECNO 1,
    ''' then adds one row per qualifying index of the listed tables, numbered from 2. Errors are
    ''' rethrown to the caller after the end marker is logged.
    ''' </summary>
    Private Function execDBMAN_M() As Boolean
        Dim ret As Boolean = False
        Log.Write("[SKIP] ")

        Try
            Log.Write("MBR版［DBMAN /M］START" & NowDateTime())

            '既にDBMAN32.EXEが起動している場合、強制終了する
            CommonModule.clsSystemDiagnostics.ProcessEnd("DBMAN32.EXE")

            '処理完了まで待機
            System.Threading.Thread.Sleep(5000)

            ' All commands below share this connection, and the Using block disposes it even when
            ' an exception is rethrown.
            Using cn As OleDb.OleDbConnection = clsUpdateServer.CreateOraOleDbConnection
                ' The backup name carries today's date in yyyyMMdd form, so there is one backup
                ' per day.
                Dim strBakTableName As String = String.Format("DRSTBL_INFO_bak_{0}", DateTime.Now.ToString("yyyyMMdd"))

                ' An existing backup from today is dropped first and a drop failure is only
                ' logged; a second run on the same day thus replaces the backup with the table as
                ' the first run rebuilt it.
                If isExistsTable(cn, strBakTableName) Then
                    Using cmd As New OleDb.OleDbCommand(String.Format("drop table {0}", strBakTableName), cn)
                        Log.Write("[SQL] " & cmd.CommandText)
                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            Log.Write(ex.Message)
                        End Try
                    End Using
                End If

                ' The copy is made before the delete, so the earlier rows remain in the backup if
                ' the rebuild fails part way.
                Using cmd As New OleDb.OleDbCommand(String.Format("create table {0} as select * from DRSTBL_INFO", strBakTableName), cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using

                Using cmd As New OleDb.OleDbCommand("delete from DRSTBL_INFO", cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using

                Dim cmdText As New System.Text.StringBuilder()

                '初期レコードは1固定
                Dim RECNO As Integer = 1

                ' NetID is read from the dbman section of win3\drs.ini and passed through ToNumber
                ' before CInt.
                Dim p_NetID As Integer = CInt(ToNumber(IniFile.ReadIni("dbman", "NetID", gstrDrsDir & "\win3\drs.ini")))

                ' Header row: the name columns hold labels plus the current date and time, the
                ' third field column holds the terminal number, e.g. 端末No3 for NetID 3, and the
                ' remaining seven field columns hold 15 spaces each.
                cmdText.Length = 0
                cmdText.Append("insert into DRSTBL_INFO (RECNO, DELFLG, DBFNAME0C15, NDXNAME0C15, NDXFLD00C15, NDXFLD10C15, NDXFLD20C15,")
                cmdText.Append("NDXFLD30C15, ")
                cmdText.Append("NDXFLD40C15, ")
                cmdText.Append("NDXFLD50C15, ")
                cmdText.Append("NDXFLD60C15, ")
                cmdText.Append("NDXFLD70C15, ")
                cmdText.Append("NDXFLD80C15, ")
                cmdText.Append("NDXFLD90C15 ")
                cmdText.Append(") values (")
                cmdText.Append(RECNO.ToString).Append(",")
                cmdText.Append("' '").Append(",")
                cmdText.Append("'作成日'").Append(",")
                cmdText.Append("'").Append(DateTime.Now.ToString("MM/dd/yy")).Append("'").Append(",")
                cmdText.Append("'時刻'").Append(",")
                cmdText.Append("'").Append(DateTime.Now.ToString("HH:mm:ss")).Append("'").Append(",")
                cmdText.Append("'").Append("端末No").Append(p_NetID.ToString).Append("'").Append(",")
                cmdText.Append("'").Append(New String(" "c, 15)).Append("'").Append(",")
                cmdText.Append("'").Append(New String(" "c, 15)).Append("'").Append(",")
                cmdText.Append("'").Append(New String(" "c, 15)).Append("'").Append(",")
                cmdText.Append("'").Append(New String(" "c, 15)).Append("'").Append(",")
                cmdText.Append("'").Append(New String(" "c, 15)).Append("'").Append(",")
                cmdText.Append("'").Append(New String(" "c, 15)).Append("'").Append(",")
                cmdText.Append("'").Append(New String(" "c, 15)).Append("'").Append(")")
                Using cmd As New OleDb.OleDbCommand(cmdText.ToString, cn)
                    Log.Write("[SQL] " & cmd.CommandText)
                    cmd.ExecuteNonQuery()
                End Using

                cmdText.Length = 0
                ' Lists tables of the given owner whose names match %_DBF, plus DRSTBL_INFO
                ' itself, sorted by name, which fixes the order in which RECNO values are handed
                ' out.
                cmdText.Append("select * from dba_tables where owner='BRAINS' ")
                cmdText.Append("and (table_name like '%_DBF' ")
                cmdText.Append(" or table_name = 'DRSTBL_INFO') ")
                cmdText.Append("order by table_name")
                Using cmdTable As New OleDb.OleDbCommand(cmdText.ToString, cn)
                    Log.Write("[SQL] " & cmdTable.CommandText)
                    Using rdrTable As OleDb.OleDbDataReader = cmdTable.ExecuteReader()
                        While rdrTable.Read()
                            Dim tableName As String = rdrTable("table_name").ToString().ToUpper()
                            ' Names containing any of these fragments are logged and skipped; the
                            ' test runs on the upper-cased name.
                            If tableName.Contains("BAK") Or tableName.Contains("BACK") Or tableName.Contains("_BK") Or tableName.Contains("TMP") Or tableName.Contains("DBF_") Then
                                Log.Write("[SKIP] " & tableName)
                            Else
                                cmdText.Length = 0
                                cmdText.Append("select * from dba_indexes where owner='BRAINS' ")
                                cmdText.Append("and table_name = ? ")
                                cmdText.Append("order by index_name")
                                Using cmdIndex As New OleDb.OleDbCommand(cmdText.ToString, cn)
                                    ' OleDb parameters are positional, so the single ? is bound to
                                    ' the table name.
                                    cmdIndex.Parameters.AddWithValue("?", tableName)
                                    Using rdrIndex As OleDb.OleDbDataReader = cmdIndex.ExecuteReader()
                                        While rdrIndex.Read()
                                            Dim indexName As String = rdrIndex("index_name").ToString().ToUpper()
                                            ' Indexes with _RECNO in the name are passed over
                                            ' without a log entry; the rest must be at most 15
                                            ' characters long and contain _NDX to be recorded.
                                            If Not indexName.Contains("_RECNO") Then
                                                If indexName.Length > 15 Then
                                                    Log.Write("[SKIP] " & indexName)
                                                ElseIf Not indexName.Contains("_NDX") Then
                                                    Log.Write("[SKIP] " & indexName)
                                                Else
                                                    Dim fields() As String = Nothing
                                                    Dim fieldCount As Integer = 0
                                                    cmdText.Length = 0
                                                    cmdText.Append("select * from USER_IND_COLUMNS ")
                                                    cmdText.Append("where index_name = ? ")
                                                    cmdText.Append("  and table_name = ? ")
                                                    cmdText.Append("  and column_name <> 'RECNO' ")
                                                    cmdText.Append("order by column_position")
                                                    Using cmdColumn As New OleDb.OleDbCommand(cmdText.ToString, cn)
                                                        cmdColumn.Parameters.AddWithValue("?", indexName)
                                                        cmdColumn.Parameters.AddWithValue("?", tableName)
                                                        Using rdrColumn As OleDb.OleDbDataReader = cmdColumn.ExecuteReader()
                                                            While rdrColumn.Read()
                                                                ' Each column name is cut at its first "0", e.g.
                                                                ' PTNO0C10 gives PTNO; a name with no 0 is kept
                                                                ' whole.
                                                                Dim fieldName As String = rdrColumn("column_name").ToString().ToUpper().Split("0"c)(0)
                                                                ' ReDim Preserve grows the array by one per column,
                                                                ' keeping the order of column_position.
                                                                ReDim Preserve fields(fieldCount)
                                                                fields(fieldCount) = fieldName
                                                                fieldCount += 1
                                                            End While
                                                        End Using
                                                    End Using
                                                    ' fields stays Nothing when the index has no columns
                                                    ' besides RECNO, and no row is written for it.
                                                    If fields Is Nothing Then
                                                        Log.Write("[SKIP] " & tableName)
                                                    Else
                                                        ' RECNO advances only when a row is inserted, so
                                                        ' stored numbers run 2, 3, 4 without gaps.
                                                        RECNO += 1
                                                        cmdText.Length = 0
                                                        cmdText.Append("insert into DRSTBL_INFO (")
                                                        cmdText.Append("RECNO, ")
                                                        cmdText.Append("DELFLG, ")
                                                        cmdText.Append("DBFNAME0C15, ")
                                                        cmdText.Append("NDXNAME0C15, ")
                                                        cmdText.Append("NDXFLD00C15, ")
                                                        cmdText.Append("NDXFLD10C15, ")
                                                        cmdText.Append("NDXFLD20C15, ")
                                                        cmdText.Append("NDXFLD30C15, ")
                                                        cmdText.Append("NDXFLD40C15, ")
                                                        cmdText.Append("NDXFLD50C15, ")
                                                        cmdText.Append("NDXFLD60C15, ")
                                                        cmdText.Append("NDXFLD70C15, ")
                                                        cmdText.Append("NDXFLD80C15, ")
                                                        cmdText.Append("NDXFLD90C15 ")
                                                        cmdText.Append(") values ( ")
                                                        cmdText.Append(RECNO.ToString).Append(",")
                                                        cmdText.Append("' '").Append(",")
                                                        cmdText.Append("?").Append(",")
                                                        cmdText.Append("?").Append(",")
                                                        ' Up to ten ? placeholders follow, one per field,
                                                        ' and padding literals fill the rest: three fields
                                                        ' give ?,?,?, then seven blank literals separated by
                                                        ' commas, for 14 values in all. Fields beyond the
                                                        ' tenth are dropped.
                                                        For i As Integer = 0 To Math.Min(fields.Length, 10) - 1
                                                            cmdText.Append("?")
                                                            If i < 9 Then cmdText.Append(",")
                                                        Next
                                                        If fields.Length < 10 Then
                                                            For i As Integer = 0 To 10 - fields.Length - 1
                                                                cmdText.Append("'").Append(New String(" "c, 15)).Append("'")
                                                                If i <> 10 - fields.Length - 1 Then
                                                                    cmdText.Append(",")
                                                                End If
                                                            Next
                                                        End If
                                                        cmdText.Append(")")
                                                        Using cmdInsert As New OleDb.OleDbCommand(cmdText.ToString, cn)
                                                            ' Parameters must be added in placeholder order:
                                                            ' table name, index name, then the fields.
                                                            cmdInsert.Parameters.AddWithValue("?", tableName)
                                                            cmdInsert.Parameters.AddWithValue("?", indexName)
                                                            For i As Integer = 0 To Math.Min(fields.Length, 10) - 1
                                                                cmdInsert.Parameters.AddWithValue("?", fields(i))
                                                            Next
                                                            Log.Write("[SQL] " & cmdInsert.CommandText)
                                                            cmdInsert.ExecuteNonQuery()
                                                        End Using
                                                    End If
                                                End If
                                            End If
                                        End While
                                    End Using
                                End Using
                            End If
                        End While
                    End Using
                End Using

                cn.Close()
            End Using

        Catch ex As Exception
            ' Rethrowing passes the original exception to the caller; the Finally log runs first.
            Throw
        Finally
            Log.Write("MBR版［DBMAN /M］END" & NowDateTime())
        End Try

        ' ret keeps its initial False on every run that completes, so failures reach the caller
        ' only as exceptions.
        Return ret
    End Function

End Module
