''' <summary>
''' Menu folders whose paths Mono hands out with "/": the File menu's folder commands on nested
''' folders, and an added menu that keeps its pictures in its own folder.
''' </summary>
Public Class PathTests
    <Fact>
    Public Sub Menu_Paths_Are_Taken_Apart_On_Slash_And_Backslash()
        Bar.Run(Sub()
                    ' On a "/" path, Image is joined onto the folder with "\", Menu gives the
                    ' folder with its "/" kept, and FName gives the bare file name.
                    Assert.Equal("/tmp/k/menu1\Image", Dir_Name_Get("/tmp/k/menu1/menu1.pkTr", 設定.Folder.Image))
                    Assert.Equal("/tmp/k/menu1", Dir_Name_Get("/tmp/k/menu1/menu1.pkTr", 設定.Folder.Menu))
                    Assert.Equal("menu1.pkTr", Dir_Name_Get("/tmp/k/menu1/menu1.pkTr", 設定.Folder.FName))
                    ' A path built with "\" is taken apart the same way.
                    Assert.Equal("D:\m", Dir_Name_Get("D:\m\list.dat", 設定.Folder.Menu))
                    AppControl.UseMenuFile = "/tmp/k/menu1/menu1.pkTr"
                    ' UseMenu_Get gives the used menu's file name without its extension.
                    Assert.Equal("menu1", UseMenu_Get())
                End Sub)
    End Sub

    <Fact>
    Public Sub File_Menu_Saves_Makes_And_Opens_Menus_In_Nested_Folders()
        Bar.Run(Sub()
                    Dim file As String = New_Menu(Text_Entry("kept"))
                    ' Gives the menu a picture, so that saving has something to write into
                    ' Image/0.
                    Dib_Entry(file, "pic", 7)
                    With_Bar(Sub(form)
                        Dim root As String = Path.GetDirectoryName(Path.GetDirectoryName(file))
                        Dim saved As String = root & "/a/b/menu2"
                        Directory.CreateDirectory(saved)
                        File_Menu(form, form.Save_Menu, saved)
                        Assert.True(Wait_Until(Function() IO.File.Exists(saved & "/menu2.pkTr")))
                        Assert.True(IO.File.Exists(saved & "/Image/0"))
                        Assert.Equal(saved & "\menu2.pkTr", AppControl.UseMenuFile)

                        Click(form.F_Menu)
                        Click(form.Menuinfo_Menu)
                        Assert.True(Wait_Until(Function() Messages.Count = 1))
                        ' The menu info message names the folder and the file name.
                        Assert.Contains(" :  " & saved & vbCrLf, Messages(0))
                        Assert.Contains(" :  menu2.pkTr (", Messages(0))

                        ' The menu in use, kept with a "\" join, is not added to itself.
                        File_Menu(form, form.Add_Menu, saved)
                        Assert.True(Wait_Until(Function() Messages.Count = 2))
                        Assert.Equal(MsgTbl.MenuUsing, Messages(1))
                        ' The add is refused, and the bar still has the File menu, kept and pic.
                        Assert.Equal(3, form.MainMenu.Items.Count)

                        Dim made As String = root & "/c/menu3"
                        Directory.CreateDirectory(made)
                        File_Menu(form, form.New_Menu, made)
                        Assert.True(Wait_Until(Function() IO.File.Exists(made & "/menu3.pkTr")))
                        ' A new menu holds the File menu alone.
                        Assert.Equal(1, form.MainMenu.Items.Count)

                        File_Menu(form, form.Open_Menu, saved)
                        ' Opening the saved menu brings back its three items.
                        Assert.True(Wait_Until(Function() form.MainMenu.Items.Count = 3))
                        Assert.Equal("kept", form.MainMenu.Items(1).Text)
                        Assert.Equal(saved & "/menu2.pkTr", AppControl.UseMenuFile)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Menu_Without_Pictures_Is_Saved_With_Its_Image_Folder()
        Bar.Run(Sub()
                    Dim file As String = New_Menu(Text_Entry("kept"))
                    With_Bar(Sub(form)
                        ' The save folder is made two levels above the menu file, under save/sub1.
                        Dim saved As String = Path.GetDirectoryName(Path.GetDirectoryName(file)) & "/save/sub1"
                        Directory.CreateDirectory(saved)
                        File_Menu(form, form.Save_Menu, saved)
                        Assert.True(Wait_Until(Function() IO.File.Exists(saved & "/sub1.pkTr")))
                        ' The Image folder is made even when there are no pictures.
                        Assert.True(Directory.Exists(saved & "/Image"))
                        Assert.Equal(saved & "\sub1.pkTr", AppControl.UseMenuFile)
                        ' The saved file holds the one text entry alone.
                        Assert.Equal({"kept"}, File_Texts(saved & "/sub1.pkTr"))
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub Added_Menu_Is_Named_After_Its_Folder_And_Its_Pictures_Come_From_There()
        Bar.Run(Sub()
                    Dim added As String = New_Menu(Text_Entry("a1"))
                    Dib_Entry(added, "pic", 7)
                    Dib_Entry(added, "pic2", 7)
                    New_Menu(Text_Entry("b1"))
                    With_Bar(Sub(form)
                        ' Added from its folder, the menu appears under that folder's name, menu1,
                        ' with the AddMenu colour.
                        File_Menu(form, form.Add_Menu, Path.GetDirectoryName(added))
                        Assert.True(Wait_Until(Function() form.MainMenu.Items.Count = 3))
                        Assert.Equal("menu1", Item(form, 1).Text)
                        Assert.Equal(ClipColorControl.AddMenu, Item(form, 1).BackColor)

                        Click(Item(form, 1))
                        ' Read from the added menu's Image folder: the menu in use has no picture to read.
                        Click(Item(form, 1, 2), settle:=0)
                        ' The ClipGet colour shows that the picture reached the clipboard.
                        Assert.True(Wait_Until(Function() form.MainMenu.BackColor = ClipColorControl.ClipGet, 1000))
                        Assert.Empty(Messages)

                        ' The next 追加 dialog names the menus already added.
                        Dim description As String = Nothing
                        On_Dialog(Sub(f)
                                      description = form.FB_Dialog.Description
                                      f.Controls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
                                  End Sub)
                        Click(form.F_Menu)
                        Click(form.Add_Menu)
                        Assert.True(Wait_Until(Function() description IsNot Nothing))
                        ' Both the menu in use and the added menu are named menu1, so the name
                        ' appears twice.
                        Assert.EndsWith("使用中　：　menu1 , menu1", description)
                        Assert.Empty(Messages)

                        ' A copy of the added menu registered in the menu in use takes the picture
                        ' into a slot of its own once, and both entries that show it point there.
                        Click(Item(form, 1), 3)
                        ' The added menu is copied and then registered after b1, Item(form, 2).
                        Click(form.TM_cpy)
                        Click(Item(form, 2), 3)
                        On_Dialog(Sub(f) CType(f, DataForm).Bt_登録.PerformClick())
                        Click(form.TM_Ent)
                        Assert.True(Wait_Until(Function() form.MainMenu.Items.Count = 4))
                        ' TMenu(3) is the registered copy; File, menu1, b1 and the copy make four
                        ' bar items.
                        Dim copy As 設定.Menu = FMenu.TMenu(3)
                        ' Skip(1) passes over the first element of the copy's TMenu.
                        Assert.Equal({"a1", "pic", "pic2"}, copy.TMenu.Skip(1).Select(Function(m) m.Text).ToArray)
                        Assert.Equal(copy.TMenu(2).IMageFile, copy.TMenu(3).IMageFile)
                        ' FileNmTbl is True at the slot number that both entries share, so that
                        ' slot counts as taken.
                        Assert.True(FMenu.FileNmTbl(Integer.Parse(copy.TMenu(3).IMageFile)))
                        Assert.Empty(Messages)
                    End Sub)
                End Sub)
    End Sub
End Class
