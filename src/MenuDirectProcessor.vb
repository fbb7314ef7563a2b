''' <summary>
''' Keeps a tree of 設定.Menu nodes in which slot 0 of each TMenu array is a placeholder and real
''' children start at slot 1, and turns that tree into the form's menu strip. FMenu_Tbl_Set applies
''' one edit by walking a comma path, through Tool_Menu_Chg or Tool_Menu_Add, down to Menu_Chg. For
''' image formats Menu_Chg also calls Image_Save, which fills the shared tables of 設定.FMenu.
''' Menu_Body_ReWrite rebuilds everything: Get_FOut_Menu flattens the tree in pre-order with fresh
''' paths, FMenu_from_GetFileData and FMenu_Make rebuild it, and Make_Menu_From_FMenu with
''' Make_Tool_From_FMenu creates the controls and stores each one in its node's MenuBody.
''' Get_Select_ID reads the pressed controls back as a path.
''' </summary>
Module MenuDirectProcessor
    ''' <summary>
    ''' Rebuilds a tree from a flat list like the one Get_FOut_Menu produces. Element 0 is the root,
    ''' and each later element carries its full path in Idx, starting with the root's "0". Entries
    ''' must come parents first, because FMenu_Make can only attach a node below one already in
    ''' place. A Nothing list leaves FMenu as it was.
    ''' </summary>
    Public Sub FMenu_from_GetFileData(ByRef FMenu As 設定.Menu, ByVal FileSerialMenu() As 設定.Menu)
        Try
            If FileSerialMenu Is Nothing Then Exit Sub
            ' The root is taken as a deep copy. Its children are then cut back to the placeholder
            ' slot and its path is reset to "0", so only the later list entries fill it.
            Menu_Tbl_Cpy(FMenu, FileSerialMenu(0))
            ReDim FMenu.TMenu(0)
            FMenu.Idx = "0"
            Dim i As Integer
            ' Each entry's path is split and read from position 1, which skips the root's "0". For
            ' example, "0,2,1" first selects root slot 2 and then slot 1 inside it.
            For i = 1 To FileSerialMenu.Length - 1
                FMenu_Make(FMenu, FileSerialMenu(i), FileSerialMenu(i).Idx.Split(","c), 1)
            Next
        Catch ex As Exception
            MsgBox(ex.Message & " FMenu_from_GetFileData")
        End Try

    End Sub
    ''' <summary>
    ''' Walks the path parts from position id onward. While the slot named by the current part
    ''' already exists, the method descends into it. The first part that names a slot beyond the end
    ''' grows the array up to that slot and places OutMenu there. Example: path "0,2,1", where the
    ''' root has slots 0..2 and slot 2 holds only its placeholder. Part 1 is 2, which exists, so the
    ''' method descends; part 2 is 1, which is past the end, so slot 1 is created. Any slots skipped
    ''' in between keep their default value.
    ''' </summary>
    Public Sub FMenu_Make(ByRef ChgMenu As 設定.Menu, ByVal OutMenu As 設定.Menu, ByVal idx() As String, ByVal id As Integer)
        Try
            ' A path with one part names the root alone and adds nothing.
            If idx.Length = 1 Then Exit Sub
            Dim ID_NUM As Integer = Int32.Parse(idx(id))
            ' Only the end of an array can be extended. A path whose last part names a slot that
            ' already exists keeps descending, runs out of parts and ends in the Catch.
            If ChgMenu.TMenu.Length - 1 < ID_NUM Then
                ReDim Preserve ChgMenu.TMenu(ID_NUM)
                ChgMenu.TMenu(ID_NUM) = OutMenu
                ' The placed node keeps only slot 0 of any children it carried, so its own
                ' children arrive later as separate list entries. ReDim Preserve also creates the
                ' one-slot array when TMenu was Nothing.
                ReDim Preserve ChgMenu.TMenu(ID_NUM).TMenu(0)
                ' ID records the node's slot number inside its parent.
                ChgMenu.TMenu(ID_NUM).ID = ID_NUM
            Else
                FMenu_Make(ChgMenu.TMenu(ID_NUM), OutMenu, idx, id + 1)
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " FMenu_Make")

        End Try

    End Sub
    ''' <summary>
    ''' 指定したメニュー内のデータをOutMenu(テーブル)に格納する。
    ''' </summary>
    ''' <param name="InMenu">指定されたメニュー</param>
    ''' <param name="OutMenu">呼び出し元のメニューテーブル</param>
    ''' <param name="IDTree">指定された深度</param>
    Public Sub Get_FOut_Menu(ByVal InMenu As 設定.Menu, _
                            ByRef OutMenu() As 設定.Menu, _
                            ByVal IDTree As String, ByVal ope As 設定.MenuOperation)

        Try
            ' A node without a TMenu array contributes no entries.
            If InMenu.TMenu Is Nothing Then Exit Sub
            ' Only the outermost call finds OutMenu empty, so the root copy lands at element 0,
            ' where FMenu_from_GetFileData expects it.
            If OutMenu Is Nothing Then
                ReDim OutMenu(0)
                Menu_Tbl_Cpy(OutMenu(0), InMenu)
            End If
            Dim i, j As Integer
            ' j counts only the children actually written, which keeps the paths dense when some
            ' are skipped. Example: with children 1..3 and child 2 skipped under 登録, the kept
            ' children get paths ending ",1" and ",2".
            j = 1
            For i = 1 To InMenu.TMenu.Length - 1
                ' Under 登録, a child whose DataAtbt is Add is left out together with its whole
                ' subtree. Under any other operation every child is written.
                If ope = 設定.MenuOperation.登録 And InMenu.TMenu(i).DataAtbt = 設定.SvFormat.Add Then
                    Continue For
                End If
                ' The list grows by one element for each written node, and each node is written
                ' before its children, which gives pre-order.
                ReDim Preserve OutMenu(OutMenu.Length)
                Menu_Tbl_Cpy(OutMenu(OutMenu.Length - 1), InMenu.TMenu(i))
                With OutMenu(OutMenu.Length - 1)
                    .Idx = IDTree & "," & j.ToString
                    ' The copy is marked with ID -999 and OpeN NG, and its TMenu is dropped.
                    ' FMenu_Make later sets the real ID and rebuilds TMenu from the entries that
                    ' follow.
                    .ID = -999
                    .OpeN = 設定.MenuOperation.NG
                    .TMenu = Nothing
                    ' Recursing with the new path as IDTree makes every descendant's path start
                    ' with it; for example, "0,2" leads to "0,2,1".
                    Get_FOut_Menu(InMenu.TMenu(i), OutMenu, OutMenu(OutMenu.Length - 1).Idx, ope)
                End With
                j += 1
            Next
        Catch ex As Exception
            MsgBox(ex.Message & " Get_FOut_Menu")
        End Try


    End Sub

    ''' <summary>
    ''' Follows the path in Idx_Tbl from Menu_Body and appends each node it passes to Menu_Tbl,
    ''' outermost first. Idx_Tbl is ByRef and gets consumed, because each level shifts the first
    ''' part out. With "3,2", the list gets TMenu(3) and then TMenu(3).TMenu(2), and the caller's
    ''' array ends as {"2"}. Descent stops when the path runs out or when a node has nothing beyond
    ''' its placeholder.
    ''' </summary>
    Public Sub Menu_Tbl_Get(ByVal Menu_Body As 設定.Menu, _
                            ByRef Idx_Tbl() As String, _
                            ByRef Menu_Tbl() As 設定.Menu)
        Try
            ' This test also applies at the top: a root with only its placeholder yields no
            ' entries and leaves Idx_Tbl whole.
            If Menu_Body.TMenu.Length <= 1 Then Exit Sub

            If Menu_Tbl Is Nothing Then
                ReDim Menu_Tbl(0)
            Else
                ReDim Preserve Menu_Tbl(Menu_Tbl.Length)
            End If
            Menu_Tbl(Menu_Tbl.Length - 1) = Menu_Body.TMenu(Int32.Parse(Idx_Tbl(0)))
            If Idx_Tbl.Length > 1 Then
                Dim i As Integer
                ' Shifting left and then trimming the last element drops the part just used; for
                ' example, {"3","2"} becomes {"2","2"} and then {"2"}.
                For i = 0 To Idx_Tbl.Length - 2
                    Idx_Tbl(i) = Idx_Tbl(i + 1)
                Next

                ReDim Preserve Idx_Tbl(Idx_Tbl.Length - 2)

                Menu_Tbl_Get(Menu_Tbl(Menu_Tbl.Length - 1), Idx_Tbl, Menu_Tbl)
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " Menu_Tbl_Get")
        End Try
    End Sub
    ''' <summary>
    ''' Turns the item at the end of the path into a folder. Each call descends one path part into
    ''' ChgMenu.TMenu(part). At the last part it deep-copies that child, clears the child's own data
    ''' and passes the copy to Menu_Chg. With Ope 下層移動, the value FMenu_Tbl_Set passes here,
    ''' Menu_Chg empties the child's TMenu and places the copy as its first entry. The caller's path
    ''' array is consumed as in Menu_Tbl_Get.
    ''' </summary>
    Public Sub Tool_Menu_Add(ByRef ChgMenu As 設定.Menu, ByVal SetMenu As 設定.Menu, ByRef TempIdTbl() As String, _
                                ByVal Ope As 設定.MenuOperation, ByVal TBText As String, _
                                ByRef FileNmTbl() As Boolean, ByRef DataTbl() As Object, ByRef ImageTip() As String)
        Try
            Dim id As Integer = Int32.Parse(TempIdTbl(0))
            If TempIdTbl.Length = 1 Then

                Menu_Tbl_Cpy(SetMenu, ChgMenu.TMenu(id))
                ' ID 1 matches the slot that the 下層移動 case of Menu_Chg fills.
                SetMenu.ID = 1
                ' A copy of a leaf may have no TMenu array. Giving it the placeholder keeps code
                ' that reads TMenu.Length working.
                If SetMenu.TMenu Is Nothing Then ReDim SetMenu.TMenu(0)
                ' Clearing with operation Null keeps AddOffset and workString when the child is an
                ' Add item, so its offset into the shared tables survives the move.
                Menu_Clear(ChgMenu.TMenu(id), 設定.MenuOperation.Null, ChgMenu.TMenu(id).DataAtbt)
                Menu_Chg(ChgMenu.TMenu(id), SetMenu, SetMenu.ID, Ope, FileNmTbl, DataTbl, ImageTip)
                ' The folder takes the new name TBText, while the copy placed below it keeps the
                ' old text.
                ChgMenu.TMenu(id).Text = TBText
                Exit Sub
            End If

            Dim i As Integer
            ' Same left shift as in Menu_Tbl_Get: the part just used is dropped before descending
            ' into that child.
            For i = 0 To TempIdTbl.Length - 2
                TempIdTbl(i) = TempIdTbl(i + 1)
            Next
            ReDim Preserve TempIdTbl(TempIdTbl.Length - 2)
            Tool_Menu_Add(ChgMenu.TMenu(id), SetMenu, TempIdTbl, Ope, TBText, FileNmTbl, DataTbl, ImageTip)
        Catch ex As Exception
            MsgBox(ex.Message & " Tool_Menu_Add")
        End Try

    End Sub
    ''' <summary>
    ''' Descends into ChgMenu.TMenu(part) for every path part except the last, then calls Menu_Chg
    ''' on the node reached. The last part only ends the descent; the slot acted on is SetMenu.ID.
    ''' Example: path "3,2" with SetMenu.ID 3 and 登録 descends into TMenu(3) and inserts at slot 3 of
    ''' its children, right after item 2.
    ''' </summary>
    Public Sub Tool_Menu_Chg(ByRef ChgMenu As 設定.Menu, ByVal SetMenu As 設定.Menu, ByRef TempIdTbl() As String, _
                                ByVal Ope As 設定.MenuOperation, _
                                ByRef FileNmTbl() As Boolean, ByRef DataTbl() As Object, ByRef ImageTip() As String)
        Try
            Dim id As Integer = Int32.Parse(TempIdTbl(0))
            If TempIdTbl.Length = 1 Then
                Menu_Chg(ChgMenu, SetMenu, SetMenu.ID, Ope, FileNmTbl, DataTbl, ImageTip)
                Exit Sub
            End If

            Dim i As Integer
            For i = 0 To TempIdTbl.Length - 2
                TempIdTbl(i) = TempIdTbl(i + 1)
            Next
            ReDim Preserve TempIdTbl(TempIdTbl.Length - 2)
            Tool_Menu_Chg(ChgMenu.TMenu(id), SetMenu, TempIdTbl, Ope, FileNmTbl, DataTbl, ImageTip)
        Catch ex As Exception
            MsgBox(ex.Message & " Tool_Menu_Chg")
        End Try

    End Sub

    ''' <summary>
    ''' Applies one operation to the children of ChgMenu at slot index. Insert-type operations grow
    ''' TMenu by one, shift later entries up, store SetMenu and renumber. Overwrite, rename,
    ''' push-down, cut, delete, copy and 動作 each change or read one slot. Cut, copy and 動作 also put
    ''' a deep copy of the slot in 設定.AppControl.TempMenu and record the operation in
    ''' 設定.AppControl.Ope. Operation values not listed in a Case change nothing.
    ''' </summary>
    Public Sub Menu_Chg(ByRef ChgMenu As 設定.Menu, ByVal SetMenu As 設定.Menu, ByVal index As Integer, _
                         ByVal Ope As 設定.MenuOperation, _
                         ByRef FileNmTbl() As Boolean, ByRef DataTbl() As Object, ByRef ImageTip() As String)
        Try
            Select Case Ope
                Case 設定.MenuOperation.登録, 設定.MenuOperation.挿入, 設定.MenuOperation.空項目の登録, 設定.MenuOperation.空項目の挿入, _
                     設定.MenuOperation.空項目へ登録, 設定.MenuOperation.テキスト入力, 設定.MenuOperation.階層登録
                    ' Filling an empty item turns ChgMenu itself into a menu, so the new entry
                    ' becomes its first child.
                    If Ope = 設定.MenuOperation.空項目へ登録 Then
                        ChgMenu.DataAtbt = 設定.SvFormat.Menu
                    End If
                    ' The array grows by one slot to make room for the new entry.
                    If ChgMenu.TMenu Is Nothing Then
                        ReDim ChgMenu.TMenu(0)
                    Else
                        ReDim Preserve ChgMenu.TMenu(ChgMenu.TMenu.Length)
                    End If
                    Dim i As Integer
                    ' Entries from index to the old end move up one slot. They are copied from the
                    ' top down, so no entry is overwritten before it has moved. Example: slots
                    ' 0..3 and index 2. The array grows to 0..4, then slot 4 takes slot 3 and slot
                    ' 3 takes slot 2, which frees slot 2.
                    If index < ChgMenu.TMenu.Length - 1 Then
                        For i = ChgMenu.TMenu.Length - 1 To index + 1 Step -1
                            Menu_Tbl_Cpy(ChgMenu.TMenu(i), ChgMenu.TMenu(i - 1))
                        Next
                    End If
                    Dim TempDtFmTbl As 設定.Menu
                    Dim S_Macro As String
                    ' Image formats in SetMenu are written to the image folder before SetMenu is
                    ' stored, so the stored entry carries a file number instead of the image data.
                    If Not SetMenu.DtFmTbl Is Nothing Then
                        For i = 0 To SetMenu.DtFmTbl.Length - 1
                            Select Case SetMenu.DtFmTbl(i)
                                Case DataFormats.Bitmap, DataFormats.Dib, DataFormats.EnhancedMetafile
                                    'テンポラリーの画像をイメージフォルダに保存する。
                                    If 設定.AppControl.Ope = 設定.MenuOperation.Clip Then
                                        ' The image branch runs only while 設定.AppControl.Ope is
                                        ' Clip. The name returned here is used as the file name
                                        ' and, through Idx, as the slot in 設定.FMenu.DataTbl,
                                        ' FileNmTbl and workString. Image_Save parses it with
                                        ' Int32.Parse, so it must be a whole number.
                                        S_Macro = 関数0.Get_Image_File_Name(FileNmTbl, DataTbl, ImageTip, 0)
                                        ' BMap is the only DataAtbt that Image_Save acts on, and
                                        ' Image_Save looks only at DtFmTbl(0), so the single
                                        ' format is placed there.
                                        TempDtFmTbl = New 設定.Menu
                                        With TempDtFmTbl
                                            .DataAtbt = 設定.SvFormat.BMap
                                            ReDim .DtFmTbl(0)
                                            .DtFmTbl(0) = SetMenu.DtFmTbl(i)
                                            .TipData = SetMenu.DataTbl(i)
                                            .IMageFile = 関数0.Dir_Name_Get(設定.AppControl.UseMenuFile, 設定.Folder.Image) & "\" & S_Macro        'テンポラリメニューのファイル名
                                            .Idx = S_Macro
                                        End With
                                        Call Image_Save(TempDtFmTbl)        'メニューをイメージフォルダに保存する
                                        ' The data entry is emptied and IMageFile is set to the
                                        ' bare number. The builders later parse that number as the
                                        ' slot of the thumbnail in 設定.FMenu.DataTbl and
                                        ' workString.
                                        SetMenu.DataTbl(i) = ""
                                        SetMenu.IMageFile = S_Macro
                                    End If
                                Case DataFormats.Tiff
                            End Select
                        Next
                    End If
                    ' The new entry is a deep copy, so later changes to SetMenu's nested data do
                    ' not reach the tree.
                    Menu_Tbl_Cpy(ChgMenu.TMenu(index), SetMenu)
                    ' IDs from index onward are renumbered to match their slots. For example,
                    ' after inserting at 2 into slots 0..4, the entries at 2, 3 and 4 get IDs 2, 3
                    ' and 4.
                    For i = index To ChgMenu.TMenu.Length - 1
                        ChgMenu.TMenu(i).ID = i
                    Next
                Case 設定.MenuOperation.上書き, 設定.MenuOperation.テキスト変更
                    ' Overwrite replaces the slot with a deep copy of SetMenu, children included,
                    ' without renumbering. The slot takes SetMenu's own ID.
                    Menu_Tbl_Cpy(ChgMenu.TMenu(index), SetMenu)
                Case 設定.MenuOperation.名前変更
                    ChgMenu.TMenu(index).Text = SetMenu.Text
                Case 設定.MenuOperation.下層移動
                    ' Push-down discards every current child of ChgMenu and leaves two slots: the
                    ' placeholder, and SetMenu at slot 1. index is not used in this case.
                    ReDim ChgMenu.TMenu(1)
                    Menu_Tbl_Cpy(ChgMenu.TMenu(1), SetMenu)
                Case 設定.MenuOperation.切り取り, 設定.MenuOperation.削除
                    If Ope = 設定.MenuOperation.切り取り Then
                        ' The deep copy in TempMenu is taken before the slot is removed below, so
                        ' TempMenu still holds the item after it has left the tree.
                        Menu_Tbl_Cpy(設定.AppControl.TempMenu, ChgMenu.TMenu(index))         'テンポラリメニューに切り取った項目を挿入
                        設定.AppControl.TempMenu.OpeN = Ope
                        設定.AppControl.Ope = Ope
                    End If
                    Dim i As Integer
                    ' Entries after index move down one slot and take their new position as ID,
                    ' and the last slot is then cut off. Example: slots 0..3 and index 1. Slot 1
                    ' takes slot 2, slot 2 takes slot 3, and the array shrinks to 0..2.
                    For i = index To ChgMenu.TMenu.Length - 2
                        Menu_Tbl_Cpy(ChgMenu.TMenu(i), ChgMenu.TMenu(i + 1))
                        ChgMenu.TMenu(i).ID = i
                    Next
                    ReDim Preserve ChgMenu.TMenu(ChgMenu.TMenu.Length - 2)
                    ' When only the placeholder remains, the parent no longer holds items, so its
                    ' DataAtbt becomes Null unless it is Auto.
                    If ChgMenu.TMenu.Length = 1 Then
                        If ChgMenu.DataAtbt <> 設定.SvFormat.Auto Then ChgMenu.DataAtbt = 設定.SvFormat.Null
                    End If
                Case 設定.MenuOperation.コピー, 設定.MenuOperation.動作
                    ' Copy and 動作 leave the tree unchanged and only fill TempMenu and the two
                    ' operation fields.
                    Menu_Tbl_Cpy(設定.AppControl.TempMenu, ChgMenu.TMenu(index))           'テンポラリメニューにコピー項目を挿入
                    設定.AppControl.TempMenu.OpeN = Ope
                    設定.AppControl.Ope = Ope
            End Select
        Catch ex As Exception
            MsgBox(ex.Message & " Menu_Chg")
        End Try

    End Sub
    ''' <summary>
    ''' ディープコピー OBJのコピー
    '''ダイナミックキャストは 継承関係にあるものにしか使えない
    '''Deserializeのキャストはメソッドの 戻り値 が Object 型であり
    '''継承関係でないことに留意
    ''' </summary>
    ''' <param name="OutMenu">コピーするメニュー</param>
    ''' <param name="SetMenu">コピーされるメニュー</param>
    Public Sub Menu_Tbl_Cpy(ByRef OutMenu As 設定.Menu, ByVal SetMenu As 設定.Menu)
        ' CopyMenu starts as a new node, and OutMenu is assigned only at the end. If the round
        ' trip throws, OutMenu keeps its old value.
        Dim CopyMenu As New 設定.Menu
        Try
            Dim ms As New System.IO.MemoryStream()
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            'シリアル化する
            'MemoryStreamに書き込む
            'シリアル化したいデータ
            ms.Seek(0, System.IO.SeekOrigin.Begin)
            ' Serializing and deserializing through the stream produces a new object graph, so the
            ' copy's arrays and nested TMenu entries are separate from SetMenu's.
            bf.Serialize(ms, SetMenu)
            'デシリアル化する
            'MemoryStreamから読み込む
            ms.Seek(0, System.IO.SeekOrigin.Begin)
            CopyMenu = CType(bf.Deserialize(ms), 設定.Menu)
            ms.Dispose()
            If Not SetMenu.DtFmTbl Is Nothing Then
                Dim i As Integer
                For i = 0 To SetMenu.DtFmTbl.Length - 1
                    ' Enhanced-metafile entries are then pointed back at the source's objects, so
                    ' for that format the copy and the source share one data object.
                    If SetMenu.DtFmTbl(i) = DataFormats.EnhancedMetafile Then
                        CopyMenu.DataTbl(i) = SetMenu.DataTbl(i)
                    End If
                Next
            End If
            'OBJのコピー
            CopyMenu.MenuBody = SetMenu.MenuBody
            ' MenuBody, the control built for the node, is taken over as the same object rather
            ' than copied, so the copy still points at the control on the form.
            OutMenu = CopyMenu
        Catch ex As Exception
            MsgBox(ex.Message & " Menu_Tbl_Cpy")
        End Try


    End Sub
    ''' <summary>
    ''' Makes OutMenu share InMenu's three tables. Arrays are reference objects, so later element
    ''' changes made through either node show in both.
    ''' </summary>
    Public Sub CopyControlData(ByRef OutMenu As 設定.Menu, ByVal InMenu As 設定.Menu)
        Try
            OutMenu.DataTbl = InMenu.DataTbl
            OutMenu.FileNmTbl = InMenu.FileNmTbl
            OutMenu.workString = InMenu.workString
        Catch ex As Exception
            MsgBox(ex.Message & " Ctrl_Cpy")
        End Try

    End Sub
    ''' <summary>
    ''' Writes the image of a BMap node to the file named in IMageFile. It records the result in the
    ''' tables of 設定.FMenu at slot Int32.Parse(Idx): FileNmTbl becomes True, DataTbl gets a square
    ''' thumbnail of 設定.AppControl.ImageSize, and workString gets "width×height (size KB)". The
    ''' branch is chosen by DtFmTbl(0) alone, and TIFF or any other format writes nothing.
    ''' </summary>
    Public Sub Image_Save(ByVal InMenu As 設定.Menu)
        Try
            ' Nodes with any other DataAtbt are ignored.
            If InMenu.DataAtbt <> 設定.SvFormat.BMap Then Exit Sub

            Select Case InMenu.DtFmTbl(0)
                Case DataFormats.EnhancedMetafile
                    Dim meta As System.Drawing.Imaging.Metafile = CType(InMenu.TipData, System.Drawing.Imaging.Metafile)

                    Try
                        Dim iTClip As New API関係.MyClipboard()

                        ' The save call gets a clone of the metafile, and the tables are updated
                        ' only when it returns True. The original meta is still read for the
                        ' thumbnail and size.
                        If iTClip.EMeta_File_Save(CType(meta.Clone, System.Drawing.Imaging.Metafile), InMenu.IMageFile) Then
                            設定.FMenu.FileNmTbl(Int32.Parse(InMenu.Idx)) = True
                            設定.FMenu.DataTbl(Int32.Parse(InMenu.Idx)) = meta.GetThumbnailImage(設定.AppControl.ImageSize, 設定.AppControl.ImageSize, Nothing, IntPtr.Zero)
                            Dim finfo As New System.IO.FileInfo(InMenu.IMageFile)
                            ' Size in KB is bytes/1024 plus 0.5, rounded by Math.Round, which
                            ' rounds halves to even. For example, 1500 bytes gives 1.46 + 0.5 =
                            ' 1.96, shown as 2; 2048 bytes gives exactly 2.5, shown as 2; 3072
                            ' bytes gives 3.5, shown as 4. "#,##0" adds the current culture's
                            ' group separators.
                            Dim i As Double = Math.Round(finfo.Length / 1024.0 + 0.5)
                            Dim File_Size As String = i.ToString("#,##0")
                            設定.FMenu.workString(Int32.Parse(InMenu.Idx)) = meta.Size.Width.ToString & "×" & meta.Size.Height.ToString & " (" & File_Size & " KB)"
                        End If
                    Catch ex As Exception
                        MsgBox(ex.Message & " Save_Metafile")
                    End Try
                    ' meta is disposed whether or not the save succeeded, because the inner Catch
                    ' does not leave the method.
                    meta.Dispose()
                Case DataFormats.Dib
                    Try
                        ' The DIB data arrives as a MemoryStream and is rewound before use.
                        Dim ms As System.IO.MemoryStream = CType(InMenu.TipData, System.IO.MemoryStream)
                        ms.Seek(0, System.IO.SeekOrigin.Begin)
                        'BinaryFormatterの作成
                        Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                        'ファイルを開く
                        Dim fs As System.IO.FileStream = New System.IO.FileStream(InMenu.IMageFile, System.IO.FileMode.Create)
                        'シリアル化し、書き込む
                        bf.Serialize(fs, ms)
                        '閉じる
                        fs.Close()
                        fs.Dispose()
                        ' The file holds the MemoryStream object as written by BinaryFormatter,
                        ' not a plain bitmap. The thumbnail comes from a Bitmap built from the
                        ' same stream, which is disposed once its size has been read.
                        Dim iBmp As Image = 関数0.CreateBitmapFromDIB(CType(InMenu.TipData, System.IO.MemoryStream))
                        設定.FMenu.FileNmTbl(Int32.Parse(InMenu.Idx)) = True
                        設定.FMenu.DataTbl(Int32.Parse(InMenu.Idx)) = iBmp.GetThumbnailImage(設定.AppControl.ImageSize, 設定.AppControl.ImageSize, Nothing, IntPtr.Zero)
                        Dim finfo As New System.IO.FileInfo(InMenu.IMageFile)
                        Dim i As Double = Math.Round(finfo.Length / 1024.0 + 0.5)
                        Dim File_Size As String = i.ToString("#,##0")
                        設定.FMenu.workString(Int32.Parse(InMenu.Idx)) = iBmp.Size.Width.ToString & "×" & iBmp.Size.Height.ToString & " (" & File_Size & " KB)"
                        iBmp.Dispose()
                    Catch ex As Exception
                        MsgBox(ex.Message & " Save_Dib")
                    End Try

                Case DataFormats.Bitmap
                    ' A Bitmap is saved in BMP format. As in the metafile branch, the source image
                    ' is disposed after the attempt.
                    Dim iBmp As Image = CType(InMenu.TipData, Image)
                    Try
                        iBmp.Save(InMenu.IMageFile, System.Drawing.Imaging.ImageFormat.Bmp)
                        設定.FMenu.FileNmTbl(Int32.Parse(InMenu.Idx)) = True
                        設定.FMenu.DataTbl(Int32.Parse(InMenu.Idx)) = iBmp.GetThumbnailImage(設定.AppControl.ImageSize, 設定.AppControl.ImageSize, Nothing, IntPtr.Zero)
                        Dim finfo As New System.IO.FileInfo(InMenu.IMageFile)
                        Dim i As Double = Math.Round(finfo.Length / 1024.0 + 0.5)
                        Dim File_Size As String = i.ToString("#,##0")
                        設定.FMenu.workString(Int32.Parse(InMenu.Idx)) = iBmp.Size.Width.ToString & "×" & iBmp.Size.Height.ToString & " (" & File_Size & " KB)"
                    Catch ex As Exception
                        MsgBox(ex.Message & " Save_Bitmap")
                    End Try
                    iBmp.Dispose()

                Case DataFormats.Tiff
            End Select
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & " Image_Save")
        End Try


    End Sub
    ''' <summary>指定したメニューの親項目をフルにしたIDテーブル & 最期に操作したメニュー
    ''' を返す</summary>
    ''' <param name="InMenu">操作対象のメニュー構造体</param>
    ''' <param name="OutId">選択されたメニューのIDテーブル</param>
    ''' <param name="LastMenu">最期に操作したメニュー</param>
    Public Function Get_Select_ID(ByVal InMenu As 設定.Menu, ByRef OutId As System.Text.StringBuilder, ByRef LastMenu As 設定.Menu) As 設定.SvFormat
        ' Finds the first top-level item whose menu control reports Pressed and writes its slot to
        ' OutId. Get_Select_Tool_ID then appends comma-separated slots for the selected entries
        ' below it, so OutId reads for example "3,2,1", with no root part. LastMenu ends as the
        ' deepest selected node. The result is Add or Auto when the top-level item has that
        ' DataAtbt, and Null otherwise. If nothing is pressed, OutId and LastMenu stay unchanged.
        Dim SvForm As 設定.SvFormat = 設定.SvFormat.Null
        Try
            For i As Integer = 1 To InMenu.TMenu.Length - 1
                ' The cast relies on MenuBody holding the Func_Menu_Class that
                ' Make_Menu_From_FMenu stored for the item.
                If CType(InMenu.TMenu(i).MenuBody, Func_Menu_Class).Pressed Then
                    If InMenu.TMenu(i).DataAtbt = 設定.SvFormat.Add Then SvForm = 設定.SvFormat.Add
                    If InMenu.TMenu(i).DataAtbt = 設定.SvFormat.Auto Then SvForm = 設定.SvFormat.Auto
                    OutId.Append(i)
                    LastMenu = InMenu.TMenu(i)
                    Get_Select_Tool_ID(InMenu.TMenu(i), OutId, LastMenu)
                    ' Only the first pressed item counts.
                    Exit For
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message & " Get_Select_ID")
        End Try

        Return SvForm

    End Function

    ''' <summary>
    ''' Appends "," and the slot of the first child whose tool control is Selected or Pressed, then
    ''' repeats one level down. Each level adds at most one part, and a level with no such child
    ''' ends the path.
    ''' </summary>
    Public Sub Get_Select_Tool_ID(ByVal InMenu As 設定.Menu, ByRef OutId As System.Text.StringBuilder, ByRef LastMenu As 設定.Menu)
        Try
            For i As Integer = 1 To InMenu.TMenu.Length - 1
                ' Under Mono a folder whose drop-down is open is Pressed, not Selected.
                If CType(InMenu.TMenu(i).MenuBody, Func_Tool_Class).Selected OrElse CType(InMenu.TMenu(i).MenuBody, Func_Tool_Class).Pressed Then
                    OutId.Append("," & i)
                    LastMenu = InMenu.TMenu(i)
                    Get_Select_Tool_ID(InMenu.TMenu(i), OutId, LastMenu)
                    Exit For
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message & " Get_Select_Tool_ID")
        End Try

    End Sub

    ''' <summary>
    ''' Creates one Func_Menu_Class for each top-level node of 設定.FMenu and one Func_Tool_Class for
    ''' each second-level node. Deeper levels go to Make_Tool_From_FMenu, and each control is stored
    ''' in its node's MenuBody. The form is then widened or restored to fit the strip, and a
    ''' rectangular window region is applied. A leaf shows its TipData or, for image formats, the
    ''' thumbnail and size text stored in 設定.FMenu at the slot parsed from IMageFile.
    ''' </summary>
    Public Sub Make_Menu_From_FMenu(ByVal K_Form As MainForm)
        Try
            If 設定.FMenu.TMenu Is Nothing Then Exit Sub
            Dim hRgn As Integer
            Dim iReturn As Integer
            ' menu_width starts at the form's minimum width and grows by each item's width plus
            ' 設定.AppControl.MenuPlus.
            Dim menu_width As Integer = 設定.AppControl.FormMiniWidth
            Dim rect As Size = Nothing
            rect = K_Form.KFormSize

            For Mj As Integer = 1 To 設定.FMenu.TMenu.Length - 1
                Dim new_menu As New Func_Menu_Class()

                With new_menu
                    ' A node without Text is marked Err and shown as "Error Menu", which also
                    ' gives it the error color below.
                    If 設定.FMenu.TMenu(Mj).Text Is Nothing Then
                        設定.FMenu.TMenu(Mj).DataAtbt = 設定.SvFormat.Err

                        .Text = "Error Menu"
                        .K_Form = K_Form
                        .MenuIndex = Mj
                        ' The width is the text measured in the strip's font plus
                        ' 設定.AppControl.TexPlus.
                        .Size = TextRenderer.MeasureText(.Text, K_Form.MainMenu.Font)
                        .Width += 設定.AppControl.TexPlus
                        .ToolTipText = ""
                    Else
                        .Text = 設定.FMenu.TMenu(Mj).Text
                        .K_Form = K_Form
                        .MenuIndex = Mj
                        .Size = TextRenderer.MeasureText(.Text, K_Form.MainMenu.Font)
                        .Width += 設定.AppControl.TexPlus

                        ' Items that hold children get no tooltip; only leaves show data.
                        If 設定.FMenu.TMenu(Mj).TMenu.Length > 1 Then
                            .ToolTipText = ""
                        Else
                            Try
                                ' TipData.ToString throws when TipData is Nothing, and the tooltip
                                ' is then left empty.
                                .ToolTipText = 設定.FMenu.TMenu(Mj).TipData.ToString
                            Catch ex As Exception
                                .ToolTipText = ""
                            End Try
                            Try
                                If Not 設定.FMenu.TMenu(Mj).DtFmTbl Is Nothing Then
                                    Dim i As Integer
                                    Dim dataFormat As String
                                    For i = 0 To 設定.FMenu.TMenu(Mj).DtFmTbl.Length - 1
                                        dataFormat = 設定.FMenu.TMenu(Mj).DtFmTbl(i)
                                        Select Case dataFormat
                                            Case DataFormats.Bitmap, DataFormats.Dib, DataFormats.EnhancedMetafile
                                                Try
                                                    ' The slot is IMageFile parsed as a number, the
                                                    ' value Menu_Chg stored after saving the image. A
                                                    ' parse failure or a missing slot only clears the
                                                    ' tooltip.
                                                    .Image = CType(設定.FMenu.DataTbl(Int32.Parse(設定.FMenu.TMenu(Mj).IMageFile)), Image)
                                                    .ToolTipText = 設定.FMenu.workString(Int32.Parse(設定.FMenu.TMenu(Mj).IMageFile))
                                                Catch ex As Exception
                                                    .ToolTipText = ""
                                                End Try
                                            Case DataFormats.Tiff
                                        End Select
                                    Next
                                End If
                            Catch ex As Exception
                                設定.FMenu.TMenu(Mj).DataAtbt = 設定.SvFormat.Err
                                .Text = "Error Menu"
                            End Try

                        End If
                    End If
                End With
                ' The color follows DataAtbt. Err, Auto, Add and Null have fixed colors. For other
                ' values, items that hold children get BtnDnExist and leaves are colored by
                ' 関数1.Do_Ope_Color_Ctrl.
                Select Case 設定.FMenu.TMenu(Mj).DataAtbt
                    Case 設定.SvFormat.Err
                        new_menu.BackColor = 設定.ClipColorControl.Err
                    Case 設定.SvFormat.Auto
                        new_menu.BackColor = 設定.ClipColorControl.AutoClip
                    Case 設定.SvFormat.Add
                        new_menu.BackColor = 設定.ClipColorControl.AddMenu
                    Case 設定.SvFormat.Null
                        new_menu.BackColor = 設定.ClipColorControl.Null
                    Case Else
                        If 設定.FMenu.TMenu(Mj).TMenu.Length > 1 Then
                            new_menu.BackColor = 設定.ClipColorControl.BtnDnExist
                        Else
                            関数1.Do_Ope_Color_Ctrl(new_menu, Nothing, 設定.FMenu.TMenu(Mj))
                        End If
                End Select

                K_Form.MainMenu.Items.Add(new_menu)
                設定.FMenu.TMenu(Mj).MenuBody = new_menu

                ' Items(Mj) is the item just added as long as the strip held exactly one item, at
                ' index 0, before the loop, which is the state Menu_Body_Clear leaves.
                menu_width += K_Form.MainMenu.Items(Mj).Width + 設定.AppControl.MenuPlus

                ' Second-level nodes become drop-down tools of the new item. Their MenuBody is set
                ' before any recursion, because Make_Tool_From_FMenu reads the parent's control
                ' from MenuBody.
                For ni As Integer = 1 To 設定.FMenu.TMenu(Mj).TMenu.Length - 1
                    Dim new_tool As New Func_Tool_Class()
                    With new_tool
                        .K_Form = K_Form
                        .Text = 設定.FMenu.TMenu(Mj).TMenu(ni).Text
                        CType(K_Form.MainMenu.Items(new_menu.MenuIndex), Func_Menu_Class).DropDownItems.Add(new_tool)
                        設定.FMenu.TMenu(Mj).TMenu(ni).MenuBody = new_tool
                        If 設定.FMenu.TMenu(Mj).TMenu(ni).TMenu.Length > 1 Then
                            ' The top-level item's DataAtbt and AddOffset are passed down, so
                            ' every deeper image lookup uses the same offset.
                            Call Make_Tool_From_FMenu(設定.FMenu.TMenu(Mj).TMenu(ni), 設定.FMenu.TMenu(Mj).DataAtbt, 設定.FMenu.TMenu(Mj).AddOffset)
                            .ToolTipText = ""
                            .BackColor = 設定.ClipColorControl.BtnDnExist
                        Else
                            If 設定.FMenu.TMenu(Mj).TMenu(ni).DataAtbt = 設定.SvFormat.Null Then
                                .BackColor = 設定.ClipColorControl.Null
                            Else
                                関数1.Do_Ope_Color_Ctrl(Nothing, new_tool, 設定.FMenu.TMenu(Mj).TMenu(ni))
                            End If

                            .ToolTipText = 設定.FMenu.TMenu(Mj).TMenu(ni).TipData
                            If Not 設定.FMenu.TMenu(Mj).TMenu(ni).DtFmTbl Is Nothing Then
                                Dim i As Integer
                                Dim dataFormat As String
                                For i = 0 To 設定.FMenu.TMenu(Mj).TMenu(ni).DtFmTbl.Length - 1
                                    dataFormat = 設定.FMenu.TMenu(Mj).TMenu(ni).DtFmTbl(i)
                                    Select Case dataFormat
                                        Case DataFormats.Bitmap, DataFormats.Dib, DataFormats.EnhancedMetafile
                                            Try
                                                ' Under an Add top-level item the slot is IMageFile
                                                ' plus the item's AddOffset; for example, IMageFile
                                                ' "4" with AddOffset 10 reads slot 14. Otherwise
                                                ' IMageFile alone is used. A failed lookup leaves
                                                ' the tool without an image.
                                                If 設定.FMenu.TMenu(Mj).DataAtbt = 設定.SvFormat.Add Then
                                                    .Image = CType(設定.FMenu.DataTbl(Int32.Parse(設定.FMenu.TMenu(Mj).TMenu(ni).IMageFile) + 設定.FMenu.TMenu(Mj).AddOffset), Image)
                                                    .ToolTipText = 設定.FMenu.workString(Int32.Parse(設定.FMenu.TMenu(Mj).TMenu(ni).IMageFile) + 設定.FMenu.TMenu(Mj).AddOffset)
                                                Else
                                                    .Image = CType(設定.FMenu.DataTbl(Int32.Parse(設定.FMenu.TMenu(Mj).TMenu(ni).IMageFile)), Image)
                                                    .ToolTipText = 設定.FMenu.workString(Int32.Parse(設定.FMenu.TMenu(Mj).TMenu(ni).IMageFile))
                                                End If
                                            Catch ex As Exception
                                            End Try

                                        Case DataFormats.Tiff
                                    End Select
                                Next
                            End If
                        End If
                    End With

                Next

            Next
            ' The form grows to the summed width when the items need more than KFormSize's width;
            ' otherwise it returns to that width.
            If menu_width > K_Form.KFormSize.Width Then
                If K_Form.Width <> menu_width Then K_Form.Width = menu_width
            Else
                If K_Form.Width <> K_Form.KFormSize.Width Then
                    K_Form.Width = K_Form.KFormSize.Width
                End If
            End If

            '丸めを作る
            hRgn = API関係.CreateRectRgn(0, 0, K_Form.Bounds.Size.Width, K_Form.Bounds.Size.Height)
            '丸めを設定
            iReturn = API関係.SetWindowRgn(CInt(K_Form.Handle), hRgn, True)
            '丸めのオブジェクトを削除 (設定できた領域はウィンドウのもの)
            If iReturn = 0 Then iReturn = API関係.DeleteObject(hRgn)
        Catch ex As Exception
            MsgBox(ex.Message & " Make_Menu_From_FMenu")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Adds a tool for each child of InMenu to the drop-down of InMenu's own control, which must
    ''' already be stored in InMenu.MenuBody. It recurses into children that hold entries of their
    ''' own. Children whose TMenu is Nothing get only the control, with no tooltip, color or image.
    ''' DtFormat and DtOffset come from the top-level item and choose the thumbnail slot, as in
    ''' Make_Menu_From_FMenu.
    ''' </summary>
    Public Sub Make_Tool_From_FMenu(ByVal InMenu As 設定.Menu, _
                                    ByVal DtFormat As 設定.SvFormat, ByVal DtOffset As Integer)
        Try
            If InMenu.TMenu Is Nothing Then Exit Sub
            For i As Integer = 1 To InMenu.TMenu.Length - 1

                Dim new_tool As New Func_Tool_Class()

                With new_tool
                    .K_Form = CType(InMenu.MenuBody, Func_Tool_Class).K_Form
                    .Text = InMenu.TMenu(i).Text
                    .ID = i
                End With
                CType(InMenu.MenuBody, Func_Tool_Class).DropDownItems.Add(new_tool)       '追加
                ' The control must be stored before the recursive call, because the next level
                ' reads it from MenuBody to find its drop-down.
                InMenu.TMenu(i).MenuBody = new_tool
                '↓ヌル参照になる可能性のある変数'new_tool'のメンバーへの参照です。
                'エラー回避対策【IF】
                With new_tool
                    If InMenu.TMenu(i).TMenu Is Nothing Then
                    Else
                        If InMenu.TMenu(i).TMenu.Length > 1 Then
                            Call Make_Tool_From_FMenu(InMenu.TMenu(i), DtFormat, DtOffset)
                            .ToolTipText = ""
                            .BackColor = 設定.ClipColorControl.BtnDnExist
                        Else
                            .ToolTipText = InMenu.TMenu(i).TipData
                            If InMenu.TMenu(i).DataAtbt = 設定.SvFormat.Null Then
                                .BackColor = 設定.ClipColorControl.Null
                            Else
                                関数1.Do_Ope_Color_Ctrl(Nothing, new_tool, InMenu.TMenu(i))
                            End If

                            If Not InMenu.TMenu(i).DtFmTbl Is Nothing Then
                                Dim a As Integer
                                Dim dataFormat As String
                                For a = 0 To InMenu.TMenu(i).DtFmTbl.Length - 1
                                    dataFormat = InMenu.TMenu(i).DtFmTbl(a)
                                    Select Case dataFormat
                                        Case DataFormats.Bitmap, DataFormats.Dib, DataFormats.EnhancedMetafile
                                            Try
                                                If DtFormat = 設定.SvFormat.Add Then
                                                    ' For Add top-level items the slot is shifted by
                                                    ' DtOffset; for example, IMageFile "2" with DtOffset
                                                    ' 5 reads slot 7.
                                                    .Image = CType(設定.FMenu.DataTbl(Int32.Parse(InMenu.TMenu(i).IMageFile) + DtOffset), Image)
                                                    .ToolTipText = 設定.FMenu.workString(Int32.Parse(InMenu.TMenu(i).IMageFile) + DtOffset)
                                                Else
                                                    .Image = CType(設定.FMenu.DataTbl(Int32.Parse(InMenu.TMenu(i).IMageFile)), Image)
                                                    .ToolTipText = 設定.FMenu.workString(Int32.Parse(InMenu.TMenu(i).IMageFile))
                                                End If
                                            Catch ex As Exception
                                            End Try

                                        Case DataFormats.Tiff
                                    End Select
                                Next
                            End If
                        End If
                    End If
                End With
            Next
        Catch ex As Exception
            MsgBox(ex.Message & " Make_Tool_From_FMenu")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the tree and the menu strip from scratch while the form is disabled and its layout
    ''' suspended. The tree is flattened with operation Menu, so no child is skipped. It is then
    ''' reloaded, which renumbers every path densely, and the old items are removed from the strip
    ''' before Make_Menu_From_FMenu creates new ones.
    ''' </summary>
    Public Sub Menu_Body_ReWrite(ByVal K_Form As MainForm)
        K_Form.Enabled = False
        K_Form.SuspendLayout()
        '+++++++++++++++++++
        Try
            Dim RecordM() As 設定.Menu = Nothing
            ' Flattening must happen before FMenu is cleared, because RecordM is the only source
            ' the rebuild reads.
            Get_FOut_Menu(設定.FMenu, RecordM, "0", 設定.MenuOperation.Menu)       'コントロールの情報を保存
            ' Menu_Body_Clear removes the strip's items from index 1 onward before the new ones
            ' are added.
            Menu_Body_Clear(K_Form) : 設定.FMenu = Nothing        'FMenuクリア
            設定.FMenu = Nothing
            FMenu_from_GetFileData(設定.FMenu, RecordM)      'コントロールの情報をメニュー構造体に追加
            Make_Menu_From_FMenu(K_Form)
        Catch ex As Exception
            MsgBox(ex.Message & " Menu_Body_ReWrite")

        End Try

        '+++++++++++++++++++
        K_Form.ResumeLayout(False)
        ' Layout is resumed and the form re-enabled even when the rebuild failed, since the Catch
        ' above does not leave the method.
        K_Form.PerformLayout()
        K_Form.Enabled = True

    End Sub

    ''' <summary>
    ''' Removes strip items from the end down to index 1. Going backwards keeps the remaining
    ''' indexes valid, and the item at index 0 is never removed.
    ''' </summary>
    Public Sub Menu_Body_Clear(ByVal K_Form As MainForm)
        Try
            Dim Count As Integer = K_Form.MainMenu.Items.Count
            For i As Integer = Count - 1 To 1 Step -1
                K_Form.MainMenu.Items.RemoveAt(i)
            Next
        Catch ex As Exception
            MsgBox(ex.Message & " Menu_Clear")
        End Try


    End Sub

    ''' <summary>
    ''' Strips an item's own data so it can act as a menu. DataAtbt becomes Menu, and the data
    ''' tables, tip text and image number are emptied, while Text and children stay. AddOffset (set
    ''' to -999) and workString are reset unless ope is Null and SvFormat is Add, which keeps an Add
    ''' item's offset into the shared tables.
    ''' </summary>
    Private Sub Menu_Clear(ByRef InMenu As 設定.Menu, ByVal ope As 設定.MenuOperation, ByVal SvFormat As 設定.SvFormat)
        Try
            If ope = 設定.MenuOperation.Null And SvFormat = 設定.SvFormat.Add Then
            Else
                InMenu.AddOffset = -999
                InMenu.workString = Nothing
            End If

            InMenu.DataAtbt = 設定.SvFormat.Menu       'クリア後はメニュー
            InMenu.DataTbl = Nothing        'データテーブルの再生成
            InMenu.DtFmTbl = Nothing        'データテーブルの再生成
            InMenu.FileNmTbl = Nothing
            InMenu.TipData = ""
            InMenu.IMageFile = ""
        Catch ex As Exception
            MsgBox(ex.Message & " Menu_Clear")
        End Try

    End Sub

    ''' <summary>
    ''' Visits children before their parent and clears only nodes that hold children; the data of
    ''' leaves stays. Under 登録, every such node is cleared and every leaf's AddOffset becomes -999.
    ''' Under other operations, Add nodes are skipped, Auto nodes only get AddOffset reset, and the
    ''' rest are cleared. SvFormat is passed down unchanged and matters only to Menu_Clear when ope
    ''' is Null.
    ''' </summary>
    Public Sub MenuTbl_Clean_Ope(ByRef InMenu As 設定.Menu, ByVal ope As 設定.MenuOperation, ByVal SvFormat As 設定.SvFormat)
        Try
            If InMenu.TMenu Is Nothing Then
                If ope = 設定.MenuOperation.登録 Then
                    InMenu.AddOffset = -999
                End If
                Exit Sub
            Else
                If InMenu.TMenu.Length = 1 Then
                    If ope = 設定.MenuOperation.登録 Then
                        InMenu.AddOffset = -999
                    End If
                    Exit Sub
                End If
            End If
            Dim i As Integer
            For i = 1 To InMenu.TMenu.Length - 1
                MenuTbl_Clean_Ope(InMenu.TMenu(i), ope, SvFormat)
            Next
            If ope = 設定.MenuOperation.登録 Then
                Menu_Clear(InMenu, ope, SvFormat)
            Else
                Select Case InMenu.DataAtbt
                    Case 設定.SvFormat.Add
                    Case 設定.SvFormat.Auto
                        InMenu.AddOffset = -999
                    Case Else
                        Menu_Clear(InMenu, ope, SvFormat)
                End Select
            End If

        Catch ex As Exception
            MsgBox(ex.Message & " MenuTbl_Clean_Ope")

        End Try
    End Sub

    ''' <summary>
    ''' Runs MenuTbl_Clean_Ope on each top-level item, with that item's own DataAtbt as SvFormat, so
    ''' Add status is judged at the top level for the whole subtree. The root, and a tree with no
    ''' items, are left alone.
    ''' </summary>
    Public Sub MenuTbl_Clean(ByRef InMenu As 設定.Menu, ByVal ope As 設定.MenuOperation)
        Try
            If InMenu.TMenu Is Nothing OrElse InMenu.TMenu.Length = 1 Then Exit Sub
            Dim i As Integer
            For i = 1 To InMenu.TMenu.Length - 1
                MenuTbl_Clean_Ope(InMenu.TMenu(i), ope, InMenu.TMenu(i).DataAtbt)
            Next
        Catch ex As Exception
            MsgBox(ex.Message & " MenuTbl_Clean")
        End Try
    End Sub
    ''' <summary>
    ''' Applies ope at the comma path in FMenu.Idx, whose first part is a top-level slot: one part
    ''' means a top-level item, more parts mean an item inside submenus. Insert-type operations add
    ''' 1 to the last part so the entry lands after the selected one, while 挿入 takes the selected
    ''' slot and pushes it down. Top-level edits call Menu_Chg on FMenu directly, and deeper edits
    ''' go through Tool_Menu_Chg or Tool_Menu_Add.
    ''' </summary>
    Public Sub FMenu_Tbl_Set(ByVal K_Form As MainForm, _
                             ByRef FMenu As 設定.Menu, ByVal INMenu As 設定.Menu, _
                             ByVal ope As 設定.MenuOperation, ByVal TBText As String)
        Try

            Dim TempIdTbl() As String = FMenu.Idx.Split(","c)
            Dim TempMenuTbl() As 設定.Menu = Nothing
            Menu_Tbl_Get(FMenu, TempIdTbl, TempMenuTbl)
            ' Menu_Tbl_Get has consumed TempIdTbl, so the path is split again for the checks
            ' below.
            Dim IDT() As String = FMenu.Idx.Split(","c)
            If IDT.Length = 1 Then
                ' Example: Idx "2" with 登録 gives ID 3, so Menu_Chg inserts at slot 3, after item
                ' 2. With 挿入, ID stays 2 and the old item 2 moves to slot 3.
                Dim ID As Integer = Int32.Parse(IDT(0))
                Select Case ope
                    Case 設定.MenuOperation.登録, 設定.MenuOperation.空項目の登録, 設定.MenuOperation.テキスト入力, 設定.MenuOperation.階層登録
                        'ID初期修正 項目指定を１からはじめるため
                        ID = ID + 1
                End Select
                Select Case ope
                    Case 設定.MenuOperation.下層移動
                        Dim TempMenu As New 設定.Menu
                        ' Push-down deep-copies the item and clears its own data. Menu_Chg then
                        ' replaces its children with that copy at slot 1, so the item becomes a
                        ' folder named TBText that contains its former self.
                        Menu_Tbl_Cpy(TempMenu, FMenu.TMenu(ID))         'FMenu構造体のID番目をTempMenuにコピー
                        TempMenu.ID = 1
                        If TempMenu.TMenu Is Nothing Then
                            ReDim TempMenu.TMenu(0)
                        End If
                        Menu_Clear(FMenu.TMenu(ID), 設定.MenuOperation.Null, FMenu.TMenu(ID).DataAtbt)
                        Menu_Chg(FMenu.TMenu(ID), TempMenu, ID, ope, FMenu.FileNmTbl, FMenu.DataTbl, FMenu.workString)
                        FMenu.TMenu(ID).Text = TBText

                    Case 設定.MenuOperation.切り取り, 設定.MenuOperation.コピー, 設定.MenuOperation.削除, 設定.MenuOperation.動作
                        ' Cut, copy, delete and 動作 act on slot ID of the top level itself, and
                        ' these cases of Menu_Chg do not read SetMenu.
                        Menu_Chg(FMenu, Nothing, ID, ope, FMenu.FileNmTbl, FMenu.DataTbl, FMenu.workString)
                    Case Else
                        INMenu.Text = TBText
                        If INMenu.TMenu Is Nothing Then
                            ReDim INMenu.TMenu(0)
                        End If
                        ' Appending ",1" makes Tool_Menu_Chg descend into the selected item, where
                        ' Menu_Chg inserts at slot 1, so the new entry becomes its first child.
                        ' For example, "2" becomes "2,1" and the entry goes into TMenu(2).
                        If ope = 設定.MenuOperation.空項目へ登録 Then
                            FMenu.Idx = FMenu.Idx & ",1"
                            INMenu.ID = 1
                            Dim IdTbl() As String = FMenu.Idx.Split(","c)
                            Tool_Menu_Chg(FMenu, INMenu, IdTbl, ope, FMenu.FileNmTbl, FMenu.DataTbl, FMenu.workString)
                        Else
                            INMenu.ID = ID
                            Menu_Chg(FMenu, INMenu, ID, ope, FMenu.FileNmTbl, FMenu.DataTbl, FMenu.workString)

                        End If
                End Select

            Else        '項目がサブメニューの場合
                ' For deeper paths only the last part sets the slot; the earlier parts pick the
                ' submenu.
                Dim IDT_EX As Integer = Int32.Parse(IDT(IDT.Length - 1))
                Select Case ope
                    Case 設定.MenuOperation.登録, 設定.MenuOperation.空項目の登録, 設定.MenuOperation.テキスト入力, 設定.MenuOperation.階層登録
                        'ID初期修正 項目指定を１からはじめるため
                        IDT_EX = IDT_EX + 1
                End Select
                Select Case ope
                    Case 設定.MenuOperation.下層移動
                        ' Tool_Menu_Add uses up the split array passed here. SetMenu is Nothing
                        ' because Tool_Menu_Add builds its own copy from the target item.
                        Tool_Menu_Add(FMenu, Nothing, FMenu.Idx.Split(","c), ope, TBText, FMenu.FileNmTbl, FMenu.DataTbl, FMenu.workString)
                    Case Else
                        INMenu.Text = TBText
                        If INMenu.TMenu Is Nothing Then
                            ReDim INMenu.TMenu(0)
                        End If
                        If ope = 設定.MenuOperation.空項目へ登録 Then
                            FMenu.Idx = FMenu.Idx & ",1"
                            INMenu.ID = 1
                        Else
                            INMenu.ID = IDT_EX
                        End If
                        Dim IdTbl() As String = FMenu.Idx.Split(","c)
                        Tool_Menu_Chg(FMenu, INMenu, IdTbl, ope, FMenu.FileNmTbl, FMenu.DataTbl, FMenu.workString)

                End Select
            End If

            ' Resetting Idx to "0" gives the root its own path again once the edit is applied. An
            ' exception above skips this step.
            FMenu.Idx = "0"
            '++++++++++++++++++++++++++++++++++++++++++++++
        Catch ex As Exception
            MsgBox(ex.Message & " FMenu_Tbl_Set")

        End Try


    End Sub

End Module
