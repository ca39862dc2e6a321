Imports System.Text
Imports PantbLib

' MainCheck as "/auto /updagent /dbupdate" runs it with the sample CD's Installer.xml, every step on, on a
' machine that is the server (its own DRS folder given as the server's): one run, each test a step's work.
Public Class FullUpdate
    Inherits Machine

    Public Sub New()
        ' Backups of earlier updates beside the DRS folder: the version's month is April 2025, so the one
        ' of 2024/09/01 is more than six months older and goes, the one of 2024/11/01 stays.
        Directory.CreateDirectory(Drs & "20240901")
        Directory.CreateDirectory(Drs & "20241101")
        ' The claim checker's settings naming the DRS folder, and a temporary file of an earlier run.
        File.WriteAllText(Path.Combine(Drs, "win3", "RecednChecker.xml"), "<RecednChecker>" & vbCrLf & "  <s>C:\drs\win3\recdnchk_s.csv</s>" & vbCrLf & "</RecednChecker>", Encoding.GetEncoding(932))
        File.WriteAllText(Path.Combine(Drs, "win3", "$drs.ini"), "[old]" & vbCrLf)
        Run(600, False, "/auto", "/updagent", "/dbupdate", "/drsdir=" & Drs, "/serverdrsdir=" & Drs)
    End Sub
End Class

Public Class AutoUpdateTests
    Implements IClassFixture(Of FullUpdate)

    Private ReadOnly m As FullUpdate
    Private ReadOnly log As String

    Public Sub New(ByVal fixture As FullUpdate)
        m = fixture
        log = m.LogText()
    End Sub

    ''' <summary>The records of a table of the DRS folder's dbf (or of the folder given).</summary>
    Private Function Records(ByVal table As String, Optional ByVal folder As String = Nothing) As List(Of String)
        Dim t As DbfTable = DbfTable.Open(Path.Combine(If(folder, m.Drs), "dbf", table))
        Try
            Return Enumerable.Range(1, t.RecordCount).Select(Function(r) t.FormatRecord(t.Read(r))).ToList()
        Finally
            t.Release()
        End Try
    End Function

    <Fact>
    Public Sub PreChecksPass_AndTheDrsFolderIsBackedUpWhole()
        Assert.Contains("EXIST_DRS_DRIVE = " & m.Drs, log)
        Assert.Contains("EXIST_CD_DRIVE = " & m.Cd & "/", log)
        Assert.Contains("CHECK_LAST_INSTALLER = " & m.Drs & "\Installer202410.log", log)
        Assert.Contains("CHECK_PROCESS = DRSLOGIN.exe OK", log)
        Assert.Contains("CHECK_OFFICE = HKEY_LOCAL_MACHINE\software\microsoft\office\16.0", log)
        Assert.Contains("UAC = ", log)
        Assert.True(File.Exists(Path.Combine(m.Backup, "win3", "drs.ini")))
        Assert.True(File.Exists(Path.Combine(m.Backup, "dbf", "kusuri.dbf")))
    End Sub

    <Fact>
    Public Sub CleanUp_ObsoleteFilesTemporaryFilesAndOldBackups()
        Assert.False(File.Exists(Path.Combine(m.Drs, "OLDTOOL.EXE")))
        Assert.False(Directory.Exists(m.Drs & "20240901"))
        Assert.True(Directory.Exists(m.Drs & "20241101"))
        Assert.Empty(Directory.GetFiles(Path.Combine(m.Drs, "win3"), "$*"))
        Assert.Empty(Directory.GetFiles(Path.Combine(m.Drs, "dbf"), "$*"))
        ' ExecIni's work copy of drs.ini was empty when the edits began: no section of the earlier run came in.
        Assert.DoesNotContain("[old]", m.Text("win3", "drs.ini"))
    End Sub

    <Fact>
    Public Sub ExcelTrustsTheDrsFolder()
        Dim key As String = ".mono/registry/CurrentUser/software/microsoft/office/16.0/excel/security/trusted locations/location0"
        Assert.Equal(m.Drs & "\", m.RegistryValue(key, "Path"))
        Assert.Equal("1", m.RegistryValue(key, "AllowSubFolders"))
    End Sub

    <Fact>
    Public Sub TheCdsFilesTheCommonFolderTheBatchFileAndTheUtilityScript()
        Assert.Equal("[position]" & vbCrLf & "Main=0,0,1024,768" & vbCrLf, m.Text("win3", "position.ini"))
        Assert.True(File.Exists(Path.Combine(m.Drs, "exe", "BrainsVersion.txt")))
        ' The common folder: the standard one (the sample's hospital code has none) and the one for all.
        Assert.True(File.Exists(Path.Combine(m.Drs, "standard", "dbf", "hokenini.txt")))
        Assert.True(File.Exists(Path.Combine(m.Drs, "win3", "common.ini")))
        Assert.Equal("update.bat ran in " & Path.Combine(m.Drs, "win3") & vbLf, m.Text("win3", "update.txt"))
        Assert.Contains("yndxmak ku_maste.dbf kumyomi.ndx KU_YOMI KU_NCODE : OK", log)
    End Sub

    <Fact>
    Public Sub TheServerIsUpdated_OldGenerationsAndTheNewPrices()
        Assert.True(File.Exists(Path.Combine(m.Drs, "UpdateServer" & Machine.Version & ".log")))
        Assert.True(File.Exists(Path.Combine(m.Drs, "dbf", "ku_mast0.dbf")))
        Assert.True(File.Exists(Path.Combine(m.Backup, "dbf", "BACKUP_DBF202504", "0_更新前", "KU_MASTE.DBF")))
        Assert.Contains(Records("kusuri.dbf"), Function(r) r.Contains("KU_NCODE I 2 101,") AndAlso r.Contains("KU_TEN N 11 9.50"))
        ' The master versions: the highest generation (kusuri17) and two.
        Assert.Contains("[MasVer]" & vbCrLf & "MAX_VER_NUM=19", m.Text("win3", "drs.ini"))
    End Sub

    <Fact>
    Public Sub TheYearsFormsAreAddedToAlgopxy()
        Assert.Contains("ALGOPXY.DBF追加 = OK", log)
        Assert.Equal(8, Records("algopxy.dbf").Count)
        ' The table as it was, copied into the backup first.
        Assert.Equal(4, Records("algopxy.dbf", m.Backup).Count)
    End Sub

    <Fact>
    Public Sub TheIniFilesAreEdited()
        Dim drsIni As String = m.Text("win3", "drs.ini")
        Assert.Contains("[madoguchi]" & vbCrLf & "yakkyoku=1", drsIni)
        Assert.Contains("[update]" & vbCrLf & "Version=202504", drsIni)
        Dim onlineSk As Byte() = File.ReadAllBytes(Path.Combine(m.Drs, "win3", "OnlineSK.ini"))
        Assert.Equal({&HEF, &HBB, &HBF}, onlineSk.Take(3).ToArray())
        Dim text As String = Encoding.UTF8.GetString(onlineSk)
        Assert.Contains("ResultFolder=結果", text)
        Assert.Contains("YakuzaiFolder=yakuzai", text)
    End Sub

    <Fact>
    Public Sub TheStartMenuGetsTheUpdatesFolder_ItsShortcutsOnTheDrsFolder()
        Dim menu As String = Path.Combine(m.Menu, "BRAINS202504")
        Assert.Equal(m.Drs & "\win3\nb8sc.exe", New IWshRuntimeLibrary.WshShortcut(Path.Combine(menu, "BRAINS.lnk")).TargetPath)
        Assert.Equal(m.Drs & "\win3\getugamen.exe", New IWshRuntimeLibrary.WshShortcut(Path.Combine(menu, "帳票", "月末計算.lnk")).TargetPath)
        Assert.True(File.Exists(Path.Combine(menu, "BRAINSファイル更新ダウンローダ.lnk")))
    End Sub

    <Fact>
    Public Sub TheClaimCheckersSettingsNameTheServersFolder()
        Assert.Contains("<s>c:" & m.Drs & "\win3\recdnchk_s.csv</s>", m.Text("win3", "RecednChecker.xml"))
    End Sub

    <Fact>
    Public Sub TheKeiyoServersLicenceFileIsReplaced_AndItsCheckerRegistered()
        Assert.Contains("LICENSE_KEY1=SAMPLE-KEY-2025", File.ReadAllText(Path.Combine(m.Keiyo, "license.ini")))
        ' The old one kept in the backup under its path without the drive's colon.
        Assert.Contains("LICENSE_KEY1=SAMPLE-KEY-2024", File.ReadAllText(Path.Combine(m.Backup, m.Keiyo.Replace(":", "").TrimStart("/"c), "license.ini")))
        Assert.True(File.Exists(Path.Combine(m.Keiyo, "licenseChk.txt")))
    End Sub

    <Fact>
    Public Sub TheMasterUpdate_DbmanRestarted_017_AndTheMasterProgram()
        Assert.True(File.Exists(Path.Combine(m.Drs, "UPDAGENT" & Machine.Version & ".log")))
        Assert.Contains("dbman32.exe: end", m.Text("win3", "dbg.txt"))
        Assert.Contains("2件の一般名レコードを処理しました。", log)
        Assert.Contains(Records("kusuri.dbf"), Function(r) r.Contains("KU_NCODE I 2 902,") AndAlso r.Contains("KU_SEQ B 1 0x33"))
        Assert.StartsWith("RunMaspatch /K : started", m.Text("win3", "RunMaspatch.log"))
    End Sub

    <Fact>
    Public Sub TheToolsTheServersFilesAndTheDownloader()
        Assert.True(File.Exists(Path.Combine(m.Root, "c:", "drs_belsadex", "gardalio", "readme.txt")))
        Assert.True(File.Exists(Path.Combine(m.Drs, "win3", "server.ini")))
        Dim xml As String = File.ReadAllText(Path.Combine(m.Drs, "BRAINSファイル更新", "BRAINSファイル更新ダウンローダ", "BRAINSファイル更新ダウンローダ.xml"))
        Assert.Contains("<FileDir>" & m.Cd & "</FileDir>", xml)
        Assert.Contains("<HospName>サンプル医院</HospName>", xml)
        Assert.Contains("<HospTel>0312345678</HospTel>", xml)
    End Sub

    <Fact>
    Public Sub TheLogAndTheInstallHistory()
        Assert.Contains("[E N D]", log)
        Assert.Contains("医療機関:       サンプル医院", log)
        Dim history As String = File.ReadAllText(Path.Combine(m.Backup, "install" & Machine.Version & ".xml"))
        Assert.Contains("<comment>2025年4月 法改正対応</comment>", history)
        Assert.Contains("<string>" & m.Drs & "/win3/position.ini</string>", history)
        Assert.Contains("<string>" & m.Drs & "/exe/BrainsVersion.txt</string>", history)
    End Sub
End Class
