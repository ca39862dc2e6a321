/*
 * Clicks the main window's start button in a Drs folder and watches the labels, the progress bar
 * and the progress text from the status label's TextChanged handler. That handler runs on the UI
 * thread while the conversion goes on. One test samples the display when person.dbf starts, then
 * checks the final state and the order of steps in the log. The other clicks the button again when
 * mdeal.dbf starts and checks that no table was replaced.
 */
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Xunit;

namespace SCSchemaUpdate.Tests
{
    // The window as a person uses it: 開始 (start), which turns into 中止 (cancel) while it runs.
    public class MainFormTests
    {
        [Fact]
        public void Start_ShowsTheProgressAndTheRemainingTimeAsItGoes_AndLogsEachStep()
        {
            using (var drs = new Drs())
            using (var form = new MainForm())
            {
                Ui.AnswerMessageBoxes(DialogResult.Yes);
                form.Show();
                Ui.Pump();
                var status = form.Ctl<Label>("labelStatus");
                var bar = form.Ctl<ProgressBar>("pbProcess");
                var rest = form.Ctl<Label>("labelRest");
                var progress = form.Ctl<TextBox>("tbProgress");
                string restMidway = null, progressMidway = null;
                int barMidway = -1;
                status.TextChanged += (s, e) =>
                {
                    // mdeal.dbf is done, comeh.dbf starts: a second passes, the one-second timer shows the state.
                    if (status.Text.StartsWith("comeh.dbfの変換中"))
                    {
                        System.Threading.Thread.Sleep(1100);
                        Application.DoEvents();
                    }
                    // The display is sampled only once, at the first status text for person.dbf,
                    // when mdeal.dbf and comeh.dbf are done.
                    if (status.Text.StartsWith("person.dbfの変換中") && restMidway == null)
                    {
                        restMidway = rest.Text;
                        barMidway = bar.Value;
                        progressMidway = progress.Text;
                    }
                };
                form.Press("btnStart");

                // 4 of the 8 live records (mdeal.dbf's; its deleted one is not counted) are done: half of the 90% that the records take.
                Assert.Equal(45, barMidway);
                // The estimate must be a whole number of seconds from 1 to 9; it cannot be 0,
                // since person.dbf is still to come.
                Assert.Matches("^予想残り時間：0分[1-9]秒$", restMidway);
                // Midway the text holds a finished block for mdeal.dbf with its end time, a block
                // for comeh.dbf without one, and a single speed line.
                Assert.Matches("^mdeal.dbf変換\r\n開始時刻：.+ 経過時間：0分\\d秒 終了時刻：.+\r\ncomeh.dbf変換\r\n開始時刻：.+ 経過時間：0分\\d秒\r\n通算処理速度：\\d+rec/s 直近1万レコードの処理速度：\\d+rec/s$", progressMidway);
                Assert.Equal(100, bar.Value);
                Assert.Equal("予想残り時間：0分0秒", rest.Text);
                Assert.Equal(4, Regex.Matches(progress.Text, "終了時刻|通算処理速度").Count);
                Assert.Equal("処理終了", status.Text);
                var steps = new[] { "処理開始", "mdeal.dbfの変換開始", "mdeal.dbfの変換終了", "comeh.dbfの変換終了", "person.dbfの変換終了",
                    "t_mdeal.dbfのインデックス作成完了", "ファイルのリネーム終了", "変換が終了しました。", "処理終了" };
                string log = drs.Log;
                // Sorting the steps by where each first appears in the log must give the same
                // order, so the log has them in this sequence.
                Assert.Equal(steps, steps.OrderBy(x => log.IndexOf(x)));
                // This check is needed beside the order check: a missing step has index -1 and
                // would sort first, where 処理開始 stands anyway.
                Assert.DoesNotContain(steps, x => log.IndexOf(x) < 0);
            }
        }

        [Fact]
        public void Cancel_DuringTheMdealConversion_StopsBeforeAnyTableIsReplaced()
        {
            using (var drs = new Drs())
            using (var form = new MainForm())
            {
                Ui.AnswerMessageBoxes(DialogResult.Yes);
                form.Show();
                Ui.Pump();
                var status = form.Ctl<Label>("labelStatus");
                var button = form.Ctl<Button>("btnStart");
                string caption = null;
                status.TextChanged += (s, e) =>
                {
                    // caption == null makes the click happen once, at the first mdeal.dbf status.
                    if (caption == null && status.Text.StartsWith("mdeal.dbfの変換中"))
                    {
                        caption = button.Text;
                        button.PerformClick();   // 中止, and Yes to the question
                    }
                };
                form.Press("btnStart");

                Assert.Equal("中止", caption);
                Assert.Equal("開始", button.Text);
                Assert.True(button.Enabled);
                Assert.Contains("mdeal.dbfの変換中に中止しました。", drs.Log);
                Assert.DoesNotContain("comeh.dbfの変換開始", drs.Log);
                Assert.Contains("MDCONT B 128", Drs.FieldInfo("mdeal.dbf"));
                // No file has a dated name, so no table was renamed.
                Assert.Empty(Directory.GetFiles(drs.Win3, "*" + Drs.Today + ".*"));
            }
        }
    }
}
