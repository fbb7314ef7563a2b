Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
''' <summary>
''' Holds the program-wide state: AppControl for settings, FMenu as the root whose TMenu children
''' are the menu items, and the message, colour and clipboard-format tables that Start_Set fills
''' before any menu file is read.
''' </summary>
Module 設定

    Public AppControl As kTraCtrl
    Public ClipColorControl As ColorCtrl
    Public GetCpFormat As GetClipFormat
    Public MsgTbl As MsgTable
    ''' <summary>
    ''' FMenu's FileNmTbl, DataTbl and workString index the images of the whole menu, including
    ''' those merged from added menu files at each child's AddOffset.
    ''' </summary>
    Public FMenu As Menu
    Public UnDoInfo As UnDoInformation
    Public TTipPos As Point
    Public FormMiniWidth As Integer
    Public FormMiniPlus As Integer
    Public TexPlus As Integer
    Public MenuPlus As Integer
    Public OnClipTimer As Integer
    Public WindowTitleN As Integer
    Public TargetName As String
    Public LevelEnt As Menu
    Public FolderName() As String = {"Image"}
    Public PreProName As String = ""
    Public HelpOnline As String = "http://www.vendor.example/help/KHelp/top.html"

    Public DeleAutoWriteFormShow As Dele_Auto_Write_Form_Show

    Public Delegate Sub Dele_Auto_Write_Form_Show()

    Public Structure ColorCtrl
        Public Main As Color
        Public ClipGet As Color
        Public BtnDnNull As Color
        Public BtnDnExist As Color
        Public AutoClip As Color
        Public AddMenu As Color
        Public Null As Color
        Public Err As Color
        Public Mail As Color
        Public Url As Color
        Public File As Color
        Public Sub StSet()
            Main = Color.FromKnownColor(KnownColor.Control)
            ClipGet = Color.Gold
            BtnDnNull = Color.PaleGreen
            BtnDnExist = Color.White
            AutoClip = Color.LightSalmon
            AddMenu = Color.DeepSkyBlue
            Null = Color.LightPink
            Err = Color.Red
            Mail = Color.Goldenrod
            Url = Color.MediumTurquoise
            File = Color.Plum
        End Sub
    End Structure

    Public Structure GetClipFormat
        Dim ExcelFormat As String
        Dim RapidFormat As String
        Dim JWCadFormat As String
        Dim EmbedSource As String
        Dim ObjectDescriptor As String
        Dim LinkSource As String
        Dim LinkSourceDescriptor As String
        Dim ObjectLink As String
        Public Sub StSet()
            ExcelFormat = "XML Spreadsheet"
            RapidFormat = "WCAD Native Clipboard Format"
            JWCadFormat = "Jw_win"
            EmbedSource = "Embed Source"
            ObjectDescriptor = "Object Descriptor"
            LinkSource = "Link Source"
            LinkSourceDescriptor = "Link Source Descriptor"
            ObjectLink = "ObjectLink" '△※ライブラリ等にアクセスすると表示される
        End Sub
    End Structure

    ''' <summary>
    ''' Message texts passed to MsgBox; StSet must have run before menu files are read or written,
    ''' since those procedures show MenuNon and ZeroData.
    ''' </summary>
    Public Structure MsgTable
        Dim Auto As String
        Dim MNull As String
        Dim FDlgCap As String
        Dim FDlgUse As String
        Dim FDlgAdd As String
        Dim FDlgSve As String
        Dim FDlgMke As String
        Dim ZeroData As String
        Dim NonFile As String
        Dim MenuUsing As String
        Dim ImgSaveErr As String
        Dim EmptyMenu As String
        Dim InputError As String
        Dim InputMaxError As String
        Dim BMapText As String
        Dim RCadData As String
        Dim JCanData As String
        Dim MetaData As String
        Dim ObjectData As String
        Dim DoMsg As String
        Dim MailTo As String
        Dim HomePage As String
        Dim DoMailSend As String
        Dim DoUrlOpen As String
        Dim DoFileOpen As String
        Dim EntClip As String
        Dim MenuReWrite As String
        Dim MenuClear As String
        Dim ExistMenuUse As String
        Dim MenuNon As String
        Dim MenuMkSlct As String
        Dim StartMsg As String
        Public Sub StSet()

            Auto = "自動保存"
            MNull = "保存するﾃﾞｰﾀがありません。"
            FDlgCap = "ﾒﾆｭｰﾌｫﾙﾀﾞｰの選択"
            FDlgUse = "使用するﾒﾆｭｰﾌｫﾙﾀﾞｰを指定してください。"
            FDlgAdd = "追加するﾒﾆｭｰﾌｫﾙﾀﾞｰを指定してください。"
            FDlgSve = "保存するﾒﾆｭｰﾌｫﾙﾀﾞｰを指定してください。"
            FDlgMke = "ﾒﾆｭｰﾌｫﾙﾀﾞｰを作成または指定してください。" & ControlChars.CrLf & ControlChars.CrLf & _
                     "ﾌｫﾙﾀﾞｰには自分でわかりやすい名前を付けてください。"
            ZeroData = "ﾒﾆｭｰにﾃﾞｰﾀがありません。"
            NonFile = "ﾒﾆｭｰﾌｧｲﾙがありません。"
            MenuUsing = "使用中のﾒﾆｭｰは追加で開けません。"
            ImgSaveErr = "ｲﾒｰｼﾞの登録に失敗しました。"
            EmptyMenu = "（空項目）"
            InputError = "入力に誤りがあります。"
            InputMaxError = "取得ﾃﾞｰﾀが最大ｻｲｽﾞを超えています。"
            BMapText = "画像系ﾃﾞｰﾀ"
            RCadData = "図脳CADﾃﾞｰﾀ"
            JCanData = "JW_CADﾃﾞｰﾀ"
            MetaData = "ﾒﾀﾌｧｲﾙﾃﾞｰﾀ"
            ObjectData = "ｵﾌﾞｼﾞｪｸﾄﾃﾞｰﾀ"
            DoMsg = "動作"
            MailTo = "mailto:"
            HomePage = "HomePage : "
            DoMailSend = "ﾒｰﾗｰを起動する"
            DoUrlOpen = "ﾌﾞﾗｳｻﾞを起動する"
            DoFileOpen = "ﾌｧｲﾙを開く"
            EntClip = "ｸﾘｯﾌﾟﾎﾞｰﾄﾞへ登録"
            MenuReWrite = "ﾒﾆｭｰﾌｧｲﾙを上書きします。"
            MenuClear = "既存のﾒﾆｭｰﾌｧｲﾙをｸﾘｱします。"
            ExistMenuUse = "既存のﾒﾆｭｰﾌｧｲﾙを使用します。"
            MenuNon = "ﾒﾆｭｰﾌｧｲﾙが有りません。" & ControlChars.CrLf & _
                      "使用中ﾒﾆｭｰ名でﾒﾆｭｰﾌｧｲﾙを作成します。" & ControlChars.CrLf & _
                      "" & ControlChars.CrLf & _
                      "画像系ﾃﾞｰﾀは保存されませんので" & ControlChars.CrLf & _
                      "ｴﾗｰﾒﾆｭｰになるかもしれません。"
            MenuMkSlct = "ﾒﾆｭｰﾌｧｲﾙが有りません。" & ControlChars.CrLf & _
                         "ﾒﾆｭｰﾌｫﾙﾀﾞｰを作成または選択してください。" & ControlChars.CrLf & _
                         "" & ControlChars.CrLf & _
                         "ﾌｫﾙﾀﾞｰ内にﾃﾞｰﾀを作成しますので、" & ControlChars.CrLf & _
                         "ｺﾋﾟｰ、移動等をする場合は、ﾌｫﾙﾀﾞｰごと管理をしてください。"
            StartMsg = "初期設定は終わりました。" & ControlChars.CrLf & _
                               "けっとらが使用できます。"
        End Sub
    End Structure

    Public Structure UnDoInformation
        Dim UnDoNo As Integer
        Dim ExistNo As Integer
        Dim Idx As Integer
        Dim Info() As Integer
        Dim UnDoStream() As System.IO.MemoryStream

        Public Sub StSet()

            ' Five undo slots; Info starts as 0,1,2,3,4 and every UnDoStream entry starts as
            ' Nothing.
            UnDoNo = 5
            ' ExistNo and Idx start at -999, outside the slot range 0 to 4.
            ExistNo = -999
            Idx = -999
            ReDim Info(UnDoNo - 1)
            For i As Integer = 0 To UnDoNo - 1
                Info(i) = i
            Next
            ReDim UnDoStream(UnDoNo - 1)
        End Sub
    End Structure

    'クラス定数定義
    Public Enum Folder As Integer
        Image
        Menu
        FName
    End Enum

    Public Enum BallColor As Integer
        Blue
        Green
        Pink
        Red
        Yellow
    End Enum

    Public Enum SvFormat As Integer
        'ﾒｲﾝﾒﾆｭｰの属性
        Err = -999
        Null = -500
        TxLen = 15

        Text = 10
        BMap = 20
        File = 30
        Html = 40
        CAD = 50
        Obj = 60

        Menu = 200

        ''' <summary>
        ''' Add marks a child item built from another menu file: Add_Menu_File_Read sets it, and
        ''' Add_Image_from_ImFile merges images only for children carrying it.
        ''' </summary>
        Add = 500

        Auto = 1000
    End Enum

    ''' <summary>
    ''' Several names below are aliases with the same value, e.g. ﾌｫﾙﾀﾞ登録 and 下層移動 are both 40, so
    ''' code cannot tell them apart.
    ''' </summary>
    Public Enum MenuOperation As Integer
        NG = -999
        Null = -10

        登録 = 10
        挿入 = 20
        上書き = 30
        下層移動 = 40
        名前変更 = 50
        テキスト入力 = 55
        テキスト変更 = 56
        ﾃｷｽﾄ登録 = テキスト入力
        ﾃｷｽﾄ変更 = テキスト変更
        ﾌﾞｯｸﾏｰｸ登録 = 名前変更
        ﾌｫﾙﾀﾞ登録 = 下層移動

        空項目へ登録 = 60
        空項目の登録 = 61
        空項目の挿入 = 62
        階層登録 = 70
        コピー = 80
        切り取り = 81
        削除 = 90
        自動貼り付け先設定 = 100
        画像データ保存 = 110

        動作 = 120

        Menu = 200
        Tool = 210

        NewMenu = 300

        Clip = 500
        OK = 999
    End Enum

    Public Enum OperationScope As Integer
        Null = -10
        Top = 10
        Bottom = 20
        All = 100

        URL = 200
        Mail = 210
        FileOpen = 220

        UnDo = -500
        ReDo = 500

        TEMP = 400
    End Enum

    Public Sub Start_Set(ByVal K_Form As MainForm, ByVal F_Menu As ToolStripMenuItem)
        ' Order matters: names, colours, formats and messages are set first, stored settings are
        ' read next, then AppControl.StSet fills the remaining values without touching what
        ' Ctrl_File_Read loaded.
        Try
            AppControl.LoadSet()
            ClipColorControl.StSet()
            GetCpFormat.StSet()
            MsgTbl.StSet()
            ' Assigning Nothing to the structure resets every field to its default, arrays
            ' included, before StSet sets up an empty item.
            FMenu = Nothing
            FMenu.StSet()

            Call Ctrl_File_Read()
            AppControl.StSet()

            AppControl.TTipPos.X = 0
            ' The tooltip position starts at the form's left edge, at a height equal to the form's
            ' height.
            AppControl.TTipPos.Y = K_Form.Height

            AppControl.TempMenu = Nothing
            AppControl.MenuCtrl = Nothing

            AppControl.TempMenu.OpeN = MenuOperation.Null
            AppControl.ClipChkFlg = False

            ' A stored menu path is loaded; when Image_File_Ctrl returns True the menu is written
            ' back to the same file with 上書き.
            If Not AppControl.UseMenuFile Is Nothing Or AppControl.UseMenuFile <> "" Then
                Call Menu_File_Read(K_Form, AppControl.UseMenuFile)
                If Image_File_Ctrl() Then
                    Call Menu_File_Write(AppControl.UseMenuFile, MenuOperation.上書き)
                End If
            End If
            ' The undo table is reset after loading, and FMenu, now holding the loaded menu, is
            ' passed to UnDo_Ent with scope Top.
            UnDoInfo.StSet()
            Call UnDo_Ent(FMenu, UnDoInfo, OperationScope.Top)
        Catch ex As Exception
            ' As in the other procedures here, any exception is shown with the procedure name
            ' appended, and the remaining steps are skipped.
            MsgBox(ex.Message & " Start_Set")
        End Try
    End Sub
    Public Sub Ctrl_File_Read()
        Try

            ' The setting holds the comma-joined values written by Ctrl_File_Write; an empty
            ' setting splits into one element and so gets the defaults.
            Dim Strs() As String = My.Settings.kTraCtrl.Split(CChar(","))
            ' The menu file path (first) and the joining symbol (last) may hold commas; the twelve
            ' fields between them never do, so the path ends where their shape begins.
            If Strs.Length > 14 Then
                ' PathParts counts the leading pieces that belong to the path and grows until the
                ' next 12 pieces fit the pattern, where each [01] must be a single 0 or 1 and each
                ' #* must start with a digit; the bound keeps at least one piece after the 12
                ' fields for the symbol.
                Dim PathParts As Integer = 1
                Do While PathParts < Strs.Length - 13 AndAlso
                    Not String.Join(",", Strs, PathParts, 12) Like "[01],#*,#*,[01],[01],[01],#*,#*,#*,[01],#*,[01]"
                    PathParts += 1
                Loop
                ' Example: path C:\a,b\kMenu with symbol \ gives 15 pieces; PathParts stops at 2,
                ' so the path is rejoined from pieces 0 and 1, the fields are pieces 2 to 13, and
                ' the symbol is piece 14.
                Strs = {String.Join(",", Strs, 0, PathParts)}.Concat(Strs.Skip(PathParts).Take(12)).Concat(
                    {String.Join(",", Strs, PathParts + 12, Strs.Length - PathParts - 12)}).ToArray
            End If
            ' Any other count leaves the split values unused, and FileDataSet sets the defaults
            ' instead.
            If Strs.Length = 14 Then
                AppControl.UseMenuFile = Strs(0)
                AppControl.AutoClip = String_Bool(Strs(1))
                ' Integer.Parse throws on a non-numeric field; the Catch then leaves the fields
                ' assigned before it with their new values and the rest unchanged.
                AppControl.AutoClipNo = Integer.Parse(Strs(2))

                AppControl.FormChangeTime = Integer.Parse(Strs(3))
                AppControl.WEntChk = String_Bool(Strs(4))
                AppControl.TopMost = String_Bool(Strs(5))
                AppControl.SizeLimitOn = String_Bool(Strs(6))
                AppControl.SizeLimit = Integer.Parse(Strs(7))
                AppControl.BallIcon = String_Color(Strs(8))
                AppControl.BallGetIcon = String_Color(Strs(9))
                AppControl.AutoWrite = String_Bool(Strs(10))
                AppControl.SendKey = Integer.Parse(Strs(11))
                AppControl.LVEntDiv = String_Bool(Strs(12))
                AppControl.LVEntChr = Strs(13)

            Else
                AppControl.FileDataSet()
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " Ctrl_File_Read")
        End Try

    End Sub
    Public Sub Ctrl_File_Write(ByVal OutCtrl As kTraCtrl)
        Try
            ' Field order must match Ctrl_File_Read: the path comes first and LVEntChr last, the
            ' two places where the reader tolerates commas.
            Dim ss As String = OutCtrl.UseMenuFile & "," & Bool_String(OutCtrl.AutoClip) & "," & _
                               OutCtrl.AutoClipNo.ToString & "," & OutCtrl.FormChangeTime.ToString & "," & _
                               Bool_String(OutCtrl.WEntChk) & "," & Bool_String(OutCtrl.TopMost) & "," & _
                               Bool_String(OutCtrl.SizeLimitOn) & "," & OutCtrl.SizeLimit.ToString & "," & _
                               Color_String(OutCtrl.BallIcon) & "," & Color_String(OutCtrl.BallGetIcon) & "," & _
                               Bool_String(OutCtrl.AutoWrite) & "," & OutCtrl.SendKey.ToString & "," & _
                               Bool_String(OutCtrl.LVEntDiv) & "," & OutCtrl.LVEntChr.ToString
            My.Settings.kTraCtrl = ss
            ' Save writes the setting so that the next start reads it in Ctrl_File_Read.
            My.Settings.Save()
        Catch ex As Exception
            MsgBox(ex.Message & " Ctrl_File_Write")
        End Try
    End Sub

    Public Sub Menu_File_Write(ByVal FileName As String, ByVal Ope As MenuOperation)

        ' A Nothing or empty name returns without writing; VB compares Nothing as equal to an
        ' empty string.
        If FileName Is Nothing Or FileName = "" Then
            Exit Sub
        End If
        Dim M_Stream As FileStream
        Dim B_Formatter As BinaryFormatter
        Dim OutMenu() As Menu
        Dim D_Menu As Menu
        Try
            ' Ope decides the preparation: NewMenu and 上書き make sure the menu folder exists, and
            ' 登録 confirms any replacement and copies images from the current menu's folder; other
            ' values go straight to the write.
            Select Case Ope
                Case MenuOperation.NewMenu
                    Dim D_Name As String = Dir_Name_Get(FileName, Folder.Menu)
                    If Not System.IO.Directory.Exists(D_Name) Then
                        System.IO.Directory.CreateDirectory(D_Name)
                    End If
                Case MenuOperation.上書き
                    If Not System.IO.File.Exists(FileName) Then
                        ' The message is shown, but the write still goes on and creates the file.
                        MsgBox(MsgTbl.MenuNon)
                    End If
                    Dim D_Name As String = Dir_Name_Get(FileName, Folder.Menu)
                    If Not System.IO.Directory.Exists(D_Name) Then
                        System.IO.Directory.CreateDirectory(D_Name)
                    End If
                Case MenuOperation.登録

                    If System.IO.File.Exists(FileName) Then
                        ' When the target exists, Cancel returns without writing, and so does
                        ' choosing the current menu file itself after confirming.
                        If MsgBox(MsgTbl.MenuReWrite, MsgBoxStyle.OkCancel) = vbCancel Then
                            Exit Sub
                        End If
                        If FileName = AppControl.UseMenuFile Then
                            Exit Sub
                        End If
                    End If
                    Dim SaveDir As String = Dir_Name_Get(FileName, Folder.Image)
                    Dim D_info As System.IO.DirectoryInfo
                    ' CreateDirectory returns the existing folder without error when it is already
                    ' there.
                    D_info = System.IO.Directory.CreateDirectory(SaveDir)

                    'ｲﾒｰｼﾞﾌｧｲﾙのｺﾋﾟｰ
                    Dim LoadDir As String = Dir_Name_Get(AppControl.UseMenuFile, Folder.Image)
                    Dim ip As Integer
                    ' If yields -1 when FileNmTbl is Nothing, so the loop runs zero times.
                    For ip = 0 To If(FMenu.FileNmTbl Is Nothing, -1, FMenu.FileNmTbl.Length - 1)
                        If FMenu.FileNmTbl(ip) Then
                            ' Images are stored with their index as file name, so copying under
                            ' the same name keeps each index valid in the new folder.
                            Dim In_File As String = LoadDir & "\" & ip.ToString
                            If System.IO.File.Exists(In_File) Then
                                System.IO.File.Copy(LoadDir & "\" & ip.ToString, _
                                                    SaveDir & "\" & ip.ToString, True)
                            Else
                                ' A flagged image missing from the source folder has its flag
                                ' cleared in FMenu itself, so the saved menu no longer refers to
                                ' it.
                                FMenu.FileNmTbl(ip) = False
                            End If
                        End If
                    Next
            End Select

            ' Every Ope path ends with the target's image folder present.
            If Not System.IO.Directory.Exists(Dir_Name_Get(FileName, Folder.Image)) Then
                System.IO.Directory.CreateDirectory(Dir_Name_Get(FileName, Folder.Image))
            End If

            OutMenu = Nothing
            Call Get_FOut_Menu(FMenu, OutMenu, "0", MenuOperation.登録)
            ' D_Menu keeps what Menu_Ctrl_Get returns for FMenu; the Finally below passes it back
            ' through Menu_Ctrl_Set even when serialization throws.
            D_Menu = Menu_Ctrl_Get(FMenu)
            ' UseMenuFile still names the previous menu file here, so OutMenu_Clean checks images
            ' in that file's folder; it switches to FileName only after the write.
            Call OutMenu_Clean(OutMenu(0), AppControl.UseMenuFile)

            B_Formatter = New BinaryFormatter()
            ' The menu is serialized in memory first, so a failure leaves the file as it was.
            Dim M_Memory As New MemoryStream
            Try
                B_Formatter.Serialize(M_Memory, OutMenu)
            Finally
                Menu_Ctrl_Set(FMenu, D_Menu)
            End Try
            ' FileMode.Create replaces any existing file, and the buffered bytes are then copied
            ' into it in one step.
            M_Stream = New FileStream(FileName, FileMode.Create)
            M_Memory.WriteTo(M_Stream)
            M_Stream.Close()
            M_Stream.Dispose()
            ' Only after a successful write does the new path become current and get stored in the
            ' settings.
            AppControl.UseMenuFile = FileName
            Ctrl_File_Write(AppControl)
        Catch ex As Exception
            MsgBox(ex.Message & " Menu_File_Write")
        End Try

    End Sub

    Public Sub Menu_File_Read(ByVal K_Form As MainForm, ByVal FileName As String)
        Try
            ' A missing file returns silently, leaving FMenu and UseMenuFile as they were.
            If Not System.IO.File.Exists(FileName) Then
                Exit Sub
            End If
            Dim M_Stream As FileStream
            Dim B_Formatter As BinaryFormatter
            Dim In_Menu() As Menu
            B_Formatter = New BinaryFormatter()
            ' Menu_File_Binder is set as the formatter's Binder, so type resolution during
            ' Deserialize goes through it.
            B_Formatter.Binder = New Menu_File_Binder
            In_Menu = Nothing
            M_Stream = New FileStream(FileName, FileMode.Open)
            Using M_Stream
                ' The cast requires the file to hold a Menu array such as Menu_File_Write
                ' serializes; Using closes the file even when Deserialize throws.
                In_Menu = CType(B_Formatter.Deserialize(M_Stream), Menu())
            End Using
            ' FMenu is reset to all defaults before being filled, so nothing from the previous
            ' menu remains.
            FMenu = Nothing
            Call FMenu_from_GetFileData(FMenu, In_Menu)
            ' UseMenuFile must be set before Image_from_ImFile, which loads images from that
            ' file's Image folder.
            AppControl.UseMenuFile = FileName
            Call Image_from_ImFile(FMenu)
            Call MenuTbl_Clean(FMenu, MenuOperation.Null)
            Call Make_Menu_From_FMenu(K_Form)

            Call Ctrl_File_Write(AppControl)

        Catch ex As Exception
            MsgBox(ex.Message & " Menu_File_Read")
        End Try
    End Sub

    Public Sub Add_Menu_File_Read(ByVal K_Form As MainForm, ByVal FileName As String, ByRef InMenu As Menu)
        Try
            If Not System.IO.File.Exists(FileName) Then
                Exit Sub
            End If
            Dim B_Formatter As New BinaryFormatter()
            B_Formatter.Binder = New Menu_File_Binder
            Dim In_Menu() As Menu = Nothing
            Using M_Stream As New FileStream(FileName, FileMode.Open)
                In_Menu = CType(B_Formatter.Deserialize(M_Stream), Menu())
            End Using
            ' Nothing or a one-element array counts as a menu without items and shows ZeroData.
            If In_Menu Is Nothing OrElse In_Menu.Length = 1 Then
                MsgBox(MsgTbl.ZeroData)
                Exit Sub
            End If
            Dim D_Menu As Menu = Nothing
            Call FMenu_from_GetFileData(D_Menu, In_Menu)
            ' The new item is marked Add with a negative AddOffset so that Add_Image_from_ImFile
            ' places its images, and IMageFile keeps the source path.
            D_Menu.DataAtbt = SvFormat.Add
            D_Menu.AddOffset = -999
            D_Menu.IMageFile = FileName
            ' The second-to-last path piece is the folder holding the file, e.g.
            ' C:\menus\Work\kMenu gives Work; a name without any separator makes the index -1 and
            ' throws.
            Dim N_Menu() As String = FileName.Split(CChar("\"), CChar("/"))
            FMenu.Idx = "1"
            Call FMenu_Tbl_Set(K_Form, FMenu, D_Menu, MenuOperation.挿入, N_Menu(N_Menu.Length - 2))
            ' Images are merged only after the insert, since Add_Image_from_ImFile looks for Add
            ' children in FMenu.TMenu.
            Call Add_Image_from_ImFile(FMenu, FileName)
            Call EntMenu_AddChange(FMenu, FileName)
            Call MenuTbl_Clean(FMenu, MenuOperation.Null)
            Call Menu_Body_ReWrite(K_Form)
            Call Ctrl_File_Write(AppControl)

        Catch ex As Exception
            MsgBox(ex.Message & " Add_Menu_File_Read")
        End Try
    End Sub
    Public Sub Get_Metafile(ByVal filename As String, ByRef DataTbl As Object, ByRef workString As String)
        Try
            Dim finfo As New System.IO.FileInfo(filename)
            ' Size in KB is bytes/1024 plus 0.5, rounded by Math.Round's default to-even rule and
            ' shown with thousands separators: 1500 bytes gives 1.96 and so 2, 1,500,000 bytes
            ' gives 1465.3 and so 1,465, and exactly 2048 bytes gives 2.5 and so 2.
            Dim Kb As String = Math.Round(finfo.Length / 1024 + 0.5, 0).ToString("#,##0")
            'MSクリップボード操作ｸﾗｽｽﾄｱ作成
            Dim Meta As New API関係.MyClipboard
            'MSクリップボード操作ｸﾗｽにてイメージ取得
            Dim metafile As New System.Drawing.Imaging.Metafile(Meta.EMeta_File_Get(filename), True)
            'イメージをﾒﾆｭｰに表示
            DataTbl = metafile.GetThumbnailImage(AppControl.ImageSize, AppControl.ImageSize, Nothing, IntPtr.Zero)
            ' Example text: 640×480 (2 KB).
            workString = metafile.Size.Width.ToString & "×" & _
                         metafile.Size.Height.ToString & _
                         " (" & Kb & " KB)"
            'ﾒﾀﾌｧｲﾙ情報を獲得するインスタンスの破棄
            metafile.Dispose()
        Catch ex As Exception
            ' If opening or decoding fails, DataTbl and workString are left as the caller passed
            ' them.
            MsgBox(ex.Message & " Get_Metafile")
        End Try


    End Sub
    Public Sub Get_Bitmap(ByVal filename As String, ByRef DataTbl As Object, ByRef workString As String)
        Try
            Dim bytBuffer() As Byte

            Dim imagStream As System.IO.FileStream
            imagStream = New System.IO.FileStream( _
                                     filename, _
                                     System.IO.FileMode.Open, _
                                     System.IO.FileAccess.Read)
            ' FileStreamからIO.BinaryReaderを作成
            Dim imagData As System.IO.BinaryReader
            ' The whole file is read into memory and closed before decoding, so the image does not
            ' keep the file open.
            imagData = New System.IO.BinaryReader(imagStream)
            ' IO.BinaryReaderからバイト配列
            bytBuffer = imagData.ReadBytes( _
                                     CType(imagStream.Length, Integer))
            imagData.Close()
            imagStream.Close()
            imagStream.Dispose()
            ' MemoryStreamにバイト配列を渡す
            Dim imagMemoryStream As System.IO.MemoryStream
            imagMemoryStream = New System.IO.MemoryStream(bytBuffer)
            Dim finfo As New System.IO.FileInfo(filename)
            Dim Kb As String = Math.Round(finfo.Length / 1024 + 0.5, 0).ToString("#,##0")
            ' MemoryStreamをDrawing.Image オブジェクトに　
            Dim img As System.Drawing.Image
            img = System.Drawing.Image.FromStream( _
                               imagMemoryStream)
            DataTbl = img.GetThumbnailImage(AppControl.ImageSize, AppControl.ImageSize, Nothing, IntPtr.Zero)
            workString = img.Size.Width.ToString & "×" & _
                         img.Size.Height.ToString & _
                         " (" & Kb & " KB)"
            ' The memory stream is closed only after img is disposed, since an Image made by
            ' FromStream needs its stream while it lives; the thumbnail is a separate image.
            img.Dispose()
            imagMemoryStream.Close()
            imagMemoryStream.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & " Get_Bitmap")
        End Try
    End Sub

    Public Sub Get_Dib(ByVal filename As String, ByRef DataTbl As Object, ByRef workString As String)
        Try
            Dim B_Formatter As New BinaryFormatter()
            B_Formatter.Binder = New Menu_File_Binder
            ' A Dib image file holds a MemoryStream serialized by BinaryFormatter, read through
            ' the same Binder as menu files; CreateBitmapFromDIB turns its bytes into the image.
            Dim M_Stream As New FileStream(filename, FileMode.Open)
            Dim mem As System.IO.MemoryStream
            Using M_Stream
                mem = CType(B_Formatter.Deserialize(M_Stream), System.IO.MemoryStream)
            End Using

            Dim finfo As New System.IO.FileInfo(filename)
            ' Kb uses the file size, which includes the serialized wrapper around the bitmap
            ' bytes.
            Dim Kb As String = Math.Round(finfo.Length / 1024 + 0.5, 0).ToString("#,##0")

            Dim img As System.Drawing.Image = CreateBitmapFromDIB(mem)
            DataTbl = img.GetThumbnailImage(AppControl.ImageSize, AppControl.ImageSize, Nothing, IntPtr.Zero)
            workString = img.Size.Width.ToString & "×" & _
                         img.Size.Height.ToString & _
                         " (" & Kb & " KB)"
            img.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & " Get_Dib")
        End Try
    End Sub
    Public Sub Image_from_ImFile(ByRef InMenu As Menu)
        Try

            If InMenu.FileNmTbl Is Nothing Then
                Exit Sub
            End If
            ' ReDim drops any earlier thumbnails and sizes DataTbl and workString to FileNmTbl's
            ' length, so the three stay index-aligned.
            ReDim InMenu.DataTbl(InMenu.FileNmTbl.Length - 1)
            ReDim InMenu.workString(InMenu.FileNmTbl.Length - 1)

            ' Images come from the folder of AppControl.UseMenuFile, which callers set beforehand.
            Dim LoadDir As String = Dir_Name_Get(AppControl.UseMenuFile, Folder.Image) & "\"

            Dim ip As Integer

            For ip = 0 To InMenu.FileNmTbl.Length - 1
                If InMenu.FileNmTbl(ip) Then

                    Dim In_File As String = LoadDir & ip.ToString
                    If System.IO.File.Exists(In_File) Then
                        Dim sb As New System.Text.StringBuilder
                        ' The format for index ip is looked up in FMenu; only EnhancedMetafile,
                        ' Bitmap and Dib are loaded, and any other format leaves DataTbl(ip)
                        ' Nothing with its flag still set.
                        MenuTbl_Img_Format_Get(FMenu, ip, MenuOperation.Null, sb)
                        Dim DtaFmt As String = sb.ToString
                        Select Case DtaFmt

                            Case DataFormats.EnhancedMetafile
                                Call Get_Metafile(In_File, InMenu.DataTbl(ip), InMenu.workString(ip))
                            Case DataFormats.Bitmap
                                Call Get_Bitmap(In_File, InMenu.DataTbl(ip), InMenu.workString(ip))
                            Case DataFormats.Dib
                                Call Get_Dib(In_File, InMenu.DataTbl(ip), InMenu.workString(ip))
                        End Select
                    Else
                        ' A flagged index whose file is missing is cleared, so OutMenu_Clean and
                        ' later saves skip it.
                        InMenu.FileNmTbl(ip) = False
                        InMenu.DataTbl(ip) = Nothing
                    End If

                Else
                    InMenu.DataTbl(ip) = Nothing
                End If
            Next
            System.GC.Collect()
        Catch ex As Exception
            MsgBox(ex.Message & " Image_from_ImFile")
        End Try
    End Sub
    Public Sub Add_Image_from_ImFile(ByRef InMenu As Menu, ByVal ImgFileName As String)
        Try
            Dim ia As Integer
            ' Children are scanned from index 1; the first Add child that already has an offset
            ' ends the scan, and a new Add child without an image table ends the whole procedure.
            For ia = 1 To InMenu.TMenu.Length - 1
                If InMenu.TMenu(ia).DataAtbt = SvFormat.Add Then
                    With InMenu.TMenu(ia)
                        If .AddOffset >= 0 Then
                            Exit For
                        End If
                        If .FileNmTbl Is Nothing Then
                            Exit Sub
                        End If

                        ' In_Offset becomes one past the last True flag in the parent, e.g. flags
                        ' True,False,True,False give 3, and a table with no True flag gives 0.
                        Dim In_Offset As Integer = 0
                        If InMenu.FileNmTbl Is Nothing Then
                            ReDim InMenu.FileNmTbl(0)
                        End If

                        Dim ip As Integer
                        For ip = InMenu.FileNmTbl.Length - 1 To 0 Step -1
                            If InMenu.FileNmTbl(ip) Then
                                In_Offset = ip + 1
                                Exit For
                            End If
                        Next
                        .AddOffset = In_Offset
                        Dim SvLen As Integer = .FileNmTbl.Length
                        ' The parent table is resized to offset plus the child's length: offset 3
                        ' and a child table of 4 give length 7, with the child's indexes 0 to 3
                        ' stored at 3 to 6.
                        ReDim Preserve InMenu.FileNmTbl(.AddOffset + SvLen - 1)
                        ReDim Preserve InMenu.DataTbl(InMenu.FileNmTbl.Length - 1)
                        ReDim Preserve InMenu.workString(InMenu.FileNmTbl.Length - 1)
                        ' Source images come from the added file's own Image folder under the
                        ' child's index it, and their thumbnails go to the parent's index ix.
                        Dim LoadDir As String = Dir_Name_Get(ImgFileName, Folder.Image) & "\"
                        Dim ix As Integer = .AddOffset
                                    Dim it As Integer
                        For it = 0 To .FileNmTbl.Length - 1
                            InMenu.FileNmTbl(ix) = .FileNmTbl(it)
                            If .FileNmTbl(it) Then
                                Dim In_File As String = LoadDir & it.ToString
                                If System.IO.File.Exists(In_File) Then
                                    Dim sb As New System.Text.StringBuilder
                                    MenuTbl_Img_Format_Get(FMenu, it, MenuOperation.Null, sb)
                                    Dim DtaFmt As String = sb.ToString
                                    Select Case DtaFmt

                                        Case DataFormats.EnhancedMetafile
                                            Call Get_Metafile(In_File, InMenu.DataTbl(ix), InMenu.workString(ix))
                                        Case DataFormats.Bitmap
                                            Call Get_Bitmap(In_File, InMenu.DataTbl(ix), InMenu.workString(ix))
                                        Case DataFormats.Dib
                                            Call Get_Dib(In_File, InMenu.DataTbl(ix), InMenu.workString(ix))
                                    End Select
                                Else
                                    .FileNmTbl(it) = False
                                End If

                            Else
                                InMenu.DataTbl(ix) = Nothing
                            End If

                            ix += 1
                        Next
                    End With
                End If
            Next
            System.GC.Collect()
        Catch er As Exception
            MsgBox(er.Message & " Add_Image_from_ImFile")
        End Try

    End Sub

    ''' <summary>
    ''' Applied to the first element of the array Menu_File_Write serializes: thumbnails and size
    ''' texts are dropped, because Image_from_ImFile rebuilds them on reading, and flags whose file
    ''' is missing from FileName's image folder are cleared.
    ''' </summary>
    Private Sub OutMenu_Clean(ByRef OutMenu As Menu, ByVal FileName As String)
        If OutMenu.FileNmTbl Is Nothing Then
            Exit Sub
        End If
        Try
            OutMenu.DataTbl = Nothing
            OutMenu.workString = Nothing
            Dim In_File As String
            Dim SaveDir As String = Dir_Name_Get(FileName, Folder.Image) & "\"
            Dim ip As Integer
            For ip = 0 To OutMenu.FileNmTbl.Length - 1
                If OutMenu.FileNmTbl(ip) Then
                    In_File = SaveDir & ip.ToString
                    If System.IO.File.Exists(In_File) = False Then
                        OutMenu.FileNmTbl(ip) = False
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message & " OutMenu_Clean")
        End Try

    End Sub


End Module
