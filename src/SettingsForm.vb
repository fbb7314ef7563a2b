' Edits the application settings held in AppControl through a dialog. On load, the controls are
' filled from AppControl, and the ball images come from the owning form's ImageList. Each numeric
' text box is checked when Enter is pressed and again when it loses focus. Bt_設定 checks all three
' numbers once more, copies every control back into AppControl, writes it with Ctrl_File_Write and
' disposes the form, while Bt_中止 disposes it without copying anything. The delay is typed in
' seconds but stored in milliseconds, and a delay of zero disables the ball color group.
Option Strict On
Option Explicit On

Public Class SettingsForm
    '-------------------------------------------------------------------------------------
    '   定義
    '-------------------------------------------------------------------------------------
    Friend K_Form As MainForm        'K_Formクラス


    '----------------------------------------------------------------------
    '   終了
    '       IN  : sender    オブジェクト
    '             e         EventArgs
    '       OUT : nothing
    '       機能 : 設定ﾌｫｰﾑを終了する
    '----------------------------------------------------------------------
    Private Sub Bt_中止_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_中止.Click
        ' Closes without saving: nothing is copied from the controls, so AppControl keeps the
        ' values it had before the dialog opened.
        Me.Dispose()

    End Sub

    '----------------------------------------------------------------------
    '   設定
    '       IN  : sender    オブジェクト
    '             e         EventArgs
    '       OUT : nothing
    '       機能 : 値設定して終了する
    '----------------------------------------------------------------------
    Private Sub Bt_設定_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_設定.Click
        'テキスト項目：数値範囲エラー設定チェック
        Dim AutoClipNo As Integer
        Dim FormChangeTime As Integer
        Dim SizeLimit As Integer
        ' All three numbers are parsed and range-checked before any AppControl field changes, so
        ' an invalid entry leaves the settings untouched. The first failing field stops the
        ' checks, and the fields after it are not looked at. The fields are checked even when
        ' their check box is off and the text box is disabled.
        Try

            ' The box holds seconds and AppControl holds milliseconds, so "3" becomes 3000. Text
            ' that is not an integer throws and is reported by the Catch below. With VB's default
            ' integer overflow checking, any value above 2147483 seconds also throws there.
            FormChangeTime = Integer.Parse(TB_変形.Text) * 1000
            ' Zero passes this check; it is the value that disables the ball color group.
            If FormChangeTime < 0 Then
                MsgBox(MsgTbl.InputError)
                TB_変形.Select()
                TB_変形.SelectAll()
                Exit Sub
            End If

            ' Both bounds are checked here too, as on Enter in TB_取得数.
            AutoClipNo = Integer.Parse(TB_取得数.Text)
            If AutoClipNo > AppControl.AutoClipMax Then
                MsgBox(MsgTbl.InputMaxError)
                TB_取得数.Select()
                TB_取得数.SelectAll()
                Exit Sub
            End If
            ' Together with the check above, the valid range is 1 to AppControl.AutoClipMax
            ' inclusive.
            If AutoClipNo < 1 Then
                MsgBox(MsgTbl.InputError)
                TB_取得数.Select()
                TB_取得数.SelectAll()
                Exit Sub
            End If

            SizeLimit = Integer.Parse(TB_Size.Text)
            ' The size only needs to be at least 1; the Integer range is its only upper bound.
            If SizeLimit < 1 Then
                MsgBox(MsgTbl.InputError)
                TB_Size.Select()
                TB_Size.SelectAll()
                Exit Sub
            End If
        Catch ex As Exception
            ' Parse failures from any of the three fields end up here, and unlike the range
            ' errors, no field is focused or selected.
            MsgBox(MsgTbl.InputError)
            Exit Sub
        End Try

        ' Copies every control into AppControl in one pass, then persists it. If a step throws,
        ' the message names this handler and the form stays open. Fields assigned before the
        ' failure keep their new values in memory, and if the failure comes before
        ' Ctrl_File_Write, the file is not written.
        Try
            AppControl.AutoClip = CB_自動保存.Checked
            AppControl.AutoClipNo = AutoClipNo

            AppControl.WEntChk = CB_重複ﾁｪｯｸ.Checked
            AppControl.TopMost = CB_最前面.Checked
            AppControl.FormChangeTime = FormChangeTime

            AppControl.SizeLimitOn = CB_ｻｲｽﾞ制限.Checked
            AppControl.SizeLimit = SizeLimit

            AppControl.BallIcon = Ball_Icon_Set()
            AppControl.BallGetIcon = Ball_GetIcon_Set()
            ' ClipChkFlg is cleared on every save, whatever was changed in the dialog.
            AppControl.ClipChkFlg = False

            AppControl.AutoWrite = CB_AutoWrite.Checked
            AppControl.SendKey = SendKey_Get()

            AppControl.LVEntDiv = CB_LvlDiv.Checked
            ' The separator text is stored as typed, even when empty and even when CB_LvlDiv is
            ' off.
            AppControl.LVEntChr = TB_DivChr.Text

            Ctrl_File_Write(AppControl)
            ' Dispose comes after the write in the same Try, so a write that throws keeps the
            ' dialog open.
            Me.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message & " Bt_設定_Click")

        End Try

    End Sub

    '----------------------------------------------------------------------
    '   初期処理
    '       IN  : sender    オブジェクト
    '             e         EventArgs
    '       OUT : nothing
    '       機能 : フォーム初期処理
    '----------------------------------------------------------------------
    Private Sub 設定ﾌｫｰﾑ_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any exception in loading, such as K_Form being unset or the ImageList holding fewer than
        ' five images, is shown with this handler's name, and the remaining steps are skipped.
        Try

            '初期表示設定
            CB_重複ﾁｪｯｸ.Checked = AppControl.WEntChk

            CB_自動保存.Checked = AppControl.AutoClip
            TB_取得数.Text = AppControl.AutoClipNo.ToString

            CB_最前面.Checked = AppControl.TopMost
            ' Converts milliseconds back to seconds. The / operator divides as Double, so 3000 is
            ' shown as "3".
            TB_変形.Text = (AppControl.FormChangeTime / 1000).ToString

            CB_ｻｲｽﾞ制限.Checked = AppControl.SizeLimitOn
            TB_Size.Text = AppControl.SizeLimit.ToString

            ' Setting Checked raises CheckedChanged only when the value actually changes, so these
            ' blocks set the dependent Enabled states directly for the case where no event fires.
            ' They only ever disable.
            If CB_自動保存.Checked = False Then
                TB_取得数.Enabled = False
                CB_重複ﾁｪｯｸ.Enabled = False
            End If

            If CB_ｻｲｽﾞ制限.Checked = False Then
                TB_Size.Enabled = False
            End If

            CB_AutoWrite.Checked = AppControl.AutoWrite

            SendKey_Set(AppControl.SendKey)

            If CB_AutoWrite.Checked = False Then
                Gp_AutoWriteNext.Enabled = False
            End If

            CB_LvlDiv.Checked = AppControl.LVEntDiv
            TB_DivChr.Text = AppControl.LVEntChr
            If CB_LvlDiv.Checked = False Then
                TB_DivChr.Enabled = False
            End If

            ' Puts the focus on the save button rather than on the first text box.
            Bt_設定.Select()

            ColorImage_Read()           'イメージリストを読み込む
            RB_Button_Check()           'ラジオボタンを設定状態でチェック

            ' Same rule as the delay box handlers: a zero delay disables the ball color choices.
            If AppControl.FormChangeTime = 0 Then
                GB_BallColor.Enabled = False
            End If

        Catch ex As Exception
            MsgBox(ex.Message & " 設定ﾌｫｰﾑ_Load")

        End Try
    End Sub

    '----------------------------------------------------------------------
    '   自動貼り付け：ｷｰ設定変更
    '       IN  : SendKey        ｷｰ
    '       OUT : nothing
    '       機能 : 
    '----------------------------------------------------------------------
    Private Sub SendKey_Set(ByVal SendKey As Integer)

        ' All three are cleared first, so a value outside 0 to 2 leaves no key button checked
        ' instead of a stale one.
        Rb_Non.Checked = False
        Rb_Ret.Checked = False
        Rb_Tab.Checked = False
        Select Case SendKey
            Case 0
                Rb_Non.Checked = True
            Case 1
                Rb_Ret.Checked = True
            Case 2
                Rb_Tab.Checked = True
        End Select
    End Sub

    '----------------------------------------------------------------------
    '   自動貼り付け：ｷｰ設定取得
    '       IN  : nothing
    '       OUT : ｷｰ               ｷｰ
    '       機能 : 
    '----------------------------------------------------------------------
    Private Function SendKey_Get() As Integer
        Dim Ret As Integer
        ' The checks run in order, and the last checked button wins. If none is checked, Ret keeps
        ' its default of 0, the same result as Rb_Non.
        If Rb_Non.Checked = True Then
            Ret = 0
        End If
        If Rb_Ret.Checked = True Then
            Ret = 1
        End If
        If Rb_Tab.Checked = True Then
            Ret = 2
        End If
        Return Ret
    End Function

    '----------------------------------------------------------------------
    '   イメージリスト読み込み
    '       IN  : nothing
    '       OUT : nothing
    '       機能 : イメージリスト読み込み
    '----------------------------------------------------------------------
    Private Sub ColorImage_Read()
        ' Images 0 to 4 of the main form's ImageList go to PB_0 to PB_4. The list must hold at
        ' least five images, or the indexer throws and Load reports the error.
        PB_0.Image = K_Form.ImageList.Images(0)
        PB_1.Image = K_Form.ImageList.Images(1)
        PB_2.Image = K_Form.ImageList.Images(2)
        PB_3.Image = K_Form.ImageList.Images(3)
        PB_4.Image = K_Form.ImageList.Images(4)
    End Sub

    '----------------------------------------------------------------------
    '   ラジオボタン チェック
    '       IN  : nothing
    '       OUT : nothing
    '       機能 : ラジオボタンを設定している状態でオン
    '----------------------------------------------------------------------
    Private Sub RB_Button_Check()
        '通常時
        RB_00.Checked = False
        RB_01.Checked = False
        RB_02.Checked = False
        RB_03.Checked = False
        RB_04.Checked = False

        ' Each row of five buttons is cleared and then the one matching the stored color is
        ' checked; a value matching none of the cases leaves the row empty. RB_00 to RB_04 map to
        ' Blue, Green, Pink, Red and Yellow in that order.
        Select Case AppControl.BallIcon
            Case BallColor.Blue
                RB_00.Checked = True
            Case BallColor.Green
                RB_01.Checked = True
            Case BallColor.Pink
                RB_02.Checked = True
            Case BallColor.Red
                RB_03.Checked = True
            Case BallColor.Yellow
                RB_04.Checked = True
        End Select

        'ﾃﾞｰﾀ取得時
        RB_10.Checked = False
        RB_11.Checked = False
        RB_12.Checked = False
        RB_13.Checked = False
        RB_14.Checked = False

        ' The second row, RB_10 to RB_14, mirrors the first for BallGetIcon, with the same color
        ' order.
        Select Case AppControl.BallGetIcon
            Case BallColor.Blue
                RB_10.Checked = True
            Case BallColor.Green
                RB_11.Checked = True
            Case BallColor.Pink
                RB_12.Checked = True
            Case BallColor.Red
                RB_13.Checked = True
            Case BallColor.Yellow
                RB_14.Checked = True
        End Select

    End Sub

    '----------------------------------------------------------------------
    '   ラジオボタンが押されているイメージを返す
    '       IN  : nothing
    '       OUT : BallColor         ボールの色
    '       機能 : 
    '----------------------------------------------------------------------
    Private Function Ball_Icon_Set() As BallColor
        ' Reverse of the first row of RB_Button_Check. Later checks override earlier ones, and
        ' with no button checked Ret stays at the enum's zero value.
        Dim Ret As BallColor

        If RB_00.Checked = True Then
            Ret = BallColor.Blue
        End If
        If RB_01.Checked = True Then
            Ret = BallColor.Green
        End If
        If RB_02.Checked = True Then
            Ret = BallColor.Pink
        End If
        If RB_03.Checked = True Then
            Ret = BallColor.Red
        End If
        If RB_04.Checked = True Then
            Ret = BallColor.Yellow
        End If
        Return Ret

    End Function

    '----------------------------------------------------------------------
    '   ラジオボタンが押されているイメージを返す（ﾃﾞｰﾀ取得時）
    '       IN  : nothing
    '       OUT : BallColor         ボールの色
    '       機能 : 
    '----------------------------------------------------------------------
    Private Function Ball_GetIcon_Set() As BallColor
        ' Same mapping for RB_10 to RB_14; the result feeds AppControl.BallGetIcon.
        Dim Ret As BallColor

        If RB_10.Checked = True Then
            Ret = BallColor.Blue
        End If
        If RB_11.Checked = True Then
            Ret = BallColor.Green
        End If
        If RB_12.Checked = True Then
            Ret = BallColor.Pink
        End If
        If RB_13.Checked = True Then
            Ret = BallColor.Red
        End If
        If RB_14.Checked = True Then
            Ret = BallColor.Yellow
        End If
        Return Ret

    End Function

    '----------------------------------------------------------------------
    '   保存数 エンターキー押下
    '       IN  : sender            オブジェクト
    '             e                 イベント
    '       OUT : nothing
    '       機能 : Enter が押された時のイベント
    '----------------------------------------------------------------------
    Private Sub TB_取得数_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TB_取得数.KeyPress
        ' Only Enter triggers validation, and other keys pass through untouched. Setting Handled
        ' stops the default processing of Enter in the box.
        If e.KeyChar = vbCr Then
            'Enterが押されたときの処理
            '[Enter]キーを無効にする
            e.Handled = True
            Try

                Dim TmpNo As Integer
                ' Uses the same range as the save button, 1 to AppControl.AutoClipMax. On success,
                ' focus moves to Bt_設定, which also raises this box's LostFocus check.
                TmpNo = Integer.Parse(TB_取得数.Text)
                If TmpNo > AppControl.AutoClipMax Then
                    MsgBox(MsgTbl.InputMaxError)
                    ' The box already has focus while a key is handled, so only the text is
                    ' selected for retyping.
                    TB_取得数.SelectAll()
                    Exit Sub
                End If
                If TmpNo < 1 Then
                    MsgBox(MsgTbl.InputError)
                    TB_取得数.SelectAll()
                    Exit Sub
                End If

                Bt_設定.Select()

            Catch ex As Exception
                MsgBox(MsgTbl.InputError)
                TB_取得数.SelectAll()
            End Try

        End If
    End Sub

    '----------------------------------------------------------------------
    '   自動保存 チェクボックス
    '       IN  : sender            オブジェクト
    '             e                 イベント
    '       OUT : nothing
    '       機能 : 自動保存のチェックボックスが変わったときに発生
    '             保存数の項目を制御
    '----------------------------------------------------------------------
    Private Sub CB_自動取得_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_自動保存.CheckedChanged
        ' The saved count and the duplicate check only apply while auto save is on, so both are
        ' enabled and disabled with it.
        If CB_自動保存.Checked = False Then
            '自動取得無し
            TB_取得数.Enabled = False
            CB_重複ﾁｪｯｸ.Enabled = False
        Else
            '自動取得
            TB_取得数.Enabled = True
            CB_重複ﾁｪｯｸ.Enabled = True
        End If
    End Sub

    '----------------------------------------------------------------------
    '   変形までの時間 エンターキー押下
    '       IN  : sender            オブジェクト
    '             e                 イベント
    '       OUT : nothing
    '       機能 : Enter が押された時のイベント
    '----------------------------------------------------------------------
    Private Sub TB_変形_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TB_変形.KeyPress
        If e.KeyChar = vbCr Then
            'Enterが押されたときの処理
            '[Enter]キーを無効にする
            e.Handled = True

            Try
                Dim TmpNo As Integer
                ' The value is compared in seconds, with no conversion to milliseconds, because
                ' only its sign and zero are tested here.
                TmpNo = Integer.Parse(TB_変形.Text)

                If TmpNo < 0 Then
                    MsgBox(MsgTbl.InputError)
                    TB_変形.SelectAll()
                    Exit Sub
                End If

                ' Zero disables the ball color group and any positive value re-enables it, so the
                ' group follows the typed value before it is saved.
                If TmpNo = 0 Then
                    GB_BallColor.Enabled = False
                Else
                    GB_BallColor.Enabled = True
                End If

                Bt_設定.Select()
            Catch ex As Exception
                MsgBox(MsgTbl.InputError)
                TB_変形.SelectAll()
            End Try
        End If
    End Sub

    '----------------------------------------------------------------------
    '   ｻｲｽﾞ エンターキー押下
    '       IN  : sender            オブジェクト
    '             e                 イベント
    '       OUT : nothing
    '       機能 : Enter が押された時のイベント
    '----------------------------------------------------------------------
    Private Sub TB_Size_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TB_Size.KeyPress
        If e.KeyChar = vbCr Then
            'Enterが押されたときの処理
            '[Enter]キーを無効にする
            e.Handled = True
            Try
                Dim TmpNo As Integer
                TmpNo = Integer.Parse(TB_Size.Text)

                ' Same lower bound of 1 as the save button, with no upper check.
                If TmpNo < 1 Then
                    MsgBox(MsgTbl.InputError)
                    TB_Size.SelectAll()
                    Exit Sub
                End If

                Bt_設定.Select()
            Catch ex As Exception
                MsgBox(MsgTbl.InputError)
                TB_Size.SelectAll()
            End Try

        End If

    End Sub

    '----------------------------------------------------------------------
    '   ｻｲｽﾞ制限 チェクボックス
    '       IN  : sender            オブジェクト
    '             e                 イベント
    '       OUT : nothing
    '       機能 : サイズ制限のチェックボックスが変わったときに発生
    '             制限サイズの項目を制御
    '----------------------------------------------------------------------
    Private Sub CB_ｻｲｽﾞ制限_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_ｻｲｽﾞ制限.CheckedChanged
        ' TB_Size is editable only while the size limit is on, matching the state Load sets.
        If CB_ｻｲｽﾞ制限.Checked = False Then
            'サイズ制限無し
            TB_Size.Enabled = False
        Else
            'サイズ制限あり
            TB_Size.Enabled = True
        End If
    End Sub

    '----------------------------------------------------------------------
    '   変形までの時間 ﾌｫｰｶｽが外れた時
    '       IN  : sender            オブジェクト
    '             e                 イベント
    '       OUT : nothing
    '       機能 : 変形までの時間 ﾌｫｰｶｽが外れた時のイベント
    '----------------------------------------------------------------------
    Private Sub TB_変形_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_変形.LostFocus
        Dim TmpNo As Integer
        Try
            ' Converted to milliseconds as in Bt_設定, so under default overflow checking, values
            ' too large for that product also fail here.
            TmpNo = Integer.Parse(TB_変形.Text) * 1000
        Catch ex As Exception
            MsgBox(MsgTbl.InputError)
            TB_変形.Select()
            TB_変形.SelectAll()
            Exit Sub
        End Try

        ' Zero is tested first, so a negative entry enables the ball color group and then reports
        ' the error and returns focus to the box.
        If TmpNo = 0 Then
            GB_BallColor.Enabled = False
        Else
            GB_BallColor.Enabled = True
            If TmpNo < 0 Then
                MsgBox(MsgTbl.InputError)
                TB_変形.Select()
                TB_変形.SelectAll()
                Exit Sub
            End If
        End If
    End Sub

    '----------------------------------------------------------------------
    '   保存数 ﾌｫｰｶｽが外れた時
    '       IN  : sender            オブジェクト
    '             e                 イベント
    '       OUT : nothing
    '       機能 : 保存数 ﾌｫｰｶｽが外れた時のイベント
    '----------------------------------------------------------------------
    Private Sub TB_取得数_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_取得数.LostFocus
        Dim TmpNo As Integer
        Try
            ' Mirrors the Enter handler's range check. Each failure also calls Select, so focus
            ' goes back to the box after the message.
            TmpNo = Integer.Parse(TB_取得数.Text)
        Catch ex As Exception
            MsgBox(MsgTbl.InputError)
            TB_取得数.Select()
            TB_取得数.SelectAll()
            Exit Sub
        End Try
        If TmpNo > AppControl.AutoClipMax Then
            MsgBox(MsgTbl.InputMaxError)
            TB_取得数.Select()
            TB_取得数.SelectAll()
            Exit Sub
        End If
        If TmpNo < 1 Then
            MsgBox(MsgTbl.InputError)
            TB_取得数.Select()
            TB_取得数.SelectAll()
            Exit Sub
        End If
    End Sub

    '----------------------------------------------------------------------
    '   ｻｲｽﾞ ﾌｫｰｶｽが外れた時
    '       IN  : sender            オブジェクト
    '             e                 イベント
    '       OUT : nothing
    '       機能 : ｻｲｽﾞ ﾌｫｰｶｽが外れた時のイベント
    '----------------------------------------------------------------------
    Private Sub TB_Size_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Size.LostFocus
        Dim TmpNo As Integer
        Try
            ' Unparsable text pulls the focus back into the box, as the range failure below does.
            TmpNo = Integer.Parse(TB_Size.Text)
        Catch ex As Exception
            MsgBox(MsgTbl.InputError)
            TB_Size.Select()
            TB_Size.SelectAll()
            Exit Sub
        End Try

        ' Lower bound only, as in Bt_設定.
        If TmpNo < 1 Then
            MsgBox(MsgTbl.InputError)
            TB_Size.Select()
            TB_Size.SelectAll()
            Exit Sub
        End If
    End Sub

    '----------------------------------------------------------------------
    '   自動貼り付け設定
    '       IN  : sender            オブジェクト
    '             e                 イベント
    '       OUT : nothing
    '       機能 : CBが変わったとき
    '----------------------------------------------------------------------
    Private Sub CB_AutoWrite_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_AutoWrite.CheckedChanged
        'ON
        If CB_AutoWrite.Checked = True Then
            ' The group follows CB_AutoWrite both here and in Load, where it is disabled when auto
            ' write is off.
            Gp_AutoWriteNext.Enabled = True
        Else
            Gp_AutoWriteNext.Enabled = False
        End If
    End Sub

    '----------------------------------------------------------------------
    '   階層登録設定
    '       IN  : sender            オブジェクト
    '             e                 イベント
    '       OUT : nothing
    '       機能 : CBが変わったとき
    '----------------------------------------------------------------------
    Private Sub CB_LvlDiv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_LvlDiv.CheckedChanged
        'ON
        If CB_LvlDiv.Checked = True Then
            ' TB_DivChr is editable only while level division is on, but its text is saved either
            ' way.
            TB_DivChr.Enabled = True
        Else
            TB_DivChr.Enabled = False
        End If

    End Sub
End Class
