<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VersionInfoForm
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
        Me.OkButton = New System.Windows.Forms.Button()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.Lb_copy = New System.Windows.Forms.Label()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.LLb_HomePage = New System.Windows.Forms.LinkLabel()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(146, 79)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'VersionLabel
        '
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.VersionLabel.Location = New System.Drawing.Point(172, 18)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(59, 15)
        Me.VersionLabel.TabIndex = 1
        Me.VersionLabel.Text = "ﾊﾞｰｼﾞｮﾝ"
        '
        'Lb_copy
        '
        Me.Lb_copy.AutoSize = True
        Me.Lb_copy.Location = New System.Drawing.Point(56, 43)
        Me.Lb_copy.Name = "Lb_copy"
        Me.Lb_copy.Size = New System.Drawing.Size(41, 12)
        Me.Lb_copy.TabIndex = 4
        Me.Lb_copy.Text = "著作権"
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Font = New System.Drawing.Font("HGP創英角ﾎﾟｯﾌﾟ体", 15.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TitleLabel.ForeColor = System.Drawing.Color.DarkCyan
        Me.TitleLabel.Location = New System.Drawing.Point(54, 13)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(83, 21)
        Me.TitleLabel.TabIndex = 6
        Me.TitleLabel.Text = "けっとら"
        '
        'LLb_HomePage
        '
        Me.LLb_HomePage.AutoSize = True
        Me.LLb_HomePage.Location = New System.Drawing.Point(57, 60)
        Me.LLb_HomePage.Name = "LLb_HomePage"
        Me.LLb_HomePage.Size = New System.Drawing.Size(57, 12)
        Me.LLb_HomePage.TabIndex = 7
        Me.LLb_HomePage.TabStop = True
        Me.LLb_HomePage.Text = "ﾎｰﾑﾍﾟｰｼﾞ"
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Image = My.Resources.Resources.kTra
        Me.LogoPictureBox.Location = New System.Drawing.Point(12, 11)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.Size = New System.Drawing.Size(32, 32)
        Me.LogoPictureBox.TabIndex = 8
        Me.LogoPictureBox.TabStop = False
        '
        'VersionInfoForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(359, 106)
        Me.Controls.Add(Me.LogoPictureBox)
        Me.Controls.Add(Me.LLb_HomePage)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.Lb_copy)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "VersionInfoForm"
        Me.ShowInTaskbar = False
        Me.Text = "ﾊﾞｰｼﾞｮﾝ情報"
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents Lb_copy As System.Windows.Forms.Label
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents LLb_HomePage As System.Windows.Forms.LinkLabel
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
End Class
