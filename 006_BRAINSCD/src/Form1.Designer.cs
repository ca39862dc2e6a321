namespace BRAINSファイル更新CDコピー
{
    partial class Form1
    {
        /// <summary>
        /// 必要なデザイナー変数です。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// 使用中のリソースをすべてクリーンアップします。
        /// </summary>
        /// <param name="disposing">マネージ リソースを破棄する場合は true を指定し、その他の場合は false を指定します。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows フォーム デザイナーで生成されたコード

        /// <summary>
        /// デザイナー サポートに必要なメソッドです。このメソッドの内容を
        /// コード エディターで変更しないでください。
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Form1));
            this.btnOpenDestDir = new System.Windows.Forms.Button();
            this.btnOpenDialogDestDir = new System.Windows.Forms.Button();
            this.txtDestDir = new System.Windows.Forms.TextBox();
            this.btnOpenSourceDir = new System.Windows.Forms.Button();
            this.txtSourceDir = new System.Windows.Forms.TextBox();
            this.btnExecute = new System.Windows.Forms.Button();
            this.lblMsg = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // btnOpenDestDir
            // 
            this.btnOpenDestDir.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray;
            this.btnOpenDestDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpenDestDir.Font = new System.Drawing.Font("メイリオ", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpenDestDir.Location = new System.Drawing.Point(12, 98);
            this.btnOpenDestDir.Name = "btnOpenDestDir";
            this.btnOpenDestDir.Size = new System.Drawing.Size(331, 27);
            this.btnOpenDestDir.TabIndex = 22;
            this.btnOpenDestDir.Text = "コピー先（サーバーのBRAINSファイル更新の保管場所）";
            this.btnOpenDestDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenDestDir.UseVisualStyleBackColor = true;
            this.btnOpenDestDir.Click += new System.EventHandler(this.btnOpenDestDir_Click);
            // 
            // btnOpenDialogDestDir
            // 
            this.btnOpenDialogDestDir.Location = new System.Drawing.Point(624, 98);
            this.btnOpenDialogDestDir.Name = "btnOpenDialogDestDir";
            this.btnOpenDialogDestDir.Size = new System.Drawing.Size(36, 27);
            this.btnOpenDialogDestDir.TabIndex = 21;
            this.btnOpenDialogDestDir.Text = "...";
            this.btnOpenDialogDestDir.UseVisualStyleBackColor = true;
            this.btnOpenDialogDestDir.Click += new System.EventHandler(this.btnOpenDialogDestDir_Click);
            // 
            // txtDestDir
            // 
            this.txtDestDir.Location = new System.Drawing.Point(349, 98);
            this.txtDestDir.Name = "txtDestDir";
            this.txtDestDir.Size = new System.Drawing.Size(269, 27);
            this.txtDestDir.TabIndex = 20;
            this.txtDestDir.Text = "\\\\fileserver.example\\DRS\\ファイル更新";
            // 
            // btnOpenSourceDir
            // 
            this.btnOpenSourceDir.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray;
            this.btnOpenSourceDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpenSourceDir.Font = new System.Drawing.Font("メイリオ", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpenSourceDir.Location = new System.Drawing.Point(12, 54);
            this.btnOpenSourceDir.Name = "btnOpenSourceDir";
            this.btnOpenSourceDir.Size = new System.Drawing.Size(331, 27);
            this.btnOpenSourceDir.TabIndex = 24;
            this.btnOpenSourceDir.Text = "コピー元（最新BRAINSファイル更新の場所）";
            this.btnOpenSourceDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenSourceDir.UseVisualStyleBackColor = true;
            this.btnOpenSourceDir.Click += new System.EventHandler(this.btnOpenSourceDir_Click);
            // 
            // txtSourceDir
            // 
            this.txtSourceDir.Enabled = false;
            this.txtSourceDir.Location = new System.Drawing.Point(349, 54);
            this.txtSourceDir.Name = "txtSourceDir";
            this.txtSourceDir.Size = new System.Drawing.Size(269, 27);
            this.txtSourceDir.TabIndex = 23;
            this.txtSourceDir.Text = "\\\\fileserver.example\\DRS\\ファイル更新";
            // 
            // btnExecute
            // 
            this.btnExecute.BackColor = System.Drawing.Color.MistyRose;
            this.btnExecute.FlatAppearance.BorderColor = System.Drawing.Color.IndianRed;
            this.btnExecute.FlatAppearance.MouseOverBackColor = System.Drawing.Color.IndianRed;
            this.btnExecute.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnExecute.Location = new System.Drawing.Point(540, 148);
            this.btnExecute.Name = "btnExecute";
            this.btnExecute.Size = new System.Drawing.Size(120, 36);
            this.btnExecute.TabIndex = 0;
            this.btnExecute.Text = "開始";
            this.btnExecute.UseVisualStyleBackColor = false;
            this.btnExecute.Click += new System.EventHandler(this.btnExecute_Click);
            // 
            // lblMsg
            // 
            this.lblMsg.AutoEllipsis = true;
            this.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblMsg.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lblMsg.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.lblMsg.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblMsg.ForeColor = System.Drawing.Color.DarkBlue;
            this.lblMsg.Location = new System.Drawing.Point(0, 196);
            this.lblMsg.Name = "lblMsg";
            this.lblMsg.Size = new System.Drawing.Size(670, 31);
            this.lblMsg.TabIndex = 26;
            this.lblMsg.Text = "lblMsg";
            this.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 20);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(468, 20);
            this.label1.TabIndex = 27;
            this.label1.Text = "CDより、最新のBRAINSファイル更新のファイルをサーバーにコピーします。";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(670, 227);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblMsg);
            this.Controls.Add(this.btnExecute);
            this.Controls.Add(this.btnOpenSourceDir);
            this.Controls.Add(this.txtSourceDir);
            this.Controls.Add(this.btnOpenDestDir);
            this.Controls.Add(this.btnOpenDialogDestDir);
            this.Controls.Add(this.txtDestDir);
            this.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Form1";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Form1";
            this.Activated += new System.EventHandler(this.Form1_Activated);
            this.Load += new System.EventHandler(this.Form1_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Form1_KeyDown);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button btnOpenDestDir;
        private System.Windows.Forms.Button btnOpenDialogDestDir;
        private System.Windows.Forms.TextBox txtDestDir;
        private System.Windows.Forms.Button btnOpenSourceDir;
        private System.Windows.Forms.TextBox txtSourceDir;
        private System.Windows.Forms.Button btnExecute;
        private System.Windows.Forms.Label lblMsg;
        private System.Windows.Forms.Label label1;
    }
}
