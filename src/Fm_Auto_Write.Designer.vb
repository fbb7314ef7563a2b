<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Fm_Auto_Write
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

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Cb_Process = New System.Windows.Forms.ComboBox()
        Me.Bt_設定 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Cb_Process
        '
        Me.Cb_Process.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cb_Process.FormattingEnabled = True
        Me.Cb_Process.Location = New System.Drawing.Point(4, 6)
        Me.Cb_Process.Name = "Cb_Process"
        Me.Cb_Process.Size = New System.Drawing.Size(192, 20)
        Me.Cb_Process.TabIndex = 0
        '
        'Bt_設定
        '
        Me.Bt_設定.Location = New System.Drawing.Point(4, 30)
        Me.Bt_設定.Name = "Bt_設定"
        Me.Bt_設定.Size = New System.Drawing.Size(192, 24)
        Me.Bt_設定.TabIndex = 1
        Me.Bt_設定.Text = "設  定"
        Me.Bt_設定.UseVisualStyleBackColor = True
        '
        'Fm_Auto_Write
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(202, 59)
        Me.ControlBox = False
        Me.Controls.Add(Me.Bt_設定)
        Me.Controls.Add(Me.Cb_Process)
        Me.Name = "Fm_Auto_Write"
        Me.Text = "自動貼り付け先設定"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Cb_Process As System.Windows.Forms.ComboBox
    Friend WithEvents Bt_設定 As System.Windows.Forms.Button
End Class
