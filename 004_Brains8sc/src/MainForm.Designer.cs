namespace Brains8sc移行ツール
{
    public partial class MainForm : System.Windows.Forms.Form
    {
        #region Windows フォーム デザイナーで生成されたコード

        /// <summary>
        /// デザイナー サポートに必要なメソッドです。
        /// このメソッドの内容をコード エディターで変更しないでください。
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.ImageList1 = new System.Windows.Forms.ImageList(this.components);
            this.lblMsg = new System.Windows.Forms.Label();
            this.tabPageClientUpdate = new System.Windows.Forms.TabPage();
            this.btnExecClientUpdate = new System.Windows.Forms.Button();
            this.pnlPCList = new System.Windows.Forms.Panel();
            this.lblPCListUpdatedCount = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.lblPCListSelectCount = new System.Windows.Forms.Label();
            this.label10 = new System.Windows.Forms.Label();
            this.lblPCListCount = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.btnNetworkModeTest = new System.Windows.Forms.Button();
            this.pnlPC05 = new System.Windows.Forms.Panel();
            this.pnlPCsub05 = new System.Windows.Forms.Panel();
            this.lblUpdated05 = new System.Windows.Forms.Label();
            this.chkPC05 = new System.Windows.Forms.CheckBox();
            this.pnlPCbox05 = new System.Windows.Forms.Panel();
            this.label24 = new System.Windows.Forms.Label();
            this.label25 = new System.Windows.Forms.Label();
            this.txtPassword05 = new System.Windows.Forms.TextBox();
            this.txtUser05 = new System.Windows.Forms.TextBox();
            this.lblProductName05 = new System.Windows.Forms.Label();
            this.lblPC05 = new System.Windows.Forms.Label();
            this.txtDrsDir05 = new System.Windows.Forms.TextBox();
            this.btnDrsDir05 = new System.Windows.Forms.Button();
            this.pbPCfalse05 = new System.Windows.Forms.PictureBox();
            this.pbPC05 = new System.Windows.Forms.PictureBox();
            this.lblIP05 = new System.Windows.Forms.Label();
            this.pnlPC04 = new System.Windows.Forms.Panel();
            this.pnlPCsub04 = new System.Windows.Forms.Panel();
            this.lblUpdated04 = new System.Windows.Forms.Label();
            this.chkPC04 = new System.Windows.Forms.CheckBox();
            this.pnlPCbox04 = new System.Windows.Forms.Panel();
            this.label18 = new System.Windows.Forms.Label();
            this.label20 = new System.Windows.Forms.Label();
            this.txtPassword04 = new System.Windows.Forms.TextBox();
            this.txtUser04 = new System.Windows.Forms.TextBox();
            this.lblProductName04 = new System.Windows.Forms.Label();
            this.lblPC04 = new System.Windows.Forms.Label();
            this.txtDrsDir04 = new System.Windows.Forms.TextBox();
            this.btnDrsDir04 = new System.Windows.Forms.Button();
            this.pbPCfalse04 = new System.Windows.Forms.PictureBox();
            this.pbPC04 = new System.Windows.Forms.PictureBox();
            this.lblIP04 = new System.Windows.Forms.Label();
            this.pnlPC03 = new System.Windows.Forms.Panel();
            this.pnlPCsub03 = new System.Windows.Forms.Panel();
            this.lblUpdated03 = new System.Windows.Forms.Label();
            this.chkPC03 = new System.Windows.Forms.CheckBox();
            this.pnlPCbox03 = new System.Windows.Forms.Panel();
            this.label16 = new System.Windows.Forms.Label();
            this.label17 = new System.Windows.Forms.Label();
            this.txtPassword03 = new System.Windows.Forms.TextBox();
            this.txtUser03 = new System.Windows.Forms.TextBox();
            this.lblProductName03 = new System.Windows.Forms.Label();
            this.lblPC03 = new System.Windows.Forms.Label();
            this.txtDrsDir03 = new System.Windows.Forms.TextBox();
            this.btnDrsDir03 = new System.Windows.Forms.Button();
            this.pbPCfalse03 = new System.Windows.Forms.PictureBox();
            this.pbPC03 = new System.Windows.Forms.PictureBox();
            this.lblIP03 = new System.Windows.Forms.Label();
            this.pnlPC02 = new System.Windows.Forms.Panel();
            this.pnlPCsub02 = new System.Windows.Forms.Panel();
            this.lblUpdated02 = new System.Windows.Forms.Label();
            this.chkPC02 = new System.Windows.Forms.CheckBox();
            this.pnlPCbox02 = new System.Windows.Forms.Panel();
            this.label13 = new System.Windows.Forms.Label();
            this.lblProductName02 = new System.Windows.Forms.Label();
            this.lblPC02 = new System.Windows.Forms.Label();
            this.label14 = new System.Windows.Forms.Label();
            this.txtDrsDir02 = new System.Windows.Forms.TextBox();
            this.btnDrsDir02 = new System.Windows.Forms.Button();
            this.txtPassword02 = new System.Windows.Forms.TextBox();
            this.txtUser02 = new System.Windows.Forms.TextBox();
            this.pbPCfalse02 = new System.Windows.Forms.PictureBox();
            this.pbPC02 = new System.Windows.Forms.PictureBox();
            this.lblIP02 = new System.Windows.Forms.Label();
            this.pnlPC01 = new System.Windows.Forms.Panel();
            this.pnlPCsub01 = new System.Windows.Forms.Panel();
            this.lblUpdated01 = new System.Windows.Forms.Label();
            this.chkPC01 = new System.Windows.Forms.CheckBox();
            this.pnlPCbox01 = new System.Windows.Forms.Panel();
            this.label12 = new System.Windows.Forms.Label();
            this.label9 = new System.Windows.Forms.Label();
            this.txtPassword01 = new System.Windows.Forms.TextBox();
            this.txtUser01 = new System.Windows.Forms.TextBox();
            this.lblProductName01 = new System.Windows.Forms.Label();
            this.lblPC01 = new System.Windows.Forms.Label();
            this.txtDrsDir01 = new System.Windows.Forms.TextBox();
            this.btnDrsDir01 = new System.Windows.Forms.Button();
            this.pbPCfalse01 = new System.Windows.Forms.PictureBox();
            this.pbPC01 = new System.Windows.Forms.PictureBox();
            this.lblIP01 = new System.Windows.Forms.Label();
            this.chkShutDown = new System.Windows.Forms.CheckBox();
            this.pnlShutdown = new System.Windows.Forms.Panel();
            this.Label5 = new System.Windows.Forms.Label();
            this.cboShutDown = new System.Windows.Forms.ComboBox();
            this.label6 = new System.Windows.Forms.Label();
            this.txtShutdownTime = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.vsb = new System.Windows.Forms.VScrollBar();
            this.pnlNetworkMode = new System.Windows.Forms.Panel();
            this.txtEndIP = new System.Windows.Forms.TextBox();
            this.txtStartIP = new System.Windows.Forms.TextBox();
            this.lblEndIP = new System.Windows.Forms.Label();
            this.lblStartIP = new System.Windows.Forms.Label();
            this.btnGetPCList = new System.Windows.Forms.Button();
            this.lblGetPCList = new System.Windows.Forms.Label();
            this.btnAbortGetPCList = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.groupBox8 = new System.Windows.Forms.GroupBox();
            this.optModeLocal = new System.Windows.Forms.RadioButton();
            this.optModeNetwork = new System.Windows.Forms.RadioButton();
            this.btnPrev04 = new System.Windows.Forms.Button();
            this.btnEnd04 = new System.Windows.Forms.Button();
            this.groupBox7 = new System.Windows.Forms.GroupBox();
            this.tabPage8sblM161st = new System.Windows.Forms.TabPage();
            this.btnOpen8sblM161st_ServerDrsDir = new System.Windows.Forms.Button();
            this.txt8sblM161st_ServerDrsDir = new System.Windows.Forms.TextBox();
            this.btnOpenDialog8sblM161st_ServerDrsDir = new System.Windows.Forms.Button();
            this.btnNext03_4 = new System.Windows.Forms.Button();
            this.btnPrev03_4 = new System.Windows.Forms.Button();
            this.btnEnd03_4 = new System.Windows.Forms.Button();
            this.btnExec8sblM161st = new System.Windows.Forms.Button();
            this.groupBox11 = new System.Windows.Forms.GroupBox();
            this.label19 = new System.Windows.Forms.Label();
            this.tabPage8sblOracle1st = new System.Windows.Forms.TabPage();
            this.chk8sblOracleSchemaUpdateOnly = new System.Windows.Forms.CheckBox();
            this.chkMdealCsvImportOnly = new System.Windows.Forms.CheckBox();
            this.label2 = new System.Windows.Forms.Label();
            this.chkMdealNotUse = new System.Windows.Forms.CheckBox();
            this.chkSchemaUpdateUseSQL8sbl = new System.Windows.Forms.CheckBox();
            this.btnOpen8sblOracle1st_ServerDrsDir = new System.Windows.Forms.Button();
            this.txt8sblOracle1st_ServerDrsDir = new System.Windows.Forms.TextBox();
            this.btnOpenDialog8sblOracle1st_ServerDrsDir = new System.Windows.Forms.Button();
            this.btnNext03_3 = new System.Windows.Forms.Button();
            this.btnPrev03_3 = new System.Windows.Forms.Button();
            this.btnEnd03_3 = new System.Windows.Forms.Button();
            this.btnExec8sblOracle1st = new System.Windows.Forms.Button();
            this.groupBox10 = new System.Windows.Forms.GroupBox();
            this.label27 = new System.Windows.Forms.Label();
            this.tabPage7sbOracle1st = new System.Windows.Forms.TabPage();
            this.chkSchemaUpdateUseSQL = new System.Windows.Forms.CheckBox();
            this.btnOpen7sbOracle1st_ServerDrsDir = new System.Windows.Forms.Button();
            this.txt7sbOracle1st_ServerDrsDir = new System.Windows.Forms.TextBox();
            this.btnOpenDialog7sbOracle1st_ServerDrsDir = new System.Windows.Forms.Button();
            this.btnNext03_2 = new System.Windows.Forms.Button();
            this.btnPrev03_2 = new System.Windows.Forms.Button();
            this.btnEnd03_2 = new System.Windows.Forms.Button();
            this.btnExec7sbOracle1st = new System.Windows.Forms.Button();
            this.groupBox9 = new System.Windows.Forms.GroupBox();
            this.label26 = new System.Windows.Forms.Label();
            this.tabPage7sbM161st = new System.Windows.Forms.TabPage();
            this.label28 = new System.Windows.Forms.Label();
            this.btnNext02 = new System.Windows.Forms.Button();
            this.btnPrev02 = new System.Windows.Forms.Button();
            this.btnEnd02 = new System.Windows.Forms.Button();
            this.btnExec7sbM161st = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.tabPageStart = new System.Windows.Forms.TabPage();
            this.GroupBox3 = new System.Windows.Forms.GroupBox();
            this.optM16 = new System.Windows.Forms.RadioButton();
            this.optOracle = new System.Windows.Forms.RadioButton();
            this.pnlOracle = new System.Windows.Forms.Panel();
            this.btnOracleTest = new System.Windows.Forms.Button();
            this.txtOraDrv = new System.Windows.Forms.TextBox();
            this.Label21 = new System.Windows.Forms.Label();
            this.txtOraPwd = new System.Windows.Forms.TextBox();
            this.Label22 = new System.Windows.Forms.Label();
            this.txtOraUid = new System.Windows.Forms.TextBox();
            this.Label23 = new System.Windows.Forms.Label();
            this.btnEnd01 = new System.Windows.Forms.Button();
            this.btnNext01 = new System.Windows.Forms.Button();
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.opt8sbl = new System.Windows.Forms.RadioButton();
            this.opt7sb = new System.Windows.Forms.RadioButton();
            this.GroupBox2 = new System.Windows.Forms.GroupBox();
            this.btnOpenBackupDir = new System.Windows.Forms.Button();
            this.btnOpenLogDir = new System.Windows.Forms.Button();
            this.btnOpenDrsDir = new System.Windows.Forms.Button();
            this.txtLogDir = new System.Windows.Forms.TextBox();
            this.txtBackupDir = new System.Windows.Forms.TextBox();
            this.txtDrsDir = new System.Windows.Forms.TextBox();
            this.btnDialogLogDir = new System.Windows.Forms.Button();
            this.Label1 = new System.Windows.Forms.Label();
            this.btnDialogBackupDir = new System.Windows.Forms.Button();
            this.btnDialogDrsDir = new System.Windows.Forms.Button();
            this.GroupBox5 = new System.Windows.Forms.GroupBox();
            this.optToClientUpdate = new System.Windows.Forms.RadioButton();
            this.optToSchemaUpdate = new System.Windows.Forms.RadioButton();
            this.Label15 = new System.Windows.Forms.Label();
            this.TabControl1 = new System.Windows.Forms.TabControl();
            this.tabPageClientUpdate.SuspendLayout();
            this.pnlPCList.SuspendLayout();
            this.pnlPC05.SuspendLayout();
            this.pnlPCsub05.SuspendLayout();
            this.pnlPCbox05.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbPCfalse05)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbPC05)).BeginInit();
            this.pnlPC04.SuspendLayout();
            this.pnlPCsub04.SuspendLayout();
            this.pnlPCbox04.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbPCfalse04)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbPC04)).BeginInit();
            this.pnlPC03.SuspendLayout();
            this.pnlPCsub03.SuspendLayout();
            this.pnlPCbox03.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbPCfalse03)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbPC03)).BeginInit();
            this.pnlPC02.SuspendLayout();
            this.pnlPCsub02.SuspendLayout();
            this.pnlPCbox02.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbPCfalse02)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbPC02)).BeginInit();
            this.pnlPC01.SuspendLayout();
            this.pnlPCsub01.SuspendLayout();
            this.pnlPCbox01.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbPCfalse01)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbPC01)).BeginInit();
            this.pnlShutdown.SuspendLayout();
            this.pnlNetworkMode.SuspendLayout();
            this.groupBox8.SuspendLayout();
            this.tabPage8sblM161st.SuspendLayout();
            this.tabPage8sblOracle1st.SuspendLayout();
            this.tabPage7sbOracle1st.SuspendLayout();
            this.tabPage7sbM161st.SuspendLayout();
            this.tabPageStart.SuspendLayout();
            this.GroupBox3.SuspendLayout();
            this.pnlOracle.SuspendLayout();
            this.groupBox4.SuspendLayout();
            this.GroupBox5.SuspendLayout();
            this.TabControl1.SuspendLayout();
            this.SuspendLayout();
            // 
            // ImageList1
            // 
            this.ImageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ImageList1.ImageStream")));
            this.ImageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.ImageList1.Images.SetKeyName(0, "folderopen.ico");
            this.ImageList1.Images.SetKeyName(1, "copy.ico");
            this.ImageList1.Images.SetKeyName(2, "repair.ico");
            this.ImageList1.Images.SetKeyName(3, "search.ico");
            this.ImageList1.Images.SetKeyName(4, "FloppyDisk.ico");
            this.ImageList1.Images.SetKeyName(5, "sharedocuments.ico");
            this.ImageList1.Images.SetKeyName(6, "ICS client.ico");
            this.ImageList1.Images.SetKeyName(7, "sql.ico");
            this.ImageList1.Images.SetKeyName(8, "docfind.ico");
            this.ImageList1.Images.SetKeyName(9, "nb.ico");
            this.ImageList1.Images.SetKeyName(10, "textdoc.ico");
            // 
            // lblMsg
            // 
            this.lblMsg.AutoEllipsis = true;
            this.lblMsg.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lblMsg.Font = new System.Drawing.Font("Meiryo UI", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblMsg.ForeColor = System.Drawing.Color.DarkBlue;
            this.lblMsg.Location = new System.Drawing.Point(0, 542);
            this.lblMsg.Name = "lblMsg";
            this.lblMsg.Size = new System.Drawing.Size(949, 28);
            this.lblMsg.TabIndex = 83;
            this.lblMsg.Text = "lblMsg";
            this.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabPageClientUpdate
            // 
            this.tabPageClientUpdate.Controls.Add(this.btnExecClientUpdate);
            this.tabPageClientUpdate.Controls.Add(this.pnlPCList);
            this.tabPageClientUpdate.Controls.Add(this.pnlNetworkMode);
            this.tabPageClientUpdate.Controls.Add(this.lblGetPCList);
            this.tabPageClientUpdate.Controls.Add(this.btnAbortGetPCList);
            this.tabPageClientUpdate.Controls.Add(this.label3);
            this.tabPageClientUpdate.Controls.Add(this.groupBox8);
            this.tabPageClientUpdate.Controls.Add(this.btnPrev04);
            this.tabPageClientUpdate.Controls.Add(this.btnEnd04);
            this.tabPageClientUpdate.Controls.Add(this.groupBox7);
            this.tabPageClientUpdate.Location = new System.Drawing.Point(4, 4);
            this.tabPageClientUpdate.Name = "tabPageClientUpdate";
            this.tabPageClientUpdate.Size = new System.Drawing.Size(941, 538);
            this.tabPageClientUpdate.TabIndex = 2;
            this.tabPageClientUpdate.Text = "ClientUpdate";
            this.tabPageClientUpdate.UseVisualStyleBackColor = true;
            // 
            // btnExecClientUpdate
            // 
            this.btnExecClientUpdate.BackColor = System.Drawing.Color.MistyRose;
            this.btnExecClientUpdate.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed;
            this.btnExecClientUpdate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Salmon;
            this.btnExecClientUpdate.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnExecClientUpdate.ForeColor = System.Drawing.Color.Black;
            this.btnExecClientUpdate.Location = new System.Drawing.Point(170, 487);
            this.btnExecClientUpdate.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnExecClientUpdate.Name = "btnExecClientUpdate";
            this.btnExecClientUpdate.Size = new System.Drawing.Size(117, 38);
            this.btnExecClientUpdate.TabIndex = 147;
            this.btnExecClientUpdate.Text = "実行";
            this.btnExecClientUpdate.UseVisualStyleBackColor = false;
            this.btnExecClientUpdate.Click += new System.EventHandler(this.btnExecClientUpdate_Click);
            // 
            // pnlPCList
            // 
            this.pnlPCList.Controls.Add(this.lblPCListUpdatedCount);
            this.pnlPCList.Controls.Add(this.label11);
            this.pnlPCList.Controls.Add(this.label8);
            this.pnlPCList.Controls.Add(this.lblPCListSelectCount);
            this.pnlPCList.Controls.Add(this.label10);
            this.pnlPCList.Controls.Add(this.lblPCListCount);
            this.pnlPCList.Controls.Add(this.label4);
            this.pnlPCList.Controls.Add(this.btnNetworkModeTest);
            this.pnlPCList.Controls.Add(this.pnlPC05);
            this.pnlPCList.Controls.Add(this.pnlPC04);
            this.pnlPCList.Controls.Add(this.pnlPC03);
            this.pnlPCList.Controls.Add(this.pnlPC02);
            this.pnlPCList.Controls.Add(this.pnlPC01);
            this.pnlPCList.Controls.Add(this.chkShutDown);
            this.pnlPCList.Controls.Add(this.pnlShutdown);
            this.pnlPCList.Controls.Add(this.label7);
            this.pnlPCList.Controls.Add(this.vsb);
            this.pnlPCList.Location = new System.Drawing.Point(25, 167);
            this.pnlPCList.Name = "pnlPCList";
            this.pnlPCList.Size = new System.Drawing.Size(899, 305);
            this.pnlPCList.TabIndex = 146;
            // 
            // lblPCListUpdatedCount
            // 
            this.lblPCListUpdatedCount.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblPCListUpdatedCount.Location = new System.Drawing.Point(206, 281);
            this.lblPCListUpdatedCount.Name = "lblPCListUpdatedCount";
            this.lblPCListUpdatedCount.Size = new System.Drawing.Size(24, 18);
            this.lblPCListUpdatedCount.TabIndex = 50;
            this.lblPCListUpdatedCount.Text = "99";
            this.lblPCListUpdatedCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label11.Location = new System.Drawing.Point(228, 282);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(21, 17);
            this.label11.TabIndex = 49;
            this.label11.Text = "台";
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label8.Location = new System.Drawing.Point(156, 282);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(47, 17);
            this.label8.TabIndex = 48;
            this.label8.Text = "更新済";
            // 
            // lblPCListSelectCount
            // 
            this.lblPCListSelectCount.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblPCListSelectCount.Location = new System.Drawing.Point(68, 281);
            this.lblPCListSelectCount.Name = "lblPCListSelectCount";
            this.lblPCListSelectCount.Size = new System.Drawing.Size(24, 18);
            this.lblPCListSelectCount.TabIndex = 47;
            this.lblPCListSelectCount.Text = "99";
            this.lblPCListSelectCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label10.Location = new System.Drawing.Point(92, 282);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(47, 17);
            this.label10.TabIndex = 46;
            this.label10.Text = "台選択";
            // 
            // lblPCListCount
            // 
            this.lblPCListCount.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblPCListCount.Location = new System.Drawing.Point(9, 281);
            this.lblPCListCount.Name = "lblPCListCount";
            this.lblPCListCount.Size = new System.Drawing.Size(24, 18);
            this.lblPCListCount.TabIndex = 45;
            this.lblPCListCount.Text = "99";
            this.lblPCListCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label4.Location = new System.Drawing.Point(31, 282);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(34, 17);
            this.label4.TabIndex = 44;
            this.label4.Text = "台中";
            // 
            // btnNetworkModeTest
            // 
            this.btnNetworkModeTest.BackColor = System.Drawing.Color.Honeydew;
            this.btnNetworkModeTest.FlatAppearance.BorderColor = System.Drawing.Color.MediumSeaGreen;
            this.btnNetworkModeTest.FlatAppearance.MouseOverBackColor = System.Drawing.Color.PaleGreen;
            this.btnNetworkModeTest.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnNetworkModeTest.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnNetworkModeTest.Location = new System.Drawing.Point(271, 7);
            this.btnNetworkModeTest.Name = "btnNetworkModeTest";
            this.btnNetworkModeTest.Size = new System.Drawing.Size(160, 26);
            this.btnNetworkModeTest.TabIndex = 43;
            this.btnNetworkModeTest.Text = "リモート更新テスト";
            this.btnNetworkModeTest.UseVisualStyleBackColor = false;
            this.btnNetworkModeTest.Click += new System.EventHandler(this.btnNetworkModeTest_Click);
            // 
            // pnlPC05
            // 
            this.pnlPC05.BackColor = System.Drawing.Color.LightGray;
            this.pnlPC05.Controls.Add(this.pnlPCsub05);
            this.pnlPC05.Location = new System.Drawing.Point(702, 39);
            this.pnlPC05.Name = "pnlPC05";
            this.pnlPC05.Size = new System.Drawing.Size(171, 240);
            this.pnlPC05.TabIndex = 42;
            // 
            // pnlPCsub05
            // 
            this.pnlPCsub05.BackColor = System.Drawing.SystemColors.Control;
            this.pnlPCsub05.Controls.Add(this.lblUpdated05);
            this.pnlPCsub05.Controls.Add(this.chkPC05);
            this.pnlPCsub05.Controls.Add(this.pnlPCbox05);
            this.pnlPCsub05.Location = new System.Drawing.Point(3, 3);
            this.pnlPCsub05.Name = "pnlPCsub05";
            this.pnlPCsub05.Size = new System.Drawing.Size(165, 234);
            this.pnlPCsub05.TabIndex = 1;
            // 
            // lblUpdated05
            // 
            this.lblUpdated05.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblUpdated05.ForeColor = System.Drawing.Color.DarkRed;
            this.lblUpdated05.Location = new System.Drawing.Point(3, 209);
            this.lblUpdated05.Name = "lblUpdated05";
            this.lblUpdated05.Size = new System.Drawing.Size(156, 22);
            this.lblUpdated05.TabIndex = 64;
            this.lblUpdated05.Text = "更新済";
            this.lblUpdated05.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // chkPC05
            // 
            this.chkPC05.AutoSize = true;
            this.chkPC05.Checked = true;
            this.chkPC05.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkPC05.ForeColor = System.Drawing.Color.DarkBlue;
            this.chkPC05.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.chkPC05.ImageKey = "ICS client.ico";
            this.chkPC05.Location = new System.Drawing.Point(74, 8);
            this.chkPC05.Name = "chkPC05";
            this.chkPC05.Size = new System.Drawing.Size(15, 14);
            this.chkPC05.TabIndex = 0;
            this.chkPC05.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.chkPC05.UseVisualStyleBackColor = true;
            this.chkPC05.CheckedChanged += new System.EventHandler(this.chkPC01_CheckedChanged);
            // 
            // pnlPCbox05
            // 
            this.pnlPCbox05.BackColor = System.Drawing.SystemColors.Control;
            this.pnlPCbox05.Controls.Add(this.label24);
            this.pnlPCbox05.Controls.Add(this.label25);
            this.pnlPCbox05.Controls.Add(this.txtPassword05);
            this.pnlPCbox05.Controls.Add(this.txtUser05);
            this.pnlPCbox05.Controls.Add(this.lblProductName05);
            this.pnlPCbox05.Controls.Add(this.lblPC05);
            this.pnlPCbox05.Controls.Add(this.txtDrsDir05);
            this.pnlPCbox05.Controls.Add(this.btnDrsDir05);
            this.pnlPCbox05.Controls.Add(this.pbPCfalse05);
            this.pnlPCbox05.Controls.Add(this.pbPC05);
            this.pnlPCbox05.Controls.Add(this.lblIP05);
            this.pnlPCbox05.Location = new System.Drawing.Point(3, 31);
            this.pnlPCbox05.Name = "pnlPCbox05";
            this.pnlPCbox05.Size = new System.Drawing.Size(159, 175);
            this.pnlPCbox05.TabIndex = 2;
            // 
            // label24
            // 
            this.label24.AutoEllipsis = true;
            this.label24.AutoSize = true;
            this.label24.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label24.Location = new System.Drawing.Point(5, 130);
            this.label24.Name = "label24";
            this.label24.Size = new System.Drawing.Size(81, 14);
            this.label24.TabIndex = 84;
            this.label24.Text = "ユーザ/パスワード";
            this.label24.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // label25
            // 
            this.label25.AutoEllipsis = true;
            this.label25.AutoSize = true;
            this.label25.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label25.Location = new System.Drawing.Point(89, 152);
            this.label25.Name = "label25";
            this.label25.Size = new System.Drawing.Size(12, 14);
            this.label25.TabIndex = 83;
            this.label25.Text = "/";
            this.label25.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // txtPassword05
            // 
            this.txtPassword05.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtPassword05.Location = new System.Drawing.Point(105, 148);
            this.txtPassword05.Name = "txtPassword05";
            this.txtPassword05.PasswordChar = '*';
            this.txtPassword05.Size = new System.Drawing.Size(51, 24);
            this.txtPassword05.TabIndex = 3;
            this.txtPassword05.Text = "<password>";
            this.txtPassword05.Enter += new System.EventHandler(this.Control_Enter);
            this.txtPassword05.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // txtUser05
            // 
            this.txtUser05.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtUser05.Location = new System.Drawing.Point(4, 148);
            this.txtUser05.Name = "txtUser05";
            this.txtUser05.Size = new System.Drawing.Size(82, 24);
            this.txtUser05.TabIndex = 2;
            this.txtUser05.Text = "administrator";
            this.txtUser05.Enter += new System.EventHandler(this.Control_Enter);
            this.txtUser05.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // lblProductName05
            // 
            this.lblProductName05.AutoEllipsis = true;
            this.lblProductName05.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblProductName05.Location = new System.Drawing.Point(3, 56);
            this.lblProductName05.Name = "lblProductName05";
            this.lblProductName05.Size = new System.Drawing.Size(153, 18);
            this.lblProductName05.TabIndex = 69;
            this.lblProductName05.Text = "windows10 pro 64bit";
            this.lblProductName05.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblPC05
            // 
            this.lblPC05.AutoEllipsis = true;
            this.lblPC05.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblPC05.ForeColor = System.Drawing.Color.DarkBlue;
            this.lblPC05.Location = new System.Drawing.Point(3, 33);
            this.lblPC05.Name = "lblPC05";
            this.lblPC05.Size = new System.Drawing.Size(153, 22);
            this.lblPC05.TabIndex = 65;
            this.lblPC05.Text = "コンピュータ名";
            this.lblPC05.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // txtDrsDir05
            // 
            this.txtDrsDir05.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtDrsDir05.Location = new System.Drawing.Point(31, 100);
            this.txtDrsDir05.Name = "txtDrsDir05";
            this.txtDrsDir05.Size = new System.Drawing.Size(125, 24);
            this.txtDrsDir05.TabIndex = 1;
            this.txtDrsDir05.Text = "\\\\drsserver.example\\drs";
            this.txtDrsDir05.Enter += new System.EventHandler(this.Control_Enter);
            this.txtDrsDir05.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // btnDrsDir05
            // 
            this.btnDrsDir05.AutoEllipsis = true;
            this.btnDrsDir05.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnDrsDir05.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnDrsDir05.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDrsDir05.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDrsDir05.ImageKey = "sharedocuments.ico";
            this.btnDrsDir05.ImageList = this.ImageList1;
            this.btnDrsDir05.Location = new System.Drawing.Point(3, 100);
            this.btnDrsDir05.Name = "btnDrsDir05";
            this.btnDrsDir05.Size = new System.Drawing.Size(25, 24);
            this.btnDrsDir05.TabIndex = 62;
            this.btnDrsDir05.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDrsDir05.UseVisualStyleBackColor = true;
            this.btnDrsDir05.Click += new System.EventHandler(this.btnDrsDir01_Click);
            // 
            // pbPCfalse05
            // 
            this.pbPCfalse05.Image = ((System.Drawing.Image)(resources.GetObject("pbPCfalse05.Image")));
            this.pbPCfalse05.Location = new System.Drawing.Point(66, 3);
            this.pbPCfalse05.Name = "pbPCfalse05";
            this.pbPCfalse05.Size = new System.Drawing.Size(24, 24);
            this.pbPCfalse05.TabIndex = 66;
            this.pbPCfalse05.TabStop = false;
            // 
            // pbPC05
            // 
            this.pbPC05.Image = ((System.Drawing.Image)(resources.GetObject("pbPC05.Image")));
            this.pbPC05.Location = new System.Drawing.Point(66, 4);
            this.pbPC05.Name = "pbPC05";
            this.pbPC05.Size = new System.Drawing.Size(24, 24);
            this.pbPC05.TabIndex = 67;
            this.pbPC05.TabStop = false;
            this.pbPC05.DoubleClick += new System.EventHandler(this.pbPC01_DoubleClick);
            // 
            // lblIP05
            // 
            this.lblIP05.Font = new System.Drawing.Font("Meiryo UI", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblIP05.Location = new System.Drawing.Point(3, 77);
            this.lblIP05.Name = "lblIP05";
            this.lblIP05.Size = new System.Drawing.Size(153, 20);
            this.lblIP05.TabIndex = 63;
            this.lblIP05.Text = "192.168.999.999";
            this.lblIP05.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // pnlPC04
            // 
            this.pnlPC04.BackColor = System.Drawing.Color.LightGray;
            this.pnlPC04.Controls.Add(this.pnlPCsub04);
            this.pnlPC04.Location = new System.Drawing.Point(528, 39);
            this.pnlPC04.Name = "pnlPC04";
            this.pnlPC04.Size = new System.Drawing.Size(171, 240);
            this.pnlPC04.TabIndex = 41;
            // 
            // pnlPCsub04
            // 
            this.pnlPCsub04.BackColor = System.Drawing.SystemColors.Control;
            this.pnlPCsub04.Controls.Add(this.lblUpdated04);
            this.pnlPCsub04.Controls.Add(this.chkPC04);
            this.pnlPCsub04.Controls.Add(this.pnlPCbox04);
            this.pnlPCsub04.Location = new System.Drawing.Point(3, 3);
            this.pnlPCsub04.Name = "pnlPCsub04";
            this.pnlPCsub04.Size = new System.Drawing.Size(165, 234);
            this.pnlPCsub04.TabIndex = 1;
            // 
            // lblUpdated04
            // 
            this.lblUpdated04.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblUpdated04.ForeColor = System.Drawing.Color.DarkRed;
            this.lblUpdated04.Location = new System.Drawing.Point(3, 209);
            this.lblUpdated04.Name = "lblUpdated04";
            this.lblUpdated04.Size = new System.Drawing.Size(156, 22);
            this.lblUpdated04.TabIndex = 64;
            this.lblUpdated04.Text = "更新済";
            this.lblUpdated04.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // chkPC04
            // 
            this.chkPC04.AutoSize = true;
            this.chkPC04.Checked = true;
            this.chkPC04.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkPC04.ForeColor = System.Drawing.Color.DarkBlue;
            this.chkPC04.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.chkPC04.ImageKey = "ICS client.ico";
            this.chkPC04.Location = new System.Drawing.Point(74, 8);
            this.chkPC04.Name = "chkPC04";
            this.chkPC04.Size = new System.Drawing.Size(15, 14);
            this.chkPC04.TabIndex = 0;
            this.chkPC04.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.chkPC04.UseVisualStyleBackColor = true;
            this.chkPC04.CheckedChanged += new System.EventHandler(this.chkPC01_CheckedChanged);
            // 
            // pnlPCbox04
            // 
            this.pnlPCbox04.BackColor = System.Drawing.SystemColors.Control;
            this.pnlPCbox04.Controls.Add(this.label18);
            this.pnlPCbox04.Controls.Add(this.label20);
            this.pnlPCbox04.Controls.Add(this.txtPassword04);
            this.pnlPCbox04.Controls.Add(this.txtUser04);
            this.pnlPCbox04.Controls.Add(this.lblProductName04);
            this.pnlPCbox04.Controls.Add(this.lblPC04);
            this.pnlPCbox04.Controls.Add(this.txtDrsDir04);
            this.pnlPCbox04.Controls.Add(this.btnDrsDir04);
            this.pnlPCbox04.Controls.Add(this.pbPCfalse04);
            this.pnlPCbox04.Controls.Add(this.pbPC04);
            this.pnlPCbox04.Controls.Add(this.lblIP04);
            this.pnlPCbox04.Location = new System.Drawing.Point(3, 31);
            this.pnlPCbox04.Name = "pnlPCbox04";
            this.pnlPCbox04.Size = new System.Drawing.Size(159, 175);
            this.pnlPCbox04.TabIndex = 2;
            // 
            // label18
            // 
            this.label18.AutoEllipsis = true;
            this.label18.AutoSize = true;
            this.label18.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label18.Location = new System.Drawing.Point(5, 130);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(81, 14);
            this.label18.TabIndex = 84;
            this.label18.Text = "ユーザ/パスワード";
            this.label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // label20
            // 
            this.label20.AutoEllipsis = true;
            this.label20.AutoSize = true;
            this.label20.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label20.Location = new System.Drawing.Point(89, 152);
            this.label20.Name = "label20";
            this.label20.Size = new System.Drawing.Size(12, 14);
            this.label20.TabIndex = 83;
            this.label20.Text = "/";
            this.label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // txtPassword04
            // 
            this.txtPassword04.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtPassword04.Location = new System.Drawing.Point(105, 148);
            this.txtPassword04.Name = "txtPassword04";
            this.txtPassword04.PasswordChar = '*';
            this.txtPassword04.Size = new System.Drawing.Size(51, 24);
            this.txtPassword04.TabIndex = 3;
            this.txtPassword04.Text = "<password>";
            this.txtPassword04.Enter += new System.EventHandler(this.Control_Enter);
            this.txtPassword04.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // txtUser04
            // 
            this.txtUser04.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtUser04.Location = new System.Drawing.Point(4, 148);
            this.txtUser04.Name = "txtUser04";
            this.txtUser04.Size = new System.Drawing.Size(82, 24);
            this.txtUser04.TabIndex = 2;
            this.txtUser04.Text = "administrator";
            this.txtUser04.Enter += new System.EventHandler(this.Control_Enter);
            this.txtUser04.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // lblProductName04
            // 
            this.lblProductName04.AutoEllipsis = true;
            this.lblProductName04.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblProductName04.Location = new System.Drawing.Point(3, 56);
            this.lblProductName04.Name = "lblProductName04";
            this.lblProductName04.Size = new System.Drawing.Size(153, 18);
            this.lblProductName04.TabIndex = 69;
            this.lblProductName04.Text = "windows10 pro 64bit";
            this.lblProductName04.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblPC04
            // 
            this.lblPC04.AutoEllipsis = true;
            this.lblPC04.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblPC04.ForeColor = System.Drawing.Color.DarkBlue;
            this.lblPC04.Location = new System.Drawing.Point(3, 33);
            this.lblPC04.Name = "lblPC04";
            this.lblPC04.Size = new System.Drawing.Size(153, 22);
            this.lblPC04.TabIndex = 65;
            this.lblPC04.Text = "コンピュータ名";
            this.lblPC04.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // txtDrsDir04
            // 
            this.txtDrsDir04.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtDrsDir04.Location = new System.Drawing.Point(31, 100);
            this.txtDrsDir04.Name = "txtDrsDir04";
            this.txtDrsDir04.Size = new System.Drawing.Size(125, 24);
            this.txtDrsDir04.TabIndex = 1;
            this.txtDrsDir04.Text = "\\\\drsserver.example\\drs";
            this.txtDrsDir04.Enter += new System.EventHandler(this.Control_Enter);
            this.txtDrsDir04.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // btnDrsDir04
            // 
            this.btnDrsDir04.AutoEllipsis = true;
            this.btnDrsDir04.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnDrsDir04.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnDrsDir04.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDrsDir04.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDrsDir04.ImageKey = "sharedocuments.ico";
            this.btnDrsDir04.ImageList = this.ImageList1;
            this.btnDrsDir04.Location = new System.Drawing.Point(3, 100);
            this.btnDrsDir04.Name = "btnDrsDir04";
            this.btnDrsDir04.Size = new System.Drawing.Size(25, 25);
            this.btnDrsDir04.TabIndex = 62;
            this.btnDrsDir04.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDrsDir04.UseVisualStyleBackColor = true;
            this.btnDrsDir04.Click += new System.EventHandler(this.btnDrsDir01_Click);
            // 
            // pbPCfalse04
            // 
            this.pbPCfalse04.Image = ((System.Drawing.Image)(resources.GetObject("pbPCfalse04.Image")));
            this.pbPCfalse04.Location = new System.Drawing.Point(66, 3);
            this.pbPCfalse04.Name = "pbPCfalse04";
            this.pbPCfalse04.Size = new System.Drawing.Size(24, 24);
            this.pbPCfalse04.TabIndex = 66;
            this.pbPCfalse04.TabStop = false;
            // 
            // pbPC04
            // 
            this.pbPC04.Image = ((System.Drawing.Image)(resources.GetObject("pbPC04.Image")));
            this.pbPC04.Location = new System.Drawing.Point(66, 4);
            this.pbPC04.Name = "pbPC04";
            this.pbPC04.Size = new System.Drawing.Size(24, 24);
            this.pbPC04.TabIndex = 67;
            this.pbPC04.TabStop = false;
            this.pbPC04.DoubleClick += new System.EventHandler(this.pbPC01_DoubleClick);
            // 
            // lblIP04
            // 
            this.lblIP04.Font = new System.Drawing.Font("Meiryo UI", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblIP04.Location = new System.Drawing.Point(3, 77);
            this.lblIP04.Name = "lblIP04";
            this.lblIP04.Size = new System.Drawing.Size(153, 20);
            this.lblIP04.TabIndex = 63;
            this.lblIP04.Text = "192.168.999.999";
            this.lblIP04.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // pnlPC03
            // 
            this.pnlPC03.BackColor = System.Drawing.Color.LightGray;
            this.pnlPC03.Controls.Add(this.pnlPCsub03);
            this.pnlPC03.Location = new System.Drawing.Point(354, 39);
            this.pnlPC03.Name = "pnlPC03";
            this.pnlPC03.Size = new System.Drawing.Size(171, 240);
            this.pnlPC03.TabIndex = 40;
            // 
            // pnlPCsub03
            // 
            this.pnlPCsub03.BackColor = System.Drawing.SystemColors.Control;
            this.pnlPCsub03.Controls.Add(this.lblUpdated03);
            this.pnlPCsub03.Controls.Add(this.chkPC03);
            this.pnlPCsub03.Controls.Add(this.pnlPCbox03);
            this.pnlPCsub03.Location = new System.Drawing.Point(3, 3);
            this.pnlPCsub03.Name = "pnlPCsub03";
            this.pnlPCsub03.Size = new System.Drawing.Size(165, 234);
            this.pnlPCsub03.TabIndex = 1;
            // 
            // lblUpdated03
            // 
            this.lblUpdated03.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblUpdated03.ForeColor = System.Drawing.Color.DarkRed;
            this.lblUpdated03.Location = new System.Drawing.Point(3, 209);
            this.lblUpdated03.Name = "lblUpdated03";
            this.lblUpdated03.Size = new System.Drawing.Size(156, 22);
            this.lblUpdated03.TabIndex = 64;
            this.lblUpdated03.Text = "更新済";
            this.lblUpdated03.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // chkPC03
            // 
            this.chkPC03.AutoSize = true;
            this.chkPC03.Checked = true;
            this.chkPC03.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkPC03.ForeColor = System.Drawing.Color.DarkBlue;
            this.chkPC03.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.chkPC03.ImageKey = "ICS client.ico";
            this.chkPC03.Location = new System.Drawing.Point(74, 8);
            this.chkPC03.Name = "chkPC03";
            this.chkPC03.Size = new System.Drawing.Size(15, 14);
            this.chkPC03.TabIndex = 0;
            this.chkPC03.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.chkPC03.UseVisualStyleBackColor = true;
            this.chkPC03.CheckedChanged += new System.EventHandler(this.chkPC01_CheckedChanged);
            // 
            // pnlPCbox03
            // 
            this.pnlPCbox03.BackColor = System.Drawing.SystemColors.Control;
            this.pnlPCbox03.Controls.Add(this.label16);
            this.pnlPCbox03.Controls.Add(this.label17);
            this.pnlPCbox03.Controls.Add(this.txtPassword03);
            this.pnlPCbox03.Controls.Add(this.txtUser03);
            this.pnlPCbox03.Controls.Add(this.lblProductName03);
            this.pnlPCbox03.Controls.Add(this.lblPC03);
            this.pnlPCbox03.Controls.Add(this.txtDrsDir03);
            this.pnlPCbox03.Controls.Add(this.btnDrsDir03);
            this.pnlPCbox03.Controls.Add(this.pbPCfalse03);
            this.pnlPCbox03.Controls.Add(this.pbPC03);
            this.pnlPCbox03.Controls.Add(this.lblIP03);
            this.pnlPCbox03.Location = new System.Drawing.Point(3, 31);
            this.pnlPCbox03.Name = "pnlPCbox03";
            this.pnlPCbox03.Size = new System.Drawing.Size(159, 175);
            this.pnlPCbox03.TabIndex = 2;
            // 
            // label16
            // 
            this.label16.AutoEllipsis = true;
            this.label16.AutoSize = true;
            this.label16.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label16.Location = new System.Drawing.Point(5, 130);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(81, 14);
            this.label16.TabIndex = 80;
            this.label16.Text = "ユーザ/パスワード";
            this.label16.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // label17
            // 
            this.label17.AutoEllipsis = true;
            this.label17.AutoSize = true;
            this.label17.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label17.Location = new System.Drawing.Point(89, 152);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(12, 14);
            this.label17.TabIndex = 79;
            this.label17.Text = "/";
            this.label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // txtPassword03
            // 
            this.txtPassword03.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtPassword03.Location = new System.Drawing.Point(105, 148);
            this.txtPassword03.Name = "txtPassword03";
            this.txtPassword03.PasswordChar = '*';
            this.txtPassword03.Size = new System.Drawing.Size(51, 24);
            this.txtPassword03.TabIndex = 3;
            this.txtPassword03.Text = "<password>";
            this.txtPassword03.Enter += new System.EventHandler(this.Control_Enter);
            this.txtPassword03.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // txtUser03
            // 
            this.txtUser03.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtUser03.Location = new System.Drawing.Point(4, 148);
            this.txtUser03.Name = "txtUser03";
            this.txtUser03.Size = new System.Drawing.Size(82, 24);
            this.txtUser03.TabIndex = 2;
            this.txtUser03.Text = "administrator";
            this.txtUser03.Enter += new System.EventHandler(this.Control_Enter);
            this.txtUser03.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // lblProductName03
            // 
            this.lblProductName03.AutoEllipsis = true;
            this.lblProductName03.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblProductName03.Location = new System.Drawing.Point(3, 56);
            this.lblProductName03.Name = "lblProductName03";
            this.lblProductName03.Size = new System.Drawing.Size(153, 18);
            this.lblProductName03.TabIndex = 69;
            this.lblProductName03.Text = "windows10 pro 64bit";
            this.lblProductName03.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblPC03
            // 
            this.lblPC03.AutoEllipsis = true;
            this.lblPC03.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblPC03.ForeColor = System.Drawing.Color.DarkBlue;
            this.lblPC03.Location = new System.Drawing.Point(3, 33);
            this.lblPC03.Name = "lblPC03";
            this.lblPC03.Size = new System.Drawing.Size(153, 22);
            this.lblPC03.TabIndex = 65;
            this.lblPC03.Text = "コンピュータ名";
            this.lblPC03.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // txtDrsDir03
            // 
            this.txtDrsDir03.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtDrsDir03.Location = new System.Drawing.Point(31, 100);
            this.txtDrsDir03.Name = "txtDrsDir03";
            this.txtDrsDir03.Size = new System.Drawing.Size(125, 24);
            this.txtDrsDir03.TabIndex = 1;
            this.txtDrsDir03.Text = "\\\\drsserver.example\\drs";
            this.txtDrsDir03.Enter += new System.EventHandler(this.Control_Enter);
            this.txtDrsDir03.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // btnDrsDir03
            // 
            this.btnDrsDir03.AutoEllipsis = true;
            this.btnDrsDir03.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnDrsDir03.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnDrsDir03.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDrsDir03.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDrsDir03.ImageKey = "sharedocuments.ico";
            this.btnDrsDir03.ImageList = this.ImageList1;
            this.btnDrsDir03.Location = new System.Drawing.Point(3, 100);
            this.btnDrsDir03.Name = "btnDrsDir03";
            this.btnDrsDir03.Size = new System.Drawing.Size(25, 25);
            this.btnDrsDir03.TabIndex = 62;
            this.btnDrsDir03.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDrsDir03.UseVisualStyleBackColor = true;
            this.btnDrsDir03.Click += new System.EventHandler(this.btnDrsDir01_Click);
            // 
            // pbPCfalse03
            // 
            this.pbPCfalse03.Image = ((System.Drawing.Image)(resources.GetObject("pbPCfalse03.Image")));
            this.pbPCfalse03.Location = new System.Drawing.Point(66, 3);
            this.pbPCfalse03.Name = "pbPCfalse03";
            this.pbPCfalse03.Size = new System.Drawing.Size(24, 24);
            this.pbPCfalse03.TabIndex = 66;
            this.pbPCfalse03.TabStop = false;
            // 
            // pbPC03
            // 
            this.pbPC03.Image = ((System.Drawing.Image)(resources.GetObject("pbPC03.Image")));
            this.pbPC03.Location = new System.Drawing.Point(66, 4);
            this.pbPC03.Name = "pbPC03";
            this.pbPC03.Size = new System.Drawing.Size(24, 24);
            this.pbPC03.TabIndex = 67;
            this.pbPC03.TabStop = false;
            this.pbPC03.DoubleClick += new System.EventHandler(this.pbPC01_DoubleClick);
            // 
            // lblIP03
            // 
            this.lblIP03.Font = new System.Drawing.Font("Meiryo UI", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblIP03.Location = new System.Drawing.Point(3, 77);
            this.lblIP03.Name = "lblIP03";
            this.lblIP03.Size = new System.Drawing.Size(153, 20);
            this.lblIP03.TabIndex = 63;
            this.lblIP03.Text = "192.168.999.999";
            this.lblIP03.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // pnlPC02
            // 
            this.pnlPC02.BackColor = System.Drawing.Color.LightGray;
            this.pnlPC02.Controls.Add(this.pnlPCsub02);
            this.pnlPC02.Location = new System.Drawing.Point(180, 39);
            this.pnlPC02.Name = "pnlPC02";
            this.pnlPC02.Size = new System.Drawing.Size(171, 240);
            this.pnlPC02.TabIndex = 39;
            // 
            // pnlPCsub02
            // 
            this.pnlPCsub02.BackColor = System.Drawing.SystemColors.Control;
            this.pnlPCsub02.Controls.Add(this.lblUpdated02);
            this.pnlPCsub02.Controls.Add(this.chkPC02);
            this.pnlPCsub02.Controls.Add(this.pnlPCbox02);
            this.pnlPCsub02.Location = new System.Drawing.Point(3, 3);
            this.pnlPCsub02.Name = "pnlPCsub02";
            this.pnlPCsub02.Size = new System.Drawing.Size(165, 234);
            this.pnlPCsub02.TabIndex = 1;
            // 
            // lblUpdated02
            // 
            this.lblUpdated02.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblUpdated02.ForeColor = System.Drawing.Color.DarkRed;
            this.lblUpdated02.Location = new System.Drawing.Point(3, 209);
            this.lblUpdated02.Name = "lblUpdated02";
            this.lblUpdated02.Size = new System.Drawing.Size(156, 22);
            this.lblUpdated02.TabIndex = 64;
            this.lblUpdated02.Text = "更新済";
            this.lblUpdated02.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // chkPC02
            // 
            this.chkPC02.AutoSize = true;
            this.chkPC02.Checked = true;
            this.chkPC02.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkPC02.ForeColor = System.Drawing.Color.DarkBlue;
            this.chkPC02.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.chkPC02.ImageKey = "ICS client.ico";
            this.chkPC02.Location = new System.Drawing.Point(74, 8);
            this.chkPC02.Name = "chkPC02";
            this.chkPC02.Size = new System.Drawing.Size(15, 14);
            this.chkPC02.TabIndex = 0;
            this.chkPC02.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.chkPC02.UseVisualStyleBackColor = true;
            this.chkPC02.CheckedChanged += new System.EventHandler(this.chkPC01_CheckedChanged);
            // 
            // pnlPCbox02
            // 
            this.pnlPCbox02.BackColor = System.Drawing.SystemColors.Control;
            this.pnlPCbox02.Controls.Add(this.label13);
            this.pnlPCbox02.Controls.Add(this.lblProductName02);
            this.pnlPCbox02.Controls.Add(this.lblPC02);
            this.pnlPCbox02.Controls.Add(this.label14);
            this.pnlPCbox02.Controls.Add(this.txtDrsDir02);
            this.pnlPCbox02.Controls.Add(this.btnDrsDir02);
            this.pnlPCbox02.Controls.Add(this.txtPassword02);
            this.pnlPCbox02.Controls.Add(this.txtUser02);
            this.pnlPCbox02.Controls.Add(this.pbPCfalse02);
            this.pnlPCbox02.Controls.Add(this.pbPC02);
            this.pnlPCbox02.Controls.Add(this.lblIP02);
            this.pnlPCbox02.Location = new System.Drawing.Point(3, 31);
            this.pnlPCbox02.Name = "pnlPCbox02";
            this.pnlPCbox02.Size = new System.Drawing.Size(159, 175);
            this.pnlPCbox02.TabIndex = 2;
            // 
            // label13
            // 
            this.label13.AutoEllipsis = true;
            this.label13.AutoSize = true;
            this.label13.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label13.Location = new System.Drawing.Point(5, 130);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(81, 14);
            this.label13.TabIndex = 76;
            this.label13.Text = "ユーザ/パスワード";
            this.label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblProductName02
            // 
            this.lblProductName02.AutoEllipsis = true;
            this.lblProductName02.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblProductName02.Location = new System.Drawing.Point(3, 56);
            this.lblProductName02.Name = "lblProductName02";
            this.lblProductName02.Size = new System.Drawing.Size(153, 18);
            this.lblProductName02.TabIndex = 69;
            this.lblProductName02.Text = "windows10 pro 64bit";
            this.lblProductName02.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblPC02
            // 
            this.lblPC02.AutoEllipsis = true;
            this.lblPC02.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblPC02.ForeColor = System.Drawing.Color.DarkBlue;
            this.lblPC02.Location = new System.Drawing.Point(3, 33);
            this.lblPC02.Name = "lblPC02";
            this.lblPC02.Size = new System.Drawing.Size(153, 22);
            this.lblPC02.TabIndex = 65;
            this.lblPC02.Text = "コンピュータ名";
            this.lblPC02.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // label14
            // 
            this.label14.AutoEllipsis = true;
            this.label14.AutoSize = true;
            this.label14.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label14.Location = new System.Drawing.Point(89, 152);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(12, 14);
            this.label14.TabIndex = 75;
            this.label14.Text = "/";
            this.label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // txtDrsDir02
            // 
            this.txtDrsDir02.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtDrsDir02.Location = new System.Drawing.Point(31, 100);
            this.txtDrsDir02.Name = "txtDrsDir02";
            this.txtDrsDir02.Size = new System.Drawing.Size(125, 24);
            this.txtDrsDir02.TabIndex = 1;
            this.txtDrsDir02.Text = "\\\\drsserver.example\\drs";
            this.txtDrsDir02.Enter += new System.EventHandler(this.Control_Enter);
            this.txtDrsDir02.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // btnDrsDir02
            // 
            this.btnDrsDir02.AutoEllipsis = true;
            this.btnDrsDir02.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnDrsDir02.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnDrsDir02.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDrsDir02.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDrsDir02.ImageKey = "sharedocuments.ico";
            this.btnDrsDir02.ImageList = this.ImageList1;
            this.btnDrsDir02.Location = new System.Drawing.Point(3, 100);
            this.btnDrsDir02.Name = "btnDrsDir02";
            this.btnDrsDir02.Size = new System.Drawing.Size(25, 23);
            this.btnDrsDir02.TabIndex = 62;
            this.btnDrsDir02.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDrsDir02.UseVisualStyleBackColor = true;
            this.btnDrsDir02.Click += new System.EventHandler(this.btnDrsDir01_Click);
            // 
            // txtPassword02
            // 
            this.txtPassword02.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtPassword02.Location = new System.Drawing.Point(105, 148);
            this.txtPassword02.Name = "txtPassword02";
            this.txtPassword02.PasswordChar = '*';
            this.txtPassword02.Size = new System.Drawing.Size(51, 24);
            this.txtPassword02.TabIndex = 3;
            this.txtPassword02.Text = "<password>";
            this.txtPassword02.Enter += new System.EventHandler(this.Control_Enter);
            this.txtPassword02.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // txtUser02
            // 
            this.txtUser02.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtUser02.Location = new System.Drawing.Point(4, 148);
            this.txtUser02.Name = "txtUser02";
            this.txtUser02.Size = new System.Drawing.Size(82, 24);
            this.txtUser02.TabIndex = 2;
            this.txtUser02.Text = "administrator";
            this.txtUser02.Enter += new System.EventHandler(this.Control_Enter);
            this.txtUser02.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // pbPCfalse02
            // 
            this.pbPCfalse02.Image = ((System.Drawing.Image)(resources.GetObject("pbPCfalse02.Image")));
            this.pbPCfalse02.Location = new System.Drawing.Point(66, 3);
            this.pbPCfalse02.Name = "pbPCfalse02";
            this.pbPCfalse02.Size = new System.Drawing.Size(24, 24);
            this.pbPCfalse02.TabIndex = 66;
            this.pbPCfalse02.TabStop = false;
            // 
            // pbPC02
            // 
            this.pbPC02.Image = ((System.Drawing.Image)(resources.GetObject("pbPC02.Image")));
            this.pbPC02.Location = new System.Drawing.Point(66, 4);
            this.pbPC02.Name = "pbPC02";
            this.pbPC02.Size = new System.Drawing.Size(24, 24);
            this.pbPC02.TabIndex = 67;
            this.pbPC02.TabStop = false;
            this.pbPC02.DoubleClick += new System.EventHandler(this.pbPC01_DoubleClick);
            // 
            // lblIP02
            // 
            this.lblIP02.Font = new System.Drawing.Font("Meiryo UI", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblIP02.Location = new System.Drawing.Point(3, 77);
            this.lblIP02.Name = "lblIP02";
            this.lblIP02.Size = new System.Drawing.Size(153, 20);
            this.lblIP02.TabIndex = 63;
            this.lblIP02.Text = "192.168.999.999";
            this.lblIP02.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // pnlPC01
            // 
            this.pnlPC01.BackColor = System.Drawing.Color.LightGray;
            this.pnlPC01.Controls.Add(this.pnlPCsub01);
            this.pnlPC01.Location = new System.Drawing.Point(6, 39);
            this.pnlPC01.Name = "pnlPC01";
            this.pnlPC01.Size = new System.Drawing.Size(171, 240);
            this.pnlPC01.TabIndex = 38;
            // 
            // pnlPCsub01
            // 
            this.pnlPCsub01.BackColor = System.Drawing.SystemColors.Control;
            this.pnlPCsub01.Controls.Add(this.lblUpdated01);
            this.pnlPCsub01.Controls.Add(this.chkPC01);
            this.pnlPCsub01.Controls.Add(this.pnlPCbox01);
            this.pnlPCsub01.Location = new System.Drawing.Point(3, 3);
            this.pnlPCsub01.Name = "pnlPCsub01";
            this.pnlPCsub01.Size = new System.Drawing.Size(165, 234);
            this.pnlPCsub01.TabIndex = 1;
            // 
            // lblUpdated01
            // 
            this.lblUpdated01.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblUpdated01.ForeColor = System.Drawing.Color.DarkRed;
            this.lblUpdated01.Location = new System.Drawing.Point(3, 209);
            this.lblUpdated01.Name = "lblUpdated01";
            this.lblUpdated01.Size = new System.Drawing.Size(156, 22);
            this.lblUpdated01.TabIndex = 64;
            this.lblUpdated01.Text = "更新済";
            this.lblUpdated01.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // chkPC01
            // 
            this.chkPC01.AutoSize = true;
            this.chkPC01.Checked = true;
            this.chkPC01.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkPC01.ForeColor = System.Drawing.Color.DarkBlue;
            this.chkPC01.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.chkPC01.ImageKey = "ICS client.ico";
            this.chkPC01.Location = new System.Drawing.Point(74, 8);
            this.chkPC01.Name = "chkPC01";
            this.chkPC01.Size = new System.Drawing.Size(15, 14);
            this.chkPC01.TabIndex = 0;
            this.chkPC01.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.chkPC01.UseVisualStyleBackColor = true;
            this.chkPC01.CheckedChanged += new System.EventHandler(this.chkPC01_CheckedChanged);
            // 
            // pnlPCbox01
            // 
            this.pnlPCbox01.BackColor = System.Drawing.SystemColors.Control;
            this.pnlPCbox01.Controls.Add(this.label12);
            this.pnlPCbox01.Controls.Add(this.label9);
            this.pnlPCbox01.Controls.Add(this.txtPassword01);
            this.pnlPCbox01.Controls.Add(this.txtUser01);
            this.pnlPCbox01.Controls.Add(this.lblProductName01);
            this.pnlPCbox01.Controls.Add(this.lblPC01);
            this.pnlPCbox01.Controls.Add(this.txtDrsDir01);
            this.pnlPCbox01.Controls.Add(this.btnDrsDir01);
            this.pnlPCbox01.Controls.Add(this.pbPCfalse01);
            this.pnlPCbox01.Controls.Add(this.pbPC01);
            this.pnlPCbox01.Controls.Add(this.lblIP01);
            this.pnlPCbox01.Location = new System.Drawing.Point(3, 31);
            this.pnlPCbox01.Name = "pnlPCbox01";
            this.pnlPCbox01.Size = new System.Drawing.Size(159, 175);
            this.pnlPCbox01.TabIndex = 2;
            // 
            // label12
            // 
            this.label12.AutoEllipsis = true;
            this.label12.AutoSize = true;
            this.label12.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label12.Location = new System.Drawing.Point(5, 130);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(81, 14);
            this.label12.TabIndex = 72;
            this.label12.Text = "ユーザ/パスワード";
            this.label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // label9
            // 
            this.label9.AutoEllipsis = true;
            this.label9.AutoSize = true;
            this.label9.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label9.Location = new System.Drawing.Point(89, 152);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(12, 14);
            this.label9.TabIndex = 71;
            this.label9.Text = "/";
            this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // txtPassword01
            // 
            this.txtPassword01.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtPassword01.Location = new System.Drawing.Point(105, 148);
            this.txtPassword01.Name = "txtPassword01";
            this.txtPassword01.PasswordChar = '*';
            this.txtPassword01.Size = new System.Drawing.Size(51, 24);
            this.txtPassword01.TabIndex = 3;
            this.txtPassword01.Text = "<password>";
            this.txtPassword01.Enter += new System.EventHandler(this.Control_Enter);
            this.txtPassword01.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // txtUser01
            // 
            this.txtUser01.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtUser01.Location = new System.Drawing.Point(4, 148);
            this.txtUser01.Name = "txtUser01";
            this.txtUser01.Size = new System.Drawing.Size(82, 24);
            this.txtUser01.TabIndex = 2;
            this.txtUser01.Text = "administrator";
            this.txtUser01.Enter += new System.EventHandler(this.Control_Enter);
            this.txtUser01.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // lblProductName01
            // 
            this.lblProductName01.AutoEllipsis = true;
            this.lblProductName01.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblProductName01.Location = new System.Drawing.Point(3, 56);
            this.lblProductName01.Name = "lblProductName01";
            this.lblProductName01.Size = new System.Drawing.Size(153, 18);
            this.lblProductName01.TabIndex = 68;
            this.lblProductName01.Text = "windows10 pro 64bit";
            this.lblProductName01.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblPC01
            // 
            this.lblPC01.AutoEllipsis = true;
            this.lblPC01.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblPC01.ForeColor = System.Drawing.Color.DarkBlue;
            this.lblPC01.Location = new System.Drawing.Point(3, 33);
            this.lblPC01.Name = "lblPC01";
            this.lblPC01.Size = new System.Drawing.Size(153, 22);
            this.lblPC01.TabIndex = 65;
            this.lblPC01.Text = "コンピュータ名";
            this.lblPC01.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // txtDrsDir01
            // 
            this.txtDrsDir01.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtDrsDir01.Location = new System.Drawing.Point(31, 100);
            this.txtDrsDir01.Name = "txtDrsDir01";
            this.txtDrsDir01.Size = new System.Drawing.Size(125, 24);
            this.txtDrsDir01.TabIndex = 1;
            this.txtDrsDir01.Text = "\\\\drsserver.example\\drs";
            this.txtDrsDir01.Enter += new System.EventHandler(this.Control_Enter);
            this.txtDrsDir01.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // btnDrsDir01
            // 
            this.btnDrsDir01.AutoEllipsis = true;
            this.btnDrsDir01.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnDrsDir01.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnDrsDir01.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDrsDir01.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDrsDir01.ImageKey = "sharedocuments.ico";
            this.btnDrsDir01.ImageList = this.ImageList1;
            this.btnDrsDir01.Location = new System.Drawing.Point(3, 100);
            this.btnDrsDir01.Name = "btnDrsDir01";
            this.btnDrsDir01.Size = new System.Drawing.Size(25, 24);
            this.btnDrsDir01.TabIndex = 62;
            this.btnDrsDir01.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDrsDir01.UseVisualStyleBackColor = true;
            this.btnDrsDir01.Click += new System.EventHandler(this.btnDrsDir01_Click);
            // 
            // pbPCfalse01
            // 
            this.pbPCfalse01.Image = ((System.Drawing.Image)(resources.GetObject("pbPCfalse01.Image")));
            this.pbPCfalse01.Location = new System.Drawing.Point(66, 3);
            this.pbPCfalse01.Name = "pbPCfalse01";
            this.pbPCfalse01.Size = new System.Drawing.Size(24, 24);
            this.pbPCfalse01.TabIndex = 66;
            this.pbPCfalse01.TabStop = false;
            // 
            // pbPC01
            // 
            this.pbPC01.Image = ((System.Drawing.Image)(resources.GetObject("pbPC01.Image")));
            this.pbPC01.Location = new System.Drawing.Point(66, 4);
            this.pbPC01.Name = "pbPC01";
            this.pbPC01.Size = new System.Drawing.Size(24, 24);
            this.pbPC01.TabIndex = 67;
            this.pbPC01.TabStop = false;
            this.pbPC01.DoubleClick += new System.EventHandler(this.pbPC01_DoubleClick);
            // 
            // lblIP01
            // 
            this.lblIP01.Font = new System.Drawing.Font("Meiryo UI", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblIP01.Location = new System.Drawing.Point(3, 77);
            this.lblIP01.Name = "lblIP01";
            this.lblIP01.Size = new System.Drawing.Size(153, 20);
            this.lblIP01.TabIndex = 63;
            this.lblIP01.Text = "192.168.999.999";
            this.lblIP01.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // chkShutDown
            // 
            this.chkShutDown.AutoSize = true;
            this.chkShutDown.ForeColor = System.Drawing.SystemColors.WindowText;
            this.chkShutDown.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.chkShutDown.ImageKey = "ICS client.ico";
            this.chkShutDown.Location = new System.Drawing.Point(468, 9);
            this.chkShutDown.Name = "chkShutDown";
            this.chkShutDown.Size = new System.Drawing.Size(168, 24);
            this.chkShutDown.TabIndex = 37;
            this.chkShutDown.Text = "各端末を更新完了後";
            this.chkShutDown.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.chkShutDown.UseVisualStyleBackColor = true;
            this.chkShutDown.CheckedChanged += new System.EventHandler(this.chkShutDown_CheckedChanged);
            // 
            // pnlShutdown
            // 
            this.pnlShutdown.Controls.Add(this.Label5);
            this.pnlShutdown.Controls.Add(this.cboShutDown);
            this.pnlShutdown.Controls.Add(this.label6);
            this.pnlShutdown.Controls.Add(this.txtShutdownTime);
            this.pnlShutdown.Location = new System.Drawing.Point(642, 5);
            this.pnlShutdown.Name = "pnlShutdown";
            this.pnlShutdown.Size = new System.Drawing.Size(230, 31);
            this.pnlShutdown.TabIndex = 36;
            // 
            // Label5
            // 
            this.Label5.AutoSize = true;
            this.Label5.Font = new System.Drawing.Font("メイリオ", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.Label5.Location = new System.Drawing.Point(192, 7);
            this.Label5.Name = "Label5";
            this.Label5.Size = new System.Drawing.Size(32, 18);
            this.Label5.TabIndex = 40;
            this.Label5.Text = "する";
            // 
            // cboShutDown
            // 
            this.cboShutDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboShutDown.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.cboShutDown.FormattingEnabled = true;
            this.cboShutDown.ItemHeight = 17;
            this.cboShutDown.Location = new System.Drawing.Point(85, 3);
            this.cboShutDown.Name = "cboShutDown";
            this.cboShutDown.Size = new System.Drawing.Size(103, 25);
            this.cboShutDown.TabIndex = 39;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Font = new System.Drawing.Font("メイリオ", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label6.Location = new System.Drawing.Point(40, 7);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(44, 18);
            this.label6.TabIndex = 38;
            this.label6.Text = "秒後に";
            // 
            // txtShutdownTime
            // 
            this.txtShutdownTime.Font = new System.Drawing.Font("メイリオ", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtShutdownTime.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtShutdownTime.Location = new System.Drawing.Point(4, 3);
            this.txtShutdownTime.Name = "txtShutdownTime";
            this.txtShutdownTime.Size = new System.Drawing.Size(30, 25);
            this.txtShutdownTime.TabIndex = 37;
            this.txtShutdownTime.Text = "180";
            this.txtShutdownTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtShutdownTime.Enter += new System.EventHandler(this.Control_Enter);
            this.txtShutdownTime.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Font = new System.Drawing.Font("メイリオ", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label7.Location = new System.Drawing.Point(3, 11);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(248, 18);
            this.label7.TabIndex = 35;
            this.label7.Text = "↓更新するコンピュータを選択して下さい。";
            // 
            // vsb
            // 
            this.vsb.LargeChange = 1;
            this.vsb.Location = new System.Drawing.Point(874, 39);
            this.vsb.Maximum = 51;
            this.vsb.Minimum = 1;
            this.vsb.Name = "vsb";
            this.vsb.Size = new System.Drawing.Size(22, 240);
            this.vsb.TabIndex = 31;
            this.vsb.Value = 1;
            this.vsb.ValueChanged += new System.EventHandler(this.vsb_ValueChanged);
            // 
            // pnlNetworkMode
            // 
            this.pnlNetworkMode.Controls.Add(this.txtEndIP);
            this.pnlNetworkMode.Controls.Add(this.txtStartIP);
            this.pnlNetworkMode.Controls.Add(this.lblEndIP);
            this.pnlNetworkMode.Controls.Add(this.lblStartIP);
            this.pnlNetworkMode.Controls.Add(this.btnGetPCList);
            this.pnlNetworkMode.Location = new System.Drawing.Point(25, 123);
            this.pnlNetworkMode.Name = "pnlNetworkMode";
            this.pnlNetworkMode.Size = new System.Drawing.Size(466, 39);
            this.pnlNetworkMode.TabIndex = 145;
            // 
            // txtEndIP
            // 
            this.txtEndIP.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtEndIP.ForeColor = System.Drawing.Color.Blue;
            this.txtEndIP.Location = new System.Drawing.Point(190, 9);
            this.txtEndIP.Name = "txtEndIP";
            this.txtEndIP.Size = new System.Drawing.Size(30, 27);
            this.txtEndIP.TabIndex = 3;
            this.txtEndIP.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtEndIP.Enter += new System.EventHandler(this.Control_Enter);
            this.txtEndIP.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // txtStartIP
            // 
            this.txtStartIP.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtStartIP.ForeColor = System.Drawing.Color.Blue;
            this.txtStartIP.Location = new System.Drawing.Point(75, 9);
            this.txtStartIP.Name = "txtStartIP";
            this.txtStartIP.Size = new System.Drawing.Size(30, 27);
            this.txtStartIP.TabIndex = 2;
            this.txtStartIP.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtStartIP.Enter += new System.EventHandler(this.Control_Enter);
            this.txtStartIP.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // lblEndIP
            // 
            this.lblEndIP.AutoSize = true;
            this.lblEndIP.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblEndIP.ForeColor = System.Drawing.Color.Blue;
            this.lblEndIP.Location = new System.Drawing.Point(104, 17);
            this.lblEndIP.Name = "lblEndIP";
            this.lblEndIP.Size = new System.Drawing.Size(89, 17);
            this.lblEndIP.TabIndex = 36;
            this.lblEndIP.Text = "～ xxx.xxx.xxx.";
            this.lblEndIP.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblStartIP
            // 
            this.lblStartIP.AutoSize = true;
            this.lblStartIP.Font = new System.Drawing.Font("メイリオ", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblStartIP.ForeColor = System.Drawing.Color.Blue;
            this.lblStartIP.Location = new System.Drawing.Point(4, 17);
            this.lblStartIP.Name = "lblStartIP";
            this.lblStartIP.Size = new System.Drawing.Size(74, 17);
            this.lblStartIP.TabIndex = 35;
            this.lblStartIP.Text = "xxx.xxx.xxx.";
            this.lblStartIP.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // btnGetPCList
            // 
            this.btnGetPCList.BackColor = System.Drawing.Color.AliceBlue;
            this.btnGetPCList.FlatAppearance.BorderColor = System.Drawing.Color.Blue;
            this.btnGetPCList.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue;
            this.btnGetPCList.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnGetPCList.Font = new System.Drawing.Font("メイリオ", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnGetPCList.ForeColor = System.Drawing.Color.Black;
            this.btnGetPCList.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnGetPCList.ImageKey = "search.ico";
            this.btnGetPCList.ImageList = this.ImageList1;
            this.btnGetPCList.Location = new System.Drawing.Point(225, 6);
            this.btnGetPCList.Name = "btnGetPCList";
            this.btnGetPCList.Size = new System.Drawing.Size(235, 30);
            this.btnGetPCList.TabIndex = 4;
            this.btnGetPCList.Text = "ネットワークコンピュータ一覧を取得";
            this.btnGetPCList.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnGetPCList.UseVisualStyleBackColor = false;
            this.btnGetPCList.Click += new System.EventHandler(this.btnGetPCList_Click);
            // 
            // lblGetPCList
            // 
            this.lblGetPCList.AutoEllipsis = true;
            this.lblGetPCList.Font = new System.Drawing.Font("メイリオ", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblGetPCList.ForeColor = System.Drawing.Color.DarkBlue;
            this.lblGetPCList.Location = new System.Drawing.Point(542, 140);
            this.lblGetPCList.Name = "lblGetPCList";
            this.lblGetPCList.Size = new System.Drawing.Size(382, 17);
            this.lblGetPCList.TabIndex = 144;
            this.lblGetPCList.Text = "lblGetPCList";
            this.lblGetPCList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnAbortGetPCList
            // 
            this.btnAbortGetPCList.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnAbortGetPCList.Location = new System.Drawing.Point(493, 129);
            this.btnAbortGetPCList.Name = "btnAbortGetPCList";
            this.btnAbortGetPCList.Size = new System.Drawing.Size(47, 30);
            this.btnAbortGetPCList.TabIndex = 143;
            this.btnAbortGetPCList.Text = "中止";
            this.btnAbortGetPCList.UseVisualStyleBackColor = true;
            this.btnAbortGetPCList.Click += new System.EventHandler(this.btnAbortGetPCList_Click);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.BackColor = System.Drawing.Color.Transparent;
            this.label3.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label3.ForeColor = System.Drawing.Color.Black;
            this.label3.Location = new System.Drawing.Point(21, 17);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(472, 72);
            this.label3.TabIndex = 142;
            this.label3.Text = "クライアント更新\r\n各端末のDRSをSC環境に更新します。\r\n※BRAINS関連のプログラムはすべて終了しておいてください。";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // groupBox8
            // 
            this.groupBox8.Controls.Add(this.optModeLocal);
            this.groupBox8.Controls.Add(this.optModeNetwork);
            this.groupBox8.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.groupBox8.ForeColor = System.Drawing.SystemColors.ControlText;
            this.groupBox8.Location = new System.Drawing.Point(682, 26);
            this.groupBox8.Name = "groupBox8";
            this.groupBox8.Size = new System.Drawing.Size(242, 63);
            this.groupBox8.TabIndex = 141;
            this.groupBox8.TabStop = false;
            this.groupBox8.Text = "更新モード";
            // 
            // optModeLocal
            // 
            this.optModeLocal.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed;
            this.optModeLocal.FlatAppearance.CheckedBackColor = System.Drawing.Color.MistyRose;
            this.optModeLocal.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightYellow;
            this.optModeLocal.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.optModeLocal.ForeColor = System.Drawing.Color.Black;
            this.optModeLocal.Location = new System.Drawing.Point(117, 23);
            this.optModeLocal.Name = "optModeLocal";
            this.optModeLocal.Size = new System.Drawing.Size(113, 31);
            this.optModeLocal.TabIndex = 1;
            this.optModeLocal.Text = "この端末のみ";
            this.optModeLocal.UseVisualStyleBackColor = true;
            this.optModeLocal.CheckedChanged += new System.EventHandler(this.optModeNetwork_CheckedChanged);
            // 
            // optModeNetwork
            // 
            this.optModeNetwork.Checked = true;
            this.optModeNetwork.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed;
            this.optModeNetwork.FlatAppearance.CheckedBackColor = System.Drawing.Color.MistyRose;
            this.optModeNetwork.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightYellow;
            this.optModeNetwork.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.optModeNetwork.ForeColor = System.Drawing.Color.Black;
            this.optModeNetwork.Location = new System.Drawing.Point(17, 23);
            this.optModeNetwork.Name = "optModeNetwork";
            this.optModeNetwork.Size = new System.Drawing.Size(83, 31);
            this.optModeNetwork.TabIndex = 0;
            this.optModeNetwork.TabStop = true;
            this.optModeNetwork.Text = "一括";
            this.optModeNetwork.UseVisualStyleBackColor = true;
            this.optModeNetwork.CheckedChanged += new System.EventHandler(this.optModeNetwork_CheckedChanged);
            // 
            // btnPrev04
            // 
            this.btnPrev04.BackColor = System.Drawing.SystemColors.Control;
            this.btnPrev04.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnPrev04.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnPrev04.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnPrev04.ForeColor = System.Drawing.Color.Black;
            this.btnPrev04.Location = new System.Drawing.Point(551, 487);
            this.btnPrev04.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnPrev04.Name = "btnPrev04";
            this.btnPrev04.Size = new System.Drawing.Size(117, 38);
            this.btnPrev04.TabIndex = 137;
            this.btnPrev04.Text = "戻る";
            this.btnPrev04.UseVisualStyleBackColor = false;
            this.btnPrev04.Click += new System.EventHandler(this.btnPrev04_Click);
            // 
            // btnEnd04
            // 
            this.btnEnd04.BackColor = System.Drawing.SystemColors.Control;
            this.btnEnd04.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray;
            this.btnEnd04.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnEnd04.ForeColor = System.Drawing.Color.Black;
            this.btnEnd04.Location = new System.Drawing.Point(807, 487);
            this.btnEnd04.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnEnd04.Name = "btnEnd04";
            this.btnEnd04.Size = new System.Drawing.Size(117, 38);
            this.btnEnd04.TabIndex = 138;
            this.btnEnd04.Text = "終了";
            this.btnEnd04.UseVisualStyleBackColor = false;
            this.btnEnd04.Click += new System.EventHandler(this.btnEnd01_Click);
            // 
            // groupBox7
            // 
            this.groupBox7.Location = new System.Drawing.Point(170, 479);
            this.groupBox7.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBox7.Name = "groupBox7";
            this.groupBox7.Padding = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBox7.Size = new System.Drawing.Size(754, 2);
            this.groupBox7.TabIndex = 139;
            this.groupBox7.TabStop = false;
            // 
            // tabPage8sblM161st
            // 
            this.tabPage8sblM161st.Controls.Add(this.btnOpen8sblM161st_ServerDrsDir);
            this.tabPage8sblM161st.Controls.Add(this.txt8sblM161st_ServerDrsDir);
            this.tabPage8sblM161st.Controls.Add(this.btnOpenDialog8sblM161st_ServerDrsDir);
            this.tabPage8sblM161st.Controls.Add(this.btnNext03_4);
            this.tabPage8sblM161st.Controls.Add(this.btnPrev03_4);
            this.tabPage8sblM161st.Controls.Add(this.btnEnd03_4);
            this.tabPage8sblM161st.Controls.Add(this.btnExec8sblM161st);
            this.tabPage8sblM161st.Controls.Add(this.groupBox11);
            this.tabPage8sblM161st.Controls.Add(this.label19);
            this.tabPage8sblM161st.Location = new System.Drawing.Point(4, 4);
            this.tabPage8sblM161st.Name = "tabPage8sblM161st";
            this.tabPage8sblM161st.Size = new System.Drawing.Size(941, 538);
            this.tabPage8sblM161st.TabIndex = 6;
            this.tabPage8sblM161st.Text = "8sblM161st";
            this.tabPage8sblM161st.UseVisualStyleBackColor = true;
            // 
            // btnOpen8sblM161st_ServerDrsDir
            // 
            this.btnOpen8sblM161st_ServerDrsDir.AutoEllipsis = true;
            this.btnOpen8sblM161st_ServerDrsDir.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnOpen8sblM161st_ServerDrsDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnOpen8sblM161st_ServerDrsDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpen8sblM161st_ServerDrsDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpen8sblM161st_ServerDrsDir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpen8sblM161st_ServerDrsDir.ImageKey = "sharedocuments.ico";
            this.btnOpen8sblM161st_ServerDrsDir.Location = new System.Drawing.Point(22, 247);
            this.btnOpen8sblM161st_ServerDrsDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnOpen8sblM161st_ServerDrsDir.Name = "btnOpen8sblM161st_ServerDrsDir";
            this.btnOpen8sblM161st_ServerDrsDir.Size = new System.Drawing.Size(154, 28);
            this.btnOpen8sblM161st_ServerDrsDir.TabIndex = 144;
            this.btnOpen8sblM161st_ServerDrsDir.Text = "サーバのDRSフォルダ";
            this.btnOpen8sblM161st_ServerDrsDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpen8sblM161st_ServerDrsDir.UseVisualStyleBackColor = true;
            this.btnOpen8sblM161st_ServerDrsDir.Click += new System.EventHandler(this.btnOpen7sbOracle1st_ServerDrsDir_Click);
            // 
            // txt8sblM161st_ServerDrsDir
            // 
            this.txt8sblM161st_ServerDrsDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txt8sblM161st_ServerDrsDir.Location = new System.Drawing.Point(180, 248);
            this.txt8sblM161st_ServerDrsDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txt8sblM161st_ServerDrsDir.Name = "txt8sblM161st_ServerDrsDir";
            this.txt8sblM161st_ServerDrsDir.Size = new System.Drawing.Size(313, 28);
            this.txt8sblM161st_ServerDrsDir.TabIndex = 142;
            // 
            // btnOpenDialog8sblM161st_ServerDrsDir
            // 
            this.btnOpenDialog8sblM161st_ServerDrsDir.AutoEllipsis = true;
            this.btnOpenDialog8sblM161st_ServerDrsDir.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnOpenDialog8sblM161st_ServerDrsDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnOpenDialog8sblM161st_ServerDrsDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpenDialog8sblM161st_ServerDrsDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpenDialog8sblM161st_ServerDrsDir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenDialog8sblM161st_ServerDrsDir.ImageKey = "search.ico";
            this.btnOpenDialog8sblM161st_ServerDrsDir.ImageList = this.ImageList1;
            this.btnOpenDialog8sblM161st_ServerDrsDir.Location = new System.Drawing.Point(496, 248);
            this.btnOpenDialog8sblM161st_ServerDrsDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnOpenDialog8sblM161st_ServerDrsDir.Name = "btnOpenDialog8sblM161st_ServerDrsDir";
            this.btnOpenDialog8sblM161st_ServerDrsDir.Size = new System.Drawing.Size(31, 28);
            this.btnOpenDialog8sblM161st_ServerDrsDir.TabIndex = 143;
            this.btnOpenDialog8sblM161st_ServerDrsDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenDialog8sblM161st_ServerDrsDir.UseVisualStyleBackColor = true;
            this.btnOpenDialog8sblM161st_ServerDrsDir.Click += new System.EventHandler(this.btnOpenDialog7sbOracle1st_ServerDrsDir_Click);
            // 
            // btnNext03_4
            // 
            this.btnNext03_4.BackColor = System.Drawing.SystemColors.Control;
            this.btnNext03_4.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnNext03_4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnNext03_4.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnNext03_4.ForeColor = System.Drawing.Color.Black;
            this.btnNext03_4.Location = new System.Drawing.Point(674, 487);
            this.btnNext03_4.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnNext03_4.Name = "btnNext03_4";
            this.btnNext03_4.Size = new System.Drawing.Size(117, 38);
            this.btnNext03_4.TabIndex = 150;
            this.btnNext03_4.Text = "次へ";
            this.btnNext03_4.UseVisualStyleBackColor = false;
            this.btnNext03_4.Click += new System.EventHandler(this.btnNext03_4_Click);
            // 
            // btnPrev03_4
            // 
            this.btnPrev03_4.BackColor = System.Drawing.SystemColors.Control;
            this.btnPrev03_4.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnPrev03_4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnPrev03_4.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnPrev03_4.ForeColor = System.Drawing.Color.Black;
            this.btnPrev03_4.Location = new System.Drawing.Point(551, 487);
            this.btnPrev03_4.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnPrev03_4.Name = "btnPrev03_4";
            this.btnPrev03_4.Size = new System.Drawing.Size(117, 38);
            this.btnPrev03_4.TabIndex = 146;
            this.btnPrev03_4.Text = "戻る";
            this.btnPrev03_4.UseVisualStyleBackColor = false;
            this.btnPrev03_4.Click += new System.EventHandler(this.btnPrev03_4_Click);
            // 
            // btnEnd03_4
            // 
            this.btnEnd03_4.BackColor = System.Drawing.SystemColors.Control;
            this.btnEnd03_4.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray;
            this.btnEnd03_4.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnEnd03_4.ForeColor = System.Drawing.Color.Black;
            this.btnEnd03_4.Location = new System.Drawing.Point(807, 487);
            this.btnEnd03_4.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnEnd03_4.Name = "btnEnd03_4";
            this.btnEnd03_4.Size = new System.Drawing.Size(117, 38);
            this.btnEnd03_4.TabIndex = 148;
            this.btnEnd03_4.Text = "終了";
            this.btnEnd03_4.UseVisualStyleBackColor = false;
            this.btnEnd03_4.Click += new System.EventHandler(this.btnEnd01_Click);
            // 
            // btnExec8sblM161st
            // 
            this.btnExec8sblM161st.BackColor = System.Drawing.Color.MistyRose;
            this.btnExec8sblM161st.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed;
            this.btnExec8sblM161st.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Salmon;
            this.btnExec8sblM161st.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnExec8sblM161st.ForeColor = System.Drawing.Color.Black;
            this.btnExec8sblM161st.Location = new System.Drawing.Point(170, 487);
            this.btnExec8sblM161st.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnExec8sblM161st.Name = "btnExec8sblM161st";
            this.btnExec8sblM161st.Size = new System.Drawing.Size(117, 38);
            this.btnExec8sblM161st.TabIndex = 147;
            this.btnExec8sblM161st.Text = "実行";
            this.btnExec8sblM161st.UseVisualStyleBackColor = false;
            this.btnExec8sblM161st.Click += new System.EventHandler(this.btnExec8sbM161st_Click);
            // 
            // groupBox11
            // 
            this.groupBox11.Location = new System.Drawing.Point(170, 479);
            this.groupBox11.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBox11.Name = "groupBox11";
            this.groupBox11.Padding = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBox11.Size = new System.Drawing.Size(754, 2);
            this.groupBox11.TabIndex = 149;
            this.groupBox11.TabStop = false;
            // 
            // label19
            // 
            this.label19.AutoSize = true;
            this.label19.BackColor = System.Drawing.Color.Transparent;
            this.label19.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label19.ForeColor = System.Drawing.Color.Black;
            this.label19.Location = new System.Drawing.Point(18, 22);
            this.label19.Name = "label19";
            this.label19.Size = new System.Drawing.Size(506, 192);
            this.label19.TabIndex = 145;
            this.label19.Text = "[8SBL M16]  \r\n8sc化のために、以下の手順で事前準備を行います。\r\n\r\n1.   [この端末] Drs.ini書き換え\r\n2.   [サーバ] M" +
"DEAL拡張（MDCONTを21個に）チェック\r\n3.   [サーバ] スキーマアップデート（SCSchemaUpdate.exe）\r\n4.   [この端末] 更新ファイルコピー\r\n5.  " +
" [この端末] ショートカット関連\r\n";
            this.label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabPage8sblOracle1st
            // 
            this.tabPage8sblOracle1st.Controls.Add(this.chk8sblOracleSchemaUpdateOnly);
            this.tabPage8sblOracle1st.Controls.Add(this.chkMdealCsvImportOnly);
            this.tabPage8sblOracle1st.Controls.Add(this.label2);
            this.tabPage8sblOracle1st.Controls.Add(this.chkMdealNotUse);
            this.tabPage8sblOracle1st.Controls.Add(this.chkSchemaUpdateUseSQL8sbl);
            this.tabPage8sblOracle1st.Controls.Add(this.btnOpen8sblOracle1st_ServerDrsDir);
            this.tabPage8sblOracle1st.Controls.Add(this.txt8sblOracle1st_ServerDrsDir);
            this.tabPage8sblOracle1st.Controls.Add(this.btnOpenDialog8sblOracle1st_ServerDrsDir);
            this.tabPage8sblOracle1st.Controls.Add(this.btnNext03_3);
            this.tabPage8sblOracle1st.Controls.Add(this.btnPrev03_3);
            this.tabPage8sblOracle1st.Controls.Add(this.btnEnd03_3);
            this.tabPage8sblOracle1st.Controls.Add(this.btnExec8sblOracle1st);
            this.tabPage8sblOracle1st.Controls.Add(this.groupBox10);
            this.tabPage8sblOracle1st.Controls.Add(this.label27);
            this.tabPage8sblOracle1st.Location = new System.Drawing.Point(4, 4);
            this.tabPage8sblOracle1st.Name = "tabPage8sblOracle1st";
            this.tabPage8sblOracle1st.Size = new System.Drawing.Size(941, 538);
            this.tabPage8sblOracle1st.TabIndex = 5;
            this.tabPage8sblOracle1st.Text = "8sblOracle1st";
            this.tabPage8sblOracle1st.UseVisualStyleBackColor = true;
            // 
            // chk8sblOracleSchemaUpdateOnly
            // 
            this.chk8sblOracleSchemaUpdateOnly.AutoSize = true;
            this.chk8sblOracleSchemaUpdateOnly.Checked = true;
            this.chk8sblOracleSchemaUpdateOnly.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chk8sblOracleSchemaUpdateOnly.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.chk8sblOracleSchemaUpdateOnly.Location = new System.Drawing.Point(46, 321);
            this.chk8sblOracleSchemaUpdateOnly.Name = "chk8sblOracleSchemaUpdateOnly";
            this.chk8sblOracleSchemaUpdateOnly.Size = new System.Drawing.Size(722, 28);
            this.chk8sblOracleSchemaUpdateOnly.TabIndex = 155;
            this.chk8sblOracleSchemaUpdateOnly.Text = "3.MDEAL拡張と4.スキーマアップデート（comeh/mdeal/person）のみを実行する";
            this.chk8sblOracleSchemaUpdateOnly.UseVisualStyleBackColor = true;
            this.chk8sblOracleSchemaUpdateOnly.CheckedChanged += new System.EventHandler(this.chk8sblOracleSchemaUpdateOnly_CheckedChanged);
            // 
            // chkMdealCsvImportOnly
            // 
            this.chkMdealCsvImportOnly.AutoSize = true;
            this.chkMdealCsvImportOnly.Checked = true;
            this.chkMdealCsvImportOnly.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkMdealCsvImportOnly.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.chkMdealCsvImportOnly.Location = new System.Drawing.Point(46, 359);
            this.chkMdealCsvImportOnly.Name = "chkMdealCsvImportOnly";
            this.chkMdealCsvImportOnly.Size = new System.Drawing.Size(754, 52);
            this.chkMdealCsvImportOnly.TabIndex = 154;
            this.chkMdealCsvImportOnly.Text = "MDEALのスキーマアップデートではcsvのインポートのみを実行する\r\n（MDEALの退避は取りません。drs\\DBF\\sc_temp\\mdeal" +
".csvに配置してください。）";
            this.chkMdealCsvImportOnly.UseVisualStyleBackColor = true;
            this.chkMdealCsvImportOnly.CheckedChanged += new System.EventHandler(this.chkMdealCsvImportOnly_CheckedChanged);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.BackColor = System.Drawing.Color.Transparent;
            this.label2.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label2.ForeColor = System.Drawing.Color.Black;
            this.label2.Location = new System.Drawing.Point(21, 82);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(766, 168);
            this.label2.TabIndex = 153;
            this.label2.Text = resources.GetString("label2.Text");
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkMdealNotUse
            // 
            this.chkMdealNotUse.AutoSize = true;
            this.chkMdealNotUse.Checked = true;
            this.chkMdealNotUse.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkMdealNotUse.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.chkMdealNotUse.Location = new System.Drawing.Point(22, 253);
            this.chkMdealNotUse.Name = "chkMdealNotUse";
            this.chkMdealNotUse.Size = new System.Drawing.Size(425, 28);
            this.chkMdealNotUse.TabIndex = 152;
            this.chkMdealNotUse.Text = "MDEALを使用していない8SBLオラクルのユーザー";
            this.chkMdealNotUse.UseVisualStyleBackColor = true;
            this.chkMdealNotUse.CheckedChanged += new System.EventHandler(this.chkMdealNotUse_CheckedChanged);
            // 
            // chkSchemaUpdateUseSQL8sbl
            // 
            this.chkSchemaUpdateUseSQL8sbl.AutoSize = true;
            this.chkSchemaUpdateUseSQL8sbl.Checked = true;
            this.chkSchemaUpdateUseSQL8sbl.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkSchemaUpdateUseSQL8sbl.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.chkSchemaUpdateUseSQL8sbl.Location = new System.Drawing.Point(22, 287);
            this.chkSchemaUpdateUseSQL8sbl.Name = "chkSchemaUpdateUseSQL8sbl";
            this.chkSchemaUpdateUseSQL8sbl.Size = new System.Drawing.Size(490, 28);
            this.chkSchemaUpdateUseSQL8sbl.TabIndex = 151;
            this.chkSchemaUpdateUseSQL8sbl.Text = "SCSchemaUpdate.exeは使用せず、SQLで実行する。";
            this.chkSchemaUpdateUseSQL8sbl.UseVisualStyleBackColor = true;
            this.chkSchemaUpdateUseSQL8sbl.CheckedChanged += new System.EventHandler(this.chkSchemaUpdateUseSQL8sbl_CheckedChanged);
            // 
            // btnOpen8sblOracle1st_ServerDrsDir
            // 
            this.btnOpen8sblOracle1st_ServerDrsDir.AutoEllipsis = true;
            this.btnOpen8sblOracle1st_ServerDrsDir.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnOpen8sblOracle1st_ServerDrsDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnOpen8sblOracle1st_ServerDrsDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpen8sblOracle1st_ServerDrsDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpen8sblOracle1st_ServerDrsDir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpen8sblOracle1st_ServerDrsDir.ImageKey = "sharedocuments.ico";
            this.btnOpen8sblOracle1st_ServerDrsDir.Location = new System.Drawing.Point(22, 432);
            this.btnOpen8sblOracle1st_ServerDrsDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnOpen8sblOracle1st_ServerDrsDir.Name = "btnOpen8sblOracle1st_ServerDrsDir";
            this.btnOpen8sblOracle1st_ServerDrsDir.Size = new System.Drawing.Size(154, 28);
            this.btnOpen8sblOracle1st_ServerDrsDir.TabIndex = 144;
            this.btnOpen8sblOracle1st_ServerDrsDir.Text = "サーバのDRSフォルダ";
            this.btnOpen8sblOracle1st_ServerDrsDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpen8sblOracle1st_ServerDrsDir.UseVisualStyleBackColor = true;
            this.btnOpen8sblOracle1st_ServerDrsDir.Click += new System.EventHandler(this.btnOpen8sblOracle1st_ServerDrsDir_Click);
            // 
            // txt8sblOracle1st_ServerDrsDir
            // 
            this.txt8sblOracle1st_ServerDrsDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txt8sblOracle1st_ServerDrsDir.Location = new System.Drawing.Point(180, 433);
            this.txt8sblOracle1st_ServerDrsDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txt8sblOracle1st_ServerDrsDir.Name = "txt8sblOracle1st_ServerDrsDir";
            this.txt8sblOracle1st_ServerDrsDir.Size = new System.Drawing.Size(313, 28);
            this.txt8sblOracle1st_ServerDrsDir.TabIndex = 142;
            // 
            // btnOpenDialog8sblOracle1st_ServerDrsDir
            // 
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.AutoEllipsis = true;
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.ImageKey = "search.ico";
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.ImageList = this.ImageList1;
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.Location = new System.Drawing.Point(496, 433);
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.Name = "btnOpenDialog8sblOracle1st_ServerDrsDir";
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.Size = new System.Drawing.Size(31, 28);
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.TabIndex = 143;
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.UseVisualStyleBackColor = true;
            this.btnOpenDialog8sblOracle1st_ServerDrsDir.Click += new System.EventHandler(this.btnOpenDialog8sblOracle1st_ServerDrsDir_Click);
            // 
            // btnNext03_3
            // 
            this.btnNext03_3.BackColor = System.Drawing.SystemColors.Control;
            this.btnNext03_3.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnNext03_3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnNext03_3.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnNext03_3.ForeColor = System.Drawing.Color.Black;
            this.btnNext03_3.Location = new System.Drawing.Point(674, 487);
            this.btnNext03_3.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnNext03_3.Name = "btnNext03_3";
            this.btnNext03_3.Size = new System.Drawing.Size(117, 38);
            this.btnNext03_3.TabIndex = 150;
            this.btnNext03_3.Text = "次へ";
            this.btnNext03_3.UseVisualStyleBackColor = false;
            this.btnNext03_3.Click += new System.EventHandler(this.btnNext03_3_Click);
            // 
            // btnPrev03_3
            // 
            this.btnPrev03_3.BackColor = System.Drawing.SystemColors.Control;
            this.btnPrev03_3.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnPrev03_3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnPrev03_3.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnPrev03_3.ForeColor = System.Drawing.Color.Black;
            this.btnPrev03_3.Location = new System.Drawing.Point(551, 487);
            this.btnPrev03_3.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnPrev03_3.Name = "btnPrev03_3";
            this.btnPrev03_3.Size = new System.Drawing.Size(117, 38);
            this.btnPrev03_3.TabIndex = 146;
            this.btnPrev03_3.Text = "戻る";
            this.btnPrev03_3.UseVisualStyleBackColor = false;
            this.btnPrev03_3.Click += new System.EventHandler(this.btnPrev03_3_Click);
            // 
            // btnEnd03_3
            // 
            this.btnEnd03_3.BackColor = System.Drawing.SystemColors.Control;
            this.btnEnd03_3.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray;
            this.btnEnd03_3.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnEnd03_3.ForeColor = System.Drawing.Color.Black;
            this.btnEnd03_3.Location = new System.Drawing.Point(807, 487);
            this.btnEnd03_3.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnEnd03_3.Name = "btnEnd03_3";
            this.btnEnd03_3.Size = new System.Drawing.Size(117, 38);
            this.btnEnd03_3.TabIndex = 148;
            this.btnEnd03_3.Text = "終了";
            this.btnEnd03_3.UseVisualStyleBackColor = false;
            this.btnEnd03_3.Click += new System.EventHandler(this.btnEnd01_Click);
            // 
            // btnExec8sblOracle1st
            // 
            this.btnExec8sblOracle1st.BackColor = System.Drawing.Color.MistyRose;
            this.btnExec8sblOracle1st.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed;
            this.btnExec8sblOracle1st.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Salmon;
            this.btnExec8sblOracle1st.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnExec8sblOracle1st.ForeColor = System.Drawing.Color.Black;
            this.btnExec8sblOracle1st.Location = new System.Drawing.Point(170, 487);
            this.btnExec8sblOracle1st.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnExec8sblOracle1st.Name = "btnExec8sblOracle1st";
            this.btnExec8sblOracle1st.Size = new System.Drawing.Size(117, 38);
            this.btnExec8sblOracle1st.TabIndex = 147;
            this.btnExec8sblOracle1st.Text = "実行";
            this.btnExec8sblOracle1st.UseVisualStyleBackColor = false;
            this.btnExec8sblOracle1st.Click += new System.EventHandler(this.btnExec8sblOracle1st_Click);
            // 
            // groupBox10
            // 
            this.groupBox10.Location = new System.Drawing.Point(170, 479);
            this.groupBox10.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBox10.Name = "groupBox10";
            this.groupBox10.Padding = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBox10.Size = new System.Drawing.Size(754, 2);
            this.groupBox10.TabIndex = 149;
            this.groupBox10.TabStop = false;
            // 
            // label27
            // 
            this.label27.AutoSize = true;
            this.label27.BackColor = System.Drawing.Color.Transparent;
            this.label27.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label27.ForeColor = System.Drawing.Color.Black;
            this.label27.Location = new System.Drawing.Point(18, 22);
            this.label27.Name = "label27";
            this.label27.Size = new System.Drawing.Size(411, 48);
            this.label27.TabIndex = 145;
            this.label27.Text = "[8SBL oracle]  \r\n8sc化のために、以下の手順で事前準備を行います。\r\n";
            this.label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabPage7sbOracle1st
            // 
            this.tabPage7sbOracle1st.Controls.Add(this.chkSchemaUpdateUseSQL);
            this.tabPage7sbOracle1st.Controls.Add(this.btnOpen7sbOracle1st_ServerDrsDir);
            this.tabPage7sbOracle1st.Controls.Add(this.txt7sbOracle1st_ServerDrsDir);
            this.tabPage7sbOracle1st.Controls.Add(this.btnOpenDialog7sbOracle1st_ServerDrsDir);
            this.tabPage7sbOracle1st.Controls.Add(this.btnNext03_2);
            this.tabPage7sbOracle1st.Controls.Add(this.btnPrev03_2);
            this.tabPage7sbOracle1st.Controls.Add(this.btnEnd03_2);
            this.tabPage7sbOracle1st.Controls.Add(this.btnExec7sbOracle1st);
            this.tabPage7sbOracle1st.Controls.Add(this.groupBox9);
            this.tabPage7sbOracle1st.Controls.Add(this.label26);
            this.tabPage7sbOracle1st.Location = new System.Drawing.Point(4, 4);
            this.tabPage7sbOracle1st.Name = "tabPage7sbOracle1st";
            this.tabPage7sbOracle1st.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage7sbOracle1st.Size = new System.Drawing.Size(941, 538);
            this.tabPage7sbOracle1st.TabIndex = 4;
            this.tabPage7sbOracle1st.Text = "7sbOracle1st";
            this.tabPage7sbOracle1st.UseVisualStyleBackColor = true;
            // 
            // chkSchemaUpdateUseSQL
            // 
            this.chkSchemaUpdateUseSQL.AutoSize = true;
            this.chkSchemaUpdateUseSQL.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.chkSchemaUpdateUseSQL.Location = new System.Drawing.Point(404, 319);
            this.chkSchemaUpdateUseSQL.Name = "chkSchemaUpdateUseSQL";
            this.chkSchemaUpdateUseSQL.Size = new System.Drawing.Size(509, 28);
            this.chkSchemaUpdateUseSQL.TabIndex = 142;
            this.chkSchemaUpdateUseSQL.Text = "↑SCSchemaUpdate.exeは使用せず、SQLで実行する。";
            this.chkSchemaUpdateUseSQL.UseVisualStyleBackColor = true;
            this.chkSchemaUpdateUseSQL.CheckedChanged += new System.EventHandler(this.chkSchemaUpdateUseSQL_CheckedChanged);
            // 
            // btnOpen7sbOracle1st_ServerDrsDir
            // 
            this.btnOpen7sbOracle1st_ServerDrsDir.AutoEllipsis = true;
            this.btnOpen7sbOracle1st_ServerDrsDir.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnOpen7sbOracle1st_ServerDrsDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnOpen7sbOracle1st_ServerDrsDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpen7sbOracle1st_ServerDrsDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpen7sbOracle1st_ServerDrsDir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpen7sbOracle1st_ServerDrsDir.ImageKey = "sharedocuments.ico";
            this.btnOpen7sbOracle1st_ServerDrsDir.Location = new System.Drawing.Point(22, 410);
            this.btnOpen7sbOracle1st_ServerDrsDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnOpen7sbOracle1st_ServerDrsDir.Name = "btnOpen7sbOracle1st_ServerDrsDir";
            this.btnOpen7sbOracle1st_ServerDrsDir.Size = new System.Drawing.Size(154, 28);
            this.btnOpen7sbOracle1st_ServerDrsDir.TabIndex = 2;
            this.btnOpen7sbOracle1st_ServerDrsDir.Text = "サーバのDRSフォルダ";
            this.btnOpen7sbOracle1st_ServerDrsDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpen7sbOracle1st_ServerDrsDir.UseVisualStyleBackColor = true;
            this.btnOpen7sbOracle1st_ServerDrsDir.Click += new System.EventHandler(this.btnOpen7sbOracle1st_ServerDrsDir_Click);
            // 
            // txt7sbOracle1st_ServerDrsDir
            // 
            this.txt7sbOracle1st_ServerDrsDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txt7sbOracle1st_ServerDrsDir.Location = new System.Drawing.Point(180, 411);
            this.txt7sbOracle1st_ServerDrsDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txt7sbOracle1st_ServerDrsDir.Name = "txt7sbOracle1st_ServerDrsDir";
            this.txt7sbOracle1st_ServerDrsDir.Size = new System.Drawing.Size(313, 28);
            this.txt7sbOracle1st_ServerDrsDir.TabIndex = 0;
            this.txt7sbOracle1st_ServerDrsDir.Enter += new System.EventHandler(this.Control_Enter);
            this.txt7sbOracle1st_ServerDrsDir.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // btnOpenDialog7sbOracle1st_ServerDrsDir
            // 
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.AutoEllipsis = true;
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.ImageKey = "search.ico";
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.ImageList = this.ImageList1;
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.Location = new System.Drawing.Point(496, 411);
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.Name = "btnOpenDialog7sbOracle1st_ServerDrsDir";
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.Size = new System.Drawing.Size(31, 28);
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.TabIndex = 1;
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.UseVisualStyleBackColor = true;
            this.btnOpenDialog7sbOracle1st_ServerDrsDir.Click += new System.EventHandler(this.btnOpenDialog7sbOracle1st_ServerDrsDir_Click);
            // 
            // btnNext03_2
            // 
            this.btnNext03_2.BackColor = System.Drawing.SystemColors.Control;
            this.btnNext03_2.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnNext03_2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnNext03_2.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnNext03_2.ForeColor = System.Drawing.Color.Black;
            this.btnNext03_2.Location = new System.Drawing.Point(674, 487);
            this.btnNext03_2.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnNext03_2.Name = "btnNext03_2";
            this.btnNext03_2.Size = new System.Drawing.Size(117, 38);
            this.btnNext03_2.TabIndex = 141;
            this.btnNext03_2.Text = "次へ";
            this.btnNext03_2.UseVisualStyleBackColor = false;
            this.btnNext03_2.Click += new System.EventHandler(this.btnNext03_2_Click);
            // 
            // btnPrev03_2
            // 
            this.btnPrev03_2.BackColor = System.Drawing.SystemColors.Control;
            this.btnPrev03_2.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnPrev03_2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnPrev03_2.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnPrev03_2.ForeColor = System.Drawing.Color.Black;
            this.btnPrev03_2.Location = new System.Drawing.Point(551, 487);
            this.btnPrev03_2.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnPrev03_2.Name = "btnPrev03_2";
            this.btnPrev03_2.Size = new System.Drawing.Size(117, 38);
            this.btnPrev03_2.TabIndex = 137;
            this.btnPrev03_2.Text = "戻る";
            this.btnPrev03_2.UseVisualStyleBackColor = false;
            this.btnPrev03_2.Click += new System.EventHandler(this.btnPrev03_2_Click);
            // 
            // btnEnd03_2
            // 
            this.btnEnd03_2.BackColor = System.Drawing.SystemColors.Control;
            this.btnEnd03_2.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray;
            this.btnEnd03_2.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnEnd03_2.ForeColor = System.Drawing.Color.Black;
            this.btnEnd03_2.Location = new System.Drawing.Point(807, 487);
            this.btnEnd03_2.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnEnd03_2.Name = "btnEnd03_2";
            this.btnEnd03_2.Size = new System.Drawing.Size(117, 38);
            this.btnEnd03_2.TabIndex = 139;
            this.btnEnd03_2.Text = "終了";
            this.btnEnd03_2.UseVisualStyleBackColor = false;
            this.btnEnd03_2.Click += new System.EventHandler(this.btnEnd01_Click);
            // 
            // btnExec7sbOracle1st
            // 
            this.btnExec7sbOracle1st.BackColor = System.Drawing.Color.MistyRose;
            this.btnExec7sbOracle1st.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed;
            this.btnExec7sbOracle1st.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Salmon;
            this.btnExec7sbOracle1st.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnExec7sbOracle1st.ForeColor = System.Drawing.Color.Black;
            this.btnExec7sbOracle1st.Location = new System.Drawing.Point(170, 487);
            this.btnExec7sbOracle1st.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnExec7sbOracle1st.Name = "btnExec7sbOracle1st";
            this.btnExec7sbOracle1st.Size = new System.Drawing.Size(117, 38);
            this.btnExec7sbOracle1st.TabIndex = 138;
            this.btnExec7sbOracle1st.Text = "実行";
            this.btnExec7sbOracle1st.UseVisualStyleBackColor = false;
            this.btnExec7sbOracle1st.Click += new System.EventHandler(this.btnExec7sbOracle1st_Click);
            // 
            // groupBox9
            // 
            this.groupBox9.Location = new System.Drawing.Point(170, 479);
            this.groupBox9.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBox9.Name = "groupBox9";
            this.groupBox9.Padding = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBox9.Size = new System.Drawing.Size(754, 2);
            this.groupBox9.TabIndex = 140;
            this.groupBox9.TabStop = false;
            // 
            // label26
            // 
            this.label26.AutoSize = true;
            this.label26.BackColor = System.Drawing.Color.Transparent;
            this.label26.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label26.ForeColor = System.Drawing.Color.Black;
            this.label26.Location = new System.Drawing.Point(18, 22);
            this.label26.Name = "label26";
            this.label26.Size = new System.Drawing.Size(506, 384);
            this.label26.TabIndex = 132;
            this.label26.Text = resources.GetString("label26.Text");
            this.label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabPage7sbM161st
            // 
            this.tabPage7sbM161st.Controls.Add(this.label28);
            this.tabPage7sbM161st.Controls.Add(this.btnNext02);
            this.tabPage7sbM161st.Controls.Add(this.btnPrev02);
            this.tabPage7sbM161st.Controls.Add(this.btnEnd02);
            this.tabPage7sbM161st.Controls.Add(this.btnExec7sbM161st);
            this.tabPage7sbM161st.Controls.Add(this.groupBox1);
            this.tabPage7sbM161st.Location = new System.Drawing.Point(4, 4);
            this.tabPage7sbM161st.Name = "tabPage7sbM161st";
            this.tabPage7sbM161st.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage7sbM161st.Size = new System.Drawing.Size(941, 538);
            this.tabPage7sbM161st.TabIndex = 1;
            this.tabPage7sbM161st.Text = "7sbM161st";
            this.tabPage7sbM161st.UseVisualStyleBackColor = true;
            // 
            // label28
            // 
            this.label28.AutoSize = true;
            this.label28.BackColor = System.Drawing.Color.Transparent;
            this.label28.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label28.ForeColor = System.Drawing.Color.Black;
            this.label28.Location = new System.Drawing.Point(18, 22);
            this.label28.Name = "label28";
            this.label28.Size = new System.Drawing.Size(506, 312);
            this.label28.TabIndex = 133;
            this.label28.Text = resources.GetString("label28.Text");
            this.label28.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnNext02
            // 
            this.btnNext02.BackColor = System.Drawing.SystemColors.Control;
            this.btnNext02.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnNext02.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnNext02.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnNext02.ForeColor = System.Drawing.Color.Black;
            this.btnNext02.Location = new System.Drawing.Point(674, 487);
            this.btnNext02.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnNext02.Name = "btnNext02";
            this.btnNext02.Size = new System.Drawing.Size(117, 38);
            this.btnNext02.TabIndex = 131;
            this.btnNext02.Text = "次へ";
            this.btnNext02.UseVisualStyleBackColor = false;
            this.btnNext02.Click += new System.EventHandler(this.btnNext02_Click);
            // 
            // btnPrev02
            // 
            this.btnPrev02.BackColor = System.Drawing.SystemColors.Control;
            this.btnPrev02.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnPrev02.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnPrev02.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnPrev02.ForeColor = System.Drawing.Color.Black;
            this.btnPrev02.Location = new System.Drawing.Point(551, 487);
            this.btnPrev02.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnPrev02.Name = "btnPrev02";
            this.btnPrev02.Size = new System.Drawing.Size(117, 38);
            this.btnPrev02.TabIndex = 100;
            this.btnPrev02.Text = "戻る";
            this.btnPrev02.UseVisualStyleBackColor = false;
            this.btnPrev02.Click += new System.EventHandler(this.btnPrev02_Click);
            // 
            // btnEnd02
            // 
            this.btnEnd02.BackColor = System.Drawing.SystemColors.Control;
            this.btnEnd02.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray;
            this.btnEnd02.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnEnd02.ForeColor = System.Drawing.Color.Black;
            this.btnEnd02.Location = new System.Drawing.Point(807, 487);
            this.btnEnd02.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnEnd02.Name = "btnEnd02";
            this.btnEnd02.Size = new System.Drawing.Size(117, 38);
            this.btnEnd02.TabIndex = 102;
            this.btnEnd02.Text = "終了";
            this.btnEnd02.UseVisualStyleBackColor = false;
            this.btnEnd02.Click += new System.EventHandler(this.btnEnd01_Click);
            // 
            // btnExec7sbM161st
            // 
            this.btnExec7sbM161st.BackColor = System.Drawing.Color.MistyRose;
            this.btnExec7sbM161st.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed;
            this.btnExec7sbM161st.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Salmon;
            this.btnExec7sbM161st.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnExec7sbM161st.ForeColor = System.Drawing.Color.Black;
            this.btnExec7sbM161st.Location = new System.Drawing.Point(170, 487);
            this.btnExec7sbM161st.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnExec7sbM161st.Name = "btnExec7sbM161st";
            this.btnExec7sbM161st.Size = new System.Drawing.Size(117, 38);
            this.btnExec7sbM161st.TabIndex = 101;
            this.btnExec7sbM161st.Text = "実行";
            this.btnExec7sbM161st.UseVisualStyleBackColor = false;
            this.btnExec7sbM161st.Click += new System.EventHandler(this.btnExec7sbM161st_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Location = new System.Drawing.Point(170, 479);
            this.groupBox1.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Padding = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBox1.Size = new System.Drawing.Size(754, 2);
            this.groupBox1.TabIndex = 129;
            this.groupBox1.TabStop = false;
            // 
            // tabPageStart
            // 
            this.tabPageStart.Controls.Add(this.GroupBox3);
            this.tabPageStart.Controls.Add(this.btnEnd01);
            this.tabPageStart.Controls.Add(this.btnNext01);
            this.tabPageStart.Controls.Add(this.groupBox4);
            this.tabPageStart.Controls.Add(this.GroupBox2);
            this.tabPageStart.Controls.Add(this.btnOpenBackupDir);
            this.tabPageStart.Controls.Add(this.btnOpenLogDir);
            this.tabPageStart.Controls.Add(this.btnOpenDrsDir);
            this.tabPageStart.Controls.Add(this.txtLogDir);
            this.tabPageStart.Controls.Add(this.txtBackupDir);
            this.tabPageStart.Controls.Add(this.txtDrsDir);
            this.tabPageStart.Controls.Add(this.btnDialogLogDir);
            this.tabPageStart.Controls.Add(this.Label1);
            this.tabPageStart.Controls.Add(this.btnDialogBackupDir);
            this.tabPageStart.Controls.Add(this.btnDialogDrsDir);
            this.tabPageStart.Controls.Add(this.GroupBox5);
            this.tabPageStart.Controls.Add(this.Label15);
            this.tabPageStart.Location = new System.Drawing.Point(4, 4);
            this.tabPageStart.Name = "tabPageStart";
            this.tabPageStart.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageStart.Size = new System.Drawing.Size(941, 538);
            this.tabPageStart.TabIndex = 0;
            this.tabPageStart.Text = "スタート";
            this.tabPageStart.UseVisualStyleBackColor = true;
            // 
            // GroupBox3
            // 
            this.GroupBox3.Controls.Add(this.optM16);
            this.GroupBox3.Controls.Add(this.optOracle);
            this.GroupBox3.Controls.Add(this.pnlOracle);
            this.GroupBox3.Location = new System.Drawing.Point(226, 217);
            this.GroupBox3.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.GroupBox3.Name = "GroupBox3";
            this.GroupBox3.Padding = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.GroupBox3.Size = new System.Drawing.Size(474, 149);
            this.GroupBox3.TabIndex = 3;
            this.GroupBox3.TabStop = false;
            this.GroupBox3.Text = "DB";
            // 
            // optM16
            // 
            this.optM16.AutoSize = true;
            this.optM16.Font = new System.Drawing.Font("MS UI Gothic", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.optM16.Location = new System.Drawing.Point(15, 31);
            this.optM16.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.optM16.Name = "optM16";
            this.optM16.Size = new System.Drawing.Size(61, 23);
            this.optM16.TabIndex = 4;
            this.optM16.Text = "M16";
            this.optM16.UseVisualStyleBackColor = true;
            this.optM16.CheckedChanged += new System.EventHandler(this.opt_CheckedChenged);
            // 
            // optOracle
            // 
            this.optOracle.AutoSize = true;
            this.optOracle.Font = new System.Drawing.Font("MS UI Gothic", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.optOracle.Location = new System.Drawing.Point(101, 31);
            this.optOracle.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.optOracle.Name = "optOracle";
            this.optOracle.Size = new System.Drawing.Size(77, 23);
            this.optOracle.TabIndex = 5;
            this.optOracle.Text = "oralce";
            this.optOracle.UseVisualStyleBackColor = true;
            this.optOracle.CheckedChanged += new System.EventHandler(this.opt_CheckedChenged);
            // 
            // pnlOracle
            // 
            this.pnlOracle.Controls.Add(this.btnOracleTest);
            this.pnlOracle.Controls.Add(this.txtOraDrv);
            this.pnlOracle.Controls.Add(this.Label21);
            this.pnlOracle.Controls.Add(this.txtOraPwd);
            this.pnlOracle.Controls.Add(this.Label22);
            this.pnlOracle.Controls.Add(this.txtOraUid);
            this.pnlOracle.Controls.Add(this.Label23);
            this.pnlOracle.Enabled = false;
            this.pnlOracle.Font = new System.Drawing.Font("MS UI Gothic", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.pnlOracle.Location = new System.Drawing.Point(184, 31);
            this.pnlOracle.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.pnlOracle.Name = "pnlOracle";
            this.pnlOracle.Size = new System.Drawing.Size(284, 109);
            this.pnlOracle.TabIndex = 6;
            // 
            // btnOracleTest
            // 
            this.btnOracleTest.BackColor = System.Drawing.SystemColors.Control;
            this.btnOracleTest.FlatAppearance.BorderColor = System.Drawing.Color.Gray;
            this.btnOracleTest.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOracleTest.Font = new System.Drawing.Font("MS UI Gothic", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOracleTest.ForeColor = System.Drawing.Color.Black;
            this.btnOracleTest.Location = new System.Drawing.Point(253, 12);
            this.btnOracleTest.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnOracleTest.Name = "btnOracleTest";
            this.btnOracleTest.Size = new System.Drawing.Size(28, 91);
            this.btnOracleTest.TabIndex = 10;
            this.btnOracleTest.Text = "接続テスト";
            this.btnOracleTest.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnOracleTest.UseVisualStyleBackColor = false;
            this.btnOracleTest.Click += new System.EventHandler(this.btnOracleTest_Click);
            // 
            // txtOraDrv
            // 
            this.txtOraDrv.BackColor = System.Drawing.Color.White;
            this.txtOraDrv.ForeColor = System.Drawing.Color.Black;
            this.txtOraDrv.ImeMode = System.Windows.Forms.ImeMode.Off;
            this.txtOraDrv.Location = new System.Drawing.Point(102, 77);
            this.txtOraDrv.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txtOraDrv.Name = "txtOraDrv";
            this.txtOraDrv.Size = new System.Drawing.Size(145, 26);
            this.txtOraDrv.TabIndex = 9;
            this.txtOraDrv.Text = "BRAINS";
            // 
            // Label21
            // 
            this.Label21.Location = new System.Drawing.Point(3, 80);
            this.Label21.Name = "Label21";
            this.Label21.Size = new System.Drawing.Size(102, 19);
            this.Label21.TabIndex = 1684;
            this.Label21.Text = "接続文字列";
            // 
            // txtOraPwd
            // 
            this.txtOraPwd.BackColor = System.Drawing.Color.White;
            this.txtOraPwd.ForeColor = System.Drawing.Color.Black;
            this.txtOraPwd.ImeMode = System.Windows.Forms.ImeMode.Off;
            this.txtOraPwd.Location = new System.Drawing.Point(102, 45);
            this.txtOraPwd.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txtOraPwd.Name = "txtOraPwd";
            this.txtOraPwd.Size = new System.Drawing.Size(145, 26);
            this.txtOraPwd.TabIndex = 8;
            this.txtOraPwd.Text = "<password>";
            // 
            // Label22
            // 
            this.Label22.Location = new System.Drawing.Point(3, 48);
            this.Label22.Name = "Label22";
            this.Label22.Size = new System.Drawing.Size(102, 19);
            this.Label22.TabIndex = 1683;
            this.Label22.Text = "パスワード";
            // 
            // txtOraUid
            // 
            this.txtOraUid.BackColor = System.Drawing.Color.White;
            this.txtOraUid.ForeColor = System.Drawing.Color.Black;
            this.txtOraUid.ImeMode = System.Windows.Forms.ImeMode.Off;
            this.txtOraUid.Location = new System.Drawing.Point(102, 12);
            this.txtOraUid.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txtOraUid.Name = "txtOraUid";
            this.txtOraUid.Size = new System.Drawing.Size(145, 26);
            this.txtOraUid.TabIndex = 7;
            this.txtOraUid.Text = "BRAINS";
            // 
            // Label23
            // 
            this.Label23.Location = new System.Drawing.Point(3, 15);
            this.Label23.Name = "Label23";
            this.Label23.Size = new System.Drawing.Size(102, 19);
            this.Label23.TabIndex = 1682;
            this.Label23.Text = "ユーザー名";
            // 
            // btnEnd01
            // 
            this.btnEnd01.BackColor = System.Drawing.SystemColors.Control;
            this.btnEnd01.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray;
            this.btnEnd01.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnEnd01.ForeColor = System.Drawing.Color.Black;
            this.btnEnd01.Location = new System.Drawing.Point(807, 487);
            this.btnEnd01.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnEnd01.Name = "btnEnd01";
            this.btnEnd01.Size = new System.Drawing.Size(117, 38);
            this.btnEnd01.TabIndex = 101;
            this.btnEnd01.Text = "終了";
            this.btnEnd01.UseVisualStyleBackColor = false;
            this.btnEnd01.Click += new System.EventHandler(this.btnEnd01_Click);
            // 
            // btnNext01
            // 
            this.btnNext01.BackColor = System.Drawing.SystemColors.Control;
            this.btnNext01.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnNext01.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnNext01.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnNext01.ForeColor = System.Drawing.Color.Black;
            this.btnNext01.Location = new System.Drawing.Point(674, 487);
            this.btnNext01.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnNext01.Name = "btnNext01";
            this.btnNext01.Size = new System.Drawing.Size(117, 38);
            this.btnNext01.TabIndex = 100;
            this.btnNext01.Text = "次へ";
            this.btnNext01.UseVisualStyleBackColor = false;
            this.btnNext01.Click += new System.EventHandler(this.btnNext01_Click);
            // 
            // groupBox4
            // 
            this.groupBox4.Controls.Add(this.opt8sbl);
            this.groupBox4.Controls.Add(this.opt7sb);
            this.groupBox4.Location = new System.Drawing.Point(32, 217);
            this.groupBox4.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Padding = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBox4.Size = new System.Drawing.Size(184, 67);
            this.groupBox4.TabIndex = 0;
            this.groupBox4.TabStop = false;
            this.groupBox4.Text = "NB";
            // 
            // opt8sbl
            // 
            this.opt8sbl.AutoSize = true;
            this.opt8sbl.Font = new System.Drawing.Font("MS UI Gothic", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.opt8sbl.Location = new System.Drawing.Point(100, 31);
            this.opt8sbl.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.opt8sbl.Name = "opt8sbl";
            this.opt8sbl.Size = new System.Drawing.Size(70, 23);
            this.opt8sbl.TabIndex = 2;
            this.opt8sbl.Text = "8SBL";
            this.opt8sbl.UseVisualStyleBackColor = true;
            this.opt8sbl.CheckedChanged += new System.EventHandler(this.opt_CheckedChenged);
            // 
            // opt7sb
            // 
            this.opt7sb.AutoSize = true;
            this.opt7sb.Font = new System.Drawing.Font("MS UI Gothic", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.opt7sb.Location = new System.Drawing.Point(16, 29);
            this.opt7sb.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.opt7sb.Name = "opt7sb";
            this.opt7sb.Size = new System.Drawing.Size(60, 23);
            this.opt7sb.TabIndex = 1;
            this.opt7sb.Text = "7SB";
            this.opt7sb.UseVisualStyleBackColor = true;
            this.opt7sb.CheckedChanged += new System.EventHandler(this.opt_CheckedChenged);
            // 
            // GroupBox2
            // 
            this.GroupBox2.Location = new System.Drawing.Point(170, 479);
            this.GroupBox2.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.GroupBox2.Name = "GroupBox2";
            this.GroupBox2.Padding = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.GroupBox2.Size = new System.Drawing.Size(754, 2);
            this.GroupBox2.TabIndex = 126;
            this.GroupBox2.TabStop = false;
            // 
            // btnOpenBackupDir
            // 
            this.btnOpenBackupDir.AutoEllipsis = true;
            this.btnOpenBackupDir.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnOpenBackupDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnOpenBackupDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpenBackupDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpenBackupDir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenBackupDir.ImageKey = "sharedocuments.ico";
            this.btnOpenBackupDir.Location = new System.Drawing.Point(32, 175);
            this.btnOpenBackupDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnOpenBackupDir.Name = "btnOpenBackupDir";
            this.btnOpenBackupDir.Size = new System.Drawing.Size(122, 28);
            this.btnOpenBackupDir.TabIndex = 8;
            this.btnOpenBackupDir.Text = "退避先フォルダ";
            this.btnOpenBackupDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenBackupDir.UseVisualStyleBackColor = true;
            this.btnOpenBackupDir.Click += new System.EventHandler(this.btnOpenBackupDir_Click);
            // 
            // btnOpenLogDir
            // 
            this.btnOpenLogDir.AutoEllipsis = true;
            this.btnOpenLogDir.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnOpenLogDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnOpenLogDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpenLogDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpenLogDir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenLogDir.ImageKey = "sharedocuments.ico";
            this.btnOpenLogDir.Location = new System.Drawing.Point(32, 142);
            this.btnOpenLogDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnOpenLogDir.Name = "btnOpenLogDir";
            this.btnOpenLogDir.Size = new System.Drawing.Size(122, 27);
            this.btnOpenLogDir.TabIndex = 5;
            this.btnOpenLogDir.Text = "ログフォルダ";
            this.btnOpenLogDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenLogDir.UseVisualStyleBackColor = true;
            this.btnOpenLogDir.Click += new System.EventHandler(this.btnOpenLogDir_Click);
            // 
            // btnOpenDrsDir
            // 
            this.btnOpenDrsDir.AutoEllipsis = true;
            this.btnOpenDrsDir.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnOpenDrsDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnOpenDrsDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpenDrsDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOpenDrsDir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenDrsDir.ImageKey = "sharedocuments.ico";
            this.btnOpenDrsDir.Location = new System.Drawing.Point(32, 105);
            this.btnOpenDrsDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnOpenDrsDir.Name = "btnOpenDrsDir";
            this.btnOpenDrsDir.Size = new System.Drawing.Size(122, 28);
            this.btnOpenDrsDir.TabIndex = 2;
            this.btnOpenDrsDir.Text = "DRSフォルダ";
            this.btnOpenDrsDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnOpenDrsDir.UseVisualStyleBackColor = true;
            this.btnOpenDrsDir.Click += new System.EventHandler(this.btnOpenDrsDir_Click);
            // 
            // txtLogDir
            // 
            this.txtLogDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtLogDir.Location = new System.Drawing.Point(160, 141);
            this.txtLogDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txtLogDir.Name = "txtLogDir";
            this.txtLogDir.Size = new System.Drawing.Size(506, 28);
            this.txtLogDir.TabIndex = 3;
            this.txtLogDir.Enter += new System.EventHandler(this.Control_Enter);
            this.txtLogDir.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // txtBackupDir
            // 
            this.txtBackupDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtBackupDir.Location = new System.Drawing.Point(160, 175);
            this.txtBackupDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txtBackupDir.Name = "txtBackupDir";
            this.txtBackupDir.Size = new System.Drawing.Size(506, 28);
            this.txtBackupDir.TabIndex = 6;
            this.txtBackupDir.Enter += new System.EventHandler(this.Control_Enter);
            this.txtBackupDir.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // txtDrsDir
            // 
            this.txtDrsDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtDrsDir.Location = new System.Drawing.Point(160, 105);
            this.txtDrsDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txtDrsDir.Name = "txtDrsDir";
            this.txtDrsDir.Size = new System.Drawing.Size(107, 28);
            this.txtDrsDir.TabIndex = 0;
            this.txtDrsDir.Enter += new System.EventHandler(this.Control_Enter);
            this.txtDrsDir.Leave += new System.EventHandler(this.Control_Leave);
            // 
            // btnDialogLogDir
            // 
            this.btnDialogLogDir.AutoEllipsis = true;
            this.btnDialogLogDir.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnDialogLogDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnDialogLogDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDialogLogDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnDialogLogDir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDialogLogDir.ImageKey = "search.ico";
            this.btnDialogLogDir.ImageList = this.ImageList1;
            this.btnDialogLogDir.Location = new System.Drawing.Point(669, 142);
            this.btnDialogLogDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnDialogLogDir.Name = "btnDialogLogDir";
            this.btnDialogLogDir.Size = new System.Drawing.Size(31, 27);
            this.btnDialogLogDir.TabIndex = 4;
            this.btnDialogLogDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDialogLogDir.UseVisualStyleBackColor = true;
            this.btnDialogLogDir.Click += new System.EventHandler(this.btnDialogLogDir_Click);
            // 
            // Label1
            // 
            this.Label1.AutoSize = true;
            this.Label1.BackColor = System.Drawing.Color.Transparent;
            this.Label1.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.Label1.ForeColor = System.Drawing.Color.Black;
            this.Label1.Location = new System.Drawing.Point(28, 51);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(558, 40);
            this.Label1.TabIndex = 125;
            this.Label1.Text = "以下の設定を指定してください。\r\n（BRAINSファイル更新の設定より初期表示します。必要に応じて変更してください。）";
            this.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnDialogBackupDir
            // 
            this.btnDialogBackupDir.AutoEllipsis = true;
            this.btnDialogBackupDir.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnDialogBackupDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnDialogBackupDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDialogBackupDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnDialogBackupDir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDialogBackupDir.ImageKey = "search.ico";
            this.btnDialogBackupDir.ImageList = this.ImageList1;
            this.btnDialogBackupDir.Location = new System.Drawing.Point(669, 176);
            this.btnDialogBackupDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnDialogBackupDir.Name = "btnDialogBackupDir";
            this.btnDialogBackupDir.Size = new System.Drawing.Size(31, 27);
            this.btnDialogBackupDir.TabIndex = 7;
            this.btnDialogBackupDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDialogBackupDir.UseVisualStyleBackColor = true;
            this.btnDialogBackupDir.Click += new System.EventHandler(this.btnDialogBackupDir_Click);
            // 
            // btnDialogDrsDir
            // 
            this.btnDialogDrsDir.AutoEllipsis = true;
            this.btnDialogDrsDir.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnDialogDrsDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AliceBlue;
            this.btnDialogDrsDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDialogDrsDir.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnDialogDrsDir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDialogDrsDir.ImageKey = "search.ico";
            this.btnDialogDrsDir.ImageList = this.ImageList1;
            this.btnDialogDrsDir.Location = new System.Drawing.Point(270, 105);
            this.btnDialogDrsDir.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnDialogDrsDir.Name = "btnDialogDrsDir";
            this.btnDialogDrsDir.Size = new System.Drawing.Size(31, 28);
            this.btnDialogDrsDir.TabIndex = 1;
            this.btnDialogDrsDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDialogDrsDir.UseVisualStyleBackColor = true;
            this.btnDialogDrsDir.Click += new System.EventHandler(this.btnDialogDrsDir_Click);
            // 
            // GroupBox5
            // 
            this.GroupBox5.Controls.Add(this.optToClientUpdate);
            this.GroupBox5.Controls.Add(this.optToSchemaUpdate);
            this.GroupBox5.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.GroupBox5.Location = new System.Drawing.Point(32, 383);
            this.GroupBox5.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.GroupBox5.Name = "GroupBox5";
            this.GroupBox5.Padding = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.GroupBox5.Size = new System.Drawing.Size(668, 76);
            this.GroupBox5.TabIndex = 9;
            this.GroupBox5.TabStop = false;
            this.GroupBox5.Text = "実行したい作業を選択してください";
            // 
            // optToClientUpdate
            // 
            this.optToClientUpdate.AutoSize = true;
            this.optToClientUpdate.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.optToClientUpdate.Location = new System.Drawing.Point(370, 30);
            this.optToClientUpdate.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.optToClientUpdate.Name = "optToClientUpdate";
            this.optToClientUpdate.Size = new System.Drawing.Size(250, 28);
            this.optToClientUpdate.TabIndex = 11;
            this.optToClientUpdate.Text = "クライアント更新（端末ごと）";
            this.optToClientUpdate.UseVisualStyleBackColor = true;
            this.optToClientUpdate.CheckedChanged += new System.EventHandler(this.opt_CheckedChenged);
            // 
            // optToSchemaUpdate
            // 
            this.optToSchemaUpdate.AutoSize = true;
            this.optToSchemaUpdate.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.optToSchemaUpdate.Location = new System.Drawing.Point(23, 30);
            this.optToSchemaUpdate.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.optToSchemaUpdate.Name = "optToSchemaUpdate";
            this.optToSchemaUpdate.Size = new System.Drawing.Size(267, 28);
            this.optToSchemaUpdate.TabIndex = 10;
            this.optToSchemaUpdate.Text = "データベース更新（初回のみ）";
            this.optToSchemaUpdate.UseVisualStyleBackColor = true;
            this.optToSchemaUpdate.CheckedChanged += new System.EventHandler(this.opt_CheckedChenged);
            // 
            // Label15
            // 
            this.Label15.AutoSize = true;
            this.Label15.BackColor = System.Drawing.Color.Transparent;
            this.Label15.Font = new System.Drawing.Font("Meiryo UI", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.Label15.ForeColor = System.Drawing.Color.Black;
            this.Label15.Location = new System.Drawing.Point(17, 15);
            this.Label15.Name = "Label15";
            this.Label15.Size = new System.Drawing.Size(247, 24);
            this.Label15.TabIndex = 124;
            this.Label15.Text = "8SCへの移行作業を行います。";
            this.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // TabControl1
            // 
            this.TabControl1.Alignment = System.Windows.Forms.TabAlignment.Bottom;
            this.TabControl1.Controls.Add(this.tabPageStart);
            this.TabControl1.Controls.Add(this.tabPage7sbM161st);
            this.TabControl1.Controls.Add(this.tabPage7sbOracle1st);
            this.TabControl1.Controls.Add(this.tabPage8sblOracle1st);
            this.TabControl1.Controls.Add(this.tabPage8sblM161st);
            this.TabControl1.Controls.Add(this.tabPageClientUpdate);
            this.TabControl1.Location = new System.Drawing.Point(0, 0);
            this.TabControl1.Multiline = true;
            this.TabControl1.Name = "TabControl1";
            this.TabControl1.SelectedIndex = 0;
            this.TabControl1.Size = new System.Drawing.Size(949, 571);
            this.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight;
            this.TabControl1.TabIndex = 0;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(10F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(949, 570);
            this.Controls.Add(this.lblMsg);
            this.Controls.Add(this.TabControl1);
            this.Font = new System.Drawing.Font("Meiryo UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.KeyPreview = true;
            this.Margin = new System.Windows.Forms.Padding(5);
            this.MaximizeBox = false;
            this.Name = "MainForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Brains8sc移行ツール";
            this.Activated += new System.EventHandler(this.MainForm_Activated);
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.MainForm_KeyDown);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.MainForm_KeyPress);
            this.tabPageClientUpdate.ResumeLayout(false);
            this.tabPageClientUpdate.PerformLayout();
            this.pnlPCList.ResumeLayout(false);
            this.pnlPCList.PerformLayout();
            this.pnlPC05.ResumeLayout(false);
            this.pnlPCsub05.ResumeLayout(false);
            this.pnlPCsub05.PerformLayout();
            this.pnlPCbox05.ResumeLayout(false);
            this.pnlPCbox05.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbPCfalse05)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbPC05)).EndInit();
            this.pnlPC04.ResumeLayout(false);
            this.pnlPCsub04.ResumeLayout(false);
            this.pnlPCsub04.PerformLayout();
            this.pnlPCbox04.ResumeLayout(false);
            this.pnlPCbox04.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbPCfalse04)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbPC04)).EndInit();
            this.pnlPC03.ResumeLayout(false);
            this.pnlPCsub03.ResumeLayout(false);
            this.pnlPCsub03.PerformLayout();
            this.pnlPCbox03.ResumeLayout(false);
            this.pnlPCbox03.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbPCfalse03)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbPC03)).EndInit();
            this.pnlPC02.ResumeLayout(false);
            this.pnlPCsub02.ResumeLayout(false);
            this.pnlPCsub02.PerformLayout();
            this.pnlPCbox02.ResumeLayout(false);
            this.pnlPCbox02.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbPCfalse02)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbPC02)).EndInit();
            this.pnlPC01.ResumeLayout(false);
            this.pnlPCsub01.ResumeLayout(false);
            this.pnlPCsub01.PerformLayout();
            this.pnlPCbox01.ResumeLayout(false);
            this.pnlPCbox01.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbPCfalse01)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbPC01)).EndInit();
            this.pnlShutdown.ResumeLayout(false);
            this.pnlShutdown.PerformLayout();
            this.pnlNetworkMode.ResumeLayout(false);
            this.pnlNetworkMode.PerformLayout();
            this.groupBox8.ResumeLayout(false);
            this.tabPage8sblM161st.ResumeLayout(false);
            this.tabPage8sblM161st.PerformLayout();
            this.tabPage8sblOracle1st.ResumeLayout(false);
            this.tabPage8sblOracle1st.PerformLayout();
            this.tabPage7sbOracle1st.ResumeLayout(false);
            this.tabPage7sbOracle1st.PerformLayout();
            this.tabPage7sbM161st.ResumeLayout(false);
            this.tabPage7sbM161st.PerformLayout();
            this.tabPageStart.ResumeLayout(false);
            this.tabPageStart.PerformLayout();
            this.GroupBox3.ResumeLayout(false);
            this.GroupBox3.PerformLayout();
            this.pnlOracle.ResumeLayout(false);
            this.pnlOracle.PerformLayout();
            this.groupBox4.ResumeLayout(false);
            this.groupBox4.PerformLayout();
            this.GroupBox5.ResumeLayout(false);
            this.GroupBox5.PerformLayout();
            this.TabControl1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        internal System.Windows.Forms.ImageList ImageList1;
        internal System.Windows.Forms.Label lblMsg;
        internal System.Windows.Forms.TabPage tabPageClientUpdate;
        internal System.Windows.Forms.Panel pnlPCList;
        internal System.Windows.Forms.Label lblPCListUpdatedCount;
        internal System.Windows.Forms.Label label11;
        internal System.Windows.Forms.Label label8;
        internal System.Windows.Forms.Label lblPCListSelectCount;
        internal System.Windows.Forms.Label label10;
        internal System.Windows.Forms.Label lblPCListCount;
        internal System.Windows.Forms.Label label4;
        internal System.Windows.Forms.Button btnNetworkModeTest;
        internal System.Windows.Forms.Panel pnlPC05;
        internal System.Windows.Forms.Panel pnlPCsub05;
        internal System.Windows.Forms.Label lblUpdated05;
        internal System.Windows.Forms.CheckBox chkPC05;
        internal System.Windows.Forms.Panel pnlPCbox05;
        internal System.Windows.Forms.Label label24;
        internal System.Windows.Forms.Label label25;
        internal System.Windows.Forms.TextBox txtPassword05;
        internal System.Windows.Forms.TextBox txtUser05;
        internal System.Windows.Forms.Label lblProductName05;
        internal System.Windows.Forms.Label lblPC05;
        internal System.Windows.Forms.TextBox txtDrsDir05;
        internal System.Windows.Forms.Button btnDrsDir05;
        internal System.Windows.Forms.PictureBox pbPCfalse05;
        internal System.Windows.Forms.PictureBox pbPC05;
        internal System.Windows.Forms.Label lblIP05;
        internal System.Windows.Forms.Panel pnlPC04;
        internal System.Windows.Forms.Panel pnlPCsub04;
        internal System.Windows.Forms.Label lblUpdated04;
        internal System.Windows.Forms.CheckBox chkPC04;
        internal System.Windows.Forms.Panel pnlPCbox04;
        internal System.Windows.Forms.Label label18;
        internal System.Windows.Forms.Label label20;
        internal System.Windows.Forms.TextBox txtPassword04;
        internal System.Windows.Forms.TextBox txtUser04;
        internal System.Windows.Forms.Label lblProductName04;
        internal System.Windows.Forms.Label lblPC04;
        internal System.Windows.Forms.TextBox txtDrsDir04;
        internal System.Windows.Forms.Button btnDrsDir04;
        internal System.Windows.Forms.PictureBox pbPCfalse04;
        internal System.Windows.Forms.PictureBox pbPC04;
        internal System.Windows.Forms.Label lblIP04;
        internal System.Windows.Forms.Panel pnlPC03;
        internal System.Windows.Forms.Panel pnlPCsub03;
        internal System.Windows.Forms.Label lblUpdated03;
        internal System.Windows.Forms.CheckBox chkPC03;
        internal System.Windows.Forms.Panel pnlPCbox03;
        internal System.Windows.Forms.Label label16;
        internal System.Windows.Forms.Label label17;
        internal System.Windows.Forms.TextBox txtPassword03;
        internal System.Windows.Forms.TextBox txtUser03;
        internal System.Windows.Forms.Label lblProductName03;
        internal System.Windows.Forms.Label lblPC03;
        internal System.Windows.Forms.TextBox txtDrsDir03;
        internal System.Windows.Forms.Button btnDrsDir03;
        internal System.Windows.Forms.PictureBox pbPCfalse03;
        internal System.Windows.Forms.PictureBox pbPC03;
        internal System.Windows.Forms.Label lblIP03;
        internal System.Windows.Forms.Panel pnlPC02;
        internal System.Windows.Forms.Panel pnlPCsub02;
        internal System.Windows.Forms.Label lblUpdated02;
        internal System.Windows.Forms.CheckBox chkPC02;
        internal System.Windows.Forms.Panel pnlPCbox02;
        internal System.Windows.Forms.Label label13;
        internal System.Windows.Forms.Label lblProductName02;
        internal System.Windows.Forms.Label lblPC02;
        internal System.Windows.Forms.Label label14;
        internal System.Windows.Forms.TextBox txtDrsDir02;
        internal System.Windows.Forms.Button btnDrsDir02;
        internal System.Windows.Forms.TextBox txtPassword02;
        internal System.Windows.Forms.TextBox txtUser02;
        internal System.Windows.Forms.PictureBox pbPCfalse02;
        internal System.Windows.Forms.PictureBox pbPC02;
        internal System.Windows.Forms.Label lblIP02;
        internal System.Windows.Forms.Panel pnlPC01;
        internal System.Windows.Forms.Panel pnlPCsub01;
        internal System.Windows.Forms.Label lblUpdated01;
        internal System.Windows.Forms.CheckBox chkPC01;
        internal System.Windows.Forms.Panel pnlPCbox01;
        internal System.Windows.Forms.Label label12;
        internal System.Windows.Forms.Label label9;
        internal System.Windows.Forms.TextBox txtPassword01;
        internal System.Windows.Forms.TextBox txtUser01;
        internal System.Windows.Forms.Label lblProductName01;
        internal System.Windows.Forms.Label lblPC01;
        internal System.Windows.Forms.TextBox txtDrsDir01;
        internal System.Windows.Forms.Button btnDrsDir01;
        internal System.Windows.Forms.PictureBox pbPCfalse01;
        internal System.Windows.Forms.PictureBox pbPC01;
        internal System.Windows.Forms.Label lblIP01;
        internal System.Windows.Forms.CheckBox chkShutDown;
        internal System.Windows.Forms.Panel pnlShutdown;
        public System.Windows.Forms.Label Label5;
        public System.Windows.Forms.ComboBox cboShutDown;
        public System.Windows.Forms.Label label6;
        public System.Windows.Forms.TextBox txtShutdownTime;
        internal System.Windows.Forms.Label label7;
        internal System.Windows.Forms.VScrollBar vsb;
        internal System.Windows.Forms.Panel pnlNetworkMode;
        internal System.Windows.Forms.TextBox txtEndIP;
        internal System.Windows.Forms.TextBox txtStartIP;
        internal System.Windows.Forms.Label lblEndIP;
        internal System.Windows.Forms.Label lblStartIP;
        internal System.Windows.Forms.Button btnGetPCList;
        internal System.Windows.Forms.Label lblGetPCList;
        internal System.Windows.Forms.Button btnAbortGetPCList;
        internal System.Windows.Forms.Label label3;
        internal System.Windows.Forms.GroupBox groupBox8;
        internal System.Windows.Forms.RadioButton optModeLocal;
        internal System.Windows.Forms.RadioButton optModeNetwork;
        public System.Windows.Forms.Button btnPrev04;
        public System.Windows.Forms.Button btnEnd04;
        internal System.Windows.Forms.GroupBox groupBox7;
        internal System.Windows.Forms.TabPage tabPage8sblM161st;
        internal System.Windows.Forms.Button btnOpen8sblM161st_ServerDrsDir;
        internal System.Windows.Forms.TextBox txt8sblM161st_ServerDrsDir;
        internal System.Windows.Forms.Button btnOpenDialog8sblM161st_ServerDrsDir;
        public System.Windows.Forms.Button btnNext03_4;
        public System.Windows.Forms.Button btnPrev03_4;
        public System.Windows.Forms.Button btnEnd03_4;
        internal System.Windows.Forms.Button btnExec8sblM161st;
        internal System.Windows.Forms.GroupBox groupBox11;
        internal System.Windows.Forms.Label label19;
        internal System.Windows.Forms.TabPage tabPage8sblOracle1st;
        internal System.Windows.Forms.CheckBox chk8sblOracleSchemaUpdateOnly;
        internal System.Windows.Forms.CheckBox chkMdealCsvImportOnly;
        internal System.Windows.Forms.Label label2;
        internal System.Windows.Forms.CheckBox chkMdealNotUse;
        internal System.Windows.Forms.CheckBox chkSchemaUpdateUseSQL8sbl;
        internal System.Windows.Forms.Button btnOpen8sblOracle1st_ServerDrsDir;
        internal System.Windows.Forms.TextBox txt8sblOracle1st_ServerDrsDir;
        internal System.Windows.Forms.Button btnOpenDialog8sblOracle1st_ServerDrsDir;
        public System.Windows.Forms.Button btnNext03_3;
        public System.Windows.Forms.Button btnPrev03_3;
        public System.Windows.Forms.Button btnEnd03_3;
        internal System.Windows.Forms.Button btnExec8sblOracle1st;
        internal System.Windows.Forms.GroupBox groupBox10;
        internal System.Windows.Forms.Label label27;
        internal System.Windows.Forms.TabPage tabPage7sbOracle1st;
        internal System.Windows.Forms.CheckBox chkSchemaUpdateUseSQL;
        internal System.Windows.Forms.Button btnOpen7sbOracle1st_ServerDrsDir;
        internal System.Windows.Forms.TextBox txt7sbOracle1st_ServerDrsDir;
        internal System.Windows.Forms.Button btnOpenDialog7sbOracle1st_ServerDrsDir;
        public System.Windows.Forms.Button btnNext03_2;
        public System.Windows.Forms.Button btnPrev03_2;
        public System.Windows.Forms.Button btnEnd03_2;
        internal System.Windows.Forms.Button btnExec7sbOracle1st;
        internal System.Windows.Forms.GroupBox groupBox9;
        internal System.Windows.Forms.Label label26;
        internal System.Windows.Forms.TabPage tabPage7sbM161st;
        internal System.Windows.Forms.Label label28;
        public System.Windows.Forms.Button btnNext02;
        public System.Windows.Forms.Button btnPrev02;
        public System.Windows.Forms.Button btnEnd02;
        internal System.Windows.Forms.Button btnExec7sbM161st;
        internal System.Windows.Forms.GroupBox groupBox1;
        internal System.Windows.Forms.TabPage tabPageStart;
        private System.Windows.Forms.GroupBox GroupBox3;
        private System.Windows.Forms.RadioButton optM16;
        private System.Windows.Forms.RadioButton optOracle;
        private System.Windows.Forms.Panel pnlOracle;
        private System.Windows.Forms.Button btnOracleTest;
        private System.Windows.Forms.TextBox txtOraDrv;
        private System.Windows.Forms.Label Label21;
        private System.Windows.Forms.TextBox txtOraPwd;
        private System.Windows.Forms.Label Label22;
        private System.Windows.Forms.TextBox txtOraUid;
        private System.Windows.Forms.Label Label23;
        public System.Windows.Forms.Button btnEnd01;
        public System.Windows.Forms.Button btnNext01;
        private System.Windows.Forms.GroupBox groupBox4;
        private System.Windows.Forms.RadioButton opt8sbl;
        private System.Windows.Forms.RadioButton opt7sb;
        private System.Windows.Forms.GroupBox GroupBox2;
        private System.Windows.Forms.Button btnOpenBackupDir;
        private System.Windows.Forms.Button btnOpenLogDir;
        private System.Windows.Forms.Button btnOpenDrsDir;
        private System.Windows.Forms.TextBox txtLogDir;
        private System.Windows.Forms.TextBox txtBackupDir;
        private System.Windows.Forms.TextBox txtDrsDir;
        private System.Windows.Forms.Button btnDialogLogDir;
        private System.Windows.Forms.Label Label1;
        private System.Windows.Forms.Button btnDialogBackupDir;
        private System.Windows.Forms.Button btnDialogDrsDir;
        private System.Windows.Forms.GroupBox GroupBox5;
        private System.Windows.Forms.RadioButton optToClientUpdate;
        private System.Windows.Forms.RadioButton optToSchemaUpdate;
        private System.Windows.Forms.Label Label15;
        internal System.Windows.Forms.Button btnExecClientUpdate;
        internal System.Windows.Forms.TabControl TabControl1;
    }
}
