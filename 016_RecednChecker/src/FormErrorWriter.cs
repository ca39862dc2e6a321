using System.Drawing;
using System.Windows.Forms;

namespace RecednChecker.Checkable
{
    /// <summary>
    /// チェック結果ウィンドウ。Lists each error in a row with the same columns as CsvErrorWriter;
    /// CheckUKE.Check sets ElapsedTime and shows it once every file is checked.
    /// </summary>
    public class FormErrorWriter : Form, ErrorWriter
    {
        private readonly DataGridView grid = new DataGridView();
        private double elapsedTime;

        public FormErrorWriter()
        {
            Text = "レセプト電算チェック結果";
            Size = new Size(1250, 500);
            grid.Dock = DockStyle.Fill;
            grid.ReadOnly = true;
            grid.AllowUserToAddRows = false;
            grid.RowHeadersVisible = false;
            string[] names = { "No", "診療年月", "ID", "行", "患者番号", "患者氏名", "レコード", "項目", "エラーID", "内容", "対処" };
            int[] widths = { 40, 70, 50, 40, 70, 100, 60, 40, 200, 600, 200 };
            for (int i = 0; i < names.Length; i++)
            {
                grid.Columns.Add(names[i], names[i]);
                grid.Columns[i].Width = widths[i];
            }
            Controls.Add(grid);
        }

        public void ErrorOut(ErrorID id, int ShinryoTsuki, int PaperID, int line, int pidnum, string pname, string RSikibetsu, int column, string errmsg, string handling)
        {
            grid.Rows.Add(grid.Rows.Count + 1, ShinryoTsuki, PaperID, line, pidnum, pname, RSikibetsu, column, id, errmsg, handling);
        }

        /// <summary>
        /// チェックにかかった秒数。The title shows it with the number of errors.
        /// </summary>
        public double ElapsedTime
        {
            get { return elapsedTime; }
            set
            {
                elapsedTime = value;
                Text = string.Format("レセプト電算チェック結果 エラー{0}件 ({1:0.00}秒)", grid.Rows.Count, value);
            }
        }
    }
}
