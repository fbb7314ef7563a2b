Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            ' Sets the startup form to the project's default MainForm instance.
            MainForm = Global.kTra.My.Forms.MainForm
        End Sub
    End Class
End Namespace
