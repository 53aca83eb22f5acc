<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmContainerOptions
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

	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents frsSeperator As System.Windows.Forms.GroupBox
	Public WithEvents chkIncludeSubContainers As System.Windows.Forms.CheckBox
	Public WithEvents txtContainerPath As System.Windows.Forms.TextBox
	Public WithEvents lblContainerPath As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.frsSeperator = New System.Windows.Forms.GroupBox()
		Me.chkIncludeSubContainers = New System.Windows.Forms.CheckBox()
		Me.txtContainerPath = New System.Windows.Forms.TextBox()
		Me.lblContainerPath = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(285, 90)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(65, 23)
		Me.cmdCancel.TabIndex = 10
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = False
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(215, 90)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(65, 23)
		Me.cmdOK.TabIndex = 9
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		'
		'frsSeperator
		'
		Me.frsSeperator.BackColor = System.Drawing.SystemColors.Control
		Me.frsSeperator.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.frsSeperator.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frsSeperator.Location = New System.Drawing.Point(-7, 82)
		Me.frsSeperator.Name = "frsSeperator"
		Me.frsSeperator.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frsSeperator.Size = New System.Drawing.Size(377, 2)
		Me.frsSeperator.TabIndex = 11
		Me.frsSeperator.TabStop = False
		'
		'chkIncludeSubContainers
		'
		Me.chkIncludeSubContainers.AutoSize = True
		Me.chkIncludeSubContainers.BackColor = System.Drawing.SystemColors.Control
		Me.chkIncludeSubContainers.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkIncludeSubContainers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkIncludeSubContainers.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkIncludeSubContainers.Location = New System.Drawing.Point(-1, 58)
		Me.chkIncludeSubContainers.Name = "chkIncludeSubContainers"
		Me.chkIncludeSubContainers.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkIncludeSubContainers.Size = New System.Drawing.Size(133, 17)
		Me.chkIncludeSubContainers.TabIndex = 8
		Me.chkIncludeSubContainers.Text = "&Include sub-containers"
		Me.chkIncludeSubContainers.UseVisualStyleBackColor = False
		'
		'txtContainerPath
		'
		Me.txtContainerPath.AcceptsReturn = True
		Me.txtContainerPath.BackColor = System.Drawing.SystemColors.Window
		Me.txtContainerPath.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtContainerPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtContainerPath.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtContainerPath.Location = New System.Drawing.Point(79, 6)
		Me.txtContainerPath.MaxLength = 0
		Me.txtContainerPath.Multiline = True
		Me.txtContainerPath.Name = "txtContainerPath"
		Me.txtContainerPath.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtContainerPath.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtContainerPath.Size = New System.Drawing.Size(271, 43)
		Me.txtContainerPath.TabIndex = 7
		'
		'lblContainerPath
		'
		Me.lblContainerPath.AutoSize = True
		Me.lblContainerPath.BackColor = System.Drawing.SystemColors.Control
		Me.lblContainerPath.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblContainerPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblContainerPath.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblContainerPath.Location = New System.Drawing.Point(-1, 8)
		Me.lblContainerPath.Name = "lblContainerPath"
		Me.lblContainerPath.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblContainerPath.Size = New System.Drawing.Size(80, 13)
		Me.lblContainerPath.TabIndex = 6
		Me.lblContainerPath.Text = "Container Path:"
		Me.lblContainerPath.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'frmContainerOptions
		'
		Me.AcceptButton = Me.cmdOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(362, 118)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.frsSeperator)
		Me.Controls.Add(Me.chkIncludeSubContainers)
		Me.Controls.Add(Me.txtContainerPath)
		Me.Controls.Add(Me.lblContainerPath)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmContainerOptions"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Dialog1"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
End Class
