Imports System.Text
Imports Mono.Data.Sqlite

' The runs on the quick update (Machine.QuickUpdate): the ODBC (Oracle) mode, the main form's buttons, a PC
' updated already.
Public Class ModeTests

    <Fact>
    Public Sub OracleMode_UpperCasesTheLogin_AndAddsTheCdsLinesToFileTbl()
        Using m As New Machine()
            m.QuickUpdate()
            m.Settings("EXEC_FILETBL", "1")
            Dim ini As String = Path.Combine(m.Drs, "win3", "drs.ini")
            ' Replace leaves drs.ini as it was if the sample's drs.ini has no UseODBC=0 line; the
            ' four lines put in give a user and password in lower case, which the asserts below
            ' expect the run to write back upper-cased.
            File.WriteAllText(ini, File.ReadAllText(ini).Replace("UseODBC=0", "UseODBC=1" & vbCrLf & "OdbcDrv=BRAINS" & vbCrLf & "OdbcUID=brains" & vbCrLf & "OdbcPass=secret"))
            ' The server folder is an empty folder apart from the DRS folder, so a path under it
            ' that shows up in file.tbl can only have come from the /serverdrsdir switch.
            Dim server As String = Path.Combine(m.Root, "srv", "drs")
            Directory.CreateDirectory(server)

            m.Run(120, False, "/auto", "/drsdir=" & m.Drs, "/serverdrsdir=" & server)

            Dim drsIni As String = m.Text("win3", "drs.ini")
            Assert.Contains("OdbcUID=BRAINS", drsIni)
            Assert.Contains("OdbcPass=SECRET", drsIni)
            ' The upper-cased password must be in drs.ini but nowhere in the run's log.
            Assert.DoesNotContain("SECRET", m.LogText())
            Assert.Contains("#define " & server & "\dbf\algopxy.dbf", m.Text("win3", "file.tbl"))
            ' The backup's File.tbl is the copy taken before the edit, so it must not name the
            ' server folder yet; a match here would mean the file was edited before it was backed
            ' up.
            Assert.DoesNotContain(server, File.ReadAllText(Path.Combine(m.Backup, "win3", "File.tbl")))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutSwitches_TheFormOpens_StartRunsTheUpdate_EndCloses()
        Using m As New Machine()
            m.QuickUpdate()
            ' Start, unlike Run, does not wait; with no /auto switch the form stays open, and the
            ' test drives it through its window names.
            Using p = m.Start("/drsdir=" & m.Drs)
                Desktop.WaitFor("Installer", 60)
                Desktop.Click(Desktop.WaitFor("更新開始", 10))
                ' The update ends with its message ("更新は完了しました。"), answered OK.
                Dim done As String = Path.Combine(m.Drs, "Installer" & Machine.Version & ".log")
                ' Polls once a second, for at most 120 seconds, for the log moved into the DRS
                ' folder, which marks the update's end, clicking any OK window in between so the
                ' closing message does not hold it; if the log never comes, the loop just ends and
                ' WaitFor for 終了 fails the test.
                For i As Integer = 1 To 120
                    If File.Exists(done) Then Exit For
                    For Each w In Desktop.Windows().Where(Function(x) x.Value = "OK")
                        Desktop.Click(w.Key)
                    Next
                    Threading.Thread.Sleep(1000)
                Next
                Desktop.Click(Desktop.WaitFor("終了", 30))
                ' WaitForExit gives False if the program is still running after 30 seconds, and
                ' that fails the test.
                Assert.True(p.WaitForExit(30000))
            End Using
            Dim log As String = m.LogText()
            Assert.Contains("[E N D]", log)
            ' Without /auto the log must not carry the auto-run marker.
            Assert.DoesNotContain("【自動実行】", log)
            Assert.True(File.Exists(Path.Combine(m.Drs, "exe", "BrainsVersion.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub TwoDrsFoldersRegistered_TheOneChosenIsUpdated()
        Using m As New Machine()
            m.QuickUpdate()
            m.Settings("DRS_DRIVE_CHECK_MULTI", "1")
            Dim other As String = Path.Combine(m.Root, "d:", "DRS")
            ' The copy is taken before any run, so the two DRS folders start out the same and only
            ' the chosen one can differ afterwards.
            FileIO.FileSystem.CopyDirectory(m.Drs, other)
            ' The programs registered in the registry's classes: the DRS folders are found from them.
            m.Registry("reg/LocalMachine/software/classes/drs.dbman/shell/open/command", "", m.Drs & "\win3\DBMAN32.exe")
            m.Registry("reg/LocalMachine/software/classes/drs.dbman2/shell/open/command", "", other & "\win3\DBMAN32.exe")

            ' No /drsdir: the choice between the two is asked (OK takes the one shown first).
            m.Run(120, True, "/auto")

            ' The test does not fix which folder the OK click chooses: exactly one must have
            ' BrainsVersion.txt, and of the two dated backup folders (folder & yyyyMMdd) only the
            ' updated folder's may exist; e.g. if d:/DRS was chosen, c:/DRS must have no dated
            ' folder beside it.
            Dim updated = {m.Drs, other}.Where(Function(d) File.Exists(Path.Combine(d, "exe", "BrainsVersion.txt"))).ToList()
            Assert.Single(updated)
            Assert.Equal({updated(0) & DateTime.Now.ToString("yyyyMMdd")}, {m.Drs, other}.Select(Function(d) d & DateTime.Now.ToString("yyyyMMdd")).Where(AddressOf Directory.Exists))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutTheBackup_TheUpdateRunsToTheEnd()
        Using m As New Machine()
            m.QuickUpdate()
            ' Settings writes over the element QuickUpdate set, so the later call wins and the
            ' backup is off.
            m.Settings("EXEC_BACKUP", "0")

            m.Run(120, True, "/auto", "/drsdir=" & m.Drs)

            Assert.False(Directory.Exists(m.Backup))
            Assert.Contains("[E N D]", m.LogText())
            Assert.True(File.Exists(Path.Combine(m.Drs, "exe", "BrainsVersion.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub ExcelTrustsTheDrsFolder_InEachOfficeOnce()
        Using m As New Machine()
            m.QuickUpdate()
            ' An older Office that has the DRS folder already, as its only location (Location1).
            Dim old As String = ".mono/registry/CurrentUser/software/microsoft/office/15.0/excel/security/trusted locations/"
            ' The older Office's location holds the drive-letter form, not m.Drs; no location0 may
            ' be added under 15.0, while 16.0, whose trusted-locations key Machine creates empty,
            ' must get location0 naming m.Drs.
            m.Registry(old & "location1", "Path", "C:\DRS\")

            m.Run(120, False, "/auto", "/drsdir=" & m.Drs)

            ' RegistryValue gives "" when the key has no values.xml, so this holds as long as no
            ' path was written to location0.
            Assert.Equal("", m.RegistryValue(old & "location0", "Path"))
            Assert.Equal(m.Drs & "\", m.RegistryValue(".mono/registry/CurrentUser/software/microsoft/office/16.0/excel/security/trusted locations/location0", "Path"))
        End Using
    End Sub

    <Fact>
    Public Sub APcUpdatedAlready_StopsBeforeAnyChange()
        Using m As New Machine()
            ' An empty log under this version's name marks the PC as done; QuickUpdate is not
            ' called, yet nothing may change.
            File.WriteAllText(Path.Combine(m.Drs, "Installer" & Machine.Version & ".log"), "")

            m.Run(60, True, "/auto", "/drsdir=" & m.Drs)

            Assert.False(Directory.Exists(m.Backup))
            Assert.False(File.Exists(Path.Combine(m.Drs, "exe", "BrainsVersion.txt")))
            ' The file is read directly, because LogText would find the empty log in the DRS
            ' folder first and return "".
            Assert.Contains("このＰＣは更新が完了しています。", File.ReadAllText(Path.Combine(m.Root, "c:", "Installer.log"), Encoding.GetEncoding(932)))
        End Using
    End Sub

    <Fact>
    Public Sub ABatchFileWritingMuchToStandardError_RunsToItsEnd()
        Using m As New Machine()
            m.QuickUpdate()
            m.Settings("EXEC_BAT", "1")
            ' More on standard error than a pipe holds, then the batch file's note.
            File.WriteAllText(Path.Combine(m.Cd, "Files", "win3", "update.bat"), "head -c 200000 /dev/zero >&2" & vbLf & "echo done > update.txt" & vbLf)

            ' If the program left standard error unread, the script would block on the full pipe
            ' and Run would fail after 120 seconds; the note is written only after the head
            ' command has finished.
            m.Run(120, False, "/auto", "/drsdir=" & m.Drs)

            Assert.Equal("done" & vbLf, m.Text("win3", "update.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub TheLicenceBatchMissingFromTheCd_IsReported_AndTheUpdateEnds()
        Using m As New Machine()
            m.QuickUpdate()
            ' The run must log the failing step's name and still reach [E N D]; the answer flag
            ' clicks away any message that reports it.
            File.Delete(Path.Combine(m.Cd, "keiyoLicense", "licenseChk登録.bat"))

            m.Run(120, True, "/auto", "/drsdir=" & m.Drs)

            Dim log As String = m.LogText()
            Assert.Contains("clsSystemIO.ExexCopyeKeiyoLicense()", log)
            Assert.Contains("[E N D]", log)
        End Using
    End Sub

    <Fact>
    Public Sub IniAction8_CommentsOutTheKeyOnlyInItsSection()
        Using m As New Machine()
            m.QuickUpdate()
            ' INI_LOOP_COUNT 1 makes the _01 entry the only one; the expected text shows that only
            ' k=1 in [a] gets the semicolon, while kk=2, which starts with the same letter, and
            ' k=3 in section [b] stay as they are.
            m.Settings("EXEC_INI", "1", "EXEC_UPDATE_SERVER", "0", "INI_LOOP_COUNT", "1", "INI_FILE_NAME_01", "win3\t.ini",
                       "INI_ACTION_01", "8", "INI_SECTION_01", "a", "INI_KEY_01", "k")
            File.WriteAllText(Path.Combine(m.Drs, "win3", "t.ini"), "[a]" & vbCrLf & "k=1" & vbCrLf & "kk=2" & vbCrLf & "[b]" & vbCrLf & "k=3" & vbCrLf)

            m.Run(120, False, "/auto", "/drsdir=" & m.Drs)

            Assert.Equal("[a]" & vbCrLf & ";k=1" & vbCrLf & "kk=2" & vbCrLf & "[b]" & vbCrLf & "k=3" & vbCrLf, m.Text("win3", "t.ini"))
        End Using
    End Sub

    <Fact>
    Public Sub AServerUpdateWhoseOldGenerationFails_IsNotMarkedDone()
        Using m As New Machine()
            m.QuickUpdate()
            m.Settings("CHECK_SERVER", "1")
            ' The CD lacks the copy script of kus_ex's old generation.
            File.Delete(Path.Combine(m.Cd, "server", "dbcpy_kus_ex.bat"))

            ' The DRS folder is given as the server's too, so the server step runs on this
            ' machine's own folder.
            m.Run(300, True, "/auto", "/dbupdate", "/drsdir=" & m.Drs, "/serverdrsdir=" & m.Drs)

            Assert.Contains("M16CreateOldDbf()", m.LogText())
            ' With the old generation failing, UpdateServer<version>.log must not be written.
            Assert.False(File.Exists(Path.Combine(m.Drs, "UpdateServer" & Machine.Version & ".log")))
        End Using
    End Sub

    <Fact>
    Public Sub AnOracleServerUpdateWhoseLoaderFileIsMissing_PutsTheDrugMasterBack()
        Using m As New Machine()
            m.QuickUpdate()
            m.Settings("CHECK_SERVER", "1", "EXEC_UPDATE_SERVER", "2", "ORA_BUILD_CTL_NEW_KUMAST", "server\kumast.ctl", "ORA_BUILD_CSV_NEW_KUMAST", "server\kumast.csv")
            Dim ini As String = Path.Combine(m.Drs, "win3", "drs.ini")
            File.WriteAllText(ini, File.ReadAllText(ini).Replace("UseODBC=0", "UseODBC=1" & vbCrLf & "OdbcDrv=BRAINS" & vbCrLf & "OdbcUID=brains" & vbCrLf & "OdbcPass=brains"))
            ' The Oracle schema (the data-access stand-in's SQLite file beside the program) holds two drugs.
            Dim db As String = "Data Source=" & Path.Combine(m.Cd, "Tool", "oracle", "BRAINS.db")
            Directory.CreateDirectory(Path.Combine(m.Cd, "Tool", "oracle"))
            ' The table holds two rows before the run; the same count after it shows the drug
            ' master is as it was, whatever the run did to it in between.
            Using cn As New SqliteConnection(db), cmd As New SqliteCommand("CREATE TABLE KU_MASTE_DBF (KU_NCODE TEXT); INSERT INTO KU_MASTE_DBF VALUES ('1'), ('2')", cn)
                cn.Open()
                cmd.ExecuteNonQuery()
            End Using

            m.Run(120, True, "/auto", "/dbupdate", "/drsdir=" & m.Drs, "/serverdrsdir=" & m.Drs)

            Using cn As New SqliteConnection(db), cmd As New SqliteCommand("SELECT COUNT(*) FROM KU_MASTE_DBF", cn)
                cn.Open()
                Assert.Equal(2L, CLng(cmd.ExecuteScalar()))
            End Using
        End Using
    End Sub
End Class
