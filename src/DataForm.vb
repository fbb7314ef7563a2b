''' <summary>
''' A dialog that takes a menu item name and, for text operations, a body text, then stores the
''' entry into the menu data and saves the menu file. ShowForm must run first: it saves and turns
''' off AppControl.AutoClip and lays out the form according to FMenu.OpeN. The register button
''' checks the input, calls Text_Add_Alt to fill EntMenuData and set it on the clipboard, updates
''' FMenu, redraws the menu, overwrites the menu file and records an undo entry. DFm_End_Ope hides
''' the form, clears the entry and restores AutoClip.
''' </summary>
Public Class DataForm
    Friend K_Form As MainForm  '自分を呼んだ親formのinstance
    Friend EntMenuData As 設定.Menu
    Dim AutoClipFlg As Boolean
    ''' <summary>
    ''' Textデータの登録
    ''' </summary>
    Private Sub Text_Add_Alt()
        Try
            ' Only text add and text change operations rebuild the entry here; for other
            ' operations EntMenuData keeps what the caller set.
            If FMenu.OpeN <> 設定.MenuOperation.ﾃｷｽﾄ登録 AndAlso FMenu.OpeN <> 設定.MenuOperation.ﾃｷｽﾄ変更 Then
                Exit Sub
            End If

            '--- Textデータのclipboard登録 -----------------
            Dim CbMode As String()
            ReDim CbMode(2)
            CbMode(0) = DataFormats.Text
            CbMode(1) = DataFormats.StringFormat
            CbMode(2) = DataFormats.UnicodeText

            '-- Clipboardからのdataの取得 ---------
            'chgindexの初期化
            ReDim EntMenuData.TMenu(0)    'index = 0 を作成
            ReDim EntMenuData.DtFmTbl(2)
            ReDim EntMenuData.DataTbl(2)
            EntMenuData.TipData = DataTextBox.Text

            EntMenuData.Text = TB_項目.Text
            EntMenuData.DataAtbt = SvFormat.Text  'この項目 chgindexの初期化に伴う必要項目

            EntMenuData.DtFmTbl(0) = CbMode(0)
            EntMenuData.DtFmTbl(1) = CbMode(1)
            EntMenuData.DtFmTbl(2) = CbMode(2)

            EntMenuData.DataTbl(0) = DataTextBox.Text
            EntMenuData.DataTbl(1) = DataTextBox.Text
            EntMenuData.DataTbl(2) = DataTextBox.Text

            Dim AddClipData As New DataObject()
            Dim BkAutoWrite As Boolean = AppControl.AutoWrite
            ' The clipboard write runs with ClipGetFlg set to NG and AutoWrite off; AutoWrite then
            ' gets its saved value back, while ClipGetFlg is set to OK whatever it was before.
            AppControl.ClipGetFlg = MenuOperation.NG
            AppControl.AutoWrite = False

            Clipboard_Data_Set(AddClipData, EntMenuData, SvFormat.Add)

            AppControl.AutoWrite = BkAutoWrite
            AppControl.ClipGetFlg = MenuOperation.OK

        Catch ex As Exception
            MsgBox(ex.Message & " Text_Add_Alt")
        End Try
    End Sub

    Private Sub Bt_登録_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_登録.Click
        Try
            ' Text operations need both a name and a body; other operations need only a name.
            ' Empty input returns silently and leaves the form open.
            If FMenu.OpeN = 設定.MenuOperation.ﾃｷｽﾄ登録 OrElse FMenu.OpeN = 設定.MenuOperation.ﾃｷｽﾄ変更 Then
                If TB_項目.Text = "" OrElse DataTextBox.Text = "" Then  'ﾒﾆｭｰ名称Entryがなかった
                    Exit Sub
                End If
            Else
                If TB_項目.Text = "" Then  'ﾒﾆｭｰ名称Entryがなかった
                    Exit Sub
                End If
            End If

            If AppControl.UseMenuFile Is Nothing Or AppControl.UseMenuFile = "" Then
                MsgBox("ありえないｴﾗｰ　Bt_登録_Click")
            End If

            'ｸﾘｯﾌﾟﾎﾞｰﾄﾞにDataをset ---------
            Text_Add_Alt()

            ' Image files are copied only when AddOffset is zero or more.
            If EntMenuData.AddOffset >= 0 Then
                Dim AddOpeStream As New Text.StringBuilder
                Dim AddImageFl As New Text.StringBuilder
                EntMenu_OpeStream_Get(EntMenuData, AddOpeStream, AddImageFl)
                EntMenu_ImageFile_Copy(FMenu, AddOpeStream, EntMenuData.AddOffset)
            End If

            'FMenu更新
            MenuTbl_Clean_Ope(EntMenuData, MenuOperation.登録, EntMenuData.DataAtbt)    'Keyを設定する。
            FMenu_Tbl_Set(K_Form, FMenu, EntMenuData, FMenu.OpeN, TB_項目.Text)  'FMenu.TMenu(ここの項目と同じ項目の)更新(ｺﾋﾟｰ登録)

            Menu_Body_ReWrite(K_Form)

            Menu_File_Write(AppControl.UseMenuFile, MenuOperation.上書き)
            UnDo_Ent(FMenu, UnDoInfo, OperationScope.All)
            'ﾓｰﾄﾞ主ﾌｫｰﾑに処理を移す
            DFm_End_Ope()
        Catch ex As Exception
            MsgBox(ex.Message & " Bt_登録_Click")
        End Try
    End Sub

    Private Sub Bt_中止_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_中止.Click
        DFm_End_Ope()
    End Sub

    Private Sub TB_項目_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TB_項目.KeyPress
        ' Enter is consumed so it does not reach the text box; focus moves to the body box for
        ' text operations and otherwise to the register button.
        If e.KeyChar = vbCr Then
            e.Handled = True
            If FMenu.OpeN = MenuOperation.ﾃｷｽﾄ変更 OrElse FMenu.OpeN = MenuOperation.ﾃｷｽﾄ登録 Then
                DataTextBox.Select()
                Exit Sub
            End If
            Bt_登録.Select()
        End If
    End Sub
    Private Sub DFm_End_Ope()
        Try
            Me.Hide()
            TB_項目.Text = ""
            ' EntMenuData is Nothing after closing, so the caller must set it again before the
            ' next ShowForm.
            EntMenuData = Nothing
            AppControl.AutoClip = AutoClipFlg

        Catch ex As Exception
            MsgBox(ex.Message & " DFm_End_Ope")
        End Try
    End Sub
    Friend Sub ShowForm()
        AutoClipFlg = AppControl.AutoClip
        AppControl.AutoClip = False
        If FMenu.OpeN = MenuOperation.ﾃｷｽﾄ変更 OrElse FMenu.OpeN = MenuOperation.ﾃｷｽﾄ登録 Then
            If FMenu.OpeN = MenuOperation.ﾃｷｽﾄ登録 Then
                Lb_Name.Text = "テキスト入力"
            Else
                Lb_Name.Text = "テキスト変更"
            End If
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
            ' The width is the cancel button's right edge plus 18.
            Me.Width = Bt_中止.Location.X + Bt_中止.Size.Width + 18
            Me.Height = 150

            ' Locks the minimum to the text layout's starting size; the name-only layout resets it
            ' to zero so its smaller size can apply.
            Me.MinimumSize = Me.Size

            DataTextBox.Visible = True
        Else
            Lb_Name.Text = "項目名入力"
            Me.MinimumSize = New Size(0, 0)
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            Me.Width = 322
            Me.Height = 75
            DataTextBox.Visible = False
        End If
        Try

            Select Case FMenu.OpeN
                ' These operations keep the name already in the box; text add clears it, and all
                ' others take EntMenuData.Text, which must not be Nothing.
                Case 設定.MenuOperation.ﾌﾞｯｸﾏｰｸ登録, 設定.MenuOperation.ﾌｫﾙﾀﾞ登録, 設定.MenuOperation.ﾃｷｽﾄ変更
                Case 設定.MenuOperation.ﾃｷｽﾄ登録
                    TB_項目.Text = ""
                Case Else
                    TB_項目.Text = Get_Menu_String(EntMenuData.Text, 15)
            End Select

        Catch ex As Exception
            MsgBox(ex.Message & " ﾃﾞｰﾀﾌｫｰﾑ_Show")
        End Try
    End Sub
End Class
