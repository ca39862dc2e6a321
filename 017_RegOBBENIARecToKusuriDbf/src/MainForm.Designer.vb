<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    ' cbOutCsv (MainForm.vb), labelStatus (MainForm.LogAndKeys.vb) and Button7 (MainForm.YakkaHenkou.vb) are declared with the code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.cbOutCsv = New System.Windows.Forms.CheckBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.labelStatus = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(12, 12)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(400, 28)
        Me.Button2.TabIndex = 0
        Me.Button2.Text = "全ての一般名レコードを削除(期限切れにする)"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(12, 46)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(400, 28)
        Me.Button3.TabIndex = 1
        Me.Button3.Text = "全ての一般名レコードを更新"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'cbOutCsv
        '
        Me.cbOutCsv.AutoSize = True
        Me.cbOutCsv.Location = New System.Drawing.Point(24, 80)
        Me.cbOutCsv.Name = "cbOutCsv"
        Me.cbOutCsv.Size = New System.Drawing.Size(200, 16)
        Me.cbOutCsv.TabIndex = 2
        Me.cbOutCsv.Text = "ippanmeilist.csvに出力する"
        Me.cbOutCsv.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(12, 102)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(400, 28)
        Me.Button7.TabIndex = 3
        Me.Button7.Text = "全ての一般名レコードを更新(2023年4月マスタ)"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(12, 136)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(400, 28)
        Me.Button4.TabIndex = 4
        Me.Button4.Text = "一般名レコードを修復"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(12, 170)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(400, 28)
        Me.Button5.TabIndex = 5
        Me.Button5.Text = "一般名レコードを修復(変更のあった一般名レコードのみ)"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(12, 204)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(400, 28)
        Me.Button6.TabIndex = 6
        Me.Button6.Text = "商品名と一般名の一覧(ippanmeilist.csv)を作成"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(12, 238)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(400, 28)
        Me.Button8.TabIndex = 7
        Me.Button8.Text = "2024年4月マスタの薬価を更新"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(12, 272)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(400, 28)
        Me.Button9.TabIndex = 8
        Me.Button9.Text = "kusuri16.dbfを修復"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'labelStatus
        '
        Me.labelStatus.Location = New System.Drawing.Point(12, 310)
        Me.labelStatus.Name = "labelStatus"
        Me.labelStatus.Size = New System.Drawing.Size(400, 36)
        Me.labelStatus.TabIndex = 9
        Me.labelStatus.Text = "labelStatus"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(424, 356)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.cbOutCsv)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.labelStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.Text = "RegOBBENIARecToKusuriDbf"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button

End Class
