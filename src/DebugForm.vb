''' <summary>Shows text for debugging in a read-only box.</summary>
Public Class DebugForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the form's client area and scrolls both ways, so long text can be read but not edited.
    ''' </summary>
    Friend WithEvents txtDisplay As New System.Windows.Forms.TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = System.Windows.Forms.ScrollBars.Both, .Dock = System.Windows.Forms.DockStyle.Fill}

    Public Sub New()
        Me.Text = "Debug"
        Me.ClientSize = New System.Drawing.Size(500, 300)
        Me.Controls.Add(Me.txtDisplay)
    End Sub
End Class
