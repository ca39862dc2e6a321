/*
 * Tests the chart wrapper against a throwaway records folder. The constructor creates a unique
 * temp folder with a win3 subfolder, points the registry value and SE_RECORDS at it, and seeds two
 * records. Dispose then removes the folder.
 */
using System;
using System.IO;
using Microsoft.Win32;
using telvevio;
using Xunit;

namespace telvevio.Tests
{
    // The chart program's records (stubs/ChartHost) lie in <DrsDir>\win3, named by the registry value
    // that the wrapper reads. One class: the tests share that value and the current folder.
    public class sewrapperTests : IDisposable
    {
        /// <summary>
        /// The GUID name gives each test instance its own folder.
        /// </summary>
        readonly string drs = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        string Win3 => Path.Combine(drs, "win3");

        public sewrapperTests()
        {
            Directory.CreateDirectory(Win3);
            Registry.LocalMachine.CreateSubKey(@"Software\jaltebex\BRAINSファイル更新").SetValue("DrsDir", drs);
            Environment.SetEnvironmentVariable("SE_RECORDS", Win3);
            File.WriteAllText(Path.Combine(Win3, "NB832_SE_1.txt"), "123768");   // 2025/04/15
            File.WriteAllText(Path.Combine(Win3, "KARTE_2.txt"), "123896");      // 2025/04/31, past April's end
        }

        public void Dispose()
        {
            // The wrapper leaves win3 as the current directory, and a directory in use cannot be
            // deleted, so this step must come before Delete.
            Directory.SetCurrentDirectory(Path.GetTempPath());
            Directory.Delete(drs, true);
        }

        [Fact]
        public void GetRaiYmd_DecodesTheCurrentVisit_ClampsADayPastTheMonthsEnd_AndIsEmptyWithoutARecord()
        {
            var w = new sewrapper();
            // Both sides use ToShortDateString, so the check holds under any culture's date
            // format.
            Assert.Equal(new DateTime(2025, 4, 15).ToShortDateString(), w.getRaiYmd("NB832_SE_1"));
            Assert.Equal(new DateTime(2025, 4, 30).ToShortDateString(), w.getRaiYmd("KARTE_2"));
            // A missing record gives an empty string rather than an exception.
            Assert.Equal("", w.getRaiYmd("NONE"));
        }

        [Fact]
        public void OpenWindow_SelectsTheMenuOnTheReadOnlyRecordFromTheWin3Folder()
        {
            var w = new sewrapper();
            w.openWindow("NB832_SE_1", 12);
            w.openWindow("NB832_SE_1", 540);
            w.openWindow("KARTE_2", 12);
            // The stub appends one line per call, and the middle code depends on both the record
            // and the number.
            Assert.Equal(new[] { "NB832_SE_1 1002 12", "NB832_SE_1 1001 540", "KARTE_2 1001 12" }, File.ReadAllLines(Path.Combine(Win3, "SelectMenu.log")));
            Assert.Equal(Win3, Directory.GetCurrentDirectory());
        }

        [Fact]
        public void CheckSE_IsTrueOnlyForARecordThatOpens()
        {
            var w = new sewrapper();
            Assert.True(w.checkSE("KARTE_2"));
            Assert.False(w.checkSE("NONE"));
        }
    }
}
