' Stand-in for the Windows API that the program calls (user32, gdi32 and the Windows clipboard).
' Windows DLLs are not to be had under Mono on Linux, so each member does on Mono/X11 what Windows
' does for its caller: subclassing and window messages through NativeWindow, the clipboard viewer
' chain through the X11 XFixes selection events, window regions through Control.Region and the X
' Shape extension, and the foreground window through the window manager's _NET_ACTIVE_WINDOW and
' _NET_WM_PID (libX11, libXext, libXfixes). Mono gives no process a main window and its SendKeys
' reaches only this program's own windows, so 自動貼り付け finds another program's window in the
' window manager's client list and types into it through the XTest extension (libXtst).
' System.Drawing under Mono (libgdiplus) reads enhanced metafiles but cannot write them, so
' EMeta_File_Save answers False and no EMF file is made. ShellExecute stands for the Windows shell
' call: Mono 6.8's Process.Start(name) finds xdg-open and then starts nothing, so the name is handed
' to xdg-open (xdg-utils) directly.
Imports System.Runtime.InteropServices

Module API関係
    Public Delegate Function SubClassProcDelegate(ByVal hwnd As Integer, ByVal uMsg As Integer, _
                                                  ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Public P_hwndNext As Integer
    Public Const GWL_WNDPROC As Integer = -4
    Public Const WM_DRAWCLIPBOARD As Integer = &H308
    Private Const WM_ACTIVATE As Integer = &H6
    Private Const WM_ACTIVATEAPP As Integer = &H1C

    '--- libX11 / libXfixes ---
    <DllImport("libX11.so.6")> Private Function XOpenDisplay(ByVal name As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XDefaultRootWindow(ByVal display As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XInternAtom(ByVal display As IntPtr, ByVal name As String, ByVal onlyIfExists As Boolean) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XGetWindowProperty(ByVal display As IntPtr, ByVal w As IntPtr, ByVal prop As IntPtr, _
        ByVal offset As IntPtr, ByVal length As IntPtr, ByVal delete As Boolean, ByVal reqType As IntPtr, ByRef actualType As IntPtr, _
        ByRef actualFormat As Integer, ByRef nitems As IntPtr, ByRef bytesAfter As IntPtr, ByRef data As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XQueryTree(ByVal display As IntPtr, ByVal w As IntPtr, ByRef root As IntPtr, _
        ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XFree(ByVal data As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XPending(ByVal display As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XNextEvent(ByVal display As IntPtr, ByVal xevent As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XFlush(ByVal display As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XSendEvent(ByVal display As IntPtr, ByVal w As IntPtr, ByVal propagate As Boolean, _
        ByVal mask As IntPtr, ByRef xevent As XClientMessageEvent) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XStringToKeysym(ByVal name As String) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XKeysymToKeycode(ByVal display As IntPtr, ByVal keysym As IntPtr) As Integer
    End Function
    <DllImport("libXtst.so.6")> Private Function XTestFakeKeyEvent(ByVal display As IntPtr, ByVal keycode As Integer, ByVal press As Boolean, ByVal delay As IntPtr) As Integer
    End Function
    <DllImport("libXext.so.6")> Private Sub XShapeCombineRectangles(ByVal display As IntPtr, ByVal w As IntPtr, ByVal kind As Integer, ByVal x As Integer, _
        ByVal y As Integer, ByVal rects As Short(), ByVal count As Integer, ByVal op As Integer, ByVal ordering As Integer)
    End Sub
    <DllImport("libXfixes.so.3")> Private Function XFixesQueryExtension(ByVal display As IntPtr, ByRef eventBase As Integer, ByRef errorBase As Integer) As Boolean
    End Function
    <DllImport("libXfixes.so.3")> Private Function XFixesQueryVersion(ByVal display As IntPtr, ByRef major As Integer, ByRef minor As Integer) As Integer
    End Function
    <DllImport("libXfixes.so.3")> Private Sub XFixesSelectSelectionInput(ByVal display As IntPtr, ByVal w As IntPtr, ByVal selection As IntPtr, ByVal mask As Integer)
    End Sub

    Private XDisplay As IntPtr
    Private XFixesEvent As Integer
    Private ClipWatch As Timer
    Private Viewers As New List(Of Integer)
    Private SubClasses As New Dictionary(Of Integer, SubClassWindow)
    Private Regions As New Dictionary(Of Integer, Region)
    Private NextRegion As Integer = 1

    Private Function Display() As IntPtr
        If XDisplay = IntPtr.Zero Then XDisplay = XOpenDisplay(IntPtr.Zero)
        Return XDisplay
    End Function

    ' Reads a property of an X window: nitems items of the given format (a 32-bit item fills a C
    ' long), which the caller frees with XFree; Zero when it is not set.
    Private Function XGet(ByVal w As IntPtr, ByVal name As String, ByRef nitems As Integer, ByRef format As Integer) As IntPtr
        Dim actualType, count, after, data As IntPtr
        nitems = 0
        If w = IntPtr.Zero OrElse XGetWindowProperty(Display, w, XInternAtom(Display, name, False), IntPtr.Zero, New IntPtr(65536), _
                                                     False, IntPtr.Zero, actualType, format, count, after, data) <> 0 Then Return IntPtr.Zero
        nitems = CInt(count.ToInt64)
        Return data
    End Function

    ' Reads a 32-bit property of an X window (a Window or a CARDINAL); Zero when it is not set.
    Private Function XProperty(ByVal w As IntPtr, ByVal name As String) As IntPtr
        Dim nitems, format As Integer
        Dim data As IntPtr = XGet(w, name, nitems, format)
        Dim value As IntPtr = If(nitems > 0 AndAlso format = 32, Marshal.ReadIntPtr(data), IntPtr.Zero)
        If data <> IntPtr.Zero Then XFree(data)
        Return value
    End Function

    ' Reads a text property of an X window (UTF8_STRING or STRING); "" when it is not set.
    Private Function XText(ByVal w As IntPtr, ByVal name As String) As String
        Dim nitems, format As Integer
        Dim data As IntPtr = XGet(w, name, nitems, format)
        If data = IntPtr.Zero Then Return ""
        Dim bytes(If(format = 8, nitems, 0) - 1) As Byte
        Marshal.Copy(data, bytes, 0, bytes.Length)
        XFree(data)
        Return System.Text.Encoding.UTF8.GetString(bytes)
    End Function

    '--- window procedure and messages ---
    ' Holds the procedure put in front of a window. Mono hands each message to the window's own
    ' procedure as well, so this only passes it on to the procedure; the messages that Mono has no
    ' such thing for (WM_DRAWCLIPBOARD, WM_ACTIVATEAPP) are made here and handed on by CallWindowProc.
    Private Class SubClassWindow
        Inherits NativeWindow
        Public Proc As SubClassProcDelegate
        Public Target As Control
        Public Made As Boolean
        Private AppActive As Boolean = True

        Public Sub Send(ByVal msg As Integer, ByVal wParam As Integer)
            Pass(True, msg, wParam, 0)
        End Sub

        ' Made tells CallWindowProc whether the message in hand is one made here; a real message
        ' can arrive while a made one is being handled.
        Private Sub Pass(ByVal isMade As Boolean, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer)
            Dim outer As Boolean = Made
            Made = isMade
            Try
                Proc(CInt(Handle), msg, wParam, lParam)
            Finally
                Made = outer
            End Try
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            ' Windows' wParam and lParam are 32 bits wide; Mono's may carry 64-bit pointers.
            Pass(False, m.Msg, CInt(m.WParam.ToInt64 And &H7FFFFFFFL), CInt(m.LParam.ToInt64 And &H7FFFFFFFL))
            If m.Msg <> WM_ACTIVATE Then Return
            If m.WParam.ToInt32 <> 0 Then
                If Not AppActive Then
                    AppActive = True
                    Send(WM_ACTIVATEAPP, 1)
                End If
            ElseIf (Form.ActiveForm Is Nothing OrElse Form.ActiveForm Is Target) AndAlso
                   Not Application.OpenForms.Cast(Of Form).Any(Function(f) f.Modal AndAlso f.Visible) Then
                ' Activation left for another program, not for another form of this one. Mono may
                ' name no active form yet when one of this program's dialogs takes the activation,
                ' and the program shows all of its forms and dialogs modally.
                AppActive = False
                Send(WM_ACTIVATEAPP, 0)
            End If
        End Sub
    End Class

    Public Function SetWindowLong(ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As SubClassProcDelegate) As Integer
        Dim sc As New SubClassWindow With {.Proc = dwNewLong, .Target = Control.FromHandle(New IntPtr(hwnd))}
        sc.AssignHandle(New IntPtr(hwnd))
        SubClasses(hwnd) = sc
        Return hwnd
    End Function

    Public Function SetWindowLong(ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
        Dim sc As SubClassWindow = Nothing
        If Not SubClasses.TryGetValue(hwnd, sc) Then Return 0
        SubClasses.Remove(hwnd)
        sc.ReleaseHandle()
        Return hwnd
    End Function

    Public Function CallWindowProc(ByVal lpPrevWndFunc As Integer, ByVal hwnd As Integer, ByVal msg As Integer, _
                                   ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Dim sc As SubClassWindow = Nothing
        If Not SubClasses.TryGetValue(lpPrevWndFunc, sc) OrElse Not sc.Made Then Return 0
        Dim m As Message = Message.Create(New IntPtr(hwnd), msg, New IntPtr(wParam), New IntPtr(lParam))
        sc.Target.WindowTarget.OnMessage(m)
        Return m.Result.ToInt32
    End Function

    '--- clipboard viewer chain ---
    Public Function SetClipboardViewer(ByVal hwnd As Integer) As Integer
        Viewers.Add(hwnd)
        If ClipWatch Is Nothing AndAlso Display() <> IntPtr.Zero Then
            Dim errorBase, major, minor As Integer
            If XFixesQueryExtension(XDisplay, XFixesEvent, errorBase) Then
                major = 5
                XFixesQueryVersion(XDisplay, major, minor)
                ' 1 = XFixesSetSelectionOwnerNotifyMask: every new owner of CLIPBOARD is a new copy.
                XFixesSelectSelectionInput(XDisplay, XDefaultRootWindow(XDisplay), XInternAtom(XDisplay, "CLIPBOARD", False), 1)
                XFlush(XDisplay)
                ClipWatch = New Timer With {.Interval = 100}
                AddHandler ClipWatch.Tick, AddressOf Clip_Watch_Tick
                ClipWatch.Start()
            End If
        End If
        Return 0
    End Function

    Public Function ChangeClipboardChain(ByVal hwnd As Integer, ByVal hWndNext As Integer) As Boolean
        Return Viewers.Remove(hwnd)
    End Function

    Private Sub Clip_Watch_Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim changed As Boolean = False
        Dim xevent As IntPtr = Marshal.AllocHGlobal(192)
        Try
            While XPending(XDisplay) > 0
                XNextEvent(XDisplay, xevent)
                If Marshal.ReadInt32(xevent) = XFixesEvent Then changed = True
            End While
        Finally
            Marshal.FreeHGlobal(xevent)
        End Try
        If Not changed Then Return
        ' The viewer's procedure hears of the change; the program subclasses its viewer first.
        For Each hwnd As Integer In Viewers.ToArray
            Dim sc As SubClassWindow = Nothing
            If SubClasses.TryGetValue(hwnd, sc) Then sc.Send(WM_DRAWCLIPBOARD, 0)
        Next
    End Sub

    '--- windows ---
    ' This program's form when the window manager's active window is one of its forms (or the
    ' frame Mono puts around it), else the X window that the window manager names active.
    Public Function GetForegroundWindow() As IntPtr
        Dim active As IntPtr = XProperty(XDefaultRootWindow(Display), "_NET_ACTIVE_WINDOW")
        For Each f As Form In Application.OpenForms
            If active = f.Handle OrElse active = XParent(f.Handle) Then Return f.Handle
        Next
        Return active
    End Function

    ' The X window that Mono puts around a form's client window.
    Private Function XParent(ByVal w As IntPtr) As IntPtr
        Dim root, parent, children As IntPtr
        Dim count As Integer
        If XQueryTree(Display, w, root, parent, children, count) = 0 Then Return IntPtr.Zero
        If children <> IntPtr.Zero Then XFree(children)
        Return If(parent = root, IntPtr.Zero, parent)
    End Function

    Public Function GetWindowThreadProcessId(ByVal hwnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
        For Each f As Form In Application.OpenForms
            If f.Handle = hwnd Then
                lpdwProcessId = Process.GetCurrentProcess.Id
                Return 1
            End If
        Next
        lpdwProcessId = XProperty(hwnd, "_NET_WM_PID").ToInt32
        Return If(lpdwProcessId = 0, 0, 1)
    End Function

    ' Windows makes a window active as it is shown, Mono only once the window manager says so: the
    ' form shown last is the active one.
    Public Function GetActiveWindow() As IntPtr
        For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1
            If Application.OpenForms(i).Visible Then Return Application.OpenForms(i).Handle
        Next
        Return IntPtr.Zero
    End Function

    Public Function SetWindowText(ByVal hwnd As Integer, ByVal lpString As String) As Boolean
        Dim c As Control = Control.FromHandle(New IntPtr(hwnd))
        If c Is Nothing Then Return False
        c.Text = lpString
        Return True
    End Function

    Public Function SetForegroundWindow(ByVal hwnd As IntPtr) As Boolean
        If hwnd = IntPtr.Zero Then Return False
        Dim f As Form = TryCast(Control.FromHandle(hwnd), Form)
        If f IsNot Nothing Then
            f.Activate()
            Return True
        End If
        ' Another program's window is activated by the window manager (a _NET_ACTIVE_WINDOW request
        ' from a pager, source 2); Windows has it in front on return, so this waits for it a while.
        Dim request As New XClientMessageEvent With {.type = 33, .send_event = 1, .window = hwnd, .format = 32, .l0 = New IntPtr(2),
                                                     .message_type = XInternAtom(Display, "_NET_ACTIVE_WINDOW", False)}
        ' SubstructureNotifyMask Or SubstructureRedirectMask
        XSendEvent(XDisplay, XDefaultRootWindow(XDisplay), False, New IntPtr(&H180000), request)
        XFlush(XDisplay)
        Dim limit As Date = Now.AddSeconds(2)
        Do Until XProperty(XDefaultRootWindow(XDisplay), "_NET_ACTIVE_WINDOW") = hwnd OrElse Now > limit
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    <StructLayout(LayoutKind.Sequential, Size:=192)> Private Structure XClientMessageEvent
        Public type As Integer
        Public serial As IntPtr
        Public send_event As Integer
        Public display As IntPtr
        Public window As IntPtr
        Public message_type As IntPtr
        Public format As Integer
        Public l0 As IntPtr
    End Structure

    '--- other programs' windows and keys, for 自動貼り付け ---
    ' The process's window among those the window manager lists (_NET_CLIENT_LIST); Zero when it
    ' has none. This program's own windows carry no _NET_WM_PID, so they are never found.
    Public Function MainWindowHandle(ByVal p As Process) As IntPtr
        Dim nitems, format As Integer
        Dim data As IntPtr = XGet(XDefaultRootWindow(Display), "_NET_CLIENT_LIST", nitems, format)
        Dim found As IntPtr = IntPtr.Zero
        For i As Integer = 0 To nitems - 1
            Dim w As IntPtr = Marshal.ReadIntPtr(data, i * IntPtr.Size)
            If XProperty(w, "_NET_WM_PID").ToInt32 = p.Id Then
                found = w
                Exit For
            End If
        Next
        If data <> IntPtr.Zero Then XFree(data)
        Return found
    End Function

    Public Function MainWindowTitle(ByVal p As Process) As String
        Dim w As IntPtr = MainWindowHandle(p)
        Dim title As String = XText(w, "_NET_WM_NAME")
        Return If(title <> "", title, XText(w, "WM_NAME"))
    End Function

    ' SendKeys.Send for the window in front, through XTest: "^", "+" and "%" hold Control, Shift
    ' and Alt for the next key, {ENTER} and {TAB} are those keys, any other character its own key.
    ' A paste on X asks the clipboard's owner, often this program, for the text, so this program
    ' keeps answering its messages a while before the next keys go, and they keep their order.
    Public Class SendKeys
        Private Shared ReadOnly Names As New Dictionary(Of String, String) From {
            {"^", "Control_L"}, {"+", "Shift_L"}, {"%", "Alt_L"}, {"ENTER", "Return"}, {"TAB", "Tab"}}

        Public Shared Sub Send(ByVal keys As String)
            Dim held As New List(Of Integer)
            Dim i As Integer = 0
            Do While i < keys.Length
                Dim key As String = keys(i)
                If key = "{" Then
                    key = keys.Substring(i + 1, keys.IndexOf("}"c, i + 1) - i - 1)
                    i += key.Length + 2
                Else
                    i += 1
                End If
                Dim name As String = Nothing
                ' A character's keysym is its Latin-1 code.
                Dim keysym As IntPtr = If(Names.TryGetValue(key, name), XStringToKeysym(name), New IntPtr(AscW(key)))
                Dim code As Integer = XKeysymToKeycode(Display, keysym)
                XTestFakeKeyEvent(XDisplay, code, True, IntPtr.Zero)
                If "^+%".Contains(key) Then
                    held.Add(code)
                    Continue Do
                End If
                XTestFakeKeyEvent(XDisplay, code, False, IntPtr.Zero)
                For Each modifier As Integer In held
                    XTestFakeKeyEvent(XDisplay, modifier, False, IntPtr.Zero)
                Next
                held.Clear()
            Loop
            XFlush(XDisplay)
            Dim limit As Date = Now.AddMilliseconds(200)
            Do While Now < limit
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
        End Sub
    End Class

    '--- the shell ---
    ' Opens a document, URL or mailto: address with the desktop's own program for it.
    Public Sub ShellExecute(ByVal name As String)
        Process.Start(New ProcessStartInfo("xdg-open", "'" & name.Replace("'", "'\''") & "'") With {.UseShellExecute = False})
    End Sub

    '--- regions ---
    Private Function Keep_Region(ByVal rgn As Region) As Integer
        Regions(NextRegion) = rgn
        NextRegion += 1
        Return NextRegion - 1
    End Function

    Public Function CreateRectRgn(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Integer
        Return Keep_Region(New Region(Rectangle.FromLTRB(x1, y1, x2, y2)))
    End Function

    Public Function CreateEllipticRgn(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Integer
        Dim path As New Drawing2D.GraphicsPath
        path.AddEllipse(Rectangle.FromLTRB(x1, y1, x2, y2))
        Return Keep_Region(New Region(path))
    End Function

    Public Function SetWindowRgn(ByVal hWnd As Integer, ByVal hRgn As Integer, ByVal bRedraw As Boolean) As Integer
        Dim c As Control = Control.FromHandle(New IntPtr(hWnd))
        If c Is Nothing OrElse Not Regions.ContainsKey(hRgn) Then Return 0
        c.Region = Regions(hRgn).Clone
        ' Mono clips only the painting to Region; the window itself takes its shape from XShape.
        Dim scans() As RectangleF = Regions(hRgn).GetRegionScans(New Drawing2D.Matrix)
        Dim rects(scans.Length * 4 - 1) As Short
        For i As Integer = 0 To scans.Length - 1
            rects(i * 4) = CShort(scans(i).X)
            rects(i * 4 + 1) = CShort(scans(i).Y)
            rects(i * 4 + 2) = CShort(scans(i).Width)
            rects(i * 4 + 3) = CShort(scans(i).Height)
        Next
        For Each w As IntPtr In {c.Handle, XParent(c.Handle)}
            If w <> IntPtr.Zero Then XShapeCombineRectangles(XDisplay, w, 0, 0, 0, rects, scans.Length, 0, 0)
        Next
        XFlush(XDisplay)
        If bRedraw Then c.Invalidate()
        ' The window owns the region now: the caller does not delete it.
        Regions(hRgn).Dispose()
        Regions.Remove(hRgn)
        Return 1
    End Function

    Public Function DeleteObject(ByVal hObject As Integer) As Integer
        Dim rgn As Region = Nothing
        If Not Regions.TryGetValue(hObject, rgn) Then Return 0
        Regions.Remove(hObject)
        rgn.Dispose()
        Return 1
    End Function

    '--- clipboard formats ---
    Public Class MyClipboard
        Public Function EMeta_Exist() As Boolean
            Return Clipboard.ContainsData(DataFormats.EnhancedMetafile)
        End Function

        Public Function GetEnhMetafileOnClipboard(ByVal hwnd As IntPtr) As Imaging.Metafile
            Dim data As Object = Clipboard.GetData(DataFormats.EnhancedMetafile)
            If TypeOf data Is IO.Stream Then Return New Imaging.Metafile(CType(data, IO.Stream))
            Return CType(data, Imaging.Metafile)
        End Function

        Public Function EMeta_File_Save(ByVal metafile As Imaging.Metafile, ByVal file As String) As Boolean
            Return False
        End Function

        Public Function EMeta_File_Get(ByVal file As String) As IntPtr
            Return New Imaging.Metafile(file).GetHenhmetafile
        End Function

        Public Sub EMeta_File_Get_Clip_ON(ByVal file As String)
            Clip_Add(DataFormats.EnhancedMetafile, New Imaging.Metafile(file))
        End Sub

        Public Function GetHTMLFormatData(ByVal hwnd As IntPtr) As String
            Dim data As Object = Clipboard.GetData(DataFormats.Html)
            If TypeOf data Is IO.MemoryStream Then Return System.Text.Encoding.UTF8.GetString(CType(data, IO.MemoryStream).ToArray)
            Return CStr(data)
        End Function

        Public Sub SetHTMLFormatData(ByVal hwnd As IntPtr, ByVal data As String)
            Clip_Add(DataFormats.Html, data)
        End Sub

        ' Adds one format to what is on the clipboard and keeps the formats that are there.
        Private Sub Clip_Add(ByVal format As String, ByVal value As Object)
            Dim current As IDataObject = Clipboard.GetDataObject
            Dim joined As New DataObject
            For Each have As String In current.GetFormats(False)
                joined.SetData(have, current.GetData(have, False))
            Next
            joined.SetData(format, value)
            Clipboard.SetDataObject(joined, True)
        End Sub
    End Class
End Module
