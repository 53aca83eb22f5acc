<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAlertsConfigure
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.InputErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.OkButton = New System.Windows.Forms.Button()
        Me.EventIdLabel = New System.Windows.Forms.Label()
        Me.SmtpServerLabel = New System.Windows.Forms.Label()
        Me.SenderLabel = New System.Windows.Forms.Label()
        Me.RecipientsLabel = New System.Windows.Forms.Label()
        Me.AlertIntervalLabel = New System.Windows.Forms.Label()
        Me.EventIdBox = New System.Windows.Forms.TextBox()
        Me.SmtpServerBox = New System.Windows.Forms.TextBox()
        Me.SenderBox = New System.Windows.Forms.TextBox()
        Me.AlertThresholdBox = New System.Windows.Forms.TextBox()
        Me.RecipientsBox = New System.Windows.Forms.RichTextBox()
        Me.DescriptionBox = New System.Windows.Forms.TextBox()
        Me.SettingsGroup = New System.Windows.Forms.GroupBox()
        Me.EventsLabel = New System.Windows.Forms.Label()
        Me.SendMailCheckBox = New System.Windows.Forms.CheckBox()
        Me.SelectButton = New System.Windows.Forms.Button()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.CancelButton = New System.Windows.Forms.Button()
        CType(Me.InputErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SettingsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'InputErrorProvider
        '
        Me.InputErrorProvider.ContainerControl = Me
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(307, 262)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 17
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'EventIdLabel
        '
        Me.EventIdLabel.AutoSize = True
        Me.EventIdLabel.Location = New System.Drawing.Point(6, 16)
        Me.EventIdLabel.Name = "Label1"
        Me.EventIdLabel.Size = New System.Drawing.Size(55, 13)
        Me.EventIdLabel.TabIndex = 1
        Me.EventIdLabel.Text = "Event ID: "
        '
        'SmtpServerLabel
        '
        Me.SmtpServerLabel.AutoSize = True
        Me.SmtpServerLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SmtpServerLabel.Location = New System.Drawing.Point(55, 61)
        Me.SmtpServerLabel.Name = "Label2"
        Me.SmtpServerLabel.Size = New System.Drawing.Size(105, 13)
        Me.SmtpServerLabel.TabIndex = 3
        Me.SmtpServerLabel.Text = "SMTP Server Name:"
        '
        'SenderLabel
        '
        Me.SenderLabel.AutoSize = True
        Me.SenderLabel.Location = New System.Drawing.Point(55, 87)
        Me.SenderLabel.Name = "Label3"
        Me.SenderLabel.Size = New System.Drawing.Size(44, 13)
        Me.SenderLabel.TabIndex = 4
        Me.SenderLabel.Text = "Sender:"
        '
        'RecipientsLabel
        '
        Me.RecipientsLabel.AutoSize = True
        Me.RecipientsLabel.Location = New System.Drawing.Point(55, 113)
        Me.RecipientsLabel.Name = "Label4"
        Me.RecipientsLabel.Size = New System.Drawing.Size(60, 13)
        Me.RecipientsLabel.TabIndex = 5
        Me.RecipientsLabel.Text = "Recipients:"
        '
        'AlertIntervalLabel
        '
        Me.AlertIntervalLabel.AutoSize = True
        Me.AlertIntervalLabel.Location = New System.Drawing.Point(55, 197)
        Me.AlertIntervalLabel.Name = "Label5"
        Me.AlertIntervalLabel.Size = New System.Drawing.Size(108, 13)
        Me.AlertIntervalLabel.TabIndex = 6
        Me.AlertIntervalLabel.Text = "Send Alerts for every:"
        '
        'EventIdBox
        '
        Me.EventIdBox.Location = New System.Drawing.Point(138, 13)
        Me.EventIdBox.Name = "txtEventID"
        Me.EventIdBox.Size = New System.Drawing.Size(230, 20)
        Me.EventIdBox.TabIndex = 8
        '
        'SmtpServerBox
        '
        Me.SmtpServerBox.Location = New System.Drawing.Point(184, 61)
        Me.SmtpServerBox.Name = "txtSMTP"
        Me.SmtpServerBox.ReadOnly = True
        Me.SmtpServerBox.Size = New System.Drawing.Size(230, 20)
        Me.SmtpServerBox.TabIndex = 11
        '
        'SenderBox
        '
        Me.SenderBox.Location = New System.Drawing.Point(184, 87)
        Me.SenderBox.Name = "txtSender"
        Me.SenderBox.ReadOnly = True
        Me.SenderBox.Size = New System.Drawing.Size(230, 20)
        Me.SenderBox.TabIndex = 12
        '
        'AlertThresholdBox
        '
        Me.AlertThresholdBox.Location = New System.Drawing.Point(184, 197)
        Me.AlertThresholdBox.Name = "txtAlertThreshold"
        Me.AlertThresholdBox.ReadOnly = True
        Me.AlertThresholdBox.Size = New System.Drawing.Size(59, 20)
        Me.AlertThresholdBox.TabIndex = 14
        '
        'RecipientsBox
        '
        Me.RecipientsBox.Enabled = False
        Me.RecipientsBox.Location = New System.Drawing.Point(184, 113)
        Me.RecipientsBox.Name = "rTxtRecipients"
        Me.RecipientsBox.Size = New System.Drawing.Size(230, 78)
        Me.RecipientsBox.TabIndex = 13
        Me.RecipientsBox.Text = ""
        '
        'DescriptionBox
        '
        Me.DescriptionBox.Location = New System.Drawing.Point(184, 220)
        Me.DescriptionBox.Name = "txtEventDesc"
        Me.DescriptionBox.ReadOnly = True
        Me.DescriptionBox.Size = New System.Drawing.Size(230, 20)
        Me.DescriptionBox.TabIndex = 15
        '
        'SettingsGroup
        '
        Me.SettingsGroup.Controls.Add(Me.EventsLabel)
        Me.SettingsGroup.Controls.Add(Me.SendMailCheckBox)
        Me.SettingsGroup.Controls.Add(Me.SelectButton)
        Me.SettingsGroup.Controls.Add(Me.DescriptionLabel)
        Me.SettingsGroup.Controls.Add(Me.DescriptionBox)
        Me.SettingsGroup.Controls.Add(Me.RecipientsBox)
        Me.SettingsGroup.Controls.Add(Me.AlertThresholdBox)
        Me.SettingsGroup.Controls.Add(Me.SenderBox)
        Me.SettingsGroup.Controls.Add(Me.SmtpServerBox)
        Me.SettingsGroup.Controls.Add(Me.EventIdBox)
        Me.SettingsGroup.Controls.Add(Me.AlertIntervalLabel)
        Me.SettingsGroup.Controls.Add(Me.RecipientsLabel)
        Me.SettingsGroup.Controls.Add(Me.SenderLabel)
        Me.SettingsGroup.Controls.Add(Me.SmtpServerLabel)
        Me.SettingsGroup.Controls.Add(Me.EventIdLabel)
        Me.SettingsGroup.Location = New System.Drawing.Point(6, 7)
        Me.SettingsGroup.Name = "GroupBox1"
        Me.SettingsGroup.Size = New System.Drawing.Size(457, 249)
        Me.SettingsGroup.TabIndex = 16
        Me.SettingsGroup.TabStop = False
        '
        'EventsLabel
        '
        Me.EventsLabel.AutoSize = True
        Me.EventsLabel.Location = New System.Drawing.Point(253, 197)
        Me.EventsLabel.Name = "Label7"
        Me.EventsLabel.Size = New System.Drawing.Size(39, 13)
        Me.EventsLabel.TabIndex = 16
        Me.EventsLabel.Text = "events"
        '
        'SendMailCheckBox
        '
        Me.SendMailCheckBox.AutoSize = True
        Me.SendMailCheckBox.Location = New System.Drawing.Point(9, 39)
        Me.SendMailCheckBox.Name = "chkSendmail"
        Me.SendMailCheckBox.Size = New System.Drawing.Size(130, 17)
        Me.SendMailCheckBox.TabIndex = 10
        Me.SendMailCheckBox.Text = "Send E-mail (Optional)"
        Me.SendMailCheckBox.UseVisualStyleBackColor = True
        '
        'SelectButton
        '
        Me.SelectButton.Location = New System.Drawing.Point(374, 13)
        Me.SelectButton.Name = "btnSearch"
        Me.SelectButton.Size = New System.Drawing.Size(75, 23)
        Me.SelectButton.TabIndex = 9
        Me.SelectButton.Text = "&Select..."
        Me.SelectButton.UseVisualStyleBackColor = True
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(55, 220)
        Me.DescriptionLabel.Name = "Label6"
        Me.DescriptionLabel.Size = New System.Drawing.Size(111, 13)
        Me.DescriptionLabel.TabIndex = 7
        Me.DescriptionLabel.Text = "Description (Optional):"
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(388, 262)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 16
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'frmAlertsConfigure
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(468, 289)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.SettingsGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAlertsConfigure"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmAlertsConfigure"
        CType(Me.InputErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SettingsGroup.ResumeLayout(False)
        Me.SettingsGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InputErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents SettingsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents DescriptionBox As System.Windows.Forms.TextBox
    Friend WithEvents RecipientsBox As System.Windows.Forms.RichTextBox
    Friend WithEvents AlertThresholdBox As System.Windows.Forms.TextBox
    Friend WithEvents SenderBox As System.Windows.Forms.TextBox
    Friend WithEvents SmtpServerBox As System.Windows.Forms.TextBox
    Friend WithEvents EventIdBox As System.Windows.Forms.TextBox
    Friend WithEvents AlertIntervalLabel As System.Windows.Forms.Label
    Friend WithEvents RecipientsLabel As System.Windows.Forms.Label
    Friend WithEvents SenderLabel As System.Windows.Forms.Label
    Friend WithEvents SmtpServerLabel As System.Windows.Forms.Label
    Friend WithEvents EventIdLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents SelectButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents SendMailCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents EventsLabel As System.Windows.Forms.Label
End Class
