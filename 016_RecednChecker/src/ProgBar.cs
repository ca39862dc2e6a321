/*
 * Progress window for the check run. SetProgBar records the total and shows the form. Each
 * StepProgBar call then advances the bar by one check, refreshes the label every 100 checks, and
 * closes the window once the bar reaches its maximum.
 */
using System;
using System.Windows.Forms;

namespace RecednChecker
{
    public class ProgBar : Form
    {
		private System.ComponentModel.IContainer components = null;
		private ProgressBar progressBar1;
		private Label label1;

		int AllChkNo;
		int percentage;
		int NowChkNo;

		public ProgBar()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.progressBar1 = new ProgressBar();
			this.label1 = new Label();
			this.SuspendLayout();
			// 
			// progressBar1
			// 
			this.progressBar1.Location = new System.Drawing.Point(12, 33);
			this.progressBar1.Name = "progressBar1";
			this.progressBar1.Size = new System.Drawing.Size(278, 23);
			this.progressBar1.TabIndex = 0;
			this.progressBar1.Click += new EventHandler(this.progressBar1_Click);
			// 
			// label1
			// 
			this.label1.Anchor = AnchorStyles.Right;
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(12, 9);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(138, 12);
			this.label1.TabIndex = 1;
			this.label1.Text = "チェックの準備をしています…";
			// 
			// ProgBar
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(302, 64);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.progressBar1);
			this.Name = "ProgBar";
			this.Text = "レセ電ファイルチェック中";
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		private void progress(int percentage)
		{
			// A value above Maximum (default 100) makes ProgressBar throw; reaching Maximum closes
			// the form.
			progressBar1.Value = percentage;
			if (progressBar1.Value == progressBar1.Maximum)
			{
				this.Close();
			}
		}
		private void lavel(string Record, string NowChkNo, string AllChkNo)
		{
			label1.Text = Record + "をチェックしています...　　" + NowChkNo + "/" + AllChkNo;
			this.Refresh();
		}

			//総チェック回数を取得して、プログレスバーをセットする処理
			public void SetProgBar(ProgBar PB, int TotalChkNo)
			{
				AllChkNo = TotalChkNo;
				PB.Show();
				PB.Refresh();
			}
			//チェック開始前から、チェック終了後まで、この処理を呼びます。
			public void StepProgBar(ProgBar PB, string ChkingRecordsName)
			{
				// The counters live on the instance this is called on, and AllChkNo must be
				// nonzero. With integer division and 200 checks, the first call gives 0 and the
				// 200th gives 100.
				percentage = (NowChkNo + 1) * 100 / AllChkNo;
				PB.progress(percentage);
				if (NowChkNo % 100 == 0)
				{
					PB.lavel(ChkingRecordsName, NowChkNo.ToString(), AllChkNo.ToString());
				}
				NowChkNo++;
			}

		private void progressBar1_Click(object sender, EventArgs e)
		{
		}
    }
}
