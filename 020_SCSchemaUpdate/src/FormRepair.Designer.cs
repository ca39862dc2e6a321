using System;
using System.Windows.Forms;

namespace SCSchemaUpdate
{
	partial class FormRepair : Form
	{
		/// <summary>
		/// Used to release resources prepared for form
		/// </summary>
		/// <param name="disposing">
		/// Indicates whether or not the manage resources are to be released
		/// </param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
		
			base.Dispose(disposing);
		}
		
		void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.btnCheck = new System.Windows.Forms.Button();
			this.label2 = new System.Windows.Forms.Label();
			this.tbBackupMdeal = new System.Windows.Forms.TextBox();
			this.tbResult = new System.Windows.Forms.TextBox();
			this.progressBar1 = new System.Windows.Forms.ProgressBar();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.label13 = new System.Windows.Forms.Label();
			this.tbRepairTxtPath = new System.Windows.Forms.TextBox();
			this.btnDelete = new System.Windows.Forms.Button();
			this.btnAddMvisit = new System.Windows.Forms.Button();
			this.btnAddYmd = new System.Windows.Forms.Button();
			this.label12 = new System.Windows.Forms.Label();
			this.label11 = new System.Windows.Forms.Label();
			this.label10 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.tbMvKaisuu = new System.Windows.Forms.TextBox();
			this.tbMvDay = new System.Windows.Forms.TextBox();
			this.label9 = new System.Windows.Forms.Label();
			this.tbMvMonth = new System.Windows.Forms.TextBox();
			this.tbMidnum = new System.Windows.Forms.TextBox();
			this.label8 = new System.Windows.Forms.Label();
			this.tbMvisit = new System.Windows.Forms.TextBox();
			this.tbMvYear = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.lbKanja = new System.Windows.Forms.ListBox();
			this.label5 = new System.Windows.Forms.Label();
			this.rbChokusetsu = new System.Windows.Forms.RadioButton();
			this.rbTxt = new System.Windows.Forms.RadioButton();
			this.btnRepair = new System.Windows.Forms.Button();
			this.label3 = new System.Windows.Forms.Label();
			this.tbBackupMdeal2 = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.labelStatus = new System.Windows.Forms.Label();
			this.label15 = new System.Windows.Forms.Label();
			this.groupBox1.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(6, 19);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(629, 38);
			this.label1.TabIndex = 0;
			this.label1.Text = "mdeal.dbfが壊れていないかどうか調べます。バックアップmdeal.dbfの場所を指定して、「診断する」を押してください。";
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.btnCheck);
			this.groupBox1.Controls.Add(this.label2);
			this.groupBox1.Controls.Add(this.tbBackupMdeal);
			this.groupBox1.Controls.Add(this.label1);
			this.groupBox1.Location = new System.Drawing.Point(12, 12);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(656, 110);
			this.groupBox1.TabIndex = 1;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "診断";
			// 
			// btnCheck
			// 
			this.btnCheck.Location = new System.Drawing.Point(335, 64);
			this.btnCheck.Name = "btnCheck";
			this.btnCheck.Size = new System.Drawing.Size(306, 38);
			this.btnCheck.TabIndex = 3;
			this.btnCheck.Text = "診断する";
			this.btnCheck.UseVisualStyleBackColor = true;
			this.btnCheck.Click += new System.EventHandler(this.btnCheck_Click);
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(6, 59);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(183, 16);
			this.label2.TabIndex = 2;
			this.label2.Text = "バックアップmdeal.dbfの場所";
			// 
			// tbBackupMdeal
			// 
			this.tbBackupMdeal.Location = new System.Drawing.Point(9, 79);
			this.tbBackupMdeal.Name = "tbBackupMdeal";
			this.tbBackupMdeal.Size = new System.Drawing.Size(301, 23);
			this.tbBackupMdeal.TabIndex = 1;
			this.tbBackupMdeal.Text = "c:\\drs\\dbf\\mdealYYYYMMDD.dbf";
			// 
			// tbResult
			// 
			this.tbResult.Location = new System.Drawing.Point(12, 491);
			this.tbResult.Multiline = true;
			this.tbResult.Name = "tbResult";
			this.tbResult.ReadOnly = true;
			this.tbResult.Size = new System.Drawing.Size(656, 62);
			this.tbResult.TabIndex = 2;
			// 
			// progressBar1
			// 
			this.progressBar1.Location = new System.Drawing.Point(12, 447);
			this.progressBar1.Name = "progressBar1";
			this.progressBar1.Size = new System.Drawing.Size(656, 23);
			this.progressBar1.TabIndex = 3;
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.label13);
			this.groupBox2.Controls.Add(this.tbRepairTxtPath);
			this.groupBox2.Controls.Add(this.btnDelete);
			this.groupBox2.Controls.Add(this.btnAddMvisit);
			this.groupBox2.Controls.Add(this.btnAddYmd);
			this.groupBox2.Controls.Add(this.label12);
			this.groupBox2.Controls.Add(this.label11);
			this.groupBox2.Controls.Add(this.label10);
			this.groupBox2.Controls.Add(this.label6);
			this.groupBox2.Controls.Add(this.tbMvKaisuu);
			this.groupBox2.Controls.Add(this.tbMvDay);
			this.groupBox2.Controls.Add(this.label9);
			this.groupBox2.Controls.Add(this.tbMvMonth);
			this.groupBox2.Controls.Add(this.tbMidnum);
			this.groupBox2.Controls.Add(this.label8);
			this.groupBox2.Controls.Add(this.tbMvisit);
			this.groupBox2.Controls.Add(this.tbMvYear);
			this.groupBox2.Controls.Add(this.label7);
			this.groupBox2.Controls.Add(this.lbKanja);
			this.groupBox2.Controls.Add(this.label5);
			this.groupBox2.Controls.Add(this.rbChokusetsu);
			this.groupBox2.Controls.Add(this.rbTxt);
			this.groupBox2.Controls.Add(this.btnRepair);
			this.groupBox2.Controls.Add(this.label3);
			this.groupBox2.Controls.Add(this.tbBackupMdeal2);
			this.groupBox2.Controls.Add(this.label4);
			this.groupBox2.Location = new System.Drawing.Point(12, 128);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(656, 288);
			this.groupBox2.TabIndex = 1;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "修復";
			// 
			// label13
			// 
			this.label13.AutoSize = true;
			this.label13.Location = new System.Drawing.Point(384, 157);
			this.label13.Name = "label13";
			this.label13.Size = new System.Drawing.Size(144, 16);
			this.label13.TabIndex = 12;
			this.label13.Text = "患者番号・来院一覧";
			// 
			// tbRepairTxtPath
			// 
			this.tbRepairTxtPath.Location = new System.Drawing.Point(222, 115);
			this.tbRepairTxtPath.Name = "tbRepairTxtPath";
			this.tbRepairTxtPath.Size = new System.Drawing.Size(419, 23);
			this.tbRepairTxtPath.TabIndex = 11;
			this.tbRepairTxtPath.Text = "c:\\drs\\win3\\SCRepairRecords.txt";
			// 
			// btnDelete
			// 
			this.btnDelete.Location = new System.Drawing.Point(312, 189);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new System.Drawing.Size(68, 23);
			this.btnDelete.TabIndex = 10;
			this.btnDelete.Text = "←削除";
			this.btnDelete.UseVisualStyleBackColor = true;
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnAddMvisit
			// 
			this.btnAddMvisit.Location = new System.Drawing.Point(312, 251);
			this.btnAddMvisit.Name = "btnAddMvisit";
			this.btnAddMvisit.Size = new System.Drawing.Size(68, 23);
			this.btnAddMvisit.TabIndex = 10;
			this.btnAddMvisit.Text = "追加→";
			this.btnAddMvisit.UseVisualStyleBackColor = true;
			this.btnAddMvisit.Click += new System.EventHandler(this.btnAddMvisit_Click);
			// 
			// btnAddYmd
			// 
			this.btnAddYmd.Location = new System.Drawing.Point(312, 219);
			this.btnAddYmd.Name = "btnAddYmd";
			this.btnAddYmd.Size = new System.Drawing.Size(68, 23);
			this.btnAddYmd.TabIndex = 10;
			this.btnAddYmd.Text = "追加→";
			this.btnAddYmd.UseVisualStyleBackColor = true;
			this.btnAddYmd.Click += new System.EventHandler(this.btnAddYmd_Click);
			// 
			// label12
			// 
			this.label12.AutoSize = true;
			this.label12.Location = new System.Drawing.Point(9, 196);
			this.label12.Name = "label12";
			this.label12.Size = new System.Drawing.Size(40, 16);
			this.label12.TabIndex = 9;
			this.label12.Text = "来院";
			// 
			// label11
			// 
			this.label11.AutoSize = true;
			this.label11.Location = new System.Drawing.Point(9, 170);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(72, 16);
			this.label11.TabIndex = 9;
			this.label11.Text = "患者番号";
			// 
			// label10
			// 
			this.label10.AutoSize = true;
			this.label10.Location = new System.Drawing.Point(25, 254);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(72, 16);
			this.label10.TabIndex = 9;
			this.label10.Text = "来院番号";
			// 
			// label6
			// 
			this.label6.AutoSize = true;
			this.label6.Location = new System.Drawing.Point(25, 222);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(40, 16);
			this.label6.TabIndex = 8;
			this.label6.Text = "西暦";
			// 
			// tbMvKaisuu
			// 
			this.tbMvKaisuu.Location = new System.Drawing.Point(242, 218);
			this.tbMvKaisuu.Name = "tbMvKaisuu";
			this.tbMvKaisuu.Size = new System.Drawing.Size(26, 23);
			this.tbMvKaisuu.TabIndex = 7;
			// 
			// tbMvDay
			// 
			this.tbMvDay.Location = new System.Drawing.Point(192, 218);
			this.tbMvDay.Name = "tbMvDay";
			this.tbMvDay.Size = new System.Drawing.Size(26, 23);
			this.tbMvDay.TabIndex = 7;
			// 
			// label9
			// 
			this.label9.AutoSize = true;
			this.label9.Location = new System.Drawing.Point(270, 221);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(40, 16);
			this.label9.TabIndex = 5;
			this.label9.Text = "回目";
			// 
			// tbMvMonth
			// 
			this.tbMvMonth.Location = new System.Drawing.Point(146, 218);
			this.tbMvMonth.Name = "tbMvMonth";
			this.tbMvMonth.Size = new System.Drawing.Size(26, 23);
			this.tbMvMonth.TabIndex = 7;
			// 
			// tbMidnum
			// 
			this.tbMidnum.Location = new System.Drawing.Point(87, 167);
			this.tbMidnum.Name = "tbMidnum";
			this.tbMidnum.Size = new System.Drawing.Size(83, 23);
			this.tbMidnum.TabIndex = 7;
			// 
			// label8
			// 
			this.label8.AutoSize = true;
			this.label8.Location = new System.Drawing.Point(221, 221);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(24, 16);
			this.label8.TabIndex = 5;
			this.label8.Text = "日";
			// 
			// tbMvisit
			// 
			this.tbMvisit.Location = new System.Drawing.Point(108, 251);
			this.tbMvisit.Name = "tbMvisit";
			this.tbMvisit.Size = new System.Drawing.Size(83, 23);
			this.tbMvisit.TabIndex = 7;
			// 
			// tbMvYear
			// 
			this.tbMvYear.Location = new System.Drawing.Point(72, 219);
			this.tbMvYear.Name = "tbMvYear";
			this.tbMvYear.Size = new System.Drawing.Size(44, 23);
			this.tbMvYear.TabIndex = 7;
			// 
			// label7
			// 
			this.label7.AutoSize = true;
			this.label7.Location = new System.Drawing.Point(171, 221);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(24, 16);
			this.label7.TabIndex = 5;
			this.label7.Text = "月";
			// 
			// lbKanja
			// 
			this.lbKanja.FormattingEnabled = true;
			this.lbKanja.ItemHeight = 16;
			this.lbKanja.Location = new System.Drawing.Point(387, 176);
			this.lbKanja.Name = "lbKanja";
			this.lbKanja.Size = new System.Drawing.Size(254, 100);
			this.lbKanja.TabIndex = 6;
			// 
			// label5
			// 
			this.label5.AutoSize = true;
			this.label5.Location = new System.Drawing.Point(123, 222);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(24, 16);
			this.label5.TabIndex = 5;
			this.label5.Text = "年";
			// 
			// rbChokusetsu
			// 
			this.rbChokusetsu.AutoSize = true;
			this.rbChokusetsu.Location = new System.Drawing.Point(9, 141);
			this.rbChokusetsu.Name = "rbChokusetsu";
			this.rbChokusetsu.Size = new System.Drawing.Size(116, 20);
			this.rbChokusetsu.TabIndex = 4;
			this.rbChokusetsu.Text = "直接指定する";
			this.rbChokusetsu.UseVisualStyleBackColor = true;
			// 
			// rbTxt
			// 
			this.rbTxt.AutoSize = true;
			this.rbTxt.Checked = true;
			this.rbTxt.Location = new System.Drawing.Point(9, 116);
			this.rbTxt.Name = "rbTxt";
			this.rbTxt.Size = new System.Drawing.Size(189, 20);
			this.rbTxt.TabIndex = 4;
			this.rbTxt.TabStop = true;
			this.rbTxt.Text = "テキストファイルを使用する";
			this.rbTxt.UseVisualStyleBackColor = true;
			// 
			// btnRepair
			// 
			this.btnRepair.Location = new System.Drawing.Point(335, 67);
			this.btnRepair.Name = "btnRepair";
			this.btnRepair.Size = new System.Drawing.Size(306, 38);
			this.btnRepair.TabIndex = 3;
			this.btnRepair.Text = "修復する";
			this.btnRepair.UseVisualStyleBackColor = true;
			this.btnRepair.Click += new System.EventHandler(this.btnRepair_Click);
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.Location = new System.Drawing.Point(6, 61);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(183, 16);
			this.label3.TabIndex = 2;
			this.label3.Text = "バックアップmdeal.dbfの場所";
			// 
			// tbBackupMdeal2
			// 
			this.tbBackupMdeal2.Location = new System.Drawing.Point(9, 82);
			this.tbBackupMdeal2.Name = "tbBackupMdeal2";
			this.tbBackupMdeal2.Size = new System.Drawing.Size(301, 23);
			this.tbBackupMdeal2.TabIndex = 1;
			this.tbBackupMdeal2.Text = "c:\\drs\\dbf\\mdealYYYYMMDD.dbf";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(6, 19);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(617, 37);
			this.label4.TabIndex = 0;
			this.label4.Text = "mdeal.dbfを修復します。バックアップmdeal.dbfの場所を指定し、修復する患者番号・来院番号を記述したテキストファイルを指定するか、直接指定して「修復する」を押してください。";
			// 
			// labelStatus
			// 
			this.labelStatus.AutoSize = true;
			this.labelStatus.Font = new System.Drawing.Font("MS UI Gothic", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.labelStatus.Location = new System.Drawing.Point(12, 422);
			this.labelStatus.Name = "labelStatus";
			this.labelStatus.Size = new System.Drawing.Size(158, 13);
			this.labelStatus.TabIndex = 4;
			this.labelStatus.Text = "診断中...(50/10000レコード)";
			// 
			// label15
			// 
			this.label15.AutoSize = true;
			this.label15.Font = new System.Drawing.Font("MS UI Gothic", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.label15.Location = new System.Drawing.Point(12, 472);
			this.label15.Name = "label15";
			this.label15.Size = new System.Drawing.Size(59, 13);
			this.label15.TabIndex = 5;
			this.label15.Text = "処理状況";
			// 
			// FormRepair
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 16F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(684, 562);
			this.Controls.Add(this.label15);
			this.Controls.Add(this.labelStatus);
			this.Controls.Add(this.progressBar1);
			this.Controls.Add(this.tbResult);
			this.Controls.Add(this.groupBox2);
			this.Controls.Add(this.groupBox1);
			this.Font = new System.Drawing.Font("MS UI Gothic", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.Margin = new System.Windows.Forms.Padding(4);
			this.Name = "FormRepair";
			this.Text = "mdeal.dbf修復";
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			this.groupBox2.ResumeLayout(false);
			this.groupBox2.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
