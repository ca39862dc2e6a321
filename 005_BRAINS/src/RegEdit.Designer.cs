using System.Drawing;
using System.Windows.Forms;
using System;
using System.ComponentModel;


namespace BRAINSファイル更新
{
    partial class RegEdit
    {
        private IContainer components = null;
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
            this.dgvHistory = new System.Windows.Forms.DataGridView();
            this.pnlDelete = new System.Windows.Forms.Panel();
            this.btnDelete = new System.Windows.Forms.Button();
            this.optDelete = new System.Windows.Forms.RadioButton();
            this.optAdd = new System.Windows.Forms.RadioButton();
            this.txtAdd = new System.Windows.Forms.TextBox();
            this.pnlAdd = new System.Windows.Forms.Panel();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnEnd = new System.Windows.Forms.Button();
            this.optDeleteSubkey = new System.Windows.Forms.RadioButton();
            this.pnlDeleteSubkey = new System.Windows.Forms.Panel();
            this.btnDeleteSubkey = new System.Windows.Forms.Button();
            this.dgvSubkey = new System.Windows.Forms.DataGridView();
            this.pnlAddSubkey = new System.Windows.Forms.Panel();
            this.btnAddSubkey = new System.Windows.Forms.Button();
            this.txtAddSubkey = new System.Windows.Forms.TextBox();
            this.optAddSubkey = new System.Windows.Forms.RadioButton();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            ((System.ComponentModel.ISupportInitialize)(this.dgvHistory)).BeginInit();
            this.pnlDelete.SuspendLayout();
            this.pnlAdd.SuspendLayout();
            this.pnlDeleteSubkey.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvSubkey)).BeginInit();
            this.pnlAddSubkey.SuspendLayout();
            this.SuspendLayout();
            // 
            // dgvHistory
            // 
            this.dgvHistory.AllowUserToAddRows = false;
            this.dgvHistory.AllowUserToDeleteRows = false;
            this.dgvHistory.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvHistory.Location = new System.Drawing.Point(4, 5);
            this.dgvHistory.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.dgvHistory.Name = "dgvHistory";
            this.dgvHistory.ReadOnly = true;
            this.dgvHistory.RowTemplate.Height = 21;
            this.dgvHistory.Size = new System.Drawing.Size(140, 90);
            this.dgvHistory.TabIndex = 8;
            // 
            // pnlDelete
            // 
            this.pnlDelete.Controls.Add(this.btnDelete);
            this.pnlDelete.Controls.Add(this.dgvHistory);
            this.pnlDelete.Location = new System.Drawing.Point(27, 62);
            this.pnlDelete.Name = "pnlDelete";
            this.pnlDelete.Size = new System.Drawing.Size(148, 139);
            this.pnlDelete.TabIndex = 11;
            // 
            // btnDelete
            // 
            this.btnDelete.BackColor = System.Drawing.Color.MistyRose;
            this.btnDelete.FlatAppearance.BorderColor = System.Drawing.Color.IndianRed;
            this.btnDelete.FlatAppearance.MouseOverBackColor = System.Drawing.Color.IndianRed;
            this.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDelete.Location = new System.Drawing.Point(4, 98);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(140, 36);
            this.btnDelete.TabIndex = 17;
            this.btnDelete.Text = "削除";
            this.btnDelete.UseVisualStyleBackColor = false;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // optDelete
            // 
            this.optDelete.AutoSize = true;
            this.optDelete.Location = new System.Drawing.Point(16, 12);
            this.optDelete.Name = "optDelete";
            this.optDelete.Size = new System.Drawing.Size(326, 44);
            this.optDelete.TabIndex = 12;
            this.optDelete.TabStop = true;
            this.optDelete.Text = "実行履歴をレジストリより削除します。\r\n削除する履歴を選択後、削除ボタンで削除します。";
            this.optDelete.UseVisualStyleBackColor = true;
            this.optDelete.CheckedChanged += new System.EventHandler(this.optDelete_CheckedChanged);
            // 
            // optAdd
            // 
            this.optAdd.AutoSize = true;
            this.optAdd.Location = new System.Drawing.Point(399, 2);
            this.optAdd.Name = "optAdd";
            this.optAdd.Size = new System.Drawing.Size(363, 64);
            this.optAdd.TabIndex = 13;
            this.optAdd.TabStop = true;
            this.optAdd.Text = "実行履歴をレジストリに追加します。\r\n年月を入力後、追加ボタンで追加します。\r\n（ex. " +
    "2018年4月度のファイル更新の場合、20180430）";
            this.optAdd.UseVisualStyleBackColor = true;
            this.optAdd.CheckedChanged += new System.EventHandler(this.optAdd_CheckedChanged);
            // 
            // txtAdd
            // 
            this.txtAdd.Font = new System.Drawing.Font("メイリオ", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtAdd.Location = new System.Drawing.Point(4, 5);
            this.txtAdd.Name = "txtAdd";
            this.txtAdd.Size = new System.Drawing.Size(120, 31);
            this.txtAdd.TabIndex = 14;
            this.txtAdd.Text = "yyyymmdd";
            // 
            // pnlAdd
            // 
            this.pnlAdd.Controls.Add(this.btnAdd);
            this.pnlAdd.Controls.Add(this.txtAdd);
            this.pnlAdd.Location = new System.Drawing.Point(410, 72);
            this.pnlAdd.Name = "pnlAdd";
            this.pnlAdd.Size = new System.Drawing.Size(254, 42);
            this.pnlAdd.TabIndex = 15;
            // 
            // btnAdd
            // 
            this.btnAdd.BackColor = System.Drawing.Color.AliceBlue;
            this.btnAdd.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnAdd.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DodgerBlue;
            this.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnAdd.Location = new System.Drawing.Point(130, 2);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(120, 36);
            this.btnAdd.TabIndex = 19;
            this.btnAdd.Text = "追加";
            this.btnAdd.UseVisualStyleBackColor = false;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnEnd
            // 
            this.btnEnd.Location = new System.Drawing.Point(630, 382);
            this.btnEnd.Name = "btnEnd";
            this.btnEnd.Size = new System.Drawing.Size(120, 36);
            this.btnEnd.TabIndex = 21;
            this.btnEnd.Text = "閉じる";
            this.btnEnd.UseVisualStyleBackColor = true;
            this.btnEnd.Click += new System.EventHandler(this.btnEnd_Click);
            // 
            // optDeleteSubkey
            // 
            this.optDeleteSubkey.AutoSize = true;
            this.optDeleteSubkey.Location = new System.Drawing.Point(16, 229);
            this.optDeleteSubkey.Name = "optDeleteSubkey";
            this.optDeleteSubkey.Size = new System.Drawing.Size(365, 44);
            this.optDeleteSubkey.TabIndex = 23;
            this.optDeleteSubkey.TabStop = true;
            this.optDeleteSubkey.Text = "医療機関名サブキーをレジストリより削除します。\r\n削除する医療機関名を選択後、削除ボタンで削除します。";
            this.optDeleteSubkey.UseVisualStyleBackColor = true;
            this.optDeleteSubkey.CheckedChanged += new System.EventHandler(this.optDeleteSubkey_CheckedChanged);
            // 
            // pnlDeleteSubkey
            // 
            this.pnlDeleteSubkey.Controls.Add(this.btnDeleteSubkey);
            this.pnlDeleteSubkey.Controls.Add(this.dgvSubkey);
            this.pnlDeleteSubkey.Location = new System.Drawing.Point(27, 279);
            this.pnlDeleteSubkey.Name = "pnlDeleteSubkey";
            this.pnlDeleteSubkey.Size = new System.Drawing.Size(148, 139);
            this.pnlDeleteSubkey.TabIndex = 22;
            // 
            // btnDeleteSubkey
            // 
            this.btnDeleteSubkey.BackColor = System.Drawing.Color.MistyRose;
            this.btnDeleteSubkey.FlatAppearance.BorderColor = System.Drawing.Color.IndianRed;
            this.btnDeleteSubkey.FlatAppearance.MouseOverBackColor = System.Drawing.Color.IndianRed;
            this.btnDeleteSubkey.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDeleteSubkey.Location = new System.Drawing.Point(5, 98);
            this.btnDeleteSubkey.Name = "btnDeleteSubkey";
            this.btnDeleteSubkey.Size = new System.Drawing.Size(140, 36);
            this.btnDeleteSubkey.TabIndex = 17;
            this.btnDeleteSubkey.Text = "削除";
            this.btnDeleteSubkey.UseVisualStyleBackColor = false;
            this.btnDeleteSubkey.Click += new System.EventHandler(this.btnDeleteSubkey_Click);
            // 
            // dgvSubkey
            // 
            this.dgvSubkey.AllowUserToAddRows = false;
            this.dgvSubkey.AllowUserToDeleteRows = false;
            this.dgvSubkey.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvSubkey.Location = new System.Drawing.Point(4, 5);
            this.dgvSubkey.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.dgvSubkey.Name = "dgvSubkey";
            this.dgvSubkey.ReadOnly = true;
            this.dgvSubkey.RowTemplate.Height = 21;
            this.dgvSubkey.Size = new System.Drawing.Size(140, 90);
            this.dgvSubkey.TabIndex = 8;
            // 
            // pnlAddSubkey
            // 
            this.pnlAddSubkey.Controls.Add(this.btnAddSubkey);
            this.pnlAddSubkey.Controls.Add(this.txtAddSubkey);
            this.pnlAddSubkey.Location = new System.Drawing.Point(410, 279);
            this.pnlAddSubkey.Name = "pnlAddSubkey";
            this.pnlAddSubkey.Size = new System.Drawing.Size(254, 42);
            this.pnlAddSubkey.TabIndex = 25;
            // 
            // btnAddSubkey
            // 
            this.btnAddSubkey.BackColor = System.Drawing.Color.AliceBlue;
            this.btnAddSubkey.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
            this.btnAddSubkey.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DodgerBlue;
            this.btnAddSubkey.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnAddSubkey.Location = new System.Drawing.Point(130, 2);
            this.btnAddSubkey.Name = "btnAddSubkey";
            this.btnAddSubkey.Size = new System.Drawing.Size(120, 36);
            this.btnAddSubkey.TabIndex = 19;
            this.btnAddSubkey.Text = "追加";
            this.btnAddSubkey.UseVisualStyleBackColor = false;
            this.btnAddSubkey.Click += new System.EventHandler(this.btnAddSubkey_Click);
            // 
            // txtAddSubkey
            // 
            this.txtAddSubkey.Font = new System.Drawing.Font("メイリオ", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.txtAddSubkey.ImeMode = System.Windows.Forms.ImeMode.Hiragana;
            this.txtAddSubkey.Location = new System.Drawing.Point(4, 5);
            this.txtAddSubkey.Name = "txtAddSubkey";
            this.txtAddSubkey.Size = new System.Drawing.Size(120, 31);
            this.txtAddSubkey.TabIndex = 14;
            this.txtAddSubkey.Text = "yyyymmdd";
            // 
            // optAddSubkey
            // 
            this.optAddSubkey.AutoSize = true;
            this.optAddSubkey.Location = new System.Drawing.Point(399, 229);
            this.optAddSubkey.Name = "optAddSubkey";
            this.optAddSubkey.Size = new System.Drawing.Size(313, 44);
            this.optAddSubkey.TabIndex = 24;
            this.optAddSubkey.TabStop = true;
            this.optAddSubkey.Text = "医療機関名サブキーをレジストリに追加します。\r\n医療機関名を入力後、追加ボタンで追加します。";
            this.optAddSubkey.UseVisualStyleBackColor = true;
            this.optAddSubkey.CheckedChanged += new System.EventHandler(this.optAddSubkey_CheckedChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.Location = new System.Drawing.Point(16, 215);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(734, 8);
            this.groupBox1.TabIndex = 26;
            this.groupBox1.TabStop = false;
            // 
            // RegEdit
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(764, 426);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.pnlAddSubkey);
            this.Controls.Add(this.optAddSubkey);
            this.Controls.Add(this.optDeleteSubkey);
            this.Controls.Add(this.pnlDeleteSubkey);
            this.Controls.Add(this.btnEnd);
            this.Controls.Add(this.pnlAdd);
            this.Controls.Add(this.optAdd);
            this.Controls.Add(this.optDelete);
            this.Controls.Add(this.pnlDelete);
            this.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.KeyPreview = true;
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RegEdit";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "実行履歴メンテナンス";
            this.Activated += new System.EventHandler(this.RegEdit_Activated);
            this.Load += new System.EventHandler(this.RegEdit_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.RegEdit_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.dgvHistory)).EndInit();
            this.pnlDelete.ResumeLayout(false);
            this.pnlAdd.ResumeLayout(false);
            this.pnlAdd.PerformLayout();
            this.pnlDeleteSubkey.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvSubkey)).EndInit();
            this.pnlAddSubkey.ResumeLayout(false);
            this.pnlAddSubkey.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private DataGridView dgvHistory;
        private Panel pnlDelete;
        private RadioButton optDelete;
        private Button btnDelete;
        private RadioButton optAdd;
        private TextBox txtAdd;
        private Panel pnlAdd;
        private Button btnEnd;
        private Button btnAdd;
        private RadioButton optDeleteSubkey;
        private Panel pnlDeleteSubkey;
        private Button btnDeleteSubkey;
        private DataGridView dgvSubkey;
        private Panel pnlAddSubkey;
        private Button btnAddSubkey;
        private TextBox txtAddSubkey;
        private RadioButton optAddSubkey;
        private GroupBox groupBox1;
    }
}
