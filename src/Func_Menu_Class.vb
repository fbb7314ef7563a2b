''' <summary>
''' A top-level entry of the bar. A left click puts the entry onto the clipboard, or runs it when it
''' is a mail address, URL or file; a right click opens the context menu on it.
''' </summary>
Public Class Func_Menu_Class
    Inherits ToolStripMenuItem

    Friend K_Form As MainForm
    Friend MenuIndex As Integer

    ' Mono closes the drop-downs before Click, so the entry under the pointer is taken at MouseDown.
    Private SelectID As New System.Text.StringBuilder
    Private SelectEntry As 設定.Menu
    Private SelectForm As SvFormat

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        Try
            ' An entry with children only opens its drop-down, and an empty one holds nothing.
            If SelectID.Length = 0 OrElse SelectEntry.DtFmTbl Is Nothing OrElse SelectEntry.TMenu.Length > 1 Then
                Return
            End If
            If Do_Ope(SelectEntry) Then
                Return
            End If

            FMenu.Idx = SelectID.ToString
            FMenu_Tbl_Set(K_Form, FMenu, Nothing, MenuOperation.動作, "")
            AppControl.ClipGetFlg = MenuOperation.NG
            Clipboard.Clear()
            AppControl.Ope = MenuOperation.Menu
            ' An added menu keeps its pictures in its own Image folder, next to its file.
            If SelectForm = SvFormat.Add Then
                AppControl.TempMenu.Idx = SelectEntry.workString(0)
            End If
            Clipboard_Data_Set(New DataObject, AppControl.TempMenu, SelectForm)
            K_Form.Clip_Timer_Start()
            AppControl.ClipGetFlg = MenuOperation.OK
            GC.Collect()
            Clip_direct_Write()
        Catch ex As Exception
            MsgBox(ex.Message & " Func_Menu_Class")
        End Try
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        SelectID = New System.Text.StringBuilder
        SelectEntry = Nothing
        SelectForm = Get_Select_ID(FMenu, SelectID, SelectEntry)
        If e.Button <> MouseButtons.Right OrElse SelectID.Length = 0 Then
            Return
        End If
        FMenu.Idx = SelectID.ToString
        ' Mono opens the drop-down on any button; a right click leaves only the context menu open,
        ' since the edit chosen there rebuilds the items that the drop-downs belong to. Closing the
        ' top-level item's drop-down closes those of the folders inside it.
        Dim top As ToolStripItem = Me
        Do While top.OwnerItem IsNot Nothing
            top = top.OwnerItem
        Loop
        CType(top, ToolStripMenuItem).HideDropDown()
        K_Form.ContMenu.Show(Control.MousePosition)
        K_Form.Cont_Menu_Ctrl()
    End Sub
End Class

''' <summary>
''' An entry inside a drop-down; it acts as a top-level entry does.
''' </summary>
Public Class Func_Tool_Class
    Inherits Func_Menu_Class

    Friend ID As Integer
End Class
