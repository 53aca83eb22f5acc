''' <summary>Asks for the password of the account the scheduled task runs as.</summary>
Friend Class frmPassword
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The input is masked with the system password character.
    ''' </summary>
    Private ReadOnly PasswordValue As New TextBox With {.UseSystemPasswordChar = True, .Location = New Point(130, 12), .Width = 180}
    ''' <summary>
    ''' OK and Cancel carry DialogResults, so either one closes the modal dialog; nothing is
    ''' validated, and an empty password is accepted.
    ''' </summary>
    Private ReadOnly OkButton As New Button With {.Text = "OK", .Location = New Point(154, 48), .DialogResult = DialogResult.OK}
    Private ReadOnly CancelCommand As New Button With {.Text = "Cancel", .Location = New Point(236, 48), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = "Set Password"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(324, 84)
        Me.AcceptButton = OkButton
        Me.CancelButton = CancelCommand
        Me.Controls.AddRange(New Control() {New Label With {.Text = "&Password:", .Location = New Point(12, 16), .AutoSize = True}, PasswordValue, OkButton, CancelCommand})
    End Sub

    ''' <summary>
    ''' Read after ShowDialog returns OK; returns the text exactly as typed, which may be empty.
    ''' </summary>
    Public ReadOnly Property Password() As String
        Get
            Return PasswordValue.Text
        End Get
    End Property
End Class
