Public Class ConfigLoader
    ''' <summary>
    ''' Reads CONFIG.XML on every call, since a download may replace it. Returns defaultValue when
    ''' the file or the key is missing.
    ''' </summary>
    Public Shared Function GetConfigurationValue(ByVal key As String, Optional ByVal defaultValue As String = Nothing) As String
        Dim configFile As String = TemplateFolder.FilePath("CONFIG.XML")
        If Not File.Exists(configFile) Then Return defaultValue
        Dim item As XElement = XDocument.Load(configFile).Root.Elements("ITEM").FirstOrDefault(Function(e) CStr(e.Attribute("KEY")) = key)
        If item Is Nothing OrElse item.Attribute("VALUE") Is Nothing Then Return defaultValue
        Return CStr(item.Attribute("VALUE"))
    End Function
End Class
