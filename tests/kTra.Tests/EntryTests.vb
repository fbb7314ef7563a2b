''' <summary>
''' The entries of the bar: a left click puts an entry on the clipboard or runs it, a right click
''' opens the context menu on it.
''' </summary>
Public Class EntryTests
    <Fact>
    Public Sub Clicking_A_Stored_Text_Puts_It_On_The_Clipboard_At_The_Top_And_In_A_Folder()
        Bar.Run(Sub()
                    ' The tree gives index paths used below: 2,2 is inner2; 2,3,2 is third, under
                    ' sub; 2,3,1,1 is fourth, under subsub inside sub. Item(form, 1) is top, and
                    ' index 0 is the File menu.
                    New_Menu(Text_Entry("top"), Folder_Entry("folder", Text_Entry("inner1"), Text_Entry("inner2"),
                                                              Folder_Entry("sub", Folder_Entry("subsub", Text_Entry("fourth")), Text_Entry("third"))))
                    With_Bar(Sub(form)
                        ' With settle:=0 the check starts at once, so it can catch the short
                        ' ClipGet colour that the bar shows after a copy. The colour must then
                        ' return to Main within the same one-second limit.
                        Click(Item(form, 1), settle:=0)
                        Assert.True(Wait_Until(Function() form.MainMenu.BackColor = ClipColorControl.ClipGet, 1000))
                        Assert.Equal("top", Shell("xsel", "-b -o"))
                        Assert.True(Wait_Until(Function() form.MainMenu.BackColor = ClipColorControl.Main, 1000))

                        ' The folder's drop-down has to be open before its child at 2,2 can be
                        ' clicked.
                        Click(Item(form, 2))
                        Click(Item(form, 2, 2))
                        Assert.Equal("inner2", Shell("xsel", "-b -o"))

                        ' Mono leaves the folders whose drop-downs are open Pressed, not Selected.
                        For Each entry As Integer() In {New Integer() {2, 3, 2}, New Integer() {2, 3, 1, 1}}
                            ' Each level of the path is clicked in turn, so every folder's
                            ' drop-down is open before the leaf. At depth = entry.Length the click
                            ' lands on the text entry itself.
                            For depth As Integer = 1 To entry.Length
                                Click(Item(form, entry.Take(depth).ToArray))
                            Next
                            ' The clipboard must hold the leaf's own text: third on the first pass
                            ' and fourth on the second.
                            Assert.Equal(Item(form, entry).Text, Shell("xsel", "-b -o"))
                        Next
                        ' Messages stays empty when none of the clicks raised a message.
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Clicking_A_URL_Entry_Opens_It_Instead_Of_Copying()
        Bar.Run(Sub()
                    ' xdg-open hands a URL to the program in $BROWSER: here a script that records it.
                    Dim opened As String = Path.GetTempFileName
                    ' The script appends its first argument as one line to the temp file, so each
                    ' URL that is opened adds exactly one line.
                    IO.File.WriteAllText(opened & ".sh", "#!/bin/sh" & vbLf & "echo ""$1"" >> " & opened & vbLf)
                    Shell("chmod", "+x " & opened & ".sh")
                    ' Set on this process, so programs started from it, xdg-open among them, see
                    ' the recording script.
                    Environment.SetEnvironmentVariable("BROWSER", opened & ".sh")
                    New_Menu(Text_Entry("http://example.invalid/page"))
                    With_Bar(Sub(form)
                        ' A text that is a URL is shown with an "(U) " prefix and the Url colour.
                        Assert.Equal("(U) http://example.invalid/page", Item(form, 1).Text)
                        Assert.Equal(ClipColorControl.Url, Item(form, 1).BackColor)
                        Copy_Outside("before")
                        Click(Item(form, 1))
                        Assert.True(Wait_Until(Function() IO.File.ReadAllText(opened) = "http://example.invalid/page" & vbLf))
                        Assert.Equal("before", Shell("xsel", "-b -o"))
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Right_Click_Rename_In_A_Folder_Renames_That_Entry_Alone()
        Bar.Run(Sub()
                    ' The top-level entry and the folder's inner folder are both named inner2. The
                    ' rename must reach only the one at 2,2, and its child deep must stay under
                    ' it.
                    Dim file As String = New_Menu(Text_Entry("inner2"), Folder_Entry("folder", Text_Entry("inner1"), Folder_Entry("inner2", Text_Entry("deep"))))
                    With_Bar(Sub(form)
                        Click(Item(form, 2))
                        ' The click with 3 on the inner entry opens the context menu on it.
                        Click(Item(form, 2, 2), 3)
                        Assert.True(form.ContMenu.Visible)
                        ' A drop-down left open behind the edit took the program down at the next activation change.
                        Assert.False(CType(Item(form, 2), ToolStripMenuItem).DropDown.Visible)
                        ' FMenu.Idx holds the chosen entry as comma-joined indexes, folder 2 then
                        ' child 2.
                        Assert.Equal("2,2", FMenu.Idx)
                        Assert.True(form.TM_Nmchg.Enabled)

                        On_Dialog(Sub(f)
                                      Dim entry As DataForm = CType(f, DataForm)
                                      entry.TB_項目.Text = "renamed"
                                      entry.Bt_登録.PerformClick()
                                  End Sub)
                        Click(form.TM_Nmchg)
                        Assert.True(Wait_Until(Function() Item(form, 2, 2).Text = "renamed"))
                        ' File_Texts reads the file depth first: the top inner2, folder, inner1,
                        ' the renamed folder, then its child deep.
                        Assert.Equal({"inner2", "folder", "inner1", "renamed", "deep"}, File_Texts(file))
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Edits_Chosen_On_A_Top_Level_Folder_Leave_No_Drop_Down_Open_Behind()
        Bar.Run(Sub()
                    Dim file As String = New_Menu(Folder_Entry("folder", Text_Entry("inner1")), Text_Entry("last"))
                    With_Bar(Sub(form)
                        AppControl.TempMenu = Text_Entry("copied")
                        ' Two rounds rename the same top-level folder, so the second edit runs on
                        ' the items that the first one rebuilt.
                        For Each name As String In {"one", "two"}
                            Click(Item(form, 1), 3)
                            Assert.True(form.ContMenu.Visible)
                            ' The edit rebuilds the bar's items; a drop-down left open on the old one took the bar down.
                            Assert.False(CType(Item(form, 1), ToolStripMenuItem).DropDown.Visible)
                            On_Dialog(Sub(f)
                                          CType(f, DataForm).TB_項目.Text = name
                                          CType(f, DataForm).Bt_登録.PerformClick()
                                      End Sub)
                            Click(form.TM_Nmchg)
                            Assert.True(Wait_Until(Function() Item(form, 1).Text = name))
                        Next
                        ' The bar must be in front with its menu enabled before the folder is
                        ' clicked again.
                        Assert.True(Wait_Until(Function() GetForegroundWindow() = form.Handle AndAlso form.MainMenu.Enabled))
                        Click(Item(form, 1))
                        ' Mono may leave the bar in menu mode after the edit: the pointer then opens the drop-down and the click closes it.
                        If Not CType(Item(form, 1), ToolStripMenuItem).DropDown.Visible Then Click(Item(form, 1))
                        Click(Item(form, 1, 1))
                        Assert.Equal("inner1", Shell("xsel", "-b -o"))
                        ' The folder keeps its child through both renames, and the entry after it
                        ' is untouched.
                        Assert.Equal({"two", "inner1", "last"}, File_Texts(file))
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Entry_Form_Offers_The_Entry_Name_To_Rename_And_Move_Down_And_The_Copy_To_Register()
        Bar.Run(Sub()
                    New_Menu(Text_Entry("Alpha"), Text_Entry("Bravo"))
                    With_Bar(Sub(form)
                        AppControl.TempMenu = Text_Entry("zeta six")
                        Dim offered As New List(Of String)
                        ' Each command opens the entry form, and Bt_中止 cancels it, so the menu is
                        ' left as it was and only the offered text is kept. Rename and move down
                        ' offer the clicked entry's name, Bravo; register offers the copy's text.
                        For Each command As ToolStripItem In {form.TM_Nmchg, form.TM_DMove, form.TM_Ent}
                            Click(Item(form, 2), 3)
                            On_Dialog(Sub(f)
                                          offered.Add(CType(f, DataForm).TB_項目.Text)
                                          CType(f, DataForm).Bt_中止.PerformClick()
                                      End Sub)
                            Click(command)
                        Next
                        Assert.Equal({"Bravo", "Bravo", "zeta six"}, offered)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Level_Register_Ends_A_Row_At_Each_Line_End()
        Bar.Run(Sub()
                    New_Menu(Folder_Entry("folder", Text_Entry("inner1")))
                    With_Bar(Sub(form)
                        ' Text copied in X programs ends its lines with LF alone.
                        AppControl.TempMenu = Text_Entry("Fruits" & vbTab & "Apple" & vbLf & vbTab & "Banana" & vbLf & "Veg" & vbTab & "Carrot")
                        Click(Item(form, 1))
                        ' The rows are registered after inner1, the entry that was right-clicked.
                        Click(Item(form, 1, 1), 3)
                        Click(form.TM_Level_Ent)
                        ' There are three children: inner1 plus the two new folders, Fruits and
                        ' Veg.
                        Assert.True(Wait_Until(Function() CType(Item(form, 1), ToolStripMenuItem).DropDownItems.Count = 3))
                        ' children(i) lists the texts under the i-th item of the folder.
                        Dim children As Func(Of Integer, String()) =
                            Function(i) CType(Item(form, 1, i), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem).Select(Function(c) c.Text).ToArray
                        Assert.Equal({"inner1", "Fruits", "Veg"}, CType(Item(form, 1), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem).Select(Function(c) c.Text).ToArray)
                        Assert.Equal({"Apple", "Banana"}, children(2))
                        Assert.Equal({"Carrot"}, children(3))
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Right_Click_With_An_Empty_Clipboard_Offers_The_Empty_Entry_Alone()
        Bar.Run(Sub()
                    New_Menu()
                    With_Bar(Sub(form)
                        ' An empty 設定.Menu as the copy, together with the clipboard cleared by
                        ' xsel -b -c, leaves nothing to register.
                        AppControl.TempMenu = New 設定.Menu
                        Shell("xsel", "-b -c")
                        ' Index 0 is the File menu, F_Menu, which is checked below.
                        Click(Item(form, 0), 3)
                        Assert.True(form.ContMenu.Visible)
                        ' A drop-down left open covered the entry form that 空項目の登録 shows.
                        Assert.False(form.F_Menu.DropDown.Visible)
                        ' Register is off with no copy, while registering an empty entry stays
                        ' available.
                        Assert.False(form.TM_Ent.Enabled)
                        Assert.True(form.TM_Empty_Ent.Enabled)
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Undo_After_The_History_Came_Round_Gives_Back_The_Menu_Before_The_Last_Edit()
        Bar.Run(Sub()
                    ' texts lists the bar's top-level item texts, with the File menu, ファイル, first.
                    Dim texts As Func(Of MainForm, String()) = Function(form) form.MainMenu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray
                    New_Menu(Text_Entry("a"))
                    With_Bar(Sub(form)
                        Dim edit As Action(Of String) = Sub(text)
                                                            ' Each edit appends one entry to FMenu.TMenu and
                                                            ' then takes a snapshot of the whole menu with
                                                            ' UnDo_Ent.
                                                            FMenu.TMenu = FMenu.TMenu.Concat({Text_Entry(text)}).ToArray
                                                            UnDo_Ent(FMenu, UnDoInfo, OperationScope.All)
                                                        End Sub
                        ' Six snapshots in a history of five: the oldest slot is taken again.
                        For Each text As String In {"b", "c", "d", "e", "f"}
                            edit(text)
                        Next
                        ' Undo leaves a to e. Adding g and undoing again must give a to e back,
                        ' not what the reused oldest slot held.
                        File_Command(form, form.UnDo_Menu)
                        edit("g")
                        File_Command(form, form.UnDo_Menu)
                        Assert.Equal({"ファイル", "a", "b", "c", "d", "e"}, texts(form))
                        ' A second undo steps one snapshot further back, which drops e.
                        File_Command(form, form.UnDo_Menu)
                        Assert.Equal({"ファイル", "a", "b", "c", "d"}, texts(form))
                        Assert.Empty(Messages)
                    End Sub)

                    ' A menu opened with no entries: its first snapshot has no auto folder, and undo
                    ' carries the copies into it, after an entry registered behind the folder or before it.
                    New_Menu()
                    With_Bar(Sub(form)
                        Other_Program_Front()
                        Copy_Outside("first copy A")
                        Assert.True(Wait_Until(Function() Auto_Entries.Length = 1))
                        Copy_Outside("second copy B")
                        Assert.True(Wait_Until(Function() Auto_Entries.Length = 2))
                        form.Activate()
                        Assert.True(Wait_Until(Function() GetForegroundWindow() = form.Handle))
                        ' Item 1 is the auto folder, since the menu had no entries of its own.
                        ' Each round registers the latest copy behind it or before it, then
                        ' undoes.
                        For Each command As ToolStripItem In {form.TM_Ent, form.TM_In}
                            Click(Item(form, 1), 3)
                            On_Dialog(Sub(f) CType(f, DataForm).Bt_登録.PerformClick())
                            Click(command)
                            ' The bar then has three items: the File menu, the auto folder and the
                            ' registered copy.
                            Assert.True(Wait_Until(Function() form.MainMenu.Items.Count = 3))
                            File_Command(form, form.UnDo_Menu)
                            Assert.Equal({"ファイル", MsgTbl.Auto}, texts(form))
                            ' Undo must keep both copies in the auto folder, although the first
                            ' snapshot had no auto folder.
                            Assert.Equal({"second copy B", "first copy A"}, Auto_Entries)
                        Next
                        ' Redo puts back the last edit, the one from TM_In, so the copy stands
                        ' before the auto folder.
                        File_Command(form, form.ReDo_Menu)
                        Assert.Equal({"ファイル", "second copy B", MsgTbl.Auto}, texts(form))
                        Assert.Equal({"second copy B", "first copy A"}, Auto_Entries)
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Register_After_A_Right_Click_Adds_The_Copy_After_That_Entry()
        Bar.Run(Sub()
                    New_Menu(Text_Entry("first"), Text_Entry("last"))
                    With_Bar(Sub(form)
                        ' With AutoClip off, an outside copy only reaches TempMenu and no auto
                        ' folder is made.
                        AppControl.AutoClip = False
                        Other_Program_Front()
                        Copy_Outside("pasted")
                        Assert.True(Wait_Until(Function() AppControl.TempMenu.Text = "pasted"))
                        form.Activate()
                        ' Gives the activation time to settle before the right click.
                        Pump(300)

                        Click(Item(form, 1), 3)
                        Assert.True(form.TM_Ent.Enabled)
                        On_Dialog(Sub(f) CType(f, DataForm).Bt_登録.PerformClick())
                        Click(form.TM_Ent)
                        Assert.True(Wait_Until(Function() form.MainMenu.Items.Count = 4))
                        ' Registering after the right-clicked first puts the copy between first
                        ' and last.
                        Assert.Equal({"ファイル", "first", "pasted", "last"}, form.MainMenu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray)
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub
End Class
