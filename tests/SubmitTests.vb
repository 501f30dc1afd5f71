Imports Microsoft.Office.Interop.Excel

Public Class SubmitTests
    Private Const SubmitLabel As String = "ส่งข้อมูล"
    Private excel As Application

    ''' <summary>
    ''' One data row in A5:C5 under the period in B2, which the upload test expects to pass the
    ''' preliminary check without any message box.
    ''' </summary>
    Private Function GoodWorkbook() As String
        Return NewWorkbook("TBL_01", Period, {"หุ้น A", 100, New Date(2026, 1, 5)})
    End Function

    Private Function Uploads() As String()
        Return Directory.GetFiles(Service("1.00").UploadFolder)
    End Function

    <Fact>
    Public Sub SavedGoodWorkbookIsSentAndGetsAReferenceNumber()
        Dim workbook = GoodWorkbook()
        ' Taken before the click so that the new upload can be picked out by set difference
        ' afterwards.
        Dim before = Uploads()
        Assert.Empty(Click(Button(StartAddIn(workbook, excel), SubmitLabel)))

        Dim message = UploadMessage()
        Assert.StartsWith("ส่งข้อมูลสำเร็จ", message)
        ' The reference number is whatever follows this label in the upload dialog's text, with
        ' surrounding spaces trimmed.
        Dim referenceNumber = message.Split({"เลขที่อ้างอิงการส่งข้อมูล: "}, StringSplitOptions.None)(1).Trim()
        Dim sent = Uploads().Except(before).Single()
        ' The upload is stored as reference number, underscore and the workbook's file name, and
        ' its length must equal that of the saved workbook.
        Assert.Equal(referenceNumber & "_" & Path.GetFileName(workbook), Path.GetFileName(sent))
        Assert.Equal(New FileInfo(workbook).Length, New FileInfo(sent).Length)
        ' Sending must not leave the open workbook marked as changed.
        Assert.True(excel.ActiveWorkbook.Saved)
    End Sub

    <Fact>
    Public Sub MistakesAreRefusedAndNothingIsSent()
        Dim before = Uploads()
        ' A blank user name is refused while the template dialog is answered, so no upload
        ' happens.
        Assert.EndsWith(": โปรดระบุรหัสผู้ใช้งาน", Click(Button(StartAddIn(GoodWorkbook(), excel), SubmitLabel), user:="").Single())

        Dim ribbon = StartAddIn(GoodWorkbook(), excel)
        ' An edit that is not saved marks the workbook as changed, and submitting it is refused.
        excel.ActiveWorkbook.ActiveSheet.Range("D1").Value = "changed"
        Assert.EndsWith(": กรุณาบันทึกไฟล์ก่อนทำการส่งข้อมูล", Click(Button(ribbon, SubmitLabel)).Single())

        ' "abc" in the number column fails the preliminary check.
        Assert.EndsWith(": ไม่สามารถส่งข้อมูลที่ไม่ผ่านการตรวจสอบความถูกต้องเบื้องต้นได้", Click(Button(StartAddIn(NewWorkbook("TBL_01", Period, {"หุ้น A", "abc"}), excel), SubmitLabel)).Single())
        Assert.Equal(before, Uploads())

        ' Two formula rules for the same cell make Validate throw after the rows were read.
        ribbon = StartAddIn(GoodWorkbook(), excel)
        Dim template = Path.Combine(TemplateFolder, "TBL_01_V1.XML")
        ' The template is edited after Load has already written it, so only this run's Validate
        ' sees the duplicated rule.
        File.WriteAllText(template, File.ReadAllText(template).Replace("</STRUCTURE>", "<CELL COLUMN=""B"" ROW=""9"" FORMULA=""1""/><CELL COLUMN=""B"" ROW=""9"" FORMULA=""1""/></STRUCTURE>"))
        ' More than one message box can appear here, so only the last one is checked.
        Assert.EndsWith(": ไม่สามารถส่งข้อมูลที่ไม่ผ่านการตรวจสอบความถูกต้องเบื้องต้นได้", Click(Button(ribbon, SubmitLabel)).Last())
        Assert.Equal(before, Uploads())

        ' The service now reports 2.00, ahead of the add-in's 1.00, and submitting is refused with
        ' the install message.
        Service("2.00")
        Assert.EndsWith(": กรุณาติดตั้งโปรแกรม Excel Addin Version ล่าสุด 2.00", Click(Button(StartAddIn(GoodWorkbook(), excel), SubmitLabel)).Single())
        Assert.Equal(before, Uploads())
    End Sub
End Class
