Imports ClosedXML.Excel
Imports Microsoft.Office.Tools.Ribbon

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the add-in as the host stand-in does and answers its dialogs as a user would.
''' </summary>
Friend Module AddInHost
    Friend ReadOnly TemplateFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CPDDAXMLTemplate")
    Friend ReadOnly Period As New Date(2026, 12, 31)
    Friend Const FirstReport As String = "แบบรายงาน 1 รายละเอียดเงินลงทุนในหลักทรัพย์"
    Private runningService As DataSubmissionServer.Server
    Private serviceVersion As String

    ''' <summary>A workbook with one sheet: the period in B2 and the rows from A5 on.</summary>
    Friend Function NewWorkbook(ByVal sheetName As String, ByVal sheetPeriod As Object, ParamArray rows As Object()()) As String
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        Using wb As New XLWorkbook
            Dim ws As IXLWorksheet = wb.Worksheets.Add(sheetName)
            ws.Cell("B2").Value = XLCellValue.FromObject(sheetPeriod)
            For r As Integer = 0 To rows.Length - 1
                For c As Integer = 0 To rows(r).Length - 1
                    ws.Cell(5 + r, 1 + c).Value = XLCellValue.FromObject(rows(r)(c))
                Next
            Next
            wb.SaveAs(file)
        End Using
        Return file
    End Function

    ''' <summary>Opens the workbook, starts the add-in with a new template folder and raises Load.</summary>
    Friend Function StartAddIn(ByVal workbook As String, ByRef excel As Microsoft.Office.Interop.Excel.Application) As RibbonBase
        If Directory.Exists(TemplateFolder) Then Directory.Delete(TemplateFolder, True)
        excel = New Microsoft.Office.Interop.Excel.Application
        excel.Workbooks.Open(workbook)
        Dim ribbon As RibbonBase = New ThisAddIn(excel).CreateRibbonObjects()(0)
        ribbon.PerformLoad()
        Return ribbon
    End Function

    Friend Function Button(ByVal ribbon As RibbonBase, ByVal label As String) As RibbonButton
        Return ribbon.Tabs(0).Groups(0).Items.OfType(Of RibbonButton)().Single(Function(b) b.Label = label)
    End Function

    ''' <summary>
    ''' Clicks the button. The template dialog is answered once with the report, period and user;
    ''' if it is still open after that, it is cancelled. Each message box is closed and its title
    ''' and text are returned.
    ''' </summary>
    Friend Function Click(ByVal button As RibbonButton, Optional ByVal report As String = FirstReport, Optional ByVal user As String = "user1") As List(Of String)
        Dim messages As New List(Of String)
        Dim answered As New List(Of Form)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If Not form.Visible Then Continue For
                                       If form.GetType().Name = "MessageBoxForm" Then
                                           messages.Add(form.Text & ": " & CStr(form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)))
                                           form.Close()
                                       ElseIf TypeOf form Is SelectTemplateForm AndAlso answered.Contains(form) Then
                                           CType(Find(form, "btnCancel"), Windows.Forms.Button).PerformClick()
                                       ElseIf TypeOf form Is SelectTemplateForm Then
                                           answered.Add(form)
                                           Dim list As ComboBox = Find(form, "cboTemplateList")
                                           list.SelectedIndex = list.FindStringExact(report)
                                           CType(Find(form, "dtpPeriod"), DateTimePicker).Value = Period
                                           Find(form, "txbUserName").Text = user
                                           Find(form, "txbPassword").Text = "secret"
                                           ' Clicked after this tick returns, so that a message box it opens is answered too.
                                           form.BeginInvoke(New Action(AddressOf CType(Find(form, "btnOK"), Windows.Forms.Button).PerformClick))
                                       End If
                                   Next
                               End Sub
        timer.Start()
        button.PerformClick()
        timer.Stop()
        Return messages
    End Function

    Friend Function Find(ByVal form As Form, ByVal name As String) As Control
        Return form.Controls.Find(name, True).Single()
    End Function

    ''' <summary>The text of the open upload dialog, which is then closed.</summary>
    Friend Function UploadMessage() As String
        Dim splash As Form = Application.OpenForms.OfType(Of UploadSplash)().Single()
        Dim text As String = Find(splash, "txtMessage").Text
        splash.Close()
        Return text
    End Function

    ''' <summary>
    ''' Runs the service stand-in at the given current version, serving the templates in
    ''' ServedTemplates.
    ''' </summary>
    Friend Function Service(ByVal version As String) As DataSubmissionServer.Server
        If serviceVersion <> version Then
            If runningService IsNot Nothing Then runningService.Stop()
            runningService = New DataSubmissionServer.Server(version, ServedTemplates, Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()))
            runningService.Start()
            serviceVersion = version
        End If
        Return runningService
    End Function

    Friend ReadOnly ServedTemplates As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
End Module
