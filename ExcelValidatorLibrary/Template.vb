''' <summary>
''' Data classes for one loaded template, filled by Validator.LoadValidationTemplate from the
''' template XML. They hold header items at fixed cells, and a structure of data rows with
''' per-column rule names plus single cells checked against evaluated formula values. Each failed
''' check becomes a ValidationResult.
''' </summary>
Public Class Template
    Public Property Header As HeaderSection
    Public Property [Structure] As StructureSection
End Class

Public Class HeaderSection
    Public Property Items As New List(Of Header)
End Class

Public Class Header
    Public Property ItemName As String
    Public Property Position As Position
    ''' <summary>
    ''' Rule names, trimmed and without empty entries, that Validator looks up in the rules file;
    ''' names it does not find there are skipped.
    ''' </summary>
    Public Property ValidationRules As New List(Of String)
End Class

Public Class Position
    Private _cell As String

    ''' <summary>
    ''' Setting the cell, for example "B2", also sets Column ("B") and Row (2).
    ''' </summary>
    Public Property Cell As String
        Get
            Return _cell
        End Get
        Set(ByVal value As String)
            _cell = value
            Column = New String(value.TakeWhile(Function(c) Char.IsLetter(c)).ToArray()).ToUpper()
            ' Row is what follows the letters: "ab12" gives Column "AB" and Row 12, while "B"
            ' alone makes CInt("") throw after _cell and Column have already changed.
            Row = CInt(value.Substring(Column.Length))
        End Set
    End Property

    Public Property Row As Integer
    Public Property Column As String
End Class

Public Class StructureSection
    Public Property RowStart As Integer
    ''' <summary>"*" for the last used row, or a row number.</summary>
    Public Property RowEnd As String
    Public Property StartColumn As String
    Public Property EndColumn As String
    Public Property Items As New List(Of StructureItem)
    Public Property CellValidation As New List(Of CellValidation)
End Class

Public Class StructureItem
    Public Property Column As String
    Public Property Name As String
    Public Property ValidationRules As New List(Of String)
End Class

Public Class CellValidation
    Public Property Column As String
    Public Property Row As Integer
    Public Property Name As String
    Public Property FormularValidateRules As New List(Of FormulaRule)
End Class

Public Class FormulaRule
    Public Property Formula As String
End Class

Public Class ValidationResult
    Public Property Row As Integer
    Public Property Col As String
    Public Property ItemName As String
    Public Property ErrorMessage As String
End Class
