Namespace Configuration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServiceAlertsForm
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ServiceAlertsForm))
    Me.PnlMain = New System.Windows.Forms.Panel()
    Me.TabAlerts = New System.Windows.Forms.TabControl()
    Me.TabSettings = New System.Windows.Forms.TabPage()
    Me.PnlData = New System.Windows.Forms.Panel()
    Me.GrdAlertSummary = New System.Windows.Forms.DataGridView()
    Me.tlstrpOperations = New System.Windows.Forms.ToolStrip()
    Me.AddNewEventIDButton = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
    Me.EditEventIDButton = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
    Me.DeleteEventIDButton = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
    Me.PropertiesButton = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
    Me.PnlEventInfo = New System.Windows.Forms.Panel()
    Me.GrdAlertsConfigured = New System.Windows.Forms.DataGridView()
    Me.pnlNoSettingsDefined = New System.Windows.Forms.Panel()
    Me.lblDescription = New System.Windows.Forms.Label()
    Me.GpboxStatus = New System.Windows.Forms.GroupBox()
    Me.LblUserNameCaption = New System.Windows.Forms.Label()
    Me.LblUserName = New System.Windows.Forms.Label()
    Me.LblDcNameCaption = New System.Windows.Forms.Label()
    Me.LblDcName = New System.Windows.Forms.Label()
    Me.tvwDomainControllers = New System.Windows.Forms.TreeView()
    Me.BtnOk = New System.Windows.Forms.Button()
    Me.PnlCommands = New System.Windows.Forms.Panel()
    Me.BtnCancel = New System.Windows.Forms.Button()
    Me.DescriptionPanel = New System.Windows.Forms.Panel()
    Me.SepTop = New System.Windows.Forms.GroupBox()
    Me.DescriptionIcon = New System.Windows.Forms.PictureBox()
    Me.DescriptionLabel = New System.Windows.Forms.Label()
    Me.lblSeparator = New System.Windows.Forms.Label()
    Me.CtxMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.CtxAddDc = New System.Windows.Forms.ToolStripMenuItem()
    Me.CtxConnectAs = New System.Windows.Forms.ToolStripMenuItem()
    Me.CtxRemove = New System.Windows.Forms.ToolStripMenuItem()
    Me.PnlMain.SuspendLayout()
    Me.TabAlerts.SuspendLayout()
    Me.TabSettings.SuspendLayout()
    Me.PnlData.SuspendLayout()
    CType(Me.GrdAlertSummary, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.tlstrpOperations.SuspendLayout()
    Me.PnlEventInfo.SuspendLayout()
    CType(Me.GrdAlertsConfigured, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.pnlNoSettingsDefined.SuspendLayout()
    Me.GpboxStatus.SuspendLayout()
    Me.PnlCommands.SuspendLayout()
    Me.DescriptionPanel.SuspendLayout()
    CType(Me.DescriptionIcon, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.CtxMenuStrip.SuspendLayout()
    Me.SuspendLayout()
    '
    'PnlMain
    '
    Me.PnlMain.Controls.Add(Me.TabAlerts)
    Me.PnlMain.Location = New System.Drawing.Point(2, 60)
    Me.PnlMain.Name = "pnlMain"
    Me.PnlMain.Size = New System.Drawing.Size(736, 307)
    Me.PnlMain.TabIndex = 0
    '
    'TabAlerts
    '
    Me.TabAlerts.Controls.Add(Me.TabSettings)
    Me.TabAlerts.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TabAlerts.Location = New System.Drawing.Point(0, 0)
    Me.TabAlerts.Name = "tbctrlAlerts"
    Me.TabAlerts.SelectedIndex = 0
    Me.TabAlerts.Size = New System.Drawing.Size(736, 307)
    Me.TabAlerts.TabIndex = 0
    '
    'TabSettings
    '
    Me.TabSettings.Controls.Add(Me.PnlData)
    Me.TabSettings.Controls.Add(Me.tvwDomainControllers)
    Me.TabSettings.Location = New System.Drawing.Point(4, 22)
    Me.TabSettings.Name = "tbpgSettings"
    Me.TabSettings.Padding = New System.Windows.Forms.Padding(3)
    Me.TabSettings.Size = New System.Drawing.Size(728, 281)
    Me.TabSettings.TabIndex = 0
    Me.TabSettings.Text = "Alerts settings"
    Me.TabSettings.UseVisualStyleBackColor = True
    '
    'PnlData
    '
    Me.PnlData.Controls.Add(Me.GrdAlertSummary)
    Me.PnlData.Controls.Add(Me.tlstrpOperations)
    Me.PnlData.Controls.Add(Me.PnlEventInfo)
    Me.PnlData.Controls.Add(Me.GpboxStatus)
    Me.PnlData.Location = New System.Drawing.Point(199, 2)
    Me.PnlData.Name = "pnlData"
    Me.PnlData.Size = New System.Drawing.Size(529, 270)
    Me.PnlData.TabIndex = 2
    '
    'GrdAlertSummary
    '
    Me.GrdAlertSummary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.GrdAlertSummary.Location = New System.Drawing.Point(12, 60)
    Me.GrdAlertSummary.Name = "grdAlertSummary"
    Me.GrdAlertSummary.Size = New System.Drawing.Size(27, 12)
    Me.GrdAlertSummary.TabIndex = 4
    '
    'tlstrpOperations
    '
    Me.tlstrpOperations.Dock = System.Windows.Forms.DockStyle.None
    Me.tlstrpOperations.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
    Me.tlstrpOperations.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddNewEventIDButton, Me.ToolStripSeparator1, Me.EditEventIDButton, Me.ToolStripSeparator2, Me.DeleteEventIDButton, Me.ToolStripSeparator3, Me.PropertiesButton, Me.ToolStripSeparator4})
    Me.tlstrpOperations.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
    Me.tlstrpOperations.Location = New System.Drawing.Point(273, 56)
    Me.tlstrpOperations.Name = "tlstrpOperations"
    Me.tlstrpOperations.Size = New System.Drawing.Size(283, 25)
    Me.tlstrpOperations.TabIndex = 2
    '
    'AddNewEventIDButton
    '
    Me.AddNewEventIDButton.Image = CType(resources.GetObject("AddNewEventIDButton.Image"), System.Drawing.Image)
    Me.AddNewEventIDButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.AddNewEventIDButton.Name = "AddNewEventIDButton"
    Me.AddNewEventIDButton.Size = New System.Drawing.Size(46, 22)
    Me.AddNewEventIDButton.Tag = ""
    Me.AddNewEventIDButton.Text = "&Add"
    Me.AddNewEventIDButton.ToolTipText = "New Event ID (ALT + A)"
    '
    'ToolStripSeparator1
    '
    Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
    Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
    '
    'EditEventIDButton
    '
    Me.EditEventIDButton.Image = CType(resources.GetObject("EditEventIDButton.Image"), System.Drawing.Image)
    Me.EditEventIDButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.EditEventIDButton.Name = "EditEventIDButton"
    Me.EditEventIDButton.Size = New System.Drawing.Size(45, 22)
    Me.EditEventIDButton.Tag = ""
    Me.EditEventIDButton.Text = "&Edit"
    Me.EditEventIDButton.ToolTipText = "Edit Event ID (ALT + E)"
    '
    'ToolStripSeparator2
    '
    Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
    Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
    '
    'DeleteEventIDButton
    '
    Me.DeleteEventIDButton.Image = CType(resources.GetObject("DeleteEventIDButton.Image"), System.Drawing.Image)
    Me.DeleteEventIDButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.DeleteEventIDButton.Name = "DeleteEventIDButton"
    Me.DeleteEventIDButton.Size = New System.Drawing.Size(58, 22)
    Me.DeleteEventIDButton.Tag = ""
    Me.DeleteEventIDButton.Text = "&Delete"
    Me.DeleteEventIDButton.ToolTipText = "Delete Event ID (ALT + D)"
    '
    'ToolStripSeparator3
    '
    Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
    Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
    '
    'PropertiesButton
    '
    Me.PropertiesButton.Image = CType(resources.GetObject("PropertiesButton.Image"), System.Drawing.Image)
    Me.PropertiesButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.PropertiesButton.Name = "PropertiesButton"
    Me.PropertiesButton.Size = New System.Drawing.Size(76, 22)
    Me.PropertiesButton.Tag = "Properties"
    Me.PropertiesButton.Text = "&Properties"
    Me.PropertiesButton.ToolTipText = "Properties (ALT + P)"
    '
    'ToolStripSeparator4
    '
    Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
    Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
    '
    'PnlEventInfo
    '
    Me.PnlEventInfo.Controls.Add(Me.GrdAlertsConfigured)
    Me.PnlEventInfo.Controls.Add(Me.pnlNoSettingsDefined)
    Me.PnlEventInfo.Location = New System.Drawing.Point(4, 82)
    Me.PnlEventInfo.Name = "pnlEventInfo"
    Me.PnlEventInfo.Size = New System.Drawing.Size(526, 188)
    Me.PnlEventInfo.TabIndex = 3
    '
    'GrdAlertsConfigured
    '
    Me.GrdAlertsConfigured.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.GrdAlertsConfigured.Location = New System.Drawing.Point(71, 127)
    Me.GrdAlertsConfigured.Name = "grdAlertsConfigured"
    Me.GrdAlertsConfigured.Size = New System.Drawing.Size(42, 32)
    Me.GrdAlertsConfigured.TabIndex = 0
    '
    'pnlNoSettingsDefined
    '
    Me.pnlNoSettingsDefined.BackColor = System.Drawing.SystemColors.Control
    Me.pnlNoSettingsDefined.Controls.Add(Me.lblDescription)
    Me.pnlNoSettingsDefined.Cursor = System.Windows.Forms.Cursors.Default
    Me.pnlNoSettingsDefined.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.pnlNoSettingsDefined.ForeColor = System.Drawing.SystemColors.ControlText
    Me.pnlNoSettingsDefined.Location = New System.Drawing.Point(83, 47)
    Me.pnlNoSettingsDefined.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
    Me.pnlNoSettingsDefined.Name = "pnlNoSettingsDefined"
    Me.pnlNoSettingsDefined.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.pnlNoSettingsDefined.Size = New System.Drawing.Size(367, 38)
    Me.pnlNoSettingsDefined.TabIndex = 1
    '
    'lblDescription
    '
    Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
    Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblDescription.Location = New System.Drawing.Point(6, 13)
    Me.lblDescription.Name = "lblDescription"
    Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblDescription.Size = New System.Drawing.Size(359, 18)
    Me.lblDescription.TabIndex = 0
    Me.lblDescription.Text = "[No alerts settings defined]"
    Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'GpboxStatus
    '
    Me.GpboxStatus.Controls.Add(Me.LblUserNameCaption)
    Me.GpboxStatus.Controls.Add(Me.LblUserName)
    Me.GpboxStatus.Controls.Add(Me.LblDcNameCaption)
    Me.GpboxStatus.Controls.Add(Me.LblDcName)
    Me.GpboxStatus.Location = New System.Drawing.Point(2, -5)
    Me.GpboxStatus.Name = "gpboxStatus"
    Me.GpboxStatus.Size = New System.Drawing.Size(523, 54)
    Me.GpboxStatus.TabIndex = 0
    Me.GpboxStatus.TabStop = False
    '
    'LblUserNameCaption
    '
    Me.LblUserNameCaption.AutoSize = True
    Me.LblUserNameCaption.Location = New System.Drawing.Point(6, 38)
    Me.LblUserNameCaption.Name = "Label3"
    Me.LblUserNameCaption.Size = New System.Drawing.Size(63, 13)
    Me.LblUserNameCaption.TabIndex = 0
    Me.LblUserNameCaption.Text = "User Name:"
    '
    'LblUserName
    '
    Me.LblUserName.AutoSize = True
    Me.LblUserName.Location = New System.Drawing.Point(134, 38)
    Me.LblUserName.Name = "lblUserName"
    Me.LblUserName.Size = New System.Drawing.Size(39, 13)
    Me.LblUserName.TabIndex = 0
    Me.LblUserName.Text = "Label4"
    '
    'LblDcNameCaption
    '
    Me.LblDcNameCaption.AutoSize = True
    Me.LblDcNameCaption.Location = New System.Drawing.Point(6, 14)
    Me.LblDcNameCaption.Name = "Label1"
    Me.LblDcNameCaption.Size = New System.Drawing.Size(124, 13)
    Me.LblDcNameCaption.TabIndex = 0
    Me.LblDcNameCaption.Text = "Domain Controller Name:"
    '
    'LblDcName
    '
    Me.LblDcName.AutoSize = True
    Me.LblDcName.Location = New System.Drawing.Point(134, 14)
    Me.LblDcName.Name = "lblDCName"
    Me.LblDcName.Size = New System.Drawing.Size(39, 13)
    Me.LblDcName.TabIndex = 0
    Me.LblDcName.Text = "Label4"
    '
    'tvwDomainControllers
    '
    Me.tvwDomainControllers.HideSelection = False
    Me.tvwDomainControllers.Indent = 20
    Me.tvwDomainControllers.ItemHeight = 18
    Me.tvwDomainControllers.Location = New System.Drawing.Point(5, 2)
    Me.tvwDomainControllers.Name = "tvwDomainControllers"
    Me.tvwDomainControllers.Size = New System.Drawing.Size(191, 270)
    Me.tvwDomainControllers.TabIndex = 1
    '
    'BtnOk
    '
    Me.BtnOk.Location = New System.Drawing.Point(578, 3)
    Me.BtnOk.Name = "btnOK"
    Me.BtnOk.Size = New System.Drawing.Size(75, 23)
    Me.BtnOk.TabIndex = 0
    Me.BtnOk.Text = "&OK"
    Me.BtnOk.UseVisualStyleBackColor = True
    '
    'PnlCommands
    '
    Me.PnlCommands.Controls.Add(Me.BtnCancel)
    Me.PnlCommands.Controls.Add(Me.BtnOk)
    Me.PnlCommands.Location = New System.Drawing.Point(2, 375)
    Me.PnlCommands.Name = "pnlCommands"
    Me.PnlCommands.Size = New System.Drawing.Size(736, 27)
    Me.PnlCommands.TabIndex = 13
    '
    'BtnCancel
    '
    Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.BtnCancel.Location = New System.Drawing.Point(659, 3)
    Me.BtnCancel.Name = "btnCancel"
    Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
    Me.BtnCancel.TabIndex = 1
    Me.BtnCancel.Text = "&Cancel"
    Me.BtnCancel.UseVisualStyleBackColor = True
    '
    'DescriptionPanel
    '
    Me.DescriptionPanel.BackgroundImage = CType(resources.GetObject("DescriptionPanel.BackgroundImage"), System.Drawing.Image)
    Me.DescriptionPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
    Me.DescriptionPanel.Controls.Add(Me.SepTop)
    Me.DescriptionPanel.Controls.Add(Me.DescriptionIcon)
    Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
    Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
    Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
    Me.DescriptionPanel.Name = "DescriptionPanel"
    Me.DescriptionPanel.Size = New System.Drawing.Size(742, 54)
    Me.DescriptionPanel.TabIndex = 14
    '
    'SepTop
    '
    Me.SepTop.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.SepTop.Location = New System.Drawing.Point(0, 51)
    Me.SepTop.Name = "SepTop"
    Me.SepTop.Size = New System.Drawing.Size(742, 3)
    Me.SepTop.TabIndex = 0
    Me.SepTop.TabStop = False
    '
    'DescriptionIcon
    '
    Me.DescriptionIcon.BackColor = System.Drawing.Color.WhiteSmoke
    Me.DescriptionIcon.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
    Me.DescriptionIcon.Location = New System.Drawing.Point(13, 13)
    Me.DescriptionIcon.Name = "PictureBox1"
    Me.DescriptionIcon.Size = New System.Drawing.Size(32, 32)
    Me.DescriptionIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.DescriptionIcon.TabIndex = 1
    Me.DescriptionIcon.TabStop = False
    '
    'DescriptionLabel
    '
    Me.DescriptionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.DescriptionLabel.BackColor = System.Drawing.Color.Transparent
    Me.DescriptionLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.DescriptionLabel.Location = New System.Drawing.Point(65, 6)
    Me.DescriptionLabel.Name = "DescriptionLabel"
    Me.DescriptionLabel.Size = New System.Drawing.Size(674, 41)
    Me.DescriptionLabel.TabIndex = 1
    Me.DescriptionLabel.Text = resources.GetString("DescriptionLabel.Text")
    '
    'lblSeparator
    '
    Me.lblSeparator.BackColor = System.Drawing.SystemColors.Control
    Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.lblSeparator.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblSeparator.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblSeparator.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblSeparator.Location = New System.Drawing.Point(2, 370)
    Me.lblSeparator.Name = "lblSeparator"
    Me.lblSeparator.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblSeparator.Size = New System.Drawing.Size(736, 3)
    Me.lblSeparator.TabIndex = 22
    Me.lblSeparator.Text = "Separator"
    '
    'CtxMenuStrip
    '
    Me.CtxMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CtxAddDc, Me.CtxConnectAs, Me.CtxRemove})
    Me.CtxMenuStrip.Name = "CtMenuStrip"
    Me.CtxMenuStrip.Size = New System.Drawing.Size(208, 70)
    '
    'CtxAddDc
    '
    Me.CtxAddDc.Name = "ctxAddDC"
    Me.CtxAddDc.Size = New System.Drawing.Size(207, 22)
    Me.CtxAddDc.Text = "Add Domain Controller ..."
    '
    'CtxConnectAs
    '
    Me.CtxConnectAs.Name = "ctxConnectAs"
    Me.CtxConnectAs.Size = New System.Drawing.Size(207, 22)
    Me.CtxConnectAs.Text = "Connect As ..."
    '
    'CtxRemove
    '
    Me.CtxRemove.Name = "ctxRemove"
    Me.CtxRemove.Size = New System.Drawing.Size(207, 22)
    Me.CtxRemove.Text = "Remove ..."
    Me.CtxRemove.Visible = False
    '
    'ServiceAlertsForm
    '
    Me.AcceptButton = Me.BtnOk
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.BtnCancel
    Me.ClientSize = New System.Drawing.Size(742, 407)
    Me.Controls.Add(Me.lblSeparator)
    Me.Controls.Add(Me.DescriptionPanel)
    Me.Controls.Add(Me.PnlCommands)
    Me.Controls.Add(Me.PnlMain)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmServiceAlerts"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.PnlMain.ResumeLayout(False)
    Me.TabAlerts.ResumeLayout(False)
    Me.TabSettings.ResumeLayout(False)
    Me.PnlData.ResumeLayout(False)
    Me.PnlData.PerformLayout()
    CType(Me.GrdAlertSummary, System.ComponentModel.ISupportInitialize).EndInit()
    Me.tlstrpOperations.ResumeLayout(False)
    Me.tlstrpOperations.PerformLayout()
    Me.PnlEventInfo.ResumeLayout(False)
    CType(Me.GrdAlertsConfigured, System.ComponentModel.ISupportInitialize).EndInit()
    Me.pnlNoSettingsDefined.ResumeLayout(False)
    Me.GpboxStatus.ResumeLayout(False)
    Me.GpboxStatus.PerformLayout()
    Me.PnlCommands.ResumeLayout(False)
    Me.DescriptionPanel.ResumeLayout(False)
    Me.DescriptionPanel.PerformLayout()
    CType(Me.DescriptionIcon, System.ComponentModel.ISupportInitialize).EndInit()
    Me.CtxMenuStrip.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents PnlMain As System.Windows.Forms.Panel
  Friend WithEvents BtnOk As System.Windows.Forms.Button
  Friend WithEvents PnlCommands As System.Windows.Forms.Panel
  Friend WithEvents BtnCancel As System.Windows.Forms.Button
  Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
  Friend WithEvents SepTop As System.Windows.Forms.GroupBox
  Friend WithEvents DescriptionIcon As System.Windows.Forms.PictureBox
  Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
  Public WithEvents lblSeparator As System.Windows.Forms.Label
  Friend WithEvents CtxMenuStrip As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents CtxAddDc As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents CtxConnectAs As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents CtxRemove As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents TabAlerts As System.Windows.Forms.TabControl
  Friend WithEvents TabSettings As System.Windows.Forms.TabPage
  Public WithEvents tvwDomainControllers As System.Windows.Forms.TreeView
  Friend WithEvents PnlData As System.Windows.Forms.Panel
  Friend WithEvents GrdAlertSummary As System.Windows.Forms.DataGridView
  Public WithEvents tlstrpOperations As System.Windows.Forms.ToolStrip
  Public WithEvents AddNewEventIDButton As System.Windows.Forms.ToolStripButton
  Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
  Public WithEvents EditEventIDButton As System.Windows.Forms.ToolStripButton
  Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
  Public WithEvents DeleteEventIDButton As System.Windows.Forms.ToolStripButton
  Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
  Public WithEvents PropertiesButton As System.Windows.Forms.ToolStripButton
  Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents PnlEventInfo As System.Windows.Forms.Panel
  Friend WithEvents GrdAlertsConfigured As System.Windows.Forms.DataGridView
  Public WithEvents pnlNoSettingsDefined As System.Windows.Forms.Panel
  Public WithEvents lblDescription As System.Windows.Forms.Label
  Friend WithEvents GpboxStatus As System.Windows.Forms.GroupBox
  Friend WithEvents LblUserNameCaption As System.Windows.Forms.Label
  Friend WithEvents LblUserName As System.Windows.Forms.Label
  Friend WithEvents LblDcNameCaption As System.Windows.Forms.Label
  Friend WithEvents LblDcName As System.Windows.Forms.Label
End Class
End Namespace
