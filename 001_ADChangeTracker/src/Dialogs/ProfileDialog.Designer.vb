Namespace Dialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProfileDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PasswordBox = New System.Windows.Forms.TextBox
        Me.PasswordLabel = New System.Windows.Forms.Label
        Me.UserNameBox = New System.Windows.Forms.TextBox
        Me.RunAsLabel = New System.Windows.Forms.Label
        Me.Seperator1 = New System.Windows.Forms.GroupBox
        Me.Sep1 = New System.Windows.Forms.GroupBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.BannerPanel = New System.Windows.Forms.Panel
        Me.BannerLabel = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.ActionPanel = New System.Windows.Forms.Panel
        Me.ConfirmPasswordBox = New System.Windows.Forms.TextBox
        Me.ConfirmPasswordLabel = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.RequiredLabel = New System.Windows.Forms.Label
        Me.PasswordRequiredMarker = New System.Windows.Forms.Label
        Me.ConfirmPasswordRequiredMarker = New System.Windows.Forms.Label
        Me.MandatoryFieldsNote = New System.Windows.Forms.Label
        Me.OpenParenthesisLabel = New System.Windows.Forms.Label
        Me.CloseParenthesisLabel = New System.Windows.Forms.Label
        Me.UserNameHintLabel = New System.Windows.Forms.Label
        Me.BannerPanel.SuspendLayout()
        Me.ActionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'PasswordBox
        '
        Me.PasswordBox.Location = New System.Drawing.Point(108, 94)
        Me.PasswordBox.Name = "txtPassword"
        Me.PasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordBox.Size = New System.Drawing.Size(267, 21)
        Me.PasswordBox.TabIndex = 4
        Me.PasswordBox.UseSystemPasswordChar = True
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.PasswordLabel.Location = New System.Drawing.Point(6, 94)
        Me.PasswordLabel.Name = "lblPassword"
        Me.PasswordLabel.Size = New System.Drawing.Size(57, 13)
        Me.PasswordLabel.TabIndex = 3
        Me.PasswordLabel.Text = "&Password:"
        Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'UserNameBox
        '
        Me.UserNameBox.Location = New System.Drawing.Point(108, 52)
        Me.UserNameBox.Name = "txtUserName"
        Me.UserNameBox.Size = New System.Drawing.Size(267, 21)
        Me.UserNameBox.TabIndex = 2
        '
        'RunAsLabel
        '
        Me.RunAsLabel.AutoSize = True
        Me.RunAsLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RunAsLabel.Location = New System.Drawing.Point(6, 52)
        Me.RunAsLabel.Name = "lblRunAs"
        Me.RunAsLabel.Size = New System.Drawing.Size(62, 13)
        Me.RunAsLabel.TabIndex = 1
        Me.RunAsLabel.Text = "&User name:"
        Me.RunAsLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Seperator1
        '
        Me.Seperator1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Seperator1.Location = New System.Drawing.Point(0, 0)
        Me.Seperator1.Name = "Seperator1"
        Me.Seperator1.Size = New System.Drawing.Size(382, 4)
        Me.Seperator1.TabIndex = 0
        Me.Seperator1.TabStop = False
        '
        'Sep1
        '
        Me.Sep1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Sep1.Location = New System.Drawing.Point(0, 40)
        Me.Sep1.Name = "Sep1"
        Me.Sep1.Size = New System.Drawing.Size(382, 4)
        Me.Sep1.TabIndex = 0
        Me.Sep1.TabStop = False
        Me.Sep1.Text = "GroupBox1"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(300, 8)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'BannerPanel
        '
        Me.BannerPanel.Controls.Add(Me.BannerLabel)
        Me.BannerPanel.Controls.Add(Me.Sep1)
        Me.BannerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.BannerPanel.Location = New System.Drawing.Point(0, 0)
        Me.BannerPanel.Name = "BannerPanel"
        Me.BannerPanel.Size = New System.Drawing.Size(382, 44)
        Me.BannerPanel.TabIndex = 0
        '
        'BannerLabel
        '
        Me.BannerLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BannerLabel.Location = New System.Drawing.Point(6, 6)
        Me.BannerLabel.Name = "BannerLabel"
        Me.BannerLabel.Size = New System.Drawing.Size(308, 30)
        Me.BannerLabel.TabIndex = 0
        Me.BannerLabel.Text = "Create a new user profile and store it in Windows stored usernames and passwords " & _
            "applet."
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Location = New System.Drawing.Point(220, 8)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'ActionPanel
        '
        Me.ActionPanel.Controls.Add(Me.Seperator1)
        Me.ActionPanel.Controls.Add(Me.cmdCancel)
        Me.ActionPanel.Controls.Add(Me.cmdOK)
        Me.ActionPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ActionPanel.Location = New System.Drawing.Point(0, 215)
        Me.ActionPanel.Name = "ActionPanel"
        Me.ActionPanel.Size = New System.Drawing.Size(382, 36)
        Me.ActionPanel.TabIndex = 9
        '
        'ConfirmPasswordBox
        '
        Me.ConfirmPasswordBox.Location = New System.Drawing.Point(108, 121)
        Me.ConfirmPasswordBox.Name = "txtConfirmPassword"
        Me.ConfirmPasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ConfirmPasswordBox.Size = New System.Drawing.Size(267, 21)
        Me.ConfirmPasswordBox.TabIndex = 6
        Me.ConfirmPasswordBox.UseSystemPasswordChar = True
        '
        'ConfirmPasswordLabel
        '
        Me.ConfirmPasswordLabel.AutoSize = True
        Me.ConfirmPasswordLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ConfirmPasswordLabel.Location = New System.Drawing.Point(6, 121)
        Me.ConfirmPasswordLabel.Name = "Label1"
        Me.ConfirmPasswordLabel.Size = New System.Drawing.Size(97, 13)
        Me.ConfirmPasswordLabel.TabIndex = 5
        Me.ConfirmPasswordLabel.Text = "Confirm P&assword:"
        Me.ConfirmPasswordLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(108, 148)
        Me.txtDescription.MaxLength = 100
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(267, 45)
        Me.txtDescription.TabIndex = 8
        Me.txtDescription.WordWrap = False
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.DescriptionLabel.Location = New System.Drawing.Point(6, 148)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(64, 13)
        Me.DescriptionLabel.TabIndex = 7
        Me.DescriptionLabel.Text = "&Description:"
        Me.DescriptionLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'RequiredLabel
        '
        Me.RequiredLabel.AutoSize = True
        Me.RequiredLabel.ForeColor = System.Drawing.Color.Red
        Me.RequiredLabel.Location = New System.Drawing.Point(59, 51)
        Me.RequiredLabel.Name = "lblRequired"
        Me.RequiredLabel.Size = New System.Drawing.Size(13, 13)
        Me.RequiredLabel.TabIndex = 10
        Me.RequiredLabel.Text = "*"
        '
        'PasswordRequiredMarker
        '
        Me.PasswordRequiredMarker.AutoSize = True
        Me.PasswordRequiredMarker.ForeColor = System.Drawing.Color.Red
        Me.PasswordRequiredMarker.Location = New System.Drawing.Point(55, 92)
        Me.PasswordRequiredMarker.Name = "Label2"
        Me.PasswordRequiredMarker.Size = New System.Drawing.Size(13, 13)
        Me.PasswordRequiredMarker.TabIndex = 11
        Me.PasswordRequiredMarker.Text = "*"
        '
        'ConfirmPasswordRequiredMarker
        '
        Me.ConfirmPasswordRequiredMarker.AutoSize = True
        Me.ConfirmPasswordRequiredMarker.ForeColor = System.Drawing.Color.Red
        Me.ConfirmPasswordRequiredMarker.Location = New System.Drawing.Point(94, 119)
        Me.ConfirmPasswordRequiredMarker.Name = "Label3"
        Me.ConfirmPasswordRequiredMarker.Size = New System.Drawing.Size(13, 13)
        Me.ConfirmPasswordRequiredMarker.TabIndex = 12
        Me.ConfirmPasswordRequiredMarker.Text = "*"
        '
        'MandatoryFieldsNote
        '
        Me.MandatoryFieldsNote.AutoSize = True
        Me.MandatoryFieldsNote.BackColor = System.Drawing.Color.Transparent
        Me.MandatoryFieldsNote.ForeColor = System.Drawing.Color.Red
        Me.MandatoryFieldsNote.Location = New System.Drawing.Point(15, 197)
        Me.MandatoryFieldsNote.Name = "Label5"
        Me.MandatoryFieldsNote.Size = New System.Drawing.Size(96, 13)
        Me.MandatoryFieldsNote.TabIndex = 14
        Me.MandatoryFieldsNote.Text = "* mandatory fields"
        '
        'OpenParenthesisLabel
        '
        Me.OpenParenthesisLabel.AutoSize = True
        Me.OpenParenthesisLabel.BackColor = System.Drawing.SystemColors.Control
        Me.OpenParenthesisLabel.Location = New System.Drawing.Point(6, 197)
        Me.OpenParenthesisLabel.Name = "Label4"
        Me.OpenParenthesisLabel.Size = New System.Drawing.Size(11, 13)
        Me.OpenParenthesisLabel.TabIndex = 15
        Me.OpenParenthesisLabel.Text = "("
        '
        'CloseParenthesisLabel
        '
        Me.CloseParenthesisLabel.AutoSize = True
        Me.CloseParenthesisLabel.BackColor = System.Drawing.SystemColors.Control
        Me.CloseParenthesisLabel.Location = New System.Drawing.Point(108, 196)
        Me.CloseParenthesisLabel.Name = "Label6"
        Me.CloseParenthesisLabel.Size = New System.Drawing.Size(11, 13)
        Me.CloseParenthesisLabel.TabIndex = 16
        Me.CloseParenthesisLabel.Text = ")"
        '
        'UserNameHintLabel
        '
        Me.UserNameHintLabel.AutoSize = True
        Me.UserNameHintLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.UserNameHintLabel.Location = New System.Drawing.Point(114, 75)
        Me.UserNameHintLabel.Name = "Label7"
        Me.UserNameHintLabel.Size = New System.Drawing.Size(217, 13)
        Me.UserNameHintLabel.TabIndex = 17
        Me.UserNameHintLabel.Text = "e.g., username@domain, domain\username"
        Me.UserNameHintLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ProfileDialog
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(382, 251)
        Me.Controls.Add(Me.UserNameHintLabel)
        Me.Controls.Add(Me.CloseParenthesisLabel)
        Me.Controls.Add(Me.OpenParenthesisLabel)
        Me.Controls.Add(Me.MandatoryFieldsNote)
        Me.Controls.Add(Me.ConfirmPasswordRequiredMarker)
        Me.Controls.Add(Me.PasswordRequiredMarker)
        Me.Controls.Add(Me.RequiredLabel)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.ConfirmPasswordBox)
        Me.Controls.Add(Me.ConfirmPasswordLabel)
        Me.Controls.Add(Me.PasswordBox)
        Me.Controls.Add(Me.PasswordLabel)
        Me.Controls.Add(Me.UserNameBox)
        Me.Controls.Add(Me.RunAsLabel)
        Me.Controls.Add(Me.BannerPanel)
        Me.Controls.Add(Me.ActionPanel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProfileDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New User Profile"
        Me.BannerPanel.ResumeLayout(False)
        Me.ActionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameBox As System.Windows.Forms.TextBox
    Friend WithEvents RunAsLabel As System.Windows.Forms.Label
    Private WithEvents Seperator1 As System.Windows.Forms.GroupBox
    Private WithEvents Sep1 As System.Windows.Forms.GroupBox
    Private WithEvents cmdCancel As System.Windows.Forms.Button
    Private WithEvents BannerPanel As System.Windows.Forms.Panel
    Private WithEvents BannerLabel As System.Windows.Forms.Label
    Private WithEvents cmdOK As System.Windows.Forms.Button
    Private WithEvents ActionPanel As System.Windows.Forms.Panel
    Friend WithEvents ConfirmPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents ConfirmPasswordLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents RequiredLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordRequiredMarker As System.Windows.Forms.Label
    Friend WithEvents ConfirmPasswordRequiredMarker As System.Windows.Forms.Label
    Friend WithEvents MandatoryFieldsNote As System.Windows.Forms.Label
    Friend WithEvents OpenParenthesisLabel As System.Windows.Forms.Label
    Friend WithEvents CloseParenthesisLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameHintLabel As System.Windows.Forms.Label
    Public WithEvents txtDescription As System.Windows.Forms.TextBox

End Class
End Namespace
