/*
 * Shows the master entries of RecednChecker.xml in a grid, one row per master element and one
 * column per distinct child element name, and writes edited text back into the same XML nodes.
 * SetField2 must run first: it loads doc and stores each child node in its cell's Tag, which the
 * OK button's Save then writes to and saves over the same file.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;

namespace RecednChecker
{
    /// <summary>
    /// マスタ設定画面. Shows each master entry of RecednChecker.xml (beside this assembly) in a
    /// row: its months (sta, end) and its master files. OK writes the edited values back.
    /// </summary>
    public class SetForm2 : Form
    {
        private readonly DataGridView grid = new DataGridView();
        private readonly XmlDocument doc = new XmlDocument();
        private readonly string xmlFileName = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\RecednChecker.xml";

        public SetForm2()
        {
            Text = "マスタ設定";
            Width = 900;
            Height = 300;
            grid.Dock = DockStyle.Fill;
            grid.AllowUserToAddRows = false;
            Button ok = new Button { Text = "OK", Dock = DockStyle.Bottom };
            // Save runs before DialogResult is set, so an exception while saving leaves the dialog
            // open.
            ok.Click += delegate { Save(); DialogResult = DialogResult.OK; };
            Controls.Add(grid);
            Controls.Add(ok);
        }

        /// <summary>
        /// 設定ファイルの内容を表に入れる
        /// </summary>
        public void SetField2()
        {
            doc.Load(xmlFileName);
            XmlNodeList masters = doc.SelectNodes("//master");
            foreach (XmlNode master in masters)
            {
                foreach (XmlNode item in master.SelectNodes("*"))
                {
                    // The first pass collects the union of child names over all masters, so a
                    // master lacking one child gets an empty cell there with no Tag.
                    if (!grid.Columns.Contains(item.Name))
                    {
                        grid.Columns.Add(item.Name, item.Name);
                    }
                }
            }
            foreach (XmlNode master in masters)
            {
                DataGridViewRow row = grid.Rows[grid.Rows.Add()];
                foreach (XmlNode item in master.SelectNodes("*"))
                {
                    row.Cells[item.Name].Value = item.InnerText;
                    row.Cells[item.Name].Tag = item;
                }
            }
        }

        private void Save()
        {
            // EndEdit commits a cell still being edited; otherwise its typed value would not reach
            // cell.Value.
            grid.EndEdit();
            foreach (DataGridViewRow row in grid.Rows)
            {
                foreach (DataGridViewCell cell in row.Cells)
                {
                    XmlNode item = cell.Tag as XmlNode;
                    // Cells without a Tag are skipped, so Save never adds elements.
                    if (item != null)
                    {
                        // A null cell value becomes an empty string.
                        item.InnerText = Convert.ToString(cell.Value);
                    }
                }
            }
            doc.Save(xmlFileName);
        }
    }
}
