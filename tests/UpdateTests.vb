Public Class UpdateTests
    Private Const UpdateLabel As String = "ตรวจสอบโปรแกรมล่าสุด"
    Private excel As Microsoft.Office.Interop.Excel.Application

    ''' <summary>Serves CONFIG.XML, the rules, TEMPLATE.XML listing TBL_X.XML and "../x.XML", and those files.</summary>
    Private Sub ServeTemplates()
        File.WriteAllText(Path.Combine(ServedTemplates, "CONFIG.XML"), "<CONFIG><ITEM KEY=""CTRL_BTN_SUBMIT"" VALUE=""Send""/></CONFIG>")
        File.WriteAllText(Path.Combine(ServedTemplates, "CALTARIX_VALIDATION_RULES.XML"), "<RULES/>")
        ' The second entry's FILE_NAME climbs one level, so a copy made under that name would land
        ' in the directory above TemplateFolder.
        File.WriteAllText(Path.Combine(ServedTemplates, "TEMPLATE.XML"), "<TEMPLATES><DOCUMENT NAME=""X"" SHEET_NAME=""X"" FILE_NAME=""TBL_X.XML"" DS_CODE=""DSX""/><DOCUMENT NAME=""Y"" SHEET_NAME=""Y"" FILE_NAME=""../x.XML"" DS_CODE=""DSY""/></TEMPLATES>")
        File.WriteAllText(Path.Combine(ServedTemplates, "TBL_X.XML"), "<TEMPLATE/>")
        File.WriteAllText(Path.Combine(ServedTemplates, "x.XML"), "<TEMPLATE/>")
    End Sub

    <Fact>
    Public Sub CurrentVersionDownloadsTheServedTemplates()
        ServeTemplates()
        Service("1.00")
        Dim outside = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "x.XML")
        ' Deleted first, so that its absence afterwards shows the download did not write it.
        File.Delete(outside)

        Assert.EndsWith(": ดาวน์โหลดเงื่อนไขการตรวจสอบรายงานเรียบร้อย", Click(Button(StartAddIn(NewWorkbook("TBL_01", Period), excel), UpdateLabel)).Single())
        For Each name In {"CONFIG.XML", "CALTARIX_VALIDATION_RULES.XML", "TEMPLATE.XML", "TBL_X.XML"}
            Assert.Equal(File.ReadAllText(Path.Combine(ServedTemplates, name)), File.ReadAllText(Path.Combine(TemplateFolder, name)))
        Next
        Assert.False(File.Exists(outside))
    End Sub

    <Fact>
    Public Sub VersionBehindDownloadsNothing()
        ServeTemplates()
        Service("2.00")
        Assert.Contains(": กรุณาติดตั้งโปรแกรม Excel Addin Version ล่าสุด", Click(Button(StartAddIn(NewWorkbook("TBL_01", Period), excel), UpdateLabel)).Single())
        Assert.NotEqual(File.ReadAllText(Path.Combine(ServedTemplates, "CONFIG.XML")), File.ReadAllText(Path.Combine(TemplateFolder, "CONFIG.XML")))
        Assert.False(File.Exists(Path.Combine(TemplateFolder, "TBL_X.XML")))
    End Sub
End Class
