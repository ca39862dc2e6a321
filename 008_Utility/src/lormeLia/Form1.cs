/*
 * Shows comment master entries for the date picked: a date change refills the 診療区分 combo, choosing
 * an entry there refills the 診療行為 list and the used-comment list, and choosing a 診療行為 fills the
 * comment list. 使用 passes the chosen comment to Data.addUsedCommentLists and reloads the used
 * list. The window position is read from the settings file on load and written back on close. 薬剤検索
 * sends the text box to dbman.getKusuri.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Utility;

namespace lormeLia
{
    /// <summary>
    /// The comment tool's window: the comment master by 診療区分 and 診療行為 for a date, the
    /// comments used (a chosen one is recorded), and the drug lookup in DBMAN.
    /// </summary>
    public partial class Form1 : Form
    {
        public Form1()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Eight digits, year then month then day, as each list query takes the date.
        /// </summary>
        private string Ymd => dtpYmd.Value.ToString("yyyyMMdd");

        /// <summary>The 診療区分分類名 of the chosen entry ("記号: 分類名"), or "" for all.</summary>
        private string ShinryoKbn => cmbShinryoKbn.SelectedIndex > 0 ? cmbShinryoKbn.Text.Substring(cmbShinryoKbn.Text.IndexOf(": ") + 2) : "";

        /// <summary>
        /// First character of the entry, e.g. "A: 分類名" gives "A"; index 0, "(すべて)", gives "".
        /// </summary>
        private string ShinryoKbnSymbol => cmbShinryoKbn.SelectedIndex > 0 ? cmbShinryoKbn.Text.Substring(0, 1) : "";

        private void Form1_Load(object sender, EventArgs e)
        {
            try
            {
                Settings settings = Env.Read();
                // A stored (0,0) counts as no saved position; StartPosition must be Manual or
                // Location is ignored when the form opens.
                if (settings != null && settings.FormLocation != Point.Empty) { this.StartPosition = FormStartPosition.Manual; this.Location = settings.FormLocation; }
            }
            catch (Exception ex)
            {
                comfn.Logger.Error(ex.Message);
            }
            // Runs even when reading the settings failed, so the lists still load.
            showShinryoKbn();
        }

        private void Form1_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                Settings settings;
                // Env.Read returns null for a missing or unreadable file; the other settings read
                // are kept, and a stored interval of 0 is written back as 500 because Read
                // replaces it.
                try { settings = Env.Read() ?? new Settings(); } catch { settings = new Settings(); }
                settings.FormLocation = this.Location;
                Env.Write(settings);
            }
            catch (Exception ex)
            {
                // Env.Write rethrows; the error is logged so closing is not stopped.
                comfn.Logger.Error(ex.Message);
            }
        }

        private void showShinryoKbn()
        {
            cmbShinryoKbn.Items.Clear();
            cmbShinryoKbn.Items.Add("(すべて)");
            cmbShinryoKbn.Items.AddRange(Data.getShinryoKbnLists(Ymd) ?? new string[0]);
            // After Clear the index is -1, so setting 0 always raises SelectedIndexChanged, which
            // reloads the 診療行為 and used lists.
            cmbShinryoKbn.SelectedIndex = 0;
        }

        private void dtpYmd_ValueChanged(object sender, EventArgs e)
        {
            showShinryoKbn();
        }

        private void cmbShinryoKbn_SelectedIndexChanged(object sender, EventArgs e)
        {
            lstShinryoKoui.Items.Clear();
            lstShinryoKoui.Items.AddRange(Data.getShinryoKouiLists(Ymd, ShinryoKbn) ?? new string[0]);
            lstComment.Items.Clear();
            showUsed();
        }

        private void lstShinryoKoui_SelectedIndexChanged(object sender, EventArgs e)
        {
            lstComment.Items.Clear();
            // Clearing the list raises this handler with nothing selected.
            if (lstShinryoKoui.SelectedItem == null) return;
            var comments = Data.getCommentLists(Ymd, lstShinryoKoui.SelectedItem.ToString(), ShinryoKbn) ?? new Data.CommentLists[0];
            lstComment.Items.AddRange(comments.Select(c => c.Comment).ToArray());
        }

        private void btnUse_Click(object sender, EventArgs e)
        {
            if (lstComment.SelectedItem == null) return;
            // Only the comment text is passed, not the date or 区分.
            Data.addUsedCommentLists(lstComment.SelectedItem.ToString());
            showUsed();
        }

        private void showUsed()
        {
            lstUsed.Items.Clear();
            // Filtered by the 区分 symbol and date, not by the 分類名 used for the master lists.
            var used = Data.getUsedCommentLists(ShinryoKbnSymbol, Ymd) ?? new Data.CommentLists[0];
            lstUsed.Items.AddRange(used.Select(c => c.Comment).ToArray());
        }

        private void btnKusuri_Click(object sender, EventArgs e)
        {
            try
            {
                // Opens and closes its own DBMAN connection and sets the process working folder;
                // null when no name matches.
                dbman.kusuri k = dbman.getKusuri(txtKusuri.Text);
                lblKusuri.Text = k == null ? "該当なし" : "ID " + k.id + "  NCODE " + k.ncode;
            }
            catch (Exception ex)
            {
                comfn.Logger.Error(ex.Message);
                lblKusuri.Text = ex.Message;
            }
        }
    }
}
