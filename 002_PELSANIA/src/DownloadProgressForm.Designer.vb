<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DownloadProgressForm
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
        Me.DownloadProgressLabel = New System.Windows.Forms.Label()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'DownloadProgressLabel
        '
        Me.DownloadProgressLabel.AutoSize = True
        Me.DownloadProgressLabel.Font = New System.Drawing.Font("MS UI Gothic", 19.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DownloadProgressLabel.Location = New System.Drawing.Point(17, 17)
        Me.DownloadProgressLabel.Name = "DownloadProgressLabel"
        Me.DownloadProgressLabel.Size = New System.Drawing.Size(302, 26)
        Me.DownloadProgressLabel.TabIndex = 0
        Me.DownloadProgressLabel.Text = "ダウンロードを開始しています"
        '
        'CancelButton
        '
        Me.CancelButton.Font = New System.Drawing.Font("MS UI Gothic", 19.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CancelButton.Location = New System.Drawing.Point(22, 212)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(149, 37)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "キャンセル"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'DownloadProgressForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(861, 261)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.DownloadProgressLabel)
        Me.Name = "DownloadProgressForm"
        Me.Text = "ダウンロード進行中です"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DownloadProgressLabel As System.Windows.Forms.Label
    Friend WithEvents CancelButton As System.Windows.Forms.Button
End Class
