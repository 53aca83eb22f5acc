' Shows a three-way credentials choice by reusing the settings-copier confirmation form. The
' constructor stores the message and caption, SetButtonTexts stores the button texts, and OnLoad
' copies them all onto the controls. Each click records a CredentialsOverriderType and closes the
' form with DialogResult.OK, so callers must read CredentialOverriderConfirmationDialogResult to
' tell the choices apart.
Namespace Dialogs
    Public Class CredentialsOverriderDialog
        Inherits SettingsCopierConfirmationDialog
        Private m_MessageDescription As String
        Private m_Caption As String
        Private m_OverrideText As String
        Private m_KeepExistingText As String
        Private m_CancelText As String
        Private m_DisplayAlways As Boolean
        ''' <summary>
        ''' Stays Cancel when the form closes without a button click, such as from the title bar.
        ''' </summary>
        Private m_credentialOverriderResult As CredentialsOverriderType = CredentialsOverriderType.Cancel

        ''' <summary>
        ''' Hides the inherited property and always returns LeaveAsIs. Code holding a base-class
        ''' reference still reaches the base property, which also stays LeaveAsIs because the
        ''' overriding handlers never set it.
        ''' </summary>
        Public Overloads ReadOnly Property SettingsCopierConfirmationDialogResult() As SettingsCopierConfirmationType
            Get
                Return SettingsCopierConfirmationType.LeaveAsIs
            End Get
        End Property

        Public ReadOnly Property CredentialOverriderConfirmationDialogResult() As CredentialsOverriderType
            Get
                Return Me.m_credentialOverriderResult
            End Get
        End Property

        ''' <summary>
        ''' Only stores the texts. The implicit parameterless base constructor builds the controls,
        ''' which are filled later in OnLoad.
        ''' </summary>
        Public Sub New(ByVal MessageDescription As String, ByVal Caption As String)
            Me.m_MessageDescription = MessageDescription
            Me.m_Caption = Caption
        End Sub
        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            MyBase.OnLoad(e)
            LoadSettings()
        End Sub
        ''' <summary>
        ''' The method used for changing the Texts of the Buttons available.
        ''' </summary>
        ''' <param name="OverrideText">Text to overwrite the credentials specified earlier.</param>
        ''' <param name="KeepExistingText">Retain old credentials.</param>
        ''' <param name="CancelText">Cancel the process.</param>
        ''' <remarks></remarks>
        Public Sub SetButtonTexts(ByVal OverrideText As String, ByVal KeepExistingText As String, ByVal CancelText As String)
            Me.m_OverrideText = OverrideText
            Me.m_KeepExistingText = KeepExistingText
            Me.m_CancelText = CancelText
        End Sub

        Private Sub LoadSettings()
            Me.QueryLabel.Text = Me.m_MessageDescription
            Me.Text = Me.m_Caption
            ' Override maps to the copy button and keep-existing to the move button. Texts not
            ' given through SetButtonTexts before the form loads leave these fields unset.
            Me.CopyButton.Text = Me.m_OverrideText
            Me.MoveButton.Text = m_KeepExistingText
            Me.CloseButton.Text = Me.m_CancelText

        End Sub

        Protected Overrides Sub CopyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.m_credentialOverriderResult = CredentialsOverriderType.Override
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub
        ''' <summary>
        ''' Cancel still sets DialogResult.OK, unlike the base close handler, so ShowDialog returns
        ''' OK for every choice.
        ''' </summary>
        Protected Overrides Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.m_credentialOverriderResult = CredentialsOverriderType.Cancel
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub
        Protected Overrides Sub MoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.m_credentialOverriderResult = CredentialsOverriderType.KeepOld
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub
    End Class
End Namespace
