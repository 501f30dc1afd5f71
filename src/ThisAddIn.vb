''' <summary>
''' The add-in's start, as Visual Studio's add-in designer would generate it, written plainly: the
''' host creates ThisAddIn with its Application and asks it for its ribbons.
''' </summary>
Public Class ThisAddIn

    Public Sub New(ByVal application As Microsoft.Office.Interop.Excel.Application)
        Me.Application = application
        Globals.ThisAddIn = Me
    End Sub

    Public ReadOnly Property Application As Microsoft.Office.Interop.Excel.Application

    Public Function CreateRibbonObjects() As Microsoft.Office.Tools.Ribbon.RibbonBase()
        Dim ribbons As Microsoft.Office.Tools.Ribbon.RibbonBase() = {New ValidatorRibbon()}
        Globals.Ribbons = New ThisRibbonCollection(ribbons)
        Return ribbons
    End Function
End Class

Friend NotInheritable Class Globals
    Friend Shared Property ThisAddIn As ThisAddIn
    Friend Shared ReadOnly Property Factory As New Microsoft.Office.Tools.Excel.ApplicationFactory
    Friend Shared Property Ribbons As ThisRibbonCollection
End Class

Partial Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    Friend Sub New(ByVal ribbons As IEnumerable(Of Microsoft.Office.Tools.Ribbon.RibbonBase))
        MyBase.New(ribbons)
    End Sub
End Class
