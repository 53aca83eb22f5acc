''' <summary>Asks for the password of the account the scheduled task runs as, typed twice.</summary>
Friend Class frmPassword
    Inherits System.Windows.Forms.Form

    Private ReadOnly PasswordValue As New TextBox With {.UseSystemPasswordChar = True, .Location = New Point(130, 12), .Width = 180}
    Private ReadOnly ConfirmValue As New TextBox With {.UseSystemPasswordChar = True, .Location = New Point(130, 42), .Width = 180}
    Private WithEvents OkButton As New Button With {.Text = "OK", .Location = New Point(154, 78)}
    Private ReadOnly CancelCommand As New Button With {.Text = "Cancel", .Location = New Point(236, 78), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = "Set Password"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(324, 114)
        Me.AcceptButton = OkButton
        Me.CancelButton = CancelCommand
        Me.Controls.AddRange(New Control() {New Label With {.Text = "&Password:", .Location = New Point(12, 16), .AutoSize = True}, PasswordValue,
            New Label With {.Text = "&Confirm password:", .Location = New Point(12, 46), .AutoSize = True}, ConfirmValue, OkButton, CancelCommand})
    End Sub

    Public ReadOnly Property Password() As String
        Get
            Return PasswordValue.Text
        End Get
    End Property

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        If PasswordValue.Text <> ConfirmValue.Text Then
            MessageBox.Show("The passwords do not match.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ConfirmValue.Focus()
            Exit Sub
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
