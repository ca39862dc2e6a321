Partial Class Form1
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Button1 = New System.Windows.Forms.Button
        Me.lblUPDAGENT_KUMAS_FILEPATH = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.IsSkipSheetKu = New System.Windows.Forms.CheckBox
        Me.lbSheetName = New System.Windows.Forms.ListBox
        Me.DataGridViewExcel = New System.Windows.Forms.DataGridView
        Me.btnFileSelect = New System.Windows.Forms.Button
        Me.bgWorker = New System.ComponentModel.BackgroundWorker
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.KuPrintContentsLogList = New System.Windows.Forms.Button
        Me.KuSearchButton = New System.Windows.Forms.Button
        Me.CheckBoxNODRS = New System.Windows.Forms.CheckBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.ByPrintContentsLogList = New System.Windows.Forms.Button
        Me.BySearchButton = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.IsSkipSheetBy = New System.Windows.Forms.CheckBox
        Me.lblUPDAGENT_BYMAS_FILEPATH = New System.Windows.Forms.Label
        Me.BybtnFileSelect = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.BDataGridViewExcel = New System.Windows.Forms.DataGridView
        Me.BlbSheetName = New System.Windows.Forms.ListBox
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.NotifyUpdateLabel = New System.Windows.Forms.Label
        Me.UpdateExcelFileButton = New System.Windows.Forms.Button
        Me.PrintDownloadDetailButton = New System.Windows.Forms.Button
        CType(Me.DataGridViewExcel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.BDataGridViewExcel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(910, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(141, 29)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "実行"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'lblUPDAGENT_KUMAS_FILEPATH
        '
        Me.lblUPDAGENT_KUMAS_FILEPATH.AutoSize = True
        Me.lblUPDAGENT_KUMAS_FILEPATH.Location = New System.Drawing.Point(126, 35)
        Me.lblUPDAGENT_KUMAS_FILEPATH.Name = "lblUPDAGENT_KUMAS_FILEPATH"
        Me.lblUPDAGENT_KUMAS_FILEPATH.Size = New System.Drawing.Size(38, 12)
        Me.lblUPDAGENT_KUMAS_FILEPATH.TabIndex = 2
        Me.lblUPDAGENT_KUMAS_FILEPATH.Text = "Label1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(202, 12)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "実行薬剤マスタ更新エージェントファイル名"
        '
        'IsSkipSheetKu
        '
        Me.IsSkipSheetKu.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IsSkipSheetKu.AutoSize = True
        Me.IsSkipSheetKu.Checked = True
        Me.IsSkipSheetKu.CheckState = System.Windows.Forms.CheckState.Checked
        Me.IsSkipSheetKu.Location = New System.Drawing.Point(810, 39)
        Me.IsSkipSheetKu.Name = "IsSkipSheetKu"
        Me.IsSkipSheetKu.Size = New System.Drawing.Size(241, 16)
        Me.IsSkipSheetKu.TabIndex = 4
        Me.IsSkipSheetKu.Text = "ログに記録されている実行済みシートをスキップ"
        Me.IsSkipSheetKu.UseVisualStyleBackColor = True
        '
        'lbSheetName
        '
        Me.lbSheetName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbSheetName.FormattingEnabled = True
        Me.lbSheetName.ItemHeight = 12
        Me.lbSheetName.Location = New System.Drawing.Point(3, 61)
        Me.lbSheetName.Name = "lbSheetName"
        Me.lbSheetName.Size = New System.Drawing.Size(179, 568)
        Me.lbSheetName.TabIndex = 5
        '
        'DataGridViewExcel
        '
        Me.DataGridViewExcel.AllowUserToAddRows = False
        Me.DataGridViewExcel.AllowUserToDeleteRows = False
        Me.DataGridViewExcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewExcel.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewExcel.Location = New System.Drawing.Point(193, 61)
        Me.DataGridViewExcel.Name = "DataGridViewExcel"
        Me.DataGridViewExcel.RowTemplate.Height = 21
        Me.DataGridViewExcel.Size = New System.Drawing.Size(858, 568)
        Me.DataGridViewExcel.TabIndex = 6
        '
        'btnFileSelect
        '
        Me.btnFileSelect.Location = New System.Drawing.Point(6, 33)
        Me.btnFileSelect.Name = "btnFileSelect"
        Me.btnFileSelect.Size = New System.Drawing.Size(100, 27)
        Me.btnFileSelect.TabIndex = 7
        Me.btnFileSelect.Text = "ファイル選択"
        Me.btnFileSelect.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(31, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1071, 662)
        Me.TabControl1.TabIndex = 8
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.KuPrintContentsLogList)
        Me.TabPage1.Controls.Add(Me.KuSearchButton)
        Me.TabPage1.Controls.Add(Me.CheckBoxNODRS)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.IsSkipSheetKu)
        Me.TabPage1.Controls.Add(Me.btnFileSelect)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.lbSheetName)
        Me.TabPage1.Controls.Add(Me.lblUPDAGENT_KUMAS_FILEPATH)
        Me.TabPage1.Controls.Add(Me.DataGridViewExcel)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1063, 636)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "UPD_KUMAS"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'KuPrintContentsLogList
        '
        Me.KuPrintContentsLogList.Location = New System.Drawing.Point(459, 12)
        Me.KuPrintContentsLogList.Name = "KuPrintContentsLogList"
        Me.KuPrintContentsLogList.Size = New System.Drawing.Size(104, 21)
        Me.KuPrintContentsLogList.TabIndex = 15
        Me.KuPrintContentsLogList.Text = "ログ一覧表示"
        Me.KuPrintContentsLogList.UseVisualStyleBackColor = True
        '
        'KuSearchButton
        '
        Me.KuSearchButton.Location = New System.Drawing.Point(569, 12)
        Me.KuSearchButton.Name = "KuSearchButton"
        Me.KuSearchButton.Size = New System.Drawing.Size(99, 20)
        Me.KuSearchButton.TabIndex = 12
        Me.KuSearchButton.Text = "文字列検索"
        Me.KuSearchButton.UseVisualStyleBackColor = True
        '
        'CheckBoxNODRS
        '
        Me.CheckBoxNODRS.AutoSize = True
        Me.CheckBoxNODRS.Location = New System.Drawing.Point(459, 39)
        Me.CheckBoxNODRS.Name = "CheckBoxNODRS"
        Me.CheckBoxNODRS.Size = New System.Drawing.Size(308, 16)
        Me.CheckBoxNODRS.TabIndex = 8
        Me.CheckBoxNODRS.Text = "DRSプログラムのアップデートを必要としないもののみ実行する"
        Me.CheckBoxNODRS.UseVisualStyleBackColor = True
        Me.CheckBoxNODRS.Visible = False
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.ByPrintContentsLogList)
        Me.TabPage2.Controls.Add(Me.BySearchButton)
        Me.TabPage2.Controls.Add(Me.Button3)
        Me.TabPage2.Controls.Add(Me.IsSkipSheetBy)
        Me.TabPage2.Controls.Add(Me.lblUPDAGENT_BYMAS_FILEPATH)
        Me.TabPage2.Controls.Add(Me.BybtnFileSelect)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.BDataGridViewExcel)
        Me.TabPage2.Controls.Add(Me.BlbSheetName)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1063, 636)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "UPD_BYMAS"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ByPrintContentsLogList
        '
        Me.ByPrintContentsLogList.Location = New System.Drawing.Point(459, 12)
        Me.ByPrintContentsLogList.Name = "ByPrintContentsLogList"
        Me.ByPrintContentsLogList.Size = New System.Drawing.Size(104, 21)
        Me.ByPrintContentsLogList.TabIndex = 14
        Me.ByPrintContentsLogList.Text = "ログ一覧表示"
        Me.ByPrintContentsLogList.UseVisualStyleBackColor = True
        '
        'BySearchButton
        '
        Me.BySearchButton.Location = New System.Drawing.Point(569, 12)
        Me.BySearchButton.Name = "BySearchButton"
        Me.BySearchButton.Size = New System.Drawing.Size(99, 20)
        Me.BySearchButton.TabIndex = 13
        Me.BySearchButton.Text = "文字列検索"
        Me.BySearchButton.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(904, 8)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(141, 29)
        Me.Button3.TabIndex = 12
        Me.Button3.Text = "実行"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'IsSkipSheetBy
        '
        Me.IsSkipSheetBy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IsSkipSheetBy.AutoSize = True
        Me.IsSkipSheetBy.Checked = True
        Me.IsSkipSheetBy.CheckState = System.Windows.Forms.CheckState.Checked
        Me.IsSkipSheetBy.Location = New System.Drawing.Point(459, 41)
        Me.IsSkipSheetBy.Name = "IsSkipSheetBy"
        Me.IsSkipSheetBy.Size = New System.Drawing.Size(241, 16)
        Me.IsSkipSheetBy.TabIndex = 11
        Me.IsSkipSheetBy.Text = "ログに記録されている実行済みシートをスキップ"
        Me.IsSkipSheetBy.UseVisualStyleBackColor = True
        '
        'lblUPDAGENT_BYMAS_FILEPATH
        '
        Me.lblUPDAGENT_BYMAS_FILEPATH.AutoSize = True
        Me.lblUPDAGENT_BYMAS_FILEPATH.Location = New System.Drawing.Point(123, 38)
        Me.lblUPDAGENT_BYMAS_FILEPATH.Name = "lblUPDAGENT_BYMAS_FILEPATH"
        Me.lblUPDAGENT_BYMAS_FILEPATH.Size = New System.Drawing.Size(38, 12)
        Me.lblUPDAGENT_BYMAS_FILEPATH.TabIndex = 10
        Me.lblUPDAGENT_BYMAS_FILEPATH.Text = "Label1"
        '
        'BybtnFileSelect
        '
        Me.BybtnFileSelect.Location = New System.Drawing.Point(6, 33)
        Me.BybtnFileSelect.Name = "BybtnFileSelect"
        Me.BybtnFileSelect.Size = New System.Drawing.Size(100, 27)
        Me.BybtnFileSelect.TabIndex = 9
        Me.BybtnFileSelect.Text = "ファイル選択"
        Me.BybtnFileSelect.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(202, 12)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "実行病名マスタ更新エージェントファイル名"
        '
        'BDataGridViewExcel
        '
        Me.BDataGridViewExcel.AllowUserToAddRows = False
        Me.BDataGridViewExcel.AllowUserToDeleteRows = False
        Me.BDataGridViewExcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.BDataGridViewExcel.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.BDataGridViewExcel.Location = New System.Drawing.Point(193, 61)
        Me.BDataGridViewExcel.Name = "BDataGridViewExcel"
        Me.BDataGridViewExcel.RowTemplate.Height = 21
        Me.BDataGridViewExcel.Size = New System.Drawing.Size(858, 568)
        Me.BDataGridViewExcel.TabIndex = 7
        '
        'BlbSheetName
        '
        Me.BlbSheetName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BlbSheetName.FormattingEnabled = True
        Me.BlbSheetName.ItemHeight = 12
        Me.BlbSheetName.Location = New System.Drawing.Point(3, 61)
        Me.BlbSheetName.Name = "BlbSheetName"
        Me.BlbSheetName.Size = New System.Drawing.Size(179, 568)
        Me.BlbSheetName.TabIndex = 6
        '
        'StatusStrip
        '
        Me.StatusStrip.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 686)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(1123, 22)
        Me.StatusStrip.TabIndex = 9
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(105, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel"
        '
        'NotifyUpdateLabel
        '
        Me.NotifyUpdateLabel.AutoSize = True
        Me.NotifyUpdateLabel.Location = New System.Drawing.Point(516, 11)
        Me.NotifyUpdateLabel.Name = "NotifyUpdateLabel"
        Me.NotifyUpdateLabel.Size = New System.Drawing.Size(106, 12)
        Me.NotifyUpdateLabel.TabIndex = 10
        Me.NotifyUpdateLabel.Text = "アップデート通知部分"
        '
        'UpdateExcelFileButton
        '
        Me.UpdateExcelFileButton.Location = New System.Drawing.Point(223, 8)
        Me.UpdateExcelFileButton.Name = "UpdateExcelFileButton"
        Me.UpdateExcelFileButton.Size = New System.Drawing.Size(141, 20)
        Me.UpdateExcelFileButton.TabIndex = 11
        Me.UpdateExcelFileButton.Text = "最新版をダウンロードする"
        Me.UpdateExcelFileButton.UseVisualStyleBackColor = True
        '
        'PrintDownloadDetailButton
        '
        Me.PrintDownloadDetailButton.Location = New System.Drawing.Point(372, 8)
        Me.PrintDownloadDetailButton.Name = "PrintDownloadDetailButton"
        Me.PrintDownloadDetailButton.Size = New System.Drawing.Size(125, 20)
        Me.PrintDownloadDetailButton.TabIndex = 12
        Me.PrintDownloadDetailButton.Text = "ダウンロード内容確認"
        Me.PrintDownloadDetailButton.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1123, 708)
        Me.Controls.Add(Me.PrintDownloadDetailButton)
        Me.Controls.Add(Me.UpdateExcelFileButton)
        Me.Controls.Add(Me.NotifyUpdateLabel)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "Form1"
        Me.Text = "DRSマスタ更新エージェント"
        CType(Me.DataGridViewExcel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.BDataGridViewExcel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblUPDAGENT_KUMAS_FILEPATH As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents IsSkipSheetKu As System.Windows.Forms.CheckBox
    Friend WithEvents lbSheetName As System.Windows.Forms.ListBox
    Friend WithEvents DataGridViewExcel As System.Windows.Forms.DataGridView
    Friend WithEvents btnFileSelect As System.Windows.Forms.Button
    Friend WithEvents bgWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents BDataGridViewExcel As System.Windows.Forms.DataGridView
    Friend WithEvents BlbSheetName As System.Windows.Forms.ListBox
    Friend WithEvents Button3 As System.Windows.Forms.Button

End Class
