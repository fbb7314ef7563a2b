<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsForm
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
        Me.Bt_設定 = New System.Windows.Forms.Button
        Me.Bt_中止 = New System.Windows.Forms.Button
        Me.CB_自動保存 = New System.Windows.Forms.CheckBox
        Me.CB_最前面 = New System.Windows.Forms.CheckBox
        Me.Lb_取得数 = New System.Windows.Forms.Label
        Me.TB_取得数 = New System.Windows.Forms.TextBox
        Me.Gp_Clip = New System.Windows.Forms.GroupBox
        Me.CB_重複ﾁｪｯｸ = New System.Windows.Forms.CheckBox
        Me.TB_変形 = New System.Windows.Forms.TextBox
        Me.Lb_変形 = New System.Windows.Forms.Label
        Me.Gp_表示 = New System.Windows.Forms.GroupBox
        Me.Lb_時間説明 = New System.Windows.Forms.Label
        Me.Gp_DataSize = New System.Windows.Forms.GroupBox
        Me.Lb_説明 = New System.Windows.Forms.Label
        Me.CB_ｻｲｽﾞ制限 = New System.Windows.Forms.CheckBox
        Me.TB_Size = New System.Windows.Forms.TextBox
        Me.Lb_ｻｲｽﾞ説明 = New System.Windows.Forms.Label
        Me.GB_BallColor = New System.Windows.Forms.GroupBox
        Me.GB_Get = New System.Windows.Forms.GroupBox
        Me.RB_14 = New System.Windows.Forms.RadioButton
        Me.RB_13 = New System.Windows.Forms.RadioButton
        Me.RB_12 = New System.Windows.Forms.RadioButton
        Me.RB_11 = New System.Windows.Forms.RadioButton
        Me.RB_10 = New System.Windows.Forms.RadioButton
        Me.GB_通常色 = New System.Windows.Forms.GroupBox
        Me.RB_04 = New System.Windows.Forms.RadioButton
        Me.RB_03 = New System.Windows.Forms.RadioButton
        Me.RB_02 = New System.Windows.Forms.RadioButton
        Me.RB_01 = New System.Windows.Forms.RadioButton
        Me.RB_00 = New System.Windows.Forms.RadioButton
        Me.PB_4 = New System.Windows.Forms.PictureBox
        Me.PB_3 = New System.Windows.Forms.PictureBox
        Me.PB_2 = New System.Windows.Forms.PictureBox
        Me.PB_1 = New System.Windows.Forms.PictureBox
        Me.PB_0 = New System.Windows.Forms.PictureBox
        Me.Gp_AutoWrite = New System.Windows.Forms.GroupBox
        Me.CB_AutoWrite = New System.Windows.Forms.CheckBox
        Me.Gp_AutoWriteNext = New System.Windows.Forms.GroupBox
        Me.Rb_Non = New System.Windows.Forms.RadioButton
        Me.Rb_Tab = New System.Windows.Forms.RadioButton
        Me.Rb_Ret = New System.Windows.Forms.RadioButton
        Me.Gp_LvlEnt = New System.Windows.Forms.GroupBox
        Me.TB_DivChr = New System.Windows.Forms.TextBox
        Me.Lb_DivChr = New System.Windows.Forms.Label
        Me.CB_LvlDiv = New System.Windows.Forms.CheckBox
        Me.Gp_Clip.SuspendLayout()
        Me.Gp_表示.SuspendLayout()
        Me.Gp_DataSize.SuspendLayout()
        Me.GB_BallColor.SuspendLayout()
        Me.GB_Get.SuspendLayout()
        Me.GB_通常色.SuspendLayout()
        CType(Me.PB_4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PB_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PB_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PB_1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PB_0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gp_AutoWrite.SuspendLayout()
        Me.Gp_AutoWriteNext.SuspendLayout()
        Me.Gp_LvlEnt.SuspendLayout()
        Me.SuspendLayout()
        '
        'Bt_設定
        '
        Me.Bt_設定.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Bt_設定.Location = New System.Drawing.Point(302, 266)
        Me.Bt_設定.Name = "Bt_設定"
        Me.Bt_設定.Size = New System.Drawing.Size(79, 28)
        Me.Bt_設定.TabIndex = 3
        Me.Bt_設定.Text = "設定"
        Me.Bt_設定.UseVisualStyleBackColor = True
        '
        'Bt_中止
        '
        Me.Bt_中止.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Bt_中止.Location = New System.Drawing.Point(214, 266)
        Me.Bt_中止.Name = "Bt_中止"
        Me.Bt_中止.Size = New System.Drawing.Size(79, 28)
        Me.Bt_中止.TabIndex = 4
        Me.Bt_中止.Text = "中止"
        Me.Bt_中止.UseVisualStyleBackColor = True
        '
        'CB_自動保存
        '
        Me.CB_自動保存.AutoSize = True
        Me.CB_自動保存.Location = New System.Drawing.Point(7, 20)
        Me.CB_自動保存.Name = "CB_自動保存"
        Me.CB_自動保存.Size = New System.Drawing.Size(100, 16)
        Me.CB_自動保存.TabIndex = 0
        Me.CB_自動保存.TabStop = False
        Me.CB_自動保存.Text = "自動保存(最大"
        Me.CB_自動保存.UseVisualStyleBackColor = True
        '
        'CB_最前面
        '
        Me.CB_最前面.AutoSize = True
        Me.CB_最前面.Location = New System.Drawing.Point(6, 20)
        Me.CB_最前面.Name = "CB_最前面"
        Me.CB_最前面.Size = New System.Drawing.Size(93, 16)
        Me.CB_最前面.TabIndex = 3
        Me.CB_最前面.TabStop = False
        Me.CB_最前面.Text = "最前面に表示"
        Me.CB_最前面.UseVisualStyleBackColor = True
        '
        'Lb_取得数
        '
        Me.Lb_取得数.AutoSize = True
        Me.Lb_取得数.Location = New System.Drawing.Point(24, 41)
        Me.Lb_取得数.Name = "Lb_取得数"
        Me.Lb_取得数.Size = New System.Drawing.Size(65, 12)
        Me.Lb_取得数.TabIndex = 0
        Me.Lb_取得数.Text = "自動保存数"
        '
        'TB_取得数
        '
        Me.TB_取得数.Location = New System.Drawing.Point(94, 38)
        Me.TB_取得数.Name = "TB_取得数"
        Me.TB_取得数.Size = New System.Drawing.Size(42, 19)
        Me.TB_取得数.TabIndex = 0
        Me.TB_取得数.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Gp_Clip
        '
        Me.Gp_Clip.Controls.Add(Me.CB_重複ﾁｪｯｸ)
        Me.Gp_Clip.Controls.Add(Me.Lb_取得数)
        Me.Gp_Clip.Controls.Add(Me.CB_自動保存)
        Me.Gp_Clip.Controls.Add(Me.TB_取得数)
        Me.Gp_Clip.Location = New System.Drawing.Point(198, 3)
        Me.Gp_Clip.Name = "Gp_Clip"
        Me.Gp_Clip.Size = New System.Drawing.Size(188, 84)
        Me.Gp_Clip.TabIndex = 1
        Me.Gp_Clip.TabStop = False
        Me.Gp_Clip.Text = "自動保存"
        '
        'CB_重複ﾁｪｯｸ
        '
        Me.CB_重複ﾁｪｯｸ.AutoSize = True
        Me.CB_重複ﾁｪｯｸ.Location = New System.Drawing.Point(7, 60)
        Me.CB_重複ﾁｪｯｸ.Name = "CB_重複ﾁｪｯｸ"
        Me.CB_重複ﾁｪｯｸ.Size = New System.Drawing.Size(143, 16)
        Me.CB_重複ﾁｪｯｸ.TabIndex = 5
        Me.CB_重複ﾁｪｯｸ.Text = "自動保存時の重複ﾁｪｯｸ"
        Me.CB_重複ﾁｪｯｸ.UseVisualStyleBackColor = True
        '
        'TB_変形
        '
        Me.TB_変形.Location = New System.Drawing.Point(141, 38)
        Me.TB_変形.Name = "TB_変形"
        Me.TB_変形.Size = New System.Drawing.Size(42, 19)
        Me.TB_変形.TabIndex = 0
        Me.TB_変形.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Lb_変形
        '
        Me.Lb_変形.AutoSize = True
        Me.Lb_変形.Location = New System.Drawing.Point(4, 41)
        Me.Lb_変形.Name = "Lb_変形"
        Me.Lb_変形.Size = New System.Drawing.Size(131, 12)
        Me.Lb_変形.TabIndex = 1
        Me.Lb_変形.Text = "ﾌｫｰﾑ変形までの時間(秒)"
        '
        'Gp_表示
        '
        Me.Gp_表示.Controls.Add(Me.Lb_時間説明)
        Me.Gp_表示.Controls.Add(Me.Lb_変形)
        Me.Gp_表示.Controls.Add(Me.TB_変形)
        Me.Gp_表示.Controls.Add(Me.CB_最前面)
        Me.Gp_表示.Location = New System.Drawing.Point(3, 3)
        Me.Gp_表示.Name = "Gp_表示"
        Me.Gp_表示.Size = New System.Drawing.Size(188, 84)
        Me.Gp_表示.TabIndex = 0
        Me.Gp_表示.TabStop = False
        Me.Gp_表示.Text = "表示"
        '
        'Lb_時間説明
        '
        Me.Lb_時間説明.AutoSize = True
        Me.Lb_時間説明.Location = New System.Drawing.Point(26, 58)
        Me.Lb_時間説明.Name = "Lb_時間説明"
        Me.Lb_時間説明.Size = New System.Drawing.Size(90, 12)
        Me.Lb_時間説明.TabIndex = 4
        Me.Lb_時間説明.Text = "（0秒は変形無し）"
        '
        'Gp_DataSize
        '
        Me.Gp_DataSize.Controls.Add(Me.Lb_説明)
        Me.Gp_DataSize.Controls.Add(Me.CB_ｻｲｽﾞ制限)
        Me.Gp_DataSize.Controls.Add(Me.TB_Size)
        Me.Gp_DataSize.Controls.Add(Me.Lb_ｻｲｽﾞ説明)
        Me.Gp_DataSize.Location = New System.Drawing.Point(198, 92)
        Me.Gp_DataSize.Name = "Gp_DataSize"
        Me.Gp_DataSize.Size = New System.Drawing.Size(188, 84)
        Me.Gp_DataSize.TabIndex = 2
        Me.Gp_DataSize.TabStop = False
        Me.Gp_DataSize.Text = "取得ﾃﾞｰﾀｻｲｽﾞ"
        '
        'Lb_説明
        '
        Me.Lb_説明.AutoSize = True
        Me.Lb_説明.Location = New System.Drawing.Point(21, 58)
        Me.Lb_説明.Name = "Lb_説明"
        Me.Lb_説明.Size = New System.Drawing.Size(114, 12)
        Me.Lb_説明.TabIndex = 1
        Me.Lb_説明.Text = "（ﾃｷｽﾄ、画像系以外）"
        '
        'CB_ｻｲｽﾞ制限
        '
        Me.CB_ｻｲｽﾞ制限.AutoSize = True
        Me.CB_ｻｲｽﾞ制限.Location = New System.Drawing.Point(7, 20)
        Me.CB_ｻｲｽﾞ制限.Name = "CB_ｻｲｽﾞ制限"
        Me.CB_ｻｲｽﾞ制限.Size = New System.Drawing.Size(94, 16)
        Me.CB_ｻｲｽﾞ制限.TabIndex = 2
        Me.CB_ｻｲｽﾞ制限.Text = "ｻｲｽﾞ制限有り"
        Me.CB_ｻｲｽﾞ制限.UseVisualStyleBackColor = True
        '
        'TB_Size
        '
        Me.TB_Size.Location = New System.Drawing.Point(140, 40)
        Me.TB_Size.Name = "TB_Size"
        Me.TB_Size.Size = New System.Drawing.Size(42, 19)
        Me.TB_Size.TabIndex = 0
        Me.TB_Size.Text = "****"
        Me.TB_Size.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Lb_ｻｲｽﾞ説明
        '
        Me.Lb_ｻｲｽﾞ説明.AutoSize = True
        Me.Lb_ｻｲｽﾞ説明.Location = New System.Drawing.Point(22, 43)
        Me.Lb_ｻｲｽﾞ説明.Name = "Lb_ｻｲｽﾞ説明"
        Me.Lb_ｻｲｽﾞ説明.Size = New System.Drawing.Size(112, 12)
        Me.Lb_ｻｲｽﾞ説明.TabIndex = 0
        Me.Lb_ｻｲｽﾞ説明.Text = "ﾃﾞｰﾀの最大ｻｲｽﾞ(KB)"
        '
        'GB_BallColor
        '
        Me.GB_BallColor.Controls.Add(Me.GB_Get)
        Me.GB_BallColor.Controls.Add(Me.GB_通常色)
        Me.GB_BallColor.Controls.Add(Me.PB_4)
        Me.GB_BallColor.Controls.Add(Me.PB_3)
        Me.GB_BallColor.Controls.Add(Me.PB_2)
        Me.GB_BallColor.Controls.Add(Me.PB_1)
        Me.GB_BallColor.Controls.Add(Me.PB_0)
        Me.GB_BallColor.Location = New System.Drawing.Point(4, 180)
        Me.GB_BallColor.Name = "GB_BallColor"
        Me.GB_BallColor.Size = New System.Drawing.Size(188, 117)
        Me.GB_BallColor.TabIndex = 5
        Me.GB_BallColor.TabStop = False
        Me.GB_BallColor.Text = "ﾎﾞｰﾙ色設定"
        '
        'GB_Get
        '
        Me.GB_Get.Controls.Add(Me.RB_14)
        Me.GB_Get.Controls.Add(Me.RB_13)
        Me.GB_Get.Controls.Add(Me.RB_12)
        Me.GB_Get.Controls.Add(Me.RB_11)
        Me.GB_Get.Controls.Add(Me.RB_10)
        Me.GB_Get.Location = New System.Drawing.Point(4, 80)
        Me.GB_Get.Name = "GB_Get"
        Me.GB_Get.Size = New System.Drawing.Size(180, 33)
        Me.GB_Get.TabIndex = 8
        Me.GB_Get.TabStop = False
        Me.GB_Get.Text = "ﾃﾞｰﾀ取得時"
        '
        'RB_14
        '
        Me.RB_14.AutoSize = True
        Me.RB_14.Location = New System.Drawing.Point(156, 15)
        Me.RB_14.Name = "RB_14"
        Me.RB_14.Size = New System.Drawing.Size(14, 13)
        Me.RB_14.TabIndex = 4
        Me.RB_14.TabStop = True
        Me.RB_14.UseVisualStyleBackColor = True
        '
        'RB_13
        '
        Me.RB_13.AutoSize = True
        Me.RB_13.Location = New System.Drawing.Point(120, 15)
        Me.RB_13.Name = "RB_13"
        Me.RB_13.Size = New System.Drawing.Size(14, 13)
        Me.RB_13.TabIndex = 3
        Me.RB_13.TabStop = True
        Me.RB_13.UseVisualStyleBackColor = True
        '
        'RB_12
        '
        Me.RB_12.AutoSize = True
        Me.RB_12.Location = New System.Drawing.Point(84, 15)
        Me.RB_12.Name = "RB_12"
        Me.RB_12.Size = New System.Drawing.Size(14, 13)
        Me.RB_12.TabIndex = 2
        Me.RB_12.TabStop = True
        Me.RB_12.UseVisualStyleBackColor = True
        '
        'RB_11
        '
        Me.RB_11.AutoSize = True
        Me.RB_11.Location = New System.Drawing.Point(48, 15)
        Me.RB_11.Name = "RB_11"
        Me.RB_11.Size = New System.Drawing.Size(14, 13)
        Me.RB_11.TabIndex = 1
        Me.RB_11.TabStop = True
        Me.RB_11.UseVisualStyleBackColor = True
        '
        'RB_10
        '
        Me.RB_10.AutoSize = True
        Me.RB_10.Location = New System.Drawing.Point(12, 15)
        Me.RB_10.Name = "RB_10"
        Me.RB_10.Size = New System.Drawing.Size(14, 13)
        Me.RB_10.TabIndex = 0
        Me.RB_10.TabStop = True
        Me.RB_10.UseVisualStyleBackColor = True
        '
        'GB_通常色
        '
        Me.GB_通常色.Controls.Add(Me.RB_04)
        Me.GB_通常色.Controls.Add(Me.RB_03)
        Me.GB_通常色.Controls.Add(Me.RB_02)
        Me.GB_通常色.Controls.Add(Me.RB_01)
        Me.GB_通常色.Controls.Add(Me.RB_00)
        Me.GB_通常色.Location = New System.Drawing.Point(4, 42)
        Me.GB_通常色.Name = "GB_通常色"
        Me.GB_通常色.Size = New System.Drawing.Size(180, 33)
        Me.GB_通常色.TabIndex = 7
        Me.GB_通常色.TabStop = False
        Me.GB_通常色.Text = "通常時"
        '
        'RB_04
        '
        Me.RB_04.AutoSize = True
        Me.RB_04.Location = New System.Drawing.Point(156, 15)
        Me.RB_04.Name = "RB_04"
        Me.RB_04.Size = New System.Drawing.Size(14, 13)
        Me.RB_04.TabIndex = 4
        Me.RB_04.TabStop = True
        Me.RB_04.UseVisualStyleBackColor = True
        '
        'RB_03
        '
        Me.RB_03.AutoSize = True
        Me.RB_03.Location = New System.Drawing.Point(120, 15)
        Me.RB_03.Name = "RB_03"
        Me.RB_03.Size = New System.Drawing.Size(14, 13)
        Me.RB_03.TabIndex = 3
        Me.RB_03.TabStop = True
        Me.RB_03.UseVisualStyleBackColor = True
        '
        'RB_02
        '
        Me.RB_02.AutoSize = True
        Me.RB_02.Location = New System.Drawing.Point(84, 15)
        Me.RB_02.Name = "RB_02"
        Me.RB_02.Size = New System.Drawing.Size(14, 13)
        Me.RB_02.TabIndex = 2
        Me.RB_02.TabStop = True
        Me.RB_02.UseVisualStyleBackColor = True
        '
        'RB_01
        '
        Me.RB_01.AutoSize = True
        Me.RB_01.Location = New System.Drawing.Point(48, 15)
        Me.RB_01.Name = "RB_01"
        Me.RB_01.Size = New System.Drawing.Size(14, 13)
        Me.RB_01.TabIndex = 1
        Me.RB_01.TabStop = True
        Me.RB_01.UseVisualStyleBackColor = True
        '
        'RB_00
        '
        Me.RB_00.AutoSize = True
        Me.RB_00.Location = New System.Drawing.Point(12, 15)
        Me.RB_00.Name = "RB_00"
        Me.RB_00.Size = New System.Drawing.Size(14, 13)
        Me.RB_00.TabIndex = 0
        Me.RB_00.TabStop = True
        Me.RB_00.UseVisualStyleBackColor = True
        '
        'PB_4
        '
        Me.PB_4.Location = New System.Drawing.Point(158, 18)
        Me.PB_4.Name = "PB_4"
        Me.PB_4.Size = New System.Drawing.Size(16, 16)
        Me.PB_4.TabIndex = 4
        Me.PB_4.TabStop = False
        '
        'PB_3
        '
        Me.PB_3.Location = New System.Drawing.Point(122, 18)
        Me.PB_3.Name = "PB_3"
        Me.PB_3.Size = New System.Drawing.Size(16, 16)
        Me.PB_3.TabIndex = 3
        Me.PB_3.TabStop = False
        '
        'PB_2
        '
        Me.PB_2.Location = New System.Drawing.Point(86, 18)
        Me.PB_2.Name = "PB_2"
        Me.PB_2.Size = New System.Drawing.Size(16, 16)
        Me.PB_2.TabIndex = 2
        Me.PB_2.TabStop = False
        '
        'PB_1
        '
        Me.PB_1.Location = New System.Drawing.Point(50, 18)
        Me.PB_1.Name = "PB_1"
        Me.PB_1.Size = New System.Drawing.Size(16, 16)
        Me.PB_1.TabIndex = 1
        Me.PB_1.TabStop = False
        '
        'PB_0
        '
        Me.PB_0.Location = New System.Drawing.Point(14, 18)
        Me.PB_0.Name = "PB_0"
        Me.PB_0.Size = New System.Drawing.Size(16, 16)
        Me.PB_0.TabIndex = 0
        Me.PB_0.TabStop = False
        '
        'Gp_AutoWrite
        '
        Me.Gp_AutoWrite.Controls.Add(Me.CB_AutoWrite)
        Me.Gp_AutoWrite.Controls.Add(Me.Gp_AutoWriteNext)
        Me.Gp_AutoWrite.Location = New System.Drawing.Point(3, 92)
        Me.Gp_AutoWrite.Name = "Gp_AutoWrite"
        Me.Gp_AutoWrite.Size = New System.Drawing.Size(188, 84)
        Me.Gp_AutoWrite.TabIndex = 6
        Me.Gp_AutoWrite.TabStop = False
        Me.Gp_AutoWrite.Text = "貼り付け方法設定"
        '
        'CB_AutoWrite
        '
        Me.CB_AutoWrite.AutoSize = True
        Me.CB_AutoWrite.Location = New System.Drawing.Point(7, 20)
        Me.CB_AutoWrite.Name = "CB_AutoWrite"
        Me.CB_AutoWrite.Size = New System.Drawing.Size(118, 16)
        Me.CB_AutoWrite.TabIndex = 3
        Me.CB_AutoWrite.Text = "自動貼り付けをする"
        Me.CB_AutoWrite.UseVisualStyleBackColor = True
        '
        'Gp_AutoWriteNext
        '
        Me.Gp_AutoWriteNext.Controls.Add(Me.Rb_Non)
        Me.Gp_AutoWriteNext.Controls.Add(Me.Rb_Tab)
        Me.Gp_AutoWriteNext.Controls.Add(Me.Rb_Ret)
        Me.Gp_AutoWriteNext.Location = New System.Drawing.Point(4, 40)
        Me.Gp_AutoWriteNext.Name = "Gp_AutoWriteNext"
        Me.Gp_AutoWriteNext.Size = New System.Drawing.Size(180, 40)
        Me.Gp_AutoWriteNext.TabIndex = 2
        Me.Gp_AutoWriteNext.TabStop = False
        Me.Gp_AutoWriteNext.Text = "自動貼り付け後の処理"
        '
        'Rb_Non
        '
        Me.Rb_Non.AutoSize = True
        Me.Rb_Non.Checked = True
        Me.Rb_Non.Location = New System.Drawing.Point(12, 18)
        Me.Rb_Non.Name = "Rb_Non"
        Me.Rb_Non.Size = New System.Drawing.Size(44, 16)
        Me.Rb_Non.TabIndex = 4
        Me.Rb_Non.TabStop = True
        Me.Rb_Non.Text = "無し"
        Me.Rb_Non.UseVisualStyleBackColor = True
        '
        'Rb_Tab
        '
        Me.Rb_Tab.AutoSize = True
        Me.Rb_Tab.Location = New System.Drawing.Point(130, 18)
        Me.Rb_Tab.Name = "Rb_Tab"
        Me.Rb_Tab.Size = New System.Drawing.Size(39, 16)
        Me.Rb_Tab.TabIndex = 3
        Me.Rb_Tab.Text = "ﾀﾌﾞ"
        Me.Rb_Tab.UseVisualStyleBackColor = True
        '
        'Rb_Ret
        '
        Me.Rb_Ret.AutoSize = True
        Me.Rb_Ret.Location = New System.Drawing.Point(72, 18)
        Me.Rb_Ret.Name = "Rb_Ret"
        Me.Rb_Ret.Size = New System.Drawing.Size(50, 16)
        Me.Rb_Ret.TabIndex = 2
        Me.Rb_Ret.Text = "ﾘﾀｰﾝ"
        Me.Rb_Ret.UseVisualStyleBackColor = True
        '
        'Gp_LvlEnt
        '
        Me.Gp_LvlEnt.Controls.Add(Me.TB_DivChr)
        Me.Gp_LvlEnt.Controls.Add(Me.Lb_DivChr)
        Me.Gp_LvlEnt.Controls.Add(Me.CB_LvlDiv)
        Me.Gp_LvlEnt.Location = New System.Drawing.Point(198, 180)
        Me.Gp_LvlEnt.Name = "Gp_LvlEnt"
        Me.Gp_LvlEnt.Size = New System.Drawing.Size(188, 76)
        Me.Gp_LvlEnt.TabIndex = 7
        Me.Gp_LvlEnt.TabStop = False
        Me.Gp_LvlEnt.Text = "階層登録設定"
        '
        'TB_DivChr
        '
        Me.TB_DivChr.Location = New System.Drawing.Point(124, 42)
        Me.TB_DivChr.Name = "TB_DivChr"
        Me.TB_DivChr.Size = New System.Drawing.Size(58, 19)
        Me.TB_DivChr.TabIndex = 5
        Me.TB_DivChr.Text = "*"
        Me.TB_DivChr.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Lb_DivChr
        '
        Me.Lb_DivChr.AutoSize = True
        Me.Lb_DivChr.Location = New System.Drawing.Point(22, 45)
        Me.Lb_DivChr.Name = "Lb_DivChr"
        Me.Lb_DivChr.Size = New System.Drawing.Size(97, 12)
        Me.Lb_DivChr.TabIndex = 4
        Me.Lb_DivChr.Text = "項目区切り文字列"
        '
        'CB_LvlDiv
        '
        Me.CB_LvlDiv.AutoSize = True
        Me.CB_LvlDiv.Location = New System.Drawing.Point(7, 20)
        Me.CB_LvlDiv.Name = "CB_LvlDiv"
        Me.CB_LvlDiv.Size = New System.Drawing.Size(154, 16)
        Me.CB_LvlDiv.TabIndex = 3
        Me.CB_LvlDiv.Text = "最下層で項目区切りをする"
        Me.CB_LvlDiv.UseVisualStyleBackColor = True
        '
        'SettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(389, 301)
        Me.ControlBox = False
        Me.Controls.Add(Me.Gp_LvlEnt)
        Me.Controls.Add(Me.Gp_AutoWrite)
        Me.Controls.Add(Me.GB_BallColor)
        Me.Controls.Add(Me.Gp_DataSize)
        Me.Controls.Add(Me.Gp_表示)
        Me.Controls.Add(Me.Gp_Clip)
        Me.Controls.Add(Me.Bt_中止)
        Me.Controls.Add(Me.Bt_設定)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsForm"
        Me.ShowInTaskbar = False
        Me.Text = "設定"
        Me.Gp_Clip.ResumeLayout(False)
        Me.Gp_Clip.PerformLayout()
        Me.Gp_表示.ResumeLayout(False)
        Me.Gp_表示.PerformLayout()
        Me.Gp_DataSize.ResumeLayout(False)
        Me.Gp_DataSize.PerformLayout()
        Me.GB_BallColor.ResumeLayout(False)
        Me.GB_Get.ResumeLayout(False)
        Me.GB_Get.PerformLayout()
        Me.GB_通常色.ResumeLayout(False)
        Me.GB_通常色.PerformLayout()
        CType(Me.PB_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PB_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PB_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PB_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PB_0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gp_AutoWrite.ResumeLayout(False)
        Me.Gp_AutoWrite.PerformLayout()
        Me.Gp_AutoWriteNext.ResumeLayout(False)
        Me.Gp_AutoWriteNext.PerformLayout()
        Me.Gp_LvlEnt.ResumeLayout(False)
        Me.Gp_LvlEnt.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Bt_設定 As System.Windows.Forms.Button
    Friend WithEvents Bt_中止 As System.Windows.Forms.Button
    Friend WithEvents CB_自動保存 As System.Windows.Forms.CheckBox
    Friend WithEvents CB_最前面 As System.Windows.Forms.CheckBox
    Friend WithEvents Lb_取得数 As System.Windows.Forms.Label
    Friend WithEvents TB_取得数 As System.Windows.Forms.TextBox
    Friend WithEvents Gp_Clip As System.Windows.Forms.GroupBox
    Friend WithEvents TB_変形 As System.Windows.Forms.TextBox
    Friend WithEvents Lb_変形 As System.Windows.Forms.Label
    Friend WithEvents Gp_表示 As System.Windows.Forms.GroupBox
    Friend WithEvents CB_重複ﾁｪｯｸ As System.Windows.Forms.CheckBox
    Friend WithEvents Gp_DataSize As System.Windows.Forms.GroupBox
    Friend WithEvents Lb_ｻｲｽﾞ説明 As System.Windows.Forms.Label
    Friend WithEvents TB_Size As System.Windows.Forms.TextBox
    Friend WithEvents CB_ｻｲｽﾞ制限 As System.Windows.Forms.CheckBox
    Friend WithEvents Lb_説明 As System.Windows.Forms.Label
    Friend WithEvents Lb_時間説明 As System.Windows.Forms.Label
    Friend WithEvents GB_BallColor As System.Windows.Forms.GroupBox
    Friend WithEvents PB_0 As System.Windows.Forms.PictureBox
    Friend WithEvents PB_4 As System.Windows.Forms.PictureBox
    Friend WithEvents PB_3 As System.Windows.Forms.PictureBox
    Friend WithEvents PB_2 As System.Windows.Forms.PictureBox
    Friend WithEvents PB_1 As System.Windows.Forms.PictureBox
    Friend WithEvents GB_通常色 As System.Windows.Forms.GroupBox
    Friend WithEvents RB_04 As System.Windows.Forms.RadioButton
    Friend WithEvents RB_03 As System.Windows.Forms.RadioButton
    Friend WithEvents RB_02 As System.Windows.Forms.RadioButton
    Friend WithEvents RB_01 As System.Windows.Forms.RadioButton
    Friend WithEvents RB_00 As System.Windows.Forms.RadioButton
    Friend WithEvents GB_Get As System.Windows.Forms.GroupBox
    Friend WithEvents RB_14 As System.Windows.Forms.RadioButton
    Friend WithEvents RB_13 As System.Windows.Forms.RadioButton
    Friend WithEvents RB_12 As System.Windows.Forms.RadioButton
    Friend WithEvents RB_11 As System.Windows.Forms.RadioButton
    Friend WithEvents RB_10 As System.Windows.Forms.RadioButton
    Friend WithEvents Gp_AutoWrite As System.Windows.Forms.GroupBox
    Friend WithEvents Gp_AutoWriteNext As System.Windows.Forms.GroupBox
    Friend WithEvents Rb_Tab As System.Windows.Forms.RadioButton
    Friend WithEvents Rb_Ret As System.Windows.Forms.RadioButton
    Friend WithEvents Rb_Non As System.Windows.Forms.RadioButton
    Friend WithEvents CB_AutoWrite As System.Windows.Forms.CheckBox
    Friend WithEvents Gp_LvlEnt As System.Windows.Forms.GroupBox
    Friend WithEvents CB_LvlDiv As System.Windows.Forms.CheckBox
    Friend WithEvents TB_DivChr As System.Windows.Forms.TextBox
    Friend WithEvents Lb_DivChr As System.Windows.Forms.Label
End Class
