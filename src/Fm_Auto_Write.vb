''' <summary>
''' Lets the user pick a running window as a paste target. Auto_Write_Form_Show saves and suspends
''' the auto-clipboard setting, then fills Cb_Process with window titles. It fills ProcessTBL with
''' the matching process names in the same order as the combo items, and preselects the entry for
''' PreProName. Bt_設定_Click saves the chosen process name into PreProName, and DFm_End_Ope hides the
''' form and restores the saved auto-clipboard state.
''' </summary>
Public Class Fm_Auto_Write

    Friend K_Form As MainForm    '開始した自大元フォーム
    '内部変数宣言
    Private AutoClipFlg As Boolean                  'オートクリップボード状態
    ''' <summary>
    ''' Entry i holds the process name behind combo item i, so the selected index reads it directly.
    ''' </summary>
    Dim ProcessTBL() As String                      'プロセス名のテーブル

    '機能      : 初期設定処理
    '返り値    ：True  : 初期設定処理正常 False : 異常
    '機能説明  ：呼び出し元のMainRoopプロシージャの初期処理。
    Public Function Auto_Write_Form_Show() As Boolean
        Try
            Auto_Write_Form_Show = True
            'オートクリップボードを中断
            AutoClipFlg = 設定.AppControl.AutoClip
            設定.AppControl.AutoClip = False
            'コンボボックスを初期化する
            Cb_Process.Items.Clear()
            'プロセス名称の読み込み
            Dim cp() As Process
            cp = Process.GetProcesses
            ' Sized for every process here, then trimmed to the k kept entries after the loop;
            ' when k is 0 the trim leaves an empty array.
            ReDim ProcessTBL(cp.Length - 1)
            Dim k As Integer = 0
            ' Walks the process array backwards, so items are listed in reverse of GetProcesses
            ' order.
            For i As Integer = cp.Length - 1 To 0 Step -1
                'メインウィンドウハンドルが0、またはウィンドウタイトルがnull文字列の時は取り除く
                If API関係.MainWindowHandle(cp(i)).Equals(IntPtr.Zero) = False AndAlso API関係.MainWindowTitle(cp(i)) <> "" AndAlso API関係.MainWindowTitle(cp(i)) <> 設定.AppControl.kTra Then
                    'コンボボックスへ要素を追加する
                    Me.Cb_Process.Items.Add(API関係.MainWindowTitle(cp(i)))
                    ProcessTBL(k) = cp(i).ProcessName
                    k = k + 1
                End If
            Next
            '配列長の再設定
            ReDim Preserve ProcessTBL(k - 1)
            '貼り付け先ウィンドウが一つも無い時
            If k = 0 Then
                MsgBox("貼り付け先がありません。" & vbCrLf & "貼り付けるアプリケーションを起動してください。")
                Auto_Write_Form_Show = False
                ' Restores the auto-clipboard setting even though no target can be chosen.
                DFm_End_Ope()
                Exit Function
            End If
            'PreProName(前回選択された、プロセス名称)が無い時は1行目を選択させる
            If PreProName = "" Then
                Cb_Process.SelectedIndex = 0
                Cb_Process.Text = CStr(Cb_Process.Items(0))
                Exit Function
            End If
            '配列の先頭から、連続したImageNameが存在すれば、選択済みとする
            Dim UsePconly As Process()
            UsePconly = System.Diagnostics.Process.GetProcessesByName(PreProName)
            If (Not UsePconly Is Nothing) AndAlso UsePconly.Length > 0 Then
                Dim Wcl As String = UsePconly(0).ProcessName
                ' If the saved process has no listed window, the first item is selected.
                For i As Integer = 0 To ProcessTBL.Length - 1
                    ' The first listed item with a matching process name wins, e.g. with two
                    ' windows of that process the earlier one is selected.
                    If Wcl = ProcessTBL(i) Then
                        Cb_Process.SelectedIndex = i
                        Cb_Process.Text = CStr(Cb_Process.Items(Cb_Process.SelectedIndex))
                        Exit For
                    End If
                Next
                ' Falls back to the first item when the saved process runs but none of its windows
                ' was listed.
                If Cb_Process.SelectedIndex < 0 Then Cb_Process.SelectedIndex = 0
            Else
                Cb_Process.SelectedIndex = 0
                Cb_Process.Text = CStr(Cb_Process.Items(0))
            End If
        Catch ex As Exception
            ' On an exception the function still returns True.
            MsgBox(ex.Message & " Auto_Write_Form_Show")
        End Try
    End Function

    '終了処理
    Private Sub DFm_End_Ope()
        Try
            ' Callers go through here to undo the suspension made when the form opened.
            Me.Hide()
            設定.AppControl.AutoClip = AutoClipFlg
        Catch ex As Exception
            MsgBox(ex.Message & " DFm_End_Ope")
        End Try
    End Sub

    '設定ボタン押下時
    Private Sub Bt_設定_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_設定.Click
        Try
            PreProName = ProcessTBL(Cb_Process.SelectedIndex)
            DFm_End_Ope()
        Catch ex As Exception
            MsgBox(ex.Message & " Bt_設定_Click")
        End Try
    End Sub
End Class
