/*
 * Runs bellaTec.exe under mono as a separate process for each test and checks what it leaves
 * behind: the batch's output, the .chk file and log beside the exe, and the .lnk shortcuts on
 * desktops and a BRAINS folder built under tmp. The constructor copies the exe, its two interop
 * assemblies and the bundled shortcut into tmp/app and writes job.bat. Run passes the command line
 * and, when given, a desktop through XDG_DESKTOP_DIR. Lnk and MakeLnk read and write shortcuts
 * through IWshRuntimeLibrary, so the tests can set targets up and inspect them afterwards.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using IWshRuntimeLibrary;
using Xunit;

namespace bellaTec.Tests
{
    // bellaTec runs from its first activation, on its command line: each test starts it as 004 does,
    // from a copy of the program in a folder of the test's own (it writes its .chk and logs there).
    public class bellaTecTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own fresh folder and
        /// no files are shared.
        /// </summary>
        readonly string tmp = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        string App => Path.Combine(tmp, "app");
        static readonly Encoding Sjis = Encoding.GetEncoding(932);

        public bellaTecTests()
        {
            Directory.CreateDirectory(App);
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            foreach (var f in new[] { "bellaTec.exe", "Interop.IWshRuntimeLibrary.dll", "Interop.DirectoryServices.dll", "ﾏﾙﾁﾒﾃﾞｨｱ患者登録 ｶﾙﾃ記入(nb8sc).lnk" })
                File.Copy(Path.Combine(bin, f), Path.Combine(App, f));
            // The .bat is a shell script here; it writes the folder it runs in to tmp/job.out,
            // which the file test compares with App.
            File.WriteAllText(Path.Combine(tmp, "job.bat"), "#!/bin/sh\npwd > \"" + tmp + "/job.out\"\n");
            // Sets the execute bit and waits for chmod to finish, so the bit is in place before
            // any test starts bellaTec.
            Process.Start("chmod", "+x " + Path.Combine(tmp, "job.bat")).WaitForExit();
        }

        /// <summary>
        /// Removes tmp with everything under it, including app and any desktops a test made.
        /// </summary>
        public void Dispose() => Directory.Delete(tmp, true);

        void Run(string args, string desktop = null)
        {
            // The exe path is quoted and args appended as given. The working folder is tmp, not
            // App, so job.out holding App shows the batch ran in the helper's folder.
            var si = new ProcessStartInfo("mono", "\"" + Path.Combine(App, "bellaTec.exe") + "\" " + args) { UseShellExecute = false, WorkingDirectory = tmp };
            // The shortcut tests point this at a desktop under tmp; bellaTec is expected to find
            // the other desktops relative to it.
            if (desktop != null) si.EnvironmentVariables["XDG_DESKTOP_DIR"] = desktop;
            // Fails the test if bellaTec is still running after 60 seconds; the process is not
            // killed.
            using (var p = Process.Start(si)) Assert.True(p.WaitForExit(60000));
        }

        /// <summary>
        /// CreateShortcut loads an existing .lnk as well as starting a new one, so this serves for
        /// reading targets and for MakeLnk.
        /// </summary>
        static IWshShortcut Lnk(string path) => (IWshShortcut)new WshShellClass().CreateShortcut(path);

        static void MakeLnk(string path, string target)
        {
            var s = Lnk(path);
            s.TargetPath = target;
            s.Save();
        }

        [Fact]
        public void File_RunsTheBatchInTheHelpersFolder_ThenWritesTheCheckFileAndLog()
        {
            // With shortcut=false and no desktop given, this test looks only at the batch run, the
            // .chk and the log.
            Run("file=" + Path.Combine(tmp, "job.bat") + " shortcut=false");
            Assert.Equal(App, File.ReadAllText(Path.Combine(tmp, "job.out")).Trim());
            Assert.True(File.Exists(Path.Combine(App, "bellaTec.chk")));
            // Single() fails unless exactly one log matches bellaTec_2*.log.
            string log = File.ReadAllText(Directory.GetFiles(App, "bellaTec_2*.log").Single(), Sjis);
            Assert.Contains("|info |END", log);
        }

        [Fact]
        public void Shortcut_FixesEveryUsersDesktopAndTheBrainsFolder()
        {
            // Two accounts of this machine with desktops, the BRAINS program folder, and a D: DRS.
            string me = Environment.UserName, other = File.ReadAllLines("/etc/passwd").Select(l => l.Split(':')[0]).First(u => u != me);
            string myDesk = Path.Combine(tmp, "users", me, "desktop"), otherDesk = Path.Combine(tmp, "users", other, "desktop");
            // Drive letters become plain folder names under tmp, so C: and d: are just paths here.
            string brains = Path.Combine(tmp, "C:", "ProgramData", "Microsoft", "Windows", "Start Menu", "Programs", "BRAINS202204");
            foreach (var d in new[] { myDesk, otherDesk, brains, Path.Combine(tmp, "d:", "drs") }) Directory.CreateDirectory(d);
            // An nb8sbl shortcut on one desktop and an nb7sb one on the other: the two cases the
            // asserts below tell apart.
            MakeLnk(Path.Combine(myDesk, "ｶﾙﾃ(nb8sbl).lnk"), @"c:\drs\win3\nb8sbl.exe");
            MakeLnk(Path.Combine(otherDesk, "old.lnk"), @"c:\drs\win3\nb7sb.exe");

            // Without shortcut=false, the shortcut work runs as well as the batch.
            Run("file=" + Path.Combine(tmp, "job.bat"), myDesk);

            const string bundled = "ﾏﾙﾁﾒﾃﾞｨｱ患者登録 ｶﾙﾃ記入(nb8sc).lnk";
            // nb8sbl is retargeted and renamed, so no copy is needed on that desktop.
            Assert.Equal(new[] { "ｶﾙﾃ(nb8sc).lnk" }, Directory.GetFiles(myDesk).Select(Path.GetFileName));
            Assert.Equal(@"c:\drs\win3\nb8sc.exe", Lnk(Path.Combine(myDesk, "ｶﾙﾃ(nb8sc).lnk")).TargetPath);
            // nb7sb is deleted and the bundled shortcut copied, retargeted to the D: drive.
            Assert.Equal(new[] { bundled }, Directory.GetFiles(otherDesk).Select(Path.GetFileName));
            // The copied shortcuts point at d:\drs, the folder created above, while the renamed
            // nb8sbl shortcut keeps its c: path.
            Assert.Equal(@"d:\drs\win3\nb8sc.exe", Lnk(Path.Combine(otherDesk, bundled)).TargetPath);
            Assert.Equal(@"d:\drs\win3\nb8sc.exe", Lnk(Path.Combine(brains, bundled)).TargetPath);
            Assert.True(File.Exists(Path.Combine(tmp, "job.out")));
            Assert.True(File.Exists(Path.Combine(App, "bellaTec.chk")));
        }

        [Fact]
        public void Shortcut_SkipsAnUnreadableShortcut_AndFindsEveryDesktopUnderAFolderNamedLikeTheUser()
        {
            // The profiles' folder holds this user's name, as c:\users does for a user "user".
            string me = Environment.UserName, other = File.ReadAllLines("/etc/passwd").Select(l => l.Split(':')[0]).First(u => u != me);
            // Both desktops sit under a folder named the user's name plus s, so the profiles'
            // folder itself contains the user name.
            string myDesk = Path.Combine(tmp, me + "s", me, "desktop"), otherDesk = Path.Combine(tmp, me + "s", other, "desktop");
            foreach (var d in new[] { myDesk, otherDesk }) Directory.CreateDirectory(d);
            // An empty file with a .lnk name, which bellaTec must skip without stopping; the other
            // desktop still gets the bundled shortcut.
            File.WriteAllText(Path.Combine(myDesk, "broken.lnk"), "");

            Run("file=" + Path.Combine(tmp, "job.bat"), myDesk);

            Assert.True(File.Exists(Path.Combine(otherDesk, "ﾏﾙﾁﾒﾃﾞｨｱ患者登録 ｶﾙﾃ記入(nb8sc).lnk")));
            Assert.True(File.Exists(Path.Combine(tmp, "job.out")));
        }

        [Fact]
        public void Shortcut_RenamesAnNb8sblShortcutWithinTheBrainsFolder_ThenRunsTheBatch()
        {
            // The BRAINS folder's path has capitals, as on Windows; only the file name is renamed.
            string desk = Path.Combine(tmp, "users", Environment.UserName, "desktop");
            string brains = Path.Combine(tmp, "C:", "ProgramData", "Microsoft", "Windows", "Start Menu", "Programs", "BRAINS202204");
            foreach (var d in new[] { desk, brains }) Directory.CreateDirectory(d);
            // The file name has NB8SBL in capitals, yet the result is the lower-case
            // ｶﾙﾃ(nb8sc).lnk, so the name match ignores case.
            MakeLnk(Path.Combine(brains, "ｶﾙﾃ(NB8SBL).lnk"), @"c:\drs\win3\nb8sbl.exe");

            Run("file=" + Path.Combine(tmp, "job.bat"), desk);

            Assert.Equal(new[] { "ｶﾙﾃ(nb8sc).lnk" }, Directory.GetFiles(brains).Select(Path.GetFileName));
            Assert.True(File.Exists(Path.Combine(tmp, "job.out")));
            Assert.True(File.Exists(Path.Combine(App, "bellaTec.chk")));
        }
    }
}
