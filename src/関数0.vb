''' <summary>
''' Reads the clipboard into Menu entries, checks new entries against the items of the auto-clip
''' list, keeps numbered image files on disk in step with the menu tree, and records undo and redo
''' snapshots. Most routines work on the shared FMenu and AppControl, and catch exceptions to show
''' them in a message box instead of passing them on. Get_ClipData builds an entry whose format
''' names and data sit side by side in DtFmTbl and DataTbl, and W_Ent_Chk compares such an entry
''' with stored items format by format. Image slots are numbered files whose use is flagged in
''' FileNmTbl: EntMenu_OpeStream_Get writes old-new slot pairs into a text stream that
''' EntMenu_ImageFile_Copy then applies, and Image_File_Ctrl clears stale flags, deletes unused
''' files and trims the tables in that order. UnDo_Ent serialises the menu into a ring of memory
''' streams that UnDo_ReDo_Get later reads back.
''' </summary>
Module 関数0


    ''' <summary>
    ''' Turns a packed DIB, as the clipboard's DIB format holds it, into a Bitmap by writing a
    ''' 14-byte BMP file header in front of the unchanged bytes and loading the result; Nothing in
    ''' gives Nothing out.
    ''' </summary>
    Public Function CreateBitmapFromDIB( _
    ByVal dib As System.IO.MemoryStream) As Bitmap

        'nullチェック
        If dib Is Nothing Then
            Return Nothing
        End If

        'バッファの取得 
        Dim buf As Byte() = dib.ToArray

        ' The pixel data follows the info header (its size is the first Int32), the colour table
        ' (biClrUsed entries, or 2^biBitCount when that is 0 and the depth is 8 bits or less) and,
        ' for BI_BITFIELDS with a 40-byte header, three colour masks.
        Dim palettesize As Integer = BitConverter.ToInt32(buf, 0)
        Dim bitCount As Integer = BitConverter.ToInt16(buf, 14)
        Dim colors As Integer = BitConverter.ToInt32(buf, 32)
        ' For example, 8 bits gives 1 << 8 = 256 entries, 4 bits gives 16 and 1 bit gives 2;
        ' deeper images keep 0 here unless biClrUsed says otherwise.
        If colors = 0 AndAlso bitCount <= 8 Then colors = 1 << bitCount
        If palettesize = 40 AndAlso BitConverter.ToInt32(buf, 16) = 3 Then palettesize += 12
        ' Each colour-table entry is four bytes, so palettesize ends as the byte offset of the
        ' pixels within the DIB itself.
        palettesize += colors * 4
        'ファイルサイズチェック
        Dim dataSize As Integer = buf.Length - palettesize
        ' For example, a 1,000-byte 24-bit DIB with a 40-byte header gives a 1,014-byte file whose
        ' pixel data starts at offset 54; an 8-bit one with 256 colours starts at 1,078.
        Dim bmpSize As Integer

        'ヘッダの大きさの合計
        bmpSize = 14 + buf.Length
        'MemoryStreamを作成
        Dim newDib = New System.IO.MemoryStream(bmpSize)
        ' The file header written next is the BM signature, the total size, one four-byte zero
        ' that fills both two-byte reserved fields, and the pixel offset, which counts from the
        ' start of the file and so adds 14 to palettesize.
        Dim bw As New System.IO.BinaryWriter(newDib)
        'ファイルタイプの保存 
        bw.Write(System.Text.Encoding.ASCII.GetBytes("BM"))
        'ファイルサイズの保存 
        bw.Write(bmpSize)
        '予約領域
        bw.Write(0UI)
        '先頭から画像データまでのサイズ
        bw.Write(14 + palettesize)
        '全体のバイトデータを書き込む
        bw.Write(buf)
        bw.Flush()

        ' The writer left the position at the end; rewinding lets the Bitmap read from the
        ' signature.
        newDib.Seek(0, System.IO.SeekOrigin.Begin)
        ' newDib stays open, since a Bitmap made from a stream uses that stream for its whole
        ' lifetime.
        Return New Bitmap(newDib, False)

    End Function

    ''' <summary>
    ''' Compares two images by their bytes: ImageConverter turns each into a byte array and the
    ''' result is True only when the arrays match element for element. Any failure shows a message
    ''' and gives False.
    ''' </summary>
    Function Thumbnail_Equal_Chk(ByVal inThumbnail As Object,
              ByVal stockThumbnail As Object) As Boolean
        Dim CTrg As Boolean = False
        Try
            Dim ic As New ImageConverter()
            ' stockbmp holds the bytes of inThumbnail and outthumbnail those of stockThumbnail;
            ' the comparison is symmetric, so this order does not change the result.
            Dim stockbmp() As Byte = DirectCast(ic.ConvertTo(inThumbnail, GetType(Byte())), Byte())
            Dim outthumbnail() As Byte = DirectCast(ic.ConvertTo(stockThumbnail, GetType(Byte())), Byte())
            If stockbmp.SequenceEqual(outthumbnail) Then
                CTrg = True
            End If

        Catch ex As Exception
            MsgBox(ex.Message & " Thumbnail_Equal_Chk")
        End Try

        Return CTrg

    End Function

    ''' <summary>
    ''' Tells whether an entry matching EntData already sits in the auto-clip list of FMenu. Top
    ''' checks only the list's item at index 1, Bottom only its last item, and any other scope each
    ''' item from index 1 on; an item is compared only when its DataAtbt equals the entry's, or when
    ''' it is Html and the entry is Text, and True is returned at the first match.
    ''' </summary>
    Public Function W_Ent_Chk(ByVal EntData As Menu,
                              ByVal Ope As OperationScope) As Boolean
        Dim RTrg As Boolean = False
        ' Get_Auto_Clip_Pos gives the index as text, with "0" when FMenu has no Auto item.
        Dim AMPos As Integer = Integer.Parse(Get_Auto_Clip_Pos(FMenu))

        ' Index 0 is never searched for the auto list, so 0 means there is none and the function
        ' returns False, the default of its result.
        If AMPos = 0 Then
            Exit Function
        End If

        Dim ckTrg As Boolean

        'フルコピー
        Try
            With FMenu.TMenu(AMPos)
                Dim loopx0 As Integer = 1
                ' Bottom starts the loop at the last index, so only that one item is compared.
                If Ope = OperationScope.Bottom Then
                    loopx0 = .TMenu.Length - 1
                End If
                For Ct0 As Integer = loopx0 To .TMenu.Length - 1

                    ckTrg = False

                    ' A stored Html item may match a Text entry; the entry's DataAtbt still picks
                    ' the Case Else comparison below.
                    If .TMenu(Ct0).DataAtbt = SvFormat.Html And
                        EntData.DataAtbt = SvFormat.Text Then
                        ckTrg = True

                    End If

                    If .TMenu(Ct0).DataAtbt = EntData.DataAtbt _
                        Or ckTrg = True Then

                        Select Case EntData.DataAtbt

                            ' Pictures are matched through thumbnails: each format the item and
                            ' the entry share is turned into an AppControl.ImageSize by
                            ' AppControl.ImageSize thumbnail and compared by bytes with the
                            ' thumbnail stored in FMenu.DataTbl at the slot named by the item's
                            ' IMageFile.
                            Case SvFormat.BMap
                                For Ct1 As Integer = 0 To .TMenu(Ct0).DtFmTbl.Length - 1
                                    For Ct2 As Integer = 0 To EntData.DtFmTbl.Length - 1
                                        If .TMenu(Ct0).DtFmTbl(Ct1) = EntData.DtFmTbl(Ct2) Then
                                            Select Case EntData.DtFmTbl(Ct2)
                                                Case DataFormats.Dib
                                                    ' Any exception in this block is swallowed, so a
                                                    ' failing format pair simply counts as no match and
                                                    ' the next pair is tried.
                                                    Try
                                                        Dim NewImage As Image
                                                        Dim NewThumbnail As Object
                                                        ' DIB data is held as a stream, so it is rebuilt
                                                        ' into a Bitmap before the thumbnail is made.
                                                        NewImage = CreateBitmapFromDIB(EntData.DataTbl(Ct2))
                                                        NewThumbnail = NewImage.GetThumbnailImage(AppControl.ImageSize,
                                                                                                  AppControl.ImageSize,
                                                                                                  Nothing,
                                                                                                  IntPtr.Zero)
                                                        ' The stored thumbnail's slot is IMageFile parsed as
                                                        ' an integer; a name that is not a number throws
                                                        ' and, through the empty Catch, counts as no match.
                                                        RTrg = Thumbnail_Equal_Chk(NewThumbnail,
                                                                                   FMenu.DataTbl(Integer.Parse(.TMenu(Ct0).IMageFile)))
                                                        NewThumbnail.Dispose()
                                                        NewImage.Dispose()
                                                        If RTrg Then
                                                            Return RTrg
                                                        End If

                                                    Catch ex As Exception
                                                    End Try

                                                Case DataFormats.Bitmap
                                                    Try
                                                        Dim NewImage As Image
                                                        Dim NewThumbnail As Object
                                                        NewImage = Get_Bmap(EntData)
                                                        NewThumbnail = NewImage.GetThumbnailImage(AppControl.ImageSize,
                                                                                                  AppControl.ImageSize,
                                                                                                  Nothing,
                                                                                                  IntPtr.Zero)

                                                        RTrg = Thumbnail_Equal_Chk(NewThumbnail,
                                                                                   FMenu.DataTbl(Integer.Parse(.TMenu(Ct0).IMageFile)))
                                                        ' NewImage is the entry's own picture, so only the thumbnail is disposed.
                                                        NewThumbnail.Dispose()
                                                        If RTrg Then
                                                            Return RTrg
                                                        End If

                                                    Catch ex As Exception
                                                    End Try

                                                Case DataFormats.EnhancedMetafile
                                                    Try
                                                        Dim NewClone As System.Drawing.Imaging.Metafile
                                                        Dim NewImage As Object
                                                        ' The entry's metafile is cloned, so the thumbnail
                                                        ' is made from a copy that is disposed afterwards,
                                                        ' leaving the entry's own metafile intact.
                                                        NewClone = DirectCast(DirectCast(EntData.DataTbl(Ct2), Imaging.Metafile).Clone, Imaging.Metafile)
                                                        NewImage = NewClone.GetThumbnailImage(AppControl.ImageSize,
                                                                                              AppControl.ImageSize,
                                                                                              Nothing,
                                                                                              IntPtr.Zero)

                                                        RTrg = Thumbnail_Equal_Chk(NewImage,
                                                                                   FMenu.DataTbl(Integer.Parse(.TMenu(Ct0).IMageFile)))
                                                        NewImage.Dispose()
                                                        NewClone.Dispose()
                                                        If RTrg Then
                                                            Return RTrg
                                                        End If

                                                    Catch ex As Exception
                                                    End Try

                                            End Select

                                        End If

                                    Next

                                Next

                            ' Object and CAD data are compared as raw bytes: for each format name
                            ' both sides hold, the two MemoryStreams are copied to arrays and any
                            ' equal pair is a match.
                            Case SvFormat.Obj, SvFormat.CAD
                                Dim EntArray() As Byte
                                Dim FArray() As Byte

                                For Ct1 As Integer = 0 To .TMenu(Ct0).DtFmTbl.Length - 1
                                    For Ct2 As Integer = 0 To EntData.DtFmTbl.Length - 1
                                        If .TMenu(Ct0).DtFmTbl(Ct1) = EntData.DtFmTbl(Ct2) Then
                                            EntArray = DirectCast(EntData.DataTbl(Ct2), System.IO.MemoryStream).ToArray
                                            FArray = DirectCast(.TMenu(Ct0).DataTbl(Ct1), System.IO.MemoryStream).ToArray
                                            If EntArray.SequenceEqual(FArray) Then
                                                RTrg = True
                                                Return RTrg
                                            End If
                                        End If

                                    Next

                                Next

                            ' File entries match on TipData, which Get_ClipData builds as every
                            ' dropped path followed by CRLF, so the same files in the same order
                            ' match.
                            Case SvFormat.File

                                If .TMenu(Ct0).TipData = EntData.TipData Then
                                    RTrg = True
                                    Return RTrg
                                End If

                            ' Text and Html entries compare their remaining formats with VB's = on
                            ' Object values, which compares strings by content; the item's Html
                            ' and Excel formats are left out of the comparison.
                            Case Else
                                For Ct1 As Integer = 0 To .TMenu(Ct0).DtFmTbl.Length - 1
                                    If .TMenu(Ct0).DtFmTbl(Ct1) = DataFormats.Html Or
                                        .TMenu(Ct0).DtFmTbl(Ct1) = GetCpFormat.ExcelFormat Then
                                        Continue For
                                    End If

                                    For Ct2 As Integer = 0 To EntData.DtFmTbl.Length - 1
                                        If .TMenu(Ct0).DtFmTbl(Ct1) = EntData.DtFmTbl(Ct2) Then
                                            If .TMenu(Ct0).DataTbl(Ct1) = EntData.DataTbl(Ct2) Then
                                                RTrg = True
                                                Return RTrg
                                            End If
                                        End If
                                    Next
                                Next

                        End Select

                    End If

                    ' With Top the loop ends after its first pass, matched or not.
                    If Ope = OperationScope.Top Then
                        Exit Function
                    End If

                Next
            End With
        Catch ex As Exception
            MsgBox(ex.Message & " W_Ent_Chk")
        End Try


        Return RTrg

    End Function

    ''' <summary>
    ''' Returns the entry's data under the last Bitmap format name as an Image, the same object and
    ''' not a copy, or Nothing when there is none.
    ''' </summary>
    Function Get_Bmap(ByVal InMenu As Menu) As Image
        Dim RImage As Image = Nothing
        Try
            For Ct0 As Integer = 0 To InMenu.DtFmTbl.Length - 1
                If InMenu.DtFmTbl(Ct0) = DataFormats.Bitmap Then
                    RImage = DirectCast(InMenu.DataTbl(Ct0), Image)
                End If

            Next

        Catch ex As Exception
            MsgBox(ex.Message & " Get_Bmap")
        End Try

        Return RImage

    End Function

    ''' <summary>
    ''' True when any format name is Bitmap, Dib, EnhancedMetafile or MetafilePict; the loop keeps
    ''' going after a hit, which does not change the result.
    ''' </summary>
    Private Function Pic_Data_Exist(ByVal CFTbl() As String) As Boolean
        Dim RTrg As Boolean = False
        Try
            For Ct0 As Integer = 0 To CFTbl.Length - 1
                Select Case CFTbl(Ct0)
                    Case DataFormats.Bitmap, DataFormats.Dib, DataFormats.EnhancedMetafile, DataFormats.MetafilePict
                        RTrg = True
                End Select
            Next

        Catch ex As Exception
            MsgBox(ex.Message & " Pic_Data_Exist")
        End Try

        Return RTrg

    End Function

    ''' <summary>
    ''' True when any format name is one of the plain text formats, Html or the Excel format; a
    ''' Nothing list gives False.
    ''' </summary>
    Private Function Tex_Data_Exist(ByVal CFTbl() As String) As Boolean
        Dim RTrg As Boolean = False
        Try
            If CFTbl Is Nothing Then
                Exit Function
            End If

            For Ct0 As Integer = 0 To CFTbl.Length - 1
                Select Case CFTbl(Ct0)
                    Case DataFormats.Text,
                        DataFormats.StringFormat,
                        DataFormats.UnicodeText,
                        DataFormats.Html,
                        GetCpFormat.ExcelFormat
                        RTrg = True
                End Select


            Next

        Catch ex As Exception
            MsgBox(ex.Message & " Tex_Data_Exist")
        End Try

        Return RTrg

    End Function

    ''' <summary>
    ''' Adds one slot to both DtFmTbl and DataTbl, keeping their contents, so the caller can fill
    ''' the new last element; a Nothing DtFmTbl starts both arrays at one element. ReDim x(n) makes
    ''' n + 1 elements, so ReDim Preserve x(x.Length) grows by exactly one: 3 elements become 4. The
    ''' two arrays stay equal in length only if they were equal before.
    ''' </summary>
    Public Sub Image_Redim_Set(ByRef EntMenuData As Menu)
        Try
            If EntMenuData.DtFmTbl Is Nothing Then
                ReDim EntMenuData.DtFmTbl(0)
                ReDim EntMenuData.DataTbl(0)
            Else
                ReDim Preserve EntMenuData.DtFmTbl(EntMenuData.DtFmTbl.Length)
                ReDim Preserve EntMenuData.DataTbl(EntMenuData.DataTbl.Length)
            End If

        Catch ex As Exception
            MsgBox(ex.Message & " Image_Redim_Set")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Builds a Menu entry from the current clipboard, or returns AppControl.TempMenu unchanged in
    ''' TEMP mode. Format names go into DtFmTbl and data into DataTbl at the same index, and
    ''' DataAtbt records the kind: a metafile or image makes BMap, text makes Text or Html, a file
    ''' drop makes File, and other formats make Obj or CAD. When any text format is present,
    ''' metafiles, images, file drops and other formats are all skipped.
    ''' </summary>
    Public Function Get_ClipData() As Menu
        'e.GetFormats()で取得できる形式を列挙する
        Dim DataFormatsList() As String
        Dim ClpCheck As IDataObject
        Dim PicExist As Boolean
        Dim TexExist As Boolean
        Dim HtextTime As IntPtr

        ' Running total of the bytes of formats taken in the Case Else branch, checked against
        ' AppControl.SizeLimit times 1000. With a limit of 500, formats of 300,000 and 250,000
        ' bytes in that order keep the first and skip the second, yet a later 150,000-byte one
        ' still fits.
        Dim LenCtl As UInt32 = 0 '容量制限 main loop

        Dim RMenu As Menu

        If AppControl.Ope = OperationScope.TEMP Then
            RMenu = AppControl.TempMenu

        Else

            Dim EntMenu As New Menu
            EntMenu.StSet()
            Dim EntIdx As Integer

            Try
                ' An empty clipboard gives Nothing under Mono; it is read as data with no formats.
                ClpCheck = If(Clipboard.GetDataObject, New DataObject)
                ' GetFormats(False) lists only the formats placed on the clipboard, not the ones
                ' it could convert to.
                DataFormatsList = ClpCheck.GetFormats(False)

                TexExist = Tex_Data_Exist(DataFormatsList)
                PicExist = Pic_Data_Exist(DataFormatsList)

                'Enhanced Metafile
                If TexExist = False Then

                    Dim ClipBorad As API関係.MyClipboard = New API関係.MyClipboard

                    ' The enhanced metafile is read through MyClipboard and cloned into
                    ' AppControl.MetaTempData, where it stays after this call.
                    If ClipBorad.EMeta_Exist Then
                        Try
                            AppControl.MetaTempData = ClipBorad.GetEnhMetafileOnClipboard(HtextTime).Clone()
                        Catch ex As Exception
                            ' If reading or cloning fails, the function leaves at once without
                            ' assigning its result instead of building a partial entry.
                            Exit Function
                        End Try

                        'Metaデータ
                        If AppControl.MetaTempData IsNot Nothing Then
                            Image_Redim_Set(EntMenu)

                            EntMenu.DtFmTbl(EntMenu.DtFmTbl.Length - 1) = DataFormats.EnhancedMetafile
                            EntMenu.DataTbl(EntMenu.DataTbl.Length - 1) = AppControl.MetaTempData

                            ' Setting BMap here means Bitmap and Dib formats met in the loop below
                            ' are not stored as well.
                            EntMenu.DataAtbt = SvFormat.BMap
                            EntMenu.TipData = MsgTbl.MetaData
                            EntMenu.Text = MsgTbl.MetaData
                        End If

                    End If
                End If

                'Ole_オブジェクト
                'LINK_ファイル・フォルダ

                For EntIdx = 0 To DataFormatsList.Length - 1

                    Select Case DataFormatsList(EntIdx)

                        Case DataFormats.Text _
                        , DataFormats.StringFormat _
                        , DataFormats.UnicodeText _
                        , DataFormats.Html _
                        , GetCpFormat.ExcelFormat

                            'オブジェクト関係優先
                            If EntMenu.DataAtbt = SvFormat.Null Then
                                EntMenu.DataAtbt = SvFormat.Text
                            End If

                            'オブジェクトデータのString
                            If EntMenu.TipData Is Nothing Then
                                ' TipData is taken once, from the first text format met, as
                                ' UnicodeText with conversion allowed, and Text keeps its first 15
                                ' characters with CRLF turned into spaces.
                                EntMenu.TipData = ClpCheck.GetData(DataFormats.UnicodeText, True)
                                EntMenu.Text = Get_Menu_String(EntMenu.TipData, 15)
                            End If

                            Image_Redim_Set(EntMenu)
                            EntMenu.DtFmTbl(EntMenu.DtFmTbl.Length - 1) = DataFormatsList(EntIdx)
                            ' Html is read raw through MyClipboard instead of GetData and makes
                            ' the entry Html whatever kind was set before; other text formats
                            ' store the GetData result for their own name.
                            If DataFormatsList(EntIdx) = DataFormats.Html Then
                                Dim ClipBorad As API関係.MyClipboard = New API関係.MyClipboard
                                EntMenu.DataTbl(EntMenu.DataTbl.Length - 1) = ClipBorad.GetHTMLFormatData(HtextTime)
                                EntMenu.DataAtbt = SvFormat.Html
                            Else
                                EntMenu.DataTbl(EntMenu.DataTbl.Length - 1) = ClpCheck.GetData(DataFormats.GetFormat(DataFormatsList(EntIdx)).Name,
                                                                                                False)
                            End If

                        Case DataFormats.FileDrop
                            ' File drops are taken only when no text or picture format is present
                            ' and no metafile has made the entry BMap.
                            If TexExist Or
                                PicExist Or
                                EntMenu.DataAtbt = SvFormat.BMap Then
                                Continue For
                            End If

                            Image_Redim_Set(EntMenu)
                            EntMenu.DtFmTbl(EntMenu.DtFmTbl.Length - 1) = DataFormatsList(EntIdx)
                            EntMenu.DataTbl(EntMenu.DataTbl.Length - 1) = ClpCheck.GetData(DataFormats.GetFormat(DataFormatsList(EntIdx)).Name,
                                                                                        False)
                            EntMenu.DataAtbt = SvFormat.File
                            ' The path list is read again as a String array: TipData gets each
                            ' path followed by CRLF, and Text the first path cut to 15 characters.
                            Dim tempDataFormatList() As String = DirectCast(ClpCheck.GetData(DataFormats.FileDrop), String())
                            Dim FLNm As New System.Text.StringBuilder
                            For CCtl As Integer = 0 To tempDataFormatList.Length - 1
                                FLNm.Append(tempDataFormatList(CCtl))
                                FLNm.Append(vbCrLf)
                            Next
                            EntMenu.TipData = FLNm.ToString
                            EntMenu.Text = Get_Menu_String(tempDataFormatList(0), 15)

                        Case DataFormats.Bitmap, DataFormats.Dib

                            If Not TexExist Then

                                ' Bitmap is skipped when Dib is also present, so the DIB is what
                                ' gets stored in that case.
                                Try
                                    'テキストがない場合はDib
                                    If DataFormatsList(EntIdx) = DataFormats.Bitmap And
                                        ClpCheck.GetDataPresent(DataFormats.Dib) Then
                                        Continue For
                                    End If

                                    ' Only the first image format stored counts; once DataAtbt is
                                    ' BMap, later image formats are passed over.
                                    If EntMenu.DataAtbt <> SvFormat.BMap Then
                                        Image_Redim_Set(EntMenu)
                                        EntMenu.DtFmTbl(EntMenu.DtFmTbl.Length - 1) = DataFormatsList(EntIdx)
                                        EntMenu.DataTbl(EntMenu.DataTbl.Length - 1) = ClpCheck.GetData(DataFormats.GetFormat(DataFormatsList(EntIdx)).Name,
                                                                                                        False)
                                        EntMenu.DataAtbt = SvFormat.BMap
                                        EntMenu.TipData = MsgTbl.BMapText
                                        EntMenu.Text = MsgTbl.BMapText
                                    End If

                                Catch ex As Exception
                                    MsgBox(ex.Message & " DataFormats.Bitmap")
                                End Try

                            End If

                        ' These formats fall into an empty Case, so they are neither stored nor
                        ' counted against the size limit; enhanced metafiles were handled before
                        ' the loop.
                        Case DataFormats.WaveAudio, DataFormats.PenData, DataFormats.Riff, DataFormats.Dif _
                        , DataFormats.SymbolicLink, System.Windows.Forms.DataFormats.Tiff _
                        , DataFormats.OemText, GetCpFormat.EmbedSource, GetCpFormat.ObjectDescriptor _
                        , GetCpFormat.LinkSource, GetCpFormat.LinkSourceDescriptor, GetCpFormat.ObjectLink _
                        , DataFormats.EnhancedMetafile, DataFormats.MetafilePict

                        Case Else

                            ' Any other format is stored only when no text is present; its data
                            ' must be a MemoryStream, otherwise the cast throws and the empty
                            ' Catch drops just that format.
                            If Not TexExist Then

                                Try
                                    ' The data is read once here to measure it and read again
                                    ' below for storing.
                                    Dim MsData As IO.MemoryStream = DirectCast(ClpCheck.GetData(DataFormats.GetFormat(DataFormatsList(EntIdx)).Name,
                                                                                                False),
                                                                                IO.MemoryStream)
                                    Dim MmptArray As Byte() = MsData.ToArray()
                                    Dim MptSize As UInt32 = MmptArray.Length
                                    MsData.Dispose()

                                    If AppControl.SizeLimitOn = True Then
                                        ' A format that would take the total past the limit is
                                        ' skipped without being counted.
                                        If (AppControl.SizeLimit * 1000) < (LenCtl + MptSize) Then
                                            Continue For
                                        End If
                                    End If

                                    LenCtl += MptSize
                                    Select Case DataFormatsList(EntIdx)

                                        ' RapidFormat sets CAD only when no kind is set yet, and
                                        ' replaces Text but not TipData.
                                        Case GetCpFormat.RapidFormat
                                            If EntMenu.DataAtbt = SvFormat.Null Then
                                                EntMenu.DataAtbt = SvFormat.CAD
                                            End If

                                            EntMenu.Text = MsgTbl.RCadData

                                        ' JWCadFormat always makes the entry CAD and shows its
                                        ' size; CInt rounds halves to even, so 2,500 bytes show as
                                        ' 2 KB and 3,500 as 4 KB.
                                        Case GetCpFormat.JWCadFormat
                                            EntMenu.DataAtbt = SvFormat.CAD
                                            Dim temKB As Integer = CInt(MptSize / 1000)
                                            EntMenu.TipData = MsgTbl.JCanData & " (" & temKB.ToString & "KB)"
                                            EntMenu.Text = MsgTbl.JCanData

                                        ' For any other format only the first one met sets the
                                        ' kind Obj and the labels, so the size shown is that
                                        ' format's alone.
                                        Case Else
                                            If EntMenu.DataAtbt = SvFormat.Null Then
                                                EntMenu.DataAtbt = SvFormat.Obj
                                                Dim temKB As Integer = CInt(MptSize / 1000)
                                                EntMenu.TipData = MsgTbl.ObjectData & " (" & temKB.ToString & "KB)"
                                                EntMenu.Text = MsgTbl.ObjectData
                                            End If

                                    End Select

                                    Image_Redim_Set(EntMenu)
                                    EntMenu.DtFmTbl(EntMenu.DtFmTbl.Length - 1) = DataFormatsList(EntIdx)
                                    ' The stored data comes from a fresh GetData call, since the
                                    ' stream read above was disposed.
                                    EntMenu.DataTbl(EntMenu.DataTbl.Length - 1) = ClpCheck.GetData(DataFormats.GetFormat(DataFormatsList(EntIdx)).Name,
                                                                                                    False)
                                Catch ex As Exception

                                End Try

                            End If

                    End Select

                Next

            Catch ex As Exception
                MsgBox(ex.Message & " Get_ClipData")
            End Try

            RMenu = EntMenu

        End If


        Return RMenu '戻り値

    End Function

    ''' <summary>
    ''' Returns, as text, the first index from 1 up whose item has DataAtbt Auto, or "0" when none
    ''' does; index 0 is never checked, so "0" cannot be a real position.
    ''' </summary>
    Public Function Get_Auto_Clip_Pos(ByVal InMenu As Menu) As String
        Dim RSt As String = "0"
        Try
            For Ct0 As Integer = 1 To InMenu.TMenu.Length - 1
                If InMenu.TMenu(Ct0).DataAtbt = SvFormat.Auto Then
                    RSt = Ct0.ToString
                    Return RSt
                End If

            Next

        Catch ex As Exception
            MsgBox(ex.Message & " Get_Auto_Clip_Pos")
        End Try

        Return RSt

    End Function

    ''' <summary>
    ''' Returns, as text, the last index from 1 up whose item has DataAtbt Add, or "0" when there is
    ''' none.
    ''' </summary>
    Public Function Move_Auto_Clip_Pos(ByVal InMenu As Menu) As String
        Dim SPos As Integer = 0
        Try
            For Ct0 As Integer = 1 To InMenu.TMenu.Length - 1
                If InMenu.TMenu(Ct0).DataAtbt = SvFormat.Add Then
                    SPos = Ct0
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message & " Get_Auto_Clip_Pos")
        End Try

        Dim RSt As String = SPos.ToString
        Return RSt
    End Function

    ''' <summary>
    ''' Builds a status line naming the menu in use and, after " , ", the folder of each Add item of
    ''' FMenu, taken as the second-to-last segment of its IMageFile; "" when no menu file is set.
    ''' </summary>
    Public Function Get_AddMenu_File() As String
        Dim RSt As String = ""
        If AppControl.UseMenuFile Is Nothing Then
            Return RSt
        End If

        Dim Sb As New System.Text.StringBuilder
        Try
            Dim Temps() As String = AppControl.UseMenuFile.Split("\"c, "/"c)
            Sb.Append("使用中　：　" & UseMenu_Get)
            For Ct0 As Integer = 0 To FMenu.TMenu.Length - 1
                If FMenu.TMenu(Ct0).DataAtbt = SvFormat.Add Then
                    ' For D:\m\sub\list.dat the segments are D:, m, sub and list.dat, so sub is
                    ' appended; a name with one segment gives index -1, which throws, shows the
                    ' message and leaves the result "".
                    Dim S() As String = FMenu.TMenu(Ct0).IMageFile.Split("\"c, "/"c)
                    Sb.Append(" , " & S(S.Length - 2))
                End If
            Next

            RSt = Sb.ToString

        Catch ex As Exception
            MsgBox(ex.Message & " Get_AddMenu_FIle")
        End Try

        Return RSt

    End Function

    ''' <summary>
    ''' Returns the folder holding AppControl.UseMenuFile, its second-to-last path segment: work for
    ''' D:\menus\work\list.dat. With no separator the index is -1, which throws and gives "".
    ''' </summary>
    Public Function UseMenu_Get() As String
        Dim RSt As String = ""
        Try
            Dim Temps() As String = AppControl.UseMenuFile.Split("\"c, "/"c)
            RSt = Temps(Temps.Length - 2)

        Catch ex As Exception
            MsgBox(ex.Message & " UseMenu_Get")
        End Try


        Return RSt

    End Function

    ''' <summary>
    ''' For every Add item directly under MenuData, gives each child FileName as workString(0) and
    ''' the Add item's AddOffset, marks children that hold sub-items as Menu, and lets
    ''' Menu_AddChange pass the same values down their subtrees. Index 0 of every TMenu array is
    ''' skipped.
    ''' </summary>
    Public Sub EntMenu_AddChange(ByRef MenuData As Menu,
                                  ByVal FileName As String)

        If MenuData.TMenu Is Nothing Then
            Exit Sub
        End If

        Try
            For Ct0 As Integer = 1 To MenuData.TMenu.Length - 1
                With MenuData.TMenu(Ct0)
                    If .DataAtbt = SvFormat.Add Then
                        If .TMenu IsNot Nothing Then
                            For Ct1 As Integer = 1 To .TMenu.Length - 1
                                ' ReDim without Preserve replaces workString with a new
                                ' one-element array, dropping whatever it held.
                                ReDim .TMenu(Ct1).workString(0)
                                .TMenu(Ct1).workString(0) = FileName
                                .TMenu(Ct1).AddOffset = .AddOffset
                                ' A length above 1 means at least one element at index 1 or above,
                                ' the range every loop here walks.
                                If .TMenu(Ct1).TMenu IsNot Nothing AndAlso
                                    .TMenu(Ct1).TMenu.Length > 1 Then
                                    .TMenu(Ct1).DataAtbt = SvFormat.Menu

                                End If

                                Menu_AddChange(.TMenu(Ct1))

                            Next

                        End If
                    End If
                End With

            Next

        Catch ex As Exception
            MsgBox(ex.Message & " EntMenu_AddChange")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Copies InMenu's workString(0) and AddOffset into each item from index 1 and recurses, so a
    ''' whole subtree ends up with the same two values; a Nothing TMenu ends the recursion.
    ''' </summary>
    Public Sub Menu_AddChange(ByRef InMenu As Menu)

        If InMenu.TMenu Is Nothing Then
            Exit Sub
        End If

        Try
            For Ct0 As Integer = 1 To InMenu.TMenu.Length - 1
                ReDim InMenu.TMenu(Ct0).workString(0)
                InMenu.TMenu(Ct0).workString(0) = InMenu.workString(0)
                InMenu.TMenu(Ct0).AddOffset = InMenu.AddOffset
                Call Menu_AddChange(InMenu.TMenu(Ct0))
            Next

        Catch ex As Exception
            MsgBox(ex.Message & " Menu_AddChange")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Walks a menu tree and plans where each picture item's image file goes: OpeStream becomes the
    ''' source image folder followed by comma-separated old-new slot pairs, and AddImage lists the
    ''' old names already planned. Items under a negative AddOffset are skipped, items with more
    ''' than one TMenu element are walked recursively, an item whose TMenu is Nothing is left alone,
    ''' and only BMap items are planned. Each planned item's IMageFile is rewritten to its new slot.
    ''' </summary>
    Public Sub EntMenu_OpeStream_Get(ByRef EntMenuData As Menu,
                                     ByRef OpeStream As System.Text.StringBuilder,
                                     ByRef AddImage As System.Text.StringBuilder)


        If EntMenuData.AddOffset < 0 Then
            Exit Sub
        End If


        Try
            If EntMenuData.TMenu Is Nothing Then
                Exit Sub
            End If

            If EntMenuData.TMenu.Length > 1 Then
                For Ct0 As Integer = 1 To EntMenuData.TMenu.Length - 1
                    Call EntMenu_OpeStream_Get(EntMenuData.TMenu(Ct0),
                                               OpeStream,
                                               AddImage)
                Next
                Exit Sub

            End If

            If EntMenuData.DataAtbt <> SvFormat.BMap Then
                Exit Sub
            End If

            Dim WorkCString As String
            Dim WorkFmString As String
            Dim StIdx As Integer
            Dim EnIdx As String

            ' The next search starts after the last slot handed out, because Get_Image_File_Name
            ' does not mark its result as used: with OpeStream "D:\m\img,3-5" the last pair is 3-5
            ' and StIdx is 6.
            If OpeStream.Length > 0 Then
                WorkCString = OpeStream.ToString.Split(",")(OpeStream.ToString.Split(",").Length - 1)
                StIdx = Integer.Parse(WorkCString.Split("-")(WorkCString.Split("-").Length - 1)) + 1
            Else
                StIdx = 0
                ' The first planned item also fixes the source folder: the image folder next to
                ' the menu file in its workString(0).
                OpeStream.Append(Dir_Name_Get(EntMenuData.workString(0),
                                        Folder.Image))
            End If

            ' A name not yet planned gets the first free slot from StIdx in FMenu's tables, which
            ' may grow them, and is recorded in both streams.
            If Not AddImage_Exist_Chk(EntMenuData.IMageFile, AddImage) Then
                OpeStream.Append(",")
                WorkFmString = EntMenuData.IMageFile
                EnIdx = Get_Image_File_Name(FMenu.FileNmTbl,
                                                   FMenu.DataTbl,
                                                    FMenu.workString,
                                                    StIdx)
                OpeStream.Append(WorkFmString & "-" & EnIdx)
                EntMenuData.IMageFile = EnIdx
                If AddImage.Length > 0 Then
                    AddImage.Append(",")
                End If
                AddImage.Append(WorkFmString)

            Else
                ' An image already queued gives this entry the slot it was given there.
                For Each Pair As String In OpeStream.ToString.Split(",").Skip(1)
                    If Pair.Split("-")(0) = EntMenuData.IMageFile Then
                        EntMenuData.IMageFile = Pair.Split("-")(1)
                        Exit For
                    End If
                Next
            End If


        Catch ex As Exception
            MsgBox(ex.Message & " EntMenu_OpeStream_Get")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Carries out the pairs planned by EntMenu_OpeStream_Get: for each old-new pair whose source
    ''' file exists in the folder at the head of OpeStream, marks the new slot used in
    ''' FMenu.FileNmTbl, copies the old slot's DataTbl and workString entries, and copies the file
    ''' into the image folder of AppControl.UseMenuFile, overwriting any file there. The parameter
    ''' FMenu hides the FMenu used by the other methods.
    ''' </summary>
    Public Sub EntMenu_ImageFile_Copy(ByRef FMenu As Menu,
                                      ByVal OpeStream As System.Text.StringBuilder,
                                      ByVal OffSet As Integer)

        If OpeStream.Length = 0 Then
            Exit Sub
        End If

        Dim CopiedIdx As Integer
        Dim SendCutFi As String
        Dim SendPasFi As String
        Dim SendP() As String

        Dim SavPth As String
        Dim SavDir As String

        Try
            Dim temP() As String = OpeStream.ToString.Split(",")
            SavPth = temP(0) & "\"
            SavDir = Dir_Name_Get(AppControl.UseMenuFile, Folder.Image) & "\"
            For Ct0 As Integer = 1 To temP.Length - 1
                SendP = temP(Ct0).Split("-")
                SendCutFi = SavPth & SendP(0)
                SendPasFi = SavDir & SendP(1)

                If System.IO.File.Exists(SendCutFi) Then
                    FMenu.FileNmTbl(Integer.Parse(SendP(1))) = True
                    ' Source indices are shifted by OffSet: the pair 3-7 with OffSet 10 copies
                    ' DataTbl(13) and workString(13) into slot 7.
                    FMenu.DataTbl(Integer.Parse(SendP(1))) = FMenu.DataTbl(Integer.Parse(SendP(0)) + OffSet)
                    FMenu.workString(Integer.Parse(SendP(1))) = FMenu.workString(Integer.Parse(SendP(0)) + OffSet)

                    ' A failed file copy is ignored, so the slot stays flagged even without its
                    ' file; Image_File_Exist_Check later clears flags whose file is missing.
                    Try
                        System.IO.File.Copy(SendCutFi,
                                            SendPasFi,
                                            True)
                    Catch ex As Exception
                    End Try
                    ' CopiedIdx keeps the last pair whose source existed and is shown if an
                    ' exception ends the loop.
                    CopiedIdx = Ct0
                End If

            Next

        Catch ex As Exception
            MsgBox(ex.Message & " EntMenu_ImageFile_Copyi = " & CopiedIdx.ToString)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' True when IMageFile equals one of the comma-separated names in AddImage, whole names only,
    ''' so 1 does not match 12; an empty list gives False.
    ''' </summary>
    Private Function AddImage_Exist_Chk(ByVal IMageFile As String,
                                       ByVal AddImage As System.Text.StringBuilder) As Boolean
        Dim CTrg As Boolean = False
        If AddImage.Length = 0 Then
            Exit Function
        End If

        Try
            Dim AddiTemp() As String = AddImage.ToString.Split(",")
            For Ct0 As Integer = 0 To AddiTemp.Length - 1
                If IMageFile = AddiTemp(Ct0) Then
                    CTrg = True
                    Exit For
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message & " AddImage_Exist_Chk")
        End Try


        Return CTrg

    End Function

    ''' <summary>
    ''' Counts the bytes the string takes in Shift_JIS, where ASCII characters take one byte and
    ''' full-width characters two: "abあ" gives 4.
    ''' </summary>
    Public Function LenB(ByVal strValue As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS") _
                   .GetByteCount(strValue)
    End Function


    ''' <summary>
    ''' Estimates a text width as Shift_JIS bytes times the MainMenu font size rounded by CInt, plus
    ''' AppControl.TexPlus: "abあ" at 9 points with TexPlus 20 gives 4 times 9 plus 20, which is 56.
    ''' On failure it shows a message and returns 0.
    ''' </summary>
    Public Function Tex_Wid_Get(ByVal K_Form As MainForm, ByVal InTex As String) As Integer
        Dim RCoun As Integer
        Try
            Dim TFsize As Integer = CInt(K_Form.MainMenu.Font.Size)
            RCoun = LenB(InTex) * TFsize + AppControl.TexPlus

        Catch ex As Exception
            MsgBox(ex.Message & " Tex_Wid_Get")
        End Try

        Return RCoun

    End Function

    ''' <summary>
    ''' Makes a one-line label: each CRLF becomes a space and the text is cut to TxLen characters,
    ''' so a 20-character text with TxLen 15 keeps its first 15. Nothing gives ""; a lone LF or CR
    ''' is left as it is.
    ''' </summary>
    Public Function Get_Menu_String(ByVal CData As String,
                                    ByVal TxLen As Integer) As String
        Dim Convtex As String = ""
        Try
            If CData IsNot Nothing Then
                Dim ClipData As String = CData.Replace(vbCrLf, " ")
                If ClipData.Length > TxLen Then
                    Convtex = ClipData.Remove(TxLen)
                Else
                    Convtex = ClipData
                End If
            End If


        Catch ex As Exception
            MsgBox(ex.Message & " Get_Menu_String")
        End Try

        Return Convtex

    End Function

    ''' <summary>
    ''' Pulls a point back inside a DSize area: a coordinate below 0 becomes OffSet / 2, an X beyond
    ''' DSize.X becomes DSize.X - OffSet and a Y beyond DSize.Y becomes DSize.Y - OffSet / 2. With
    ''' DSize (800, 600), OffSet 20 and INP (-5, 700) the result is (10, 590); coordinates equal to
    ''' the bounds stay unchanged.
    ''' </summary>
    Public Function P_IN_Area(ByVal DSize As Point,
                              ByVal INP As Point,
                              ByVal OffSet As Integer) As Point
        Dim OUTP As Point = INP

        Try
            If INP.X < 0 Then
                ' CInt rounds halves to even, so an odd OffSet such as 5 gives 2.
                OUTP.X = CInt(OffSet / 2)
            ElseIf INP.X > DSize.X Then
                OUTP.X = DSize.X - OffSet

            End If

            If INP.Y < 0 Then
                OUTP.Y = CInt(OffSet / 2)
                ' Returning here gives the same result as falling through, as X has already been
                ' handled.
                Return OUTP
            ElseIf INP.Y > DSize.Y Then
                OUTP.Y = CInt(DSize.Y - (OffSet / 2))

            End If

        Catch ex As Exception
            MsgBox(ex.Message & " P_IN_Area")
        End Try

        Return OUTP

    End Function

    ''' <summary>
    ''' Searches the tree depth first for a leaf, an item whose TMenu has exactly one element, whose
    ''' IMageFile equals Fidx, and appends that leaf's first Bitmap, Dib or EnhancedMetafile format
    ''' name to ImgFormat, setting ope to OK. Items whose TMenu is Nothing go to the recursive call,
    ''' which returns at once, so they never match.
    ''' </summary>
    Public Sub MenuTbl_Img_Format_Get(ByVal InMenu As Menu,
                                      ByVal Fidx As Integer,
                                      ByRef ope As MenuOperation,
                                      ByRef ImgFormat As System.Text.StringBuilder)
        Try
            If InMenu.TMenu Is Nothing Then
                Exit Sub
            End If

            For Ct0 As Integer = 1 To InMenu.TMenu.Length - 1
                If InMenu.TMenu(Ct0).TMenu IsNot Nothing AndAlso
                    InMenu.TMenu(Ct0).TMenu.Length = 1 Then
                    If InMenu.TMenu(Ct0).IMageFile = Fidx.ToString Then
                        If InMenu.TMenu(Ct0).DtFmTbl IsNot Nothing Then
                            For Ct1 As Integer = 0 To InMenu.TMenu(Ct0).DtFmTbl.Length - 1
                                Select Case InMenu.TMenu(Ct0).DtFmTbl(Ct1)
                                    Case DataFormats.Bitmap _
                                    , DataFormats.Dib _
                                    , DataFormats.EnhancedMetafile
                                        ImgFormat.Append(InMenu.TMenu(Ct0).DtFmTbl(Ct1))
                                        ope = MenuOperation.OK
                                        Exit For
                                End Select
                            Next
                        End If
                        ' The first leaf with that IMageFile ends this level of the search even
                        ' when it has no image format; ope then stays as it was and the calling
                        ' level goes on with its next item.
                        Exit Sub
                    End If

                Else
                    Call MenuTbl_Img_Format_Get(InMenu.TMenu(Ct0),
                                                Fidx,
                                                ope,
                                                ImgFormat)

                End If

                If ope = MenuOperation.OK Then
                    Exit Sub
                End If

            Next

        Catch ex As Exception
            MsgBox(ex.Message & " MenuTbl_Img_Format_Get")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Brings image files and flags into line with the menu: it collects the IMageFile names of
    ''' FMenu's picture leaves, clears FileNmTbl flags not in that list, then clears flags whose
    ''' file is gone and deletes files of unflagged slots, and finally trims unused slots from the
    ''' end of the tables. Flags are cleared before the disk pass so that files of removed items are
    ''' deleted in the same call. The result is that of Image_File_Exist_Check, True when a flagged
    ''' file was missing.
    ''' </summary>
    Public Function Image_File_Ctrl() As Boolean

        Dim RTrg As Boolean = False
        Dim ImgFleLst As System.Text.StringBuilder
        Try
            ImgFleLst = New System.Text.StringBuilder

            '使用中の場合、不明のイメージファイル有り
            Call Image_Exist_Check(FMenu, ImgFleLst)
            'フラグ （チェック）
            RTrg = Image_Flg_Check(FMenu, ImgFleLst)


            'イメージの有無　TRUEの時　使用していないファイルを削除
            RTrg = Image_File_Exist_Check(Folder.Image, FMenu.FileNmTbl)

            'ファイル配列の掃除
            Call FileNameTbl_Clean(FMenu)


        Catch ex As Exception
            MsgBox(ex.Message & " Image_File_Ctrl")
        End Try

        Return RTrg


    End Function

    ''' <summary>
    ''' Walks FileNmTbl against the folder Dir_Name_Get gives for AppControl.UseMenuFile, where
    ''' files are named by slot number alone, such as 12. A flagged slot without its file is
    ''' unflagged and makes the result True; an unflagged slot's file is deleted.
    ''' </summary>
    Private Function Image_File_Exist_Check(ByVal IFolder As Folder,
                                    ByRef FNmTbl() As Boolean) As Boolean
        Dim CTrg As Boolean = False
        If FNmTbl Is Nothing Then
            Exit Function
        End If

        Try
            Dim FilNam As String = Dir_Name_Get(AppControl.UseMenuFile,
                                                        IFolder)

            For Ct0 As Integer = 0 To FNmTbl.Length - 1
                If FNmTbl(Ct0) Then 'trueの時ファイルが存在するか

                    If Not IO.File.Exists(FilNam & "\" & Ct0.ToString) Then
                        FNmTbl(Ct0) = False
                        CTrg = True
                    End If

                Else
                    'false の時ファイルが存在する場合削除
                    If IO.File.Exists(FilNam & "\" & Ct0.ToString) Then
                        IO.File.Delete(FilNam & "\" & Ct0.ToString)
                    End If
                End If

            Next

            GC.Collect()

        Catch ex As Exception
            MsgBox(ex.Message & " Image_File_Exist_Check")
        End Try

        Return CTrg

    End Function

    ''' <summary>
    ''' Keeps a True flag only when its slot number is in the comma list of names in use; False
    ''' flags are never raised. The list ends with a comma, so its last element is "", which matches
    ''' no slot number. Returns True when any flag changed, as when slot 4 is flagged but absent
    ''' from "1,3,".
    ''' </summary>
    Private Function Image_Flg_Check(ByRef InMenu As Menu,
                            ByRef ImFilLst As System.Text.StringBuilder) As Boolean

        Dim CTrg As Boolean = False
        If InMenu.FileNmTbl Is Nothing Then
            Exit Function
        End If


        Try
            Dim FilLst() As String = ImFilLst.ToString.Split(",")
            Dim Foptn As Boolean
            For Ct0 As Integer = 0 To InMenu.FileNmTbl.Length - 1

                Foptn = InMenu.FileNmTbl(Ct0)

                'trueの時　すべてリセット
                If InMenu.FileNmTbl(Ct0) Then
                    InMenu.FileNmTbl(Ct0) = False
                    'trueの時　存在している場合true
                    For Ct1 As Integer = 0 To FilLst.Length - 1
                        If Ct0.ToString = FilLst(Ct1) Then
                            InMenu.FileNmTbl(Ct0) = True
                            Exit For
                        End If

                    Next

                End If

                If Foptn <> InMenu.FileNmTbl(Ct0) Then
                    CTrg = True
                End If

            Next

        Catch ex As Exception
            MsgBox(ex.Message & " Image_Flg_Check")
            Exit Function
        End Try

        Return CTrg

    End Function

    ''' <summary>
    ''' Appends, each followed by a comma, the IMageFile of every BMap item without sub-items, where
    ''' TMenu is Nothing or holds one element, and recurses into items with more than one TMenu
    ''' element; other items are skipped.
    ''' </summary>
    Private Sub Image_Exist_Check(ByRef InMenu As Menu,
                                  ByRef ImFilLst As System.Text.StringBuilder)

        Try
            If InMenu.TMenu Is Nothing Then
                Exit Sub
            End If

            For Ct0 As Integer = 1 To InMenu.TMenu.Length - 1
                If InMenu.TMenu(Ct0).DataAtbt = SvFormat.BMap AndAlso
                    (InMenu.TMenu(Ct0).TMenu Is Nothing OrElse InMenu.TMenu(Ct0).TMenu.Length = 1) Then
                    ImFilLst.Append(InMenu.TMenu(Ct0).IMageFile & ",")
                ElseIf InMenu.TMenu(Ct0).TMenu IsNot Nothing AndAlso
                    InMenu.TMenu(Ct0).TMenu.Length > 1 Then
                    Image_Exist_Check(InMenu.TMenu(Ct0),
                                      ImFilLst)
                End If

            Next

        Catch ex As Exception
            MsgBox(ex.Message & " Image_Exist_Check")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Finds a slot for a new image: the first index from StIdx whose FNmTbl flag is False, or,
    ''' when none is free, a new slot added to the end of all three arrays, which reach the caller
    ''' through ByRef. With flags (True, False, True), StIdx 0 gives "1" and StIdx 2 grows the
    ''' arrays to four and gives "3". The slot is not flagged here, so the caller has to flag it or
    ''' move StIdx past it.
    ''' </summary>
    Public Function Get_Image_File_Name(ByRef FNmTbl() As Boolean,
                                        ByRef DataTbl() As Object,
                                        ByRef ImageTip() As String,
                                        ByVal StIdx As Integer) As String
        Dim remt As String = ""
        Try
            ' Nothing tables start as one element each, and slot 0 is returned whatever StIdx is.
            If FNmTbl Is Nothing Then

                ReDim FNmTbl(0)
                ReDim DataTbl(0)
                ReDim ImageTip(0)
                FNmTbl(0) = False
                remt = "0"
                Return remt

            End If

            For Ct0 As Integer = StIdx To FNmTbl.Length - 1
                If FNmTbl(Ct0) = False Then
                    remt = Ct0.ToString
                    Return remt

                End If

            Next

            ' FNmTbl grows first, so its new Length - 1 is the upper bound that gives the other
            ' two arrays the same length.
            ReDim Preserve FNmTbl(FNmTbl.Length)
            ReDim Preserve DataTbl(FNmTbl.Length - 1)
            ReDim Preserve ImageTip(FNmTbl.Length - 1)
            FNmTbl(FNmTbl.Length - 1) = False
            remt = (FNmTbl.Length - 1).ToString

        Catch ex As Exception
            MsgBox(ex.Message & " Get_Image_File_Name")
        End Try

        Return remt

    End Function

    ''' <summary>
    ''' Image gives the file's folder plus the image folder name, Menu gives the file's folder, and
    ''' FName gives the last part. For D:\m\list.dat, Menu gives D:\m and FName gives list.dat. A
    ''' name with no backslash or slash throws and gives "".
    ''' </summary>
    Public Function Dir_Name_Get(ByVal FileName As String,
                                 ByVal FolName As Folder) As String
        Dim Cktemp() As String
        Dim DirTemp() As String
        Dim NmPath() As String
        Dim OutDir As String = ""
        Try
            Select Case FolName
                Case Folder.Image
                    Cktemp = FileName.Split("\"c, "/"c)
                    ' The last segment and the separator before it are cut off: for D:\m\list.dat,
                    ' 9 characters are removed from index 4, leaving D:\m.
                    OutDir = (FileName.Remove(FileName.Length - Cktemp(Cktemp.Length - 1).Length - 1,
                                              Cktemp(Cktemp.Length - 1).Length + 1)) &
                                              "\" & FolderName(FolName)

                Case Folder.Menu
                    DirTemp = FileName.Split("\"c, "/"c)
                    OutDir = FileName.Remove(FileName.Length - DirTemp(DirTemp.Length - 1).Length - 1,
                                              DirTemp(DirTemp.Length - 1).Length + 1)

                Case Folder.FName
                    NmPath = FileName.Split("\"c, "/"c)
                    OutDir = NmPath(NmPath.Length - 1)

            End Select

        Catch ex As Exception
            MsgBox(ex.Message & " Dir_Name_Get")
        End Try

        Return OutDir

    End Function

    ''' <summary>
    ''' Trims trailing unused slots: it finds the last True flag and, if later slots exist, cuts
    ''' FileNmTbl, DataTbl and workString to end one slot after it. With ten flags and the last True
    ''' at index 4, ReDim Preserve to 5 leaves six elements with slot 5 unused. With no True flag,
    ''' or a True last slot, nothing changes.
    ''' </summary>
    Private Sub FileNameTbl_Clean(ByRef InFMenu As Menu)

        Try
            If InFMenu.FileNmTbl Is Nothing Then
                Exit Sub
            End If

            For Ct0 As Integer = InFMenu.FileNmTbl.Length - 1 To 0 Step -1

                If InFMenu.FileNmTbl(Ct0) = True Then
                    If Ct0 < InFMenu.FileNmTbl.Length - 1 Then
                        ReDim Preserve InFMenu.FileNmTbl(Ct0 + 1)
                        ReDim Preserve InFMenu.DataTbl(Ct0 + 1)
                        ReDim Preserve InFMenu.workString(Ct0 + 1)
                        Exit Sub
                    End If
                End If

            Next

        Catch ex As Exception
            MsgBox(ex.Message & " FileNameTbl_Clean")
            Exit Sub
        End Try


    End Sub

    ''' <summary>
    ''' Disposes the first ExistNo streams by their array position, not through Info.
    ''' </summary>
    Public Sub UnDo_Clear(ByVal Ctrl As UnDoInformation)
        Try
            For Ct0 As Integer = 0 To Ctrl.ExistNo - 1
                Ctrl.UnDoStream(Ct0).Dispose()
            Next

        Catch ex As Exception
            MsgBox(ex.Message & " UnDo_Clear")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Moves one step through the undo history and rebuilds the menu saved there: the index is
    ''' checked and moved, and the snapshot in stream slot Info(Idx) is deserialised into a Menu
    ''' array and turned into a new Menu. If InMenu has an auto-clip list, that list is carried into
    ''' the result, so undo and redo leave it as it is. On failure an empty new Menu is returned,
    ''' with Idx possibly already moved.
    ''' </summary>
    Public Function UnDo_ReDo_Get(ByVal Ope As OperationScope,
                                  ByVal InMenu As Menu,
                                  ByRef Ctrl As UnDoInformation) As Menu

        ' ReDo needs a newer snapshot and UnDo an older one: with ExistNo 3, redo is refused at
        ' Idx 2 and undo at Idx 0, and InMenu comes back unchanged. Other scopes pass and reload
        ' the snapshot at the current Idx.
        If Ope = OperationScope.ReDo And
           Ctrl.Idx > Ctrl.ExistNo - 2 Then
            Return InMenu

        ElseIf Ope = OperationScope.UnDo And
               Ctrl.Idx < 1 Then
            Return InMenu
        End If

        Dim MDpCopy As Menu = New Menu

        Try
            Select Case Ope
                Case OperationScope.ReDo
                    Ctrl.Idx += 1

                Case OperationScope.UnDo
                    Ctrl.Idx -= 1

            End Select

            ' The stream was left at its end when written, so it is rewound before reading.
            Ctrl.UnDoStream(Ctrl.Info(Ctrl.Idx)).Seek(0, System.IO.SeekOrigin.Begin)
            Dim inf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim Tempm() As Menu
            Tempm = DirectCast(inf.Deserialize(Ctrl.UnDoStream(Ctrl.Info(Ctrl.Idx))), Menu())
            Dim TempFMenu As Menu

            TempFMenu = New Menu
            MenuDirectProcessor.FMenu_from_GetFileData(TempFMenu, Tempm)

            If Get_Auto_Clip_Pos(InMenu) <> "0" Then
                If Get_Auto_Clip_Pos(TempFMenu) <> "0" Then
                    MenuDirectProcessor.Menu_Tbl_Cpy(TempFMenu.TMenu(CInt(Get_Auto_Clip_Pos(TempFMenu))), InMenu.TMenu(CInt(Get_Auto_Clip_Pos(InMenu))))

                Else
                    ' When the snapshot has no auto-clip list, one slot is added and the list goes
                    ' right after FMenu's last Add item, a position taken from FMenu and not from
                    ' the snapshot. Walking down from the new last slot, each slot is passed to
                    ' Menu_Tbl_Cpy with the one below it until that position, which gets the
                    ' current list instead: five elements grown to six with the last Add at 2 pair
                    ' slots 5 and 4 with 4 and 3, and slot 3 gets the list.
                    ReDim Preserve TempFMenu.TMenu(TempFMenu.TMenu.Length)
                    Dim AuMvPos As Integer = Integer.Parse(Move_Auto_Clip_Pos(FMenu)) + 1
                    For Ct0 As Integer = TempFMenu.TMenu.Length - 1 To 1 Step -1
                        If AuMvPos = Ct0 Then
                            MenuDirectProcessor.Menu_Tbl_Cpy(TempFMenu.TMenu(Ct0), InMenu.TMenu(CInt(Get_Auto_Clip_Pos(InMenu))))
                            Exit For
                        End If

                        MenuDirectProcessor.Menu_Tbl_Cpy(TempFMenu.TMenu(Ct0), TempFMenu.TMenu(Ct0 - 1))
                    Next

                End If

            End If

            MenuDirectProcessor.CopyControlData(TempFMenu, InMenu)

            MDpCopy = TempFMenu

        Catch ex As Exception
            MsgBox(ex.Message & " UnDo_ReDo_Get")
        End Try

        Return MDpCopy

    End Function

    ''' <summary>
    ''' Saves a snapshot of InMenu as the newest history entry: Get_FOut_Menu turns it into a Menu
    ''' array, which BinaryFormatter writes into a fresh MemoryStream at stream slot Info(Idx). Info
    ''' maps history positions to stream slots, so a full history drops its oldest entry by rotating
    ''' Info instead of moving streams.
    ''' </summary>
    Public Sub UnDo_Ent(ByVal InMenu As Menu,
                   ByRef Ctrl As UnDoInformation,
                   ByVal Ope As OperationScope)

        Dim outp() As Menu

        Try
            outp = Nothing

            MenuDirectProcessor.Get_FOut_Menu(InMenu, outp, "0", MenuOperation.Menu)

            ' When the history is full, Info rotates left by one and the oldest slot is reused for
            ' the newest snapshot, with Idx and ExistNo left as they are: with UnDoNo 3 and Info
            ' (0, 1, 2), Info becomes (1, 2, 0) and stream 0 is disposed and rewritten.
            If Ctrl.Idx = Ctrl.UnDoNo - 1 Then

                Dim TempVal As Integer = Ctrl.Info(0)
                For CRdo As Integer = 0 To Ctrl.UnDoNo - 2
                    Ctrl.Info(CRdo) = Ctrl.Info(CRdo + 1)
                Next

                Ctrl.Info(Ctrl.Idx) = TempVal
                Ctrl.UnDoStream(Ctrl.Info(Ctrl.Idx)).Dispose()


            Else
                ' Top starts the history afresh at position 0. Setting ExistNo to Idx+1 drops any
                ' redo snapshots beyond the new one. Info keeps each position's own stream slot,
                ' which no earlier position uses even after a rotation.
                If Ope = OperationScope.Top Then
                    Ctrl.Idx = 0
                Else
                    Ctrl.Idx += 1
                End If
                Ctrl.ExistNo = Ctrl.Idx + 1
            End If

            Ctrl.UnDoStream(Ctrl.Info(Ctrl.Idx)) = New System.IO.MemoryStream
            Dim uin As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Ctrl.UnDoStream(Ctrl.Info(Ctrl.Idx)).Seek(0, System.IO.SeekOrigin.Begin)
            uin.Serialize(Ctrl.UnDoStream(Ctrl.Info(Ctrl.Idx)), outp)

        Catch ex As Exception
            MsgBox(ex.Message & " UnDo_Ent")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Gives a deep copy of InMenu when it has a FileNmTbl, made by writing it with BinaryFormatter
    ''' to a memory stream and reading it back; otherwise InMenu itself is returned. Exit Try skips
    ''' that fallback after a copy.
    ''' </summary>
    Public Function Menu_Ctrl_Get(ByVal InMenu As Menu) As Menu
        Dim RMenu As Menu = Nothing
        Try
            If InMenu.FileNmTbl IsNot Nothing Then
                Dim IMesCr As New System.IO.MemoryStream
                Dim intemp As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                IMesCr.Seek(0, System.IO.SeekOrigin.Begin)
                intemp.Serialize(IMesCr, InMenu)
                IMesCr.Seek(0, System.IO.SeekOrigin.Begin)
                RMenu = DirectCast(intemp.Deserialize(IMesCr), Menu)
                IMesCr.Dispose()
                Exit Try

            End If

            RMenu = InMenu

        Catch ex As Exception
            MsgBox(ex.Message & " Menu_Ctrl_Get")
        End Try

        Return RMenu

    End Function

    ''' <summary>
    ''' Makes OutMenu share InMenu's FileNmTbl, DataTbl and workString arrays; the array references
    ''' are copied, not their elements, so later changes through either menu show in both.
    ''' </summary>
    Public Sub Menu_Ctrl_Set(ByRef OutMenu As Menu, ByVal InMenu As Menu)
        Try
            OutMenu.FileNmTbl = InMenu.FileNmTbl
            OutMenu.DataTbl = InMenu.DataTbl
            OutMenu.workString = InMenu.workString

        Catch ex As Exception
            MsgBox(ex.Message & " Menu_Ctrl_Set")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' True when every format name is Text, StringFormat or UnicodeText, and also when DtFmTbl is
    ''' Nothing or empty; any other name, Html included, gives False.
    ''' </summary>
    Public Function Tex_Only_JG(ByVal JGData As Menu) As Boolean
        Dim TRtValue As Boolean = True

        If JGData.DtFmTbl Is Nothing Then
            Return TRtValue
        End If

        Try
            For Ct0 As Integer = 0 To JGData.DtFmTbl.Length - 1
                Select Case JGData.DtFmTbl(Ct0)
                    Case DataFormats.Text, DataFormats.StringFormat,
                    DataFormats.UnicodeText
                    Case Else
                        TRtValue = False
                        Exit For

                End Select
            Next

        Catch ex As Exception
            MsgBox(ex.Message & " Tex_Only_JG")
        End Try

        Return TRtValue

    End Function

    ''' <summary>
    ''' True when any format name is Bitmap, Dib or EnhancedMetafile; unlike Pic_Data_Exist,
    ''' MetafilePict alone does not count, and a Nothing DtFmTbl gives False.
    ''' </summary>
    Public Function Pic_Exist_JG(ByVal JGData As Menu) As Boolean
        Dim TRtValue As Boolean = False

        Try
            If JGData.DtFmTbl Is Nothing Then
                Exit Try
            End If

            For Ct0 As Integer = 0 To JGData.DtFmTbl.Length - 1
                Select Case JGData.DtFmTbl(Ct0)
                    Case DataFormats.Bitmap, DataFormats.Dib, DataFormats.EnhancedMetafile
                        TRtValue = True
                        Exit For
                    Case Else
                End Select
            Next

        Catch ex As Exception
            MsgBox(ex.Message & " Pic_Exist_JG")
        End Try

        Return TRtValue

    End Function

End Module
