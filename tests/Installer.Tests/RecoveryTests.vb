' /recovery: Recovery.RestoreBackup on the newest backup (each question answered Yes): what the update
' overwrote comes back under the names the DRS has on disk, what it added goes, the keiyo server's licence
' file (a shared file) comes back.
Public Class RecoveryTests

    <Fact>
    Public Sub Recovery_PutsBackWhatTheNewestUpdateChanged()
        Using m As New Machine()
            m.QuickUpdate()
            m.Settings("EXEC_INI", "1", "EXEC_UPDATE_SERVER", "0", "EXEC_DELETE_DRS_FILES", "1")
            Dim position As String = m.Text("win3", "position.ini")
            Dim drsIni As Byte() = File.ReadAllBytes(Path.Combine(m.Drs, "win3", "drs.ini"))
            Dim fileTbl As Byte() = File.ReadAllBytes(Path.Combine(m.Drs, "win3", "file.tbl"))
            Dim licence As String = File.ReadAllText(Path.Combine(m.Keiyo, "license.ini"))
            m.Run(120, False, "/auto", "/drsdir=" & m.Drs)
            Assert.NotEqual(position, m.Text("win3", "position.ini"))
            Assert.NotEqual(drsIni, File.ReadAllBytes(Path.Combine(m.Drs, "win3", "drs.ini")))
            ' Hintdrk.inf's line in lower case (\drs\win3\vcold.txt).
            Assert.False(File.Exists(Path.Combine(m.Drs, "win3", "vcold.txt")))
            ' An older backup, of the update before: the newest is the one taken.
            Directory.CreateDirectory(Path.Combine(m.Root, "c:", "DRS20241001"))
            File.WriteAllText(Path.Combine(m.Root, "c:", "DRS20241001", "install202410.xml"), "<install />")

            m.Run(120, True, "/recovery")

            Assert.Contains("----- 復元完了 -----", m.LogText(True))
            Assert.Equal(position, m.Text("win3", "position.ini"))
            Assert.Equal(drsIni, File.ReadAllBytes(Path.Combine(m.Drs, "win3", "drs.ini")))
            Assert.Equal(fileTbl, File.ReadAllBytes(Path.Combine(m.Drs, "win3", "file.tbl")))
            Assert.Empty(Directory.GetFiles(Path.Combine(m.Drs, "win3"), "*.*").Where(Function(f) {"Drs.ini", "File.tbl"}.Contains(Path.GetFileName(f))))
            Assert.False(File.Exists(Path.Combine(m.Drs, "exe", "BrainsVersion.txt")))
            Assert.False(File.Exists(Path.Combine(m.Menu, "BRAINS202504", "BRAINS.lnk")))
            Assert.Equal(licence, File.ReadAllText(Path.Combine(m.Keiyo, "license.ini")))
        End Using
    End Sub
End Class
