''' <summary>Shows the upload's progress and its result; OK is enabled once the upload ends.</summary>
Public Class UploadSplash
    Inherits System.Windows.Forms.Form

    Friend WithEvents pgbUpload As New System.Windows.Forms.ProgressBar With {.Name = "pgbUpload", .Location = New System.Drawing.Point(12, 12), .Size = New System.Drawing.Size(456, 23)}
    Friend WithEvents txtMessage As New System.Windows.Forms.TextBox With {.Name = "txtMessage", .Location = New System.Drawing.Point(12, 45), .Size = New System.Drawing.Size(456, 110), .Multiline = True, .ReadOnly = True}
    ''' <summary>
    ''' Disabled when created and enabled by no code in this class, so code outside the form has to
    ''' set Enabled before OK can close it.
    ''' </summary>
    Friend WithEvents btnOk As New System.Windows.Forms.Button With {.Name = "btnOk", .Location = New System.Drawing.Point(393, 165), .Size = New System.Drawing.Size(75, 23), .Text = "ตกลง", .Enabled = False}

    Public Sub New()
        Me.Text = "ส่งข้อมูล"
        Me.ClientSize = New System.Drawing.Size(480, 200)
        ' A fixed dialog border stops resizing, which keeps the absolute control positions and
        ' sizes aligned with the client area.
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.AddRange({Me.pgbUpload, Me.txtMessage, Me.btnOk})
    End Sub

    ''' <summary>
    ''' Close ends ShowDialog when the form is shown modally; a form opened with Show is also
    ''' disposed by it.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.Close()
    End Sub
End Class
