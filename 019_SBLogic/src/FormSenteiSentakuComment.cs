/*
 * A dialog that shows a header naming the item and lists the selectable comment names. It keeps
 * the code that matches the chosen name by position. Callers read CommentNcode after the form
 * closes. The value stays 0 unless a name was selected when the input button was pressed, because
 * pressing it with nothing selected does not close the form.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace SBLogic
{
    public partial class FormSenteiSentakuComment : Form
    {
        private int[] ncodes;
        private int commentNcode = 0;

        public FormSenteiSentakuComment(string yakuName, int[] ncodes, string[] names)
        {
            this.ncodes = ncodes;
            this.InitializeComponent();
            this.labelHeader.Text = this.labelHeader.Text.Replace("XXXXXXXXXX", yakuName);
            this.lbComment.Items.AddRange(names);
        }

        public int CommentNcode
        {
            get { return this.commentNcode; }
        }

        private void btnYes_Click(object sender, System.EventArgs e)
        {
            // 未選択
            if (this.lbComment.SelectedIndex == -1)
            {
                return;
            }

            // ncodes must be in the same order as the names passed to the constructor; if ncodes
            // is shorter than names, selecting one of the later names throws here.
            this.commentNcode = ncodes[this.lbComment.SelectedIndex];

            this.Close();
        }

        private void btnNo_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }
    }
}
