<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DescriptLabel = New System.Windows.Forms.Label
        Me.SearchInputBox = New System.Windows.Forms.TextBox
        Me.PertialMatchSearchButton = New System.Windows.Forms.Button
        Me.SearchResultView = New System.Windows.Forms.DataGridView
        Me.ExactMatchSearchButton = New System.Windows.Forms.Button
        CType(Me.SearchResultView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DescriptLabel
        '
        Me.DescriptLabel.AutoSize = True
        Me.DescriptLabel.Location = New System.Drawing.Point(19, 25)
        Me.DescriptLabel.Name = "DescriptLabel"
        Me.DescriptLabel.Size = New System.Drawing.Size(84, 12)
        Me.DescriptLabel.TabIndex = 0
        Me.DescriptLabel.Text = "検索する文字列"
        '
        'SearchInputBox
        '
        Me.SearchInputBox.Location = New System.Drawing.Point(118, 22)
        Me.SearchInputBox.Name = "SearchInputBox"
        Me.SearchInputBox.Size = New System.Drawing.Size(664, 19)
        Me.SearchInputBox.TabIndex = 1
        '
        'PertialMatchSearchButton
        '
        Me.PertialMatchSearchButton.Location = New System.Drawing.Point(788, 3)
        Me.PertialMatchSearchButton.Name = "PertialMatchSearchButton"
        Me.PertialMatchSearchButton.Size = New System.Drawing.Size(123, 25)
        Me.PertialMatchSearchButton.TabIndex = 2
        Me.PertialMatchSearchButton.Text = "部分一致検索"
        Me.PertialMatchSearchButton.UseVisualStyleBackColor = True
        '
        'SearchResultView
        '
        Me.SearchResultView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.SearchResultView.Location = New System.Drawing.Point(21, 65)
        Me.SearchResultView.Name = "SearchResultView"
        Me.SearchResultView.RowTemplate.Height = 21
        Me.SearchResultView.Size = New System.Drawing.Size(890, 390)
        Me.SearchResultView.TabIndex = 4
        '
        'ExactMatchSearchButton
        '
        Me.ExactMatchSearchButton.Location = New System.Drawing.Point(788, 34)
        Me.ExactMatchSearchButton.Name = "ExactMatchSearchButton"
        Me.ExactMatchSearchButton.Size = New System.Drawing.Size(123, 25)
        Me.ExactMatchSearchButton.TabIndex = 5
        Me.ExactMatchSearchButton.Text = "完全一致検索"
        Me.ExactMatchSearchButton.UseVisualStyleBackColor = True
        '
        'SearchForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(923, 467)
        Me.Controls.Add(Me.ExactMatchSearchButton)
        Me.Controls.Add(Me.SearchResultView)
        Me.Controls.Add(Me.PertialMatchSearchButton)
        Me.Controls.Add(Me.SearchInputBox)
        Me.Controls.Add(Me.DescriptLabel)
        Me.Name = "SearchForm"
        Me.Text = "検索ウィンドウ"
        CType(Me.SearchResultView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DescriptLabel As System.Windows.Forms.Label
    Friend WithEvents SearchInputBox As System.Windows.Forms.TextBox
    Friend WithEvents PertialMatchSearchButton As System.Windows.Forms.Button
    Friend WithEvents SearchResultView As System.Windows.Forms.DataGridView
    Friend WithEvents ExactMatchSearchButton As System.Windows.Forms.Button
End Class
