namespace gardalio
{
    partial class MainForm
    {
        /// <summary>
        /// 必要なデザイナー変数です。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        internal System.Windows.Forms.Button btnOpenDrstblInfo_SourceCsvDir;
        internal System.Windows.Forms.TextBox txtDrstblInfo_SourceCsv;
        internal System.Windows.Forms.Button btnOpenDialogDrstblInfo_SourceCsv;
        internal System.Windows.Forms.Button btnExecDrstbl_info;
        internal System.Windows.Forms.Button btnSaveSetting;
        internal System.Windows.Forms.Label lblMsg;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabEnv;
        private System.Windows.Forms.TabPage tabDrstbl_info;
        internal System.Windows.Forms.Button btnOpenLogDir;
        internal System.Windows.Forms.Button btnOpenDialogLogDir;
        internal System.Windows.Forms.Button btnOpenDrsDir;
        internal System.Windows.Forms.TextBox txtLogDir;
        internal System.Windows.Forms.TextBox txtDrsDir;
        internal System.Windows.Forms.Button btnOpenDialogDrsDir;
        internal System.Windows.Forms.Panel pnlBrainsDBinfo_Oracle;
        internal System.Windows.Forms.Button btnBrainsDBinfoOracleConTest;
        internal System.Windows.Forms.TextBox txtBrainsDBinfoOracleDns;
        internal System.Windows.Forms.Label label1;
        internal System.Windows.Forms.TextBox txtBrainsDBinfoOraclePwd;
        internal System.Windows.Forms.Label label2;
        internal System.Windows.Forms.TextBox txtBrainsDBinfoOracleUid;
        internal System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label7;
        internal System.Windows.Forms.RadioButton optBrainsDB_M16;
        internal System.Windows.Forms.RadioButton optBrainsDB_Oracle;
        internal System.Windows.Forms.ImageList ImageList1;
        private System.Windows.Forms.TabPage tabKH;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label3;
        internal System.Windows.Forms.Label label5;
        internal System.Windows.Forms.TextBox txtDrstblInfo_TimerInterval;
        private System.Windows.Forms.CheckBox chkUseTimerDrstbl_info;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.Label label8;
        internal System.Windows.Forms.Button btnOpenKHDestDir;
        internal System.Windows.Forms.Button btnOpenDialogKHDestDir;
        internal System.Windows.Forms.TextBox txtKHDestDir;
        internal System.Windows.Forms.Button btnOpenKHSourceDir;
        internal System.Windows.Forms.Button btnOpenDialogKHSourceDir;
        internal System.Windows.Forms.TextBox txtKHSourceDir;
        private System.Windows.Forms.Timer timerDrstbl_info;
        private System.Windows.Forms.TextBox txtServerDrsDir;
        private System.Windows.Forms.Button btnOpenDialogServerDrsDir;
        private System.Windows.Forms.Button btnOpenServerDrsDir;
        internal System.Windows.Forms.Button btnExecKH;
        private System.Windows.Forms.NotifyIcon notifyIcon1;
        internal System.Windows.Forms.ContextMenuStrip ContextMenuStrip1;
        internal System.Windows.Forms.ToolStripMenuItem 画面を表示ToolStripMenuItem;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator2;
        internal System.Windows.Forms.ToolStripMenuItem 終了ToolStripMenuItem;
        /// <summary>
        /// 使用中のすべてのリソースをクリーンアップします。
        /// </summary>
        /// <param name="disposing">マネージ リソースが破棄される場合 true、破棄されない場合は false です。</param>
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.btnSaveSetting = new System.Windows.Forms.Button();
            this.ImageList1 = new System.Windows.Forms.ImageList(this.components);
            this.btnOpenDrstblInfo_SourceCsvDir = new System.Windows.Forms.Button();
            this.txtDrstblInfo_SourceCsv = new System.Windows.Forms.TextBox();
            this.btnOpenDialogDrstblInfo_SourceCsv = new System.Windows.Forms.Button();
            this.btnExecDrstbl_info = new System.Windows.Forms.Button();
            this.lblMsg = new System.Windows.Forms.Label();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabDrstbl_info = new System.Windows.Forms.TabPage();
            this.label5 = new System.Windows.Forms.Label();
            this.txtDrstblInfo_TimerInterval = new System.Windows.Forms.TextBox();
            this.chkUseTimerDrstbl_info = new System.Windows.Forms.CheckBox();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.tabKH = new System.Windows.Forms.TabPage();
            this.btnExecKH = new System.Windows.Forms.Button();
            this.btnOpenKHSourceDir = new System.Windows.Forms.Button();
            this.btnOpenDialogKHSourceDir = new System.Windows.Forms.Button();
            this.txtKHSourceDir = new System.Windows.Forms.TextBox();
            this.btnOpenKHDestDir = new System.Windows.Forms.Button();
            this.btnOpenDialogKHDestDir = new System.Windows.Forms.Button();
            this.txtKHDestDir = new System.Windows.Forms.TextBox();
            this.label9 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.tabEnv = new System.Windows.Forms.TabPage();
            this.txtServerDrsDir = new System.Windows.Forms.TextBox();
            this.btnOpenDialogServerDrsDir = new System.Windows.Forms.Button();
            this.btnOpenServerDrsDir = new System.Windows.Forms.Button();
            this.pnlBrainsDBinfo_Oracle = new System.Windows.Forms.Panel();
            this.btnBrainsDBinfoOracleConTest = new System.Windows.Forms.Button();
            this.txtBrainsDBinfoOracleDns = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txtBrainsDBinfoOraclePwd = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtBrainsDBinfoOracleUid = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.optBrainsDB_M16 = new System.Windows.Forms.RadioButton();
            this.optBrainsDB_Oracle = new System.Windows.Forms.RadioButton();
            this.btnOpenLogDir = new System.Windows.Forms.Button();
            this.btnOpenDialogLogDir = new System.Windows.Forms.Button();
            this.btnOpenDrsDir = new System.Windows.Forms.Button();
            this.txtLogDir = new System.Windows.Forms.TextBox();
            this.txtDrsDir = new System.Windows.Forms.TextBox();
            this.btnOpenDialogDrsDir = new System.Windows.Forms.Button();
            this.timerDrstbl_info = new System.Windows.Forms.Timer(this.components);
            this.notifyIcon1 = new System.Windows.Forms.NotifyIcon(this.components);
            this.ContextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.画面を表示ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.終了ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tabControl1.SuspendLayout();
            this.tabDrstbl_info.SuspendLayout();
            this.tabKH.SuspendLayout();
            this.tabEnv.SuspendLayout();
            this.pnlBrainsDBinfo_Oracle.SuspendLayout();
            this.ContextMenuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnSaveSetting
            // 
            this.btnSaveSetting.BackColor = System.Drawing.Color.AliceBlue;
            this.btnSaveSetting.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnSaveSetting.FlatAppearance.BorderSize = 2;
            this.btnSaveSetting.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSkyBlue;
            this.btnSaveSetting.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSaveSetting.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnSaveSetting.ImageKey = "FloppyDisk.ico";
            this.btnSaveSetting.ImageList = this.ImageList1;
            this.btnSaveSetting.Location = new System.Drawing.Point(15, 315);
            this.btnSaveSetting.Name = "btnSaveSetting";
            this.btnSaveSetting.Size = new System.Drawing.Size(118, 40);
            this.btnSaveSetting.TabIndex = 100;
            this.btnSaveSetting.Text = "設定保存";
            this.btnSaveSetting.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage;
            this.btnSaveSetting.UseVisualStyleBackColor = false;
            this.btnSaveSetting.Click += new System.EventHandler(this.btnSaveSetting_Click);
            // 
            // ImageList1
            // 
            this.ImageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ImageList1.ImageStream")));
            this.ImageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.ImageList1.Images.SetKeyName(0, "csv.ico");
            this.ImageList1.Images.SetKeyName(1, "FloppyDisk.ico");
            this.ImageList1.Images.SetKeyName(2, "folderopen.ico");
            this.ImageList1.Images.SetKeyName(3, "sharedocuments.ico");
            this.ImageList1.Images.SetKeyName(4, "Stopwatch.ico");
            this.ImageList1.Images.SetKeyName(5, "Network_Map.ico");
            this.ImageList1.Images.SetKeyName(6, "tasktray.ico");
            this.ImageList1.Images.SetKeyName(7, "Close.ico");
            this.ImageList1.Images.SetKeyName(8, "ora.ico");
            this.ImageList1.Images.SetKeyName(9, "dbs.ico");
            this.ImageList1.Images.SetKeyName(10, "servicepaused.ico");
            this.ImageList1.Images.SetKeyName(11, "servicerunning.ico");
            this.ImageList1.Images.SetKeyName(12, "servicestopped.ico");
            this.ImageList1.Images.SetKeyName(13, "serviceunknown.ico");
            // 
            // btnOpenDrstblInfo_SourceCsvDir
            // 
            this.btnOpenDrstblInfo_SourceCsvDir.BackColor = System.Drawing.SystemColors.Control;
            this.btnOpenDrstblInfo_SourceCsvDir.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnOpenDrstblInfo_SourceCsvDir.ImageKey = "folderopen.ico";
            this.btnOpenDrstblInfo_SourceCsvDir.Location = new System.Drawing.Point(23, 87);
            this.btnOpenDrstblInfo_SourceCsvDir.Name = "btnOpenDrstblInfo_SourceCsvDir";
            this.btnOpenDrstblInfo_SourceCsvDir.Size = new System.Drawing.Size(128, 27);
            this.btnOpenDrstblInfo_SourceCsvDir.TabIndex = 2;
            this.btnOpenDrstblInfo_SourceCsvDir.Text = "csvファイルの場所";
            this.btnOpenDrstblInfo_SourceCsvDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenDrstblInfo_SourceCsvDir.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage;
            this.btnOpenDrstblInfo_SourceCsvDir.UseVisualStyleBackColor = false;
            this.btnOpenDrstblInfo_SourceCsvDir.Click += new System.EventHandler(this.btnOpenDrstblInfo_SourceCsvDir_Click);
            // 
            // txtDrstblInfo_SourceCsv
            // 
            this.txtDrstblInfo_SourceCsv.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtDrstblInfo_SourceCsv.Location = new System.Drawing.Point(156, 88);
            this.txtDrstblInfo_SourceCsv.Name = "txtDrstblInfo_SourceCsv";
            this.txtDrstblInfo_SourceCsv.Size = new System.Drawing.Size(250, 24);
            this.txtDrstblInfo_SourceCsv.TabIndex = 0;
            this.txtDrstblInfo_SourceCsv.Enter += new System.EventHandler(this.ControlEnter);
            this.txtDrstblInfo_SourceCsv.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // btnOpenDialogDrstblInfo_SourceCsv
            // 
            this.btnOpenDialogDrstblInfo_SourceCsv.Font = new System.Drawing.Font("メイリオ", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpenDialogDrstblInfo_SourceCsv.Location = new System.Drawing.Point(407, 87);
            this.btnOpenDialogDrstblInfo_SourceCsv.Name = "btnOpenDialogDrstblInfo_SourceCsv";
            this.btnOpenDialogDrstblInfo_SourceCsv.Size = new System.Drawing.Size(31, 25);
            this.btnOpenDialogDrstblInfo_SourceCsv.TabIndex = 1;
            this.btnOpenDialogDrstblInfo_SourceCsv.Text = "...";
            this.btnOpenDialogDrstblInfo_SourceCsv.UseVisualStyleBackColor = true;
            this.btnOpenDialogDrstblInfo_SourceCsv.Click += new System.EventHandler(this.btnOpenDialogDrstblInfo_SourceCsv_Click);
            // 
            // btnExecDrstbl_info
            // 
            this.btnExecDrstbl_info.BackColor = System.Drawing.Color.MistyRose;
            this.btnExecDrstbl_info.FlatAppearance.BorderColor = System.Drawing.Color.IndianRed;
            this.btnExecDrstbl_info.FlatAppearance.BorderSize = 2;
            this.btnExecDrstbl_info.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightCoral;
            this.btnExecDrstbl_info.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnExecDrstbl_info.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnExecDrstbl_info.ImageKey = "(なし)";
            this.btnExecDrstbl_info.Location = new System.Drawing.Point(15, 315);
            this.btnExecDrstbl_info.Name = "btnExecDrstbl_info";
            this.btnExecDrstbl_info.Size = new System.Drawing.Size(118, 40);
            this.btnExecDrstbl_info.TabIndex = 100;
            this.btnExecDrstbl_info.Text = "実行";
            this.btnExecDrstbl_info.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage;
            this.btnExecDrstbl_info.UseVisualStyleBackColor = false;
            this.btnExecDrstbl_info.Click += new System.EventHandler(this.btnExecDrstbl_info_Click);
            // 
            // lblMsg
            // 
            this.lblMsg.AutoEllipsis = true;
            this.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblMsg.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lblMsg.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblMsg.ForeColor = System.Drawing.Color.LightSlateGray;
            this.lblMsg.Location = new System.Drawing.Point(0, 413);
            this.lblMsg.Name = "lblMsg";
            this.lblMsg.Size = new System.Drawing.Size(488, 26);
            this.lblMsg.TabIndex = 1683;
            this.lblMsg.Text = "lblMsg";
            this.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabDrstbl_info);
            this.tabControl1.Controls.Add(this.tabKH);
            this.tabControl1.Controls.Add(this.tabEnv);
            this.tabControl1.Location = new System.Drawing.Point(12, 12);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(466, 395);
            this.tabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed;
            this.tabControl1.TabIndex = 0;
            this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
            // 
            // tabDrstbl_info
            // 
            this.tabDrstbl_info.Controls.Add(this.label5);
            this.tabDrstbl_info.Controls.Add(this.txtDrstblInfo_TimerInterval);
            this.tabDrstbl_info.Controls.Add(this.chkUseTimerDrstbl_info);
            this.tabDrstbl_info.Controls.Add(this.btnOpenDrstblInfo_SourceCsvDir);
            this.tabDrstbl_info.Controls.Add(this.txtDrstblInfo_SourceCsv);
            this.tabDrstbl_info.Controls.Add(this.btnExecDrstbl_info);
            this.tabDrstbl_info.Controls.Add(this.label4);
            this.tabDrstbl_info.Controls.Add(this.label3);
            this.tabDrstbl_info.Controls.Add(this.btnOpenDialogDrstblInfo_SourceCsv);
            this.tabDrstbl_info.Location = new System.Drawing.Point(4, 26);
            this.tabDrstbl_info.Name = "tabDrstbl_info";
            this.tabDrstbl_info.Padding = new System.Windows.Forms.Padding(3);
            this.tabDrstbl_info.Size = new System.Drawing.Size(458, 365);
            this.tabDrstbl_info.TabIndex = 1;
            this.tabDrstbl_info.Text = "DRSTBL_INFO";
            this.tabDrstbl_info.UseVisualStyleBackColor = true;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(191, 132);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(47, 17);
            this.label5.TabIndex = 1699;
            this.label5.Text = "秒間隔";
            // 
            // txtDrstblInfo_TimerInterval
            // 
            this.txtDrstblInfo_TimerInterval.BackColor = System.Drawing.Color.White;
            this.txtDrstblInfo_TimerInterval.ForeColor = System.Drawing.Color.Black;
            this.txtDrstblInfo_TimerInterval.ImeMode = System.Windows.Forms.ImeMode.Off;
            this.txtDrstblInfo_TimerInterval.Location = new System.Drawing.Point(156, 128);
            this.txtDrstblInfo_TimerInterval.Name = "txtDrstblInfo_TimerInterval";
            this.txtDrstblInfo_TimerInterval.Size = new System.Drawing.Size(29, 24);
            this.txtDrstblInfo_TimerInterval.TabIndex = 4;
            this.txtDrstblInfo_TimerInterval.Enter += new System.EventHandler(this.ControlEnter);
            this.txtDrstblInfo_TimerInterval.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // chkUseTimerDrstbl_info
            // 
            this.chkUseTimerDrstbl_info.AutoSize = true;
            this.chkUseTimerDrstbl_info.Checked = true;
            this.chkUseTimerDrstbl_info.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkUseTimerDrstbl_info.Location = new System.Drawing.Point(27, 131);
            this.chkUseTimerDrstbl_info.Name = "chkUseTimerDrstbl_info";
            this.chkUseTimerDrstbl_info.Size = new System.Drawing.Size(124, 21);
            this.chkUseTimerDrstbl_info.TabIndex = 3;
            this.chkUseTimerDrstbl_info.Text = "タイマーで監視する";
            this.chkUseTimerDrstbl_info.UseVisualStyleBackColor = true;
            this.chkUseTimerDrstbl_info.CheckedChanged += new System.EventHandler(this.chkUseTimerDrstbl_info_CheckedChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(20, 55);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(279, 17);
            this.label4.TabIndex = 1696;
            this.label4.Text = "保存されたcsvファイルより、データをインポートします。";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label3.ForeColor = System.Drawing.Color.RoyalBlue;
            this.label3.Location = new System.Drawing.Point(18, 18);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(244, 20);
            this.label3.TabIndex = 1695;
            this.label3.Text = "【 DRSTBL_INFOテーブル復旧 】";
            // 
            // tabKH
            // 
            this.tabKH.Controls.Add(this.btnExecKH);
            this.tabKH.Controls.Add(this.btnOpenKHSourceDir);
            this.tabKH.Controls.Add(this.btnOpenDialogKHSourceDir);
            this.tabKH.Controls.Add(this.txtKHSourceDir);
            this.tabKH.Controls.Add(this.btnOpenKHDestDir);
            this.tabKH.Controls.Add(this.btnOpenDialogKHDestDir);
            this.tabKH.Controls.Add(this.txtKHDestDir);
            this.tabKH.Controls.Add(this.label9);
            this.tabKH.Controls.Add(this.label8);
            this.tabKH.Location = new System.Drawing.Point(4, 26);
            this.tabKH.Name = "tabKH";
            this.tabKH.Size = new System.Drawing.Size(458, 365);
            this.tabKH.TabIndex = 2;
            this.tabKH.Text = "KH削除";
            this.tabKH.UseVisualStyleBackColor = true;
            // 
            // btnExecKH
            // 
            this.btnExecKH.BackColor = System.Drawing.Color.MistyRose;
            this.btnExecKH.FlatAppearance.BorderColor = System.Drawing.Color.IndianRed;
            this.btnExecKH.FlatAppearance.BorderSize = 2;
            this.btnExecKH.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightCoral;
            this.btnExecKH.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnExecKH.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnExecKH.ImageKey = "(なし)";
            this.btnExecKH.Location = new System.Drawing.Point(15, 315);
            this.btnExecKH.Name = "btnExecKH";
            this.btnExecKH.Size = new System.Drawing.Size(118, 40);
            this.btnExecKH.TabIndex = 100;
            this.btnExecKH.Text = "実行";
            this.btnExecKH.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage;
            this.btnExecKH.UseVisualStyleBackColor = false;
            this.btnExecKH.Click += new System.EventHandler(this.btnExecKH_Click);
            // 
            // btnOpenKHSourceDir
            // 
            this.btnOpenKHSourceDir.BackColor = System.Drawing.SystemColors.Control;
            this.btnOpenKHSourceDir.ForeColor = System.Drawing.Color.DarkRed;
            this.btnOpenKHSourceDir.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnOpenKHSourceDir.ImageKey = "folderopen.ico";
            this.btnOpenKHSourceDir.Location = new System.Drawing.Point(23, 87);
            this.btnOpenKHSourceDir.Name = "btnOpenKHSourceDir";
            this.btnOpenKHSourceDir.Size = new System.Drawing.Size(130, 24);
            this.btnOpenKHSourceDir.TabIndex = 2;
            this.btnOpenKHSourceDir.Text = "参照先フォルダ";
            this.btnOpenKHSourceDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenKHSourceDir.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage;
            this.btnOpenKHSourceDir.UseVisualStyleBackColor = false;
            this.btnOpenKHSourceDir.Click += new System.EventHandler(this.btnOpenKHSourceDir_Click);
            // 
            // btnOpenDialogKHSourceDir
            // 
            this.btnOpenDialogKHSourceDir.Enabled = false;
            this.btnOpenDialogKHSourceDir.Location = new System.Drawing.Point(407, 87);
            this.btnOpenDialogKHSourceDir.Name = "btnOpenDialogKHSourceDir";
            this.btnOpenDialogKHSourceDir.Size = new System.Drawing.Size(32, 24);
            this.btnOpenDialogKHSourceDir.TabIndex = 1;
            this.btnOpenDialogKHSourceDir.Text = "...";
            this.btnOpenDialogKHSourceDir.UseVisualStyleBackColor = true;
            this.btnOpenDialogKHSourceDir.Click += new System.EventHandler(this.btnOpenDialogKHSourceDir_Click);
            // 
            // txtKHSourceDir
            // 
            this.txtKHSourceDir.BackColor = System.Drawing.Color.WhiteSmoke;
            this.txtKHSourceDir.ForeColor = System.Drawing.Color.Black;
            this.txtKHSourceDir.ImeMode = System.Windows.Forms.ImeMode.Off;
            this.txtKHSourceDir.Location = new System.Drawing.Point(156, 87);
            this.txtKHSourceDir.Name = "txtKHSourceDir";
            this.txtKHSourceDir.ReadOnly = true;
            this.txtKHSourceDir.Size = new System.Drawing.Size(250, 24);
            this.txtKHSourceDir.TabIndex = 0;
            this.txtKHSourceDir.Enter += new System.EventHandler(this.ControlEnter);
            this.txtKHSourceDir.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // btnOpenKHDestDir
            // 
            this.btnOpenKHDestDir.BackColor = System.Drawing.SystemColors.Control;
            this.btnOpenKHDestDir.ForeColor = System.Drawing.Color.DarkRed;
            this.btnOpenKHDestDir.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnOpenKHDestDir.ImageKey = "folderopen.ico";
            this.btnOpenKHDestDir.Location = new System.Drawing.Point(23, 117);
            this.btnOpenKHDestDir.Name = "btnOpenKHDestDir";
            this.btnOpenKHDestDir.Size = new System.Drawing.Size(130, 24);
            this.btnOpenKHDestDir.TabIndex = 5;
            this.btnOpenKHDestDir.Text = "移動先フォルダ";
            this.btnOpenKHDestDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenKHDestDir.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage;
            this.btnOpenKHDestDir.UseVisualStyleBackColor = false;
            this.btnOpenKHDestDir.Click += new System.EventHandler(this.btnOpenKHDestDir_Click);
            // 
            // btnOpenDialogKHDestDir
            // 
            this.btnOpenDialogKHDestDir.Location = new System.Drawing.Point(407, 117);
            this.btnOpenDialogKHDestDir.Name = "btnOpenDialogKHDestDir";
            this.btnOpenDialogKHDestDir.Size = new System.Drawing.Size(32, 24);
            this.btnOpenDialogKHDestDir.TabIndex = 4;
            this.btnOpenDialogKHDestDir.Text = "...";
            this.btnOpenDialogKHDestDir.UseVisualStyleBackColor = true;
            this.btnOpenDialogKHDestDir.Click += new System.EventHandler(this.btnOpenDialogKHDestDir_Click);
            // 
            // txtKHDestDir
            // 
            this.txtKHDestDir.BackColor = System.Drawing.Color.White;
            this.txtKHDestDir.ForeColor = System.Drawing.Color.Black;
            this.txtKHDestDir.ImeMode = System.Windows.Forms.ImeMode.Off;
            this.txtKHDestDir.Location = new System.Drawing.Point(156, 117);
            this.txtKHDestDir.Name = "txtKHDestDir";
            this.txtKHDestDir.Size = new System.Drawing.Size(250, 24);
            this.txtKHDestDir.TabIndex = 3;
            this.txtKHDestDir.Enter += new System.EventHandler(this.ControlEnter);
            this.txtKHDestDir.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label9.ForeColor = System.Drawing.Color.Black;
            this.label9.Location = new System.Drawing.Point(20, 55);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(400, 17);
            this.label9.TabIndex = 1697;
            this.label9.Text = "file.tblを参照し、KH*.DBFとRDTYOU40.*を指定フォルダに移動します。\r\n";
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label8.ForeColor = System.Drawing.Color.RoyalBlue;
            this.label8.Location = new System.Drawing.Point(18, 18);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(154, 20);
            this.label8.TabIndex = 1696;
            this.label8.Text = "【 KH*.DBFの削除】";
            // 
            // tabEnv
            // 
            this.tabEnv.Controls.Add(this.txtServerDrsDir);
            this.tabEnv.Controls.Add(this.btnOpenDialogServerDrsDir);
            this.tabEnv.Controls.Add(this.btnOpenServerDrsDir);
            this.tabEnv.Controls.Add(this.btnSaveSetting);
            this.tabEnv.Controls.Add(this.pnlBrainsDBinfo_Oracle);
            this.tabEnv.Controls.Add(this.label7);
            this.tabEnv.Controls.Add(this.optBrainsDB_M16);
            this.tabEnv.Controls.Add(this.optBrainsDB_Oracle);
            this.tabEnv.Controls.Add(this.btnOpenLogDir);
            this.tabEnv.Controls.Add(this.btnOpenDialogLogDir);
            this.tabEnv.Controls.Add(this.btnOpenDrsDir);
            this.tabEnv.Controls.Add(this.txtLogDir);
            this.tabEnv.Controls.Add(this.txtDrsDir);
            this.tabEnv.Controls.Add(this.btnOpenDialogDrsDir);
            this.tabEnv.Location = new System.Drawing.Point(4, 26);
            this.tabEnv.Name = "tabEnv";
            this.tabEnv.Padding = new System.Windows.Forms.Padding(3);
            this.tabEnv.Size = new System.Drawing.Size(458, 365);
            this.tabEnv.TabIndex = 0;
            this.tabEnv.Text = "環境設定";
            this.tabEnv.UseVisualStyleBackColor = true;
            // 
            // txtServerDrsDir
            // 
            this.txtServerDrsDir.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtServerDrsDir.Location = new System.Drawing.Point(172, 94);
            this.txtServerDrsDir.Name = "txtServerDrsDir";
            this.txtServerDrsDir.Size = new System.Drawing.Size(224, 24);
            this.txtServerDrsDir.TabIndex = 6;
            this.txtServerDrsDir.Enter += new System.EventHandler(this.ControlEnter);
            this.txtServerDrsDir.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // btnOpenDialogServerDrsDir
            // 
            this.btnOpenDialogServerDrsDir.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpenDialogServerDrsDir.Location = new System.Drawing.Point(399, 94);
            this.btnOpenDialogServerDrsDir.Name = "btnOpenDialogServerDrsDir";
            this.btnOpenDialogServerDrsDir.Size = new System.Drawing.Size(32, 24);
            this.btnOpenDialogServerDrsDir.TabIndex = 7;
            this.btnOpenDialogServerDrsDir.Text = "...";
            this.btnOpenDialogServerDrsDir.UseVisualStyleBackColor = true;
            this.btnOpenDialogServerDrsDir.Click += new System.EventHandler(this.btnOpenDialogServerDrsDir_Click);
            // 
            // btnOpenServerDrsDir
            // 
            this.btnOpenServerDrsDir.BackColor = System.Drawing.SystemColors.Control;
            this.btnOpenServerDrsDir.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray;
            this.btnOpenServerDrsDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpenServerDrsDir.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpenServerDrsDir.ForeColor = System.Drawing.Color.DarkRed;
            this.btnOpenServerDrsDir.Location = new System.Drawing.Point(17, 94);
            this.btnOpenServerDrsDir.Name = "btnOpenServerDrsDir";
            this.btnOpenServerDrsDir.Size = new System.Drawing.Size(152, 24);
            this.btnOpenServerDrsDir.TabIndex = 8;
            this.btnOpenServerDrsDir.Text = "サーバーのDRSフォルダ";
            this.btnOpenServerDrsDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenServerDrsDir.UseVisualStyleBackColor = false;
            this.btnOpenServerDrsDir.Click += new System.EventHandler(this.btnOpenServerDrsDir_Click);
            // 
            // pnlBrainsDBinfo_Oracle
            // 
            this.pnlBrainsDBinfo_Oracle.Controls.Add(this.btnBrainsDBinfoOracleConTest);
            this.pnlBrainsDBinfo_Oracle.Controls.Add(this.txtBrainsDBinfoOracleDns);
            this.pnlBrainsDBinfo_Oracle.Controls.Add(this.label1);
            this.pnlBrainsDBinfo_Oracle.Controls.Add(this.txtBrainsDBinfoOraclePwd);
            this.pnlBrainsDBinfo_Oracle.Controls.Add(this.label2);
            this.pnlBrainsDBinfo_Oracle.Controls.Add(this.txtBrainsDBinfoOracleUid);
            this.pnlBrainsDBinfo_Oracle.Controls.Add(this.label6);
            this.pnlBrainsDBinfo_Oracle.Location = new System.Drawing.Point(91, 196);
            this.pnlBrainsDBinfo_Oracle.Name = "pnlBrainsDBinfo_Oracle";
            this.pnlBrainsDBinfo_Oracle.Size = new System.Drawing.Size(312, 98);
            this.pnlBrainsDBinfo_Oracle.TabIndex = 11;
            // 
            // btnBrainsDBinfoOracleConTest
            // 
            this.btnBrainsDBinfoOracleConTest.BackColor = System.Drawing.SystemColors.Control;
            this.btnBrainsDBinfoOracleConTest.Location = new System.Drawing.Point(230, 67);
            this.btnBrainsDBinfoOracleConTest.Name = "btnBrainsDBinfoOracleConTest";
            this.btnBrainsDBinfoOracleConTest.Size = new System.Drawing.Size(77, 26);
            this.btnBrainsDBinfoOracleConTest.TabIndex = 15;
            this.btnBrainsDBinfoOracleConTest.Text = "接続テスト";
            this.btnBrainsDBinfoOracleConTest.UseVisualStyleBackColor = false;
            this.btnBrainsDBinfoOracleConTest.Click += new System.EventHandler(this.btnBrainsDBinfoOracleConTest_Click);
            // 
            // txtBrainsDBinfoOracleDns
            // 
            this.txtBrainsDBinfoOracleDns.BackColor = System.Drawing.Color.White;
            this.txtBrainsDBinfoOracleDns.ForeColor = System.Drawing.Color.Black;
            this.txtBrainsDBinfoOracleDns.ImeMode = System.Windows.Forms.ImeMode.Off;
            this.txtBrainsDBinfoOracleDns.Location = new System.Drawing.Point(88, 67);
            this.txtBrainsDBinfoOracleDns.Name = "txtBrainsDBinfoOracleDns";
            this.txtBrainsDBinfoOracleDns.Size = new System.Drawing.Size(139, 24);
            this.txtBrainsDBinfoOracleDns.TabIndex = 14;
            this.txtBrainsDBinfoOracleDns.Enter += new System.EventHandler(this.ControlEnter);
            this.txtBrainsDBinfoOracleDns.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(8, 70);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(73, 17);
            this.label1.TabIndex = 1684;
            this.label1.Text = "接続文字列";
            // 
            // txtBrainsDBinfoOraclePwd
            // 
            this.txtBrainsDBinfoOraclePwd.BackColor = System.Drawing.Color.White;
            this.txtBrainsDBinfoOraclePwd.ForeColor = System.Drawing.Color.Black;
            this.txtBrainsDBinfoOraclePwd.ImeMode = System.Windows.Forms.ImeMode.Off;
            this.txtBrainsDBinfoOraclePwd.Location = new System.Drawing.Point(88, 38);
            this.txtBrainsDBinfoOraclePwd.Name = "txtBrainsDBinfoOraclePwd";
            this.txtBrainsDBinfoOraclePwd.PasswordChar = '*';
            this.txtBrainsDBinfoOraclePwd.Size = new System.Drawing.Size(139, 24);
            this.txtBrainsDBinfoOraclePwd.TabIndex = 13;
            this.txtBrainsDBinfoOraclePwd.Enter += new System.EventHandler(this.ControlEnter);
            this.txtBrainsDBinfoOraclePwd.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(8, 41);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(59, 17);
            this.label2.TabIndex = 1683;
            this.label2.Text = "パスワード";
            // 
            // txtBrainsDBinfoOracleUid
            // 
            this.txtBrainsDBinfoOracleUid.BackColor = System.Drawing.Color.White;
            this.txtBrainsDBinfoOracleUid.ForeColor = System.Drawing.Color.Black;
            this.txtBrainsDBinfoOracleUid.ImeMode = System.Windows.Forms.ImeMode.Off;
            this.txtBrainsDBinfoOracleUid.Location = new System.Drawing.Point(88, 9);
            this.txtBrainsDBinfoOracleUid.Name = "txtBrainsDBinfoOracleUid";
            this.txtBrainsDBinfoOracleUid.Size = new System.Drawing.Size(139, 24);
            this.txtBrainsDBinfoOracleUid.TabIndex = 12;
            this.txtBrainsDBinfoOracleUid.Enter += new System.EventHandler(this.ControlEnter);
            this.txtBrainsDBinfoOracleUid.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(8, 12);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(65, 17);
            this.label6.TabIndex = 1682;
            this.label6.Text = "ユーザー名";
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(14, 142);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(110, 17);
            this.label7.TabIndex = 1694;
            this.label7.Text = "BRAINS接続方法";
            // 
            // optBrainsDB_M16
            // 
            this.optBrainsDB_M16.AutoSize = true;
            this.optBrainsDB_M16.ForeColor = System.Drawing.Color.Black;
            this.optBrainsDB_M16.Location = new System.Drawing.Point(17, 169);
            this.optBrainsDB_M16.Name = "optBrainsDB_M16";
            this.optBrainsDB_M16.Size = new System.Drawing.Size(53, 21);
            this.optBrainsDB_M16.TabIndex = 9;
            this.optBrainsDB_M16.TabStop = true;
            this.optBrainsDB_M16.Text = "M16";
            this.optBrainsDB_M16.UseVisualStyleBackColor = true;
            this.optBrainsDB_M16.CheckedChanged += new System.EventHandler(this.optBrainsDB_M16_CheckedChanged);
            // 
            // optBrainsDB_Oracle
            // 
            this.optBrainsDB_Oracle.AutoSize = true;
            this.optBrainsDB_Oracle.Location = new System.Drawing.Point(78, 169);
            this.optBrainsDB_Oracle.Name = "optBrainsDB_Oracle";
            this.optBrainsDB_Oracle.Size = new System.Drawing.Size(65, 21);
            this.optBrainsDB_Oracle.TabIndex = 10;
            this.optBrainsDB_Oracle.TabStop = true;
            this.optBrainsDB_Oracle.Text = "oracle";
            this.optBrainsDB_Oracle.UseVisualStyleBackColor = true;
            this.optBrainsDB_Oracle.CheckedChanged += new System.EventHandler(this.optBrainsDB_M16_CheckedChanged);
            // 
            // btnOpenLogDir
            // 
            this.btnOpenLogDir.BackColor = System.Drawing.SystemColors.Control;
            this.btnOpenLogDir.ForeColor = System.Drawing.Color.DarkRed;
            this.btnOpenLogDir.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnOpenLogDir.ImageKey = "folderopen.ico";
            this.btnOpenLogDir.Location = new System.Drawing.Point(17, 55);
            this.btnOpenLogDir.Name = "btnOpenLogDir";
            this.btnOpenLogDir.Size = new System.Drawing.Size(152, 24);
            this.btnOpenLogDir.TabIndex = 5;
            this.btnOpenLogDir.Text = "ログフォルダ";
            this.btnOpenLogDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenLogDir.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage;
            this.btnOpenLogDir.UseVisualStyleBackColor = false;
            this.btnOpenLogDir.Click += new System.EventHandler(this.btnOpenLogDir_Click);
            // 
            // btnOpenDialogLogDir
            // 
            this.btnOpenDialogLogDir.Location = new System.Drawing.Point(399, 54);
            this.btnOpenDialogLogDir.Name = "btnOpenDialogLogDir";
            this.btnOpenDialogLogDir.Size = new System.Drawing.Size(32, 24);
            this.btnOpenDialogLogDir.TabIndex = 4;
            this.btnOpenDialogLogDir.Text = "...";
            this.btnOpenDialogLogDir.UseVisualStyleBackColor = true;
            this.btnOpenDialogLogDir.Click += new System.EventHandler(this.btnOpenDialogLogDir_Click);
            // 
            // btnOpenDrsDir
            // 
            this.btnOpenDrsDir.BackColor = System.Drawing.SystemColors.Control;
            this.btnOpenDrsDir.ForeColor = System.Drawing.Color.DarkRed;
            this.btnOpenDrsDir.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnOpenDrsDir.ImageKey = "folderopen.ico";
            this.btnOpenDrsDir.Location = new System.Drawing.Point(17, 24);
            this.btnOpenDrsDir.Name = "btnOpenDrsDir";
            this.btnOpenDrsDir.Size = new System.Drawing.Size(152, 25);
            this.btnOpenDrsDir.TabIndex = 2;
            this.btnOpenDrsDir.Text = "DRSフォルダ";
            this.btnOpenDrsDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenDrsDir.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage;
            this.btnOpenDrsDir.UseVisualStyleBackColor = false;
            this.btnOpenDrsDir.Click += new System.EventHandler(this.btnOpenDrsDir_Click);
            // 
            // txtLogDir
            // 
            this.txtLogDir.BackColor = System.Drawing.Color.White;
            this.txtLogDir.ForeColor = System.Drawing.Color.Black;
            this.txtLogDir.ImeMode = System.Windows.Forms.ImeMode.Off;
            this.txtLogDir.Location = new System.Drawing.Point(172, 55);
            this.txtLogDir.Name = "txtLogDir";
            this.txtLogDir.Size = new System.Drawing.Size(224, 24);
            this.txtLogDir.TabIndex = 3;
            this.txtLogDir.Enter += new System.EventHandler(this.ControlEnter);
            this.txtLogDir.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // txtDrsDir
            // 
            this.txtDrsDir.BackColor = System.Drawing.Color.White;
            this.txtDrsDir.ForeColor = System.Drawing.Color.Black;
            this.txtDrsDir.ImeMode = System.Windows.Forms.ImeMode.Off;
            this.txtDrsDir.Location = new System.Drawing.Point(172, 25);
            this.txtDrsDir.Name = "txtDrsDir";
            this.txtDrsDir.Size = new System.Drawing.Size(105, 24);
            this.txtDrsDir.TabIndex = 0;
            this.txtDrsDir.Enter += new System.EventHandler(this.ControlEnter);
            this.txtDrsDir.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // btnOpenDialogDrsDir
            // 
            this.btnOpenDialogDrsDir.Location = new System.Drawing.Point(279, 24);
            this.btnOpenDialogDrsDir.Name = "btnOpenDialogDrsDir";
            this.btnOpenDialogDrsDir.Size = new System.Drawing.Size(32, 25);
            this.btnOpenDialogDrsDir.TabIndex = 1;
            this.btnOpenDialogDrsDir.Text = "...";
            this.btnOpenDialogDrsDir.UseVisualStyleBackColor = true;
            this.btnOpenDialogDrsDir.Click += new System.EventHandler(this.btnOpenDialogDrsDir_Click);
            // 
            // timerDrstbl_info
            // 
            this.timerDrstbl_info.Tick += new System.EventHandler(this.timerDrstbl_info_Tick);
            // 
            // notifyIcon1
            // 
            this.notifyIcon1.ContextMenuStrip = this.ContextMenuStrip1;
            this.notifyIcon1.Icon = ((System.Drawing.Icon)(resources.GetObject("notifyIcon1.Icon")));
            this.notifyIcon1.Text = "notifyIcon1";
            this.notifyIcon1.Visible = true;
            this.notifyIcon1.DoubleClick += new System.EventHandler(this.NotifyIcon1_DoubleClick);
            // 
            // ContextMenuStrip1
            // 
            this.ContextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.画面を表示ToolStripMenuItem,
            this.ToolStripSeparator2,
            this.終了ToolStripMenuItem});
            this.ContextMenuStrip1.Name = "ContextMenuStrip1";
            this.ContextMenuStrip1.Size = new System.Drawing.Size(135, 54);
            // 
            // 画面を表示ToolStripMenuItem
            // 
            this.画面を表示ToolStripMenuItem.Font = new System.Drawing.Font("MS UI Gothic", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.画面を表示ToolStripMenuItem.Name = "画面を表示ToolStripMenuItem";
            this.画面を表示ToolStripMenuItem.Size = new System.Drawing.Size(134, 22);
            this.画面を表示ToolStripMenuItem.Text = "画面を表示";
            this.画面を表示ToolStripMenuItem.Click += new System.EventHandler(this.画面を表示ToolStripMenuItem_Click);
            // 
            // ToolStripSeparator2
            // 
            this.ToolStripSeparator2.Name = "ToolStripSeparator2";
            this.ToolStripSeparator2.Size = new System.Drawing.Size(131, 6);
            // 
            // 終了ToolStripMenuItem
            // 
            this.終了ToolStripMenuItem.Name = "終了ToolStripMenuItem";
            this.終了ToolStripMenuItem.Size = new System.Drawing.Size(134, 22);
            this.終了ToolStripMenuItem.Text = "終了";
            this.終了ToolStripMenuItem.Click += new System.EventHandler(this.終了ToolStripMenuItem_Click);

            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(488, 439);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.lblMsg);
            this.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MaximizeBox = false;
            this.Name = "MainForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Form1";
            this.Activated += new System.EventHandler(this.MainForm_Activated);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.MainForm_KeyDown);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.MainForm_KeyPress);
            this.Resize += new System.EventHandler(this.MainForm_Resize);
            this.tabControl1.ResumeLayout(false);
            this.tabDrstbl_info.ResumeLayout(false);
            this.tabDrstbl_info.PerformLayout();
            this.tabKH.ResumeLayout(false);
            this.tabKH.PerformLayout();
            this.tabEnv.ResumeLayout(false);
            this.tabEnv.PerformLayout();
            this.pnlBrainsDBinfo_Oracle.ResumeLayout(false);
            this.pnlBrainsDBinfo_Oracle.PerformLayout();
            this.ContextMenuStrip1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
