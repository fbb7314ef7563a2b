Imports System.Threading
Imports System.Collections.Concurrent

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: every test body runs on one STA thread that pumps the bar's messages, the way the
''' program's own message loop does; the bar is driven with real X input (xdotool) and the
''' clipboard through another program (xsel). A message box that opens is recorded and closed.
''' </summary>
Friend Module Bar
    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private UiThread As Thread
    Private Watchdog As Windows.Forms.Timer
    Private Other As Process
    Friend ReadOnly Messages As New List(Of String)

    Friend Sub Run(ByVal body As Action)
        If UiThread Is Nothing Then
            UiThread = New Thread(Sub()
                                      For Each item As Action In Work.GetConsumingEnumerable()
                                          item()
                                      Next
                                  End Sub)
            UiThread.SetApartmentState(ApartmentState.STA)
            UiThread.IsBackground = True
            UiThread.Start()
        End If
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim
        Work.Add(Sub()
                     Try
                         Messages.Clear()
                         If Watchdog Is Nothing Then
                             Watchdog = New Windows.Forms.Timer With {.Interval = 100}
                             AddHandler Watchdog.Tick, AddressOf Close_Message_Boxes
                             Watchdog.Start()
                         End If
                         body()
                     Catch ex As Exception
                         failure = ex
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        done.Wait()
        If failure IsNot Nothing Then System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Sub Close_Message_Boxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
            If f.GetType.Name.Contains("MessageBox") Then
                Dim text As Reflection.FieldInfo = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Messages.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                f.Close()
            End If
        Next
    End Sub

    Friend Function Wait_Until(ByVal condition As Func(Of Boolean), Optional ByVal ms As Integer = 5000) As Boolean
        Dim limit As Date = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            If condition() Then Return True
            Thread.Sleep(10)
        Loop While Now < limit
        Return condition()
    End Function

    Friend Sub Pump(ByVal ms As Integer)
        Wait_Until(Function() False, ms)
    End Sub

    ' Runs another program while this thread keeps serving the clipboard and the windows.
    Friend Function Shell(ByVal file As String, ByVal args As String, Optional ByVal input As String = Nothing) As String
        Dim info As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True,
                                                           .RedirectStandardInput = input IsNot Nothing}
        Using p As Process = Process.Start(info)
            If input IsNot Nothing Then
                p.StandardInput.Write(input)
                p.StandardInput.Close()
            End If
            Dim output As Threading.Tasks.Task(Of String) = p.StandardOutput.ReadToEndAsync
            Wait_Until(Function() p.HasExited, 10000)
            Return output.Result
        End Using
    End Function

    Friend Function Text_Entry(ByVal text As String) As 設定.Menu
        Dim entry As New 設定.Menu
        entry.StSet()
        entry.Text = text
        entry.TipData = text
        entry.DataAtbt = SvFormat.Text
        entry.DtFmTbl = {DataFormats.Text, DataFormats.StringFormat, DataFormats.UnicodeText}
        entry.DataTbl = {text, text, text}
        Return entry
    End Function

    Friend Function Folder_Entry(ByVal text As String, ByVal ParamArray children() As 設定.Menu) As 設定.Menu
        Dim entry As New 設定.Menu
        entry.StSet()
        entry.Text = text
        entry.DataAtbt = SvFormat.Menu
        entry.TMenu = (New 設定.Menu() {New 設定.Menu}).Concat(children).ToArray
        Return entry
    End Function

    ' A menu folder "menu1" in a new temporary folder, its file written as the program writes it.
    Friend Function New_Menu(ByVal ParamArray entries() As 設定.Menu) As String
        Dim folder As String = Path.Combine(Path.GetTempPath, "ktra-" & Guid.NewGuid.ToString("N"), "menu1")
        Directory.CreateDirectory(folder)
        AppControl.FileDataSet()
        FMenu = Nothing
        FMenu.StSet()
        FMenu.TMenu = (New 設定.Menu() {New 設定.Menu}).Concat(entries).ToArray
        Dim file As String = folder & "/menu1.pkTr"
        Menu_File_Write(file, MenuOperation.NewMenu)
        Return file
    End Function

    ' Gives the menu in use a picture entry, stored as the program stores a copied DIB: the
    ' serialized stream in the menu's Image folder under its slot number.
    Friend Sub Dib_Entry(ByVal file As String, ByVal text As String, ByVal width As Integer)
        Dim bmp As New MemoryStream
        Call New Bitmap(width, 5).Save(bmp, Imaging.ImageFormat.Bmp)
        Dim dib() As Byte = bmp.ToArray.Skip(14).ToArray
        Using stream As New FileStream(Path.GetDirectoryName(file) & "/Image/0", FileMode.Create)
            Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(stream, New MemoryStream(dib))
        End Using
        Dim entry As New 設定.Menu
        entry.StSet()
        entry.Text = text
        entry.DataAtbt = SvFormat.BMap
        entry.DtFmTbl = {DataFormats.Dib}
        entry.DataTbl = {""}
        entry.IMageFile = "0"
        FMenu.FileNmTbl = {True}
        FMenu.TMenu = FMenu.TMenu.Concat({entry}).ToArray
        Menu_File_Write(file, MenuOperation.上書き)
    End Sub

    Friend Function Open_Bar() As MainForm
        Dim form As New MainForm
        form.Show()
        Wait_Until(Function() form.Visible, 3000)
        Pump(500)
        Return form
    End Function

    ' Opens the bar on the menu in use, hands it to the body, and leaves it again.
    Friend Sub With_Bar(ByVal body As Action(Of MainForm))
        Dim form As MainForm = Open_Bar()
        Try
            body(form)
        Finally
            Close_Bar(form)
        End Try
    End Sub

    ' Leaves the bar as End_Ope does, without ending the process that runs the tests.
    Friend Sub Close_Bar(ByVal form As MainForm)
        form.UnSubClass(CInt(form.Handle))
        ChangeClipboardChain(CInt(form.Handle), 0)
        For Each name As String In {"ChangeTimer", "ClipTimer", "CapTimer", "ActTimer"}
            CType(GetType(MainForm).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form), IDisposable).Dispose()
        Next
        form.Data_Form.Dispose()
        form.Dispose()
        Pump(100)
    End Sub

    Friend Function Item(ByVal form As MainForm, ByVal ParamArray path() As Integer) As ToolStripItem
        Dim found As ToolStripItem = form.MainMenu.Items(path(0))
        For i As Integer = 1 To path.Length - 1
            found = CType(found, ToolStripMenuItem).DropDownItems(path(i) - 1)
        Next
        Return found
    End Function

    ' Moves the pointer onto the item and clicks it with the given X button (1 left, 3 right).
    Friend Sub Click(ByVal target As ToolStripItem, Optional ByVal button As Integer = 1, Optional ByVal settle As Integer = 300)
        Dim b As Rectangle = target.Bounds
        Dim p As Point = target.Owner.PointToScreen(New Point(b.X + b.Width \ 2, b.Y + b.Height \ 2))
        Shell("xdotool", String.Format("mousemove {0} {1}", p.X, p.Y))
        Pump(150)
        Shell("xdotool", "click " & button)
        Pump(settle)
    End Sub

    ' Answers the next dialog that opens (the entry form or the folder dialog) once it is up.
    Friend Sub On_Dialog(ByVal answer As Action(Of Form))
        Dim t As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(
                                   Function(o) o.Visible AndAlso o.Modal AndAlso Not o.GetType.Name.Contains("MessageBox"))
                               If f Is Nothing Then Return
                               t.Dispose()
                               answer(f)
                           End Sub
        t.Start()
    End Sub

    ' Picks the folder in the folder dialog that the next File menu item opens, and presses OK.
    Friend Sub Choose_Folder(ByVal form As MainForm, ByVal folder As String)
        form.FB_Dialog.SelectedPath = folder
        On_Dialog(Sub(f) f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick())
    End Sub

    ' Clicks a File menu item. Mono may leave the bar in menu mode after an edit or a dialog: the
    ' pointer then opens the drop-down and the click closes it, so it is opened again.
    Friend Sub File_Command(ByVal form As MainForm, ByVal command As ToolStripItem)
        Click(form.F_Menu)
        If Not form.F_Menu.DropDown.Visible Then Click(form.F_Menu)
        Click(command)
    End Sub

    ' Clicks a File menu item that opens the folder dialog, and picks the folder in it.
    Friend Sub File_Menu(ByVal form As MainForm, ByVal command As ToolStripItem, ByVal folder As String)
        Choose_Folder(form, folder)
        File_Command(form, command)
    End Sub

    ' Brings another program's window (an xterm) to the front, as the user does before copying.
    Friend Sub Other_Program_Front()
        If Other Is Nothing OrElse Other.HasExited Then
            Other = Process.Start("xterm", "-geometry 40x5+400+400")
        End If
        Wait_Until(Function() Shell("xdotool", "search --class xterm").Trim <> "", 5000)
        Dim id As String = Shell("xdotool", "search --class xterm").Split(ChrW(10))(0).Trim
        Shell("xdotool", "windowactivate " & id)
        Wait_Until(Function()
                       Dim pid As Integer
                       GetWindowThreadProcessId(GetForegroundWindow, pid)
                       Return pid = Other.Id
                   End Function, 5000)
    End Sub

    ' Ends the other program's window that Other_Program_Front started, and no other process.
    Friend Sub Other_Program_End()
        If Other Is Nothing OrElse Other.HasExited Then Return
        Other.Kill()
        Other.WaitForExit()
    End Sub

    Friend Sub Copy_Outside(ByVal text As String)
        Shell("xsel", "-b -i", text)
    End Sub

    Friend Function Auto_Entries() As String()
        Dim pos As Integer = CInt(Get_Auto_Clip_Pos(FMenu))
        If pos = 0 Then Return New String() {}
        Return FMenu.TMenu(pos).TMenu.Skip(1).Select(Function(m) m.Text).ToArray
    End Function

    ' The texts of the entries that a menu file holds, in its own order.
    Friend Function File_Texts(ByVal file As String) As String()
        Using stream As New FileStream(file, FileMode.Open)
            Dim rows() As 設定.Menu = CType(New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(stream), 設定.Menu())
            Return rows.Skip(1).Select(Function(m) m.Text).ToArray
        End Using
    End Function
End Module
