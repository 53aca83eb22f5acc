' Collects a user name, password and description for a new profile, validates them and registers
' the profile. The OK handler calls IsValidInput first. Only if validation passes does it copy the
' box values into the backing fields behind the read-only properties, reject a user name already
' stored as a Windows credential, then add the profile and save its description.
Imports Pelvera.Windows.Management
Imports Pelvera.Windows.Application.Logging
Imports Pelvera.ADChangeTracker.Common
Imports ADChangeTracker.Configuration

Namespace Dialogs
Public Class ProfileDialog

#Region " Class Members "
    Private Const ClassName As String = "Dialogs.ProfileDialog"
#End Region

    Private _userName As String

    Public ReadOnly Property UserName() As String
        Get
            Return _userName
        End Get
    End Property

    Private _password As String

    Public ReadOnly Property Password() As String
        Get
            Return _password
        End Get
    End Property

    Private _description As String

    Public ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property


    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If IsValidInput() Then
            Me._userName = Me.UserNameBox.Text.Trim
            Me._password = Me.PasswordBox.Text
            Me._description = Me.txtDescription.Text.Trim

            Try
                ' Existing Windows credentials are checked before adding, so a duplicate user name
                ' leaves the dialog open with a message.
                If StoredCredential.Exists(Me._userName, StoredCredentialType.Windows) Then
                    MessageBox.Show("'" + Me._userName + "' already exists", "New Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    If ProfileManagerBase.AddProfile(Me._userName, Me._password) Then
                        CommonFunctions.SaveProfileDescriptionSettings(Me._userName, txtDescription.Text)

                        ' Setting DialogResult to OK closes a modally shown dialog. Failure paths
                        ' leave it open so the user can correct the input.
                        DialogResult = System.Windows.Forms.DialogResult.OK
                    Else
                        MessageBox.Show("Unable to add new profile", "New Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Catch ex As Exception
                ' Errors are logged and shown to the user.
                ErrorLog.ActiveErrorLogWriter.WriteToLog("ProfileDialog", "cmdOK_Click", ex.Message)
                MessageBox.Show("Unable to add new profile: " & ex.Message, "New Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End If
    End Sub

    Private Function IsValidInput() As Boolean

        ' The double negative rejects names with no backslash. For example, "corp\jdoe" passes,
        ' while "jdoe" or a blank entry fails.
        If Trim(Me.UserNameBox.Text) = "" OrElse Not Me.UserNameBox.Text.IndexOf("\") <> -1 Then
            MessageBox.Show("Please retype your user name in one of the following formats:" & vbCrLf & vbCrLf & "domain\username (or workgroup\username or computername\username)", "Stored User Names and Passwords", MessageBoxButtons.OK, MessageBoxIcon.Information)
            If Me.UserNameBox.CanFocus Then Me.UserNameBox.Focus()
            Return False
        End If

        ' The "Enter password" message appears only when both boxes are blank after trimming. If
        ' just one is blank, the mismatch check below catches it.
        If Me.PasswordBox.Text.Trim = "" And Me.ConfirmPasswordBox.Text.Trim = "" Then
            MessageBox.Show("Enter password.", "New Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
            If Me.PasswordBox.CanFocus Then Me.PasswordBox.Focus()
            Return False
        End If
        ' The ordinal comparison is case-sensitive and uses trimmed text, so "Abc " and "Abc"
        ' count as equal, but "abc" and "Abc" do not.
        If String.CompareOrdinal(Me.PasswordBox.Text.Trim, Me.ConfirmPasswordBox.Text.Trim) <> 0 Then
            MessageBox.Show("Password and confirm password must be same.", "New Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
            If Me.PasswordBox.CanFocus Then Me.PasswordBox.Focus()
            Return False
        End If

        Return True
    End Function


End Class
End Namespace
