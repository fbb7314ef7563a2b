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

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.ContMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TM_Ent = New System.Windows.Forms.ToolStripMenuItem()
        Me.TM_In = New System.Windows.Forms.ToolStripMenuItem()
        Me.TM_Updt = New System.Windows.Forms.ToolStripMenuItem()
        Me.TM_DMove = New System.Windows.Forms.ToolStripMenuItem()
        Me.TM_Nmchg = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.TM_TexEnt = New System.Windows.Forms.ToolStripMenuItem()
        Me.TM_TexAlt = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.TM_Empty_Entry = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.TM_Empty_Ent = New System.Windows.Forms.ToolStripMenuItem()
        Me.TM_Empty_In = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.TM_Level_Ent = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.TM_cpy = New System.Windows.Forms.ToolStripMenuItem()
        Me.TM_cut = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.TM_AutoTarget = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.TM_PicSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.TM_Do_Ope = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.F_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Open_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Save_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.New_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.Add_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.UnDo_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReDo_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menuinfo_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.Set_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.Ver_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Help_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.End_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.PB_Ball = New System.Windows.Forms.PictureBox()
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.BG_Worker = New System.ComponentModel.BackgroundWorker()
        Me.FB_Dialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.ContMenu.SuspendLayout()
        Me.MainMenu.SuspendLayout()
        CType(Me.PB_Ball, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContMenu
        '
        Me.ContMenu.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.ContMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TM_Ent, Me.TM_In, Me.TM_Updt, Me.TM_DMove, Me.TM_Nmchg, Me.ToolStripSeparator3, Me.TM_TexEnt, Me.TM_TexAlt, Me.ToolStripSeparator11, Me.TM_Empty_Entry, Me.ToolStripSeparator4, Me.TM_Empty_Ent, Me.TM_Empty_In, Me.ToolStripSeparator15, Me.TM_Level_Ent, Me.ToolStripSeparator1, Me.TM_cpy, Me.TM_cut, Me.ToolStripSeparator12, Me.TM_AutoTarget, Me.ToolStripSeparator16, Me.TM_PicSave, Me.ToolStripSeparator14, Me.TM_Do_Ope})
        Me.ContMenu.Name = "ContextMenuStrip1"
        Me.ContMenu.Size = New System.Drawing.Size(197, 426)
        '
        'TM_Ent
        '
        Me.TM_Ent.Name = "TM_Ent"
        Me.TM_Ent.Size = New System.Drawing.Size(196, 22)
        Me.TM_Ent.Text = "登録"
        '
        'TM_In
        '
        Me.TM_In.Name = "TM_In"
        Me.TM_In.Size = New System.Drawing.Size(196, 22)
        Me.TM_In.Text = "挿入"
        '
        'TM_Updt
        '
        Me.TM_Updt.Name = "TM_Updt"
        Me.TM_Updt.Size = New System.Drawing.Size(196, 22)
        Me.TM_Updt.Text = "上書き"
        '
        'TM_DMove
        '
        Me.TM_DMove.Name = "TM_DMove"
        Me.TM_DMove.Size = New System.Drawing.Size(196, 22)
        Me.TM_DMove.Text = "下層移動"
        '
        'TM_Nmchg
        '
        Me.TM_Nmchg.Name = "TM_Nmchg"
        Me.TM_Nmchg.Size = New System.Drawing.Size(196, 22)
        Me.TM_Nmchg.Text = "名前を変える"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(193, 6)
        '
        'TM_TexEnt
        '
        Me.TM_TexEnt.Name = "TM_TexEnt"
        Me.TM_TexEnt.Size = New System.Drawing.Size(196, 22)
        Me.TM_TexEnt.Text = "テキスト入力"
        '
        'TM_TexAlt
        '
        Me.TM_TexAlt.Name = "TM_TexAlt"
        Me.TM_TexAlt.Size = New System.Drawing.Size(196, 22)
        Me.TM_TexAlt.Text = "テキスト変更"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(193, 6)
        '
        'TM_Empty_Entry
        '
        Me.TM_Empty_Entry.Name = "TM_Empty_Entry"
        Me.TM_Empty_Entry.Size = New System.Drawing.Size(196, 22)
        Me.TM_Empty_Entry.Text = "空項目へ登録"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(193, 6)
        '
        'TM_Empty_Ent
        '
        Me.TM_Empty_Ent.Name = "TM_Empty_Ent"
        Me.TM_Empty_Ent.Size = New System.Drawing.Size(196, 22)
        Me.TM_Empty_Ent.Text = "空項目の登録"
        '
        'TM_Empty_In
        '
        Me.TM_Empty_In.Name = "TM_Empty_In"
        Me.TM_Empty_In.Size = New System.Drawing.Size(196, 22)
        Me.TM_Empty_In.Text = "空項目の挿入"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(193, 6)
        '
        'TM_Level_Ent
        '
        Me.TM_Level_Ent.Name = "TM_Level_Ent"
        Me.TM_Level_Ent.Size = New System.Drawing.Size(196, 22)
        Me.TM_Level_Ent.Text = "階層登録"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(193, 6)
        '
        'TM_cpy
        '
        Me.TM_cpy.Name = "TM_cpy"
        Me.TM_cpy.Size = New System.Drawing.Size(196, 22)
        Me.TM_cpy.Text = "コピー"
        '
        'TM_cut
        '
        Me.TM_cut.Name = "TM_cut"
        Me.TM_cut.Size = New System.Drawing.Size(196, 22)
        Me.TM_cut.Text = "切り取り"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(193, 6)
        '
        'TM_AutoTarget
        '
        Me.TM_AutoTarget.Name = "TM_AutoTarget"
        Me.TM_AutoTarget.Size = New System.Drawing.Size(196, 22)
        Me.TM_AutoTarget.Text = "自動貼り付け先設定"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(193, 6)
        '
        'TM_PicSave
        '
        Me.TM_PicSave.Name = "TM_PicSave"
        Me.TM_PicSave.Size = New System.Drawing.Size(196, 22)
        Me.TM_PicSave.Text = "画像をファイルへ保存"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(193, 6)
        '
        'TM_Do_Ope
        '
        Me.TM_Do_Ope.Name = "TM_Do_Ope"
        Me.TM_Do_Ope.Size = New System.Drawing.Size(196, 22)
        Me.TM_Do_Ope.Text = "クリップボードへ登録"
        '
        'MainMenu
        '
        Me.MainMenu.BackColor = System.Drawing.SystemColors.Control
        Me.MainMenu.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.MainMenu.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.F_Menu})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Size = New System.Drawing.Size(116, 24)
        Me.MainMenu.TabIndex = 2
        Me.MainMenu.Text = "ﾒｲﾝﾒﾆｭｰ"
        '
        'F_Menu
        '
        Me.F_Menu.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.F_Menu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.F_Menu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Open_Menu, Me.Save_Menu, Me.ToolStripSeparator2, Me.New_Menu, Me.ToolStripSeparator7, Me.Add_Menu, Me.ToolStripSeparator8, Me.UnDo_Menu, Me.ReDo_Menu, Me.ToolStripSeparator6, Me.Menuinfo_Menu, Me.ToolStripSeparator10, Me.Set_Menu, Me.ToolStripSeparator13, Me.Ver_Menu, Me.Help_Menu, Me.ToolStripSeparator5, Me.End_Menu})
        Me.F_Menu.Name = "F_Menu"
        Me.F_Menu.Size = New System.Drawing.Size(47, 20)
        Me.F_Menu.Text = "ファイル"
        Me.F_Menu.TextDirection = System.Windows.Forms.ToolStripTextDirection.Horizontal
        '
        'Open_Menu
        '
        Me.Open_Menu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Open_Menu.Name = "Open_Menu"
        Me.Open_Menu.Size = New System.Drawing.Size(216, 22)
        Me.Open_Menu.Text = "ﾒﾆｭｰを開く"
        '
        'Save_Menu
        '
        Me.Save_Menu.Name = "Save_Menu"
        Me.Save_Menu.Size = New System.Drawing.Size(216, 22)
        Me.Save_Menu.Text = "ﾒﾆｭｰの保存"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(213, 6)
        '
        'New_Menu
        '
        Me.New_Menu.Name = "New_Menu"
        Me.New_Menu.Size = New System.Drawing.Size(216, 22)
        Me.New_Menu.Text = "新規ﾒﾆｭｰを作る"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(213, 6)
        '
        'Add_Menu
        '
        Me.Add_Menu.Name = "Add_Menu"
        Me.Add_Menu.Size = New System.Drawing.Size(216, 22)
        Me.Add_Menu.Text = "追加ﾒﾆｭｰを開く（読み取り専用）"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(213, 6)
        '
        'UnDo_Menu
        '
        Me.UnDo_Menu.Name = "UnDo_Menu"
        Me.UnDo_Menu.Size = New System.Drawing.Size(216, 22)
        Me.UnDo_Menu.Text = "ﾒﾆｭｰのUnDo"
        '
        'ReDo_Menu
        '
        Me.ReDo_Menu.Name = "ReDo_Menu"
        Me.ReDo_Menu.Size = New System.Drawing.Size(216, 22)
        Me.ReDo_Menu.Text = "ﾒﾆｭｰのReDo"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(213, 6)
        '
        'Menuinfo_Menu
        '
        Me.Menuinfo_Menu.Name = "Menuinfo_Menu"
        Me.Menuinfo_Menu.Size = New System.Drawing.Size(216, 22)
        Me.Menuinfo_Menu.Text = "使用中ﾒﾆｭｰ情報"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(213, 6)
        '
        'Set_Menu
        '
        Me.Set_Menu.Name = "Set_Menu"
        Me.Set_Menu.Size = New System.Drawing.Size(216, 22)
        Me.Set_Menu.Text = "設定"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(213, 6)
        '
        'Ver_Menu
        '
        Me.Ver_Menu.Name = "Ver_Menu"
        Me.Ver_Menu.Size = New System.Drawing.Size(216, 22)
        Me.Ver_Menu.Text = "ﾊﾞｰｼﾞｮﾝ情報"
        '
        'Help_Menu
        '
        Me.Help_Menu.Name = "Help_Menu"
        Me.Help_Menu.Size = New System.Drawing.Size(216, 22)
        Me.Help_Menu.Text = "オンラインヘルプ"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(213, 6)
        '
        'End_Menu
        '
        Me.End_Menu.Name = "End_Menu"
        Me.End_Menu.Size = New System.Drawing.Size(216, 22)
        Me.End_Menu.Text = "終了"
        '
        'PB_Ball
        '
        Me.PB_Ball.BackColor = System.Drawing.SystemColors.Control
        Me.PB_Ball.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PB_Ball.Location = New System.Drawing.Point(0, 0)
        Me.PB_Ball.Name = "PB_Ball"
        Me.PB_Ball.Size = New System.Drawing.Size(116, 65)
        Me.PB_Ball.TabIndex = 6
        Me.PB_Ball.TabStop = False
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList.Images.SetKeyName(0, "blue.ico")
        Me.ImageList.Images.SetKeyName(1, "green.ico")
        Me.ImageList.Images.SetKeyName(2, "pink.ico")
        Me.ImageList.Images.SetKeyName(3, "red.ico")
        Me.ImageList.Images.SetKeyName(4, "yellow.ico")
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 11.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = False
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(116, 65)
        Me.Controls.Add(Me.MainMenu)
        Me.Controls.Add(Me.PB_Ball)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.Text = "****"
        Me.TopMost = True
        Me.ContMenu.ResumeLayout(False)
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        CType(Me.PB_Ball, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ContMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TM_Ent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents TM_cpy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TM_cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents F_Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Open_Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents End_Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Ver_Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TM_Nmchg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TM_In As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TM_Updt As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TM_DMove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Save_Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PB_Ball As System.Windows.Forms.PictureBox
    Friend WithEvents Set_Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents BG_Worker As System.ComponentModel.BackgroundWorker
    Friend WithEvents FB_Dialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents UnDo_Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReDo_Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Add_Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TM_Empty_Ent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TM_Empty_In As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TM_Empty_Entry As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents New_Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TM_Do_Ope As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menuinfo_Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TM_TexEnt As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TM_TexAlt As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Help_Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TM_AutoTarget As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TM_Level_Ent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TM_PicSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator

End Class
