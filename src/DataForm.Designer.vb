<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataForm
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
        Me.Bt_登録 = New System.Windows.Forms.Button()
        Me.Bt_中止 = New System.Windows.Forms.Button()
        Me.TB_項目 = New System.Windows.Forms.TextBox()
        Me.Lb_Name = New System.Windows.Forms.Label()
        Me.DataTextBox = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Bt_登録
        '
        Me.Bt_登録.Location = New System.Drawing.Point(162, 22)
        Me.Bt_登録.Name = "Bt_登録"
        Me.Bt_登録.Size = New System.Drawing.Size(75, 23)
        Me.Bt_登録.TabIndex = 2
        Me.Bt_登録.Text = "登録"
        Me.Bt_登録.UseVisualStyleBackColor = True
        '
        'Bt_中止
        '
        Me.Bt_中止.Location = New System.Drawing.Point(238, 22)
        Me.Bt_中止.Name = "Bt_中止"
        Me.Bt_中止.Size = New System.Drawing.Size(75, 23)
        Me.Bt_中止.TabIndex = 3
        Me.Bt_中止.Text = "中止"
        Me.Bt_中止.UseVisualStyleBackColor = True
        '
        'TB_項目
        '
        Me.TB_項目.Location = New System.Drawing.Point(3, 24)
        Me.TB_項目.Name = "TB_項目"
        Me.TB_項目.Size = New System.Drawing.Size(156, 19)
        Me.TB_項目.TabIndex = 0
        '
        'Lb_Name
        '
        Me.Lb_Name.AutoSize = True
        Me.Lb_Name.Location = New System.Drawing.Point(7, 9)
        Me.Lb_Name.Name = "Lb_Name"
        Me.Lb_Name.Size = New System.Drawing.Size(65, 12)
        Me.Lb_Name.TabIndex = 3
        Me.Lb_Name.Text = "項目名入力"
        Me.Lb_Name.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DataTextBox
        '
        Me.DataTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataTextBox.Location = New System.Drawing.Point(3, 48)
        Me.DataTextBox.Multiline = True
        Me.DataTextBox.Name = "DataTextBox"
        Me.DataTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.DataTextBox.Size = New System.Drawing.Size(310, 60)
        Me.DataTextBox.TabIndex = 1
        '
        'DataForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(316, 111)
        Me.ControlBox = False
        Me.Controls.Add(Me.DataTextBox)
        Me.Controls.Add(Me.Lb_Name)
        Me.Controls.Add(Me.TB_項目)
        Me.Controls.Add(Me.Bt_中止)
        Me.Controls.Add(Me.Bt_登録)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "DataForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "ﾃﾞｰﾀﾌｫｰﾑ"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Bt_登録 As System.Windows.Forms.Button
    Friend WithEvents Bt_中止 As System.Windows.Forms.Button
    Friend WithEvents TB_項目 As System.Windows.Forms.TextBox
    Friend WithEvents Lb_Name As System.Windows.Forms.Label
    Friend WithEvents DataTextBox As System.Windows.Forms.TextBox
End Class
