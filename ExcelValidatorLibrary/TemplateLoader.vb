Public Class TemplateLoader
    ''' <summary>
    ''' The DOCUMENT elements of TEMPLATE.XML, one per report template.
    ''' </summary>
    Public Shared Function GetTemplate() As List(Of XElement)
        Return XDocument.Load(TemplateFolder.FilePath("TEMPLATE.XML")).Root.Elements("DOCUMENT").ToList()
    End Function
End Class
