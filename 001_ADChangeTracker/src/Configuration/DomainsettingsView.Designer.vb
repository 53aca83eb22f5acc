Imports Pelvera.Windows.Application.UI
Namespace Configuration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DomainSettingsView
    Inherits Pelvera.Windows.Application.UI.FormView

    'UserControl overrides dispose to clean up the component list.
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
        Dim dataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DomainSettingsView))
        Me.DomainsGrid = New System.Windows.Forms.DataGridView()
        Me.ServerLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ServerToolStrip = New System.Windows.Forms.ToolStrip()
        Me.AddNewServerButton = New System.Windows.Forms.ToolStripButton()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.EditServerButton = New System.Windows.Forms.ToolStripButton()
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteServerButton = New System.Windows.Forms.ToolStripButton()
        Me.ThirdSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ServerPropertiesButton = New System.Windows.Forms.ToolStripButton()
        Me.ServerMenu = New System.Windows.Forms.MenuStrip()
        Me.ServerShortcutsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddServerMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditServerMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteServerMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ServerPropertiesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.DomainsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ServerLayoutPanel.SuspendLayout()
        Me.ServerToolStrip.SuspendLayout()
        Me.ServerMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'grdDomains
        '
        Me.DomainsGrid.AllowUserToAddRows = False
        Me.DomainsGrid.AllowUserToDeleteRows = False
        Me.DomainsGrid.AllowUserToResizeRows = False
        Me.DomainsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.DomainsGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        dataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        dataGridViewCellStyle7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        dataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        dataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        dataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        dataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DomainsGrid.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle7
        Me.DomainsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DomainsGrid.Location = New System.Drawing.Point(13, 36)
        Me.DomainsGrid.MultiSelect = False
        Me.DomainsGrid.Name = "grdDomains"
        Me.DomainsGrid.ReadOnly = True
        Me.DomainsGrid.RowHeadersVisible = False
        Me.DomainsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DomainsGrid.Size = New System.Drawing.Size(588, 229)
        Me.DomainsGrid.TabIndex = 14
        '
        'TableLayoutPanel1
        '
        Me.ServerLayoutPanel.AutoSize = True
        Me.ServerLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.ServerLayoutPanel.ColumnCount = 1
        Me.ServerLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ServerLayoutPanel.Controls.Add(Me.ServerToolStrip, 0, 0)
        Me.ServerLayoutPanel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ServerLayoutPanel.Location = New System.Drawing.Point(351, 4)
        Me.ServerLayoutPanel.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.ServerLayoutPanel.Name = "TableLayoutPanel1"
        Me.ServerLayoutPanel.RowCount = 1
        Me.ServerLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ServerLayoutPanel.Size = New System.Drawing.Size(281, 29)
        Me.ServerLayoutPanel.TabIndex = 13
        '
        'tbOp
        '
        Me.ServerToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.ServerToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ServerToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddNewServerButton, Me.FirstSeparator, Me.EditServerButton, Me.SecondSeparator, Me.DeleteServerButton, Me.ThirdSeparator, Me.ServerPropertiesButton})
        Me.ServerToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ServerToolStrip.Location = New System.Drawing.Point(2, 2)
        Me.ServerToolStrip.Name = "tbOp"
        Me.ServerToolStrip.Size = New System.Drawing.Size(277, 25)
        Me.ServerToolStrip.TabIndex = 2
        '
        'AddNewServerButton
        '
        Me.AddNewServerButton.Image = CType(resources.GetObject("AddNewServerButton.Image"), System.Drawing.Image)
        Me.AddNewServerButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AddNewServerButton.Name = "AddNewServerButton"
        Me.AddNewServerButton.Size = New System.Drawing.Size(46, 22)
        Me.AddNewServerButton.Tag = "New DC"
        Me.AddNewServerButton.Text = "&Add"
        Me.AddNewServerButton.ToolTipText = "New DC (CTRL + N)"
        '
        'ToolStripSeparator1
        '
        Me.FirstSeparator.Name = "ToolStripSeparator1"
        Me.FirstSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'EditServerButton
        '
        Me.EditServerButton.Image = CType(resources.GetObject("EditServerButton.Image"), System.Drawing.Image)
        Me.EditServerButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.EditServerButton.Name = "EditServerButton"
        Me.EditServerButton.Size = New System.Drawing.Size(45, 22)
        Me.EditServerButton.Tag = "Edit DC"
        Me.EditServerButton.Text = "&Edit"
        Me.EditServerButton.ToolTipText = "Edit DC (CTRL + E)"
        '
        'ToolStripSeparator2
        '
        Me.SecondSeparator.Name = "ToolStripSeparator2"
        Me.SecondSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'DeleteServerButton
        '
        Me.DeleteServerButton.Image = CType(resources.GetObject("DeleteServerButton.Image"), System.Drawing.Image)
        Me.DeleteServerButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DeleteServerButton.Name = "DeleteServerButton"
        Me.DeleteServerButton.Size = New System.Drawing.Size(58, 22)
        Me.DeleteServerButton.Tag = "Delete DC"
        Me.DeleteServerButton.Text = "&Delete"
        Me.DeleteServerButton.ToolTipText = "Delete DC (CTRL + D)"
        '
        'ToolStripSeparator3
        '
        Me.ThirdSeparator.Name = "ToolStripSeparator3"
        Me.ThirdSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'ServerPropertiesButton
        '
        Me.ServerPropertiesButton.Image = CType(resources.GetObject("ServerPropertiesButton.Image"), System.Drawing.Image)
        Me.ServerPropertiesButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ServerPropertiesButton.Name = "ServerPropertiesButton"
        Me.ServerPropertiesButton.Size = New System.Drawing.Size(76, 22)
        Me.ServerPropertiesButton.Tag = "Properties"
        Me.ServerPropertiesButton.Text = "&Properties"
        Me.ServerPropertiesButton.ToolTipText = "Properties (CTRL + R)"
        '
        'ServerMenu
        '
        Me.ServerMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ServerShortcutsMenuItem})
        Me.ServerMenu.Location = New System.Drawing.Point(0, 0)
        Me.ServerMenu.Name = "ServerMenu"
        Me.ServerMenu.Size = New System.Drawing.Size(618, 24)
        Me.ServerMenu.TabIndex = 15
        Me.ServerMenu.Text = "MenuStrip1"
        Me.ServerMenu.Visible = False
        '
        'ServerShortcutsToolStripMenuItem
        '
        Me.ServerShortcutsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddServerMenuItem, Me.EditServerMenuItem, Me.DeleteServerMenuItem, Me.ServerPropertiesMenuItem})
        Me.ServerShortcutsMenuItem.Name = "ServerShortcutsToolStripMenuItem"
        Me.ServerShortcutsMenuItem.Size = New System.Drawing.Size(100, 20)
        Me.ServerShortcutsMenuItem.Text = "Server Shortcuts"
        Me.ServerShortcutsMenuItem.Visible = False
        '
        'AddServerToolStripMenuItem
        '
        Me.AddServerMenuItem.Name = "AddServerToolStripMenuItem"
        Me.AddServerMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.AddServerMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.AddServerMenuItem.Text = "Add Server"
        '
        'EditServerToolStripMenuItem
        '
        Me.EditServerMenuItem.Name = "EditServerToolStripMenuItem"
        Me.EditServerMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.EditServerMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.EditServerMenuItem.Text = "Edit Server"
        '
        'DeleteServerToolStripMenuItem
        '
        Me.DeleteServerMenuItem.Name = "DeleteServerToolStripMenuItem"
        Me.DeleteServerMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.DeleteServerMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.DeleteServerMenuItem.Text = "Delete Server"
        '
        'ServerPropertiesToolStripMenuItem
        '
        Me.ServerPropertiesMenuItem.Name = "ServerPropertiesToolStripMenuItem"
        Me.ServerPropertiesMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.ServerPropertiesMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.ServerPropertiesMenuItem.Text = "Server Properties"
        '
        'DomainsettingsView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ServerMenu)
        Me.Controls.Add(Me.DomainsGrid)
        Me.Controls.Add(Me.ServerLayoutPanel)
        Me.Description = resources.GetString("$this.Description")
        Me.Name = "DomainsettingsView"
        Me.Size = New System.Drawing.Size(618, 288)
        Me.Title = "Domain Controller Connection Settings"
        CType(Me.DomainsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ServerLayoutPanel.ResumeLayout(False)
        Me.ServerLayoutPanel.PerformLayout()
        Me.ServerToolStrip.ResumeLayout(False)
        Me.ServerToolStrip.PerformLayout()
        Me.ServerMenu.ResumeLayout(False)
        Me.ServerMenu.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DomainsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ServerLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents ServerToolStrip As System.Windows.Forms.ToolStrip
    Public WithEvents AddNewServerButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents EditServerButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DeleteServerButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ThirdSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ServerPropertiesButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ServerMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents ServerShortcutsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddServerMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditServerMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteServerMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ServerPropertiesMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
