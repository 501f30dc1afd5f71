''' <summary>
''' Starts the add-in on a TBL_01 workbook with no data rows, then checks that the expected template
''' files exist and that the ribbon group and its three buttons carry the expected labels.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub LoadWritesTheTemplateFolderAndTakesTheLabelsFromConfig()
        Dim excel As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim ribbon = StartAddIn(NewWorkbook("TBL_01", Period), excel)

        ' StartAddIn deletes TemplateFolder before raising Load, so each of these files must have
        ' been written during that Load.
        For Each name As String In {"CONFIG", "CALTARIX_VALIDATION_RULES", "TEMPLATE", "TBL_01_V1", "TBL_02_V1", "TBL_03_V1", "TBL_03_CORP_V1", "TBL_03_MEM_V1", "TBL_04_V1", "TBL_05_V1", "TBL_06_V1", "TBL_06_CORP_V1", "TBL_06_MEM_V1", "TBL_07_V1", "TBL_08_V1"}
            Assert.True(File.Exists(Path.Combine(TemplateFolder, name & ".XML")), name)
        Next
        Dim group = ribbon.Tabs(0).Groups(0)
        Assert.Equal("CALTARIX Data Acquisition 1.00", group.Label)
        Assert.Equal({"ตรวจสอบความถูกต้อง", "ส่งข้อมูล", "ตรวจสอบโปรแกรมล่าสุด"}, group.Items.Select(Function(b) b.Label))
    End Sub
End Class
