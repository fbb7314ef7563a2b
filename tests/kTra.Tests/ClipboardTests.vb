''' <summary>
''' Copies made in other programs reach the bar through the clipboard viewer chain and the
''' subclassed window procedure; activation leaving the program shrinks the bar to the ball.
''' </summary>
Public Class ClipboardTests
    <Fact>
    Public Sub Copy_In_Another_Program_Becomes_The_First_Auto_Entry_Once()
        Bar.Run(Sub()
                    Dim file As String = New_Menu(Text_Entry("mine"))
                    With_Bar(Sub(form)
                        Other_Program_Front()
                        Copy_Outside("alpha" & vbLf & "second line")
                        Assert.True(Wait_Until(Function() Auto_Entries.Length = 1))
                        ' The label is the first 15 characters of the text.
                        Assert.Equal("alpha" & vbLf & "second li", Auto_Entries(0))
                        Assert.Contains(MsgTbl.Auto, form.MainMenu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))

                        Copy_Outside("beta")
                        Assert.True(Wait_Until(Function() Auto_Entries.Length = 2))
                        ' 重複ﾁｪｯｸ is on: the same text copied again is not taken a second time.
                        Copy_Outside("alpha" & vbLf & "second line")
                        Pump(1000)
                        Assert.Equal({"beta", "alpha" & vbLf & "second li"}, Auto_Entries)
                        Assert.Equal({MsgTbl.Auto, "beta", "alpha" & vbLf & "second li", "mine"}, File_Texts(file))
                        Assert.Empty(Messages)

                        ' A copy whose program is gone before it is looked up is passed over, and the
                        ' next copy is taken all the same.
                        Dim window As String = Shell("xdotool", "getactivewindow").Trim
                        Dim pid As String = Shell("xprop", "-id " & window & " _NET_WM_PID").Split("="c)(1).Trim
                        Dim gone As Process = Process.Start("true")
                        gone.WaitForExit()
                        Shell("xprop", "-id " & window & " -f _NET_WM_PID 32c -set _NET_WM_PID " & gone.Id)
                        Try
                            Copy_Outside("gamma")
                            Pump(1000)
                        Finally
                            Shell("xprop", "-id " & window & " -f _NET_WM_PID 32c -set _NET_WM_PID " & pid)
                        End Try
                        Copy_Outside("delta")
                        Assert.True(Wait_Until(Function() Auto_Entries.FirstOrDefault = "delta"))
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Auto_Paste_Types_The_Clicked_Entry_Into_The_Chosen_Program()
        Bar.Run(Sub()
                    New_Menu(Text_Entry("first"), Text_Entry("pasted text"))
                    ' The target is kept by its process name, so the xterm runs as a copy under a name
                    ' of its own; the other program is ended, so that the bar alone has a window.
                    Other_Program_End()
                    Dim folder As String = Path.Combine(Path.GetTempPath, "ktra-" & Guid.NewGuid.ToString("N"))
                    Directory.CreateDirectory(folder)
                    Dim xterm As String = folder & "/target-" & Path.GetFileName(folder)
                    IO.File.Copy(Shell("which", "xterm").Trim, xterm)
                    Shell("chmod", "+x " & xterm)
                    Dim out As String = folder & "/out"
                    IO.File.WriteAllText(out, "")
                    Dim target As Process = Nothing
                    With_Bar(Sub(form)
                        AppControl.AutoWrite = True
                        AppControl.SendKey = 1
                        AppControl.TempMenu = Text_Entry("first")
                        Dim listed As String() = Nothing
                        Try
                            Click(Item(form, 1), 3)
                            Click(form.TM_AutoTarget)
                            Assert.True(Wait_Until(Function() Messages.Any(Function(m) m.StartsWith("貼り付け先がありません"))))

                            target = Process.Start(xterm, "-T Target -xrm 'XTerm*VT100.translations: #override Ctrl<Key>V: insert-selection(CLIPBOARD)' -e sh -c 'cat > " & out & "'")
                            ' The window manager makes the new window active; the bar is brought back to the front.
                            Assert.True(Wait_Until(Function() GetForegroundWindow().ToString = Shell("xdotool", "search --name ^Target$").Trim))
                            form.Activate()
                            Assert.True(Wait_Until(Function() GetForegroundWindow() = form.Handle AndAlso form.MainMenu.Enabled))
                            Click(Item(form, 1), 3)
                            On_Dialog(Sub(f)
                                          listed = CType(f, Fm_Auto_Write).Cb_Process.Items.Cast(Of String).ToArray
                                          CType(f, Fm_Auto_Write).Bt_設定.PerformClick()
                                      End Sub)
                            Click(form.TM_AutoTarget)
                            Assert.Equal({"Target"}, listed)

                            Click(Item(form, 2))
                            Assert.True(Wait_Until(Function() IO.File.ReadAllText(out) = "pasted text" & vbLf))
                            ' タブ sends the Tab key alone after the paste, and the user ends the line. The
                            ' paste was a copy in the program in front, so 自動保存 now stands first.
                            AppControl.SendKey = 2
                            form.Activate()
                            Assert.True(Wait_Until(Function() GetForegroundWindow() = form.Handle AndAlso form.MainMenu.Enabled))
                            Click(form.MainMenu.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = "first"), settle:=1000)
                            Shell("xdotool", "key Return")
                            Assert.True(Wait_Until(Function() IO.File.ReadAllText(out).Length > 12))
                            Assert.Equal("pasted text" & vbLf & "first" & vbTab & vbLf, IO.File.ReadAllText(out))
                        Finally
                            AppControl.AutoWrite = False
                            If target IsNot Nothing Then target.Kill()
                        End Try
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Auto_Folder_Keeps_The_Set_Number_Of_Copies()
        Bar.Run(Sub()
                    New_Menu()
                    With_Bar(Sub(form)
                        AppControl.AutoClipNo = 2
                        Other_Program_Front()
                        For Each text As String In {"one", "two", "three"}
                            Copy_Outside(text)
                            Assert.True(Wait_Until(Function() Auto_Entries.FirstOrDefault = text))
                        Next
                        Assert.Equal({"three", "two"}, Auto_Entries)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Copy_Made_While_The_Bar_Is_In_Front_Is_Not_Taken()
        Bar.Run(Sub()
                    New_Menu()
                    With_Bar(Sub(form)
                        Other_Program_Front()
                        form.Activate()
                        Assert.True(Wait_Until(Function() GetForegroundWindow() = form.Handle))
                        Copy_Outside("not taken")
                        Pump(1000)
                        Assert.Empty(Auto_Entries)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Bar_Turns_Into_The_Ball_After_Another_Program_Is_Activated_And_Comes_Back()
        Bar.Run(Sub()
                    New_Menu()
                    With_Bar(Sub(form)
                        AppControl.FormChangeTime = 300
                        ' The program's own folder dialog, left open past the set time, is not another program.
                        For i As Integer = 1 To 5
                            Dim answered As Boolean = False
                            On_Dialog(Sub(f)
                                          Pump(600)
                                          answered = True
                                          f.Controls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
                                      End Sub)
                            File_Command(form, form.Open_Menu)
                            Assert.True(answered)
                            Assert.True(form.MainMenu.Visible)
                        Next
                        Other_Program_Front()
                        Assert.True(Wait_Until(Function() form.PB_Ball.Visible))
                        Assert.False(form.MainMenu.Visible)
                        Assert.Equal(FormBorderStyle.None, form.FormBorderStyle)
                        Assert.False(form.Region.IsVisible(0, 0))
                        Assert.True(form.Region.IsVisible(17, 17))

                        ' A double click minimizes the ball; the next activation brings back the bar.
                        GetType(Control).GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                            .Invoke(form.PB_Ball, {New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)})
                        Assert.True(Wait_Until(Function() form.WindowState = FormWindowState.Minimized))
                        form.WindowState = FormWindowState.Normal
                        form.Activate()
                        Assert.True(Wait_Until(Function() form.MainMenu.Visible))
                        Assert.False(form.PB_Ball.Visible)
                    End Sub)
                End Sub)
    End Sub
End Class
