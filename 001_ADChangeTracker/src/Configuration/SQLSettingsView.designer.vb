Namespace Configuration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SqlSettingsView
    Inherits Pelvera.Windows.Application.UI.FormView

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents UserNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents AuthenticationModeLabel As System.Windows.Forms.Label
    Friend WithEvents SqlAuthenticationRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AuthenticationGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents PasswordValue As System.Windows.Forms.TextBox
    Friend WithEvents ServerNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents WindowsAuthenticationRadio As System.Windows.Forms.RadioButton
    Friend WithEvents PasswordInputLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameLabelView As System.Windows.Forms.Label
    Friend WithEvents ServerExampleLabel As System.Windows.Forms.Label
    Friend WithEvents ServerNameLabelView As System.Windows.Forms.Label
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents NoteLabel As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SqlSettingsView))
        Me.UserNameComboBox = New System.Windows.Forms.ComboBox()
        Me.AuthenticationModeLabel = New System.Windows.Forms.Label()
        Me.SqlAuthenticationRadio = New System.Windows.Forms.RadioButton()
        Me.AuthenticationGroupBox = New System.Windows.Forms.GroupBox()
        Me.PasswordValue = New System.Windows.Forms.TextBox()
        Me.ServerNameTextBox = New System.Windows.Forms.TextBox()
        Me.WindowsAuthenticationRadio = New System.Windows.Forms.RadioButton()
        Me.PasswordInputLabel = New System.Windows.Forms.Label()
        Me.UserNameLabelView = New System.Windows.Forms.Label()
        Me.ServerExampleLabel = New System.Windows.Forms.Label()
        Me.ServerNameLabelView = New System.Windows.Forms.Label()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'UserNameComboBox
        '
        Me.UserNameComboBox.FormattingEnabled = True
        Me.UserNameComboBox.Location = New System.Drawing.Point(165, 181)
        Me.UserNameComboBox.Name = "cboUserName"
        Me.UserNameComboBox.Size = New System.Drawing.Size(181, 21)
        Me.UserNameComboBox.TabIndex = 17
        '
        'AuthenticationModeLabel
        '
        Me.AuthenticationModeLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AuthenticationModeLabel.Image = CType(resources.GetObject("Label2.Image"), System.Drawing.Image)
        Me.AuthenticationModeLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AuthenticationModeLabel.Location = New System.Drawing.Point(24, 106)
        Me.AuthenticationModeLabel.Name = "Label2"
        Me.AuthenticationModeLabel.Size = New System.Drawing.Size(128, 21)
        Me.AuthenticationModeLabel.TabIndex = 12
        Me.AuthenticationModeLabel.Text = "Authentication Mode:"
        Me.AuthenticationModeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SqlAuthenticationRadio
        '
        Me.SqlAuthenticationRadio.AutoSize = True
        Me.SqlAuthenticationRadio.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SqlAuthenticationRadio.Location = New System.Drawing.Point(68, 152)
        Me.SqlAuthenticationRadio.Name = "SQLAuthenticationOption"
        Me.SqlAuthenticationRadio.Size = New System.Drawing.Size(152, 17)
        Me.SqlAuthenticationRadio.TabIndex = 15
        Me.SqlAuthenticationRadio.Text = "S&QL Server Authentication"
        Me.SqlAuthenticationRadio.UseVisualStyleBackColor = True
        '
        'AuthenticationGroupBox
        '
        Me.AuthenticationGroupBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AuthenticationGroupBox.Location = New System.Drawing.Point(27, 98)
        Me.AuthenticationGroupBox.Name = "GroupBox1"
        Me.AuthenticationGroupBox.Size = New System.Drawing.Size(601, 3)
        Me.AuthenticationGroupBox.TabIndex = 14
        Me.AuthenticationGroupBox.TabStop = False
        '
        'PasswordValue
        '
        Me.PasswordValue.AcceptsReturn = True
        Me.PasswordValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PasswordValue.Location = New System.Drawing.Point(165, 208)
        Me.PasswordValue.Name = "PasswordValue"
        Me.PasswordValue.Size = New System.Drawing.Size(181, 21)
        Me.PasswordValue.TabIndex = 19
        Me.PasswordValue.UseSystemPasswordChar = True
        '
        'ServerNameTextBox
        '
        Me.ServerNameTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ServerNameTextBox.Location = New System.Drawing.Point(95, 16)
        Me.ServerNameTextBox.Name = "SQLServerValue"
        Me.ServerNameTextBox.Size = New System.Drawing.Size(232, 21)
        Me.ServerNameTextBox.TabIndex = 10
        '
        'WindowsAuthenticationRadio
        '
        Me.WindowsAuthenticationRadio.AutoSize = True
        Me.WindowsAuthenticationRadio.Checked = True
        Me.WindowsAuthenticationRadio.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WindowsAuthenticationRadio.Location = New System.Drawing.Point(68, 130)
        Me.WindowsAuthenticationRadio.Name = "WinDowsAuthenticationOption"
        Me.WindowsAuthenticationRadio.Size = New System.Drawing.Size(297, 17)
        Me.WindowsAuthenticationRadio.TabIndex = 13
        Me.WindowsAuthenticationRadio.TabStop = True
        Me.WindowsAuthenticationRadio.Text = "&Windows Authentication (uses currently logged on user) "
        Me.WindowsAuthenticationRadio.UseVisualStyleBackColor = True
        '
        'PasswordInputLabel
        '
        Me.PasswordInputLabel.AutoSize = True
        Me.PasswordInputLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PasswordInputLabel.Location = New System.Drawing.Point(96, 208)
        Me.PasswordInputLabel.Name = "PasswordLabel"
        Me.PasswordInputLabel.Size = New System.Drawing.Size(57, 13)
        Me.PasswordInputLabel.TabIndex = 18
        Me.PasswordInputLabel.Text = "&Password:"
        '
        'UserNameLabelView
        '
        Me.UserNameLabelView.AutoSize = True
        Me.UserNameLabelView.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserNameLabelView.Location = New System.Drawing.Point(96, 181)
        Me.UserNameLabelView.Name = "UserNameLabel"
        Me.UserNameLabelView.Size = New System.Drawing.Size(63, 13)
        Me.UserNameLabelView.TabIndex = 16
        Me.UserNameLabelView.Text = "&User Name:"
        '
        'ServerExampleLabel
        '
        Me.ServerExampleLabel.AutoSize = True
        Me.ServerExampleLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ServerExampleLabel.Location = New System.Drawing.Point(97, 45)
        Me.ServerExampleLabel.Name = "SQLExampleLabel"
        Me.ServerExampleLabel.Size = New System.Drawing.Size(92, 13)
        Me.ServerExampleLabel.TabIndex = 11
        Me.ServerExampleLabel.Text = "e.g., MSSQLSRV1"
        '
        'ServerNameLabelView
        '
        Me.ServerNameLabelView.AutoSize = True
        Me.ServerNameLabelView.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ServerNameLabelView.Location = New System.Drawing.Point(24, 19)
        Me.ServerNameLabelView.Name = "SQLServerLabel"
        Me.ServerNameLabelView.Size = New System.Drawing.Size(65, 13)
        Me.ServerNameLabelView.TabIndex = 9
        Me.ServerNameLabelView.Text = "&SQL Server:"
        '
        'NoteLabel
        '
        Me.NoteLabel.Location = New System.Drawing.Point(24, 64)
        Me.NoteLabel.Name = "lblSQLNote"
        Me.NoteLabel.Size = New System.Drawing.Size(578, 30)
        Me.NoteLabel.TabIndex = 20
        Me.NoteLabel.Text = "Label1"
        '
        'SqlSettingsView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.NoteLabel)
        Me.Controls.Add(Me.UserNameComboBox)
        Me.Controls.Add(Me.AuthenticationModeLabel)
        Me.Controls.Add(Me.SqlAuthenticationRadio)
        Me.Controls.Add(Me.AuthenticationGroupBox)
        Me.Controls.Add(Me.PasswordValue)
        Me.Controls.Add(Me.ServerNameTextBox)
        Me.Controls.Add(Me.WindowsAuthenticationRadio)
        Me.Controls.Add(Me.PasswordInputLabel)
        Me.Controls.Add(Me.UserNameLabelView)
        Me.Controls.Add(Me.ServerExampleLabel)
        Me.Controls.Add(Me.ServerNameLabelView)
        Me.Name = "SQLSettingsView"
        Me.Size = New System.Drawing.Size(618, 288)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
