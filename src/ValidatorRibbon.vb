' Adds an Excel ribbon that checks the active worksheet against an XML report template and can
' then submit the saved workbook to a remote service. On load it writes bundled XML templates into
' a working folder and sets the button labels. Validate reads the template's header cells, data
' rows and formula cells into the library's Validator, then writes the findings to a separate
' result sheet. btnSubmit_Click runs the same validation and uploads a copy of the file only if it
' passes. btnUpdate_Click checks the add-in version with the service and, if accepted, downloads
' fresh XML templates into the same folder.
Imports ExcelValidatorLibrary
Imports System.Net
Imports System.Xml
Imports System.IO
Imports System.Configuration

Public Class ValidatorRibbon
    ''' <summary>
    ''' Folder under the application's base directory that holds the XML templates and the temporary
    ''' upload copies; every file path in this class is built from it.
    ''' </summary>
    Dim workingDirectory As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CPDDAXMLTemplate")
    ''' <summary>
    ''' A single debug form, kept for the ribbon's lifetime and reused on each show.
    ''' </summary>
    Dim frmDebug As New DebugForm

    ''' <summary>
    ''' Writes the template files first, then sets each visible label from a configuration key, with
    ''' a built-in Thai text passed alongside each key; any failure is shown to the user and the
    ''' ribbon still loads.
    ''' </summary>
    Private Sub ValidatorRibbon_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load
        Try
            SetupWorkingEnvironment() 'Setup Template

            'Initialize Control Text from Configuration
            btnSelectTemplate.Label = ConfigLoader.GetConfigurationValue("CTRL_BTN_VALIDATE", "ตรวจสอบความถูกต้อง")
            grpValidate.Label = ConfigLoader.GetConfigurationValue("CTRL_CONTAINER_CALTARIX_DA", "CALTARIX Data Acquisition")
            btnSubmit.Label = ConfigLoader.GetConfigurationValue("CTRL_BTN_SUBMIT", "ส่งข้อมูล")
            btnUpdate.Label = ConfigLoader.GetConfigurationValue("CTRL_BTN_UPDATE", "ตรวจสอบโปรแกรมล่าสุด")

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Seeds the working folder from embedded resources only when the folder does not exist yet, so
    ''' a folder that already exists is left as it is, even if some files are missing; refreshing
    ''' files is left to DownloadTemplate.
    ''' </summary>
    Private Sub SetupWorkingEnvironment()
        If Directory.Exists(workingDirectory) = False Then
            Directory.CreateDirectory(workingDirectory)

            'Copy file from Resource to Template Directory
            SaveStringToFile(My.Resources.CONFIG, Path.Combine(workingDirectory, "CONFIG.XML"))
            SaveStringToFile(My.Resources.CALTARIX_VALIDATION_RULES, Path.Combine(workingDirectory, "CALTARIX_VALIDATION_RULES.XML"))
            SaveStringToFile(My.Resources.TEMPLATE, Path.Combine(workingDirectory, "TEMPLATE.XML"))

            SaveStringToFile(My.Resources.TBL_01_V1, Path.Combine(workingDirectory, "TBL_01_V1.XML"))
            SaveStringToFile(My.Resources.TBL_02_V1, Path.Combine(workingDirectory, "TBL_02_V1.XML"))
            SaveStringToFile(My.Resources.TBL_03_V1, Path.Combine(workingDirectory, "TBL_03_V1.XML"))
            SaveStringToFile(My.Resources.TBL_03_CORP_V1, Path.Combine(workingDirectory, "TBL_03_CORP_V1.XML"))
            SaveStringToFile(My.Resources.TBL_03_MEM_V1, Path.Combine(workingDirectory, "TBL_03_MEM_V1.XML"))
            SaveStringToFile(My.Resources.TBL_04_V1, Path.Combine(workingDirectory, "TBL_04_V1.XML"))
            SaveStringToFile(My.Resources.TBL_05_V1, Path.Combine(workingDirectory, "TBL_05_V1.XML"))
            SaveStringToFile(My.Resources.TBL_06_V1, Path.Combine(workingDirectory, "TBL_06_V1.XML"))
            SaveStringToFile(My.Resources.TBL_06_CORP_V1, Path.Combine(workingDirectory, "TBL_06_CORP_V1.XML"))
            SaveStringToFile(My.Resources.TBL_06_MEM_V1, Path.Combine(workingDirectory, "TBL_06_MEM_V1.XML"))
            SaveStringToFile(My.Resources.TBL_07_V1, Path.Combine(workingDirectory, "TBL_07_V1.XML"))
            SaveStringToFile(My.Resources.TBL_08_V1, Path.Combine(workingDirectory, "TBL_08_V1.XML"))
        End If
    End Sub

    ''' <summary>
    ''' Opens the writer with append set to False, so an existing file is overwritten rather than
    ''' extended.
    ''' </summary>
    Private Sub SaveStringToFile(ByVal content As String, ByVal path As String)
        Dim sw As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(path, False)
        sw.Write(content)
        sw.Close()
    End Sub

    ''' <summary>
    ''' Lets the user pick a template and period, then runs Validate; the Boolean it returns is not
    ''' used here, since the result sheet is what the user sees.
    ''' </summary>
    Private Sub btnSelectTemplate_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnSelectTemplate.Click
        Try
            ' Busy cursor is reset in the Finally block, so it is restored even if the dialog or
            ' the validation throws.
            Globals.ThisAddIn.Application.Cursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait
            Dim frmSelectTemplate As New SelectTemplateForm
            frmSelectTemplate.ValidationMode = ValidationMode.Validate
            If frmSelectTemplate.ShowDialog = Windows.Forms.DialogResult.OK Then
                Validate(CType(frmSelectTemplate.cboTemplateList.SelectedItem, TemplateItem), frmSelectTemplate.dtpPeriod.Value)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        Finally
            Globals.ThisAddIn.Application.Cursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the sheet matches, every row, header and cell rule passes, and at
    ''' least one data row was read. Any early exit or exception returns False. Return Nothing in
    ''' this Boolean function also yields False.
    ''' </summary>
    Private Function Validate(ByVal templateItem As TemplateItem, ByVal msrPeriod As Date) As Boolean
        Dim validateDoPostValidation As Boolean = False
        Try
            Dim wb As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisAddIn.Application.ActiveWorkbook
            ' If no sheet has the template's name, the active sheet is used instead; its name then
            ' cannot equal the template's sheet name, so the mismatch message below always
            ' follows.
            Dim wsTPL As Microsoft.Office.Interop.Excel.Worksheet = SearchSheet(templateItem.SheetName, wb)


            'Sheet Name Must Match with Template Name
            If wsTPL Is Nothing Then wsTPL = wb.ActiveSheet
            If templateItem.SheetName <> wsTPL.Name Then
                Dim strMsg As String = ConfigLoader.GetConfigurationValue("MSG_SHEET_NOT_MATCH", "ชื่อชีทที่ทำการตรวจสอบจะต้องตรงกับชื่อแบบรายงานที่จะทำการตรวจสอบ")
                strMsg = strMsg & vbNewLine & templateItem.TemplateName & " จะทำการตรวจสอบกับชีทชื่อ " & templateItem.SheetName & " เท่านั้น"
                MsgBox(strMsg, MsgBoxStyle.Exclamation, ConfigLoader.GetConfigurationValue("MSG_ERR_MSG_DIALOG_TITLE", "เกิดข้อผิดพลาด"))
                Return Nothing
            End If

            Dim validator As New Validator
            ' Rebuilds the period from year, month and day only, dropping any time of day the date
            ' picker carries.
            Dim msr As New Date(msrPeriod.Year, msrPeriod.Month, msrPeriod.Day)
            'Validate Data with templateName

            validator.LoadValidationTemplate(templateItem.TemplateName, msr, templateItem.FileName)

            'Iterate each template's item in Header Section
            Dim validationTemplate As Template = validator.Template

            ' Header checks run only when the template defines header items; the period
            ' cross-check below is nested inside, so a template without headers skips it.
            If validator.Template.Header.Items IsNot Nothing AndAlso validator.Template.Header.Items.Count > 0 Then
                For Each item As Header In validator.Template.Header.Items
                    'Find value in Excel Cell
                    Dim strCellPos As String = item.Position.Cell
                    ' Date cells become dd/MM/yyyy text through GetDateString. Other values use
                    ' VB's implicit String conversion, and an empty cell gives Nothing.
                    Dim objValue As Object = wsTPL.Range(strCellPos).Value
                    Dim cellvalue As String = vbNullString
                    If TypeOf objValue Is Date Then
                        cellvalue = GetDateString(objValue)
                    Else
                        cellvalue = objValue
                    End If
                    validator.ValidateHeader(item.Position.Row, item.Position.Column, cellvalue, item.ItemName, item.ValidationRules)
                Next

                'Check Inputed Data Period equal Period in Excel file.
                Dim itm As Header = validator.Template.Header.Items.Where(Function(o) o.ItemName = "งวดข้อมูล").FirstOrDefault
                If Not (itm Is Nothing) Then
                    Dim objValue As Object = wsTPL.Range(itm.Position.Cell).Value
                    If TypeOf objValue Is Date Then
                        ' Both sides go through GetDateString, so only day, month and year are
                        ' compared.
                        If GetDateString(msrPeriod) <> GetDateString(objValue) Then
                            MsgBox(ConfigLoader.GetConfigurationValue("MSG_SUBMIT_DT_VLD", "กำหนดวันที่งวดข้อมูลไม่ตรงกับข้อมูล ณ วันที่ ในไฟล์ข้อมูล") & " : " & GetDateString(msrPeriod) & " <> " & GetDateString(objValue), MsgBoxStyle.Exclamation, ConfigLoader.GetConfigurationValue("MSG_ERR_MSG_DIALOG_TITLE", "เกิดข้อผิดพลาด"))
                            Return Nothing
                        End If
                    Else
                        ' For a non-date cell the text must equal the formatted period exactly,
                        ' such as 07/09 followed by the four-digit year; any other spelling of the
                        ' same date fails.
                        If GetDateString(msrPeriod) <> objValue Then
                            MsgBox(ConfigLoader.GetConfigurationValue("MSG_SUBMIT_DT_VLD", "กำหนดวันที่งวดข้อมูลไม่ตรงกับข้อมูล ณ วันที่ ในไฟล์ข้อมูล") + " : " + GetDateString(msrPeriod) + " <> " + objValue, MsgBoxStyle.Exclamation, ConfigLoader.GetConfigurationValue("MSG_ERR_MSG_DIALOG_TITLE", "เกิดข้อผิดพลาด"))
                            Return Nothing
                        End If
                    End If
                End If
            End If

            ' Data area bounds come from the template's Structure: columns as letters, rows as
            ' numbers, with RowEnd kept as text.
            Dim startRow As Integer = validationTemplate.Structure.RowStart
            Dim startCol As String = validationTemplate.Structure.StartColumn
            Dim endCol As String = validationTemplate.Structure.EndColumn
            Dim endRow As Integer
            ' "*" means read to the last row of the used range. Any other value must convert to
            ' an Integer or the conversion throws into the catch below.
            If validationTemplate.Structure.RowEnd = "*" Then
                'Get end of excel row
                Dim xlRange As Microsoft.Office.Interop.Excel.Range = wsTPL.UsedRange
                ' Last used row is the used range's first row plus its row count minus one; a used
                ' range that starts at row 3 and spans 10 rows ends at row 12.
                endRow = xlRange.Row + xlRange.Rows.Count - 1 'iRow is last Row.
            Else
                endRow = CType(validationTemplate.Structure.RowEnd, Integer)
            End If

            ' Stays False if the row loop never runs, as when startRow is past endRow; the result
            ' section then reports the data area as empty and fails the check.
            validateDoPostValidation = False
            'Loop keyin data row
            For i = startRow To endRow
                'Loop column for each row
                Dim rowData As List(Of String) = New List(Of String)
                ' Values are collected in the order of Structure.Items, so ValidateRow gets them
                ' by position, not by column letter.
                For Each col As StructureItem In validationTemplate.Structure.Items
                    'Find value in Excel Cell
                    Dim strCellPos As String = col.Column & i.ToString
                    Dim objValue As Object = wsTPL.Range(strCellPos).Value
                    Dim cellvalue As String = vbNullString
                    If TypeOf objValue Is Date Then
                        cellvalue = GetDateString(objValue)
                    Else
                        cellvalue = objValue
                    End If
                    rowData.Add(cellvalue)
                Next
                'Validate basic value by template rules
                validator.ValidateRow(i, rowData.ToArray)
                validateDoPostValidation = True
            Next

            'Evaluate Calculate Item Formula in Excel Cell Validation
            Dim formulaEvaluateValue As New Hashtable
            ' Evaluates each non-empty rule formula on the template sheet and stores the result as
            ' text, keyed by the cell's column and row.
            If Not (validationTemplate.Structure.CellValidation Is Nothing) Then
                For Each cellVali As CellValidation In validationTemplate.Structure.CellValidation
                    If Not (cellVali.FormularValidateRules Is Nothing) AndAlso cellVali.FormularValidateRules.Count > 0 Then
                        For Each vf As FormulaRule In cellVali.FormularValidateRules
                            If vf.Formula <> "" Then 'Check Calculate item
                                Dim TmpValue As String = wsTPL.Evaluate(vf.Formula)
                                ' Hashtable.Add throws on a repeated key, so two formula rules on
                                ' the same cell end in the outer catch and the check fails.
                                formulaEvaluateValue.Add(cellVali.Column & cellVali.Row, TmpValue)
                            End If
                        Next
                    End If

                Next
            End If
            ' Formula results are handed to the validator before any ValidateCell call below.
            validator.InitialFormulaEvaluateValue(formulaEvaluateValue)

            'Iterate each template's item in Cell Validation Section
            For Each cell As CellValidation In validationTemplate.Structure.CellValidation
                'Get existing value in cell PropertyType System.Object 
                Dim objValue As Object = wsTPL.Range(cell.Column & cell.Row).Value
                Dim cellvalue As String = vbNullString
                If TypeOf objValue Is Date Then
                    cellvalue = GetDateString(objValue)
                Else
                    cellvalue = objValue
                End If
                ' Cell values are converted the same way as header and row values before they are
                ' checked.
                validator.ValidateCell(cell.Row, cell.Column, cellvalue, cell.Name)

            Next
            'Write Result
            Dim wsResultName As String = "ผลการตรวจสอบ_" & wsTPL.Name
            ' Results go to a sheet named with a fixed prefix plus the template sheet's name; an
            ' existing one is cleared and reused, so each run replaces the last run's findings.
            Dim wsResult As Microsoft.Office.Interop.Excel.Worksheet = SearchSheet(wsResultName, wb)
            If wsResult Is Nothing Then
                'Add new Sheet
                wsResult = wb.Sheets.Add(, wsTPL)
            Else
                'Clear old result
                wsResult.UsedRange.Clear()
            End If
            'Rename Sheet
            wsResult.Name = wsResultName
            ' Activating the result sheet shows the outcome to the user at once.
            wsResult.Activate()

            'Write Template Name in B1
            wsResult.Range("A1").Value = ConfigLoader.GetConfigurationValue("LABEL_RESULT_SHEET_TPL", "แบบรายงาน:")
            ' Column A holds labels and column B the values for rows 1 to 3; the error table
            ' starts at row 4.
            wsResult.Range("B1").Value = templateItem.TemplateName
            'Write Sheet name in B2
            wsResult.Range("A2").Value = ConfigLoader.GetConfigurationValue("LABEL_RESULT_SHEET_NAME", "ตรวจสอบชีท:")
            wsResult.Range("B2").Value = wsTPL.Name

            'Write Validation Result in B3
            wsResult.Range("A3").Value = ConfigLoader.GetConfigurationValue("LABEL_RESULT_LABEL", "ผลการตรวจสอบ:")
            ' Fails when the validator reported any error, or when no data row was read, even if
            ' nothing else reported an error.
            If (Not (validator.ValidationErrorResult Is Nothing) AndAlso validator.ValidationErrorResult.Count > 0) Or validateDoPostValidation = False Then
                wsResult.Range("B3").Value = ConfigLoader.GetConfigurationValue("MSG_FAIL_BASIC_VLD", "ไม่ผ่านการตรวจสอบเบื้องต้น")

                'Write header text
                Dim currRow As Integer = 4
                ' Header row of the error table: cell address, item name and error message.
                wsResult.Range("A" & currRow).Value = ConfigLoader.GetConfigurationValue("LABEL_RESULT_CELL", "ตำแหน่ง")
                wsResult.Range("B" & currRow).Value = ConfigLoader.GetConfigurationValue("LABEL_RESULT_COL", "คอลัมน์")
                wsResult.Range("C" & currRow).Value = ConfigLoader.GetConfigurationValue("LABEL_RESULT_ERR", "ข้อผิดพลาด")
                currRow += 1
                'Write Validation Result Message
                If Not (validator.ValidationErrorResult Is Nothing) AndAlso validator.ValidationErrorResult.Count > 0 Then
                    For Each cellVali As ValidationResult In validator.ValidationErrorResult
                        ' Location is written as column letter plus row, such as B15.
                        wsResult.Range("A" & currRow).Value = cellVali.Col & cellVali.Row
                        wsResult.Range("B" & currRow).Value = cellVali.ItemName
                        wsResult.Range("C" & currRow).Value = cellVali.ErrorMessage
                        currRow += 1
                    Next
                    If validateDoPostValidation = False Then
                        ' Empty-table row shows the data area as written in the template, so a
                        ' RowEnd of "*" appears literally, such as B10:F*.
                        Dim strNoKeyin As String = validator.Template.Structure.StartColumn & validator.Template.Structure.RowStart & ":" & validator.Template.Structure.EndColumn & validator.Template.Structure.RowEnd
                        wsResult.Range("A" & currRow).Value = strNoKeyin
                        wsResult.Range("C" & currRow).Value = ConfigLoader.GetConfigurationValue("MSG_NO_KEYIN_DATA", "ไม่พบข้อมูลในตาราง")
                        currRow += 1
                    End If
                Else
                    ' Reached when no errors were recorded, so the only cause of failure is that
                    ' no data row was read.
                    Dim strNoKeyin As String = validator.Template.Structure.StartColumn & validator.Template.Structure.RowStart & ":" & validator.Template.Structure.EndColumn & validator.Template.Structure.RowEnd
                    wsResult.Range("A" & currRow).Value = strNoKeyin
                    wsResult.Range("C" & currRow).Value = ConfigLoader.GetConfigurationValue("MSG_NO_KEYIN_DATA", "ไม่พบข้อมูลในตาราง")
                    currRow += 1
                End If
                ' Reset to False so that submission is blocked after a failed check.
                validateDoPostValidation = False 'Fail validation
            Else
                wsResult.Range("B3").Value = ConfigLoader.GetConfigurationValue("MSG_PASS_BASIC_VLD", "ผ่านการตรวจสอบเบื้องต้น")
                ' Reached only when no errors were recorded and at least one row was read.
                validateDoPostValidation = True 'Pass all validation
            End If

            'Set Fit Size
            wsResult.UsedRange.EntireColumn.AutoFit()

        Catch ex As Exception
            ' Any exception, including a RowEnd that will not convert to Integer or a repeated
            ' formula key, shows a message and returns False.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            validateDoPostValidation = False 'Fail validation
        End Try

        Return validateDoPostValidation

    End Function

    ''' <summary>
    ''' Formats a date as two-digit day, two-digit month and full year with slashes; day 7 of month
    ''' 9 gives 07/09 followed by the year.
    ''' </summary>
    Private Function GetDateString(ByVal d As Date) As String
        Return d.Day.ToString.PadLeft(2, "0") & "/" & d.Month.ToString.PadLeft(2, "0") & "/" & d.Year
    End Function

    ''' <summary>
    ''' Walks the workbook's sheets in order and returns the first one whose name is equal, or
    ''' Nothing when none matches.
    ''' </summary>
    Public Function SearchSheet(ByVal sheetName As String, ByVal workBook As Microsoft.Office.Interop.Excel.Workbook) As Microsoft.Office.Interop.Excel.Worksheet
        Dim worksheetSearch As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        For Each sheet As Microsoft.Office.Interop.Excel.Worksheet In workBook.Sheets
            If sheet.Name = sheetName Then
                worksheetSearch = sheet
                Exit For
            End If
        Next
        Return worksheetSearch
    End Function

    ''' <summary>
    ''' Shows the working folder path in the shared debug form.
    ''' </summary>
    Private Sub btnDebug_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)
        frmDebug.txtDisplay.Text = "WorkingDirectory: " & workingDirectory
        frmDebug.ShowDialog()

    End Sub

    ''' <summary>
    ''' The service's CheckVersion is called with the local version from app settings; an empty
    ''' reply leads to downloading templates, and any other reply leads to a prompt to install the
    ''' latest add-in.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnUpdate.Click
        Globals.ThisAddIn.Application.Cursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait
        Try
            Dim strVersion As String = ConfigurationManager.AppSettings("ExcelAddinVersion").Trim()
            Dim webClient As New ExcelAddIn2007.DataSubmissionService.DataSubmissionServiceClient
            If webClient.CheckVersion(strVersion) = "" Then
                DownloadTemplate()
                'Message Finish
                Dim msg As String = ConfigLoader.GetConfigurationValue("MSG_DOWNLOAD_TPL_SUCCESS", "ดาวน์โหลดเงื่อนไขการตรวจสอบรายงานเรียบร้อย")
                MsgBox(msg, MsgBoxStyle.Information)
            Else
                'Message Finish
                Dim msg As String = ConfigLoader.GetConfigurationValue("APP_VRSN_NOT_UPDATE", "กรุณาติดตั้งโปรแกรม Excel Addin Version ล่าสุด " & ConfigurationManager.AppSettings("ExcelAddinVersion").Trim())
                MsgBox(msg, MsgBoxStyle.Information)
            End If
            ' Not reached when CheckVersion or DownloadTemplate throws, since the catch leaves the
            ' Sub.
            webClient.Close()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Exit Sub
        Finally
            Globals.ThisAddIn.Application.Cursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' Downloads the three fixed XML files from a base URL held in resources, then reads the newly
    ''' saved TEMPLATE.XML and downloads each file named by a DOCUMENT element's FILE_NAME
    ''' attribute. Every file overwrites the copy in the working folder, and any download failure
    ''' throws to the caller.
    ''' </summary>
    Private Sub DownloadTemplate()
        Dim templateURL As String = My.Resources.DownloadTemplateURL
        Dim fileCONFIG As String = "CONFIG.XML"
        Dim fileVLDTEMPLATE As String = "CALTARIX_VALIDATION_RULES.XML"
        Dim fileTEMPLATE As String = "TEMPLATE.XML"
        Dim DownloadURL As String = Nothing
        Dim savefilePath As String = Nothing
        Dim fileName As String = Nothing

        ' File names are appended straight to the base URL, so the resource value has to end where
        ' a file name can follow.
        DownloadURL = templateURL & fileCONFIG
        savefilePath = Path.Combine(workingDirectory, fileCONFIG)
        Dim wclient As New WebClient
        wclient.DownloadFile(DownloadURL, savefilePath)

        DownloadURL = templateURL & fileVLDTEMPLATE
        savefilePath = Path.Combine(workingDirectory, fileVLDTEMPLATE)
        wclient.DownloadFile(DownloadURL, savefilePath)

        DownloadURL = templateURL & fileTEMPLATE
        savefilePath = Path.Combine(workingDirectory, fileTEMPLATE)
        wclient.DownloadFile(DownloadURL, savefilePath)

        'Open Template and read it contents
        Using xmlReader As XmlReader = XmlReader.Create(savefilePath)
            While xmlReader.Read()
                If xmlReader.Name = "DOCUMENT" Then
                    ' Reading by attribute name gives Nothing for an element without FILE_NAME,
                    ' and also for a DOCUMENT end tag, so those are skipped.
                    fileName = xmlReader("FILE_NAME")
                    If Not fileName Is Nothing Then
                        ' The full path resolves any relative parts, such as "..", before the
                        ' folder check.
                        savefilePath = Path.GetFullPath(Path.Combine(workingDirectory, fileName))
                        ' Names that resolve outside the working folder are not downloaded.
                        If IsInsideWorkingDirectory(savefilePath) Then
                            DownloadURL = templateURL & fileName
                            wclient.DownloadFile(DownloadURL, savefilePath)
                        End If
                    End If
                End If
            End While
        End Using
    End Sub

    ''' <summary>
    ''' A separator is added after the base path, so a sibling folder whose name only starts with
    ''' the same text does not count as inside; for example, CPDDAXMLTemplateX fails the check.
    ''' Comparison ignores case.
    ''' </summary>
    Private Function IsInsideWorkingDirectory(ByVal fullPath As String) As Boolean
        Dim baseDir As String = Path.GetFullPath(workingDirectory).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Return fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Opens the working folder through the shell.
    ''' </summary>
    Private Sub btnOpenTemplate_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)
        Process.Start(workingDirectory)
    End Sub

    ''' <summary>
    ''' Checks the version first and does nothing more if the service replies with any text.
    ''' Otherwise it requires a saved workbook on disk, asks for template, period and credentials,
    ''' runs Validate, and then saves and submits.
    ''' </summary>
    Private Sub btnSubmit_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnSubmit.Click

        Dim strVersion As String = ConfigurationManager.AppSettings("ExcelAddinVersion").Trim()
        Dim webClient As New ExcelAddIn2007.DataSubmissionService.DataSubmissionServiceClient
        ' CheckVersion is called a second time for the message text, so the message shows whatever
        ' the service returns on that call.
        If webClient.CheckVersion(strVersion) <> "" Then
            'Message Finish
            Dim msg As String = ConfigLoader.GetConfigurationValue("APP_VRSN_NOT_UPDATE", "กรุณาติดตั้งโปรแกรม Excel Addin Version ล่าสุด " & webClient.CheckVersion(strVersion))
            MsgBox(msg, MsgBoxStyle.Information)
        Else
            Globals.ThisAddIn.Application.Cursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait
            Try

                ' Requires no unsaved changes and a file at FullName; a workbook that was never
                ' saved has no such file and is refused.
                If Globals.ThisAddIn.Application.ActiveWorkbook.Saved = True And System.IO.File.Exists(Globals.ThisAddIn.Application.ActiveWorkbook.FullName) = True Then

                    Dim frmSelectTemplate As New SelectTemplateForm
                    frmSelectTemplate.ValidationMode = ValidationMode.Submit
                    If frmSelectTemplate.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Dim templateItem As TemplateItem = CType(frmSelectTemplate.cboTemplateList.SelectedItem, TemplateItem)
                        Dim TemplateName As String = templateItem.TemplateName
                        Dim dsCode As String = templateItem.DSCode
                        Dim msrPeriod As Date = frmSelectTemplate.dtpPeriod.Value
                        Dim UserName As String = frmSelectTemplate.txbUserName.Text
                        Dim Password As String = frmSelectTemplate.txbPassword.Text

                        ' The password typed in the form is passed through CryptorEngine before
                        ' use; only the result is sent by SubmitFile.
                        Dim encryptedPassword As String = New EncryptDecrypt.CryptorEngine().Encrypt(Password, True)

                        ' Validate writes the result sheet into this workbook, and the Save that
                        ' follows stores that sheet in the file that is then submitted.
                        If Validate(templateItem, msrPeriod) Then
                            'save workbook
                            Globals.ThisAddIn.Application.ActiveWorkbook.Save()
                            Dim filePath As String = Globals.ThisAddIn.Application.ActiveWorkbook.FullName
                            If IsDummySubmit() = True Then
                                DummySubmit(TemplateName, msrPeriod, filePath)
                            Else
                                SubmitFile(TemplateName, dsCode, msrPeriod, filePath, UserName, encryptedPassword)
                            End If


                        Else
                            MsgBox(ConfigLoader.GetConfigurationValue("MSG_COULD_NOT_SUBMIT_FAIL_VLD", "ไม่สามารถส่งข้อมูลที่ไม่ผ่านการตรวจสอบความถูกต้องเบื้องต้นได้"), MsgBoxStyle.Critical)
                        End If
                    End If

                Else

                    MsgBox(ConfigLoader.GetConfigurationValue("MSG_WB_IS_DIRTY", "กรุณาบันทึกไฟล์ก่อนทำการส่งข้อมูล"), MsgBoxStyle.Critical)
                End If

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            Finally
                Globals.ThisAddIn.Application.Cursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
            End Try
        End If
        ' Closed on both branches; not reached if creating the client or calling CheckVersion
        ' throws.
        webClient.Close()



    End Sub

    ''' <summary>
    ''' True only when the configured value equals Boolean.TrueString in any letter case; any other
    ''' value, or no value, means a real submission.
    ''' </summary>
    Private Function IsDummySubmit() As Boolean
        If LCase(ConfigLoader.GetConfigurationValue("CONFG_DUMMY_SUBMIT")) = LCase(Boolean.TrueString) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shows the same progress dialog and success text as SubmitFile but sends nothing; the
    ''' reference number is a local random value.
    ''' </summary>
    Private Sub DummySubmit(ByVal reportName As String, ByVal period As Date, ByVal filePath As String)
        Dim uploadDlg As New UploadSplash
        uploadDlg.pgbUpload.Value = 0
        uploadDlg.Show() 'Show Upload Progress Dialog Box
        uploadDlg.pgbUpload.Value = 30

        'Generate Reference Number
        Dim rnd As New Random
        ' Random.Next excludes its upper bound, so the number falls from 10000 to 99998.
        Dim strRefNo = rnd.Next(10000, 99999).ToString()

        uploadDlg.pgbUpload.Value = 100

        Dim strMsg As String = ConfigLoader.GetConfigurationValue("MSG_SUBMIT_SUCCESS", "ส่งข้อมูลสำเร็จ ") & vbNewLine
        strMsg &= ConfigLoader.GetConfigurationValue("MSG_SUBMIT_SUCCESS_FILE", "ไฟล์: ") & filePath & vbNewLine
        strMsg &= ConfigLoader.GetConfigurationValue("MSG_SUBMIT_SUCCESS_REF", "เลขที่อ้างอิงการส่งข้อมูล: ") & strRefNo & vbNewLine
        uploadDlg.txtMessage.Text = strMsg
        uploadDlg.btnOk.Enabled = True
        uploadDlg.btnOk.Focus()

    End Sub

    ''' <summary>
    ''' Password receives the value already passed through CryptorEngine in btnSubmit_Click. The
    ''' dialog's OK button is enabled only in the Finally block, whatever the outcome.
    ''' </summary>
    Private Sub SubmitFile(ByVal reportName As String, ByVal dsCode As String, ByVal period As Date, ByVal filePath As String, ByVal UserName As String, ByVal Password As String)

        Dim FullPath_TMPFile As String = ""
        Dim message As String = ""

        Dim uploadDlg As New UploadSplash
        uploadDlg.pgbUpload.Value = 0
        uploadDlg.Show() 'Show Upload Progress Dialog Box

        Try

            ' Copy file to temp and remove readonly off
            Dim refNO = Guid.NewGuid()

            ' The temporary copy takes a new GUID as its name and keeps the source's extension, so
            ' concurrent or repeated submissions never share a file name.
            FullPath_TMPFile = System.IO.Path.Combine(workingDirectory, refNO.ToString() & System.IO.Path.GetExtension(filePath))

            ' If File Temp is availble remove and copy new
            If System.IO.File.Exists(FullPath_TMPFile) = True Then
                System.IO.File.Delete(FullPath_TMPFile)
            End If

            ' CopyExcelFile closes the active workbook, copies the file to the temporary path and
            ' reopens the source, so the upload reads a copy of the saved file, not the open
            ' workbook.
            CopyExcelFile(filePath, FullPath_TMPFile)

            uploadDlg.pgbUpload.Value = 30

            Dim fileName As String = System.IO.Path.GetFileName(filePath)
            Dim webClient As New ExcelAddIn2007.DataSubmissionService.DataSubmissionServiceClient
            Using stream As System.IO.FileStream = System.IO.File.OpenRead(FullPath_TMPFile)
                ' The whole file is buffered in memory before the call; the length is also sent to
                ' the service as the byte total.
                Dim bytesTotal As Integer = CInt(stream.Length)
                Dim bytesRemaining As Integer = bytesTotal
                Using memStream As New System.IO.MemoryStream
                    Dim buffer(65000) As Byte
                    Dim count As Integer = 1
                    ' Each pass reads up to the smaller of the file length and the 65001-byte
                    ' buffer until all bytes are read or Read returns 0; a 150000-byte file takes
                    ' passes of 65001, 65001 and 19998.
                    While (bytesRemaining > 0 AndAlso count > 0)
                        count = stream.Read(buffer, 0, CInt(Math.Min(stream.Length, buffer.Length)))
                        memStream.Write(buffer, 0, count)
                        bytesRemaining -= count
                    End While
                    ' Rewound so the service call reads the stream from its first byte.
                    memStream.Position = 0

                    uploadDlg.pgbUpload.Value = 50
                    Dim strVersion As String = ConfigurationManager.AppSettings("ExcelAddinVersion").Trim()
                    ' The service's reply is shown to the user as the submission reference number.
                    message = webClient.SubmitData(strVersion, dsCode, fileName, bytesTotal, Password, period, reportName, UserName, memStream)
                    uploadDlg.pgbUpload.Value = 100
                End Using
                stream.Close()
            End Using
            webClient.Close()

            Dim strMsg As String = ConfigLoader.GetConfigurationValue("MSG_SUBMIT_SUCCESS", "ส่งข้อมูลสำเร็จ ") & vbNewLine
            strMsg &= ConfigLoader.GetConfigurationValue("MSG_SUBMIT_SUCCESS_FILE", "ไฟล์: ") & filePath & vbNewLine
            strMsg &= ConfigLoader.GetConfigurationValue("MSG_SUBMIT_SUCCESS_REF", "เลขที่อ้างอิงการส่งข้อมูล: ") & message & vbNewLine
            uploadDlg.txtMessage.Text = strMsg

        Catch ex As Exception
            ' Failure text and the exception message are shown in the same upload dialog instead
            ' of a message box.
            Dim strMsg As String = "ส่งข้อมูลไม่สำเร็จ " & vbNewLine
            strMsg &= "รายละเอียดข้อผิดพลาด: " & ex.Message & vbNewLine
            uploadDlg.txtMessage.Text = strMsg

        Finally
            uploadDlg.btnOk.Enabled = True
            uploadDlg.btnOk.Focus()

            ' Removes the temporary copy on every path; errors are ignored, including when the
            ' path is still empty because the failure came before it was set.
            Try
                System.IO.File.Delete(FullPath_TMPFile)
            Catch ex As Exception
            End Try
        End Try

    End Sub

    'Sub copy excel file to tmp.xlsx befor submitting data
    Private Sub CopyExcelFile(ByVal source As String, ByVal dest As String)
        'Close Current Workbook
        Globals.ThisAddIn.Application.ActiveWorkbook.Close()

        'Copy Template file
        System.IO.File.Copy(source, dest)

        'Open current workbook
        Globals.ThisAddIn.Application.Workbooks.Open(source)

    End Sub



    ''' <summary>
    ''' Evaluates a fixed AVERAGE formula on the active sheet and shows the result.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)
        Dim ws = Globals.ThisAddIn.Application.ActiveWorkbook.ActiveSheet
        Dim eva = ws.Evaluate("AVERAGE(A2:A5)")
        MsgBox(eva)
    End Sub

    ''' <summary>
    ''' Shows how cell A1 would be turned into text: a date gets the same dd/MM/yyyy format as
    ''' GetDateString, and any other value is shown as it is.
    ''' </summary>
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)

        Dim ws As Microsoft.Office.Interop.Excel.Worksheet = Globals.ThisAddIn.Application.ActiveWorkbook.ActiveSheet
        Dim vl As Object = ws.Range("A1").Value
        If TypeOf vl Is Date Then
            Dim msrPeriod As Date = CType(vl, Date)
            Dim str As String = "Date: " & vl & " convert to " & msrPeriod.Day.ToString.PadLeft(2, "0") & "/" & msrPeriod.Month.ToString.PadLeft(2, "0") & "/" & msrPeriod.Year
            MsgBox(str)
        Else
            MsgBox("Other Type: " & vl)
        End If

    End Sub

End Class
