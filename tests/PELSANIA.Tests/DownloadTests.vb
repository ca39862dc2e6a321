Imports System.Windows.Forms

''' <summary>
''' The check for newer agent workbooks at start and their download. The master update servers are
''' played by the stand-in stubs/MasterUpdateServer/serve.py on this machine, reached as the
''' program's proxy; it serves a list naming newer workbooks.
''' </summary>
Public Class DownloadTests
    Implements IDisposable
    ''' <summary>
    ''' Each test gets its own sample tree. The web folder that is served sits inside it too.
    ''' </summary>
    Private ReadOnly root As String = MakeTree()
    Private server As Process
    Private form As PELSANIA.Form1

    ''' <summary>
    ''' Builds root\web with a home list that names _20250501 workbooks, copies the 20250401
    ''' workbooks under those newer names, and starts serve.py on port 0. The first line the server
    ''' writes to stdout is read as its port, and the returned URL is used as the program's proxy.
    ''' </summary>
    Private Function StartServer() As String
        Dim web As String = Path.Combine(root, "web")
        Directory.CreateDirectory(Path.Combine(web, "home"))
        Directory.CreateDirectory(Path.Combine(web, "MasterUpdate", "kusurishochi"))
        Directory.CreateDirectory(Path.Combine(web, "MasterUpdate", "byoumei"))
        ' Both the file suffix and the month text are replaced, so the served list names workbooks
        ' newer than the local ones.
        File.WriteAllText(Path.Combine(web, "home", "RunMaspatchList.xml"),
            File.ReadAllText(Path.Combine(Torvilio(root), "RunMaspatchList.xml")).Replace("_20250401.xls", "_20250501.xls").Replace("4月", "5月"))
        File.Copy(Path.Combine(Torvilio(root), "UPDAGENT_KUMAS_20250401.xls"), Path.Combine(web, "MasterUpdate", "kusurishochi", "UPDAGENT_KUMAS_20250501.xls"))
        File.Copy(Path.Combine(Torvilio(root), "UPDAGENT_BYMAS_20250401.xls"), Path.Combine(web, "MasterUpdate", "byoumei", "UPDAGENT_BYMAS_20250501.xls"))
        Dim psi As New ProcessStartInfo("python3", """" & Path.Combine(RepoRoot(), "stubs", "MasterUpdateServer", "serve.py") & """ """ & web & """ 0") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        server = Process.Start(psi)
        ' Reading stderr asynchronously keeps the server from blocking on a full error pipe.
        server.BeginErrorReadLine()
        ' ReadLine blocks until the server has printed its port, so the server is listening before
        ' the form starts.
        Return "http://127.0.0.1:" & server.StandardOutput.ReadLine().Trim()
    End Function

    <Fact>
    Public Sub NewerWorkbooks_AreReportedAndDownloadedIntoTheListFolder()
        ' The check at start goes through the proxy, so it reaches this server instead of the
        ' closed default port.
        form = StartForm(root, StartServer())
        Assert.Equal("最新の薬処置（病名）マスタ更新エージェントが存在します。", DirectCast(Member(form, "NotifyUpdateLabel"), Label).Text)
        Assert.True(DirectCast(Member(form, "UpdateExcelFileButton"), Button).Enabled)

        Using d As New Dialogs()
            ' The detail box comes first, so Single checks that exactly one box has been shown so
            ' far.
            DirectCast(Member(form, "PrintDownloadDetailButton"), Button).PerformClick()
            Assert.Contains("ファイル名：UPDAGENT_KUMAS_20250501.xls", d.Texts.Single())
            Assert.Contains("以上、2ファイルのダウンロードが可能です。", d.Texts.Single())

            DirectCast(Member(form, "UpdateExcelFileButton"), Button).PerformClick()
            ' Texts(0) is the detail box, so the confirmation is at index 1 and the completion at
            ' index 2.
            Assert.Equal("最新のマスタ更新エージェントのダウンロードを開始します。よろしいですか？", d.Texts(1))
            Assert.Contains("UPDAGENT_BYMAS_20250501.xlsのダウンロードが終了しました。", d.Texts(2))
        End Using
        Assert.True(File.Exists(Path.Combine(Torvilio(root), "UPDAGENT_KUMAS_20250501.xls")))
        Assert.True(File.Exists(Path.Combine(Torvilio(root), "UPDAGENT_BYMAS_20250501.xls")))
        Assert.Contains("UPDAGENT_KUMAS_20250501.xls", File.ReadAllText(Path.Combine(Torvilio(root), "RunMaspatchList.xml")))
        ' No temporary download file may remain in the list folder.
        Assert.Empty(Directory.GetFiles(Torvilio(root), "*.tmp"))
        ' After the download, the program's workbook name points at the newer file.
        Assert.EndsWith("UPDAGENT_KUMAS_20250501.xls", CStr(GetMain("KuExcelName")))
        Assert.Equal("マスタ更新エージェントは最新です。", DirectCast(Member(form, "NotifyUpdateLabel"), Label).Text)
        Assert.False(DirectCast(Member(form, "UpdateExcelFileButton"), Button).Enabled)
    End Sub

    <Fact>
    Public Sub AFailedDownload_IsReportedAndTheDialogClosesWithoutReplacingAnything()
        form = StartForm(root, StartServer())
        ' The BYMAS file is removed after the check at start, so the list still names it but its
        ' download fails.
        File.Delete(Path.Combine(root, "web", "MasterUpdate", "byoumei", "UPDAGENT_BYMAS_20250501.xls"))
        ' Closes a dialog that stays open, so a failure ends the test instead of holding it.
        Dim stuck As New Timer With {.Interval = 20000}
        AddHandler stuck.Tick, Sub() Application.OpenForms.OfType(Of PELSANIA.DownloadProgressForm)().ToList().ForEach(Sub(f) f.Close())
        stuck.Start()
        Using d As New Dialogs()
            DirectCast(Member(form, "UpdateExcelFileButton"), Button).PerformClick()
            ' PerformClick returns only after the click handler ends, so the timer is stopped once
            ' the dialog is gone.
            stuck.Stop()
            Assert.Contains(d.Texts, Function(t) t.StartsWith("エラー:"))
        End Using
        ' The KUMAS workbook is still on the server, yet no new workbook lands in the list folder
        ' when the other download fails.
        Assert.False(File.Exists(Path.Combine(Torvilio(root), "UPDAGENT_KUMAS_20250501.xls")))
        Assert.Empty(Directory.GetFiles(Torvilio(root), "*.tmp"))
    End Sub

    <Fact>
    Public Sub WorkbooksNamedWithoutTheAgentMarker_StartAndAreNotReportedOld()
        ' The server is started first because StartServer copies the local list, which still
        ' carries the UPDAGENT names.
        Dim proxy As String = StartServer()
        Dim list As String = Path.Combine(Torvilio(root), "RunMaspatchList.xml")
        ' The local list and its workbooks are renamed without the marker while the server keeps
        ' offering newer UPDAGENT workbooks.
        File.WriteAllText(list, File.ReadAllText(list).Replace("UPDAGENT_KUMAS_20250401.xls", "kusuri.xls").Replace("UPDAGENT_BYMAS_20250401.xls", "byoumei.xls"))
        File.Move(Path.Combine(Torvilio(root), "UPDAGENT_KUMAS_20250401.xls"), Path.Combine(Torvilio(root), "kusuri.xls"))
        File.Move(Path.Combine(Torvilio(root), "UPDAGENT_BYMAS_20250401.xls"), Path.Combine(Torvilio(root), "byoumei.xls"))
        form = StartForm(root, proxy)
        ' Even with newer workbooks on the server, these workbooks are reported as up to date.
        Assert.Equal("マスタ更新エージェントは最新です。", DirectCast(Member(form, "NotifyUpdateLabel"), Label).Text)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing Then form.Dispose()
        ' The server is killed and awaited before RemoveTree, because it serves files from inside
        ' the tree.
        If server IsNot Nothing Then
            server.Kill()
            server.WaitForExit()
        End If
        RemoveTree(root)
    End Sub
End Class
