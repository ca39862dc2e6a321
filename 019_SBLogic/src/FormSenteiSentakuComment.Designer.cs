namespace SBLogic
{
    partial class FormSenteiSentakuComment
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
            this.labelHeader = new System.Windows.Forms.Label();
            this.btnYes = new System.Windows.Forms.Button();
            this.btnNo = new System.Windows.Forms.Button();
            this.lbComment = new System.Windows.Forms.ListBox();
            this.SuspendLayout();
            // 
            // labelHeader
            // 
            this.labelHeader.Location = new System.Drawing.Point(29, 27);
            this.labelHeader.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.labelHeader.Name = "labelHeader";
            this.labelHeader.Size = new System.Drawing.Size(983, 41);
            this.labelHeader.TabIndex = 0;
            this.labelHeader.Text = "長期収蔵品「XXXXXXXXXX」を処方する理由を、選択式コメントで入力してください。";
            // 
            // btnYes
            // 
            this.btnYes.Location = new System.Drawing.Point(32, 300);
            this.btnYes.Name = "btnYes";
            this.btnYes.Size = new System.Drawing.Size(415, 56);
            this.btnYes.TabIndex = 1;
            this.btnYes.Text = "入力";
            this.btnYes.UseVisualStyleBackColor = true;
            this.btnYes.Click += new System.EventHandler(this.btnYes_Click);
            // 
            // btnNo
            // 
            this.btnNo.Location = new System.Drawing.Point(564, 300);
            this.btnNo.Name = "btnNo";
            this.btnNo.Size = new System.Drawing.Size(417, 56);
            this.btnNo.TabIndex = 1;
            this.btnNo.Text = "入力しないで閉じる";
            this.btnNo.UseVisualStyleBackColor = true;
            this.btnNo.Click += new System.EventHandler(this.btnNo_Click);
            // 
            // lbComment
            // 
            this.lbComment.FormattingEnabled = true;
            this.lbComment.ItemHeight = 16;
            this.lbComment.Location = new System.Drawing.Point(32, 94);
            this.lbComment.Name = "lbComment";
            this.lbComment.Size = new System.Drawing.Size(949, 164);
            this.lbComment.TabIndex = 2;
            // 
            // FormSenteiSentakuComment
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1010, 385);
            this.Controls.Add(this.lbComment);
            this.Controls.Add(this.btnNo);
            this.Controls.Add(this.btnYes);
            this.Controls.Add(this.labelHeader);
            this.Font = new System.Drawing.Font("MS UI Gothic", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormSenteiSentakuComment";
            this.Text = "長期収蔵品・選択式コメント入力";
            this.ResumeLayout(false);

        }

        private System.Windows.Forms.Label labelHeader;
        private System.Windows.Forms.Button btnYes;
        private System.Windows.Forms.Button btnNo;
        private System.Windows.Forms.ListBox lbComment;
    }
}
