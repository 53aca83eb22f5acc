<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDCSelection
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDCSelection))
        Me.optBindOption2 = New System.Windows.Forms.RadioButton()
        Me.optBindOption1 = New System.Windows.Forms.RadioButton()
        Me.txtSpecifiedDCName = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdRefreshDomains = New System.Windows.Forms.Button()
        Me.fraBanner = New System.Windows.Forms.Panel()
        Me.BannerPictureBox = New System.Windows.Forms.PictureBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.cboDomain = New System.Windows.Forms.ComboBox()
        Me.lblSpecifyDCName = New System.Windows.Forms.Label()
        Me.lblSelectDCName = New System.Windows.Forms.Label()
        Me.cboDomainController = New System.Windows.Forms.ComboBox()
        Me.lblNetBiosNote = New System.Windows.Forms.Label()
        Me.lblSelectDomainName = New System.Windows.Forms.Label()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.chkConnectAs = New System.Windows.Forms.CheckBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.EventViewerCheckBox = New System.Windows.Forms.CheckBox()
        Me.EventLogsGroupBox = New System.Windows.Forms.GroupBox()
        Me.AuditLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.ChangeScopeButton = New System.Windows.Forms.Button()
        Me.IncludeGpoCheckBox = New System.Windows.Forms.CheckBox()
        Me.fraBanner.SuspendLayout()
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EventLogsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'optBindOption2
        '
        Me.optBindOption2.AutoSize = True
        Me.optBindOption2.Location = New System.Drawing.Point(8, 106)
        Me.optBindOption2.Name = "optBindOption2"
        Me.optBindOption2.Size = New System.Drawing.Size(141, 17)
        Me.optBindOption2.TabIndex = 18
        Me.optBindOption2.TabStop = True
        Me.optBindOption2.Text = "S&elect Domain Controller"
        Me.optBindOption2.UseVisualStyleBackColor = True
        '
        'optBindOption1
        '
        Me.optBindOption1.AutoSize = True
        Me.optBindOption1.Location = New System.Drawing.Point(8, 62)
        Me.optBindOption1.Name = "optBindOption1"
        Me.optBindOption1.Size = New System.Drawing.Size(146, 17)
        Me.optBindOption1.TabIndex = 17
        Me.optBindOption1.TabStop = True
        Me.optBindOption1.Text = "Specif&y Domain Controller"
        Me.optBindOption1.UseVisualStyleBackColor = True
        '
        'txtSpecifiedDCName
        '
        Me.txtSpecifiedDCName.AcceptsReturn = True
        Me.txtSpecifiedDCName.BackColor = System.Drawing.SystemColors.Window
        Me.txtSpecifiedDCName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSpecifiedDCName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSpecifiedDCName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSpecifiedDCName.Location = New System.Drawing.Point(114, 83)
        Me.txtSpecifiedDCName.MaxLength = 64
        Me.txtSpecifiedDCName.Name = "txtSpecifiedDCName"
        Me.txtSpecifiedDCName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSpecifiedDCName.Size = New System.Drawing.Size(189, 20)
        Me.txtSpecifiedDCName.TabIndex = 3
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(230, 369)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 23)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(315, 369)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 23)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdRefreshDomains
        '
        Me.cmdRefreshDomains.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshDomains.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRefreshDomains.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRefreshDomains.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshDomains.Location = New System.Drawing.Point(315, 124)
        Me.cmdRefreshDomains.Name = "cmdRefreshDomains"
        Me.cmdRefreshDomains.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRefreshDomains.Size = New System.Drawing.Size(73, 23)
        Me.cmdRefreshDomains.TabIndex = 8
        Me.cmdRefreshDomains.Text = "&Refresh"
        Me.cmdRefreshDomains.UseVisualStyleBackColor = False
        '
        'fraBanner
        '
        Me.fraBanner.BackColor = System.Drawing.SystemColors.Window
        Me.fraBanner.BackgroundImage = CType(resources.GetObject("fraBanner.BackgroundImage"), System.Drawing.Image)
        Me.fraBanner.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.fraBanner.Controls.Add(Me.BannerPictureBox)
        Me.fraBanner.Controls.Add(Me.lblDescription)
        Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraBanner.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraBanner.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraBanner.Location = New System.Drawing.Point(0, 0)
        Me.fraBanner.Name = "fraBanner"
        Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraBanner.Size = New System.Drawing.Size(400, 50)
        Me.fraBanner.TabIndex = 0
        '
        'BannerPictureBox
        '
        Me.BannerPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.BannerPictureBox.ErrorImage = Nothing
        Me.BannerPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.BannerPictureBox.Location = New System.Drawing.Point(4, 12)
        Me.BannerPictureBox.Name = "PictureBox1"
        Me.BannerPictureBox.Size = New System.Drawing.Size(27, 31)
        Me.BannerPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.BannerPictureBox.TabIndex = 21
        Me.BannerPictureBox.TabStop = False
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(33, 4)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(355, 43)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = resources.GetString("lblDescription.Text")
        '
        'cboDomain
        '
        Me.cboDomain.BackColor = System.Drawing.SystemColors.Window
        Me.cboDomain.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboDomain.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDomain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDomain.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboDomain.Location = New System.Drawing.Point(114, 124)
        Me.cboDomain.Name = "cboDomain"
        Me.cboDomain.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboDomain.Size = New System.Drawing.Size(189, 21)
        Me.cboDomain.TabIndex = 5
        '
        'lblSpecifyDCName
        '
        Me.lblSpecifyDCName.BackColor = System.Drawing.SystemColors.Control
        Me.lblSpecifyDCName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSpecifyDCName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpecifyDCName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSpecifyDCName.Location = New System.Drawing.Point(31, 86)
        Me.lblSpecifyDCName.Name = "lblSpecifyDCName"
        Me.lblSpecifyDCName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSpecifyDCName.Size = New System.Drawing.Size(58, 16)
        Me.lblSpecifyDCName.TabIndex = 2
        Me.lblSpecifyDCName.Text = "&DC Name:"
        '
        'lblSelectDCName
        '
        Me.lblSelectDCName.AutoSize = True
        Me.lblSelectDCName.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelectDCName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelectDCName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectDCName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectDCName.Location = New System.Drawing.Point(29, 152)
        Me.lblSelectDCName.Name = "lblSelectDCName"
        Me.lblSelectDCName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelectDCName.Size = New System.Drawing.Size(56, 13)
        Me.lblSelectDCName.TabIndex = 6
        Me.lblSelectDCName.Text = "&DC Name:"
        '
        'cboDomainController
        '
        Me.cboDomainController.BackColor = System.Drawing.SystemColors.Window
        Me.cboDomainController.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboDomainController.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDomainController.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDomainController.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboDomainController.Location = New System.Drawing.Point(114, 149)
        Me.cboDomainController.Name = "cboDomainController"
        Me.cboDomainController.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboDomainController.Size = New System.Drawing.Size(189, 21)
        Me.cboDomainController.TabIndex = 7
        '
        'lblNetBiosNote
        '
        Me.lblNetBiosNote.AutoSize = True
        Me.lblNetBiosNote.BackColor = System.Drawing.SystemColors.Control
        Me.lblNetBiosNote.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNetBiosNote.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNetBiosNote.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNetBiosNote.Location = New System.Drawing.Point(31, 178)
        Me.lblNetBiosNote.Name = "lblNetBiosNote"
        Me.lblNetBiosNote.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNetBiosNote.Size = New System.Drawing.Size(307, 13)
        Me.lblNetBiosNote.TabIndex = 9
        Me.lblNetBiosNote.Text = "Note: This option requires NetBIOS over TCP/IP to be enabled."
        '
        'lblSelectDomainName
        '
        Me.lblSelectDomainName.AutoSize = True
        Me.lblSelectDomainName.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelectDomainName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelectDomainName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectDomainName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectDomainName.Location = New System.Drawing.Point(29, 128)
        Me.lblSelectDomainName.Name = "lblSelectDomainName"
        Me.lblSelectDomainName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelectDomainName.Size = New System.Drawing.Size(77, 13)
        Me.lblSelectDomainName.TabIndex = 4
        Me.lblSelectDomainName.Text = "Do&main Name:"
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.Color.White
        Me.Frame1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(0, 50)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(400, 2)
        Me.Frame1.TabIndex = 1
        Me.Frame1.TabStop = False
        '
        'txtPassword
        '
        Me.txtPassword.AcceptsReturn = True
        Me.txtPassword.BackColor = System.Drawing.SystemColors.Window
        Me.txtPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPassword.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtPassword.Location = New System.Drawing.Point(107, 251)
        Me.txtPassword.MaxLength = 0
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPassword.Size = New System.Drawing.Size(196, 20)
        Me.txtPassword.TabIndex = 14
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'txtUserName
        '
        Me.txtUserName.AcceptsReturn = True
        Me.txtUserName.BackColor = System.Drawing.SystemColors.Window
        Me.txtUserName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUserName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUserName.Location = New System.Drawing.Point(107, 227)
        Me.txtUserName.MaxLength = 0
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUserName.Size = New System.Drawing.Size(196, 20)
        Me.txtUserName.TabIndex = 12
        '
        'chkConnectAs
        '
        Me.chkConnectAs.AutoSize = True
        Me.chkConnectAs.BackColor = System.Drawing.SystemColors.Control
        Me.chkConnectAs.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkConnectAs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkConnectAs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkConnectAs.Location = New System.Drawing.Point(10, 205)
        Me.chkConnectAs.Name = "chkConnectAs"
        Me.chkConnectAs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkConnectAs.Size = New System.Drawing.Size(81, 17)
        Me.chkConnectAs.TabIndex = 10
        Me.chkConnectAs.Text = "Connect &As"
        Me.chkConnectAs.UseVisualStyleBackColor = False
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.BackColor = System.Drawing.SystemColors.Control
        Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPassword.Location = New System.Drawing.Point(42, 253)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPassword.Size = New System.Drawing.Size(59, 13)
        Me.lblPassword.TabIndex = 13
        Me.lblPassword.Text = "&Password: "
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserName.Location = New System.Drawing.Point(42, 231)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserName.Size = New System.Drawing.Size(66, 13)
        Me.lblUserName.TabIndex = 11
        Me.lblUserName.Text = "User &Name: "
        '
        'EventViewerCheckBox
        '
        Me.EventViewerCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EventViewerCheckBox.Location = New System.Drawing.Point(3, 16)
        Me.EventViewerCheckBox.Name = "chkEventViewer"
        Me.EventViewerCheckBox.Size = New System.Drawing.Size(374, 31)
        Me.EventViewerCheckBox.TabIndex = 19
        Me.EventViewerCheckBox.Text = "Use Security event log in DC to retrieve additional change data (Who && When)."
        Me.EventViewerCheckBox.UseVisualStyleBackColor = True
        '
        'EventLogsGroupBox
        '
        Me.EventLogsGroupBox.BackColor = System.Drawing.SystemColors.Control
        Me.EventLogsGroupBox.Controls.Add(Me.AuditLinkLabel)
        Me.EventLogsGroupBox.Controls.Add(Me.EventViewerCheckBox)
        Me.EventLogsGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EventLogsGroupBox.ForeColor = System.Drawing.Color.Black
        Me.EventLogsGroupBox.Location = New System.Drawing.Point(5, 277)
        Me.EventLogsGroupBox.Name = "gpBoxEventLogs"
        Me.EventLogsGroupBox.Size = New System.Drawing.Size(383, 59)
        Me.EventLogsGroupBox.TabIndex = 20
        Me.EventLogsGroupBox.TabStop = False
        Me.EventLogsGroupBox.Text = "Additional change data (Windows Server 2008 or later only)"
        '
        'AuditLinkLabel
        '
        Me.AuditLinkLabel.AutoSize = True
        Me.AuditLinkLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AuditLinkLabel.Location = New System.Drawing.Point(199, 40)
        Me.AuditLinkLabel.Name = "LinkLabel1"
        Me.AuditLinkLabel.Size = New System.Drawing.Size(174, 13)
        Me.AuditLinkLabel.TabIndex = 20
        Me.AuditLinkLabel.TabStop = True
        Me.AuditLinkLabel.Text = "Note: requires enabling AD auditing"
        '
        'ChangeScopeButton
        '
        Me.ChangeScopeButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChangeScopeButton.Location = New System.Drawing.Point(2, 369)
        Me.ChangeScopeButton.Name = "cmdChangeScope"
        Me.ChangeScopeButton.Size = New System.Drawing.Size(100, 23)
        Me.ChangeScopeButton.TabIndex = 2
        Me.ChangeScopeButton.Text = "Tracking Scope"
        Me.ChangeScopeButton.UseVisualStyleBackColor = True
        '
        'IncludeGpoCheckBox
        '
        Me.IncludeGpoCheckBox.AutoSize = True
        Me.IncludeGpoCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IncludeGpoCheckBox.Location = New System.Drawing.Point(10, 342)
        Me.IncludeGpoCheckBox.Name = "chkIncludeGPO"
        Me.IncludeGpoCheckBox.Size = New System.Drawing.Size(227, 17)
        Me.IncludeGpoCheckBox.TabIndex = 21
        Me.IncludeGpoCheckBox.Text = "Track Group Policy Object changes (GPO)"
        Me.IncludeGpoCheckBox.UseVisualStyleBackColor = True
        '
        'frmDCSelection
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(400, 401)
        Me.Controls.Add(Me.IncludeGpoCheckBox)
        Me.Controls.Add(Me.ChangeScopeButton)
        Me.Controls.Add(Me.EventLogsGroupBox)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.chkConnectAs)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.optBindOption2)
        Me.Controls.Add(Me.optBindOption1)
        Me.Controls.Add(Me.txtSpecifiedDCName)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdRefreshDomains)
        Me.Controls.Add(Me.fraBanner)
        Me.Controls.Add(Me.cboDomain)
        Me.Controls.Add(Me.lblSpecifyDCName)
        Me.Controls.Add(Me.lblSelectDCName)
        Me.Controls.Add(Me.cboDomainController)
        Me.Controls.Add(Me.lblNetBiosNote)
        Me.Controls.Add(Me.lblSelectDomainName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDCSelection"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Domain"
        Me.fraBanner.ResumeLayout(False)
        Me.fraBanner.PerformLayout()
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EventLogsGroupBox.ResumeLayout(False)
        Me.EventLogsGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents optBindOption2 As System.Windows.Forms.RadioButton
    Public WithEvents optBindOption1 As System.Windows.Forms.RadioButton
    Public WithEvents txtSpecifiedDCName As System.Windows.Forms.TextBox
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdRefreshDomains As System.Windows.Forms.Button
    Public WithEvents fraBanner As System.Windows.Forms.Panel
    Friend WithEvents BannerPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents cboDomain As System.Windows.Forms.ComboBox
    Public WithEvents lblSpecifyDCName As System.Windows.Forms.Label
    Public WithEvents lblSelectDCName As System.Windows.Forms.Label
    Public WithEvents cboDomainController As System.Windows.Forms.ComboBox
    Public WithEvents lblNetBiosNote As System.Windows.Forms.Label
    Public WithEvents lblSelectDomainName As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents txtPassword As System.Windows.Forms.TextBox
    Public WithEvents txtUserName As System.Windows.Forms.TextBox
    Public WithEvents chkConnectAs As System.Windows.Forms.CheckBox
    Public WithEvents lblPassword As System.Windows.Forms.Label
    Public WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents EventViewerCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents EventLogsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ChangeScopeButton As System.Windows.Forms.Button
    Friend WithEvents IncludeGpoCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AuditLinkLabel As System.Windows.Forms.LinkLabel
#End Region
End Class
