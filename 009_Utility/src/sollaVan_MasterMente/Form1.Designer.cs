namespace sollaVan_MasterMente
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
        /// <param name="disposing">マネージリソースを破棄する場合は true を指定し、その他の場合は false を指定します。</param>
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
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabUseComment = new System.Windows.Forms.TabPage();
            this.lblMsg = new System.Windows.Forms.Label();
            this.btnDeleteUseComment = new System.Windows.Forms.Button();
            this.label4 = new System.Windows.Forms.Label();
            this.fgUseComment = new C1.Win.C1FlexGrid.C1FlexGrid();
            this.tabComment = new System.Windows.Forms.TabPage();
            this.cboレコード識別 = new System.Windows.Forms.ComboBox();
            this.label18 = new System.Windows.Forms.Label();
            this.label17 = new System.Windows.Forms.Label();
            this.label16 = new System.Windows.Forms.Label();
            this.fgComment = new C1.Win.C1FlexGrid.C1FlexGrid();
            this.btnAdd = new System.Windows.Forms.Button();
            this.lblID = new System.Windows.Forms.Label();
            this.label15 = new System.Windows.Forms.Label();
            this.btnUpdate = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.dtp終了日 = new System.Windows.Forms.DateTimePicker();
            this.label14 = new System.Windows.Forms.Label();
            this.dtp開始日 = new System.Windows.Forms.DateTimePicker();
            this.cbo診療区分分類名 = new System.Windows.Forms.ComboBox();
            this.label13 = new System.Windows.Forms.Label();
            this.label12 = new System.Windows.Forms.Label();
            this.txt診療行為 = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.txt診療コード = new System.Windows.Forms.TextBox();
            this.label10 = new System.Windows.Forms.Label();
            this.txt診療区分 = new System.Windows.Forms.TextBox();
            this.label9 = new System.Windows.Forms.Label();
            this.txtKU_DENCD = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.txt分類 = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.txtコメント = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.btnSearch = new System.Windows.Forms.Button();
            this.txtSearchWord = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.cboSearchKey = new System.Windows.Forms.ComboBox();
            this.tabCommentImport = new System.Windows.Forms.TabPage();
            this.pnlCommentImportExcelMain = new System.Windows.Forms.Panel();
            this.pnlCommentImportExcelSub = new System.Windows.Forms.Panel();
            this.lblCommentImportExcelFdRecType = new System.Windows.Forms.Label();
            this.cboCommentImportExcelFdRecType = new System.Windows.Forms.ComboBox();
            this.lblCommentImportExcelFdEndYmd = new System.Windows.Forms.Label();
            this.cboCommentImportExcelFdEndYmd = new System.Windows.Forms.ComboBox();
            this.chkCommentImportExcelOpttion1stFlds = new System.Windows.Forms.CheckBox();
            this.lblCommentImportExcelFdKuDencd = new System.Windows.Forms.Label();
            this.cboCommentImportExcelFdShinryokbn = new System.Windows.Forms.ComboBox();
            this.btnCommentImportExcelExecute = new System.Windows.Forms.Button();
            this.cboCommentImportExcelFdKuDencd = new System.Windows.Forms.ComboBox();
            this.lblCommentImportExcelFdShinryokbn = new System.Windows.Forms.Label();
            this.lblCommentImportExcelFdShinryokbnName = new System.Windows.Forms.Label();
            this.lblCommentImportExcelFdBunrui = new System.Windows.Forms.Label();
            this.cboCommentImportExcelFdShinryoCode = new System.Windows.Forms.ComboBox();
            this.cboCommentImportExcelFdShinryokbnName = new System.Windows.Forms.ComboBox();
            this.cboCommentImportExcelFdBunrui = new System.Windows.Forms.ComboBox();
            this.fgCommentImportExcel = new C1.Win.C1FlexGrid.C1FlexGrid();
            this.lblCommentImportExcelFdShinryoCode = new System.Windows.Forms.Label();
            this.lblCommentImportExcelFdStartYmd = new System.Windows.Forms.Label();
            this.lblCommentImportExcelFdComment = new System.Windows.Forms.Label();
            this.cboCommentImportExcelFdShinryoName = new System.Windows.Forms.ComboBox();
            this.cboCommentImportExcelFdStartYmd = new System.Windows.Forms.ComboBox();
            this.label3 = new System.Windows.Forms.Label();
            this.cboCommentImportExcelFdComment = new System.Windows.Forms.ComboBox();
            this.lblCommentImportExcelFdShinryoName = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.txtCommentImportExcel = new System.Windows.Forms.TextBox();
            this.btnOpenDialogCommentImportExcel = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.lblCommentImportMsg = new System.Windows.Forms.Label();
            this.tabControl1.SuspendLayout();
            this.tabUseComment.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.fgUseComment)).BeginInit();
            this.tabComment.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.fgComment)).BeginInit();
            this.tabCommentImport.SuspendLayout();
            this.pnlCommentImportExcelMain.SuspendLayout();
            this.pnlCommentImportExcelSub.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.fgCommentImportExcel)).BeginInit();
            this.SuspendLayout();
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabUseComment);
            this.tabControl1.Controls.Add(this.tabComment);
            this.tabControl1.Controls.Add(this.tabCommentImport);
            this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl1.Location = new System.Drawing.Point(0, 0);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(608, 623);
            this.tabControl1.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight;
            this.tabControl1.TabIndex = 0;
            // 
            // tabUseComment
            // 
            this.tabUseComment.Controls.Add(this.lblMsg);
            this.tabUseComment.Controls.Add(this.btnDeleteUseComment);
            this.tabUseComment.Controls.Add(this.label4);
            this.tabUseComment.Controls.Add(this.fgUseComment);
            this.tabUseComment.Location = new System.Drawing.Point(4, 26);
            this.tabUseComment.Name = "tabUseComment";
            this.tabUseComment.Padding = new System.Windows.Forms.Padding(3);
            this.tabUseComment.Size = new System.Drawing.Size(600, 557);
            this.tabUseComment.TabIndex = 0;
            this.tabUseComment.Text = "使用したコメントテーブル";
            this.tabUseComment.UseVisualStyleBackColor = true;
            // 
            // lblMsg
            // 
            this.lblMsg.AutoEllipsis = true;
            this.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblMsg.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lblMsg.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblMsg.Location = new System.Drawing.Point(3, 529);
            this.lblMsg.Name = "lblMsg";
            this.lblMsg.Size = new System.Drawing.Size(594, 25);
            this.lblMsg.TabIndex = 101;
            this.lblMsg.Text = "lblMsg";
            this.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnDeleteUseComment
            // 
            this.btnDeleteUseComment.BackColor = System.Drawing.Color.MistyRose;
            this.btnDeleteUseComment.FlatAppearance.BorderColor = System.Drawing.Color.IndianRed;
            this.btnDeleteUseComment.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightCoral;
            this.btnDeleteUseComment.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDeleteUseComment.Location = new System.Drawing.Point(433, 480);
            this.btnDeleteUseComment.Name = "btnDeleteUseComment";
            this.btnDeleteUseComment.Size = new System.Drawing.Size(145, 35);
            this.btnDeleteUseComment.TabIndex = 100;
            this.btnDeleteUseComment.Text = "削除";
            this.btnDeleteUseComment.UseVisualStyleBackColor = false;
            this.btnDeleteUseComment.Click += new System.EventHandler(this.btnDeleteUseComment_Click);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(16, 12);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(389, 34);
            this.label4.TabIndex = 1;
            this.label4.Text = "使用したコメント一覧からデータを削除します。\r\n削除したいデータを選択（複数選択可）、削除ボタンで削除してください。";
            // 
            // fgUseComment
            // 
            this.fgUseComment.AllowEditing = false;
            this.fgUseComment.AutoResize = true;
            this.fgUseComment.ColumnInfo = "10,0,0,0,0,115,Columns:";
            this.fgUseComment.Location = new System.Drawing.Point(19, 61);
            this.fgUseComment.Name = "fgUseComment";
            this.fgUseComment.Rows.DefaultSize = 23;
            this.fgUseComment.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox;
            this.fgUseComment.Size = new System.Drawing.Size(559, 402);
            this.fgUseComment.TabIndex = 0;
            // 
            // tabComment
            // 
            this.tabComment.Controls.Add(this.cboレコード識別);
            this.tabComment.Controls.Add(this.label18);
            this.tabComment.Controls.Add(this.label17);
            this.tabComment.Controls.Add(this.label16);
            this.tabComment.Controls.Add(this.fgComment);
            this.tabComment.Controls.Add(this.btnAdd);
            this.tabComment.Controls.Add(this.lblID);
            this.tabComment.Controls.Add(this.label15);
            this.tabComment.Controls.Add(this.btnUpdate);
            this.tabComment.Controls.Add(this.btnDelete);
            this.tabComment.Controls.Add(this.dtp終了日);
            this.tabComment.Controls.Add(this.label14);
            this.tabComment.Controls.Add(this.dtp開始日);
            this.tabComment.Controls.Add(this.cbo診療区分分類名);
            this.tabComment.Controls.Add(this.label13);
            this.tabComment.Controls.Add(this.label12);
            this.tabComment.Controls.Add(this.txt診療行為);
            this.tabComment.Controls.Add(this.label11);
            this.tabComment.Controls.Add(this.txt診療コード);
            this.tabComment.Controls.Add(this.label10);
            this.tabComment.Controls.Add(this.txt診療区分);
            this.tabComment.Controls.Add(this.label9);
            this.tabComment.Controls.Add(this.txtKU_DENCD);
            this.tabComment.Controls.Add(this.label8);
            this.tabComment.Controls.Add(this.txt分類);
            this.tabComment.Controls.Add(this.label7);
            this.tabComment.Controls.Add(this.txtコメント);
            this.tabComment.Controls.Add(this.label6);
            this.tabComment.Controls.Add(this.btnSearch);
            this.tabComment.Controls.Add(this.txtSearchWord);
            this.tabComment.Controls.Add(this.label5);
            this.tabComment.Controls.Add(this.cboSearchKey);
            this.tabComment.Location = new System.Drawing.Point(4, 26);
            this.tabComment.Name = "tabComment";
            this.tabComment.Size = new System.Drawing.Size(600, 593);
            this.tabComment.TabIndex = 2;
            this.tabComment.Text = "コメントテーブル";
            this.tabComment.UseVisualStyleBackColor = true;
            // 
            // cboレコード識別
            // 
            this.cboレコード識別.FormattingEnabled = true;
            this.cboレコード識別.ImeMode = System.Windows.Forms.ImeMode.Hiragana;
            this.cboレコード識別.Location = new System.Drawing.Point(123, 560);
            this.cboレコード識別.Name = "cboレコード識別";
            this.cboレコード識別.Size = new System.Drawing.Size(150, 25);
            this.cboレコード識別.TabIndex = 13;
            // 
            // label18
            // 
            this.label18.AutoSize = true;
            this.label18.Location = new System.Drawing.Point(17, 563);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(73, 17);
            this.label18.TabIndex = 175;
            this.label18.Text = "レコード識別";
            // 
            // label17
            // 
            this.label17.AutoSize = true;
            this.label17.Font = new System.Drawing.Font("Meiryo UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label17.Location = new System.Drawing.Point(359, 204);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(230, 15);
            this.label17.TabIndex = 173;
            this.label17.Text = "↑ダブルクリックor選択行Enterで↓表示します";
            // 
            // label16
            // 
            this.label16.AutoSize = true;
            this.label16.Location = new System.Drawing.Point(128, 530);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(158, 17);
            this.label16.TabIndex = 172;
            this.label16.Text = "↑期限なしの場合チェックオフ";
            // 
            // fgComment
            // 
            this.fgComment.AllowEditing = false;
            this.fgComment.AutoResize = true;
            this.fgComment.BackColor = System.Drawing.Color.WhiteSmoke;
            this.fgComment.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
            this.fgComment.ColumnInfo = "6,0,0,0,0,120,Columns:";
            this.fgComment.Font = new System.Drawing.Font("Meiryo UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.fgComment.Location = new System.Drawing.Point(9, 44);
            this.fgComment.Margin = new System.Windows.Forms.Padding(4);
            this.fgComment.Name = "fgComment";
            this.fgComment.Rows.DefaultSize = 24;
            this.fgComment.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.fgComment.Size = new System.Drawing.Size(580, 156);
            this.fgComment.StyleInfo = resources.GetString("fgComment.StyleInfo");
            this.fgComment.TabIndex = 171;
            this.fgComment.DoubleClick += new System.EventHandler(this.fgComment_DoubleClick);
            // 
            // btnAdd
            // 
            this.btnAdd.BackColor = System.Drawing.Color.FloralWhite;
            this.btnAdd.FlatAppearance.BorderColor = System.Drawing.Color.Khaki;
            this.btnAdd.FlatAppearance.MouseOverBackColor = System.Drawing.Color.PaleGoldenrod;
            this.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnAdd.Font = new System.Drawing.Font("Meiryo UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnAdd.Location = new System.Drawing.Point(199, 225);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(100, 24);
            this.btnAdd.TabIndex = 99;
            this.btnAdd.Text = "新規作成";
            this.btnAdd.UseVisualStyleBackColor = false;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // lblID
            // 
            this.lblID.AutoSize = true;
            this.lblID.Location = new System.Drawing.Point(120, 228);
            this.lblID.Name = "lblID";
            this.lblID.Size = new System.Drawing.Size(23, 17);
            this.lblID.TabIndex = 103;
            this.lblID.Text = "ID";
            // 
            // label15
            // 
            this.label15.AutoSize = true;
            this.label15.Location = new System.Drawing.Point(17, 228);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(23, 17);
            this.label15.TabIndex = 102;
            this.label15.Text = "ID";
            // 
            // btnUpdate
            // 
            this.btnUpdate.BackColor = System.Drawing.Color.AliceBlue;
            this.btnUpdate.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnUpdate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSkyBlue;
            this.btnUpdate.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnUpdate.Location = new System.Drawing.Point(382, 550);
            this.btnUpdate.Name = "btnUpdate";
            this.btnUpdate.Size = new System.Drawing.Size(100, 35);
            this.btnUpdate.TabIndex = 100;
            this.btnUpdate.Text = "登録";
            this.btnUpdate.UseVisualStyleBackColor = false;
            this.btnUpdate.Click += new System.EventHandler(this.btnUpdate_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.BackColor = System.Drawing.Color.MistyRose;
            this.btnDelete.FlatAppearance.BorderColor = System.Drawing.Color.IndianRed;
            this.btnDelete.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightCoral;
            this.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDelete.Location = new System.Drawing.Point(489, 550);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(100, 35);
            this.btnDelete.TabIndex = 101;
            this.btnDelete.Text = "削除";
            this.btnDelete.UseVisualStyleBackColor = false;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // dtp終了日
            // 
            this.dtp終了日.Checked = false;
            this.dtp終了日.Location = new System.Drawing.Point(123, 503);
            this.dtp終了日.Name = "dtp終了日";
            this.dtp終了日.ShowCheckBox = true;
            this.dtp終了日.Size = new System.Drawing.Size(151, 24);
            this.dtp終了日.TabIndex = 12;
            // 
            // label14
            // 
            this.label14.AutoSize = true;
            this.label14.Location = new System.Drawing.Point(18, 507);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(47, 17);
            this.label14.TabIndex = 23;
            this.label14.Text = "終了日";
            // 
            // dtp開始日
            // 
            this.dtp開始日.Location = new System.Drawing.Point(123, 473);
            this.dtp開始日.Name = "dtp開始日";
            this.dtp開始日.Size = new System.Drawing.Size(151, 24);
            this.dtp開始日.TabIndex = 11;
            // 
            // cbo診療区分分類名
            // 
            this.cbo診療区分分類名.FormattingEnabled = true;
            this.cbo診療区分分類名.ImeMode = System.Windows.Forms.ImeMode.Hiragana;
            this.cbo診療区分分類名.Location = new System.Drawing.Point(123, 438);
            this.cbo診療区分分類名.Name = "cbo診療区分分類名";
            this.cbo診療区分分類名.Size = new System.Drawing.Size(150, 25);
            this.cbo診療区分分類名.TabIndex = 10;
            // 
            // label13
            // 
            this.label13.AutoSize = true;
            this.label13.Location = new System.Drawing.Point(17, 441);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(99, 17);
            this.label13.TabIndex = 19;
            this.label13.Text = "診療区分分類名";
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Location = new System.Drawing.Point(18, 478);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(47, 17);
            this.label12.TabIndex = 18;
            this.label12.Text = "開始日";
            // 
            // txt診療行為
            // 
            this.txt診療行為.ImeMode = System.Windows.Forms.ImeMode.Hiragana;
            this.txt診療行為.Location = new System.Drawing.Point(123, 405);
            this.txt診療行為.Name = "txt診療行為";
            this.txt診療行為.Size = new System.Drawing.Size(361, 24);
            this.txt診療行為.TabIndex = 9;
            this.txt診療行為.Enter += new System.EventHandler(this.ControlEnter);
            this.txt診療行為.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Location = new System.Drawing.Point(18, 408);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(60, 17);
            this.label11.TabIndex = 16;
            this.label11.Text = "診療行為";
            // 
            // txt診療コード
            // 
            this.txt診療コード.Location = new System.Drawing.Point(123, 375);
            this.txt診療コード.Name = "txt診療コード";
            this.txt診療コード.Size = new System.Drawing.Size(100, 24);
            this.txt診療コード.TabIndex = 8;
            this.txt診療コード.Enter += new System.EventHandler(this.ControlEnter);
            this.txt診療コード.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Location = new System.Drawing.Point(18, 378);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(63, 17);
            this.label10.TabIndex = 14;
            this.label10.Text = "診療コード";
            // 
            // txt診療区分
            // 
            this.txt診療区分.Location = new System.Drawing.Point(123, 345);
            this.txt診療区分.Name = "txt診療区分";
            this.txt診療区分.Size = new System.Drawing.Size(100, 24);
            this.txt診療区分.TabIndex = 7;
            this.txt診療区分.Enter += new System.EventHandler(this.ControlEnter);
            this.txt診療区分.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(18, 348);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(60, 17);
            this.label9.TabIndex = 12;
            this.label9.Text = "診療区分";
            // 
            // txtKU_DENCD
            // 
            this.txtKU_DENCD.Location = new System.Drawing.Point(123, 315);
            this.txtKU_DENCD.Name = "txtKU_DENCD";
            this.txtKU_DENCD.Size = new System.Drawing.Size(100, 24);
            this.txtKU_DENCD.TabIndex = 6;
            this.txtKU_DENCD.Enter += new System.EventHandler(this.ControlEnter);
            this.txtKU_DENCD.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(18, 318);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(81, 17);
            this.label8.TabIndex = 10;
            this.label8.Text = "KU_DENCD";
            // 
            // txt分類
            // 
            this.txt分類.Location = new System.Drawing.Point(123, 285);
            this.txt分類.Name = "txt分類";
            this.txt分類.Size = new System.Drawing.Size(100, 24);
            this.txt分類.TabIndex = 5;
            this.txt分類.Enter += new System.EventHandler(this.ControlEnter);
            this.txt分類.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(18, 288);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(34, 17);
            this.label7.TabIndex = 8;
            this.label7.Text = "分類";
            // 
            // txtコメント
            // 
            this.txtコメント.ImeMode = System.Windows.Forms.ImeMode.Hiragana;
            this.txtコメント.Location = new System.Drawing.Point(123, 255);
            this.txtコメント.Name = "txtコメント";
            this.txtコメント.Size = new System.Drawing.Size(438, 24);
            this.txtコメント.TabIndex = 4;
            this.txtコメント.Enter += new System.EventHandler(this.ControlEnter);
            this.txtコメント.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(18, 258);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(45, 17);
            this.label6.TabIndex = 6;
            this.label6.Text = "コメント";
            // 
            // btnSearch
            // 
            this.btnSearch.BackColor = System.Drawing.Color.PaleTurquoise;
            this.btnSearch.FlatAppearance.BorderColor = System.Drawing.Color.LightSeaGreen;
            this.btnSearch.FlatAppearance.MouseOverBackColor = System.Drawing.Color.MediumTurquoise;
            this.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSearch.Font = new System.Drawing.Font("Meiryo UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnSearch.Location = new System.Drawing.Point(489, 11);
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Size = new System.Drawing.Size(54, 24);
            this.btnSearch.TabIndex = 2;
            this.btnSearch.Text = "検索";
            this.btnSearch.UseVisualStyleBackColor = false;
            this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
            // 
            // txtSearchWord
            // 
            this.txtSearchWord.ImeMode = System.Windows.Forms.ImeMode.Hiragana;
            this.txtSearchWord.Location = new System.Drawing.Point(214, 11);
            this.txtSearchWord.Name = "txtSearchWord";
            this.txtSearchWord.Size = new System.Drawing.Size(270, 24);
            this.txtSearchWord.TabIndex = 1;
            this.txtSearchWord.Enter += new System.EventHandler(this.ControlEnter);
            this.txtSearchWord.Leave += new System.EventHandler(this.ControlLeave);
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(18, 13);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(34, 17);
            this.label5.TabIndex = 3;
            this.label5.Text = "検索";
            // 
            // cboSearchKey
            // 
            this.cboSearchKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSearchKey.FormattingEnabled = true;
            this.cboSearchKey.Location = new System.Drawing.Point(58, 10);
            this.cboSearchKey.Name = "cboSearchKey";
            this.cboSearchKey.Size = new System.Drawing.Size(152, 25);
            this.cboSearchKey.TabIndex = 0;
            // 
            // tabCommentImport
            // 
            this.tabCommentImport.Controls.Add(this.pnlCommentImportExcelMain);
            this.tabCommentImport.Controls.Add(this.lblCommentImportMsg);
            this.tabCommentImport.Location = new System.Drawing.Point(4, 26);
            this.tabCommentImport.Name = "tabCommentImport";
            this.tabCommentImport.Padding = new System.Windows.Forms.Padding(3);
            this.tabCommentImport.Size = new System.Drawing.Size(600, 593);
            this.tabCommentImport.TabIndex = 1;
            this.tabCommentImport.Text = "コメントテーブルインポート";
            this.tabCommentImport.UseVisualStyleBackColor = true;
            // 
            // pnlCommentImportExcelMain
            // 
            this.pnlCommentImportExcelMain.Controls.Add(this.pnlCommentImportExcelSub);
            this.pnlCommentImportExcelMain.Controls.Add(this.label2);
            this.pnlCommentImportExcelMain.Controls.Add(this.txtCommentImportExcel);
            this.pnlCommentImportExcelMain.Controls.Add(this.btnOpenDialogCommentImportExcel);
            this.pnlCommentImportExcelMain.Controls.Add(this.label1);
            this.pnlCommentImportExcelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlCommentImportExcelMain.Location = new System.Drawing.Point(3, 3);
            this.pnlCommentImportExcelMain.Name = "pnlCommentImportExcelMain";
            this.pnlCommentImportExcelMain.Size = new System.Drawing.Size(594, 562);
            this.pnlCommentImportExcelMain.TabIndex = 0;
            // 
            // pnlCommentImportExcelSub
            // 
            this.pnlCommentImportExcelSub.Controls.Add(this.lblCommentImportExcelFdRecType);
            this.pnlCommentImportExcelSub.Controls.Add(this.cboCommentImportExcelFdRecType);
            this.pnlCommentImportExcelSub.Controls.Add(this.lblCommentImportExcelFdEndYmd);
            this.pnlCommentImportExcelSub.Controls.Add(this.cboCommentImportExcelFdEndYmd);
            this.pnlCommentImportExcelSub.Controls.Add(this.chkCommentImportExcelOpttion1stFlds);
            this.pnlCommentImportExcelSub.Controls.Add(this.lblCommentImportExcelFdKuDencd);
            this.pnlCommentImportExcelSub.Controls.Add(this.cboCommentImportExcelFdShinryokbn);
            this.pnlCommentImportExcelSub.Controls.Add(this.btnCommentImportExcelExecute);
            this.pnlCommentImportExcelSub.Controls.Add(this.cboCommentImportExcelFdKuDencd);
            this.pnlCommentImportExcelSub.Controls.Add(this.lblCommentImportExcelFdShinryokbn);
            this.pnlCommentImportExcelSub.Controls.Add(this.lblCommentImportExcelFdShinryokbnName);
            this.pnlCommentImportExcelSub.Controls.Add(this.lblCommentImportExcelFdBunrui);
            this.pnlCommentImportExcelSub.Controls.Add(this.cboCommentImportExcelFdShinryoCode);
            this.pnlCommentImportExcelSub.Controls.Add(this.cboCommentImportExcelFdShinryokbnName);
            this.pnlCommentImportExcelSub.Controls.Add(this.cboCommentImportExcelFdBunrui);
            this.pnlCommentImportExcelSub.Controls.Add(this.fgCommentImportExcel);
            this.pnlCommentImportExcelSub.Controls.Add(this.lblCommentImportExcelFdShinryoCode);
            this.pnlCommentImportExcelSub.Controls.Add(this.lblCommentImportExcelFdStartYmd);
            this.pnlCommentImportExcelSub.Controls.Add(this.lblCommentImportExcelFdComment);
            this.pnlCommentImportExcelSub.Controls.Add(this.cboCommentImportExcelFdShinryoName);
            this.pnlCommentImportExcelSub.Controls.Add(this.cboCommentImportExcelFdStartYmd);
            this.pnlCommentImportExcelSub.Controls.Add(this.label3);
            this.pnlCommentImportExcelSub.Controls.Add(this.cboCommentImportExcelFdComment);
            this.pnlCommentImportExcelSub.Controls.Add(this.lblCommentImportExcelFdShinryoName);
            this.pnlCommentImportExcelSub.Location = new System.Drawing.Point(19, 93);
            this.pnlCommentImportExcelSub.Name = "pnlCommentImportExcelSub";
            this.pnlCommentImportExcelSub.Size = new System.Drawing.Size(565, 466);
            this.pnlCommentImportExcelSub.TabIndex = 3;
            // 
            // lblCommentImportExcelFdRecType
            // 
            this.lblCommentImportExcelFdRecType.AutoSize = true;
            this.lblCommentImportExcelFdRecType.Location = new System.Drawing.Point(6, 435);
            this.lblCommentImportExcelFdRecType.Name = "lblCommentImportExcelFdRecType";
            this.lblCommentImportExcelFdRecType.Size = new System.Drawing.Size(73, 17);
            this.lblCommentImportExcelFdRecType.TabIndex = 103;
            this.lblCommentImportExcelFdRecType.Text = "レコード識別";
            // 
            // cboCommentImportExcelFdRecType
            // 
            this.cboCommentImportExcelFdRecType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCommentImportExcelFdRecType.FormattingEnabled = true;
            this.cboCommentImportExcelFdRecType.Location = new System.Drawing.Point(123, 432);
            this.cboCommentImportExcelFdRecType.Name = "cboCommentImportExcelFdRecType";
            this.cboCommentImportExcelFdRecType.Size = new System.Drawing.Size(112, 25);
            this.cboCommentImportExcelFdRecType.TabIndex = 15;
            // 
            // lblCommentImportExcelFdEndYmd
            // 
            this.lblCommentImportExcelFdEndYmd.AutoSize = true;
            this.lblCommentImportExcelFdEndYmd.Location = new System.Drawing.Point(6, 406);
            this.lblCommentImportExcelFdEndYmd.Name = "lblCommentImportExcelFdEndYmd";
            this.lblCommentImportExcelFdEndYmd.Size = new System.Drawing.Size(47, 17);
            this.lblCommentImportExcelFdEndYmd.TabIndex = 101;
            this.lblCommentImportExcelFdEndYmd.Text = "終了日";
            // 
            // cboCommentImportExcelFdEndYmd
            // 
            this.cboCommentImportExcelFdEndYmd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCommentImportExcelFdEndYmd.FormattingEnabled = true;
            this.cboCommentImportExcelFdEndYmd.Location = new System.Drawing.Point(123, 403);
            this.cboCommentImportExcelFdEndYmd.Name = "cboCommentImportExcelFdEndYmd";
            this.cboCommentImportExcelFdEndYmd.Size = new System.Drawing.Size(112, 25);
            this.cboCommentImportExcelFdEndYmd.TabIndex = 14;
            // 
            // chkCommentImportExcelOpttion1stFlds
            // 
            this.chkCommentImportExcelOpttion1stFlds.AutoSize = true;
            this.chkCommentImportExcelOpttion1stFlds.Location = new System.Drawing.Point(3, 3);
            this.chkCommentImportExcelOpttion1stFlds.Name = "chkCommentImportExcelOpttion1stFlds";
            this.chkCommentImportExcelOpttion1stFlds.Size = new System.Drawing.Size(165, 21);
            this.chkCommentImportExcelOpttion1stFlds.TabIndex = 4;
            this.chkCommentImportExcelOpttion1stFlds.Text = "先頭行をフィールド名とする";
            this.chkCommentImportExcelOpttion1stFlds.UseVisualStyleBackColor = true;
            this.chkCommentImportExcelOpttion1stFlds.CheckedChanged += new System.EventHandler(this.chkCommentImportExcelOpttion1stFlds_CheckedChanged);
            // 
            // lblCommentImportExcelFdKuDencd
            // 
            this.lblCommentImportExcelFdKuDencd.AutoSize = true;
            this.lblCommentImportExcelFdKuDencd.Location = new System.Drawing.Point(6, 232);
            this.lblCommentImportExcelFdKuDencd.Name = "lblCommentImportExcelFdKuDencd";
            this.lblCommentImportExcelFdKuDencd.Size = new System.Drawing.Size(81, 17);
            this.lblCommentImportExcelFdKuDencd.TabIndex = 14;
            this.lblCommentImportExcelFdKuDencd.Text = "KU_DENCD";
            // 
            // cboCommentImportExcelFdShinryokbn
            // 
            this.cboCommentImportExcelFdShinryokbn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCommentImportExcelFdShinryokbn.FormattingEnabled = true;
            this.cboCommentImportExcelFdShinryokbn.Location = new System.Drawing.Point(123, 258);
            this.cboCommentImportExcelFdShinryokbn.Name = "cboCommentImportExcelFdShinryokbn";
            this.cboCommentImportExcelFdShinryokbn.Size = new System.Drawing.Size(112, 25);
            this.cboCommentImportExcelFdShinryokbn.TabIndex = 9;
            // 
            // btnCommentImportExcelExecute
            // 
            this.btnCommentImportExcelExecute.BackColor = System.Drawing.Color.MistyRose;
            this.btnCommentImportExcelExecute.FlatAppearance.BorderColor = System.Drawing.Color.IndianRed;
            this.btnCommentImportExcelExecute.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightCoral;
            this.btnCommentImportExcelExecute.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCommentImportExcelExecute.Location = new System.Drawing.Point(411, 422);
            this.btnCommentImportExcelExecute.Name = "btnCommentImportExcelExecute";
            this.btnCommentImportExcelExecute.Size = new System.Drawing.Size(145, 35);
            this.btnCommentImportExcelExecute.TabIndex = 99;
            this.btnCommentImportExcelExecute.Text = "インポート開始";
            this.btnCommentImportExcelExecute.UseVisualStyleBackColor = false;
            this.btnCommentImportExcelExecute.Click += new System.EventHandler(this.btnCommentImportExcelExecute_Click);
            // 
            // cboCommentImportExcelFdKuDencd
            // 
            this.cboCommentImportExcelFdKuDencd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCommentImportExcelFdKuDencd.FormattingEnabled = true;
            this.cboCommentImportExcelFdKuDencd.Location = new System.Drawing.Point(123, 229);
            this.cboCommentImportExcelFdKuDencd.Name = "cboCommentImportExcelFdKuDencd";
            this.cboCommentImportExcelFdKuDencd.Size = new System.Drawing.Size(112, 25);
            this.cboCommentImportExcelFdKuDencd.TabIndex = 8;
            // 
            // lblCommentImportExcelFdShinryokbn
            // 
            this.lblCommentImportExcelFdShinryokbn.AutoSize = true;
            this.lblCommentImportExcelFdShinryokbn.Location = new System.Drawing.Point(6, 261);
            this.lblCommentImportExcelFdShinryokbn.Name = "lblCommentImportExcelFdShinryokbn";
            this.lblCommentImportExcelFdShinryokbn.Size = new System.Drawing.Size(60, 17);
            this.lblCommentImportExcelFdShinryokbn.TabIndex = 16;
            this.lblCommentImportExcelFdShinryokbn.Text = "診療区分";
            // 
            // lblCommentImportExcelFdShinryokbnName
            // 
            this.lblCommentImportExcelFdShinryokbnName.AutoSize = true;
            this.lblCommentImportExcelFdShinryokbnName.Location = new System.Drawing.Point(6, 377);
            this.lblCommentImportExcelFdShinryokbnName.Name = "lblCommentImportExcelFdShinryokbnName";
            this.lblCommentImportExcelFdShinryokbnName.Size = new System.Drawing.Size(99, 17);
            this.lblCommentImportExcelFdShinryokbnName.TabIndex = 24;
            this.lblCommentImportExcelFdShinryokbnName.Text = "診療区分分類名";
            // 
            // lblCommentImportExcelFdBunrui
            // 
            this.lblCommentImportExcelFdBunrui.AutoSize = true;
            this.lblCommentImportExcelFdBunrui.Location = new System.Drawing.Point(6, 203);
            this.lblCommentImportExcelFdBunrui.Name = "lblCommentImportExcelFdBunrui";
            this.lblCommentImportExcelFdBunrui.Size = new System.Drawing.Size(34, 17);
            this.lblCommentImportExcelFdBunrui.TabIndex = 12;
            this.lblCommentImportExcelFdBunrui.Text = "分類";
            // 
            // cboCommentImportExcelFdShinryoCode
            // 
            this.cboCommentImportExcelFdShinryoCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCommentImportExcelFdShinryoCode.FormattingEnabled = true;
            this.cboCommentImportExcelFdShinryoCode.Location = new System.Drawing.Point(123, 287);
            this.cboCommentImportExcelFdShinryoCode.Name = "cboCommentImportExcelFdShinryoCode";
            this.cboCommentImportExcelFdShinryoCode.Size = new System.Drawing.Size(112, 25);
            this.cboCommentImportExcelFdShinryoCode.TabIndex = 10;
            // 
            // cboCommentImportExcelFdShinryokbnName
            // 
            this.cboCommentImportExcelFdShinryokbnName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCommentImportExcelFdShinryokbnName.FormattingEnabled = true;
            this.cboCommentImportExcelFdShinryokbnName.Location = new System.Drawing.Point(123, 374);
            this.cboCommentImportExcelFdShinryokbnName.Name = "cboCommentImportExcelFdShinryokbnName";
            this.cboCommentImportExcelFdShinryokbnName.Size = new System.Drawing.Size(112, 25);
            this.cboCommentImportExcelFdShinryokbnName.TabIndex = 13;
            // 
            // cboCommentImportExcelFdBunrui
            // 
            this.cboCommentImportExcelFdBunrui.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCommentImportExcelFdBunrui.FormattingEnabled = true;
            this.cboCommentImportExcelFdBunrui.Location = new System.Drawing.Point(123, 200);
            this.cboCommentImportExcelFdBunrui.Name = "cboCommentImportExcelFdBunrui";
            this.cboCommentImportExcelFdBunrui.Size = new System.Drawing.Size(112, 25);
            this.cboCommentImportExcelFdBunrui.TabIndex = 7;
            // 
            // fgCommentImportExcel
            // 
            this.fgCommentImportExcel.AllowEditing = false;
            this.fgCommentImportExcel.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Both;
            this.fgCommentImportExcel.ColumnInfo = "10,1,0,0,0,110,Columns:";
            this.fgCommentImportExcel.Font = new System.Drawing.Font("Meiryo UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.fgCommentImportExcel.Location = new System.Drawing.Point(3, 30);
            this.fgCommentImportExcel.Name = "fgCommentImportExcel";
            this.fgCommentImportExcel.Rows.DefaultSize = 22;
            this.fgCommentImportExcel.Size = new System.Drawing.Size(553, 104);
            this.fgCommentImportExcel.TabIndex = 5;
            // 
            // lblCommentImportExcelFdShinryoCode
            // 
            this.lblCommentImportExcelFdShinryoCode.AutoSize = true;
            this.lblCommentImportExcelFdShinryoCode.Location = new System.Drawing.Point(6, 290);
            this.lblCommentImportExcelFdShinryoCode.Name = "lblCommentImportExcelFdShinryoCode";
            this.lblCommentImportExcelFdShinryoCode.Size = new System.Drawing.Size(63, 17);
            this.lblCommentImportExcelFdShinryoCode.TabIndex = 18;
            this.lblCommentImportExcelFdShinryoCode.Text = "診療コード";
            // 
            // lblCommentImportExcelFdStartYmd
            // 
            this.lblCommentImportExcelFdStartYmd.AutoSize = true;
            this.lblCommentImportExcelFdStartYmd.Location = new System.Drawing.Point(6, 348);
            this.lblCommentImportExcelFdStartYmd.Name = "lblCommentImportExcelFdStartYmd";
            this.lblCommentImportExcelFdStartYmd.Size = new System.Drawing.Size(47, 17);
            this.lblCommentImportExcelFdStartYmd.TabIndex = 22;
            this.lblCommentImportExcelFdStartYmd.Text = "開始日";
            // 
            // lblCommentImportExcelFdComment
            // 
            this.lblCommentImportExcelFdComment.AutoSize = true;
            this.lblCommentImportExcelFdComment.Location = new System.Drawing.Point(6, 174);
            this.lblCommentImportExcelFdComment.Name = "lblCommentImportExcelFdComment";
            this.lblCommentImportExcelFdComment.Size = new System.Drawing.Size(45, 17);
            this.lblCommentImportExcelFdComment.TabIndex = 10;
            this.lblCommentImportExcelFdComment.Text = "コメント";
            // 
            // cboCommentImportExcelFdShinryoName
            // 
            this.cboCommentImportExcelFdShinryoName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCommentImportExcelFdShinryoName.FormattingEnabled = true;
            this.cboCommentImportExcelFdShinryoName.Location = new System.Drawing.Point(123, 316);
            this.cboCommentImportExcelFdShinryoName.Name = "cboCommentImportExcelFdShinryoName";
            this.cboCommentImportExcelFdShinryoName.Size = new System.Drawing.Size(112, 25);
            this.cboCommentImportExcelFdShinryoName.TabIndex = 11;
            // 
            // cboCommentImportExcelFdStartYmd
            // 
            this.cboCommentImportExcelFdStartYmd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCommentImportExcelFdStartYmd.FormattingEnabled = true;
            this.cboCommentImportExcelFdStartYmd.Location = new System.Drawing.Point(123, 345);
            this.cboCommentImportExcelFdStartYmd.Name = "cboCommentImportExcelFdStartYmd";
            this.cboCommentImportExcelFdStartYmd.Size = new System.Drawing.Size(112, 25);
            this.cboCommentImportExcelFdStartYmd.TabIndex = 12;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(6, 144);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(194, 17);
            this.label3.TabIndex = 9;
            this.label3.Text = "対応するフィールドを指定してください";
            // 
            // cboCommentImportExcelFdComment
            // 
            this.cboCommentImportExcelFdComment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCommentImportExcelFdComment.FormattingEnabled = true;
            this.cboCommentImportExcelFdComment.Location = new System.Drawing.Point(123, 171);
            this.cboCommentImportExcelFdComment.Name = "cboCommentImportExcelFdComment";
            this.cboCommentImportExcelFdComment.Size = new System.Drawing.Size(112, 25);
            this.cboCommentImportExcelFdComment.TabIndex = 6;
            // 
            // lblCommentImportExcelFdShinryoName
            // 
            this.lblCommentImportExcelFdShinryoName.AutoSize = true;
            this.lblCommentImportExcelFdShinryoName.Location = new System.Drawing.Point(6, 319);
            this.lblCommentImportExcelFdShinryoName.Name = "lblCommentImportExcelFdShinryoName";
            this.lblCommentImportExcelFdShinryoName.Size = new System.Drawing.Size(60, 17);
            this.lblCommentImportExcelFdShinryoName.TabIndex = 20;
            this.lblCommentImportExcelFdShinryoName.Text = "診療行為";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(5, 10);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(266, 34);
            this.label2.TabIndex = 5;
            this.label2.Text = "Excelシートより、コメントテーブルを入れ替えます。\r\nExcelファイルを指定してください。";
            // 
            // txtCommentImportExcel
            // 
            this.txtCommentImportExcel.Location = new System.Drawing.Point(100, 60);
            this.txtCommentImportExcel.Name = "txtCommentImportExcel";
            this.txtCommentImportExcel.Size = new System.Drawing.Size(440, 24);
            this.txtCommentImportExcel.TabIndex = 1;
            this.txtCommentImportExcel.TextChanged += new System.EventHandler(this.txtCommentImportExcel_TextChanged);
            // 
            // btnOpenDialogCommentImportExcel
            // 
            this.btnOpenDialogCommentImportExcel.Location = new System.Drawing.Point(543, 59);
            this.btnOpenDialogCommentImportExcel.Name = "btnOpenDialogCommentImportExcel";
            this.btnOpenDialogCommentImportExcel.Size = new System.Drawing.Size(32, 25);
            this.btnOpenDialogCommentImportExcel.TabIndex = 2;
            this.btnOpenDialogCommentImportExcel.Text = "...";
            this.btnOpenDialogCommentImportExcel.UseVisualStyleBackColor = true;
            this.btnOpenDialogCommentImportExcel.Click += new System.EventHandler(this.btnOpenDialogCommentImportExcel_Click);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(16, 63);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(78, 17);
            this.label1.TabIndex = 4;
            this.label1.Text = "Excelファイル";
            // 
            // lblCommentImportMsg
            // 
            this.lblCommentImportMsg.AutoEllipsis = true;
            this.lblCommentImportMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblCommentImportMsg.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lblCommentImportMsg.Font = new System.Drawing.Font("Meiryo UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblCommentImportMsg.Location = new System.Drawing.Point(3, 565);
            this.lblCommentImportMsg.Name = "lblCommentImportMsg";
            this.lblCommentImportMsg.Size = new System.Drawing.Size(594, 25);
            this.lblCommentImportMsg.TabIndex = 26;
            this.lblCommentImportMsg.Text = "lblCommentImportMsg";
            this.lblCommentImportMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(608, 623);
            this.Controls.Add(this.tabControl1);
            this.Font = new System.Drawing.Font("Meiryo UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MaximizeBox = false;
            this.Name = "Form1";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Form1";
            this.Activated += new System.EventHandler(this.Form1_Activated);
            this.Load += new System.EventHandler(this.Form1_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Form1_KeyDown);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.Form1_KeyPress);
            this.tabControl1.ResumeLayout(false);
            this.tabUseComment.ResumeLayout(false);
            this.tabUseComment.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.fgUseComment)).EndInit();
            this.tabComment.ResumeLayout(false);
            this.tabComment.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.fgComment)).EndInit();
            this.tabCommentImport.ResumeLayout(false);
            this.pnlCommentImportExcelMain.ResumeLayout(false);
            this.pnlCommentImportExcelMain.PerformLayout();
            this.pnlCommentImportExcelSub.ResumeLayout(false);
            this.pnlCommentImportExcelSub.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.fgCommentImportExcel)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabUseComment;
        private System.Windows.Forms.TabPage tabCommentImport;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button btnOpenDialogCommentImportExcel;
        private System.Windows.Forms.TextBox txtCommentImportExcel;
        private C1.Win.C1FlexGrid.C1FlexGrid fgCommentImportExcel;
        private System.Windows.Forms.CheckBox chkCommentImportExcelOpttion1stFlds;
        private System.Windows.Forms.Label lblCommentImportMsg;
        private System.Windows.Forms.Button btnCommentImportExcelExecute;
        private System.Windows.Forms.Label lblCommentImportExcelFdShinryokbnName;
        private System.Windows.Forms.ComboBox cboCommentImportExcelFdShinryokbnName;
        private System.Windows.Forms.Label lblCommentImportExcelFdStartYmd;
        private System.Windows.Forms.ComboBox cboCommentImportExcelFdStartYmd;
        private System.Windows.Forms.Label lblCommentImportExcelFdShinryoName;
        private System.Windows.Forms.ComboBox cboCommentImportExcelFdShinryoName;
        private System.Windows.Forms.Label lblCommentImportExcelFdShinryoCode;
        private System.Windows.Forms.ComboBox cboCommentImportExcelFdShinryoCode;
        private System.Windows.Forms.Label lblCommentImportExcelFdShinryokbn;
        private System.Windows.Forms.ComboBox cboCommentImportExcelFdShinryokbn;
        private System.Windows.Forms.Label lblCommentImportExcelFdKuDencd;
        private System.Windows.Forms.ComboBox cboCommentImportExcelFdKuDencd;
        private System.Windows.Forms.Label lblCommentImportExcelFdBunrui;
        private System.Windows.Forms.ComboBox cboCommentImportExcelFdBunrui;
        private System.Windows.Forms.Label lblCommentImportExcelFdComment;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ComboBox cboCommentImportExcelFdComment;
        private System.Windows.Forms.Panel pnlCommentImportExcelMain;
        private System.Windows.Forms.Panel pnlCommentImportExcelSub;
        private System.Windows.Forms.Label label4;
        private C1.Win.C1FlexGrid.C1FlexGrid fgUseComment;
        private System.Windows.Forms.Label lblMsg;
        private System.Windows.Forms.Button btnDeleteUseComment;
        private System.Windows.Forms.TabPage tabComment;
        private System.Windows.Forms.TextBox txtSearchWord;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.ComboBox cboSearchKey;
        private System.Windows.Forms.Button btnSearch;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.DateTimePicker dtp終了日;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.DateTimePicker dtp開始日;
        private System.Windows.Forms.ComboBox cbo診療区分分類名;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.TextBox txt診療行為;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.TextBox txt診療コード;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.TextBox txt診療区分;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.TextBox txtKU_DENCD;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.TextBox txt分類;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.TextBox txtコメント;
        private System.Windows.Forms.Button btnUpdate;
        private System.Windows.Forms.Button btnDelete;
        private System.Windows.Forms.Label lblID;
        private System.Windows.Forms.Label label15;
        private System.Windows.Forms.Button btnAdd;
        private C1.Win.C1FlexGrid.C1FlexGrid fgComment;
        private System.Windows.Forms.Label label16;
        private System.Windows.Forms.Label label17;
        private System.Windows.Forms.ComboBox cboレコード識別;
        private System.Windows.Forms.Label label18;
        private System.Windows.Forms.Label lblCommentImportExcelFdRecType;
        private System.Windows.Forms.ComboBox cboCommentImportExcelFdRecType;
        private System.Windows.Forms.Label lblCommentImportExcelFdEndYmd;
        private System.Windows.Forms.ComboBox cboCommentImportExcelFdEndYmd;
    }
}
