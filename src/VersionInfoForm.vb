Public Class VersionInfoForm
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        End_Ope()
    End Sub

    ''' <summary>
    ''' Closing by the close box also disposes the form, so each display needs a new instance.
    ''' </summary>
    Private Sub VersionInfoForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        End_Ope()

    End Sub

    ''' <summary>
    ''' Every exit, whether the OK button, the close box or the link, ends here, and any exception
    ''' from Dispose only shows a message box naming this method.
    ''' </summary>
    Private Sub End_Ope()
        Try
            Me.Dispose()
        Catch ex As Exception
            MsgBox("End_Ope")
        End Try
    End Sub

    Private Sub VersionInfoForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim I_title As String
        Dim pVersion As String
        pVersion = Application.ProductVersion
        Dim AsmChk As System.Reflection.Assembly
        AsmChk = System.Reflection.Assembly.GetEntryAssembly()

        Dim parts As String()  'ApplicationVer用

        parts = pVersion.Split(New Char() {"."c})
        Dim versionChange As String = "Ver " & parts(0) & "." & parts(1) & "." & parts(2)
        VersionLabel.Text = versionChange

        I_title = "-"
        Dim Info As Object() = AsmChk.GetCustomAttributes(GetType(System.Reflection.AssemblyCopyrightAttribute), False)
        If Not Info Is Nothing AndAlso Info.Length > 0 Then
            I_title = CType(Info(0), System.Reflection.AssemblyCopyrightAttribute).Copyright
        End If
        Lb_copy.Text = I_title

        With LLb_HomePage
            ' The link starts at the prefix length and spans the address, so a 6-character prefix
            ' with a 20-character address makes characters 6 to 25 clickable.
            .Text = MsgTbl.HomePage & AppControl.HomePage
            .Links.Clear()
            ' LinkData carries the address that LinkClicked opens.
            .Links.Add(MsgTbl.HomePage.Length, AppControl.HomePage.Length, AppControl.HomePage)
        End With
    End Sub

    Private Sub LLb_HomePage_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LLb_HomePage.LinkClicked
        ' Opens the address with its default handler, then disposes the form.
        ShellExecute(e.Link.LinkData.ToString())
        End_Ope()
    End Sub
End Class
