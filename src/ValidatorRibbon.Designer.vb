Partial Class ValidatorRibbon
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpValidate = Me.Factory.CreateRibbonGroup
        Me.btnSelectTemplate = Me.Factory.CreateRibbonButton
        Me.btnSubmit = Me.Factory.CreateRibbonButton
        Me.btnUpdate = Me.Factory.CreateRibbonButton
        Me.MainTab = Me.Factory.CreateRibbonTab
        Me.grpValidate.SuspendLayout()
        Me.MainTab.SuspendLayout()
        '
        'grpValidate
        '
        Me.grpValidate.Items.Add(Me.btnSelectTemplate)
        Me.grpValidate.Items.Add(Me.btnSubmit)
        Me.grpValidate.Items.Add(Me.btnUpdate)
        Me.grpValidate.Label = "CALTARIX Data Acquisition 1.00"
        Me.grpValidate.Name = "grpValidate"
        '
        'btnSelectTemplate
        '
        Me.btnSelectTemplate.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnSelectTemplate.Image = My.Resources.settings
        Me.btnSelectTemplate.Label = "ตรวจสอบความถูกต้อง"
        Me.btnSelectTemplate.Name = "btnSelectTemplate"
        Me.btnSelectTemplate.ShowImage = True
        '
        'btnSubmit
        '
        Me.btnSubmit.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnSubmit.Image = My.Resources.shareTarget
        Me.btnSubmit.Label = "ส่งข้อมูล"
        Me.btnSubmit.Name = "btnSubmit"
        Me.btnSubmit.ShowImage = True
        '
        'btnUpdate
        '
        Me.btnUpdate.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnUpdate.Image = My.Resources.netfol
        Me.btnUpdate.Label = "ตรวจสอบโปรแกรมล่าสุด"
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.OfficeImageId = "Import"
        Me.btnUpdate.ShowImage = True
        '
        'MainTab
        '
        Me.MainTab.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.MainTab.Groups.Add(Me.grpValidate)
        Me.MainTab.Label = "CALTARIX"
        Me.MainTab.Name = "MainTab"
        '
        'ValidatorRibbon
        '
        Me.Name = "ValidatorRibbon"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.MainTab)
        Me.grpValidate.ResumeLayout(False)
        Me.grpValidate.PerformLayout()
        Me.MainTab.ResumeLayout(False)
        Me.MainTab.PerformLayout()

    End Sub

    Friend WithEvents grpValidate As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btnSelectTemplate As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnUpdate As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnSubmit As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents MainTab As Microsoft.Office.Tools.Ribbon.RibbonTab
End Class

Partial Class ThisRibbonCollection

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property ValidatorRibbon() As ValidatorRibbon
        Get
            Return Me.GetRibbon(Of ValidatorRibbon)()
        End Get
    End Property
End Class
