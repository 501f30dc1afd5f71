''' <summary>
''' Checks sheet values against a template's rules and collects one ValidationResult per failed
''' check. Numbers are parsed with the current culture, the same culture that turns Excel values
''' into text in the caller.
''' </summary>
Public Class Validator
    ' Rule NAME to rule element (TYPE, MESSAGE) from CALTARIX_VALIDATION_RULES.XML.
    Private ruleSet As New Dictionary(Of String, XElement)
    ' Cell key such as "B10" to the evaluated formula result.
    Private formulaValues As New Hashtable

    Public Property Template As Template
    Public Property ValidationErrorResult As New List(Of ValidationResult)

    ''' <summary>
    ''' Loads the template file and the rules from the template folder and starts an empty result
    ''' list. The period is not used by any rule.
    ''' </summary>
    Public Sub LoadValidationTemplate(ByVal templateName As String, ByVal period As Date, ByVal fileName As String)
        Dim root As XElement = XDocument.Load(TemplateFolder.FilePath(fileName)).Root

        Template = New Template With {.Header = New HeaderSection, .Structure = New StructureSection}
        If root.Element("HEADER") IsNot Nothing Then
            For Each e As XElement In root.Element("HEADER").Elements("ITEM")
                Template.Header.Items.Add(New Header With {.ItemName = CStr(e.Attribute("NAME")), .Position = New Position With {.Cell = CStr(e.Attribute("CELL"))}, .ValidationRules = SplitRules(e)})
            Next
        End If

        Dim st As XElement = root.Element("STRUCTURE")
        If st IsNot Nothing Then
            Template.Structure.RowStart = CInt(st.Attribute("ROW_START"))
            Template.Structure.RowEnd = CStr(st.Attribute("ROW_END"))
            Template.Structure.StartColumn = CStr(st.Attribute("START_COLUMN"))
            Template.Structure.EndColumn = CStr(st.Attribute("END_COLUMN"))
            For Each e As XElement In st.Elements("ITEM")
                Template.Structure.Items.Add(New StructureItem With {.Column = CStr(e.Attribute("COLUMN")), .Name = CStr(e.Attribute("NAME")), .ValidationRules = SplitRules(e)})
            Next
            For Each e As XElement In st.Elements("CELL")
                Dim cell As New CellValidation With {.Column = CStr(e.Attribute("COLUMN")), .Row = CInt(e.Attribute("ROW")), .Name = CStr(e.Attribute("NAME"))}
                cell.FormularValidateRules.Add(New FormulaRule With {.Formula = CStr(e.Attribute("FORMULA"))})
                Template.Structure.CellValidation.Add(cell)
            Next
        End If

        ruleSet = New Dictionary(Of String, XElement)
        For Each e As XElement In XDocument.Load(TemplateFolder.FilePath("CALTARIX_VALIDATION_RULES.XML")).Root.Elements("RULE")
            ruleSet(CStr(e.Attribute("NAME"))) = e
        Next

        formulaValues = New Hashtable
        ValidationErrorResult = New List(Of ValidationResult)
    End Sub

    Public Sub ValidateHeader(ByVal row As Integer, ByVal column As String, ByVal value As String, ByVal itemName As String, ByVal rules As List(Of String))
        CheckRules(row, column, value, itemName, rules)
    End Sub

    ''' <summary>
    ''' values(i) belongs to Template.Structure.Items(i).
    ''' </summary>
    Public Sub ValidateRow(ByVal row As Integer, ByVal values() As String)
        Dim items As List(Of StructureItem) = Template.Structure.Items
        For i As Integer = 0 To items.Count - 1
            CheckRules(row, items(i).Column, values(i), items(i).Name, items(i).ValidationRules)
        Next
    End Sub

    Public Sub InitialFormulaEvaluateValue(ByVal values As Hashtable)
        formulaValues = values
    End Sub

    ''' <summary>
    ''' Compares the cell with its evaluated formula value, if there is one: as numbers within
    ''' 0.005 when both parse, otherwise as text.
    ''' </summary>
    Public Sub ValidateCell(ByVal row As Integer, ByVal column As String, ByVal value As String, ByVal name As String)
        Dim key As String = column & row
        If Not formulaValues.ContainsKey(key) Then Exit Sub
        Dim expected As String = CStr(formulaValues(key))
        Dim a, b As Double
        Dim same As Boolean
        If Double.TryParse(value, a) AndAlso Double.TryParse(expected, b) Then
            same = Math.Abs(a - b) < 0.005
        Else
            same = (value = expected)
        End If
        If Not same Then AddResult(row, column, name, "ค่าไม่ตรงกับค่าที่คำนวณได้ (ค่าที่ถูกต้อง: " & expected & ")")
    End Sub

    ' Rule names missing from the rules file are ignored.
    Private Sub CheckRules(ByVal row As Integer, ByVal column As String, ByVal value As String, ByVal itemName As String, ByVal ruleNames As List(Of String))
        For Each ruleName As String In ruleNames
            If Not ruleSet.ContainsKey(ruleName) Then Continue For
            Dim rule As XElement = ruleSet(ruleName)
            If Not Passes(CStr(rule.Attribute("TYPE")), value) Then AddResult(row, column, itemName, CStr(rule.Attribute("MESSAGE")))
        Next
    End Sub

    Private Shared Function Passes(ByVal ruleType As String, ByVal value As String) As Boolean
        Dim empty As Boolean = String.IsNullOrWhiteSpace(value)
        Select Case ruleType
            Case "REQUIRED"
                Return Not empty
            Case "NUMBER"
                Dim d As Double
                Return empty OrElse Double.TryParse(value, d)
            Case "DATE"
                Dim dt As Date
                Return empty OrElse Date.TryParseExact(value, "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, dt)
            Case Else
                Return True
        End Select
    End Function

    Private Sub AddResult(ByVal row As Integer, ByVal column As String, ByVal itemName As String, ByVal message As String)
        ValidationErrorResult.Add(New ValidationResult With {.Row = row, .Col = column, .ItemName = itemName, .ErrorMessage = message})
    End Sub

    Private Shared Function SplitRules(ByVal e As XElement) As List(Of String)
        Return If(CStr(e.Attribute("RULES")), "").Split(","c).Select(Function(s) s.Trim()).Where(Function(s) s <> "").ToList()
    End Function
End Class
