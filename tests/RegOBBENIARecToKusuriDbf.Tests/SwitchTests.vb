Imports System.Diagnostics
Imports System.Text

' The command-line runs as 002 and 003 start them: the program in a copy of the sample tree's win3 folder, run to
' its end without a question (see MainFormTests for the sample).
Public Class SwitchTests
    Implements IClassFixture(Of SampleDrs), IDisposable

    ''' <summary>
    ''' Each test gets its own copy of the sample win3 folder, made in the constructor and removed
    ''' in Dispose, so one run's changes to the tables never reach another test.
    ''' </summary>
    Private ReadOnly win3 As String

    Public Sub New(ByVal drs As SampleDrs)
        win3 = drs.NewCopy()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SampleDrs.Remove(win3)
    End Sub

    Private Sub Run(ByVal switch As String)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RegOBBENIARecToKusuriDbf.exe")
        ' The program runs under mono with its path quoted, and the copy is the working directory,
        ' so the log and CSV files are looked for there.
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & switch) With {.WorkingDirectory = win3, .UseShellExecute = False}
        ' This makes Mono ignore case and accept backslashes in the program's file paths.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            ' A run that takes over 120000 ms (two minutes) fails here rather than hanging the
            ' suite.
            Assert.True(p.WaitForExit(120000), switch & " did not end")
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    Private Function Drug(ByVal table As String, ByVal ncode As Integer, ByVal seq As String) As List(Of String)
        Return SampleDrs.Drug(win3, table, ncode, seq)
    End Function

    Private Function Log() As String
        Return File.ReadAllText(Path.Combine(win3, "RegOBBENIARecToKusuriDbf.log"))
    End Function

    <Fact>
    Public Sub Batch_RegistersEveryBrandsGenericName()
        Run("/BATCH")

        Assert.Single(Drug("kusuri.dbf", 902, "0x33"))
        ' The log must report that two generic-name records were processed.
        Assert.Contains("2件の一般名レコードを処理しました。", Log())
        Assert.False(File.Exists(Path.Combine(win3, "ippanmeilist.csv")))
    End Sub

    <Fact>
    Public Sub Repair_ExpiresAndRegistersAgainTheChangedGenericNamesOfTheCurrentMaster()
        Run("/REPAIR")

        ' The first record read is expired with KIGEN 24833, and the second is the new
        ' registration, still open with 0.
        Assert.Equal({"24833", "0"}, Drug("kusuri.dbf", 901, "0x33").Select(Function(r) SampleDrs.Field(r, "KU_KIGEN")).ToArray())
        ' The change list is read as code page 932, so its lines split correctly.
        Assert.Equal(2, File.ReadAllLines(Path.Combine(win3, "RegOBBENIARecToKusuri_ChangeList.csv"), Encoding.GetEncoding(932)).Length)
    End Sub

    <Fact>
    Public Sub Repair202304_DoesTheSameOnTheApril2023Master()
        Run("/REPAIR202304")

        ' The end: KIGEN of 2023/04/00, the day before that master.
        Assert.Equal({"21249", "0"}, Drug("kusuri15.dbf", 901, "0x33").Select(Function(r) SampleDrs.Field(r, "KU_KIGEN")).ToArray())
        ' Only kusuri15.dbf is changed; the current master keeps its single open record.
        Assert.Equal({"0"}, Drug("kusuri.dbf", 901, "0x33").Select(Function(r) SampleDrs.Field(r, "KU_KIGEN")).ToArray())
    End Sub
End Class
