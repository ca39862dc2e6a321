using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using PantbLib;
using SailBoatLib;
using SBAddCmt;
using SBLBase;
using Xunit;

namespace SBAddCmt.Tests
{
    // The plug-in as the SB engine runs it (the host's part of stubs/SailBoatLib/run-logic.sh) in a copy of the sample
    // DRS installation (stubs/drs: the masters with the comment rules of sbcmt.dbf, patient 1's test result in
    // mkensa.dbf), logged on as user 1. One class: the plug-in keeps the master pools and the engine's settings in
    // statics, so the tests run one after another.
    public class SBAddCmtTests : IDisposable
    {
        static readonly string Repo = FindRepo();
        readonly string dir = Path.Combine(Path.GetTempPath(), "sbaddcmt-" + Guid.NewGuid().ToString("N"));
        readonly string cwd = Environment.CurrentDirectory;

        public SBAddCmtTests()
        {
            foreach (string sub in new[] { "win3", "dbf" })
            {
                Directory.CreateDirectory(Path.Combine(dir, sub));
                foreach (string f in Directory.GetFiles(Path.Combine(Repo, "stubs", "drs", sub)))
                    File.Copy(f, Path.Combine(dir, sub, Path.GetFileName(f)));
            }
            Environment.CurrentDirectory = Path.Combine(dir, "win3");
            Environment.SetEnvironmentVariable("DRS_LOGON_USER", "1");
            HokenDefined.Hoken7Mode = true;
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = cwd;
            Directory.Delete(dir, true);
        }

        static string FindRepo()
        {
            string d = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(d, "stubs", "drs"))) d = Path.GetDirectoryName(d);
            return d;
        }

        // ---- the host's part ----

        const string Patient = @"
patient birth=1960-06-01 id=1
settings hoken_mode=1 diskout={0}
master 5 100 name=内服薬
master 150 101 name=ロキソニン錠６０ｍｇ ten=9.8
master 197 0 name=コメント logics=19151,19164
";

        /// <summary>A claim of patient 1: the long-listed drug 150-101 (two rules: a reason, the date of test 96-1) on 2025-03-10.</summary>
        static SBClaim Claim(string more = "", int diskout = 0)
        {
            return SBClaim.Parse(string.Format(Patient, diskout) + @"
visit date=2025-03-10
oya 5 100 days=7
ko 150 101
" + more);
        }

        /// <summary>
        /// Runs SBAddCmt over the claim as the engine does (InitOlemas, Init, CalcHP). Each selectable-comment window
        /// that opens gets window (Cancel when none is given), each question the answer, the comment editor editor.
        /// Returns how many windows opened.
        /// </summary>
        static int Run(SBClaim claim, Action<Form> window = null, DialogResult answer = DialogResult.Yes, Func<string, string> editor = null, object olemas = null)
        {
            int windows = 0;
            Exception failed = null;
            Action<Form> act = window ?? (w => Ctl<Button>(w, "btnCancel").PerformClick());
            HashSet<Form> done = new HashSet<Form>();
            Timer t = new Timer { Interval = 50 };
            t.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                {
                    if (!f.Visible || done.Contains(f)) continue;
                    done.Add(f);
                    if (f.GetType().Name == "MessageBoxForm")
                        f.DialogResult = answer;
                    else if (f.Name == "FormInputComment")
                    {
                        TextBox txt = Ctl<TextBox>(f, "txtComment");
                        txt.Text = editor(txt.Text);
                        Ctl<Button>(f, "btnOK").PerformClick();
                    }
                    else if (f is FormSelectKoumoku)
                    {
                        // Posted, so that the questions and windows it opens are answered by later ticks; a failed
                        // check closes the window and fails the test.
                        windows++;
                        f.BeginInvoke((Action)(() =>
                        {
                            try { act(f); }
                            catch (Exception ex) { failed = ex; if (f.Visible) f.Close(); }
                        }));
                    }
                    return;
                }
            };
            t.Start();
            try
            {
                SBEngine engine = new SBEngine();
                int h = engine.Open(claim);
                SBAddCmt cmt = new SBAddCmt();
                cmt.InitOlemas(olemas ?? new OLEMAS32.DrsOleDbMain());
                engine.Calculate(h, cmt);
            }
            finally
            {
                t.Stop();
                t.Dispose();
            }
            if (failed != null) System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failed).Throw();
            return windows;
        }

        static T Ctl<T>(Form f, string name) where T : Control { return (T)f.Controls.Find(name, true).Single(); }

        /// <summary>The rows as "id3-ncode text".</summary>
        static string[] Rows(SBClaim c) { return c.Rows.Select(r => (r.id3 + "-" + r.ncode + " " + r.id_6_c_str).Trim()).ToArray(); }

        /// <summary>What the store holds for user 1's choice of a rule of 150-101: its display setting and XML; null when nothing.</summary>
        static string Stored(int kid, int uid = 1)
        {
            ResDicCS rd = new ResDicCS();
            rd.SetId3NcKidUid(150, 101, kid, (short)uid);
            return rd.ReadResDic() ? rd.Disp + " " + string.Join(" ", rd.Rdm.Select(e => e.id3 + "-" + e.ncode)) : null;
        }

        /// <summary>Stores user 1's choice for a rule of an item, as the window does.</summary>
        static void Remember(int ncode, int kid, int disp, params int[] commentNcodes)
        {
            ResDicCS rd = new ResDicCS();
            rd.SetId3NcKidUid(150, ncode, kid, 1);
            rd.rgRdElem = commentNcodes.Select(n => (object)new ResDicElem(194, n, new string[0])).ToArray();
            rd.Disp = disp;
            rd.WriteResDic();
        }

        /// <summary>Adds a rule row to the copy of sbcmt.dbf (its index kept up to date).</summary>
        void AddRule(string fields)
        {
            DbfTable t = DbfTable.Open(Path.Combine(dir, "dbf", "sbcmt.dbf"));
            t.Index(Path.Combine(dir, "dbf", "sbcmt.ndx"));
            byte[] rec = t.Blank();
            t.Apply(rec, "SB_LOGIC 0,SB_LID 0,SB_BECL 0,SB_KIGEN 0,SB_EXP \"<sbc><exp>理由</exp></sbc>\",SB_LGC \"<sbc/>\"," + fields);
            t.Write(0, rec);
            t.Release();
        }

        // ---- InitOlemas ----

        class RefusingServer
        {
            public object CreateObject(string name) { throw new System.Runtime.InteropServices.COMException("refused", unchecked((int)0x80072EE7)); }
        }

        [Fact]
        public void InitOlemas_ConnectsBothObjects_AndWithoutTheServerCalcHPLeavesTheClaim()
        {
            SBAddCmt cmt = new SBAddCmt();
            cmt.InitOlemas(new OLEMAS32.DrsOleDbMain());
            SBReadCmt read = (SBReadCmt)cmt.SBReadCmt;
            read.cvisit = (int)SBClaim.MakeCvisit(new DateTime(2025, 3, 10), 0);
            Assert.Equal(1, read.IsShowWindowByDefault(150, 101));

            SBClaim c = Claim();
            Assert.Equal(0, Run(c, olemas: new RefusingServer()));
            Assert.Equal(2, c.Rows.Count);
        }

        // ---- CalcHP ----

        [Fact]
        public void CalcHP_InsertsTheRememberedComments_OnceWithoutTheWindow()
        {
            Remember(101, 1, 1, 1);
            Remember(101, 2, 1, 3);
            SBClaim c = Claim();
            Assert.Equal(0, Run(c));
            // The coded reason (820...) as its code, the date comment (850...) as a text record of group 197.
            Assert.Equal("194-1", Rows(c)[2]);
            Assert.StartsWith("197-0 {351}検査実施日", Rows(c)[3]);
            Assert.Contains(",id=194,nc=3,", Rows(c)[3]);
            Assert.Equal(0, c.Rows[2].oya);

            // Run again: the comments are there, nothing is added twice.
            Assert.Equal(0, Run(c));
            Assert.Equal(4, c.Rows.Count);
        }

        [Fact]
        public void CalcHP_RulesWithoutExpOrRange_AndADateWithTheYearOnly_DoNotStopTheClaim()
        {
            AddRule("SB_KID 4,SB_ID3 150,SB_NCODE 102,SB_SID3 194,SB_SNCODE 1,SB_BP 2,SB_EXP \"<sbc/>\",SB_LGC \"<sbc s='i'/>\"");
            AddRule("SB_KID 5,SB_ID3 150,SB_NCODE 103,SB_SID3 194,SB_SNCODE 2,SB_BP 2,SB_LGC \"<sbc><rt t='u'><ky d='m'>600001</ky><rv t='d'/></rt></sbc>\"");
            Remember(101, 1, 1, 1);
            Remember(103, 5, 1, 2);
            ResDicCS rd = new ResDicCS();
            rd.SetId3NcKidUid(150, 101, 2, 1);
            rd.rgRdElem = new object[] { new ResDicElem(194, 3, new[] { "2025", "", "" }) };
            rd.Disp = 1;
            rd.WriteResDic();
            SBClaim c = Claim("ko 150 102\nko 150 103\n");
            Assert.Equal(0, Run(c));
            Assert.StartsWith("197-0 {351}検査実施日（<2025>年<>月<>日）", Rows(c)[3]);
            // Nothing to offer for 150-102, no range to search for 150-103: its remembered comment is inserted.
            Assert.Equal("150-102|150-103|194-2", string.Join("|", Rows(c).Skip(4)));
        }

        [Fact]
        public void CalcHP_SkipsRulesWhoseConditionFails_AndItemsWithoutRules()
        {
            // No test 96-1 in the three months up to 2025-08-01 (it was on 2025-03-03): only the reason is offered.
            SBClaim c = SBClaim.Parse(string.Format(Patient, 0) + @"
master 150 102 name=ムコスタ錠
visit date=2025-08-01
oya 5 100 days=7
ko 150 101
ko 150 102");
            int entries = 0;
            Assert.Equal(1, Run(c, w =>
            {
                entries = Ctl<ListBox>(w, "lstKirikae").Items.Count;
                Ctl<Button>(w, "btnCancel").PerformClick();
            }));
            Assert.Equal(1, entries);
            // Cancel: nothing added; the row is marked for the user's selection (logic 45002).
            Assert.Equal(3, c.Rows.Count);
            Assert.Contains(45002u, c.Rows[1].logics);
            Assert.DoesNotContain(45002u, c.Rows[2].logics);
        }

        [Fact]
        public void CalcHP_TheDrugCountConditionCountsAntidepressantGroups()
        {
            // Rule 3 of 150-201 holds with more than two kinds of antidepressant (logic 16714, groups 1800-1899).
            AddRule("SB_KID 3,SB_ID3 150,SB_NCODE 201,SB_SID3 194,SB_SNCODE 2,SB_BP 2,SB_LGC \"<sbc><cd><cl><ky d='y'><k t='1'>&gt;2</k></ky></cl></cd></sbc>\"");
            Remember(201, 3, 1, 2);
            Func<int, SBClaim> claim = kinds =>
            {
                string drugs = "";
                for (int i = 1; i <= kinds; i++)
                    drugs += "ko 150 20" + i + " logics=16714," + new LogicPair((uint)(1800 + i), 16714).LogicNum + "\n";
                return SBClaim.Parse(string.Format(Patient, 0) + "visit date=2025-03-10\noya 5 100 days=7\n" + drugs);
            };
            SBClaim three = claim(3), two = claim(2);
            Run(three);
            Run(two);
            Assert.Contains("194-2", Rows(three));
            Assert.DoesNotContain("194-2", Rows(two));
        }

        // ---- the window ----

        [Fact]
        public void Window_ChooseApplyTheTestDateSwitchAndRemember()
        {
            SBClaim c = Claim();
            string value = null;
            Assert.Equal(1, Run(c, w =>
            {
                ListBox exp = Ctl<ListBox>(w, "lstExp"), val = Ctl<ListBox>(w, "lstVal"), entries = Ctl<ListBox>(w, "lstKirikae");
                exp.SelectedIndex = 0;                       // entry 1/2: 医療上の必要性があるため
                entries.SelectedIndex = 1;                   // entry 2/2: the date of the test
                Assert.Equal("◎1/2", entries.Items[0]);
                exp.SelectedIndex = 0;
                value = val.Items[0].ToString();
                val.SelectedIndex = 0;                       // the test found: 2025-03-03, 6.8
                Assert.Equal("検査実施日（<2025>年<3>月<3>日）", exp.Items[0].ToString());
                Ctl<Button>(w, "btnOK").PerformClick();      // "record this choice?" Yes, next time without the window
            }));
            Assert.StartsWith("実施日：2025年03月03日\t検査結果：6.8", value);
            Assert.Equal("194-1", Rows(c)[2]);
            Assert.Equal("197-0 {351}検査実施日（<2025>年<3>月<3>日）,gy=2025,m=3,d=3,id=194,nc=3,sq=0,dc=850100003,rd=\"5070303\"", Rows(c)[3]);
            Assert.Equal("1 194-1", Stored(1));
            Assert.Equal("1 194-3", Stored(2));

            // The next claim takes the choice without the window.
            SBClaim next = Claim();
            Assert.Equal(0, Run(next));
            Assert.Equal("194-1", Rows(next)[2]);
        }

        [Fact]
        public void Window_OfferedAgain_OtherChoiceReplacesTheCommentsOfEveryEntry()
        {
            // The delete flag offers the line again with the comments of both entries; 1/2 gets another reason.
            SBClaim c = Claim("ko 194 1\nko 197 1 str={351}検査実施日（<2025>年<3>月<3>日）,gy=2025,m=3,d=3,id=194,nc=3,sq=0,dc=850100003,\n");
            c.Rows[1].status.delete_sareta = 1;
            Assert.Equal(1, Run(c, w =>
            {
                ListBox exp = Ctl<ListBox>(w, "lstExp");
                exp.ClearSelected();
                exp.SelectedIndex = 1;
                Ctl<Button>(w, "btnOK").PerformClick();
            }, DialogResult.No));
            // The new comments come first; both old ones, shifted by them, are flagged deleted.
            Assert.Equal("0 194-2|0 197-0|1 194-1|1 197-1", string.Join("|", c.Rows.Skip(2).Select(r => r.status.delete_sareta + " " + r.id3 + "-" + r.ncode)));
        }

        [Fact]
        public void Window_ShowAgain_RemembersTheChoiceAndOffersItSelected()
        {
            Assert.Equal(1, Run(Claim(), w =>
            {
                Ctl<ListBox>(w, "lstExp").SelectedIndex = 1;
                Ctl<RadioButton>(w, "rbDef").Checked = true;
                Ctl<Button>(w, "btnOK").PerformClick();
            }));
            Assert.Equal("0 194-2", Stored(1));
            int[] selected = null;
            Assert.Equal(1, Run(Claim(), w =>
            {
                selected = Ctl<ListBox>(w, "lstExp").SelectedIndices.Cast<int>().ToArray();
                Ctl<Button>(w, "btnCancel").PerformClick();
            }));
            Assert.Equal(new[] { 1 }, selected);
        }

        [Fact]
        public void Window_MarkChecked_AddsTheMarker_AndTheLineIsNotOfferedAgain()
        {
            SBClaim c = Claim();
            Assert.Equal(1, Run(c, w =>
            {
                Ctl<CheckBox>(w, "cbCheckzumi").Checked = true;
                Ctl<Button>(w, "btnOK").PerformClick();
            }, DialogResult.No));
            Assert.Contains("197-0 {364}150-101 チェック済み", Rows(c));
            Assert.Null(Stored(1));
            Assert.Equal(0, Run(c));
        }

        [Fact]
        public void Window_StopShowingForTheUser_ThenShowAgain()
        {
            Assert.Equal(1, Run(Claim(), w => ((ToolStripMenuItem)w.MainMenuStrip.Items[0]).DropDownItems[0].PerformClick()));
            // This user's lines are no longer offered; another user's are.
            Assert.Equal(0, Run(Claim()));
            Environment.SetEnvironmentVariable("DRS_LOGON_USER", "2");
            Assert.Equal(1, Run(Claim()));
            Environment.SetEnvironmentVariable("DRS_LOGON_USER", "1");

            // A line registered from the details (delete flag) still opens the window, which offers to show it again.
            SBClaim c = Claim();
            c.Rows[1].status.delete_sareta = 1;
            string menu = null;
            Assert.Equal(1, Run(c, w =>
            {
                ToolStripItem item = ((ToolStripMenuItem)w.MainMenuStrip.Items[0]).DropDownItems[0];
                menu = item.Text;
                item.PerformClick();
            }));
            Assert.Equal("このユーザーで選択式コメントウィンドウを表示するように変更する", menu);
            Assert.Equal(1, Run(Claim()));
        }

        [Fact]
        public void Window_EditACommentInTheCommentEditor()
        {
            SBClaim c = Claim();
            string given = null;
            Assert.Equal(1, Run(c, w =>
            {
                Ctl<ListBox>(w, "lstKirikae").SelectedIndex = 1;
                ListBox exp = Ctl<ListBox>(w, "lstExp");
                // A real double-click on the row, through the window system of the stand-in desktop (xdotool).
                Point p = exp.PointToScreen(new Point(10, exp.GetItemRectangle(0).Top + 5));
                Process.Start(new ProcessStartInfo("xdotool", "mousemove " + p.X + " " + p.Y + " click --repeat 2 1") { UseShellExecute = false }).Dispose();
                for (DateTime end = DateTime.Now.AddSeconds(10); given == null && DateTime.Now < end; ) Application.DoEvents();
                Assert.Equal("検査実施日（<2025>年<2>月<1>日）", exp.Items[0].ToString());
                Ctl<Button>(w, "btnOK").PerformClick();
            }, DialogResult.No, s => { given = s; return s.Replace(",gy,m,d,", ",gy=2025,m=2,d=1,").Replace("（<>年<>月<>日）", "（<2025>年<2>月<1>日）"); }));
            Assert.Equal("{351}検査実施日（<>年<>月<>日）,gy,m,d,id=194,nc=3,sq=0,dc=850100003,", given);
            Assert.Contains("197-0 {351}検査実施日（<2025>年<2>月<1>日）,gy=2025,m=2,d=1,id=194,nc=3,sq=0,dc=850100003,rd=\"5070201\"", Rows(c));
        }

        // ---- the settings ----

        [Fact]
        public void GetUserSettings_AnswersFromTheStore_ElseFromTheRule()
        {
            SBAddCmt cmt = new SBAddCmt();
            cmt.InitOlemas(new OLEMAS32.DrsOleDbMain());
            SBReadCmt read = (SBReadCmt)cmt.SBReadCmt;
            read.cvisit = (int)SBClaim.MakeCvisit(new DateTime(2025, 3, 10), 0);
            short show, count;

            // Nothing stored: the rule's Bp 2 shows the window.
            Assert.Equal(0, read.GetUserSettings(150, 101, 1, out show, out count));
            Assert.Equal(1, show);
            Assert.Equal(0, count);

            Remember(101, 1, 1, 1, 2);
            Remember(101, 2, 2);
            Assert.Equal(1, read.GetUserSettings(150, 101, 1, out show, out count));
            Assert.Equal(0, show);
            Assert.Equal(2, count);

            Remember(101, 2, 0, 3);
            Assert.Equal(1, read.GetUserSettings(150, 101, 1, out show, out count));
            Assert.Equal(1, show);
            Assert.Equal(3, count);

            // Another user has nothing stored; an item without rules has no setting.
            Assert.Equal(0, read.GetUserSettings(150, 101, 2, out show, out count));
            Assert.Equal(0, read.GetUserSettings(150, 102, 1, out show, out count));
            Assert.Equal(0, show);
        }

        [Fact]
        public void IsShowWindowByDefault_FollowsTheFirstRulesBp()
        {
            AddRule("SB_KID 4,SB_ID3 150,SB_NCODE 102,SB_SID3 194,SB_SNCODE 1,SB_BP 1");
            AddRule("SB_KID 5,SB_ID3 150,SB_NCODE 103,SB_SID3 194,SB_SNCODE 1,SB_BP 3");
            SBAddCmt cmt = new SBAddCmt();
            cmt.InitOlemas(new OLEMAS32.DrsOleDbMain());
            SBReadCmt read = (SBReadCmt)cmt.SBReadCmt;
            read.cvisit = (int)SBClaim.MakeCvisit(new DateTime(2025, 3, 10), 0);
            Assert.Equal(1, read.IsShowWindowByDefault(150, 101));
            Assert.Equal(0, read.IsShowWindowByDefault(150, 102));
            Assert.Equal(1, read.IsShowWindowByDefault(150, 103));
            Assert.Equal(0, read.IsShowWindowByDefault(150, 104));
        }

        // ---- the trace ----

        [Fact]
        public void Trace_WritesEachRuleToHokenTxtWhenTheEngineAsks()
        {
            Remember(101, 1, 1, 1);
            Remember(101, 2, 1, 3);
            Run(Claim(diskout: 0));
            Assert.False(File.Exists("hoken.txt"));
            Run(Claim(diskout: 1));
            string txt = File.ReadAllText("hoken.txt");
            Assert.Contains("SBAddCmt デバッグ出力", txt);
            Assert.Contains("rec 1\r\noid3 150 oncode 101 slist (194,1) (194,2) kid 1 bp 2\r\n", txt.Replace("\r\n", "\n").Replace("\n", "\r\n"));
            Assert.Contains("CheckCmtLogic True disp_comment 0 ReadResDic False ForceUserSelect False CheckComment 1", txt);
        }
    }
}
