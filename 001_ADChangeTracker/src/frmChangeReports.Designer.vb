<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeReports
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
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChangeReports))
        Me.LeadingSeparator = New System.Windows.Forms.ToolStripSeparator
        Me._tbrReport_Button6 = New System.Windows.Forms.ToolStripSeparator
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.FindValueBox = New System.Windows.Forms.ToolStripTextBox
        Me.DeleteQueryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RenameQueryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RefreshQueryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.QueryMenuSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.EditQuerySeparator = New System.Windows.Forms.ToolStripSeparator
        Me.EditQueryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewQueryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FindLabel = New System.Windows.Forms.ToolStripLabel
        Me.RightSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.HintToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.QueryContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.HelpQueryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TopDivider = New System.Windows.Forms.GroupBox
        Me.ReportToolStrip = New System.Windows.Forms.ToolStrip
        Me.Export = New System.Windows.Forms.ToolStripButton
        Me.Preview = New System.Windows.Forms.ToolStripButton
        Me.Refreshdata = New System.Windows.Forms.ToolStripButton
        Me.customize = New System.Windows.Forms.ToolStripButton
        Me.email = New System.Windows.Forms.ToolStripButton
        Me.FindDataButton = New System.Windows.Forms.ToolStripButton
        Me.ShowFieldsSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ShowEventFieldsButton = New System.Windows.Forms.ToolStripButton
        Me.SpacerPanel = New System.Windows.Forms.Panel
        Me.TreeViewPanel = New System.Windows.Forms.Panel
        Me.ReportTree = New System.Windows.Forms.TreeView
        Me.TreeViewBanner = New System.Windows.Forms.ToolStrip
        Me.TreeViewHeaderLabel = New System.Windows.Forms.ToolStripLabel
        Me.RefreshTreeButton = New System.Windows.Forms.ToolStripButton
        Me.TreeSplitter = New System.Windows.Forms.Splitter
        Me.fraEventViewer = New System.Windows.Forms.Panel
        Me.EventDetailsPanel = New System.Windows.Forms.Panel
        Me.EventInfoBox = New System.Windows.Forms.RichTextBox
        Me.DescriptionBox = New System.Windows.Forms.TextBox
        Me.ComputerBox = New System.Windows.Forms.TextBox
        Me.UserBox = New System.Windows.Forms.TextBox
        Me.TypeBox = New System.Windows.Forms.TextBox
        Me.EventIdBox = New System.Windows.Forms.TextBox
        Me.CategoryBox = New System.Windows.Forms.TextBox
        Me.SourceBox = New System.Windows.Forms.TextBox
        Me.DateTimeBox = New System.Windows.Forms.TextBox
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.ComputerLabel = New System.Windows.Forms.Label
        Me.UserLabel = New System.Windows.Forms.Label
        Me.EventIdLabel = New System.Windows.Forms.Label
        Me.TypeLabel = New System.Windows.Forms.Label
        Me.CategoryLabel = New System.Windows.Forms.Label
        Me.SourceLabel = New System.Windows.Forms.Label
        Me.DateTimeLabel = New System.Windows.Forms.Label
        Me.EventViewerBanner = New System.Windows.Forms.ToolStrip
        Me.CloseEventViewerButton = New System.Windows.Forms.ToolStripButton
        Me.EventViewerHeaderLabel = New System.Windows.Forms.ToolStripLabel
        Me.ControlsHostPanel = New System.Windows.Forms.Panel
        Me.RightPane = New System.Windows.Forms.Panel
        Me.ReportPanel = New System.Windows.Forms.Panel
        Me.grdReportData = New System.Windows.Forms.DataGridView
        Me.tabReportTabs1 = New System.Windows.Forms.TabControl
        Me.FirstTabPage = New System.Windows.Forms.TabPage
        Me.SecondTabPage = New System.Windows.Forms.TabPage
        Me.ThirdTabPage = New System.Windows.Forms.TabPage
        Me.fraDescriptionPanel = New System.Windows.Forms.Panel
        Me.lblDescription = New System.Windows.Forms.Label
        Me.ShowModePanel = New System.Windows.Forms.Panel
        Me.AdOnlyOption = New System.Windows.Forms.RadioButton
        Me.GpoOnlyOption = New System.Windows.Forms.RadioButton
        Me.BottomSplitter = New System.Windows.Forms.Splitter
        Me.QueryContextMenu.SuspendLayout()
        Me.ReportToolStrip.SuspendLayout()
        Me.TreeViewPanel.SuspendLayout()
        Me.TreeViewBanner.SuspendLayout()
        Me.fraEventViewer.SuspendLayout()
        Me.EventDetailsPanel.SuspendLayout()
        Me.EventViewerBanner.SuspendLayout()
        Me.ControlsHostPanel.SuspendLayout()
        Me.RightPane.SuspendLayout()
        Me.ReportPanel.SuspendLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabReportTabs1.SuspendLayout()
        Me.fraDescriptionPanel.SuspendLayout()
        Me.ShowModePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'LeadingSeparator
        '
        Me.LeadingSeparator.Name = "ToolStripSeparator1"
        Me.LeadingSeparator.Size = New System.Drawing.Size(6, 28)
        '
        '_tbrReport_Button6
        '
        Me._tbrReport_Button6.AutoSize = False
        Me._tbrReport_Button6.Name = "_tbrReport_Button6"
        Me._tbrReport_Button6.Size = New System.Drawing.Size(5, 22)
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = "ToolStripSeparator2"
        Me.SecondSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(5, 22)
        Me.ToolStripSeparator4.Visible = False
        '
        'FindValueBox
        '
        Me.FindValueBox.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindValueBox.Name = "tbrFindValue"
        Me.FindValueBox.Size = New System.Drawing.Size(100, 28)
        '
        'DeleteQueryMenuItem
        '
        Me.DeleteQueryMenuItem.Name = "cmnuDeleteQuery"
        Me.DeleteQueryMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.DeleteQueryMenuItem.Text = "Delete"
        '
        'RenameQueryMenuItem
        '
        Me.RenameQueryMenuItem.Name = "cmnuRenameQuery"
        Me.RenameQueryMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.RenameQueryMenuItem.Text = "Rename"
        '
        'RefreshQueryMenuItem
        '
        Me.RefreshQueryMenuItem.Name = "cmnuRefreshQuery"
        Me.RefreshQueryMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.RefreshQueryMenuItem.Text = "Refresh"
        '
        'QueryMenuSeparator
        '
        Me.QueryMenuSeparator.Name = "ToolStripSeparator9"
        Me.QueryMenuSeparator.Size = New System.Drawing.Size(148, 6)
        '
        'EditQuerySeparator
        '
        Me.EditQuerySeparator.Name = "ToolStripSeparator7"
        Me.EditQuerySeparator.Size = New System.Drawing.Size(148, 6)
        '
        'EditQueryMenuItem
        '
        Me.EditQueryMenuItem.Name = "cmnuEditQuery"
        Me.EditQueryMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.EditQueryMenuItem.Text = "Edit Query..."
        '
        'NewQueryMenuItem
        '
        Me.NewQueryMenuItem.Name = "cmnuNewQuery"
        Me.NewQueryMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.NewQueryMenuItem.Text = "New Query..."
        '
        'FindLabel
        '
        Me.FindLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindLabel.Name = "tbrFindLabel"
        Me.FindLabel.Size = New System.Drawing.Size(27, 25)
        Me.FindLabel.Text = "Find"
        '
        'RightSeparator
        '
        Me.RightSeparator.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.RightSeparator.Name = "ToolStripSeparator6"
        Me.RightSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'QueryContextMenu
        '
        Me.QueryContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewQueryMenuItem, Me.EditQueryMenuItem, Me.EditQuerySeparator, Me.DeleteQueryMenuItem, Me.RenameQueryMenuItem, Me.RefreshQueryMenuItem, Me.QueryMenuSeparator, Me.HelpQueryMenuItem})
        Me.QueryContextMenu.Name = "ContextMenuStrip1"
        Me.QueryContextMenu.Size = New System.Drawing.Size(152, 148)
        '
        'HelpQueryMenuItem
        '
        Me.HelpQueryMenuItem.Name = "cmnuHelpQuery"
        Me.HelpQueryMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.HelpQueryMenuItem.Text = "Help"
        '
        'TopDivider
        '
        Me.TopDivider.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopDivider.Location = New System.Drawing.Point(0, 28)
        Me.TopDivider.Name = "SepTop"
        Me.TopDivider.Size = New System.Drawing.Size(891, 3)
        Me.TopDivider.TabIndex = 36
        Me.TopDivider.TabStop = False
        '
        'ReportToolStrip
        '
        Me.ReportToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ReportToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Export, Me.LeadingSeparator, Me.Preview, Me.SecondSeparator, Me.Refreshdata, Me.ToolStripSeparator4, Me.customize, Me._tbrReport_Button6, Me.email, Me.FindDataButton, Me.FindValueBox, Me.FindLabel, Me.RightSeparator, Me.ShowFieldsSeparator, Me.ShowEventFieldsButton})
        Me.ReportToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ReportToolStrip.Name = "tbrChangeReports"
        Me.ReportToolStrip.Size = New System.Drawing.Size(891, 28)
        Me.ReportToolStrip.TabIndex = 35
        Me.ReportToolStrip.Text = "ToolStrip1"
        '
        'Export
        '
        Me.Export.BackColor = System.Drawing.SystemColors.Control
        Me.Export.ForeColor = System.Drawing.Color.Red
        Me.Export.Image = CType(resources.GetObject("Export.Image"), System.Drawing.Image)
        Me.Export.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Export.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Export.Name = "Export"
        Me.Export.Size = New System.Drawing.Size(59, 25)
        Me.Export.Text = "Export"
        Me.Export.ToolTipText = "Export"
        '
        'Preview
        '
        Me.Preview.BackColor = System.Drawing.SystemColors.Control
        Me.Preview.ForeColor = System.Drawing.Color.Red
        Me.Preview.Image = CType(resources.GetObject("Preview.Image"), System.Drawing.Image)
        Me.Preview.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Preview.Name = "Preview"
        Me.Preview.Size = New System.Drawing.Size(91, 25)
        Me.Preview.Text = "Print/Preview"
        Me.Preview.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Preview.ToolTipText = "Print/Preview"
        '
        'Refreshdata
        '
        Me.Refreshdata.BackColor = System.Drawing.SystemColors.Control
        Me.Refreshdata.ForeColor = System.Drawing.Color.Red
        Me.Refreshdata.Image = CType(resources.GetObject("Refreshdata.Image"), System.Drawing.Image)
        Me.Refreshdata.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Refreshdata.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Refreshdata.Name = "Refreshdata"
        Me.Refreshdata.Size = New System.Drawing.Size(65, 25)
        Me.Refreshdata.Text = "Refresh"
        Me.Refreshdata.ToolTipText = "Refresh"
        '
        'customize
        '
        Me.customize.BackColor = System.Drawing.SystemColors.Control
        Me.customize.ForeColor = System.Drawing.Color.Red
        Me.customize.Image = CType(resources.GetObject("customize.Image"), System.Drawing.Image)
        Me.customize.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.customize.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.customize.Name = "customize"
        Me.customize.Size = New System.Drawing.Size(88, 25)
        Me.customize.Text = "Custom View"
        Me.customize.ToolTipText = "Customize"
        Me.customize.Visible = False
        '
        'email
        '
        Me.email.BackColor = System.Drawing.SystemColors.Control
        Me.email.ForeColor = System.Drawing.Color.Red
        Me.email.Image = CType(resources.GetObject("email.Image"), System.Drawing.Image)
        Me.email.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.email.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.email.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.email.Name = "email"
        Me.email.Size = New System.Drawing.Size(59, 25)
        Me.email.Text = "E-mail"
        Me.email.ToolTipText = "E-mail"
        '
        'FindDataButton
        '
        Me.FindDataButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindDataButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FindDataButton.Image = CType(resources.GetObject("FindData.Image"), System.Drawing.Image)
        Me.FindDataButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.FindDataButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FindDataButton.Name = "FindData"
        Me.FindDataButton.Size = New System.Drawing.Size(25, 25)
        '
        'ShowFieldsSeparator
        '
        Me.ShowFieldsSeparator.Name = "ToolStripSeparator3"
        Me.ShowFieldsSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'ShowEventFieldsButton
        '
        Me.ShowEventFieldsButton.CheckOnClick = True
        Me.ShowEventFieldsButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ShowEventFieldsButton.ForeColor = System.Drawing.Color.Maroon
        Me.ShowEventFieldsButton.Image = CType(resources.GetObject("ShowEVFieldsButton.Image"), System.Drawing.Image)
        Me.ShowEventFieldsButton.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ShowEventFieldsButton.Name = "ShowEVFieldsButton"
        Me.ShowEventFieldsButton.Size = New System.Drawing.Size(166, 25)
        Me.ShowEventFieldsButton.Text = "Show Event Viewer fields"
        '
        'SpacerPanel
        '
        Me.SpacerPanel.Location = New System.Drawing.Point(0, 0)
        Me.SpacerPanel.Name = "Panel1"
        Me.SpacerPanel.Size = New System.Drawing.Size(200, 100)
        Me.SpacerPanel.TabIndex = 0
        '
        'TreeViewPanel
        '
        Me.TreeViewPanel.Controls.Add(Me.ReportTree)
        Me.TreeViewPanel.Controls.Add(Me.TreeViewBanner)
        Me.TreeViewPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.TreeViewPanel.Location = New System.Drawing.Point(0, 31)
        Me.TreeViewPanel.Name = "fraTreeview"
        Me.TreeViewPanel.Size = New System.Drawing.Size(200, 516)
        Me.TreeViewPanel.TabIndex = 40
        '
        'ReportTree
        '
        Me.ReportTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportTree.HideSelection = False
        Me.ReportTree.ItemHeight = 20
        Me.ReportTree.Location = New System.Drawing.Point(0, 25)
        Me.ReportTree.Name = "tvwEnterprise"
        Me.ReportTree.Size = New System.Drawing.Size(200, 491)
        Me.ReportTree.TabIndex = 5
        '
        'TreeViewBanner
        '
        Me.TreeViewBanner.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.TreeViewBanner.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TreeViewBanner.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TreeViewHeaderLabel, Me.RefreshTreeButton})
        Me.TreeViewBanner.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewBanner.Name = "TreeViewBaner"
        Me.TreeViewBanner.Size = New System.Drawing.Size(200, 25)
        Me.TreeViewBanner.TabIndex = 4
        Me.TreeViewBanner.Text = "ToolStrip1"
        '
        'TreeViewHeaderLabel
        '
        Me.TreeViewHeaderLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeViewHeaderLabel.Name = "lblTreeViewHeader"
        Me.TreeViewHeaderLabel.Size = New System.Drawing.Size(95, 22)
        Me.TreeViewHeaderLabel.Text = "ToolStripLabel1"
        '
        'RefreshTreeButton
        '
        Me.RefreshTreeButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.RefreshTreeButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RefreshTreeButton.Image = CType(resources.GetObject("SettingsReferesh.Image"), System.Drawing.Image)
        Me.RefreshTreeButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshTreeButton.Name = "SettingsReferesh"
        Me.RefreshTreeButton.Size = New System.Drawing.Size(23, 22)
        Me.RefreshTreeButton.ToolTipText = "Refresh"
        '
        'TreeSplitter
        '
        Me.TreeSplitter.Location = New System.Drawing.Point(200, 31)
        Me.TreeSplitter.Name = "Splitter1"
        Me.TreeSplitter.Size = New System.Drawing.Size(3, 516)
        Me.TreeSplitter.TabIndex = 6
        Me.TreeSplitter.TabStop = False
        '
        'fraEventViewer
        '
        Me.fraEventViewer.AllowDrop = True
        Me.fraEventViewer.AutoScroll = True
        Me.fraEventViewer.BackColor = System.Drawing.SystemColors.Control
        Me.fraEventViewer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.fraEventViewer.Controls.Add(Me.EventDetailsPanel)
        Me.fraEventViewer.Controls.Add(Me.EventViewerBanner)
        Me.fraEventViewer.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraEventViewer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraEventViewer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraEventViewer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraEventViewer.Location = New System.Drawing.Point(203, 362)
        Me.fraEventViewer.Name = "fraEventViewer"
        Me.fraEventViewer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraEventViewer.Size = New System.Drawing.Size(688, 185)
        Me.fraEventViewer.TabIndex = 40
        '
        'EventDetailsPanel
        '
        Me.EventDetailsPanel.Controls.Add(Me.EventInfoBox)
        Me.EventDetailsPanel.Controls.Add(Me.DescriptionBox)
        Me.EventDetailsPanel.Controls.Add(Me.ComputerBox)
        Me.EventDetailsPanel.Controls.Add(Me.UserBox)
        Me.EventDetailsPanel.Controls.Add(Me.TypeBox)
        Me.EventDetailsPanel.Controls.Add(Me.EventIdBox)
        Me.EventDetailsPanel.Controls.Add(Me.CategoryBox)
        Me.EventDetailsPanel.Controls.Add(Me.SourceBox)
        Me.EventDetailsPanel.Controls.Add(Me.DateTimeBox)
        Me.EventDetailsPanel.Controls.Add(Me.DescriptionLabel)
        Me.EventDetailsPanel.Controls.Add(Me.ComputerLabel)
        Me.EventDetailsPanel.Controls.Add(Me.UserLabel)
        Me.EventDetailsPanel.Controls.Add(Me.EventIdLabel)
        Me.EventDetailsPanel.Controls.Add(Me.TypeLabel)
        Me.EventDetailsPanel.Controls.Add(Me.CategoryLabel)
        Me.EventDetailsPanel.Controls.Add(Me.SourceLabel)
        Me.EventDetailsPanel.Controls.Add(Me.DateTimeLabel)
        Me.EventDetailsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EventDetailsPanel.Location = New System.Drawing.Point(0, 18)
        Me.EventDetailsPanel.Name = "fraEventDetails"
        Me.EventDetailsPanel.Size = New System.Drawing.Size(684, 163)
        Me.EventDetailsPanel.TabIndex = 10
        '
        'EventInfoBox
        '
        Me.EventInfoBox.BackColor = System.Drawing.SystemColors.Control
        Me.EventInfoBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EventInfoBox.Location = New System.Drawing.Point(0, 0)
        Me.EventInfoBox.Name = "rtxtEVInfo"
        Me.EventInfoBox.ReadOnly = True
        Me.EventInfoBox.Size = New System.Drawing.Size(684, 163)
        Me.EventInfoBox.TabIndex = 5
        Me.EventInfoBox.Text = ""
        '
        'DescriptionBox
        '
        Me.DescriptionBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionBox.Location = New System.Drawing.Point(93, 81)
        Me.DescriptionBox.Multiline = True
        Me.DescriptionBox.Name = "txtDescription"
        Me.DescriptionBox.ReadOnly = True
        Me.DescriptionBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DescriptionBox.Size = New System.Drawing.Size(542, 72)
        Me.DescriptionBox.TabIndex = 15
        '
        'ComputerBox
        '
        Me.ComputerBox.BackColor = System.Drawing.SystemColors.Control
        Me.ComputerBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ComputerBox.Location = New System.Drawing.Point(530, 56)
        Me.ComputerBox.Name = "txtComputer"
        Me.ComputerBox.ReadOnly = True
        Me.ComputerBox.Size = New System.Drawing.Size(152, 13)
        Me.ComputerBox.TabIndex = 14
        '
        'UserBox
        '
        Me.UserBox.BackColor = System.Drawing.SystemColors.Control
        Me.UserBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.UserBox.Location = New System.Drawing.Point(267, 56)
        Me.UserBox.Name = "txtUser"
        Me.UserBox.ReadOnly = True
        Me.UserBox.Size = New System.Drawing.Size(176, 13)
        Me.UserBox.TabIndex = 13
        '
        'TypeBox
        '
        Me.TypeBox.BackColor = System.Drawing.SystemColors.Control
        Me.TypeBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TypeBox.Location = New System.Drawing.Point(530, 31)
        Me.TypeBox.Name = "txtType"
        Me.TypeBox.ReadOnly = True
        Me.TypeBox.Size = New System.Drawing.Size(130, 13)
        Me.TypeBox.TabIndex = 12
        '
        'EventIdBox
        '
        Me.EventIdBox.BackColor = System.Drawing.SystemColors.Control
        Me.EventIdBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.EventIdBox.Location = New System.Drawing.Point(93, 56)
        Me.EventIdBox.Name = "txtEventID"
        Me.EventIdBox.ReadOnly = True
        Me.EventIdBox.Size = New System.Drawing.Size(123, 13)
        Me.EventIdBox.TabIndex = 11
        '
        'CategoryBox
        '
        Me.CategoryBox.BackColor = System.Drawing.SystemColors.Control
        Me.CategoryBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CategoryBox.Location = New System.Drawing.Point(93, 31)
        Me.CategoryBox.Name = "txtCategory"
        Me.CategoryBox.ReadOnly = True
        Me.CategoryBox.Size = New System.Drawing.Size(350, 13)
        Me.CategoryBox.TabIndex = 10
        '
        'SourceBox
        '
        Me.SourceBox.BackColor = System.Drawing.SystemColors.Control
        Me.SourceBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SourceBox.Location = New System.Drawing.Point(93, 6)
        Me.SourceBox.Name = "txtSource"
        Me.SourceBox.ReadOnly = True
        Me.SourceBox.Size = New System.Drawing.Size(350, 13)
        Me.SourceBox.TabIndex = 9
        '
        'DateTimeBox
        '
        Me.DateTimeBox.BackColor = System.Drawing.SystemColors.Control
        Me.DateTimeBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DateTimeBox.Location = New System.Drawing.Point(530, 6)
        Me.DateTimeBox.Name = "txtDateTime"
        Me.DateTimeBox.ReadOnly = True
        Me.DateTimeBox.Size = New System.Drawing.Size(152, 13)
        Me.DateTimeBox.TabIndex = 8
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(15, 78)
        Me.DescriptionLabel.Name = "Label10"
        Me.DescriptionLabel.Size = New System.Drawing.Size(74, 13)
        Me.DescriptionLabel.TabIndex = 7
        Me.DescriptionLabel.Text = "Description:"
        '
        'ComputerLabel
        '
        Me.ComputerLabel.AutoSize = True
        Me.ComputerLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComputerLabel.Location = New System.Drawing.Point(449, 56)
        Me.ComputerLabel.Name = "Label9"
        Me.ComputerLabel.Size = New System.Drawing.Size(66, 13)
        Me.ComputerLabel.TabIndex = 6
        Me.ComputerLabel.Text = "Computer:"
        '
        'UserLabel
        '
        Me.UserLabel.AutoSize = True
        Me.UserLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserLabel.Location = New System.Drawing.Point(222, 56)
        Me.UserLabel.Name = "Label8"
        Me.UserLabel.Size = New System.Drawing.Size(36, 13)
        Me.UserLabel.TabIndex = 5
        Me.UserLabel.Text = "User:"
        '
        'EventIdLabel
        '
        Me.EventIdLabel.AutoSize = True
        Me.EventIdLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EventIdLabel.Location = New System.Drawing.Point(15, 56)
        Me.EventIdLabel.Name = "Label7"
        Me.EventIdLabel.Size = New System.Drawing.Size(58, 13)
        Me.EventIdLabel.TabIndex = 4
        Me.EventIdLabel.Text = "Event ID:"
        '
        'TypeLabel
        '
        Me.TypeLabel.AutoSize = True
        Me.TypeLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TypeLabel.Location = New System.Drawing.Point(449, 31)
        Me.TypeLabel.Name = "Label6"
        Me.TypeLabel.Size = New System.Drawing.Size(38, 13)
        Me.TypeLabel.TabIndex = 3
        Me.TypeLabel.Text = "Type:"
        '
        'CategoryLabel
        '
        Me.CategoryLabel.AutoSize = True
        Me.CategoryLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CategoryLabel.Location = New System.Drawing.Point(15, 31)
        Me.CategoryLabel.Name = "Label5"
        Me.CategoryLabel.Size = New System.Drawing.Size(62, 13)
        Me.CategoryLabel.TabIndex = 2
        Me.CategoryLabel.Text = "Category:"
        '
        'SourceLabel
        '
        Me.SourceLabel.AutoSize = True
        Me.SourceLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SourceLabel.Location = New System.Drawing.Point(15, 6)
        Me.SourceLabel.Name = "Label4"
        Me.SourceLabel.Size = New System.Drawing.Size(49, 13)
        Me.SourceLabel.TabIndex = 1
        Me.SourceLabel.Text = "Source:"
        '
        'DateTimeLabel
        '
        Me.DateTimeLabel.AutoSize = True
        Me.DateTimeLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DateTimeLabel.Location = New System.Drawing.Point(449, 6)
        Me.DateTimeLabel.Name = "Label3"
        Me.DateTimeLabel.Size = New System.Drawing.Size(80, 13)
        Me.DateTimeLabel.TabIndex = 0
        Me.DateTimeLabel.Text = "Date && Time:"
        '
        'EventViewerBanner
        '
        Me.EventViewerBanner.AutoSize = False
        Me.EventViewerBanner.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.EventViewerBanner.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CloseEventViewerButton, Me.EventViewerHeaderLabel})
        Me.EventViewerBanner.Location = New System.Drawing.Point(0, 0)
        Me.EventViewerBanner.Name = "EventViewerBanner"
        Me.EventViewerBanner.Size = New System.Drawing.Size(684, 18)
        Me.EventViewerBanner.TabIndex = 8
        Me.EventViewerBanner.Text = "ToolStrip2"
        '
        'CloseEventViewerButton
        '
        Me.CloseEventViewerButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.CloseEventViewerButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CloseEventViewerButton.Image = CType(resources.GetObject("cmdEventViewerPaneClose.Image"), System.Drawing.Image)
        Me.CloseEventViewerButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CloseEventViewerButton.Name = "cmdEventViewerPaneClose"
        Me.CloseEventViewerButton.Size = New System.Drawing.Size(23, 15)
        Me.CloseEventViewerButton.ToolTipText = "Close"
        '
        'EventViewerHeaderLabel
        '
        Me.EventViewerHeaderLabel.Name = "lblEvenrViwerPAneHEaser"
        Me.EventViewerHeaderLabel.Size = New System.Drawing.Size(123, 15)
        Me.EventViewerHeaderLabel.Text = "Event Viewer Reference"
        '
        'ControlsHostPanel
        '
        Me.ControlsHostPanel.AutoScroll = True
        Me.ControlsHostPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ControlsHostPanel.Controls.Add(Me.RightPane)
        Me.ControlsHostPanel.Controls.Add(Me.ShowModePanel)
        Me.ControlsHostPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ControlsHostPanel.Location = New System.Drawing.Point(203, 31)
        Me.ControlsHostPanel.Name = "ControlsPanel"
        Me.ControlsHostPanel.Size = New System.Drawing.Size(688, 331)
        Me.ControlsHostPanel.TabIndex = 42
        '
        'RightPane
        '
        Me.RightPane.Controls.Add(Me.ReportPanel)
        Me.RightPane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightPane.Location = New System.Drawing.Point(0, 0)
        Me.RightPane.Name = "RightPane"
        Me.RightPane.Size = New System.Drawing.Size(688, 331)
        Me.RightPane.TabIndex = 6
        '
        'ReportPanel
        '
        Me.ReportPanel.Controls.Add(Me.grdReportData)
        Me.ReportPanel.Controls.Add(Me.tabReportTabs1)
        Me.ReportPanel.Controls.Add(Me.fraDescriptionPanel)
        Me.ReportPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportPanel.Location = New System.Drawing.Point(0, 0)
        Me.ReportPanel.Name = "Panel2"
        Me.ReportPanel.Size = New System.Drawing.Size(688, 331)
        Me.ReportPanel.TabIndex = 42
        '
        'grdReportData
        '
        Me.grdReportData.AllowUserToAddRows = False
        Me.grdReportData.AllowUserToDeleteRows = False
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdReportData.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.grdReportData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdReportData.DefaultCellStyle = DataGridViewCellStyle9
        Me.grdReportData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdReportData.Location = New System.Drawing.Point(0, 26)
        Me.grdReportData.MultiSelect = False
        Me.grdReportData.Name = "grdReportData"
        Me.grdReportData.ReadOnly = True
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdReportData.RowHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.grdReportData.RowHeadersWidth = 13
        Me.grdReportData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdReportData.Size = New System.Drawing.Size(688, 305)
        Me.grdReportData.TabIndex = 4
        '
        'tabReportTabs1
        '
        Me.tabReportTabs1.Controls.Add(Me.FirstTabPage)
        Me.tabReportTabs1.Controls.Add(Me.SecondTabPage)
        Me.tabReportTabs1.Controls.Add(Me.ThirdTabPage)
        Me.tabReportTabs1.Dock = System.Windows.Forms.DockStyle.Top
        Me.tabReportTabs1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabReportTabs1.Location = New System.Drawing.Point(0, 0)
        Me.tabReportTabs1.Name = "tabReportTabs1"
        Me.tabReportTabs1.SelectedIndex = 0
        Me.tabReportTabs1.Size = New System.Drawing.Size(688, 26)
        Me.tabReportTabs1.TabIndex = 0
        '
        'FirstTabPage
        '
        Me.FirstTabPage.Location = New System.Drawing.Point(4, 22)
        Me.FirstTabPage.Name = "TabPage1"
        Me.FirstTabPage.Size = New System.Drawing.Size(680, 0)
        Me.FirstTabPage.TabIndex = 0
        Me.FirstTabPage.Text = "TabPage1"
        Me.FirstTabPage.UseVisualStyleBackColor = True
        '
        'SecondTabPage
        '
        Me.SecondTabPage.Location = New System.Drawing.Point(4, 22)
        Me.SecondTabPage.Name = "TabPage2"
        Me.SecondTabPage.Size = New System.Drawing.Size(680, 0)
        Me.SecondTabPage.TabIndex = 1
        Me.SecondTabPage.Text = "TabPage2"
        Me.SecondTabPage.UseVisualStyleBackColor = True
        '
        'ThirdTabPage
        '
        Me.ThirdTabPage.Location = New System.Drawing.Point(4, 22)
        Me.ThirdTabPage.Name = "TabPage3"
        Me.ThirdTabPage.Size = New System.Drawing.Size(680, 0)
        Me.ThirdTabPage.TabIndex = 2
        Me.ThirdTabPage.Text = "TabPage3"
        Me.ThirdTabPage.UseVisualStyleBackColor = True
        '
        'fraDescriptionPanel
        '
        Me.fraDescriptionPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDescriptionPanel.BackColor = System.Drawing.SystemColors.Control
        Me.fraDescriptionPanel.Controls.Add(Me.lblDescription)
        Me.fraDescriptionPanel.Location = New System.Drawing.Point(5, 5)
        Me.fraDescriptionPanel.Name = "fraDescriptionPanel"
        Me.fraDescriptionPanel.Size = New System.Drawing.Size(679, 323)
        Me.fraDescriptionPanel.TabIndex = 4
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDescription.Location = New System.Drawing.Point(0, 0)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(679, 323)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = "There are no items to show in this view. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Select a domain by clicking 'Select...' " & _
            "button and select any of the child objects under the 'AD Summary'."
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ShowModePanel
        '
        Me.ShowModePanel.Controls.Add(Me.AdOnlyOption)
        Me.ShowModePanel.Controls.Add(Me.GpoOnlyOption)
        Me.ShowModePanel.Location = New System.Drawing.Point(0, 0)
        Me.ShowModePanel.Name = "FraShowMode"
        Me.ShowModePanel.Size = New System.Drawing.Size(688, 26)
        Me.ShowModePanel.TabIndex = 5
        '
        'AdOnlyOption
        '
        Me.AdOnlyOption.AutoSize = True
        Me.AdOnlyOption.Checked = True
        Me.AdOnlyOption.Location = New System.Drawing.Point(20, 0)
        Me.AdOnlyOption.Name = "optShowOnlyAD"
        Me.AdOnlyOption.Size = New System.Drawing.Size(136, 17)
        Me.AdOnlyOption.TabIndex = 0
        Me.AdOnlyOption.TabStop = True
        Me.AdOnlyOption.Text = "Show only AD changes"
        Me.AdOnlyOption.UseVisualStyleBackColor = True
        Me.AdOnlyOption.Visible = False
        '
        'GpoOnlyOption
        '
        Me.GpoOnlyOption.AutoSize = True
        Me.GpoOnlyOption.Location = New System.Drawing.Point(162, 0)
        Me.GpoOnlyOption.Name = "optShowOnlyGPO"
        Me.GpoOnlyOption.Size = New System.Drawing.Size(144, 17)
        Me.GpoOnlyOption.TabIndex = 1
        Me.GpoOnlyOption.Text = "Show only GPO changes"
        Me.GpoOnlyOption.UseVisualStyleBackColor = True
        Me.GpoOnlyOption.Visible = False
        '
        'BottomSplitter
        '
        Me.BottomSplitter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomSplitter.Location = New System.Drawing.Point(203, 359)
        Me.BottomSplitter.Name = "Splitter2"
        Me.BottomSplitter.Size = New System.Drawing.Size(688, 3)
        Me.BottomSplitter.TabIndex = 41
        Me.BottomSplitter.TabStop = False
        '
        'frmChangeReports
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(891, 547)
        Me.Controls.Add(Me.BottomSplitter)
        Me.Controls.Add(Me.ControlsHostPanel)
        Me.Controls.Add(Me.fraEventViewer)
        Me.Controls.Add(Me.TreeSplitter)
        Me.Controls.Add(Me.TreeViewPanel)
        Me.Controls.Add(Me.TopDivider)
        Me.Controls.Add(Me.ReportToolStrip)
        Me.Name = "frmChangeReports"
        Me.Text = "frmHistoryReports"
        Me.QueryContextMenu.ResumeLayout(False)
        Me.ReportToolStrip.ResumeLayout(False)
        Me.ReportToolStrip.PerformLayout()
        Me.TreeViewPanel.ResumeLayout(False)
        Me.TreeViewPanel.PerformLayout()
        Me.TreeViewBanner.ResumeLayout(False)
        Me.TreeViewBanner.PerformLayout()
        Me.fraEventViewer.ResumeLayout(False)
        Me.EventDetailsPanel.ResumeLayout(False)
        Me.EventDetailsPanel.PerformLayout()
        Me.EventViewerBanner.ResumeLayout(False)
        Me.EventViewerBanner.PerformLayout()
        Me.ControlsHostPanel.ResumeLayout(False)
        Me.RightPane.ResumeLayout(False)
        Me.ReportPanel.ResumeLayout(False)
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabReportTabs1.ResumeLayout(False)
        Me.fraDescriptionPanel.ResumeLayout(False)
        Me.ShowModePanel.ResumeLayout(False)
        Me.ShowModePanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LeadingSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Export As System.Windows.Forms.ToolStripButton
    Public WithEvents customize As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrReport_Button6 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Preview As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Refreshdata As System.Windows.Forms.ToolStripButton
    Public WithEvents email As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FindDataButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FindValueBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents DeleteQueryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RenameQueryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RefreshQueryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QueryMenuSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditQuerySeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditQueryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewQueryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RightSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HintToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents QueryContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents HelpQueryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TopDivider As System.Windows.Forms.GroupBox
    Friend WithEvents ReportToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents SpacerPanel As System.Windows.Forms.Panel
    Friend WithEvents TreeViewPanel As System.Windows.Forms.Panel
    Friend WithEvents TreeViewBanner As System.Windows.Forms.ToolStrip
    Friend WithEvents TreeSplitter As System.Windows.Forms.Splitter
    Friend WithEvents TreeViewHeaderLabel As System.Windows.Forms.ToolStripLabel
    Public WithEvents fraEventViewer As System.Windows.Forms.Panel
    Friend WithEvents EventViewerBanner As System.Windows.Forms.ToolStrip
    Friend WithEvents CloseEventViewerButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents EventDetailsPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionBox As System.Windows.Forms.TextBox
    Friend WithEvents ComputerBox As System.Windows.Forms.TextBox
    Friend WithEvents UserBox As System.Windows.Forms.TextBox
    Friend WithEvents TypeBox As System.Windows.Forms.TextBox
    Friend WithEvents EventIdBox As System.Windows.Forms.TextBox
    Friend WithEvents CategoryBox As System.Windows.Forms.TextBox
    Friend WithEvents SourceBox As System.Windows.Forms.TextBox
    Friend WithEvents DateTimeBox As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ComputerLabel As System.Windows.Forms.Label
    Friend WithEvents UserLabel As System.Windows.Forms.Label
    Friend WithEvents EventIdLabel As System.Windows.Forms.Label
    Friend WithEvents TypeLabel As System.Windows.Forms.Label
    Friend WithEvents CategoryLabel As System.Windows.Forms.Label
    Friend WithEvents SourceLabel As System.Windows.Forms.Label
    Friend WithEvents DateTimeLabel As System.Windows.Forms.Label
    Friend WithEvents EventViewerHeaderLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ControlsHostPanel As System.Windows.Forms.Panel
    Friend WithEvents ShowModePanel As System.Windows.Forms.Panel
    Friend WithEvents RightPane As System.Windows.Forms.Panel
    Friend WithEvents ReportPanel As System.Windows.Forms.Panel
    Public WithEvents tabReportTabs1 As System.Windows.Forms.TabControl
    Friend WithEvents FirstTabPage As System.Windows.Forms.TabPage
    Friend WithEvents SecondTabPage As System.Windows.Forms.TabPage
    Friend WithEvents ThirdTabPage As System.Windows.Forms.TabPage
    Public WithEvents fraDescriptionPanel As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents BottomSplitter As System.Windows.Forms.Splitter
    Friend WithEvents GpoOnlyOption As System.Windows.Forms.RadioButton
    Friend WithEvents AdOnlyOption As System.Windows.Forms.RadioButton
    Friend WithEvents ReportTree As System.Windows.Forms.TreeView
    Friend WithEvents RefreshTreeButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ShowEventFieldsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ShowFieldsSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EventInfoBox As System.Windows.Forms.RichTextBox
    Public WithEvents grdReportData As System.Windows.Forms.DataGridView

End Class
