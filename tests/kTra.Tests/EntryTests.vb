''' <summary>
''' The entries of the bar: a left click puts an entry on the clipboard or runs it, a right click
''' opens the context menu on it.
''' </summary>
Public Class EntryTests
    <Fact>
    Public Sub Clicking_A_Stored_Text_Puts_It_On_The_Clipboard_At_The_Top_And_In_A_Folder()
        Bar.Run(Sub()
                    New_Menu(Text_Entry("top"), Folder_Entry("folder", Text_Entry("inner1"), Text_Entry("inner2")))
                    With_Bar(Sub(form)
                        Click(Item(form, 1), settle:=0)
                        Assert.True(Wait_Until(Function() form.MainMenu.BackColor = ClipColorControl.ClipGet, 1000))
                        Assert.Equal("top", Shell("xsel", "-b -o"))
                        Assert.True(Wait_Until(Function() form.MainMenu.BackColor = ClipColorControl.Main, 1000))

                        Click(Item(form, 2))
                        Click(Item(form, 2, 2))
                        Assert.Equal("inner2", Shell("xsel", "-b -o"))
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Clicking_A_URL_Entry_Opens_It_Instead_Of_Copying()
        Bar.Run(Sub()
                    New_Menu(Text_Entry("http://example.invalid/page"))
                    With_Bar(Sub(form)
                        Assert.Equal("(U) http://example.invalid/page", Item(form, 1).Text)
                        Assert.Equal(ClipColorControl.Url, Item(form, 1).BackColor)
                        Copy_Outside("before")
                        Click(Item(form, 1))
                        ' Process.Start got the address; Mono here has no URL handler, and Do_Ope says so.
                        Assert.True(Wait_Until(Function() Messages.Any(Function(m) m.EndsWith(" 動作"))))
                        Assert.Equal("before", Shell("xsel", "-b -o"))
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Right_Click_Rename_In_A_Folder_Renames_That_Entry_Alone()
        Bar.Run(Sub()
                    Dim file As String = New_Menu(Text_Entry("inner2"), Folder_Entry("folder", Text_Entry("inner1"), Text_Entry("inner2")))
                    With_Bar(Sub(form)
                        Click(Item(form, 2))
                        Click(Item(form, 2, 2), 3)
                        Assert.True(form.ContMenu.Visible)
                        Assert.Equal("2,2", FMenu.Idx)
                        Assert.True(form.TM_Nmchg.Enabled)

                        On_Dialog(Sub(f)
                                      Dim entry As DataForm = CType(f, DataForm)
                                      entry.TB_項目.Text = "renamed"
                                      entry.Bt_登録.PerformClick()
                                  End Sub)
                        Click(form.TM_Nmchg)
                        Assert.True(Wait_Until(Function() Item(form, 2, 2).Text = "renamed"))
                        Assert.Equal({"inner2", "folder", "inner1", "renamed"}, File_Texts(file))
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Register_After_A_Right_Click_Adds_The_Copy_After_That_Entry()
        Bar.Run(Sub()
                    New_Menu(Text_Entry("first"), Text_Entry("last"))
                    With_Bar(Sub(form)
                        AppControl.AutoClip = False
                        Other_Program_Front()
                        Copy_Outside("pasted")
                        Assert.True(Wait_Until(Function() AppControl.TempMenu.Text = "pasted"))
                        form.Activate()
                        Pump(300)

                        Click(Item(form, 1), 3)
                        Assert.True(form.TM_Ent.Enabled)
                        On_Dialog(Sub(f) CType(f, DataForm).Bt_登録.PerformClick())
                        Click(form.TM_Ent)
                        Assert.True(Wait_Until(Function() form.MainMenu.Items.Count = 4))
                        Assert.Equal({"ファイル", "first", "pasted", "last"}, form.MainMenu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray)
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub
End Class
