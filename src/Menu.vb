Partial Module 設定
    '1.生成・ｸﾘｱ時初期化構造体
    '2.Public ShallowCopy関数
    'IClonableインターフェイス定義ありの場合
    '3.Public DeepCopy関数(別名Clone()関数)
    <Serializable()> _
    Public Structure Menu
        Implements System.ICloneable
        ''' <summary>
        ''' ﾒﾆｭｰ項目のｽﾄﾗｸﾁｬｰ
        ''' </summary>
        '生成・ｸﾘｱ時初期化構造体
        Public Sub StSet()
            ID = 0
            Idx = "0"
            Text = ""
            DataAtbt = SvFormat.Null
            IMageFile = ""
            ' A negative AddOffset marks an item whose images are not yet merged into the parent's
            ' tables; Add_Image_from_ImFile assigns an offset only while it is below zero.
            AddOffset = -999
            ' TMenu restarts with a single element at index 0; Add_Image_from_ImFile scans
            ' children from index 1, so that slot is never taken as a child there.
            ReDim TMenu(0)
        End Sub
        Public Idx As String            'インデックス（１から）
        Public ID As Integer              'ID

        Public Text As String            'テキスト
        Public DataAtbt As SvFormat      '属性
        Public DtFmTbl() As String          'FmtTbl If Ole,Then 2種
        Public DataTbl() As Object     'データ
        Public TipData As Object        'ＴｉｐＴｅｘｔ

        ''' <summary>
        ''' FileNmTbl(i) True means the image stored under the file name i in the menu's Image
        ''' folder belongs to this menu; DataTbl and workString use the same indexes.
        ''' </summary>
        Public FileNmTbl() As Boolean
        Public IMageFile As String

        Public workString() As String
        Public AddOffset As Integer


        Public OpeN As Integer
        Public TMenu() As Menu

        ''' <summary>
        ''' Left out of serialization, so a menu read back from a file has MenuBody set to Nothing.
        ''' </summary>
        <NonSerialized()> _
        Public MenuBody As Object
        '2.Public ShallowCopy関数
        Public Function ShallowCopy() As Menu
            'IClonableインターフェイス定義ありの場合
            Return CType(Me.Clone(), Menu)
        End Function
        '3.Public DeepCopy関数(別名Clone()関数)
        Public Function DeepCopy() As Menu
            'IClonableインターフェイス定義ありの場合
            '別名DeepClone関数の呼び出し
            Dim dMenu As Menu = CType(Me.Clone(), Menu)
            ' dMenu starts as a memberwise copy whose arrays still point at this menu's arrays;
            ' each array that is not Nothing is replaced below.
            Dim ip, ix, i As Integer
            If Not Me.DtFmTbl Is Nothing Then
                dMenu.DtFmTbl = CType(Me.DtFmTbl.Clone(), String())
                For ip = 0 To Me.DtFmTbl.Length - 1
                    dMenu.DtFmTbl(ip) = CStr(Me.DtFmTbl(ip).Clone())
                Next
            End If
            If Not Me.DataTbl Is Nothing Then
                dMenu.DataTbl = CType(Me.DataTbl.Clone(), Object())
                For ix = 0 To Me.DataTbl.Length - 1
                    ' Elements that are not ICloneable keep the same reference in both copies.
                    If TypeOf Me.DataTbl(ix) Is ICloneable Then
                        dMenu.DataTbl(ix) = CType(Me.DataTbl(ix), ICloneable).Clone()
                    End If
                Next
            End If
            If Not Me.FileNmTbl Is Nothing Then
                dMenu.FileNmTbl = CType(Me.FileNmTbl.Clone(), Boolean())
                For i = 0 To Me.FileNmTbl.Length - 1
                    dMenu.FileNmTbl(i) = Me.FileNmTbl(i)
                Next
            End If
            If Not Me.workString Is Nothing Then
                dMenu.workString = CType(Me.workString.Clone(), String())
            End If
            If Not Me.TMenu Is Nothing Then
                dMenu.TMenu = CType(Me.TMenu.Clone(), Menu())
                For i = 0 To Me.TMenu.Length - 1
                    ' Recursing into every child gives the copy its own tree at every depth, while
                    ' TipData and MenuBody stay shared.
                    dMenu.TMenu(i) = Me.TMenu(i).DeepCopy()
                Next
            End If

            Return dMenu
        End Function
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' MemberwiseClone copies the boxed structure's fields, so its arrays and objects are
            ' shared with the original.
            Return Me.MemberwiseClone()
        End Function

    End Structure
End Module
