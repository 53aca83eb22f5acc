<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAuditingScopeDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAuditingScopeDialog))
        Me.optSelectedContainers = New System.Windows.Forms.RadioButton
        Me.optAllContainers = New System.Windows.Forms.RadioButton
        Me.ContainerToolStrip = New System.Windows.Forms.ToolStrip
        Me.BrowseContainerButton = New System.Windows.Forms.ToolStripButton
        Me.RemoveContainerButton = New System.Windows.Forms.ToolStripButton
        Me.TopPanel = New System.Windows.Forms.Panel
        Me.SeparatorGroup = New System.Windows.Forms.GroupBox
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.ScopeLabel = New System.Windows.Forms.Label
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelCommandButton = New System.Windows.Forms.Button
        Me.ContainersGrid = New System.Windows.Forms.DataGridView
        Me.ContainerToolStrip.SuspendLayout()
        Me.TopPanel.SuspendLayout()
        CType(Me.ContainersGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'optSelectedContainers
        '
        Me.optSelectedContainers.AutoSize = True
        Me.optSelectedContainers.BackColor = System.Drawing.Color.Transparent
        Me.optSelectedContainers.Cursor = System.Windows.Forms.Cursors.Default
        Me.optSelectedContainers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSelectedContainers.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSelectedContainers.Location = New System.Drawing.Point(32, 90)
        Me.optSelectedContainers.Name = "optSelectedContainers"
        Me.optSelectedContainers.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optSelectedContainers.Size = New System.Drawing.Size(168, 17)
        Me.optSelectedContainers.TabIndex = 14
        Me.optSelectedContainers.Text = "&Selected containers in Domain"
        Me.optSelectedContainers.UseVisualStyleBackColor = False
        '
        'optAllContainers
        '
        Me.optAllContainers.AutoSize = True
        Me.optAllContainers.BackColor = System.Drawing.Color.Transparent
        Me.optAllContainers.Checked = True
        Me.optAllContainers.Cursor = System.Windows.Forms.Cursors.Default
        Me.optAllContainers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAllContainers.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAllContainers.Location = New System.Drawing.Point(32, 67)
        Me.optAllContainers.Name = "optAllContainers"
        Me.optAllContainers.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optAllContainers.Size = New System.Drawing.Size(91, 17)
        Me.optAllContainers.TabIndex = 13
        Me.optAllContainers.TabStop = True
        Me.optAllContainers.Text = "&Entire Domain"
        Me.optAllContainers.UseVisualStyleBackColor = False
        '
        'ContainerToolStrip
        '
        Me.ContainerToolStrip.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ContainerToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.ContainerToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ContainerToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BrowseContainerButton, Me.RemoveContainerButton})
        Me.ContainerToolStrip.Location = New System.Drawing.Point(336, 89)
        Me.ContainerToolStrip.Name = "ContainerToolStrip"
        Me.ContainerToolStrip.Size = New System.Drawing.Size(143, 25)
        Me.ContainerToolStrip.TabIndex = 18
        Me.ContainerToolStrip.Text = "ToolStrip1"
        '
        'BrowseContainerButton
        '
        Me.BrowseContainerButton.Image = CType(resources.GetObject("BrowseContainer.Image"), System.Drawing.Image)
        Me.BrowseContainerButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BrowseContainerButton.Name = "BrowseContainer"
        Me.BrowseContainerButton.Size = New System.Drawing.Size(74, 22)
        Me.BrowseContainerButton.Text = "B&rowse..."
        '
        'RemoveContainerButton
        '
        Me.RemoveContainerButton.Image = CType(resources.GetObject("RemoveContainer.Image"), System.Drawing.Image)
        Me.RemoveContainerButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveContainerButton.Name = "RemoveContainer"
        Me.RemoveContainerButton.Size = New System.Drawing.Size(66, 22)
        Me.RemoveContainerButton.Text = "Re&move"
        '
        'TopPanel
        '
        Me.TopPanel.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.TopPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TopPanel.Controls.Add(Me.SeparatorGroup)
        Me.TopPanel.Controls.Add(Me.DescriptionLabel)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopPanel.Name = "Panel1"
        Me.TopPanel.Size = New System.Drawing.Size(491, 37)
        Me.TopPanel.TabIndex = 19
        '
        'SeparatorGroup
        '
        Me.SeparatorGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SeparatorGroup.Location = New System.Drawing.Point(0, 34)
        Me.SeparatorGroup.Name = "fraSep"
        Me.SeparatorGroup.Size = New System.Drawing.Size(491, 3)
        Me.SeparatorGroup.TabIndex = 1
        Me.SeparatorGroup.TabStop = False
        Me.SeparatorGroup.Text = "GroupBox1"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.DescriptionLabel.Location = New System.Drawing.Point(3, 0)
        Me.DescriptionLabel.Name = "Label1"
        Me.DescriptionLabel.Size = New System.Drawing.Size(476, 29)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = "Select Entire Domain or desired containers for which you want to generate the aud" & _
            "it reports. Click Browse to browse for containers in the domain."
        '
        'ScopeLabel
        '
        Me.ScopeLabel.AutoSize = True
        Me.ScopeLabel.Location = New System.Drawing.Point(6, 45)
        Me.ScopeLabel.Name = "Label2"
        Me.ScopeLabel.Size = New System.Drawing.Size(84, 13)
        Me.ScopeLabel.TabIndex = 20
        Me.ScopeLabel.Text = "Tracking scope:"
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(323, 231)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 21
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelCommandButton
        '
        Me.CancelCommandButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelCommandButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelCommandButton.Location = New System.Drawing.Point(404, 230)
        Me.CancelCommandButton.Name = "cmdCancel"
        Me.CancelCommandButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelCommandButton.TabIndex = 22
        Me.CancelCommandButton.Text = "&Cancel"
        Me.CancelCommandButton.UseVisualStyleBackColor = True
        '
        'ContainersGrid
        '
        Me.ContainersGrid.AllowUserToAddRows = False
        Me.ContainersGrid.AllowUserToDeleteRows = False
        Me.ContainersGrid.AllowUserToOrderColumns = True
        Me.ContainersGrid.AllowUserToResizeRows = False
        Me.ContainersGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ContainersGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ContainersGrid.ColumnHeadersHeight = 21
        Me.ContainersGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.ContainersGrid.Location = New System.Drawing.Point(58, 115)
        Me.ContainersGrid.MultiSelect = False
        Me.ContainersGrid.Name = "grdContainersList"
        Me.ContainersGrid.RowHeadersVisible = False
        Me.ContainersGrid.RowTemplate.Height = 19
        Me.ContainersGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ContainersGrid.Size = New System.Drawing.Size(421, 111)
        Me.ContainersGrid.TabIndex = 23
        '
        'frmAuditingScopeDialog
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelCommandButton
        Me.ClientSize = New System.Drawing.Size(491, 256)
        Me.Controls.Add(Me.ContainersGrid)
        Me.Controls.Add(Me.CancelCommandButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ScopeLabel)
        Me.Controls.Add(Me.TopPanel)
        Me.Controls.Add(Me.ContainerToolStrip)
        Me.Controls.Add(Me.optSelectedContainers)
        Me.Controls.Add(Me.optAllContainers)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAuditingScopeDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tracking Scope"
        Me.ContainerToolStrip.ResumeLayout(False)
        Me.ContainerToolStrip.PerformLayout()
        Me.TopPanel.ResumeLayout(False)
        CType(Me.ContainersGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents optSelectedContainers As System.Windows.Forms.RadioButton
    Public WithEvents optAllContainers As System.Windows.Forms.RadioButton
    Friend WithEvents ContainerToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents BrowseContainerButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RemoveContainerButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents TopPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ScopeLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelCommandButton As System.Windows.Forms.Button
    Friend WithEvents SeparatorGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ContainersGrid As System.Windows.Forms.DataGridView
End Class
