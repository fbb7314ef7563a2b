Partial Module 設定
    <Serializable()> _
    Public Structure kTraCtrl
        '起動時読み込み構造体
        Public Sub LoadSet()
            ' LoadSet sets only fixed names and paths; Start_Set calls it first and StSet calls it
            ' again, so these values are rebuilt at each reset rather than stored.
            ExeName = "kTra.exe"
            kFilename = "kTra.kTr"
            MenuFileName = "kMenu"
            Menuatbt = "pkTr"
            kTra = "けっとら"

            Dim s As String = System.Reflection.Assembly.GetExecutingAssembly().Location
            ' Strips the file name from the assembly path and keeps the trailing separator, e.g.
            ' C:\app\kTra.exe gives C:\app\.
            Dim exeDir As String = s.Substring(0, s.Length - System.IO.Path.GetFileName(s).Length)
            ' Reads kFilename from the module-level AppControl, not from this instance, so it
            ' matches the value just set only when LoadSet runs on AppControl itself, as Start_Set
            ' does.
            SysCtrlFileName = exeDir & 設定.AppControl.kFilename

            Dim kTraName As String = exeDir

            HomePage = "http://www.vendor.example/"

        End Sub
        '起動時読み込み構造体
        Public Sub FileDataSet()
            ' Defaults for the values Ctrl_File_Write stores; Ctrl_File_Read falls back to them
            ' when the stored setting does not split into 14 fields.
            UseMenuFile = ""
            AutoClip = True
            AutoClipNo = 10
            FormChangeTime = 10000

            WEntChk = True
            TopMost = True
            SizeLimitOn = True
            SizeLimit = 200
            BallIcon = BallColor.Green
            BallGetIcon = BallColor.Yellow
            AutoWrite = False
            SendKey = 0
            LVEntDiv = False '可動ﾒﾆｭｰ親子結合操作する場合True
            ' LVEntChr is the last stored field and may contain commas, which Ctrl_File_Read
            ' allows for when splitting.
            LVEntChr = "\" '可動ﾒﾆｭｰ連結記号の設定
        End Sub

        'ゲット・リセット時初期化構造体
        Public Sub StSet()
            'パラメータ可変無し
            LoadSet()

            ' StSet resets only values that are never stored and does not call FileDataSet, so
            ' settings read by Ctrl_File_Read before it are kept.
            FormChangeR = 5
            BallSize.X = 35
            BallSize.Y = 35
            TTipTime = 2000
            ImageSize = 16
            FormMiniWidth = 82 'ﾌｧｲﾙ項目・枠の幅 (Monoの描画で62では後続項目が隠れる)
            FormMiniPlus = 18
            TexPlus = 20
            MenuPlus = 1
            OnClipTimer = 120
            AutoClipMax = 30
            WindowTitleN = 256
            FolderCapTimer = 10
            FormActTimer = 50

            MousePosMoveX = 20
            MousePosMoveY = 10

            ClipGetFlg = MenuOperation.OK

            ClipDoingFlg = False

        End Sub

        ''' <summary>
        ''' NonSerialized keeps these fields out of binary serialization of the structure; the
        ''' stored settings string is built separately by Ctrl_File_Write from chosen fields.
        ''' </summary>
        <NonSerialized()> _
        Public ExeName As String             'イメージファイル名称
        <NonSerialized()> _
        Public kFilename As String
        <NonSerialized()> _
        Public MenuFileName As String
        <NonSerialized()> _
        Public Menuatbt As String

        <NonSerialized()> _
        Public kTra As String
        <NonSerialized()> _
        Dim SysCtrlFileName As String
        ''' <summary>
        ''' Path of the current menu file; it is the first field of the stored settings string and
        ''' is updated after a menu file is read or written.
        ''' </summary>
        Public UseMenuFile As String
        <NonSerialized()> _
        Public FormChangeR As Integer
        <NonSerialized()> _
        Public BallSize As Point
        <NonSerialized()> _
        Public TTipTime As Integer
        <NonSerialized()> _
        Public ImageSize As Integer
        <NonSerialized()> _
        Public FormMiniWidth As Integer
        <NonSerialized()> _
        Public FormMiniPlus As Integer
        <NonSerialized()> _
        Public TexPlus As Integer
        <NonSerialized()> _
        Public MenuPlus As Integer
        <NonSerialized()> _
        Public OnClipTimer As Integer
        <NonSerialized()> _
        Public AutoClipMax As Integer
        <NonSerialized()> _
        Public WindowTitleN As Integer
        <NonSerialized()> _
        Public FolderCapTimer As Integer
        <NonSerialized()> _
        Public FormActTimer As Integer


        <NonSerialized()> _
        Public MousePosMoveX As Integer
        <NonSerialized()> _
        Public MousePosMoveY As Integer


        ''' <summary>
        ''' From AutoClip to LVEntChr, together with UseMenuFile, these are the 14 stored values, in
        ''' the order Ctrl_File_Write joins them and Ctrl_File_Read parses them.
        ''' </summary>
        Public AutoClip As Boolean
        Public AutoClipNo As Integer
        Public FormChangeTime As Integer
        Public WEntChk As Boolean
        Public TopMost As Boolean
        Public SizeLimitOn As Boolean
        Public SizeLimit As Integer


        Public BallIcon As BallColor

        Public BallGetIcon As BallColor
        Public AutoWrite As Boolean
        Public SendKey As Integer
        Public LVEntDiv As Boolean '可動ﾒﾆｭｰ親子結合操作する場合True
        Public LVEntChr As String

        <NonSerialized()> _
        Public HomePage As String

        <NonSerialized()> _
        Public Ope As Integer

        <NonSerialized()> _
        Public ClipGetFlg As MenuOperation
        ''' <summary>
        ''' Start_Set resets TempMenu and MenuCtrl to Nothing, giving them all-default fields,
        ''' before setting TempMenu.OpeN.
        ''' </summary>
        <NonSerialized()> _
        Public TempMenu As Menu
        <NonSerialized()> _
        Public MenuCtrl As Menu

        <NonSerialized()> _
        Public ClipChkFlg As Boolean
        <NonSerialized()> _
        Public ClipDoingFlg As Boolean
        <NonSerialized()> _
        Public TTipPos As Point
        <NonSerialized()> _
        Public MetaTempData As Object
    End Structure
End Module
