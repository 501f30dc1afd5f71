Imports ExcelValidatorLibrary
Imports Microsoft.Office.Interop.Excel

Public Class ValidateTests
    Private Const ValidateLabel As String = "ตรวจสอบความถูกต้อง"
    Private Const PassText As String = "ผ่านการตรวจสอบเบื้องต้น"
    Private Const FailText As String = "ไม่ผ่านการตรวจสอบเบื้องต้น"
    Private excel As Application

    ''' <summary>Validates the workbook with the ribbon's first button and returns the messages shown.</summary>
    Private Function ValidateWorkbook(ByVal workbook As String, Optional ByVal report As String = FirstReport) As List(Of String)
        ' A fresh add-in and Excel instance are started for each call, so the excel field
        ' afterwards points at the instance whose result sheet Result reads.
        Return Click(Button(StartAddIn(workbook, excel), ValidateLabel), report)
    End Function

    ''' <summary>The cells A1:C8 of the result sheet of the given sheet, or Nothing when it is missing.</summary>
    Private Function Result(ByVal sheetName As String) As String()
        For Each sheet As Worksheet In excel.ActiveWorkbook.Sheets
            If sheet.Name = "ผลการตรวจสอบ_" & sheetName Then
                ' Each row's A, B and C values are joined with "|", so an empty row reads "||".
                ' Rows 1 to 8 cover the header lines and the first few error lines.
                Return Enumerable.Range(1, 8).Select(Function(r) String.Join("|", {"A", "B", "C"}.Select(Function(c) CStr(sheet.Range(c & r).Value)))).ToArray()
            End If
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub GoodAndFaultySheetsGetTheirResultSheet()
        ' The second row leaves the purchase date blank and still passes, and no message box is
        ' shown because the outcome goes to the result sheet.
        Assert.Empty(ValidateWorkbook(NewWorkbook("TBL_01", Period, {"หุ้น A", 100, New Date(2026, 1, 5)}, {"หุ้น B", 200.5, Nothing})))
        Assert.Equal("ผลการตรวจสอบ_TBL_01", excel.ActiveWorkbook.ActiveSheet.Name)
        ' The first four rows are the report name, the checked sheet, the outcome, and a blank
        ' separator.
        Assert.Equal({"แบบรายงาน:|" & FirstReport & "|", "ตรวจสอบชีท:|TBL_01|", "ผลการตรวจสอบ:|" & PassText & "|", "||"}, Result("TBL_01").Take(4))

        ' Data starts at row 5, so the second row is row 6. There, "abc" is not a number and
        ' "5/1/2026" is not in dd/MM/yyyy form, while the first row's blank date is accepted.
        Assert.Empty(ValidateWorkbook(NewWorkbook("TBL_01", Period, {"หุ้น A", 100, Nothing}, {"หุ้น B", "abc", "5/1/2026"})))
        Dim lines = Result("TBL_01")
        Assert.Equal("ผลการตรวจสอบ:|" & FailText & "|", lines(2))
        ' On failure, row 4 holds the column headings and each error gives the cell, the column
        ' caption and the message.
        Assert.Equal({"ตำแหน่ง|คอลัมน์|ข้อผิดพลาด", "B6|จำนวนหน่วย|ต้องเป็นตัวเลข", "C6|วันที่ซื้อ|ต้องเป็นวันที่ในรูปแบบ dd/MM/yyyy", "||"}, lines.Skip(3).Take(4))
    End Sub

    <Fact>
    Public Sub FixedRowEndAndFormulaTotal()
        ' Rows 5 to 9 only: the text in B11 is past RowEnd. The total in B10 should be 300.
        Dim file = NewWorkbook("TBL_02", Period, {"หุ้น", 100}, {"พันธบัตร", 200}, {}, {}, {}, {"รวม", 250}, {"", "abc"})
        Assert.Empty(ValidateWorkbook(file, "แบบรายงาน 2 สรุปยอดเงินลงทุน"))
        Dim lines = Result("TBL_02")
        Assert.Equal("ผลการตรวจสอบ:|" & FailText & "|", lines(2))
        ' Only the B10 error follows the headings, so the three empty rows 7 to 9 raise nothing.
        Assert.Equal({"B10|รวม|ค่าไม่ตรงกับค่าที่คำนวณได้ (ค่าที่ถูกต้อง: 300)", "||"}, lines.Skip(4).Take(2))
    End Sub

    <Fact>
    Public Sub TableWithNoRowsFails()
        ' The error's location A5:C* stands for the whole open-ended table range rather than a
        ' single cell.
        Assert.Empty(ValidateWorkbook(NewWorkbook("TBL_01", Period)))
        Assert.Equal({"ผลการตรวจสอบ:|" & FailText & "|", "ตำแหน่ง|คอลัมน์|ข้อผิดพลาด", "A5:C*||ไม่พบข้อมูลในตาราง"}, Result("TBL_01").Skip(2).Take(3))
    End Sub

    <Fact>
    Public Sub SheetOrPeriodThatDoNotMatchAreRefused()
        ' A sheet name that differs from the report's sheet is refused with a message box before
        ' any result sheet is created.
        Dim messages = ValidateWorkbook(NewWorkbook("Other", Period, {"หุ้น A", 100}))
        Assert.Equal("เกิดข้อผิดพลาด: ชื่อชีทที่ทำการตรวจสอบจะต้องตรงกับชื่อแบบรายงานที่จะทำการตรวจสอบ" & vbNewLine & FirstReport & " จะทำการตรวจสอบกับชีทชื่อ TBL_01 เท่านั้น", messages.Single())
        Assert.Null(Result("Other"))

        messages = ValidateWorkbook(NewWorkbook("TBL_01", New Date(2026, 11, 30), {"หุ้น A", 100}))
        ' The period picked in the dialog is shown first and the value in B2 second, both as
        ' dd/MM/yyyy.
        Assert.Equal("เกิดข้อผิดพลาด: กำหนดวันที่งวดข้อมูลไม่ตรงกับข้อมูล ณ วันที่ ในไฟล์ข้อมูล : 31/12/2026 <> 30/11/2026", messages.Single())
        Assert.Null(Result("TBL_01"))
    End Sub

    <Fact>
    Public Sub RulesOfTheValidator()
        ' The add-in is started only so that its Load writes TBL_01_V1.XML into the template
        ' folder for the validator to read.
        StartAddIn(NewWorkbook("TBL_01", Period), excel)
        Dim validator As New Validator
        validator.LoadValidationTemplate(FirstReport, Period, "TBL_01_V1.XML")
        Dim rules = validator.Template.Header.Items.Single().ValidationRules
        ' Nothing gives the "required" error, 31/02/2026 is not a real date, and 28/02/2026 adds
        ' no error.
        validator.ValidateHeader(2, "B", Nothing, "งวดข้อมูล", rules)
        validator.ValidateHeader(2, "B", "31/02/2026", "งวดข้อมูล", rules)
        validator.ValidateHeader(2, "B", "28/02/2026", "งวดข้อมูล", rules)
        ' An empty A5 is reported as missing and "1,5x" as not a number, while 01/01/2026 passes.
        validator.ValidateRow(5, {"", "1,5x", "01/01/2026"})
        ' Errors from every header and row call accumulate in the order the calls were made.
        Assert.Equal({"B2 ต้องระบุค่า", "B2 ต้องเป็นวันที่ในรูปแบบ dd/MM/yyyy", "A5 ต้องระบุค่า", "B5 ต้องเป็นตัวเลข"}, validator.ValidationErrorResult.Select(Function(r) r.Col & r.Row & " " & r.ErrorMessage))
    End Sub
End Class
