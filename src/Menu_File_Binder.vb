''' <summary>
''' Lets a menu file, or a picture file in its Image folder, bring back only the types that the
''' program writes there: the menu rows and what the clipboard gave their data tables. Any other
''' type in the file stops the read with a SerializationException. The name alone is compared, so
''' a file written under another run-time reads the same.
''' </summary>
Friend Class Menu_File_Binder
    Inherits System.Runtime.Serialization.SerializationBinder

    Private Shared ReadOnly Kept() As Type = {GetType(設定.Menu), GetType(設定.SvFormat), GetType(System.IO.MemoryStream),
                                              GetType(System.Drawing.Bitmap), GetType(System.Drawing.Imaging.Metafile)}

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        For Each t As Type In Kept
            If t.FullName = typeName Then Return t
        Next
        Throw New System.Runtime.Serialization.SerializationException(typeName)
    End Function
End Class
