' Dialog where the user chooses a report template and a period before validating or submitting
' data. The caller sets ValidationMode, and optionally SelectedReport, before showing the form,
' because Load reads both. The template list is built from elements returned by TemplateLoader,
' one TemplateItem each. OK hides the form with DialogResult.OK instead of closing it, so the
' caller can still read the selection and the credentials afterwards.
Imports ExcelValidatorLibrary

Public Class SelectTemplateForm

    Public Property SelectedReport As String

    Dim frmDebug As New DebugForm

    Private Sub SelectTemplateForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Call LoadTemplate()
            ' The period defaults to the current date and time.
            Me.dtpPeriod.Value = Now()

            If Me.ValidationMode = ExcelAddIn2007.ValidationMode.Validate Then
                Me.btnOK.Text = "ตรวจสอบ"
                Me.Text = "เลือกแบบรายงานและงวดข้อมูลเพื่อตรวจสอบ"
                ' GBAD is shown only outside Validate mode, the same mode in which the OK handler
                ' requires a user name and password.
                Me.GBAD.Visible = False
            Else
                Me.GBAD.Visible = True
                Me.btnOK.Text = "ส่งข้อมูล"
                Me.Text = "เลือกแบบรายงานและงวดข้อมูลเพื่อส่งข้อมูล"

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub LoadTemplate()
        Try
            ' Clearing first keeps entries from being listed twice if the list is loaded again.
            Me.cboTemplateList.Items.Clear()
            Dim templates = TemplateLoader.GetTemplate
            If templates IsNot Nothing AndAlso templates.Count > 0 Then
                For Each element In templates
                    ' CStr on an absent attribute gives Nothing, so an element missing one of
                    ' these attributes still produces an item with that property empty.
                    Dim t As New TemplateItem(CStr(element.Attribute("NAME")), CStr(element.Attribute("SHEET_NAME")), CStr(element.Attribute("FILE_NAME")), CStr(element.Attribute("DS_CODE")))
                    Me.cboTemplateList.Items.Add(t)
                Next
                ' Setting Text selects the item whose displayed TemplateName matches; with no
                ' preset name the first template is chosen. An empty list leaves nothing selected.
                If Me.SelectedReport <> "" Then
                    Me.cboTemplateList.Text = Me.SelectedReport
                Else
                    Me.cboTemplateList.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Public Property ValidationMode As ValidationMode

    ''' <summary>
    ''' Validate mode accepts at once. Submit mode needs a non-empty user name and password, and on
    ''' a missing value it shows a message and keeps the dialog open.
    ''' </summary>
    Private Sub btnOK_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click


        If Me.ValidationMode = ExcelAddIn2007.ValidationMode.Validate Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Hide()
        Else
            If Me.txbUserName.Text = "" Then
                MsgBox("โปรดระบุรหัสผู้ใช้งาน", MsgBoxStyle.Critical)
                Exit Sub
            End If

            If Me.txbPassword.Text = "" Then
                MsgBox("โปรดระบุรหัสผ่าน", MsgBoxStyle.Critical)
                Exit Sub
            End If

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Hide()


        End If

    End Sub
End Class

''' <summary>
''' Holds one template's attributes; ToString supplies the name shown in the combo box and matched
''' against SelectedReport.
''' </summary>
Public Class TemplateItem
    Public Sub New(ByVal templateName As String, ByVal sheetName As String, ByVal fileName As String, ByVal dsCode As String)
        Me.TemplateName = templateName
        Me.SheetName = sheetName
        Me.FileName = fileName
        Me.DSCode = dsCode
    End Sub

    Public Property TemplateName As String
    Public Property SheetName As String
    Public Property FileName As String
    Public Property DSCode As String

    Public Overrides Function ToString() As String
        Return Me.TemplateName
    End Function
End Class
