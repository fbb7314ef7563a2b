' Clipboard capture and menu management window. Load joins the clipboard viewer chain and replaces
' the window procedure with WindowProc_ClipGet. On each clipboard change caused by another
' process, WindowProc_ClipGet reads the data into AppControl.TempMenu. With AutoClip on, it also
' inserts the data as the first child of the auto-capture item in FMenu, trims that item to
' AutoClipNo children and saves the menu file. The window switches between the full menu bar and a
' small elliptical ball: WM_ACTIVATEAPP invalidates the form, and OnPaint either restores the
' window or starts ChangeTimer, which calls Form_to_Ball after FormChangeTime. Context menu
' commands act on FMenu at the comma-separated path FMenu.Idx, and most record undo snapshots in
' UnDoInfo. End_Ope must run last, because it undoes the hooks, saves the menu and ends the
' process.
Imports System.IO
Imports kTra.設定
Imports kTra.API関係
Imports kTra.関数0
Imports kTra.関数1
Imports kTra.MenuDirectProcessor
Imports System.Security.Permissions
Imports System.Text

Partial Public Class MainForm
    ' フォーム外観処理
    Private Const WM_ACTIVATEAPP As Integer = &H1C
    ''' <summary>
    ''' A double-click on the non-client area, such as the title bar, is handled in WndProc by
    ''' collapsing the window into the ball.
    ''' </summary>
    Private Const WM_NCLBUTTONDBLCLK As Integer = &HA3
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1

    ''' <summary>
    ''' Created in Load with ShowAlways, so tips such as the empty-menu warning in Save_Menu_Click
    ''' appear even while the form is inactive.
    ''' </summary>
    Friend ToolTipControl As ToolTip
    ''' <summary>
    ''' Created once in Load, kept hidden and reused for every entry dialog; its EntMenuData carries
    ''' the data chosen in Cont_Menu_Ctrl into the dialog.
    ''' </summary>
    Friend Data_Form As DataForm
    ''' <summary>
    ''' Created once in Load and shown modally by Auto_Write_Form_Show, either from the context menu
    ''' or through DeleAutoWriteFormShow.
    ''' </summary>
    Friend Auto_Write_Form As Fm_Auto_Write

    ''' <summary>
    ''' Set by each Cont_Menu_Ctrl call to what the context menu may register; its DataAtbt decides
    ''' whether TM_Ent and TM_In can be enabled.
    ''' </summary>
    Friend GetClipData As 設定.Menu = Nothing
    ''' <summary>
    ''' Size captured in Load right after the height is set to two menu rows.
    ''' </summary>
    Friend KFormSize As Size

    ''' <summary>
    ''' Held in a field so the delegate handed to SetWindowLong is not garbage-collected while the
    ''' native window still calls it.
    ''' </summary>
    Private ClipGetDelegate As SubClassProcDelegate = New SubClassProcDelegate(AddressOf WindowProc_ClipGet)
    ''' <summary>
    ''' Handle returned by SetClipboardViewer; End_Ope passes it to ChangeClipboardChain so the
    ''' chain is relinked when this window leaves.
    ''' </summary>
    Private P_hwndNextViewer As Integer    '次のクリップボードビューア
    ''' <summary>
    ''' One-shot delay between losing activation and turning into the ball.
    ''' </summary>
    Private ChangeTimer As Timer
    ''' <summary>
    ''' One-shot timer that ends the capture colour flash started by Clip_Timer_Start.
    ''' </summary>
    Private ClipTimer As Timer
    ''' <summary>
    ''' One-shot timer started just before a folder dialog opens; its tick retitles whatever window
    ''' is then active.
    ''' </summary>
    Private CapTimer As Timer
    ''' <summary>
    ''' One-shot timer that puts focus in Data_Form's text box once the modal dialog is up.
    ''' </summary>
    Private ActTimer As Timer
    ''' <summary>
    ''' Cursor position inside PB_Ball at the left press; dragging measures movement from this
    ''' point.
    ''' </summary>
    Private mousePoint As Point
    ''' <summary>
    ''' Full window size saved by Form_to_Ball; Ball_to_Form uses it to restore the size and to
    ''' re-centre the window.
    ''' </summary>
    Private FormBoundsSize As Size
    ''' <summary>
    ''' Border style saved as an Integer before the ball is made borderless.
    ''' </summary>
    Private FormStyle As Integer

    ''' <summary>
    ''' NG while ChangeTimer is counting down, so further inactive paints do not restart it; OK
    ''' otherwise.
    ''' </summary>
    Private TimerFlg As MenuOperation
    ''' <summary>
    ''' BallFlg is True while the ball is shown; BallMiniFlg marks a ball minimised by double-click;
    ''' FormMiniFlg marks a full window that was minimised.
    ''' </summary>
    Private BallFlg, BallMiniFlg As Boolean, FormMiniFlg As Boolean
    Private FormBackColor As Color
    Private SetFId As String
    ''' <summary>
    ''' Starts True and follows WM_ACTIVATEAPP; OnPaint branches on it.
    ''' </summary>
    Private appActive As Boolean = True
    ''' <summary>
    ''' Working-area height taken when the ball is made; OnPaint compares the cursor's screen Y
    ''' against it.
    ''' </summary>
    Private WorkScreenHeight As Integer = 0
    Private TaskIcon As NotifyIcon = New NotifyIcon

    ''' <summary>
    ''' The MouseDown handler is attached here rather than with Handles, which is why
    ''' PB_Ball_MouseDown has no Handles clause.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler PB_Ball.MouseDown, AddressOf PB_Ball_MouseDown
    End Sub

    ''' <summary>
    ''' Drives the switching between window and ball; WndProc invalidates on every activation
    ''' change, so this runs after each one. The base OnPaint is not called here.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If appActive Then
            TopMost = AppControl.TopMost

            ' While the ball is shown and the app becomes active, the full window returns in one
            ' of two cases: the ball had been minimised, or the cursor is at or below the
            ' working-area bottom.
            If BallFlg Then
                If BallMiniFlg Then
                    BallMiniFlg = False
                    Ball_to_Form()
                Else
                    Dim p As System.Drawing.Point = MousePosition
                    Dim mp As Integer = p.Y

                    ' Example: working-area height 1040 and cursor Y 1050 restore the window;
                    ' cursor Y 500 leaves the ball as it is.
                    If mp >= WorkScreenHeight Then
                        Ball_to_Form()
                    End If
                End If
                ' The ball returns here, so reactivating a ball never touches the timer or the
                ' menu bar below.
                Return
            End If

            ' Reactivation cancels a pending switch to the ball.
            TimerFlg = MenuOperation.OK
            With ChangeTimer
                If .Enabled Then
                    .Enabled = False
                    .Stop()
                End If
            End With

            If Not MainMenu.Enabled Then
                MainMenu.Enabled = True
            End If

            ' After the window is restored from a minimise, the menu body is rebuilt once.
            If FormMiniFlg Then
                FormMiniFlg = False
                Menu_Body_ReWrite(Me)
            End If

        Else
            If BallFlg Then
                Return
            Else
                ' A minimised window is never turned into a ball.
                If WindowState = FormWindowState.Minimized Then
                    Return
                End If
                MainMenu.Enabled = False
                ' NG means a countdown is already running; restarting it on each repaint would
                ' keep postponing the switch.
                If TimerFlg = MenuOperation.NG Then
                    Return
                Else
                    ' A FormChangeTime of 0 turns off the automatic switch, but the menu bar stays
                    ' disabled while the app is inactive.
                    If AppControl.FormChangeTime = 0 Then
                        Return
                    End If
                    TimerFlg = MenuOperation.NG
                    ChangeTimer.Interval = AppControl.FormChangeTime
                    ChangeTimer.Enabled = True
                    ChangeTimer.Start()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' One-shot: stops ChangeTimer and resets TimerFlg to OK, so the next deactivation can start a
    ''' new countdown, then collapses the window into the ball.
    ''' </summary>
    Private Sub Form_Change_OnTimer(ByVal myObject As [Object], ByVal myEventArgs As EventArgs)
        Try
            If BallFlg Then
                Return
            End If
            ChangeTimer.Stop()
            ChangeTimer.Enabled = False
            TimerFlg = MenuOperation.OK
            Form_to_Ball()
        Catch ex As Exception
            MsgBox(ex.Message & " Form_Change_OnTimer")
        End Try
    End Sub

    <PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_ACTIVATEAPP
                ' アプリケーションがアクティヴかアクティヴでないかを確認する
                appActive = (m.WParam.ToInt32 <> 0)

                ' フォームを再描画する
                Invalidate()
                MyBase.WndProc(m)

                Exit Select

            Case WM_NCLBUTTONDBLCLK
                ' Default processing runs first, so the system finishes the double-click before
                ' the window is reshaped.
                MyBase.WndProc(m)

                Form_to_Ball()

                Exit Select
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    ''' <summary>
    ''' Only records the minimise; OnPaint rebuilds the menu on the next active paint and clears the
    ''' flag.
    ''' </summary>
    Private Sub MainForm_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If WindowState = FormWindowState.Minimized Then
            FormMiniFlg = True
        End If
    End Sub

    ''' <summary>
    ''' Builds the helper forms, timers and hooks, in this order: the clipboard viewer chain is
    ''' joined and the window procedure replaced only after all timers exist. If the menu file is
    ''' missing, Start_Menu lets the user pick or create one.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ToolTipControl = New ToolTip(components) With {.ShowAlways = True}
            ' Two menu-bar rows plus 2 pixels; with a 24-pixel menu the form is 50 pixels high.
            Height = (MainMenu.Height * 2) + 2

            KFormSize.Width = Size.Width
            KFormSize.Height = Height

            Start_Set(Me, F_Menu)

            Data_Form = New DataForm
            Data_Form.K_Form = Me
            Data_Form.Hide()

            Auto_Write_Form = New Fm_Auto_Write
            Auto_Write_Form.K_Form = Me
            Auto_Write_Form.Hide()

            'アイコン
            PB_Ball.Image = ImageList.Images(CInt(AppControl.BallIcon))
            PB_Ball.Hide()

            ' Manual so that later Location assignments in the ball switches take effect.
            StartPosition = FormStartPosition.Manual

            BallFlg = False
            BallMiniFlg = False
            FormMiniFlg = False

            ChangeTimer = New Timer
            AddHandler ChangeTimer.Tick, AddressOf Form_Change_OnTimer
            ChangeTimer.Enabled = False
            TimerFlg = MenuOperation.OK

            ClipTimer = New Timer
            AddHandler ClipTimer.Tick, AddressOf Clip_Change_OnTimer
            ClipTimer.Interval = AppControl.OnClipTimer
            ClipTimer.Enabled = False

            CapTimer = New Timer
            AddHandler CapTimer.Tick, AddressOf Cap_Change_OnTimer
            CapTimer.Interval = AppControl.FolderCapTimer
            CapTimer.Enabled = False

            ActTimer = New Timer
            AddHandler ActTimer.Tick, AddressOf Form_Activate_OnTimer
            ActTimer.Interval = AppControl.FormActTimer
            ActTimer.Enabled = False

            ' Joining the viewer chain is what makes the system send WM_DRAWCLIPBOARD, which
            ' WindowProc_ClipGet handles.
            P_hwndNextViewer = SetClipboardViewer(CInt(Handle))
            SubClass(CInt(Handle))

            MainMenu.ShowItemToolTips = True

            Text = AppControl.kTra
            TopMost = AppControl.TopMost

            ' Start_Menu ends the application through End_Ope if its folder dialog is cancelled.
            If Not File.Exists(AppControl.UseMenuFile) Then
                MsgBox(MsgTbl.MenuMkSlct)
                Start_Menu()
            End If
            ' Lets code outside this form open the auto-write dialog through the delegate.
            DeleAutoWriteFormShow = AddressOf Auto_Write_Form_Show
        Catch ex As Exception
            MsgBox(ex.Message & " fm_kTra_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Closing the form and the End menu both go through End_Ope with OK, so the menu is saved
    ''' either way.
    ''' </summary>
    Private Sub MainForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        End_Ope(MenuOperation.OK)
    End Sub

    Private Sub End_Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles End_Menu.Click
        End_Ope(MenuOperation.OK)
    End Sub

    ''' <summary>
    ''' Leaves the viewer chain, restores the original window procedure and, only for OK, writes the
    ''' menu back to UseMenuFile. NG (used when Start_Menu is cancelled) skips saving. The End
    ''' statement after the Try runs even when a step fails, so the process always terminates here.
    ''' </summary>
    Private Sub End_Ope(ByVal ope As MenuOperation)
        Try
            ChangeClipboardChain(CInt(Handle), P_hwndNextViewer)
            UnSubClass(CInt(Handle))
            If ope = MenuOperation.OK Then
                Image_File_Ctrl()
                MenuTbl_Clean(FMenu, MenuOperation.Null)
                Menu_File_Write(AppControl.UseMenuFile, MenuOperation.上書き)
            End If
            UnDo_Clear(UnDoInfo)
            ToolTipControl.Dispose()
            Data_Form.Dispose()
            ChangeTimer.Dispose()
            ClipTimer.Dispose()
            CapTimer.Dispose()
            GC.Collect()
        Catch ex As Exception
            MsgBox(ex.Message & " End_Ope")
        End Try
        End
    End Sub

    ''' <summary>
    ''' The context menu opens from F_Menu only while FMenu has no entries beyond index 0, which
    ''' every loop over TMenu here skips.
    ''' </summary>
    Private Sub F_Menu_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles F_Menu.MouseDown

        If FMenu.TMenu Is Nothing Then
            Return
        Else
            If FMenu.TMenu.Count > 1 Then
                Return
            End If
        End If

        Dim p As New Point
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Try
                p.X = e.X
                ' Moves the popup down by one average item height; for a 340-pixel menu with 17
                ' items, 20 pixels below the cursor.
                p.Y = e.Y + ContMenu.Size.Height / ContMenu.Items.Count
                ' Mono opens the drop-down on any button; left open, it covers the dialog chosen next.
                F_Menu.HideDropDown()
                ContMenu.Show(PointToScreen(p))
                ' Runs after Show, so item states are set for this opening.
                Cont_Menu_Ctrl()
            Catch ex As Exception
                MsgBox("起動時ｴﾗｰ")
            End Try
        End If
    End Sub

    ' クリップボード登録状態により、コンテキストメニュー表示
    Friend Sub Cont_Menu_Ctrl()
        Try
            Dim actbl() As String
            Dim cmflg As Boolean = True

            ' TempMenu is used when it holds data, except for a bitmap from a clipboard change,
            ' which is read from the clipboard again. With no TempMenu data, the clipboard is read
            ' directly.
            If AppControl.TempMenu.DataAtbt <= 0 Then
                GetClipData = Get_ClipData()
            Else
                If AppControl.TempMenu.OpeN = MenuOperation.Clip And AppControl.TempMenu.DataAtbt = SvFormat.BMap Then
                    GetClipData = Get_ClipData()
                Else
                    GetClipData = AppControl.TempMenu
                End If
            End If

            ' With nothing to register, cmflg keeps TM_Ent and TM_In disabled, and EntMenuData
            ' keeps its previous value.
            If GetClipData.DataAtbt = SvFormat.Null Then
                cmflg = False
            Else
                Data_Form.EntMenuData = GetClipData
            End If

            ' TM_Level_Ent is offered only when EntMenu_Cnv yields child entries from the data to
            ' register.
            LevelEnt = EntMenu_Cnv(Data_Form.EntMenuData)
            If LevelEnt.TMenu Is Nothing Then
                TM_Level_Ent.Enabled = False
            Else
                TM_Level_Ent.Enabled = True
            End If

            '開始データの項目位置から動作フォーマット分別設定
            actbl = FMenu.Idx.Split(",")
            ' Every item is disabled first, so no state from the previous opening carries over;
            ' the cases below enable only what applies.
            TM_Ent.Enabled = False
            TM_In.Enabled = False
            TM_Updt.Enabled = False
            TM_DMove.Enabled = False
            TM_Nmchg.Enabled = False
            TM_Empty_Entry.Enabled = False
            TM_Empty_Ent.Enabled = False
            TM_Empty_In.Enabled = False
            TM_cpy.Enabled = False
            TM_cut.Enabled = False
            TM_TexEnt.Enabled = False
            TM_TexAlt.Enabled = False
            TM_AutoTarget.Enabled = AppControl.AutoWrite
            TM_PicSave.Enabled = False
            TM_Do_Ope.Enabled = False

            ' A first index of 0 means no entry is selected, so only registering is offered.
            If Integer.Parse(actbl(0)) = 0 Then
                TM_Empty_Ent.Enabled = True
                If GetClipData.DataAtbt > 0 Then
                    TM_Ent.Enabled = True
                End If
            Else
                Dim sctbl() As String = FMenu.Idx.Split(",")
                Dim tmenu() As 設定.Menu = Nothing
                Menu_Tbl_Get(FMenu, sctbl, tmenu)
                Select Case tmenu(0).DataAtbt
                    Case SvFormat.Add
                        ' Within an Add item (more than one index level), entries only allow copy
                        ' and picture saving; the top-level Add item itself can also be cut or
                        ' have data entered into it.
                        If actbl.Length > 1 Then
                            TM_cpy.Enabled = True
                            If Pic_Exist_JG(tmenu(tmenu.Length - 1)) Then
                                TM_PicSave.Enabled = True
                            End If
                        Else
                            TM_Ent.Enabled = cmflg
                            TM_In.Enabled = cmflg
                            TM_cut.Enabled = True
                            TM_cpy.Enabled = True
                        End If
                    Case SvFormat.Auto
                        If actbl.Length > 1 Then
                            TM_cut.Enabled = True
                            TM_cpy.Enabled = True
                            If Tex_Only_JG(tmenu(tmenu.Length - 1)) Then
                                TM_TexAlt.Enabled = True
                            End If
                            If Pic_Exist_JG(tmenu(tmenu.Length - 1)) Then
                                TM_PicSave.Enabled = True
                            End If
                        Else
                            TM_Ent.Enabled = cmflg
                            TM_In.Enabled = cmflg
                            TM_Nmchg.Enabled = True
                            TM_Empty_Ent.Enabled = True
                            TM_Empty_In.Enabled = True
                            TM_cpy.Enabled = True
                            TM_cut.Enabled = True
                            TM_TexEnt.Enabled = True
                        End If
                    Case Else
                        If tmenu(tmenu.Length - 1).DataAtbt = SvFormat.Null Then
                            TM_Empty_Entry.Enabled = True
                        Else
                            TM_cpy.Enabled = True
                        End If
                        ' A Length of 1 or less means the selected entry has no children, so it
                        ' can be overwritten and its text or picture handled.
                        If tmenu(tmenu.Length - 1).TMenu.Length <= 1 Then
                            TM_Updt.Enabled = True
                            If Tex_Only_JG(tmenu(tmenu.Length - 1)) Then
                                TM_TexAlt.Enabled = True
                            End If
                            If Pic_Exist_JG(tmenu(tmenu.Length - 1)) Then
                                TM_PicSave.Enabled = True
                            End If
                        End If
                        TM_Ent.Enabled = cmflg
                        TM_In.Enabled = cmflg
                        TM_DMove.Enabled = True
                        TM_Empty_Ent.Enabled = True
                        TM_Empty_In.Enabled = True
                        TM_cut.Enabled = True
                        TM_Nmchg.Enabled = True
                        TM_TexEnt.Enabled = True
                End Select

                Dim sb As New StringBuilder
                Dim athd() As String = Nothing
                Dim dmef As String = ""
                ' When OpeMode_judge accepts the entry, EntMenuData is cut down to a single text
                ' child carrying the text OpeMode_judge built in sb.
                If OpeMode_judge(tmenu(tmenu.Length - 1), sb, athd, dmef) Then
                    TM_Do_Ope.Enabled = True
                    ReDim Data_Form.EntMenuData.TMenu(0)
                    ' tmp refers to the same array as EntMenuData.TMenu, so filling tmp(0) fills
                    ' the entry stored in EntMenuData.
                    Dim tmp() As 設定.Menu = Data_Form.EntMenuData.TMenu

                    With tmp(0)
                        ReDim .DataTbl(0)
                        ReDim .DtFmTbl(0)
                        .DataTbl(0) = sb.ToString
                        .DtFmTbl(0) = DataFormats.Text
                        .Text = sb.ToString
                        .TipData = .DataTbl(0)
                    End With
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message & " Cont_Menu_Ctrl")
        End Try
    End Sub

    Private Sub Cont_Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TM_Ent.Click, TM_In.Click, TM_Updt.Click, TM_DMove.Click, TM_Nmchg.Click, TM_TexEnt.Click, TM_TexAlt.Click, _
                                                                         TM_Empty_Entry.Click, TM_Empty_Ent.Click, TM_Empty_In.Click, _
                                                                         TM_Level_Ent.Click, _
                                                                         TM_cpy.Click, TM_AutoTarget.Click, TM_PicSave.Click, TM_cut.Click, _
                                                                         TM_Do_Ope.Click

        ' The popup is hidden and TopMost restored before any dialog opens.
        ContMenu_MouseLeave(sender, Nothing)


        Try
            Dim ope As MenuOperation
            Dim ctbl() As 設定.Menu = Nothing
            Dim mctbl() As 設定.Menu
            Dim dtbl(), datbl() As String

            ' Dispatch uses the item's displayed text, so designer Text values must match these
            ' strings. Text that matches nothing leaves ope at its default and falls through to
            ' Case Else, which opens the entry form.
            Select Case sender.ToString
                Case "登録"
                    ope = MenuOperation.登録
                Case "挿入"
                    ope = MenuOperation.挿入

                Case "上書き"
                    ope = MenuOperation.上書き
                Case "下層移動", "名前を変える", "テキスト変更"
                    ReDim ctbl(0)
                    Menu_Tbl_Get(FMenu, FMenu.Idx.Split(","), ctbl)
                    Data_Form.TB_項目.Text = ctbl(ctbl.Length - 1).Text
                    If sender.ToString = "下層移動" Then
                        ope = MenuOperation.下層移動
                    End If
                    If sender.ToString = "名前を変える" Then
                        ope = MenuOperation.名前変更
                    End If
                    If sender.ToString = "テキスト変更" Then
                        ope = MenuOperation.テキスト変更
                        Data_Form.DataTextBox.Text = CStr(ctbl(ctbl.Length - 1).DataTbl(0))
                    End If
                Case "テキスト入力"
                    ope = MenuOperation.テキスト入力
                    Data_Form.DataTextBox.Text = ""

                Case "空項目へ登録"
                    ope = MenuOperation.空項目へ登録

                Case "空項目の登録"
                    ope = MenuOperation.空項目の登録
                Case "空項目の挿入"
                    ope = MenuOperation.空項目の挿入

                Case "階層登録"
                    ope = MenuOperation.階層登録

                Case "切り取り"
                    ope = MenuOperation.切り取り

                Case "コピー"
                    ope = MenuOperation.コピー

                Case MsgTbl.DoMailSend, MsgTbl.DoUrlOpen, MsgTbl.DoFileOpen, MsgTbl.EntClip
                    ope = MenuOperation.動作

                Case "自動貼り付け先設定"
                    ope = MenuOperation.自動貼り付け先設定

                Case "画像をファイルへ保存"
                    ope = MenuOperation.画像データ保存

                Case "クリップボードへ登録"
                    ope = MenuOperation.動作
            End Select

            ' FMenu.OpeN records the chosen operation; FMenu_Tbl_Set calls and the entry dialog
            ' act on it.
            FMenu.OpeN = CInt(ope)
            Select Case ope

                ' The auto-capture position is read before the cut changes the table. An undo
                ' snapshot is taken only if the cut entry is not under that item; Idx "3,2" with
                ' the auto item at 3 records none.
                Case MenuOperation.切り取り
                    dtbl = FMenu.Idx.Split(",")
                    Dim cpos As Integer = CInt(Get_Auto_Clip_Pos(FMenu))
                    FMenu_Tbl_Set(Me, FMenu, Nothing, CType(FMenu.OpeN, MenuOperation), "")
                    Menu_Body_ReWrite(Me)
                    Menu_File_Write(AppControl.UseMenuFile, MenuOperation.上書き)
                    If Integer.Parse(dtbl(0)) <> cpos Then
                        UnDo_Ent(FMenu, UnDoInfo, OperationScope.All)
                    End If

                Case MenuOperation.階層登録
                    Dim i As Integer
                    Dim etmp As Integer

                    etmp = LevelEnt.TMenu.Length
                    ' Index 0 of LevelEnt.TMenu is skipped. Each entry is stored at the current
                    ' FMenu.Idx, and only then does Idx move one place on; starting at "2,3",
                    ' three entries land at 2,3, 2,4 and 2,5.
                    For i = 1 To etmp - 1
                        MenuTbl_Clean_Ope(LevelEnt.TMenu(i), MenuOperation.登録, LevelEnt.TMenu(i).DataAtbt)
                        dtbl = FMenu.Idx.Split(",")
                        Dim iMax As Integer = dtbl.Length
                        Dim T_Idx As New StringBuilder

                        Dim j As Integer
                        ' datbl is the same array as dtbl, so the increment also changes what
                        ' T_Idx is built from. The next entry goes one place further down.
                        ' Example: "2,3" becomes "2,4".
                        datbl = dtbl
                        datbl(iMax - 1) = CStr(CDbl(datbl(iMax - 1)) + 1)
                        For j = 0 To iMax - 1
                            T_Idx.Append(dtbl(j))
                            If j < iMax - 1 Then
                                T_Idx.Append(",")
                            End If
                        Next

                        FMenu_Tbl_Set(Me, FMenu, LevelEnt.TMenu(i), CType(FMenu.OpeN, MenuOperation), LevelEnt.TMenu(i).Text)

                        FMenu.Idx = T_Idx.ToString
                    Next

                    Menu_Body_ReWrite(Me)
                    Menu_File_Write(AppControl.UseMenuFile, MenuOperation.上書き)

                    UnDo_Ent(FMenu, UnDoInfo, OperationScope.All)

                Case MenuOperation.コピー
                    FMenu_Tbl_Set(Me, FMenu, Nothing, CType(FMenu.OpeN, MenuOperation), "")

                ' A blank entry with StSet defaults and the EmptyMenu caption is handed to the
                ' entry dialog.
                Case MenuOperation.空項目の登録, MenuOperation.空項目の挿入
                    Dim EmptyData As New 設定.Menu
                    EmptyData.StSet()
                    EmptyData.Text = MsgTbl.EmptyMenu
                    Data_Form.EntMenuData = EmptyData
                    Ent_Form_Show()
                Case MenuOperation.動作
                    FMenu_Tbl_Set(Me, FMenu, Nothing, CType(FMenu.OpeN, MenuOperation), "")
                    ' ClipGetFlg is NG while this form writes the clipboard, so WindowProc_ClipGet
                    ' does not capture its own write; Ope Menu marks the origin of the write.
                    AppControl.ClipGetFlg = MenuOperation.NG
                    Clipboard.Clear()
                    AppControl.Ope = MenuOperation.Menu
                    Dim d As New DataObject
                    Clipboard_Data_Set(d, AppControl.TempMenu, SvFormat.Text)
                    Clip_Timer_Start()
                    AppControl.ClipGetFlg = MenuOperation.OK
                    GC.Collect()
                    Clip_direct_Write()

                Case MenuOperation.自動貼り付け先設定
                    Auto_Write_Form_Show()

                ' The picture goes to a path based on the top-level item's IMageFile for an Add
                ' item, otherwise on UseMenuFile.
                Case MenuOperation.画像データ保存
                    ReDim mctbl(0)
                    Menu_Tbl_Get(FMenu, FMenu.Idx.Split(","), mctbl)
                    Dim dxtbl() As String = FMenu.Idx.Split(",")
                    Dim picF As String
                    If FMenu.TMenu(Integer.Parse(dxtbl(0))).DataAtbt = SvFormat.Add Then
                        picF = FMenu.TMenu(Integer.Parse(dxtbl(0))).IMageFile
                    Else
                        picF = AppControl.UseMenuFile
                    End If
                    Save_Pic_to_File(mctbl(mctbl.Length - 1), picF)

                ' 登録, 挿入, 上書き, 下層移動, 名前変更, テキスト変更, テキスト入力 and 空項目へ登録 all open the entry dialog
                ' here, which reads FMenu.OpeN.
                Case Else
                    Ent_Form_Show()

            End Select

        Catch ex As Exception
            MsgBox(ex.Message & " Cont_Menu_Click")
        End Try
    End Sub

    Private Sub ContMenu_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles ContMenu.MouseLeave
        TopMost = AppControl.TopMost
        ContMenu.AutoClose = True
        ContMenu.Hide()
    End Sub

    ''' <summary>
    ''' Centres the dialog on the cursor; cursor (800,600) and a 400x300 dialog place it at
    ''' (600,450). ActTimer starts before the blocking ShowDialog so its tick runs inside the
    ''' dialog's message loop and focuses the text box.
    ''' </summary>
    Private Sub Ent_Form_Show()
        Try
            Data_Form.StartPosition = FormStartPosition.Manual
            Dim p As Point = MousePosition
            p.X = p.X - Data_Form.Size.Width / 2
            p.Y = p.Y - Data_Form.Size.Height / 2
            Data_Form.Location = p
            Data_Form.ShowForm()
            ActTimer.Enabled = True
            ActTimer.Start()
            Data_Form.ShowDialog()
            ' Mono enables the forms behind a modal dialog again only when it is closed, not hidden or disposed.
            Enabled = True
        Catch ex As Exception
            MsgBox(ex.Message & " Ent_Form_Show")
        End Try

    End Sub

    Private Sub Auto_Write_Form_Show()
        Try
            Auto_Write_Form.StartPosition = FormStartPosition.Manual
            Dim p As Point = MousePosition
            p.X = p.X - Auto_Write_Form.Size.Width / 2
            p.Y = p.Y - Auto_Write_Form.Size.Height / 2
            Auto_Write_Form.Location = p
            ' The dialog is shown only when the form's own preparation returns True.
            If Auto_Write_Form.Auto_Write_Form_Show Then
                Auto_Write_Form.ShowDialog()
                ' Mono enables the forms behind a modal dialog again only when it is closed, not hidden or disposed.
                Enabled = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " Auto_Write_Form_Show")
        End Try
    End Sub

    ''' <summary>
    ''' One-shot: selects the whole of TB_項目 so typing replaces it.
    ''' </summary>
    Private Sub Form_Activate_OnTimer(ByVal myObject As [Object], ByVal myEventArgs As EventArgs)
        ActTimer.Stop()
        ActTimer.Enabled = False
        Data_Form.TB_項目.Select()
        Data_Form.TB_項目.SelectAll()
        Data_Form.Activate()
    End Sub

    Private Sub F_Menu_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles F_Menu.DropDownOpening
        Try
            ' Undo needs UnDoInfo.Idx of at least 1; redo needs Idx at most ExistNo − 2. With
            ' ExistNo 5, Idx 3 enables redo and Idx 4 disables it.
            If UnDoInfo.Idx < 1 Then
                UnDo_Menu.Enabled = False
            Else
                UnDo_Menu.Enabled = True
            End If

            If UnDoInfo.Idx > UnDoInfo.ExistNo - 2 Then
                ReDo_Menu.Enabled = False
            Else
                ReDo_Menu.Enabled = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " F_Menu_DropDownOpening")
        End Try
    End Sub

    ''' <summary>
    ''' Removes MainMenu items TMenu.Length − 1 down to 1, keeping item 0. Going downward keeps the
    ''' remaining indexes valid. The count comes from the current FMenu, so this must run before
    ''' FMenu is replaced.
    ''' </summary>
    Private Sub Menu_Clear()
        Try
            For i As Integer = FMenu.TMenu.Length - 1 To 1 Step -1
                MainMenu.Items.RemoveAt(i)
            Next
        Catch ex As Exception
            MsgBox(ex.Message & " Menu_Clear")
        End Try
    End Sub

    Private Sub Open_Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Open_Menu.Click
        ' Started before the dialog because ShowDialog blocks; the tick retitles the dialog once
        ' it is active.
        CapTimer.Enabled = True
        CapTimer.Start()
        If AppControl.UseMenuFile = "" Then
            FB_Dialog.Description = MsgTbl.FDlgUse
        Else
            FB_Dialog.Description = MsgTbl.FDlgUse & vbCrLf & vbCrLf & _
                                    "使用中　：　" & UseMenu_Get()
        End If

        FB_Dialog.ShowNewFolderButton = False
        Select Case FB_Dialog.ShowDialog
            Case Windows.Forms.DialogResult.OK
                Dim dir As New IO.DirectoryInfo(FB_Dialog.SelectedPath)
                Dim fis() As IO.FileInfo
                Dim targetPath As String = "*." & AppControl.Menuatbt
                ' Only the first matching file in the folder is used.
                fis = dir.GetFiles(targetPath)

                If fis.Length = 0 Then
                    MsgBox(MsgTbl.NonFile)
                Else
                    ' Image_File_Ctrl runs on the old menu before it is cleared and on the new one
                    ' after reading; the undo history restarts from the loaded menu.
                    Image_File_Ctrl()
                    Menu_Clear()
                    Menu_File_Read(Me, fis(0).FullName)
                    Image_File_Ctrl()
                    UnDo_Clear(UnDoInfo)
                    UnDo_Ent(FMenu, UnDoInfo, OperationScope.Top)
                End If

            Case Windows.Forms.DialogResult.Cancel
                Exit Sub
        End Select
    End Sub

    Private Sub Save_Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Save_Menu.Click
        ' A Length of 1 or less means only the reserved index 0 exists, so there is nothing to
        ' save.
        If FMenu.TMenu.Length <= 1 Then
            ToolTipControl.Show(MsgTbl.MNull, Me, AppControl.TTipPos, AppControl.TTipTime)
            Exit Sub
        End If

        Dim GetM As Windows.Forms.DialogResult
        Dim sb As StringBuilder
        Dim fname As String

        CapTimer.Enabled = True
        CapTimer.Start()
        FB_Dialog.Description = MsgTbl.FDlgSve & vbCrLf & vbCrLf & _
                                "使用中　：　" & UseMenu_Get()
        FB_Dialog.ShowNewFolderButton = True
        GetM = FB_Dialog.ShowDialog

        Select Case GetM
            Case Windows.Forms.DialogResult.OK
                sb = New StringBuilder
                sb.Append(FB_Dialog.SelectedPath)

                ' The file takes the selected folder's name; "D:\memo\work" gives
                ' "D:\memo\work\work." followed by Menuatbt. Both separators are split on.
                Dim psT() As String = sb.ToString.Split("\"c, "/"c)
                fname = psT(psT.Length - 1)
                sb.Append("\" & fname & "." & AppControl.Menuatbt)

                Menu_File_Write(sb.ToString, MenuOperation.登録)

                ' When Image_File_Ctrl returns True, the menu in use is written again as well.
                If Image_File_Ctrl() Then
                    Menu_File_Write(AppControl.UseMenuFile, MenuOperation.上書き)
                End If

            Case Windows.Forms.DialogResult.Cancel
                Exit Sub
        End Select
    End Sub

    Private Sub Cap_Change_OnTimer(ByVal myObject As [Object], ByVal myEventArgs As EventArgs)
        CapTimer.Stop()
        CapTimer.Enabled = False

        ' GetActiveWindow returns the folder dialog opened just before, so its caption becomes
        ' FDlgCap.
        SetWindowText(CInt(GetActiveWindow), MsgTbl.FDlgCap)
    End Sub

    Private Sub Add_Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Add_Menu.Click
        Try
            CapTimer.Enabled = True
            CapTimer.Start()
            FB_Dialog.Description = MsgTbl.FDlgAdd & vbCrLf & vbCrLf & Get_AddMenu_File()
            FB_Dialog.ShowNewFolderButton = False
            Select Case FB_Dialog.ShowDialog
                Case Windows.Forms.DialogResult.OK
                    Dim dir As New IO.DirectoryInfo(FB_Dialog.SelectedPath)
                    Dim fis() As IO.FileInfo
                    Dim targetPath As String = "*." & AppControl.Menuatbt
                    fis = dir.GetFiles(targetPath)

                    If fis.Length = 0 Then
                        MsgBox(MsgTbl.NonFile)
                        Exit Sub
                    End If

                    ' Full paths are compared so a relative UseMenuFile still matches; the menu in
                    ' use cannot be added to itself.
                    If fis(0).FullName = IO.Path.GetFullPath(AppControl.UseMenuFile) Then
                        MsgBox(MsgTbl.MenuUsing)
                        Exit Sub
                    End If

                    Add_Menu_File_Read(Me, fis(0).FullName, FMenu)

                    UnDo_Ent(FMenu, UnDoInfo, OperationScope.All)

                Case Windows.Forms.DialogResult.Cancel
                    Exit Sub
            End Select
        Catch ex As Exception
            MsgBox(ex.Message & " Add_Menu_Click")
        End Try
    End Sub

    Private Sub New_Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles New_Menu.Click
        Try
            Dim GetM As Windows.Forms.DialogResult
            Dim sb As StringBuilder
            Dim fname As String
            Dim dir As DirectoryInfo
            Dim fis() As FileInfo
            Dim targetPath As String
            CapTimer.Enabled = True
            CapTimer.Start()
            FB_Dialog.Description = MsgTbl.FDlgMke & vbCrLf & vbCrLf & _
                                    "使用中　：　" & UseMenu_Get()
            FB_Dialog.ShowNewFolderButton = True
            GetM = FB_Dialog.ShowDialog
            Select Case GetM
                Case Windows.Forms.DialogResult.OK
                    dir = New IO.DirectoryInfo(FB_Dialog.SelectedPath)
                    targetPath = "*." & AppControl.Menuatbt
                    fis = dir.GetFiles(targetPath)
                    ' An existing menu file in the folder needs confirmation before a new menu is
                    ' written there.
                    If fis.Length > 0 Then
                        If MsgBox(MsgTbl.MenuClear, MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                            Exit Sub
                        End If
                    End If
                    sb = New StringBuilder
                    sb.Append(FB_Dialog.SelectedPath)

                    Dim psT() As String = sb.ToString.Split("\"c, "/"c)
                    fname = psT(psT.Length - 1)
                    sb.Append("\" & fname & "." & AppControl.Menuatbt)

                    ' The form stays disabled while the old items are removed and FMenu and the
                    ' undo history are reset.
                    Me.Enabled = False
                    Menu_Clear()
                    FMenu = New 設定.Menu
                    FMenu.StSet()
                    UnDo_Clear(UnDoInfo)
                    UnDo_Ent(FMenu, UnDoInfo, OperationScope.Top)
                    Me.Enabled = True

                    Menu_Body_ReWrite(Me)

                    Menu_File_Write(sb.ToString, MenuOperation.NewMenu)

                Case Windows.Forms.DialogResult.Cancel
                    Exit Sub
            End Select
        Catch ex As Exception
            MsgBox(ex.Message & " New_Menu_Click")
        End Try
    End Sub

    Private Sub Menuinfo_Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Menuinfo_Menu.Click
        Dim fi As New System.IO.FileInfo(AppControl.UseMenuFile)

        ' Math.Round rounds halves to even, so 2048 bytes gives 2.5 and shows 2, while 1500 bytes
        ' gives about 1.96 and shows 2.
        Dim Kb As String = System.Math.Round((fi.Length / 1024) + 0.5).ToString("#,##0")
        MsgBox("使用中ﾒﾆｭｰ情報" & vbCrLf & _
               vbCrLf & " ﾌｫﾙﾀﾞｰ  :  " & Dir_Name_Get(AppControl.UseMenuFile, Folder.Menu) & _
               vbCrLf & " ﾌｧｲﾙ     :  " & Dir_Name_Get(AppControl.UseMenuFile, Folder.FName) & " (" & Kb & "KB)")
    End Sub

    ''' <summary>
    ''' Runs on first start or when the menu file is missing. It reads an existing menu in the
    ''' chosen folder or creates one named after the folder; cancelling ends the app through End_Ope
    ''' with NG.
    ''' </summary>
    Private Sub Start_Menu()
        Try
            Dim GetM As Windows.Forms.DialogResult
            Dim sb As StringBuilder
            Dim fname As String
            Dim dir As DirectoryInfo
            Dim fis() As FileInfo
            Dim targetPath As String
            Dim bdef As Boolean

            CapTimer.Enabled = True
            CapTimer.Start()
            FB_Dialog.Description = MsgTbl.FDlgMke
            FB_Dialog.ShowNewFolderButton = True
            GetM = FB_Dialog.ShowDialog

            Select Case GetM
                Case Windows.Forms.DialogResult.OK
                    bdef = True
                    ' bdef is True only when no menu file was set before.
                    If AppControl.UseMenuFile <> "" Then
                        bdef = False
                    End If
                    dir = New IO.DirectoryInfo(FB_Dialog.SelectedPath)
                    targetPath = "*." & AppControl.Menuatbt
                    fis = dir.GetFiles(targetPath)

                    If fis.Length > 0 Then
                        MsgBox(MsgTbl.ExistMenuUse)
                        Image_File_Ctrl()
                        Menu_Clear()
                        Menu_File_Read(Me, fis(0).FullName)
                        Image_File_Ctrl()
                    Else
                        sb = New StringBuilder
                        sb.Append(FB_Dialog.SelectedPath)

                        Dim psT() As String = sb.ToString.Split("\"c, "/"c)
                        fname = psT(psT.Length - 1)
                        sb.Append("\" & fname & "." & AppControl.Menuatbt)

                        FMenu = New 設定.Menu
                        FMenu.StSet()
                        Menu_File_Write(sb.ToString, MenuOperation.NewMenu)
                    End If

                    ' One ball round trip stores FormBoundsSize and FormStyle and ends in
                    ' Menu_Body_ReWrite, so the window is ready for later switches.
                    If bdef Then
                        Form_to_Ball()

                        Ball_to_Form()
                        MsgBox(MsgTbl.StartMsg)
                    Else
                        UnDo_Clear(UnDoInfo)
                        UnDo_Ent(FMenu, UnDoInfo, OperationScope.Top)
                    End If

                Case Else
                    End_Ope(MenuOperation.NG)
            End Select
        Catch ex As Exception
            MsgBox(ex.Message & " New_Menu_Click")
        End Try
    End Sub

    Private Sub UnDo_Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnDo_Menu.Click
        Try
            ' The returned snapshot replaces FMenu, and the menu bar is rebuilt from it.
            FMenu = UnDo_ReDo_Get(OperationScope.UnDo, FMenu, UnDoInfo)
            Menu_Body_ReWrite(Me)
        Catch ex As Exception
            MsgBox(ex.Message & " UnDo_Menu_Click")
        End Try
    End Sub

    Private Sub ReDo_Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReDo_Menu.Click
        Try
            FMenu = UnDo_ReDo_Get(OperationScope.ReDo, FMenu, UnDoInfo)
            Menu_Body_ReWrite(Me)
        Catch ex As Exception
            MsgBox(ex.Message & " ReDo_Menu_Click")
        End Try
    End Sub

    Private Sub Set_Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Set_Menu.Click
        Dim K_Set As New SettingsForm
        K_Set.K_Form = Me
        ' Appends the limit and a closing bracket to the checkbox label; an AutoClipMax of 50
        ' makes the label end in "50)".
        With K_Set.CB_自動保存
            .Text = .Text & AppControl.AutoClipMax.ToString & ")"
        End With

        '設定中はクリップボード遮断
        If AppControl.TopMost Then
            TopMost = False
        End If
        Me.Enabled = False
        ' Capture is blocked while settings are open, and TopMost is turned off so the dialog is
        ' not covered; both are restored after it closes.
        AppControl.ClipGetFlg = MenuOperation.NG

        K_Set.StartPosition = FormStartPosition.Manual
        K_Set.Location = Location
        K_Set.TopMost = True
        K_Set.ShowDialog()

        AppControl.ClipGetFlg = MenuOperation.OK
        Me.Enabled = True
        TopMost = AppControl.TopMost
    End Sub

    Private Sub Ver_Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ver_Menu.Click
        Dim K_Set As New VersionInfoForm
        K_Set.Text = AppControl.kTra
        K_Set.TopMost = True
        K_Set.ShowDialog()
        ' Mono enables the forms behind a modal dialog again only when it is closed, not hidden or disposed.
        Enabled = True
        TopMost = AppControl.TopMost
    End Sub

    Private Sub Help_Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Help_Menu.Click
        Try
            ' Failures to open the help page are ignored.
            ShellExecute(HelpOnline)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves the window size and border style, hides the menu, shrinks the form to BallSize and
    ''' clips it to an ellipse. The location comes from P_IN_Area, which gets the primary screen
    ''' size, the old window centre and BallSize.X. Input is disabled throughout.
    ''' </summary>
    Private Sub Form_to_Ball()
        If BallFlg Then
            Exit Sub
        End If
        Me.Enabled = False

        Try
            BallFlg = True
            PB_Ball.Image = ImageList.Images(CInt(AppControl.BallIcon))

            WorkScreenHeight = Screen.GetWorkingArea(Me).Height

            FormBoundsSize = Me.Bounds.Size

            Dim rgn As Integer = CreateEllipticRgn(0, 0, AppControl.BallSize.X, AppControl.BallSize.Y)
            FormStyle = CInt(FormBorderStyle)
            FormBorderStyle = Windows.Forms.FormBorderStyle.None

            MainMenu.Hide()

            Size = CType(AppControl.BallSize, Size)
            PB_Ball.Location = Me.PointToClient(Location)
            PB_Ball.Show()

            Dim mctr As Point = Location
            ' A window at (100,100) sized 300x60 has its centre at (250,130).
            mctr.X += FormBoundsSize.Width / 2
            mctr.Y += FormBoundsSize.Height / 2
            Dim scb = New Point
            scb.X = Screen.PrimaryScreen.Bounds.Width
            scb.Y = Screen.PrimaryScreen.Bounds.Height
            Location = P_IN_Area(scb, mctr, AppControl.BallSize.X)

            Dim ret As Integer = SetWindowRgn(CInt(Handle), rgn, True)
            ' On success the system owns the region; only when SetWindowRgn fails is the region
            ' deleted here.
            If ret = 0 Then ret = DeleteObject(rgn)
        Catch ex As Exception
            MsgBox(ex.Message & " Form_to_Ball")
        End Try
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Reverses Form_to_Ball: moves back by half the saved size, restores the border style, menu,
    ''' size and a rectangular region, then rebuilds the menu. A ball at (250,130) with a saved
    ''' 300x60 size reopens at (100,100).
    ''' </summary>
    Private Sub Ball_to_Form()
        Me.Enabled = False
        If Not BallFlg Then
            Me.Enabled = True
            Exit Sub
        End If

        BallFlg = False
        Try
            Dim mp As Point = Location
            mp.X = mp.X - (FormBoundsSize.Width / 2)
            mp.Y = mp.Y - (FormBoundsSize.Height / 2)
            Location = mp

            PB_Ball.Hide()

            FormBorderStyle = CType(FormStyle, Windows.Forms.FormBorderStyle)
            MainMenu.Show()

            Size = FormBoundsSize

            Dim rgn As Integer = CreateRectRgn(0, 0, FormBoundsSize.Width, FormBoundsSize.Height)
            Dim ret As Integer = SetWindowRgn(CInt(Handle), rgn, True)
            If ret = 0 Then ret = DeleteObject(rgn)
            Menu_Body_ReWrite(Me)
        Catch ex As Exception
            MsgBox(ex.Message & " Ball_to_Form")
        End Try
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' BallMiniFlg tells OnPaint to restore the full window when the app is next active.
    ''' </summary>
    Private Sub PB_Ball_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Ball.MouseDoubleClick
        Me.WindowState = FormWindowState.Minimized
        BallMiniFlg = True
    End Sub

    Private Sub PB_Ball_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If (e.Button And Windows.Forms.MouseButtons.Left) = Windows.Forms.MouseButtons.Left Then
            mousePoint = e.Location
        End If
    End Sub

    ''' <summary>
    ''' The form moves by the cursor's offset from the press point; pressed at (10,10) and now at
    ''' (15,12), it moves by (5,2). Because the form follows, the offset shrinks back each time.
    ''' </summary>
    Private Sub PB_Ball_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Ball.MouseMove
        Try
            If (e.Button And Windows.Forms.MouseButtons.Left) = _
               Windows.Forms.MouseButtons.Left Then
                Me.Location += CType(e.Location - CType(mousePoint, Size), Size)
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " PB_Ball_MouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' The menu bar changes colour, or the ball changes icon; Refresh repaints at once because the
    ''' capture continues on the same thread.
    ''' </summary>
    Private Sub Clip_Color_Chg()
        If Not BallFlg Then
            MainMenu.BackColor = ClipColorControl.ClipGet
        Else
            PB_Ball.Image = ImageList.Images(CInt(AppControl.BallGetIcon))
        End If
        Refresh()
    End Sub

    Private Sub Clip_Color_Bak()
        MainMenu.BackColor = ClipColorControl.Main
        If BallFlg Then
            PB_Ball.Image = ImageList.Images(CInt(AppControl.BallIcon))
        End If
        Refresh()
    End Sub

    ''' <summary>
    ''' The colour change ends when ClipTimer ticks after OnClipTimer milliseconds.
    ''' </summary>
    Friend Sub Clip_Timer_Start()
        Try
            Clip_Color_Chg()
            ClipTimer.Enabled = True
            ClipTimer.Start()
        Catch ex As Exception
            MsgBox(ex.Message & " Clip_Timer_Start")
        End Try
    End Sub

    Private Sub Clip_Change_OnTimer(ByVal myObject As [Object], ByVal myEventArgs As EventArgs)
        Try
            Clip_Color_Bak()
            ClipTimer.Stop()
            ClipTimer.Enabled = False
        Catch ex As Exception
            MsgBox(ex.Message & " Clip_Change_OnTimer")
        End Try
    End Sub

    ''' <summary>
    ''' Replacement window procedure. Every message ends at EndW and is passed to the previous
    ''' procedure. Only WM_DRAWCLIPBOARD from a foreground window of another process is processed,
    ''' guarded by ClipChkFlg against re-entry and ClipDoingFlg against overlap. A GoTo EndW taken
    ''' while ClipChkFlg is already set leaves both flags for the outer call to clear.
    ''' </summary>
    Public Function WindowProc_ClipGet(ByVal hwnd As Integer, ByVal uMsg As Integer, _
             ByVal wParam As Integer, ByVal lParam As Integer) As Integer

        'イベント処理
        Try
            'クリップボード取得禁止中の場合
            If AppControl.ClipGetFlg = MenuOperation.NG Then
                GoTo EndW
            End If

            '重複呼び出し防止
            If AppControl.ClipChkFlg Then
                GoTo EndW
            Else
                AppControl.ClipChkFlg = True

                Select Case uMsg
                    Case WM_DRAWCLIPBOARD
                        Dim PID As Integer
                        'アクティブウインドウがﾒｲﾝﾌｫｰﾑなら、クリップボード処理なし
                        Dim ForegroundHwnd As IntPtr
                        ' Changes made while this form is in the foreground are not captured.
                        If Handle = GetForegroundWindow Then
                            GoTo EndX
                        End If
                        ForegroundHwnd = GetForegroundWindow

                        'イベントが発生したここのプロセスIDを取得し、それからプロセスのインスタンスを取得
                        'イベントが連続して多重発生する場合があり、その確認も含めて取得する
                        GetWindowThreadProcessId(ForegroundHwnd, PID)
                        ' GetProcessById throws when no process has that id; the Catch then clears
                        ' the flags as usual.
                        Using p As Process = Process.GetProcessById(PID)

                            '発生ﾌﾟﾛｾｽが存在しない場合、クリップボード処理なし
                            If p.HasExited Then
                                GoTo EndX
                            End If

                            'アクティブウインドウが自プロセスなら、クリップボード処理なし
                            Using p2 As Process = Process.GetCurrentProcess
                                If p.Id = p2.Id Then
                                    GoTo EndX
                                End If
                            End Using
                        End Using

                        ' Checked again because the flag can change between the first test and
                        ' this point.
                        If AppControl.ClipGetFlg = MenuOperation.NG Then
                            Exit Select
                        End If
                        'クリップボード処理中なら、クリップボード処理なし
                        If AppControl.ClipDoingFlg Then
                            GoTo EndX
                        End If
                        AppControl.ClipDoingFlg = True

                        'クリップボードﾃﾞｰﾀ取得
                        'ﾃｷｽﾄで取得した場合は、そのまま通常処理
                        Dim SaveO As MenuOperation = MenuOperation.Clip
                        ' Ope Clip marks a read caused by a clipboard change. It is set to Clip
                        ' again when the clipboard holds no readable text.
                        AppControl.Ope = MenuOperation.Clip
                        Dim GetData As 設定.Menu = Get_ClipData()

                        ' When Get_ClipData yields no text, Ope is reset and nothing is stored.
                        If GetData.Text = Nothing Then
                            AppControl.Ope = SaveO
                            Exit Select
                        End If

                        ' TempMenu keeps the latest copy even when AutoClip is off or the copy is
                        ' a duplicate, so the context menu can still offer it. With OpeN set to
                        ' Clip, Cont_Menu_Ctrl reads bitmaps from the clipboard again instead of
                        ' using this copy.
                        AppControl.TempMenu = GetData
                        AppControl.TempMenu.OpeN = MenuOperation.Clip

                        '自動取得未選択ならクリップボード処理終了
                        If Not AppControl.AutoClip Then
                            GoTo EndX
                        End If

                        '重複取得防止判定
                        If Not AppControl.WEntChk Then
                            If W_Ent_Chk(GetData, OperationScope.Top) Then
                                GoTo EndX
                            End If
                        Else
                            If W_Ent_Chk(GetData, OperationScope.All) Then
                                GoTo EndX
                            End If
                        End If

                        ' Data with no usable format stays in TempMenu but is not added to the
                        ' menu.
                        If GetData.DataAtbt = SvFormat.Null Then
                            Exit Select
                        End If

                        'クリップボード登録中は画面色を変更
                        Clip_Color_Chg()

                        '自動保存を実行
                        'ﾒﾆｭｰが０や規定数を超えている場合の取得処理
                        Dim oldIdx As String
                        Dim delentm, mvitem As 設定.Menu
                        Dim ii As Integer

                        ' Get_Auto_Clip_Pos returns the top-level index of the auto-capture item;
                        ' "0" means there is none, so one is created at Move_Auto_Clip_Pos and the
                        ' index read again.
                        FMenu.Idx = Get_Auto_Clip_Pos(FMenu)

                        If FMenu.Idx = "0" Then
                            mvitem = Nothing

                            ' Assigning Nothing resets the structure to defaults before the three
                            ' fields are set.
                            mvitem.ID = 1
                            mvitem.Text = MsgTbl.Auto
                            mvitem.DataAtbt = SvFormat.Auto

                            FMenu.Idx = Move_Auto_Clip_Pos(FMenu)

                            FMenu_Tbl_Set(Me, FMenu, mvitem, MenuOperation.登録, MsgTbl.Auto)

                            FMenu.Idx = Get_Auto_Clip_Pos(FMenu)
                        End If

                        ' Children are counted as Length − 1 because index 0 is reserved. With
                        ' AutoClipNo 10 and 11 children, entries 11 and 10 are deleted, and the
                        ' insert below brings the count back to 10. Deleting from the top keeps
                        ' the lower indexes in place.
                        If FMenu.TMenu(Integer.Parse(FMenu.Idx)).TMenu.Length - 1 >= AppControl.AutoClipNo Then
                            'ﾒﾆｭｰ数を規定数までに下げる
                            oldIdx = FMenu.Idx
                            For ii = FMenu.TMenu(Integer.Parse(FMenu.Idx)).TMenu.Length - 1 To _
                                    AppControl.AutoClipNo Step -1
                                '削除する列位置(カレント位置がズレている場合、削除でき
                                'ないので位置設定）
                                FMenu.Idx = oldIdx & "," & ii.ToString

                                FMenu_Tbl_Set(Me, FMenu, delentm, MenuOperation.削除, "")
                            Next
                            FMenu.Idx = oldIdx
                        End If

                        '新規登録項目設定
                        FMenu.Idx = FMenu.Idx & ",1"
                        SetFId = FMenu.Idx
                        FMenu_Tbl_Set(Me, FMenu, GetData, MenuOperation.挿入, GetData.Text)

                        ' The ball or a minimised window skips the rebuild; Ball_to_Form and
                        ' OnPaint rebuild the menu later.
                        If Not BallFlg And WindowState <> FormWindowState.Minimized Then
                            Menu_Body_ReWrite(Me)
                        End If

                        ' The menu file is saved after every capture.
                        Menu_File_Write(AppControl.UseMenuFile, MenuOperation.上書き)

                        '画面色を戻す
                        Clip_Color_Bak()

                    Case Else
                End Select
            End If
' Normal exit from a processed message clears both flags so the next change is handled.
EndX:
            AppControl.ClipChkFlg = False
            AppControl.ClipDoingFlg = False
        Catch ex As Exception
            ' A failed capture clears the flags too, so the next copy is taken.
            AppControl.ClipChkFlg = False
            AppControl.ClipDoingFlg = False
        End Try

EndW:
        ' Every message, captured or not, goes on to the window procedure that SubClass replaced.
        Return CallWindowProc(P_hwndNext, hwnd, uMsg, wParam, lParam)

    End Function

    Public Sub SubClass(ByVal hwnd As Integer)
        Try
            ' SetWindowLong returns the previous procedure; WindowProc_ClipGet forwards to it and
            ' UnSubClass restores it.
            P_hwndNext = SetWindowLong(hwnd, GWL_WNDPROC, ClipGetDelegate)
        Catch ex As Exception
            MsgBox(ex.Message & " SubClass")
        End Try
    End Sub

    Public Sub UnSubClass(ByVal hwnd As Integer)
        Try
            ' P_hwndNext is zeroed after restoring, so a second call does nothing.
            If P_hwndNext <> 0 Then
                Dim ret As Integer = SetWindowLong(hwnd, GWL_WNDPROC, P_hwndNext)
                P_hwndNext = 0
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " UnSubClass")
        End Try
    End Sub
End Class
