''' <summary>
''' A message box for the listener-service notices: mode 1 tells of a state the user can act on
''' (shown as a warning), mode 2 of a missing component (shown as an error).
''' </summary>
Public Class AlertForm
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal text As String, ByVal mode As Integer)
        Dim icon As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(32, 32),
            .Image = If(mode = 2, SystemIcons.Error, SystemIcons.Warning).ToBitmap()}
        Dim message As New Label With {.Location = New Point(56, 12), .AutoSize = True, .MaximumSize = New Size(420, 0), .Text = text}
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        Me.Text = "ADChangeTracker"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.AutoSize = True
        Me.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Me.Controls.Add(icon)
        Me.Controls.Add(message)
        ok.Location = New Point(Math.Max(message.Right, 200) - ok.Width, Math.Max(message.Bottom, 44) + 16)
        Me.Controls.Add(ok)
        Me.AcceptButton = ok
        Me.Padding = New Padding(0, 0, 12, 12)
    End Sub
End Class
