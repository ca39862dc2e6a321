Imports System.Diagnostics
Imports System.Text
Imports System.Xml.Linq

' A scratch machine for the installer in a temporary folder, its path all in lower case (the installer
' lower-cases the CD's path): c:/DRS, the DRS folder (the sample tree stubs/drs with the utility and
' DBMAN32 stand-ins in win3; c: stands for the system drive, %SystemDrive%), cd, the update CD
' (stubs/installercd, the program in cd/Tool, 017's exe in cd/Files/win3), the Start menu under c:, the keiyo server's licence
' folder, and the run's own registry (reg for HKEY_LOCAL_MACHINE; .mono, HOME being the folder, for
' HKEY_CURRENT_USER). The program runs as a process on the display the tests run on.
Public Class Machine
    Implements IDisposable

    Public Const Version As String = "202504"
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "p003" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Drs As String
    Public ReadOnly Cd As String
    Public ReadOnly Menu As String
    Public ReadOnly Keiyo As String
    Public ReadOnly Backup As String

    Private Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly Repo As String = FindRepo()
    Private Shared ReadOnly Sjis As Encoding = Encoding.GetEncoding(932)

    Public Sub New()
        Drs = Path.Combine(Root, "c:", "DRS")
        Cd = Path.Combine(Root, "cd")
        Menu = Path.Combine(Root, "c:", "Documents and Settings", "All Users", "スタート メニュー", "プログラム")
        Keiyo = Path.Combine(Root, "c:", "gardalio", "keiyolicense")
        Backup = Drs & DateTime.Now.ToString("yyyyMMdd")
        FileIO.FileSystem.CopyDirectory(Path.Combine(Repo, "stubs", "drs"), Drs)
        FileIO.FileSystem.CopyDirectory(Path.Combine(Repo, "stubs", "M16UTI32", "bin", "Debug", "net48"), Path.Combine(Drs, "win3"), True)
        FileIO.FileSystem.CopyDirectory(Path.Combine(Repo, "stubs", "installercd"), Cd)
        FileIO.FileSystem.CopyDirectory(Output("003_Installer"), Path.Combine(Cd, "Tool"), True)
        FileIO.FileSystem.CopyDirectory(Output("017_RegOBBENIARecToKusuriDbf"), Path.Combine(Cd, "Files", "win3"), True)
        ' The previous update's log, files the update makes obsolete, the licence installed on the keiyo server.
        File.WriteAllText(Path.Combine(Drs, "Installer202410.log"), "")
        File.WriteAllText(Path.Combine(Drs, "OLDTOOL.EXE"), "")
        File.WriteAllText(Path.Combine(Drs, "win3", "vcold.txt"), "")
        Directory.CreateDirectory(Menu)
        Directory.CreateDirectory(Keiyo)
        File.Copy(Path.Combine(Cd, "keiyoLicense", "old", "license.ini"), Path.Combine(Keiyo, "license.ini"))
        ' The updater's registry (the DRS folder, the folder of BrainsUpdate<version>.xml), Excel, where the
        ' licence checker is registered, and the user's Excel trusted locations.
        Registry("reg/LocalMachine/software/jaltebex/brainsファイル更新", "DrsDir", Drs, "FileDir", Cd)
        Registry("reg/LocalMachine/software/microsoft/office/16.0/excel")
        Registry("reg/LocalMachine/software/classes/clsid/{00000000-0000-0000-0000-000000000003}/inprocserver32", "", Keiyo & "\LicenseChk.dll")
        Registry(".mono/registry/CurrentUser/software/microsoft/office/16.0/excel/security/trusted locations")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Root, True)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function FindRepo() As String
        Dim dir As String = Bin
        Do Until Directory.Exists(Path.Combine(dir, "stubs", "installercd"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return dir
    End Function

    Private Shared Function Output(ByVal part As String) As String
        Return Path.Combine(Repo, part, "src", "bin", "Debug", "net48")
    End Function

    ''' <summary>A registry key of the run as Mono keeps it: a folder (lower case), its values in values.xml.</summary>
    Public Sub Registry(ByVal key As String, ParamArray nameValues() As String)
        Dim dir As String = Path.Combine(Root, key)
        Directory.CreateDirectory(dir)
        If nameValues.Length = 0 Then Return
        Dim values As New XElement("values")
        For i As Integer = 0 To nameValues.Length - 1 Step 2
            values.Add(New XElement("value", New XAttribute("name", nameValues(i)), New XAttribute("type", "string"), nameValues(i + 1)))
        Next
        values.Save(Path.Combine(dir, "values.xml"))
    End Sub

    ''' <summary>The value a key of the run's registry holds ("" when there is none).</summary>
    Public Function RegistryValue(ByVal key As String, ByVal name As String) As String
        Dim file As String = Path.Combine(Root, key, "values.xml")
        If Not IO.File.Exists(file) Then Return ""
        Dim v As XElement = XElement.Load(file).Elements("value").FirstOrDefault(Function(e) e.Attribute("name").Value = name)
        Return If(v Is Nothing, "", v.Value)
    End Function

    ''' <summary>Sets settings of the CD's Installer.xml (adding those it lacks).</summary>
    Public Sub Settings(ParamArray nameValues() As String)
        Dim file As String = Path.Combine(Cd, "Tool", "Installer.xml")
        Dim doc As XDocument = XDocument.Load(file)
        For i As Integer = 0 To nameValues.Length - 1 Step 2
            Dim e As XElement = doc.Root.Element(nameValues(i))
            If e Is Nothing Then doc.Root.Add(New XElement(nameValues(i), nameValues(i + 1))) Else e.Value = nameValues(i + 1)
        Next
        doc.Save(file)
    End Sub

    ''' <summary>The quick update: the backup, the CD's files, the Start menu and the licence file; the rest off.</summary>
    Public Sub QuickUpdate()
        Settings("EXEC_BACKUP", "1", "EXEC_DELETE_DRS_FILES", "0", "EXEC_FILETBL", "0", "EXEC_ALGOPXY", "0", "EXEC_COPY_COMMON", "0",
                 "EXEC_BAT", "0", "EXEC_M16UTI", "0", "EXEC_INI", "0", "EXEC_ONLINESK_INI", "0", "EXEC_UPDATE_RecednCheckerxml", "0",
                 "CHECK_SERVER", "0", "EXEC_RUNMASPATCH", "0")
    End Sub

    ''' <summary>
    ''' Starts the program with the switches and waits for its end (it fails after the seconds given);
    ''' with answer, each question (a window "Yes" or "OK") is answered by a click while it runs.
    ''' </summary>
    Public Sub Run(ByVal seconds As Integer, ByVal answer As Boolean, ParamArray switches() As String)
        Using p As Process = Start(switches)
            Dim watch As Stopwatch = Stopwatch.StartNew()
            Do Until p.WaitForExit(1000)
                If answer Then
                    For Each w In Desktop.Windows().Where(Function(x) x.Value = "Yes" OrElse x.Value = "OK")
                        Desktop.Click(w.Key)
                    Next
                End If
                If watch.Elapsed.TotalSeconds > seconds Then
                    p.Kill()
                    Assert.True(False, "the run did not end; the log: " & LogText())
                End If
            Loop
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    Public Function Start(ParamArray switches() As String) As Process
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Cd, "Tool", "Installer.exe") & """ " & String.Join(" ", switches.Select(Function(s) """" & s & """")))
        psi.UseShellExecute = False
        psi.WorkingDirectory = Root
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Root, "reg")
        psi.EnvironmentVariables("HOME") = Root
        psi.EnvironmentVariables("SystemDrive") = Path.Combine(Root, "c:")
        Return Process.Start(psi)
    End Function

    ''' <summary>The run's log: moved into the DRS folder at the end (Installer&lt;version&gt;[Recovery].log), else at the root of c:.</summary>
    Public Function LogText(Optional ByVal recovery As Boolean = False) As String
        For Each f As String In {Path.Combine(Drs, "Installer" & Version & If(recovery, "Recovery", "") & ".log"), Path.Combine(Root, "c:", "Installer.log")}
            If File.Exists(f) Then Return File.ReadAllText(f, Sjis)
        Next
        Return ""
    End Function

    Public Function Text(ByVal ParamArray parts() As String) As String
        Return File.ReadAllText(Path.Combine({Drs}.Concat(parts).ToArray()), Sjis)
    End Function
End Class

' The windows of the display the tests run on (stubs/desktop/run), through xdotool.
Public Module Desktop
    ''' <summary>Every window, by id, with its name.</summary>
    Public Function Windows() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        For Each id As String In Xdotool("search --name .").Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            result(id) = Xdotool("getwindowname " & id).TrimEnd(ControlChars.Lf)
        Next
        Return result
    End Function

    Public Sub Click(ByVal id As String)
        Xdotool("mousemove --window " & id & " 10 10 click 1")
    End Sub

    ''' <summary>Waits (at most the seconds given) for a window of that name; its id.</summary>
    Public Function WaitFor(ByVal name As String, ByVal seconds As Integer) As String
        For i As Integer = 1 To seconds * 2
            Dim w = Windows().FirstOrDefault(Function(x) x.Value = name)
            If w.Key IsNot Nothing Then Return w.Key
            Threading.Thread.Sleep(500)
        Next
        Assert.True(False, "no window " & name)
        Return Nothing
    End Function

    Private Function Xdotool(ByVal args As String) As String
        Dim psi As New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p As Process = Process.Start(psi)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function
End Module
