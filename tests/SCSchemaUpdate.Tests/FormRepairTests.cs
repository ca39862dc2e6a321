/*
 * Drives the repair window on a table that /auto has widened, after one visit's MDCONT chain is
 * broken by hand through the table engine. Each test runs the program once in its own Drs folder,
 * then opens the window with every message box answered Yes and both backup boxes set to the dated
 * mdeal backup. btnCheck lists the broken visits and writes them to SCRepairRecords.txt, which
 * btnRepair then reads back.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using PantbLib;
using Xunit;

namespace SCSchemaUpdate.Tests
{
    // The repair window (修復) on a table updated by /auto, with the dated backup that the update left.
    public class FormRepairTests
    {
        /// <summary>
        /// The text tbResult must show after btnCheck: one broken record found, patient 1001, the
        /// first visit of 15 April 2024, visit number 120696.
        /// </summary>
        const string Found = "壊れているレコードを発見しました。\r\n患者番号：1001 来院：2024年4月15日1回目(来院番号 120696)\r\n";

        /// <summary>
        /// Breaks the chain of 1001's first visit in the updated mdeal.dbf: its second MDCONT gets the
        /// highest OBJ_SEQ that an old chain of 128-byte fields reaches, (128 - 3) * 65535 / 252, and
        /// the MDCONT after it starts again at 0.
        /// </summary>
        static void BreakTheChain()
        {
            var e = new PantbAtlCtrlClass();
            Assert.Equal(0, e.OpenDB("mdeal.dbf", "mdeal.ndx"));
            // The key is Midnum and Mvisit in six hex digits each, then four zeros, eight bytes in
            // all: 1001 and 120696 give 0x0003e901d7780000.
            e.SetKeyValueAndKeyLength(string.Format("0x{0:x6}{1:x6}0000", Drs.Midnum, Drs.Mvisit), 8);
            Assert.Equal(1, e.Select(1));
            e.MoveTop();
            string slot = e.GetFieldValue("MDCONT1");
            // The first eight characters, 0x and three bytes, are the slot's header of 0xfd and a
            // little-endian OBJ_SEQ. (128 - 3) * 65535 / 252 is 32507, which is 0x7efb and is
            // written as fb 7e. Substring(8) keeps the slot's data as it was.
            Assert.Equal(0, e.SetFields("MDCONT1 0xfdfb7e" + slot.Substring(8)));
            Assert.Equal(0, e.StoreToDB(1));
            e.CloseDB();
        }

        static FormRepair Open(Drs drs)
        {
            // This is set before Show, so any box the window raises while loading is answered as
            // well.
            Ui.AnswerMessageBoxes(DialogResult.Yes);
            var form = new FormRepair();
            form.Show();
            Ui.Pump();
            // Both backup boxes point to the dated copy of the old mdeal.dbf that RunAuto left.
            form.Ctl<TextBox>("tbBackupMdeal").Text = drs.P("mdeal" + Drs.Today + ".dbf");
            form.Ctl<TextBox>("tbBackupMdeal2").Text = drs.P("mdeal" + Drs.Today + ".dbf");
            return form;
        }

        [Fact]
        public void Diagnose_ListsTheVisitWhoseChainStartsAgainAfterTheLastOldSequence_AndWritesItToSCRepairRecords()
        {
            using (var drs = new Drs())
            {
                drs.RunAuto();
                BreakTheChain();
                using (var form = Open(drs))
                {
                    form.Press("btnCheck");
                    Assert.Equal(Found, form.Ctl<TextBox>("tbResult").Text);
                    // SCRepairRecords.txt holds one line per broken visit: the patient number and
                    // the visit number, split by a tab.
                    Assert.Equal(new[] { "1001\t120696" }, File.ReadAllLines(drs.P("SCRepairRecords.txt")));
                    Assert.Equal(100, form.Ctl<ProgressBar>("progressBar1").Value);
                    Assert.Contains("1件の壊れているレコードを発見しました。", drs.Log);
                }
            }
        }

        [Fact]
        public void Repair_RebuildsTheVisitsOfSCRepairRecordsFromTheBackup()
        {
            using (var drs = new Drs())
            {
                // This is read before RunAuto, so the repaired table is compared with the objects
                // of the original 128-byte table.
                var objects = Drs.Objects("mdeal.dbf", "mdeal.ndx", out _);
                drs.RunAuto();
                BreakTheChain();
                using (var form = Open(drs))
                {
                    form.Press("btnCheck");
                    Assert.Equal(Found, form.Ctl<TextBox>("tbResult").Text);
                    Assert.True(form.Ctl<RadioButton>("rbTxt").Checked);
                    // Repair takes its list from the file that btnCheck wrote, with rbTxt already
                    // selected after the check.
                    form.Ctl<TextBox>("tbRepairTxtPath").Text = drs.P("SCRepairRecords.txt");
                    form.Press("btnRepair");

                    Assert.Equal(objects, Drs.Objects("mdeal.dbf", "mdeal.ndx", out var seqs));
                    Assert.Equal(new[] { 0, 1, 0, 0 }, seqs);
                    Assert.Equal(3, Drs.Records("mdeal.dbf", "mdeal2.ndx").Count);
                    Assert.Contains("レコード削除完了 2recs", drs.Log);
                    Assert.Contains("修復終了", drs.Log);
                    Assert.True(File.Exists(drs.P("mdeal" + Drs.Today + ".dbf")));
                    Assert.Empty(Directory.GetFiles(drs.Win3, "t_*"));
                    // A second check over the repaired table finds nothing, which leaves tbResult
                    // empty.
                    form.Press("btnCheck");
                    Assert.Equal("", form.Ctl<TextBox>("tbResult").Text);
                }
            }
        }

        [Fact]
        public void TheList_TakesVisitsByNumberOrByDate_OnlyOnceAndOnlyThoseInMdeal_AndLetsThemBeDeleted()
        {
            using (var drs = new Drs())
            {
                drs.RunAuto();
                using (var form = Open(drs))
                {
                    var list = form.Ctl<ListBox>("lbKanja");
                    form.Ctl<TextBox>("tbMidnum").Text = "1001";
                    form.Ctl<TextBox>("tbMvisit").Text = "120696";
                    form.Press("btnAddMvisit");
                    form.Ctl<TextBox>("tbMidnum").Text = "1002";
                    form.Ctl<TextBox>("tbMvYear").Text = "2024";
                    form.Ctl<TextBox>("tbMvMonth").Text = "5";
                    form.Ctl<TextBox>("tbMvDay").Text = "1";
                    form.Ctl<TextBox>("tbMvKaisuu").Text = "2";
                    form.Press("btnAddYmd");
                    form.Press("btnAddYmd");                     // already listed
                    form.Ctl<TextBox>("tbMvKaisuu").Text = "3";
                    form.Press("btnAddYmd");                     // no such visit
                    // There are only two entries: the repeated date is not added again, and the
                    // third visit of that day is not in mdeal. The date entry shows the visit
                    // number the window looked up, 120841.
                    Assert.Equal(new[] { "1001：2024年4月15日1回目(120696)", "1002：2024年5月1日2回目(120841)" }, list.Items.Cast<object>().Select(x => x.ToString()));

                    list.SelectedIndex = 0;
                    form.Press("btnDelete");
                    Assert.Equal(new[] { "1002：2024年5月1日2回目(120841)" }, list.Items.Cast<object>().Select(x => x.ToString()));
                }
            }
        }
    }
}
