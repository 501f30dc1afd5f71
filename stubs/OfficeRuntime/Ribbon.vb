' Stand-in for the Office add-in runtime's ribbon classes (Microsoft.Office.Tools.Ribbon,
' Microsoft.Office.Core.RibbonControlSize, Microsoft.Office.Tools.Excel.ApplicationFactory).
' It holds only what the add-in calls, plus PerformLoad and PerformClick: the one way a host
' raises a ribbon's Load and a button's Click.
Namespace Microsoft.Office.Core
    Public Enum RibbonControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum
End Namespace

Namespace Microsoft.Office.Tools.Excel
    Public Class ApplicationFactory
        Public Function GetRibbonFactory() As Microsoft.Office.Tools.Ribbon.RibbonFactory
            Return New Microsoft.Office.Tools.Ribbon.RibbonFactory
        End Function
    End Class
End Namespace

Namespace Microsoft.Office.Tools.Ribbon
    Public Enum RibbonControlIdType
        Custom = 0
        Office = 1
    End Enum

    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType
    End Class

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonFactory
        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab
        End Function
        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup
        End Function
        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton
        End Function
    End Class

    Public MustInherit Class RibbonBase
        Inherits System.ComponentModel.Component

        Public Event Load(ByVal sender As Object, ByVal e As RibbonUIEventArgs)

        Protected Sub New(ByVal factory As RibbonFactory)
            Me.Factory = factory
        End Sub

        Public ReadOnly Property Factory As RibbonFactory
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Property Name As String
        Public Property RibbonType As String

        Public Sub PerformLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs)
        End Sub
    End Class

    Public MustInherit Class RibbonCollectionBase
        Private ReadOnly ribbons As List(Of RibbonBase)

        Protected Sub New(ByVal ribbons As IEnumerable(Of RibbonBase))
            Me.ribbons = ribbons.ToList()
        End Sub

        Protected Function GetRibbon(Of T As RibbonBase)() As T
            Return ribbons.OfType(Of T)().FirstOrDefault()
        End Function
    End Class

    ''' <summary>What tabs, groups and controls share: their names, label and layout calls.</summary>
    Public MustInherit Class RibbonComponent
        Public Property Name As String
        Public Property Label As String

        ''' <summary>
        ''' These three layout calls do nothing here, while in the Office runtime they suspend and
        ''' resume the component's layout.
        ''' </summary>
        Public Sub SuspendLayout()
        End Sub
        Public Sub ResumeLayout(ByVal performLayout As Boolean)
        End Sub
        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent
        Public ReadOnly Property ControlId As New RibbonControlId
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent
        Public ReadOnly Property Items As New List(Of RibbonComponent)
    End Class

    Public Class RibbonButton
        Inherits RibbonComponent

        Public Event Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs)

        Public Property ControlSize As Microsoft.Office.Core.RibbonControlSize
        Public Property Image As System.Drawing.Image
        Public Property ShowImage As Boolean
        Public Property OfficeImageId As String

        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs)
        End Sub
    End Class
End Namespace
