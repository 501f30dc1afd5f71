''' <summary>
''' The folder the add-in copies its XML files into, next to the add-in's own files.
''' </summary>
Friend Module TemplateFolder
    Friend Function FilePath(ByVal fileName As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CPDDAXMLTemplate", fileName)
    End Function
End Module
