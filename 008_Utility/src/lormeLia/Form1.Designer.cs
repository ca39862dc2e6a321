namespace lormeLia
{
    partial class Form1
    {
        private System.ComponentModel.IContainer components = null;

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
            this.dtpYmd = new System.Windows.Forms.DateTimePicker();
            this.cmbShinryoKbn = new System.Windows.Forms.ComboBox();
            this.lstShinryoKoui = new System.Windows.Forms.ListBox();
            this.lstComment = new System.Windows.Forms.ListBox();
            this.btnUse = new System.Windows.Forms.Button();
            this.lstUsed = new System.Windows.Forms.ListBox();
            this.txtKusuri = new System.Windows.Forms.TextBox();
            this.btnKusuri = new System.Windows.Forms.Button();
            this.lblKusuri = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // dtpYmd
            this.dtpYmd.Location = new System.Drawing.Point(12, 12);
            this.dtpYmd.Name = "dtpYmd";
            this.dtpYmd.Size = new System.Drawing.Size(160, 23);
            this.dtpYmd.ValueChanged += new System.EventHandler(this.dtpYmd_ValueChanged);
            // cmbShinryoKbn
            this.cmbShinryoKbn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbShinryoKbn.Location = new System.Drawing.Point(180, 12);
            this.cmbShinryoKbn.Name = "cmbShinryoKbn";
            this.cmbShinryoKbn.Size = new System.Drawing.Size(300, 23);
            this.cmbShinryoKbn.SelectedIndexChanged += new System.EventHandler(this.cmbShinryoKbn_SelectedIndexChanged);
            // lstShinryoKoui
            this.lstShinryoKoui.Location = new System.Drawing.Point(12, 44);
            this.lstShinryoKoui.Name = "lstShinryoKoui";
            this.lstShinryoKoui.Size = new System.Drawing.Size(200, 260);
            this.lstShinryoKoui.SelectedIndexChanged += new System.EventHandler(this.lstShinryoKoui_SelectedIndexChanged);
            // lstComment
            this.lstComment.Location = new System.Drawing.Point(220, 44);
            this.lstComment.Name = "lstComment";
            this.lstComment.Size = new System.Drawing.Size(360, 260);
            // btnUse
            this.btnUse.Location = new System.Drawing.Point(500, 310);
            this.btnUse.Name = "btnUse";
            this.btnUse.Size = new System.Drawing.Size(80, 27);
            this.btnUse.Text = "使用";
            this.btnUse.Click += new System.EventHandler(this.btnUse_Click);
            // lstUsed
            this.lstUsed.Location = new System.Drawing.Point(590, 44);
            this.lstUsed.Name = "lstUsed";
            this.lstUsed.Size = new System.Drawing.Size(300, 260);
            // txtKusuri
            this.txtKusuri.Location = new System.Drawing.Point(12, 314);
            this.txtKusuri.Name = "txtKusuri";
            this.txtKusuri.Size = new System.Drawing.Size(200, 23);
            // btnKusuri
            this.btnKusuri.Location = new System.Drawing.Point(220, 310);
            this.btnKusuri.Name = "btnKusuri";
            this.btnKusuri.Size = new System.Drawing.Size(80, 27);
            this.btnKusuri.Text = "薬剤検索";
            this.btnKusuri.Click += new System.EventHandler(this.btnKusuri_Click);
            // lblKusuri
            this.lblKusuri.AutoSize = true;
            this.lblKusuri.Location = new System.Drawing.Point(310, 316);
            this.lblKusuri.Name = "lblKusuri";
            // Form1
            this.ClientSize = new System.Drawing.Size(904, 350);
            this.Controls.Add(this.dtpYmd);
            this.Controls.Add(this.cmbShinryoKbn);
            this.Controls.Add(this.lstShinryoKoui);
            this.Controls.Add(this.lstComment);
            this.Controls.Add(this.btnUse);
            this.Controls.Add(this.lstUsed);
            this.Controls.Add(this.txtKusuri);
            this.Controls.Add(this.btnKusuri);
            this.Controls.Add(this.lblKusuri);
            this.Name = "Form1";
            this.Text = "電算コメント";
            this.Load += new System.EventHandler(this.Form1_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Form1_FormClosing);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.DateTimePicker dtpYmd;
        private System.Windows.Forms.ComboBox cmbShinryoKbn;
        private System.Windows.Forms.ListBox lstShinryoKoui;
        private System.Windows.Forms.ListBox lstComment;
        private System.Windows.Forms.Button btnUse;
        private System.Windows.Forms.ListBox lstUsed;
        private System.Windows.Forms.TextBox txtKusuri;
        private System.Windows.Forms.Button btnKusuri;
        private System.Windows.Forms.Label lblKusuri;
    }
}
