using System;
using System.Windows.Forms;
using System.Drawing;

namespace BRAINSファイル更新CDコピー
{
	partial class selectHome
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.DataGridView dgvSubkey;
		private System.Windows.Forms.Button btnSelect;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>

		//メンバーの初期化
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.dgvSubkey = new System.Windows.Forms.DataGridView();
			this.btnSelect = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.dgvSubkey)).BeginInit();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(9, 10);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(295, 20);
			this.label1.TabIndex = 0;
			this.label1.Text = "ファイル更新する医療機関を選択してください。";
			// 
			// dgvSubkey
			// 
			this.dgvSubkey.AllowUserToAddRows = false;
			this.dgvSubkey.AllowUserToDeleteRows = false;
			this.dgvSubkey.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvSubkey.Location = new System.Drawing.Point(13, 35);
			this.dgvSubkey.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.dgvSubkey.Name = "dgvSubkey";
			this.dgvSubkey.ReadOnly = true;
			this.dgvSubkey.RowTemplate.Height = 21;
			this.dgvSubkey.Size = new System.Drawing.Size(350, 68);
			this.dgvSubkey.TabIndex = 0;
			this.dgvSubkey.DoubleClick += new System.EventHandler(this.dgvSubkey_DoubleClick);
			this.dgvSubkey.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dgvSubkey_KeyDown);
			// 
			// btnSelect
			// 
			this.btnSelect.BackColor = System.Drawing.Color.AliceBlue;
			this.btnSelect.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue;
			this.btnSelect.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DodgerBlue;
			this.btnSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnSelect.Location = new System.Drawing.Point(243, 111);
			this.btnSelect.Name = "btnSelect";
			this.btnSelect.Size = new System.Drawing.Size(120, 36);
			this.btnSelect.TabIndex = 1;
			this.btnSelect.Text = "選択";
			this.btnSelect.UseVisualStyleBackColor = false;
			this.btnSelect.Click += new System.EventHandler(this.btnSelect_Click);
			// 
			// selectHome
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 20F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.Color.MintCream;
			this.ClientSize = new System.Drawing.Size(377, 155);
			this.Controls.Add(this.btnSelect);
			this.Controls.Add(this.dgvSubkey);
			this.Controls.Add(this.label1);
			this.Font = new System.Drawing.Font("メイリオ", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.KeyPreview = true;
			this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "selectHome";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "医療機関選択";
			this.Activated += new System.EventHandler(this.selectHome_Activated);
			this.Load += new System.EventHandler(this.selectHome_Load);
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.selectHome_KeyDown);
			this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.selectHome_KeyPress);
			((System.ComponentModel.ISupportInitialize)(this.dgvSubkey)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
