''' <summary>
''' Start: the settings keep the menu file in use, the next start opens the bar with that menu.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub First_Start_Asks_For_The_Menu_Folder_And_Makes_The_Menu_There()
        ' Bar.Run wraps every test in this class, and the bar is only shown inside the lambda it
        ' is given.
        Bar.Run(Sub()
                    ' A fresh GUID folder per run means the existence checks below cannot pass on
                    ' files left by an earlier run.
                    Dim folder As String = Path.Combine(Path.GetTempPath, "ktra-" & Guid.NewGuid.ToString("N"), "k", "menu1")
                    Directory.CreateDirectory(folder)
                    ' An empty settings string is what makes this a first start: the bar then asks
                    ' for a folder (MenuMkSlct) and afterwards shows StartMsg, exactly two
                    ' messages.
                    My.Settings.kTraCtrl = ""
                    Dim form As New MainForm
                    ' The folder answer is arranged before Show, because the question comes up
                    ' while the form is being shown.
                    Choose_Folder(form, folder)
                    form.Show()
                    Try
                        Assert.True(Wait_Until(Function() Messages.Count = 2))
                        Assert.Equal({MsgTbl.MenuMkSlct, MsgTbl.StartMsg}, Messages)
                        Assert.True(IO.File.Exists(folder & "/menu1.pkTr"))
                        Assert.True(Directory.Exists(folder & "/Image"))
                        ' File.Exists accepted the forward-slash form above, but the kept path
                        ' uses a backslash, so the string comparison needs that exact spelling.
                        Assert.Equal(folder & "\menu1.pkTr", AppControl.UseMenuFile)
                        Assert.True(form.MainMenu.Visible)
                    Finally
                        ' Closing in Finally ensures no first bar is still open when the second
                        ' start runs, even after a failed assertion.
                        Close_Bar(form)
                    End Try

                    ' Cleared so the empty check below sees only what the second start says; a
                    ' repeated folder question would show up there.
                    Messages.Clear()
                    With_Bar(Sub(again)
                                 Assert.Equal(folder & "\menu1.pkTr", AppControl.UseMenuFile)
                                 Assert.Empty(Messages)
                             End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Next_Start_Opens_The_Menu_File_Kept_In_The_Settings()
        Bar.Run(Sub()
                    ' Two top-level entries, the second a folder holding one text entry.
                    Dim file As String = New_Menu(Text_Entry("first"), Folder_Entry("folder", Text_Entry("inner")))
                    Assert.True(IO.File.Exists(file))
                    Assert.True(Directory.Exists(Path.GetDirectoryName(file) & "/Image"))
                    ' The settings string begins with the menu path followed by a comma, so the
                    ' path is its first field.
                    Assert.StartsWith(file & ",", My.Settings.kTraCtrl)
                    ' Both in-memory copies are dropped so the next bar can only find the menu
                    ' through My.Settings.kTraCtrl.
                    AppControl.UseMenuFile = ""
                    FMenu = Nothing

                    With_Bar(Sub(form)
                        Assert.Equal("けっとら", form.Text)
                        ' The fixed ファイル item comes first, then the saved entries in their saved
                        ' order.
                        Assert.Equal({"ファイル", "first", "folder"}, form.MainMenu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray)
                        Assert.Equal("inner", Item(form, 2, 1).Text)
                        ' Placement Main shows no item was pushed into the overflow.
                        Assert.True(form.MainMenu.Items.Cast(Of ToolStripItem).All(Function(i) i.Placement = ToolStripItemPlacement.Main))
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Settings_Of_Another_Shape_Give_The_Defaults()
        Bar.Run(Sub()
                    ' Three fields is not the shape Ctrl_File_Read accepts, so it falls back to
                    ' defaults.
                    My.Settings.kTraCtrl = "/x/y.pkTr,0,3"
                    ' These non-default values prove the read overwrites them rather than leaving
                    ' them as they were.
                    AppControl.AutoClipNo = 3
                    AppControl.UseMenuFile = "kept"
                    Ctrl_File_Read()
                    Assert.Equal(10, AppControl.AutoClipNo)
                    Assert.Equal("", AppControl.UseMenuFile)
                    Assert.Equal(BallColor.Green, AppControl.BallIcon)

                    ' A menu path with commas and a comma as joining symbol come back as written.
                    AppControl.UseMenuFile = "/x/a,1,2,b/y.pkTr"
                    AppControl.LVEntChr = ","
                    AppControl.AutoClipNo = 7
                    ' A write followed by a read must split the string back correctly, even with
                    ' commas inside the path and a comma as LVEntChr.
                    Ctrl_File_Write(AppControl)
                    AppControl.FileDataSet()
                    Ctrl_File_Read()
                    Assert.Equal("/x/a,1,2,b/y.pkTr", AppControl.UseMenuFile)
                    Assert.Equal(",", AppControl.LVEntChr)
                    Assert.Equal(7, AppControl.AutoClipNo)
                    AppControl.FileDataSet()
                End Sub)
    End Sub

    <Fact>
    Public Sub Settings_Refuse_A_Count_Above_The_Auto_Folder_Maximum()
        Bar.Run(Sub()
                    New_Menu()
                    With_Bar(Sub(form)
                        ' -1 marks that the dialog handler has not run yet; Wait_Until polls until
                        ' it changes.
                        Dim saved As Integer = -1
                        ' Registered before the clicks, since the settings dialog is expected to
                        ' block until closed.
                        On_Dialog(Sub(f)
                                      Dim settings As SettingsForm = CType(f, SettingsForm)
                                      ' One over AutoClipMax, the smallest value that must be
                                      ' refused.
                                      settings.TB_取得数.Text = (AppControl.AutoClipMax + 1).ToString
                                      settings.Bt_設定.PerformClick()
                                      saved = AppControl.AutoClipNo
                                      ' Bt_設定 may already have closed the form; 中止 is only clicked
                                      ' if it is still open.
                                      If Not settings.IsDisposed Then settings.Bt_中止.PerformClick()
                                  End Sub)
                        Click(form.F_Menu)
                        Click(form.Set_Menu)
                        Assert.True(Wait_Until(Function() saved <> -1))
                        ' The refused input leaves the count at its default of 10.
                        Assert.Equal(10, saved)
                        ' 中止 takes the focus from the box, which says it once more.
                        Assert.Equal({MsgTbl.InputMaxError}, Messages.Distinct)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Text_Operations_Reach_The_Entry_Form_Under_Both_Names()
        Bar.Run(Sub()
                    Dim form As New DataForm
                    Try
                        ' ShowForm reads OpeN to choose the label text and whether the text box
                        ' keeps its contents.
                        FMenu.OpeN = MenuOperation.テキスト入力
                        form.TB_項目.Text = "old"
                        form.ShowForm()
                        Assert.Equal("テキスト入力", form.Lb_Name.Text)
                        ' Entry mode empties the box, while テキスト変更 below keeps "name".
                        Assert.Equal("", form.TB_項目.Text)
                        Assert.Equal(FormBorderStyle.SizableToolWindow, form.FormBorderStyle)

                        FMenu.OpeN = MenuOperation.テキスト変更
                        form.TB_項目.Text = "name"
                        form.ShowForm()
                        Assert.Equal("テキスト変更", form.Lb_Name.Text)
                        Assert.Equal("name", form.TB_項目.Text)
                    Finally
                        form.Dispose()
                    End Try
                End Sub)
    End Sub

    <Fact>
    Public Sub Temporary_Scope_Hands_Back_The_Kept_Entry_Without_Reading_The_Clipboard()
        Bar.Run(Sub()
                    AppControl.TempMenu = Text_Entry("kept")
                    ' In TEMP scope Get_ClipData answers from TempMenu.
                    AppControl.Ope = OperationScope.TEMP
                    Try
                        Assert.Equal("kept", Get_ClipData().Text)
                    Finally
                        ' Reset in Finally so no later test starts in TEMP scope.
                        AppControl.Ope = 0
                    End Try
                End Sub)
    End Sub

    <Fact>
    Public Sub Dragging_The_Ball_Moves_The_Bar_By_The_Pointer_Offset()
        Bar.Run(Sub()
                    New_Menu()
                    With_Bar(Sub(form)
                        Dim start As Point = form.Location
                        Dim raise As Action(Of String, MouseEventArgs) =
                            Sub(name, e) GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form.PB_Ball, {e})
                        raise("OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                        raise("OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 15, 25, 0))
                        ' The press at (5,5) and the move to (15,25) give an offset of (10,20),
                        ' which the bar's location follows.
                        Assert.Equal(New Point(start.X + 10, start.Y + 20), form.Location)
                    End Sub)
                End Sub)
    End Sub
End Class
