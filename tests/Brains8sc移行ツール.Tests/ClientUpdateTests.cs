using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using Xunit.Abstractions;

namespace Brains8sc移行ツール.Tests
{
    // The client page: this PC alone, or the PCs of the network. The network of the tests is this
    // machine's loopback addresses, which answer as PCs; another PC's shared DRS folder is a folder
    // here, and WMIC, the command interpreter and shutdown are the stand-ins of stubs/Network.
    public class ClientUpdateTests : IDisposable
    {
        readonly ITestOutputHelper output;
        Site site;
        Wizard w;

        public ClientUpdateTests(ITestOutputHelper output)
        {
            this.output = output;
        }

        public void Dispose()
        {
            w?.Dispose();
            output.WriteLine(site?.Logs());
            if (site != null && Directory.Exists(Path.Combine(Remote, "win3")))
                foreach (string f in Directory.GetFiles(Path.Combine(Remote, "win3"), "*.log")) output.WriteLine(f + "\n" + site.Text(f));
            site?.Dispose();
        }

        string Remote => Path.Combine(site.Root, "pc23", "drs");
        T Ctl<T>(string name) where T : Control => w.Ctl<T>(name);

        void OpenClientPage(bool sb7)
        {
            site = new Site();
            w = new Wizard();
            if (sb7) w.Check("opt7sb");
            w.Check("optToClientUpdate");
            w.Click("btnNext01");
            Assert.Equal("tabPageClientUpdate", w.Page);
        }

        /// <summary>Network mode, the PCs of 127.0.0.first to last listed.</summary>
        void Scan(int first, int last)
        {
            w.Check("optModeNetwork");
            Assert.Matches(@"^\d+\.\d+\.\d+\.$", Ctl<Label>("lblStartIP").Text);
            Ctl<Label>("lblStartIP").Text = "127.0.0.";
            Ctl<TextBox>("txtStartIP").Text = first.ToString();
            Ctl<TextBox>("txtEndIP").Text = last.ToString();
            w.Click("btnGetPCList");
        }

        /// <summary>127.0.0.23 found; its DRS folder given as the folder that stands in for its share.</summary>
        void ScanTheOtherPc()
        {
            CopyDir(Path.Combine(Site.Repo, "stubs", "drs"), Remote);
            // The other PC's desktop, where bellaTec puts its shortcuts (here this machine's).
            site.Desktop();
            string net = Path.Combine(Site.Repo, "stubs", "Network");
            Environment.SetEnvironmentVariable("ComSpec", Path.Combine(net, "cmd"));
            Environment.SetEnvironmentVariable("PATH", net + ":" + Environment.GetEnvironmentVariable("PATH"));
            Environment.SetEnvironmentVariable("WMIC_LOG", Path.Combine(site.Root, "wmic.log"));
            Environment.SetEnvironmentVariable("SHUTDOWN_LOG", Path.Combine(site.Root, "shutdown.log"));
            Scan(23, 23);
            Assert.Equal("1", Ctl<Label>("lblPCListCount").Text);
            string pc = Ctl<Label>("lblPC01").Text;
            Assert.Equal(@"\\" + pc + @"\drs", Ctl<TextBox>("txtDrsDir01").Text);
            // No such share here: the crossed PC, not chosen.
            Assert.True(Ctl<PictureBox>("pbPCfalse01").Visible);
            Assert.False(Ctl<CheckBox>("chkPC01").Checked);
            Ctl<TextBox>("txtDrsDir01").Text = Remote;
            Ctl<CheckBox>("chkPC01").Checked = true;
            Assert.Equal("1", Ctl<Label>("lblPCListSelectCount").Text);
        }

        static void CopyDir(string from, string to)
        {
            Directory.CreateDirectory(to);
            foreach (string f in Directory.GetFiles(from)) File.Copy(f, Path.Combine(to, Path.GetFileName(f)));
            foreach (string d in Directory.GetDirectories(from)) CopyDir(d, Path.Combine(to, Path.GetFileName(d)));
        }

        string Win3(string root, string file) => site.Text(Path.Combine(root, "win3", file));

        [Fact]
        public void Local_UpdatesThisPcsDrsFolder_Once()
        {
            OpenClientPage(sb7: true);
            Assert.True(Ctl<RadioButton>("optModeLocal").Checked);
            w.Click("btnExecClientUpdate");
            Assert.Equal("クライアント更新は終了しました。", w.Said.Last());

            // 7SB: file.tbl names the server's kim and template folders (the server DRS folder being
            // the backup folder's part up to "drs"), position.ini and drs.ini the 8SC screen.
            string tbl = Win3(site.Drs, "file.tbl");
            Assert.Contains("#define " + site.Drs.ToLowerInvariant() + @"\kim\*.kim", tbl);
            Assert.Contains("#define " + site.Drs.ToLowerInvariant() + @"\template\*.shk", tbl);
            Assert.Contains("DefaultGamen00=ｶﾙﾃ記入 ( WHITE )", Win3(site.Drs, "position.ini"));
            Assert.Contains("DefaultGamen00=ｶﾙﾃ記入 ( WHITE )", Win3(site.Drs, "drs.ini"));
            Assert.Contains("UseSC=1", Win3(site.Drs, "drs.ini"));
            Assert.True(File.Exists(Path.Combine(site.Win3, "belsadex_all_reg.log")));
            Assert.True(File.Exists(site.Drs + "/Brains8sc移行ツール_client.log"));
            // The settings as they were, kept under this PC's name.
            Assert.Contains("DefaultGamen00=ｶﾙﾃ記入 (karte)", site.Text(site.BackupDir + @"\" + System.Net.Dns.GetHostName() + @"\" + site.Win3 + @"\drs.ini"));

            w.Click("btnExecClientUpdate");
            Assert.Equal("このコンピュータは更新済みです。", w.Said.Last());
        }

        [Fact]
        public void Network_UpdatesTheChosenPcsThroughWmicAndBellaTec_ThenRestartsThem()
        {
            OpenClientPage(sb7: false);
            ScanTheOtherPc();
            string pc = Ctl<Label>("lblPC01").Text;
            w.Check("chkShutDown");
            Ctl<ComboBox>("cboShutDown").SelectedIndex = 1;
            Ctl<TextBox>("txtShutdownTime").Text = "60";
            Ctl<TextBox>("txtPassword01").Text = "pw";
            w.Click("btnExecClientUpdate");
            Assert.Contains(pc + "[" + pc + "]", w.Said.First());
            Assert.Equal("クライアント更新は終了しました。", w.Said.Last());

            // The other PC's DRS folder got the client files; its registration batch ran there
            // through WMIC and bellaTec, which left its check file.
            Assert.Contains("UseSC=1", Win3(Remote, "drs.ini"));
            Assert.True(File.Exists(Path.Combine(Remote, "win3", "belsadex_all_reg.log")));
            Assert.True(File.Exists(Path.Combine(Remote, "win3", "bellaTec.chk")));
            Assert.True(File.Exists(Remote + "/Brains8sc移行ツール_client.log"));
            Assert.Contains("node=" + pc + " create " + Remote + "/win3/bellaTec.exe file=" + Remote + "/win3/belsadex_all_reg.bat", File.ReadAllText(Path.Combine(site.Root, "wmic.log")));
            // This PC's own folder is left alone.
            Assert.DoesNotContain("UseSC", Win3(site.Drs, "drs.ini"));
            // Restarted in 60 seconds; the password is not logged.
            Assert.Contains("shutdown /r /f /t 60 /c", File.ReadAllText(Path.Combine(site.Root, "shutdown.log")));
            string log = site.Log("Brains8sc移行ツール_" + pc + "_");
            Assert.Contains(@"shutdown.exe /r /f /t 60 /c ""コンピュータを60秒以内に再起動します。コマンド「shutdown /a」実行で中止します。）"" /m \\" + pc, log);
            Assert.Contains("/user:\"administrator\" /password:\"****\"", log);
            Assert.DoesNotContain("/password:\"pw", log);
            Assert.Equal(new[] { "更新済", "1", "0" }, new[] { "lblUpdated01", "lblPCListUpdatedCount", "lblPCListSelectCount" }.Select(n => Ctl<Label>(n).Text));
        }

        [Fact]
        public void NetworkModeTest_RunsTheTestBatchOnEachChosenPc()
        {
            OpenClientPage(sb7: false);
            ScanTheOtherPc();
            string ini = Win3(Remote, "drs.ini");
            w.Click("btnNetworkModeTest");
            Assert.StartsWith("リモート更新テストは終了しました。\r\nOK  " + Ctl<Label>("lblPC01").Text, w.Said.Last());
            Assert.True(File.Exists(Path.Combine(Remote, "win3", "remotetest.log")));
            Assert.Equal(ini, Win3(Remote, "drs.ini"));
        }

        [Fact]
        public void PcList_ShowsFivePcsAtATime_KeepsWhatIsChosen_AndStopsWhenAborted()
        {
            OpenClientPage(sb7: false);
            Scan(31, 36);
            Assert.Equal("6", Ctl<Label>("lblPCListCount").Text);
            Assert.Equal("127.0.0.31", Ctl<Label>("lblIP01").Text);
            Assert.Equal("127.0.0.35", Ctl<Label>("lblIP05").Text);
            // Choosing the first PC, then scrolling by one: the panels show the next five.
            Ctl<CheckBox>("chkPC01").Checked = true;
            Assert.Equal(System.Drawing.Color.IndianRed, Ctl<Panel>("pnlPC01").BackColor);
            Ctl<VScrollBar>("vsb").Value = 2;
            Wizard.Pump(50);
            Assert.Equal("127.0.0.32", Ctl<Label>("lblIP01").Text);
            Assert.Equal("127.0.0.36", Ctl<Label>("lblIP05").Text);
            Assert.False(Ctl<CheckBox>("chkPC01").Checked);
            Ctl<VScrollBar>("vsb").Value = 1;
            Wizard.Pump(50);
            Assert.True(Ctl<CheckBox>("chkPC01").Checked);
            Assert.Equal("1", Ctl<Label>("lblPCListSelectCount").Text);

            // The abort button stops the search between two addresses.
            var abort = new Timer { Interval = 1 };
            abort.Tick += (s, e) =>
            {
                if (!Ctl<Button>("btnAbortGetPCList").Enabled) return;
                abort.Stop();
                Ctl<Button>("btnAbortGetPCList").PerformClick();
            };
            abort.Start();
            Scan(1, 200);
            Assert.StartsWith("中止しました。", Ctl<Label>("lblGetPCList").Text);
            Assert.True(int.Parse(Ctl<Label>("lblPCListCount").Text) < 200);
        }
    }
}
