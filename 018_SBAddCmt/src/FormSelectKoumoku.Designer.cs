namespace SBAddCmt
{
    partial class FormSelectKoumoku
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
            this.components = new System.ComponentModel.Container();
            this.labelExp = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.lstExp = new System.Windows.Forms.ListBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.labelVal = new System.Windows.Forms.Label();
            this.lstVal = new System.Windows.Forms.ListBox();
            this.labelKoumoku = new System.Windows.Forms.Label();
            this.lstKirikae = new System.Windows.Forms.ListBox();
            this.btnNoSentakuComment = new System.Windows.Forms.Button();
            this.rtKisaiYouryou = new System.Windows.Forms.RichTextBox();
            this.rbJidou = new System.Windows.Forms.RadioButton();
            this.rbDef = new System.Windows.Forms.RadioButton();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.メニューToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tsNoShowHojyo = new System.Windows.Forms.ToolStripMenuItem();
            this.cbCheckzumi = new System.Windows.Forms.CheckBox();
            this.menuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // labelExp
            // 
            this.labelExp.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.labelExp.Location = new System.Drawing.Point(20, 72);
            this.labelExp.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.labelExp.Name = "labelExp";
            this.labelExp.Size = new System.Drawing.Size(616, 58);
            this.labelExp.TabIndex = 0;
            this.labelExp.Text = "左上の記載事項のリストボックスをクリックすると右に記載要件が表示されます。それを読んで選択式コメントが必要か判断してください。";
            // 
            // label2
            // 
            this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label2.Location = new System.Drawing.Point(21, 439);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(483, 20);
            this.label2.TabIndex = 1;
            this.label2.Text = "入力する選択式コメントを選んでください(Shift, Ctrlキーを押して複数選択可)：";
            // 
            // lstExp
            // 
            this.lstExp.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lstExp.Font = new System.Drawing.Font("メイリオ", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lstExp.FormattingEnabled = true;
            this.lstExp.HorizontalScrollbar = true;
            this.lstExp.ItemHeight = 23;
            this.lstExp.Location = new System.Drawing.Point(12, 470);
            this.lstExp.Name = "lstExp";
            this.lstExp.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lstExp.Size = new System.Drawing.Size(645, 119);
            this.lstExp.TabIndex = 2;
            this.lstExp.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lstExp_MouseDoubleClick);
            this.lstExp.MouseClick += new System.Windows.Forms.MouseEventHandler(this.lstExp_MouseClick);
            this.lstExp.SelectedIndexChanged += new System.EventHandler(this.lstExp_SelectedIndexChanged);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnOK.Font = new System.Drawing.Font("メイリオ", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnOK.Location = new System.Drawing.Point(24, 678);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(294, 63);
            this.btnOK.TabIndex = 3;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnCancel.Font = new System.Drawing.Font("メイリオ", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnCancel.Location = new System.Drawing.Point(347, 678);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(290, 63);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "キャンセル";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // labelVal
            // 
            this.labelVal.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.labelVal.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.labelVal.Location = new System.Drawing.Point(21, 286);
            this.labelVal.Name = "labelVal";
            this.labelVal.Size = new System.Drawing.Size(616, 48);
            this.labelVal.TabIndex = 1;
            this.labelVal.Text = "下記の検査結果が見つかりました。選択すると検査結果の値、実施日が選択式コメントに自動転記されます。";
            // 
            // lstVal
            // 
            this.lstVal.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lstVal.Font = new System.Drawing.Font("メイリオ", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lstVal.FormattingEnabled = true;
            this.lstVal.HorizontalScrollbar = true;
            this.lstVal.ItemHeight = 23;
            this.lstVal.Location = new System.Drawing.Point(12, 337);
            this.lstVal.Name = "lstVal";
            this.lstVal.Size = new System.Drawing.Size(645, 96);
            this.lstVal.TabIndex = 4;
            this.lstVal.SelectedIndexChanged += new System.EventHandler(this.lstVal_SelectedIndexChanged);
            // 
            // labelKoumoku
            // 
            this.labelKoumoku.AutoEllipsis = true;
            this.labelKoumoku.AutoSize = true;
            this.labelKoumoku.Font = new System.Drawing.Font("メイリオ", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.labelKoumoku.Location = new System.Drawing.Point(18, 26);
            this.labelKoumoku.Name = "labelKoumoku";
            this.labelKoumoku.Size = new System.Drawing.Size(68, 28);
            this.labelKoumoku.TabIndex = 5;
            this.labelKoumoku.Text = "label3";
            // 
            // lstKirikae
            // 
            this.lstKirikae.Font = new System.Drawing.Font("メイリオ", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lstKirikae.FormattingEnabled = true;
            this.lstKirikae.ItemHeight = 23;
            this.lstKirikae.Location = new System.Drawing.Point(12, 132);
            this.lstKirikae.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.lstKirikae.Name = "lstKirikae";
            this.lstKirikae.Size = new System.Drawing.Size(80, 142);
            this.lstKirikae.TabIndex = 7;
            this.lstKirikae.SelectedIndexChanged += new System.EventHandler(this.lstKirikae_SelectedIndexChanged);
            // 
            // btnNoSentakuComment
            // 
            this.btnNoSentakuComment.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnNoSentakuComment.Font = new System.Drawing.Font("メイリオ", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.btnNoSentakuComment.Location = new System.Drawing.Point(473, 656);
            this.btnNoSentakuComment.Name = "btnNoSentakuComment";
            this.btnNoSentakuComment.Size = new System.Drawing.Size(164, 63);
            this.btnNoSentakuComment.TabIndex = 3;
            this.btnNoSentakuComment.Text = "この来院でコメントを入力しない";
            this.btnNoSentakuComment.UseVisualStyleBackColor = true;
            this.btnNoSentakuComment.Visible = false;
            this.btnNoSentakuComment.Click += new System.EventHandler(this.btnNoSentakuComment_Click);
            // 
            // rtKisaiYouryou
            // 
            this.rtKisaiYouryou.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.rtKisaiYouryou.BackColor = System.Drawing.SystemColors.Menu;
            this.rtKisaiYouryou.Font = new System.Drawing.Font("メイリオ", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.rtKisaiYouryou.Location = new System.Drawing.Point(98, 131);
            this.rtKisaiYouryou.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.rtKisaiYouryou.Name = "rtKisaiYouryou";
            this.rtKisaiYouryou.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical;
            this.rtKisaiYouryou.Size = new System.Drawing.Size(559, 143);
            this.rtKisaiYouryou.TabIndex = 10;
            this.rtKisaiYouryou.Text = "rtKisai";
            // 
            // rbJidou
            // 
            this.rbJidou.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.rbJidou.AutoSize = true;
            this.rbJidou.Checked = true;
            this.rbJidou.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.rbJidou.Location = new System.Drawing.Point(22, 595);
            this.rbJidou.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.rbJidou.Name = "rbJidou";
            this.rbJidou.Size = new System.Drawing.Size(456, 24);
            this.rbJidou.TabIndex = 11;
            this.rbJidou.TabStop = true;
            this.rbJidou.Text = "この選択された選択式コメントを次回からこのウィンドウを開かずに入力";
            this.rbJidou.UseVisualStyleBackColor = true;
            this.rbJidou.CheckedChanged += new System.EventHandler(this.rbJidou_CheckedChanged);
            // 
            // rbDef
            // 
            this.rbDef.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.rbDef.AutoSize = true;
            this.rbDef.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.rbDef.Location = new System.Drawing.Point(22, 620);
            this.rbDef.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.rbDef.Name = "rbDef";
            this.rbDef.Size = new System.Drawing.Size(313, 24);
            this.rbDef.TabIndex = 11;
            this.rbDef.TabStop = true;
            this.rbDef.Text = "この選択状態で次回もこのウィンドウを表示する";
            this.rbDef.UseVisualStyleBackColor = true;
            this.rbDef.CheckedChanged += new System.EventHandler(this.rbDef_CheckedChanged);
            // 
            // toolTip1
            // 
            this.toolTip1.IsBalloon = true;
            this.toolTip1.Popup += new System.Windows.Forms.PopupEventHandler(this.toolTip1_Popup);
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.メニューToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(669, 24);
            this.menuStrip1.TabIndex = 12;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // メニューToolStripMenuItem
            // 
            this.メニューToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsNoShowHojyo});
            this.メニューToolStripMenuItem.Name = "メニューToolStripMenuItem";
            this.メニューToolStripMenuItem.Size = new System.Drawing.Size(52, 20);
            this.メニューToolStripMenuItem.Text = "メニュー";
            // 
            // tsNoShowHojyo
            // 
            this.tsNoShowHojyo.Name = "tsNoShowHojyo";
            this.tsNoShowHojyo.Size = new System.Drawing.Size(428, 22);
            this.tsNoShowHojyo.Text = "このユーザーではすべての診療項目に対して自動でこのウィンドウを表示しない";
            this.tsNoShowHojyo.Click += new System.EventHandler(this.tsNoShowHojyo_Click);
            // 
            // cbCheckzumi
            // 
            this.cbCheckzumi.AutoSize = true;
            this.cbCheckzumi.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.cbCheckzumi.Location = new System.Drawing.Point(22, 645);
            this.cbCheckzumi.Name = "cbCheckzumi";
            this.cbCheckzumi.Size = new System.Drawing.Size(145, 24);
            this.cbCheckzumi.TabIndex = 13;
            this.cbCheckzumi.Text = "チェック済みにする";
            this.cbCheckzumi.UseVisualStyleBackColor = true;
            // 
            // FormSelectKoumoku
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 23F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(669, 752);
            this.Controls.Add(this.cbCheckzumi);
            this.Controls.Add(this.rbDef);
            this.Controls.Add(this.rbJidou);
            this.Controls.Add(this.rtKisaiYouryou);
            this.Controls.Add(this.lstKirikae);
            this.Controls.Add(this.labelKoumoku);
            this.Controls.Add(this.lstVal);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnNoSentakuComment);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.lstExp);
            this.Controls.Add(this.labelVal);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.labelExp);
            this.Controls.Add(this.menuStrip1);
            this.Font = new System.Drawing.Font("メイリオ", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.MainMenuStrip = this.menuStrip1;
            this.Margin = new System.Windows.Forms.Padding(4, 6, 4, 6);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormSelectKoumoku";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "選択式コメント入力";
            this.Load += new System.EventHandler(this.FormSelectKoumoku_Load);
            this.Shown += new System.EventHandler(this.FormSelectKoumoku_Shown);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.Label labelExp;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ListBox lstExp;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label labelVal;
        private System.Windows.Forms.ListBox lstVal;
        private System.Windows.Forms.Label labelKoumoku;
        private System.Windows.Forms.ListBox lstKirikae;
        private System.Windows.Forms.Button btnNoSentakuComment;
        private System.Windows.Forms.RichTextBox rtKisaiYouryou;
        private System.Windows.Forms.RadioButton rbJidou;
        private System.Windows.Forms.RadioButton rbDef;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem メニューToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem tsNoShowHojyo;
        private System.Windows.Forms.CheckBox cbCheckzumi;
    }
}
