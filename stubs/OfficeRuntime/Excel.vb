' Stand-in for Excel's object model (Microsoft.Office.Interop.Excel): only the members that the
' add-in and the host stand-in call. Workbooks are real .xlsx files; ClosedXML does the work.
' Values come back as Excel gives them: Date, Double, String, Boolean, or Nothing when empty.
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel
    Public Enum XlMousePointer
        xlDefault = -4143
        xlWait = 2
    End Enum

    Public Class Application
        ''' <summary>
        ''' Setting Cursor only stores the value here; in Excel it also changes the mouse pointer.
        ''' </summary>
        Public Property Cursor As XlMousePointer = XlMousePointer.xlDefault
        Public ReadOnly Property Workbooks As New Workbooks(Me)
        Public Property ActiveWorkbook As Workbook
    End Class

    Public Class Workbooks
        Private ReadOnly application As Application
        Private ReadOnly opened As New List(Of Workbook)

        Friend Sub New(ByVal application As Application)
            Me.application = application
        End Sub

        Public Function Open(ByVal filename As String) As Workbook
            Dim wb As New Workbook(Me, New XLWorkbook(filename), System.IO.Path.GetFullPath(filename))
            opened.Add(wb)
            application.ActiveWorkbook = wb
            Return wb
        End Function

        Friend Sub Remove(ByVal wb As Workbook)
            opened.Remove(wb)
            application.ActiveWorkbook = opened.LastOrDefault()
        End Sub
    End Class

    Public Class Workbook
        Private ReadOnly owner As Workbooks
        Friend ReadOnly Book As XLWorkbook
        Friend Active As IXLWorksheet

        Friend Sub New(ByVal owner As Workbooks, ByVal book As XLWorkbook, ByVal fullName As String)
            Me.owner = owner
            Me.Book = book
            Me.FullName = fullName
            Active = If(book.Worksheets.FirstOrDefault(Function(s) s.TabActive), book.Worksheet(1))
            Saved = True
        End Sub

        Public ReadOnly Property FullName As String
        Public Property Saved As Boolean
        Public ReadOnly Property Sheets As New Sheets(Me)

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return New Worksheet(Me, Active)
            End Get
        End Property

        Public Sub Save()
            Book.Save()
            Saved = True
        End Sub

        Public Sub Close()
            ' Closes without asking to save, even when Saved is False, where Excel would prompt;
            ' unsaved changes are dropped.
            Book.Dispose()
            owner.Remove(Me)
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly wb As Workbook

        Friend Sub New(ByVal wb As Workbook)
            Me.wb = wb
        End Sub

        ''' <summary>Adds a sheet before Before, after After, or else before the active sheet.</summary>
        Public Function Add(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing) As Object
            Dim position As Integer
            If After IsNot Nothing Then
                position = CType(After, Worksheet).Sheet.Position + 1
            Else
                position = If(CType(Before, Worksheet), wb.ActiveSheet).Sheet.Position
            End If
            Dim n As Integer = wb.Book.Worksheets.Count + 1
            While wb.Book.Worksheets.Contains("Sheet" & n)
                n += 1
            End While
            wb.Saved = False
            Dim ws As New Worksheet(wb, wb.Book.Worksheets.Add("Sheet" & n, position))
            ws.Activate()
            Return ws
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return wb.Book.Worksheets.Select(Function(s) New Worksheet(wb, s)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Private ReadOnly wb As Workbook
        Friend ReadOnly Sheet As IXLWorksheet

        Friend Sub New(ByVal wb As Workbook, ByVal sheet As IXLWorksheet)
            Me.wb = wb
            Me.Sheet = sheet
        End Sub

        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(ByVal value As String)
                Sheet.Name = value
                wb.Saved = False
            End Set
        End Property

        Public ReadOnly Property Range(ByVal address As String) As Range
            Get
                Return New Range(wb, Sheet.Range(address))
            End Get
        End Property

        Public ReadOnly Property Cells(ByVal row As Integer, ByVal column As Integer) As Range
            Get
                Return New Range(wb, Sheet.Cell(row, column).AsRange())
            End Get
        End Property

        ''' <summary>From the first used cell to the last; A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Return New Range(wb, If(Sheet.RangeUsed(), Sheet.Range("A1")))
            End Get
        End Property

        Public Function Evaluate(ByVal formula As String) As Object
            Return Global.Microsoft.Office.Interop.Excel.Range.ToObject(Sheet.Evaluate(formula))
        End Function

        Public Sub Activate()
            wb.Active = Sheet
        End Sub
    End Class

    Public Class Range
        Private ReadOnly wb As Workbook
        Private ReadOnly cells As IXLRange

        Friend Sub New(ByVal wb As Workbook, ByVal cells As IXLRange)
            Me.wb = wb
            Me.cells = cells
        End Sub

        ''' <summary>The first cell's value; setting it sets every cell of the range.</summary>
        Public Property Value As Object
            Get
                ' Returns only the first cell even for a larger range, where Excel gives a
                ' two-dimensional array.
                Return ToObject(cells.FirstCell().Value)
            End Get
            Set(ByVal value As Object)
                cells.Value = XLCellValue.FromObject(value)
                wb.Saved = False
            End Set
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return cells.RangeAddress.FirstAddress.RowNumber
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return cells.RangeAddress.FirstAddress.ColumnNumber
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                ' Rows here is only the range's first column, so its Count is the row count,
                ' whereas Excel's Rows covers every cell.
                Return New Range(wb, cells.Column(1).AsRange())
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(wb, cells.Row(1).AsRange())
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                ' Spans only the range's own first row, not whole sheet columns as in Excel.
                Return Columns
            End Get
        End Property

        ''' <summary>The number of cells: of Rows, one a row; of Columns, one a column.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Return cells.RowCount() * cells.ColumnCount()
            End Get
        End Property

        Public Sub Clear()
            cells.Clear()
            wb.Saved = False
        End Sub

        Public Sub AutoFit()
            cells.Worksheet.Columns(Column, Column + cells.ColumnCount() - 1).AdjustToContents()
        End Sub

        Friend Shared Function ToObject(ByVal v As XLCellValue) As Object
            Select Case v.Type
                Case XLDataType.Blank : Return Nothing
                Case XLDataType.Boolean : Return v.GetBoolean()
                Case XLDataType.Number : Return v.GetNumber()
                Case XLDataType.DateTime : Return v.GetDateTime()
                Case XLDataType.TimeSpan : Return v.GetTimeSpan().TotalDays
                ' Error cells come back as text here; Excel gives them as Integer error codes.
                Case Else : Return v.ToString()
            End Select
        End Function
    End Class
End Namespace
