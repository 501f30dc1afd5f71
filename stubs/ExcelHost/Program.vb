' Stand-in for Excel with the Office add-in runtime: it opens the workbook named on its command
' line in the Excel stand-in, starts the add-in as Office does (ThisAddIn, its ribbons, each
' ribbon's Load) and shows one window with the ribbon tab's buttons, Excel's Save command and the
' active sheet's cells. The add-in's app.config is this program's configuration, as Office gives
' an add-in its own config file.
Imports System.Windows.Forms
Imports Microsoft.Office.Tools.Ribbon

Module Program
    Private ReadOnly excel As New Microsoft.Office.Interop.Excel.Application
    Private ReadOnly window As New Form With {.Text = "Excel", .ClientSize = New System.Drawing.Size(900, 600)}
    Private ReadOnly cells As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
    Private ReadOnly status As New Label With {.Dock = DockStyle.Bottom, .Height = 24}

    <STAThread>
    Sub Main(ByVal args As String())
        If args.Length <> 1 Then
            Console.Error.WriteLine("usage: ExcelHost.exe <workbook.xlsx>")
            Environment.Exit(2)
        End If
        excel.Workbooks.Open(args(0))
        Dim addIn As New ExcelAddIn2007.ThisAddIn(excel)

        Dim ribbonBar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 96}
        Dim save As New Button With {.Text = "Save", .Size = New System.Drawing.Size(80, 80)}
        AddHandler save.Click, Sub()
                                   excel.ActiveWorkbook.Save()
                                   ShowSheet()
                               End Sub
        ribbonBar.Controls.Add(save)
        For Each ribbon As RibbonBase In addIn.CreateRibbonObjects()
            ribbon.PerformLoad()
            For Each tab As RibbonTab In ribbon.Tabs
                For Each group As RibbonGroup In tab.Groups
                    ribbonBar.Controls.Add(New Label With {.Text = tab.Label & vbNewLine & group.Label, .AutoSize = True})
                    For Each button As RibbonButton In group.Items.OfType(Of RibbonButton)()
                        Dim control As New Button With {.Text = button.Label, .Image = If(button.ShowImage, button.Image, Nothing), .TextImageRelation = TextImageRelation.ImageAboveText, .Size = New System.Drawing.Size(160, 80)}
                        AddHandler control.Click, Sub()
                                                      button.PerformClick()
                                                      ShowSheet()
                                                  End Sub
                        ribbonBar.Controls.Add(control)
                    Next
                Next
            Next
        Next

        window.Controls.AddRange({cells, ribbonBar, status})
        ShowSheet()
        Application.Run(window)
    End Sub

    ''' <summary>Shows the active sheet's cells from A1 to the end of its used range.</summary>
    Private Sub ShowSheet()
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = excel.ActiveWorkbook
        If wb Is Nothing Then Exit Sub
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = wb.ActiveSheet
        Dim used As Microsoft.Office.Interop.Excel.Range = sheet.UsedRange
        Dim lastRow As Integer = used.Row + used.Rows.Count - 1
        Dim lastColumn As Integer = used.Column + used.Columns.Count - 1
        cells.Rows.Clear()
        cells.ColumnCount = lastColumn
        For c As Integer = 1 To lastColumn
            cells.Columns(c - 1).HeaderText = ColumnName(c)
        Next
        For r As Integer = 1 To lastRow
            Dim values(lastColumn - 1) As Object
            For c As Integer = 1 To lastColumn
                values(c - 1) = sheet.Cells(r, c).Value
            Next
            cells.Rows(cells.Rows.Add(values)).HeaderCell.Value = r.ToString()
        Next
        status.Text = wb.FullName & "  [" & sheet.Name & "]" & If(wb.Saved, "", "  (not saved)")
    End Sub

    Private Function ColumnName(ByVal column As Integer) As String
        Dim name As String = ""
        While column > 0
            name = ChrW(AscW("A"c) + (column - 1) Mod 26) & name
            column = (column - 1) \ 26
        End While
        Return name
    End Function
End Module
