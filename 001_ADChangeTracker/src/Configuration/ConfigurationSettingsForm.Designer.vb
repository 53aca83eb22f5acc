Namespace Configuration
Partial Class ConfigurationSettingsForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConfigurationSettingsForm))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Domain Settings", 8, 8)
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("SQL Server Settings")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Object Settings")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Property Settings", 13, 13)
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("ADChangeTracker Settings", New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4})
        Me.ContentPanel = New System.Windows.Forms.Panel()
        Me.SettingsGroup = New System.Windows.Forms.GroupBox()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.IconPictureBox = New System.Windows.Forms.PictureBox()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.IconImageList = New System.Windows.Forms.ImageList(Me._components)
        Me.ToolbarPanel = New System.Windows.Forms.Panel()
        Me.ObjectGroup = New System.Windows.Forms.GroupBox()
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.LeftPanel = New System.Windows.Forms.Panel()
        Me.RightPanel = New System.Windows.Forms.Panel()
        Me.FooterPanel = New System.Windows.Forms.Panel()
        Me.PropInfoButton = New System.Windows.Forms.Button()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.SortComboBox = New System.Windows.Forms.ComboBox()
        Me.SortLabel = New System.Windows.Forms.Label()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.MainTabs = New System.Windows.Forms.TabControl()
        Me.SchemaTab = New System.Windows.Forms.TabPage()
        Me.tvwSchemaProp = New System.Windows.Forms.TreeView()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.SearchTextBox = New System.Windows.Forms.TextBox()
        Me.SearchLabel = New System.Windows.Forms.Label()
        Me.CaptionLabel = New System.Windows.Forms.Label()
        Me.lvwExProperty = New System.Windows.Forms.ListView()
        Me.cmdAddProp = New System.Windows.Forms.Button()
        Me.cmdRemoveProp = New System.Windows.Forms.Button()
        Me.DetailPanel = New System.Windows.Forms.Panel()
        Me.ConnectButton = New System.Windows.Forms.Button()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.ObjectLabel = New System.Windows.Forms.Label()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.FilterTextBox = New System.Windows.Forms.TextBox()
        Me.FilterLabel = New System.Windows.Forms.Label()
        Me.CountLabel = New System.Windows.Forms.Label()
        Me.lvwSelectedObjects = New System.Windows.Forms.ListView()
        Me.cmdAddObject = New System.Windows.Forms.Button()
        Me.cmdRemoveObject = New System.Windows.Forms.Button()
        Me.DetailTabs = New System.Windows.Forms.TabControl()
        Me.GeneralTab = New System.Windows.Forms.TabPage()
        Me.PropertyList = New System.Windows.Forms.ListView()
        Me.PropertiesTab = New System.Windows.Forms.TabPage()
        Me.tvwAllObject = New System.Windows.Forms.TreeView()
        Me.StatusPanel = New System.Windows.Forms.Panel()
        Me.ValueLabel = New System.Windows.Forms.Label()
        Me.ServerComboBox = New System.Windows.Forms.ComboBox()
        Me.ServerLabel = New System.Windows.Forms.Label()
        Me.PrimaryRadioButton = New System.Windows.Forms.RadioButton()
        Me.ListGroup = New System.Windows.Forms.GroupBox()
        Me.PasswordValue = New System.Windows.Forms.TextBox()
        Me.NameTextBox = New System.Windows.Forms.TextBox()
        Me.SecondaryRadioButton = New System.Windows.Forms.RadioButton()
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.TypeLabel = New System.Windows.Forms.Label()
        Me.HostLabel = New System.Windows.Forms.Label()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.LayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.tbOp = New System.Windows.Forms.ToolStrip()
        Me.AddNewServerButton = New System.Windows.Forms.ToolStripButton()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.EditServerButton = New System.Windows.Forms.ToolStripButton()
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteServerButton = New System.Windows.Forms.ToolStripButton()
        Me.ThirdSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ServerPropertiesButton = New System.Windows.Forms.ToolStripButton()
        Me.ObjectGrid = New System.Windows.Forms.DataGridView()
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.FileMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainSplitter = New System.Windows.Forms.Splitter()
        Me.ServerTree = New System.Windows.Forms.TreeView()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.PageSetup = New System.Windows.Forms.PageSetupDialog()
        Me.TreeContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.RenameMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentPanel.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolbarPanel.SuspendLayout()
        Me.LeftPanel.SuspendLayout()
        Me.RightPanel.SuspendLayout()
        Me.FooterPanel.SuspendLayout()
        Me.MainTabs.SuspendLayout()
        Me.SchemaTab.SuspendLayout()
        Me.DetailPanel.SuspendLayout()
        Me.DetailTabs.SuspendLayout()
        Me.GeneralTab.SuspendLayout()
        Me.PropertiesTab.SuspendLayout()
        Me.StatusPanel.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        Me.LayoutPanel.SuspendLayout()
        Me.tbOp.SuspendLayout()
        CType(Me.ObjectGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainMenu.SuspendLayout()
        Me.TreeContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContentPanel
        '
        Me.ContentPanel.BackgroundImage = CType(resources.GetObject("DescriptionPanel.BackgroundImage"), System.Drawing.Image)
        Me.ContentPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ContentPanel.Controls.Add(Me.SettingsGroup)
        Me.ContentPanel.Controls.Add(Me.TitleLabel)
        Me.ContentPanel.Controls.Add(Me.IconPictureBox)
        Me.ContentPanel.Controls.Add(Me.DescriptionLabel)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ContentPanel.Location = New System.Drawing.Point(0, 0)
        Me.ContentPanel.Name = "DescriptionPanel"
        Me.ContentPanel.Size = New System.Drawing.Size(738, 71)
        Me.ContentPanel.TabIndex = 5
        '
        'SettingsGroup
        '
        Me.SettingsGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SettingsGroup.Location = New System.Drawing.Point(0, 68)
        Me.SettingsGroup.Name = "SepTop"
        Me.SettingsGroup.Size = New System.Drawing.Size(738, 3)
        Me.SettingsGroup.TabIndex = 15
        Me.SettingsGroup.TabStop = False
        '
        'TitleLabel
        '
        Me.TitleLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.TitleLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.Location = New System.Drawing.Point(51, 6)
        Me.TitleLabel.Name = "DescriptionTitle"
        Me.TitleLabel.Size = New System.Drawing.Size(528, 14)
        Me.TitleLabel.TabIndex = 0
        Me.TitleLabel.Text = "Select any category from the list of settings category."
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'IconPictureBox
        '
        Me.IconPictureBox.BackColor = System.Drawing.Color.WhiteSmoke
        Me.IconPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.IconPictureBox.Location = New System.Drawing.Point(13, 13)
        Me.IconPictureBox.Name = "PictureBox1"
        Me.IconPictureBox.Size = New System.Drawing.Size(32, 32)
        Me.IconPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.IconPictureBox.TabIndex = 1
        Me.IconPictureBox.TabStop = False
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.DescriptionLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(65, 22)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(670, 41)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.Text = resources.GetString("DescriptionLabel.Text")
        '
        'IconImageList
        '
        Me.IconImageList.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImageList.Images.SetKeyName(0, "domain")
        Me.IconImageList.Images.SetKeyName(1, "eMail")
        Me.IconImageList.Images.SetKeyName(2, "servers")
        Me.IconImageList.Images.SetKeyName(3, "dbs.ico")
        Me.IconImageList.Images.SetKeyName(4, "managepass")
        Me.IconImageList.Images.SetKeyName(5, "User")
        Me.IconImageList.Images.SetKeyName(6, "dc")
        Me.IconImageList.Images.SetKeyName(7, "task")
        Me.IconImageList.Images.SetKeyName(8, "domain.ico")
        Me.IconImageList.Images.SetKeyName(9, "computers")
        Me.IconImageList.Images.SetKeyName(10, "field")
        Me.IconImageList.Images.SetKeyName(11, "torch")
        Me.IconImageList.Images.SetKeyName(12, "property")
        Me.IconImageList.Images.SetKeyName(13, "propertyblue")
        Me.IconImageList.Images.SetKeyName(14, "error")
        '
        'ToolbarPanel
        '
        Me.ToolbarPanel.Controls.Add(Me.ObjectGroup)
        Me.ToolbarPanel.Controls.Add(Me.ApplyButton)
        Me.ToolbarPanel.Controls.Add(Me.OkButton)
        Me.ToolbarPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolbarPanel.Location = New System.Drawing.Point(0, 358)
        Me.ToolbarPanel.Name = "BottomPanel"
        Me.ToolbarPanel.Size = New System.Drawing.Size(738, 33)
        Me.ToolbarPanel.TabIndex = 6
        '
        'ObjectGroup
        '
        Me.ObjectGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ObjectGroup.Location = New System.Drawing.Point(0, 0)
        Me.ObjectGroup.Name = "GroupBox2"
        Me.ObjectGroup.Size = New System.Drawing.Size(738, 3)
        Me.ObjectGroup.TabIndex = 16
        Me.ObjectGroup.TabStop = False
        '
        'ApplyButton
        '
        Me.ApplyButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ApplyButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ApplyButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ApplyButton.Location = New System.Drawing.Point(651, 7)
        Me.ApplyButton.Name = "cmdCancel"
        Me.ApplyButton.Size = New System.Drawing.Size(75, 23)
        Me.ApplyButton.TabIndex = 1
        Me.ApplyButton.Text = "&Cancel"
        Me.ApplyButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OkButton.Location = New System.Drawing.Point(564, 7)
        Me.OkButton.Name = "OKButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'LeftPanel
        '
        Me.LeftPanel.BackColor = System.Drawing.SystemColors.Control
        Me.LeftPanel.Controls.Add(Me.RightPanel)
        Me.LeftPanel.Controls.Add(Me.MainSplitter)
        Me.LeftPanel.Controls.Add(Me.ServerTree)
        Me.LeftPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LeftPanel.Location = New System.Drawing.Point(0, 71)
        Me.LeftPanel.Name = "CotrolsPanel"
        Me.LeftPanel.Size = New System.Drawing.Size(738, 287)
        Me.LeftPanel.TabIndex = 8
        '
        'RightPanel
        '
        Me.RightPanel.Controls.Add(Me.DetailPanel)
        Me.RightPanel.Controls.Add(Me.FooterPanel)
        Me.RightPanel.Controls.Add(Me.StatusPanel)
        Me.RightPanel.Controls.Add(Me.BottomPanel)
        Me.RightPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightPanel.Location = New System.Drawing.Point(193, 0)
        Me.RightPanel.Name = "RightPane"
        Me.RightPanel.Size = New System.Drawing.Size(545, 287)
        Me.RightPanel.TabIndex = 3
        '
        'FooterPanel
        '
        Me.FooterPanel.Controls.Add(Me.PropInfoButton)
        Me.FooterPanel.Controls.Add(Me.StatusLabel)
        Me.FooterPanel.Controls.Add(Me.SortComboBox)
        Me.FooterPanel.Controls.Add(Me.SortLabel)
        Me.FooterPanel.Controls.Add(Me.HintLabel)
        Me.FooterPanel.Controls.Add(Me.MainTabs)
        Me.FooterPanel.Controls.Add(Me.CloseButton)
        Me.FooterPanel.Controls.Add(Me.SearchTextBox)
        Me.FooterPanel.Controls.Add(Me.SearchLabel)
        Me.FooterPanel.Controls.Add(Me.CaptionLabel)
        Me.FooterPanel.Controls.Add(Me.lvwExProperty)
        Me.FooterPanel.Controls.Add(Me.cmdAddProp)
        Me.FooterPanel.Controls.Add(Me.cmdRemoveProp)
        Me.FooterPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FooterPanel.Location = New System.Drawing.Point(0, 0)
        Me.FooterPanel.Name = "ExPropertyPanel"
        Me.FooterPanel.Size = New System.Drawing.Size(545, 287)
        Me.FooterPanel.TabIndex = 47
        '
        'PropInfoButton
        '
        Me.PropInfoButton.AutoSize = True
        Me.PropInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.PropInfoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PropInfoButton.FlatAppearance.BorderSize = 0
        Me.PropInfoButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.PropInfoButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PropInfoButton.Image = CType(resources.GetObject("btnPropInfo.Image"), System.Drawing.Image)
        Me.PropInfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PropInfoButton.Location = New System.Drawing.Point(478, 51)
        Me.PropInfoButton.Name = "btnPropInfo"
        Me.PropInfoButton.Size = New System.Drawing.Size(22, 22)
        Me.PropInfoButton.TabIndex = 57
        Me.PropInfoButton.UseVisualStyleBackColor = False
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(372, 56)
        Me.StatusLabel.Name = "lblExample"
        Me.StatusLabel.Size = New System.Drawing.Size(105, 13)
        Me.StatusLabel.TabIndex = 56
        Me.StatusLabel.Text = "Example:admincount"
        '
        'SortComboBox
        '
        Me.SortComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SortComboBox.FormattingEnabled = True
        Me.SortComboBox.Location = New System.Drawing.Point(78, 29)
        Me.SortComboBox.Name = "cboObject"
        Me.SortComboBox.Size = New System.Drawing.Size(130, 21)
        Me.SortComboBox.TabIndex = 55
        '
        'SortLabel
        '
        Me.SortLabel.AutoSize = True
        Me.SortLabel.Location = New System.Drawing.Point(7, 32)
        Me.SortLabel.Name = "lblSelctedObjType"
        Me.SortLabel.Size = New System.Drawing.Size(72, 13)
        Me.SortLabel.TabIndex = 54
        Me.SortLabel.Text = "Object Name:"
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HintLabel.Location = New System.Drawing.Point(7, 7)
        Me.HintLabel.Name = "lblTitleProp"
        Me.HintLabel.Size = New System.Drawing.Size(103, 13)
        Me.HintLabel.TabIndex = 53
        Me.HintLabel.Text = "Available Properties:"
        '
        'MainTabs
        '
        Me.MainTabs.Controls.Add(Me.SchemaTab)
        Me.MainTabs.Location = New System.Drawing.Point(7, 56)
        Me.MainTabs.Name = "tabCtrlProp"
        Me.MainTabs.SelectedIndex = 0
        Me.MainTabs.Size = New System.Drawing.Size(244, 228)
        Me.MainTabs.TabIndex = 39
        '
        'SchemaTab
        '
        Me.SchemaTab.Controls.Add(Me.tvwSchemaProp)
        Me.SchemaTab.Location = New System.Drawing.Point(4, 22)
        Me.SchemaTab.Name = "tabpgSchemaProp"
        Me.SchemaTab.Padding = New System.Windows.Forms.Padding(3)
        Me.SchemaTab.Size = New System.Drawing.Size(236, 202)
        Me.SchemaTab.TabIndex = 1
        Me.SchemaTab.Text = "From Schema"
        Me.SchemaTab.UseVisualStyleBackColor = True
        '
        'tvwSchemaProp
        '
        Me.tvwSchemaProp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwSchemaProp.HideSelection = False
        Me.tvwSchemaProp.ImageIndex = 9
        Me.tvwSchemaProp.ImageList = Me.IconImageList
        Me.tvwSchemaProp.Indent = 20
        Me.tvwSchemaProp.ItemHeight = 18
        Me.tvwSchemaProp.Location = New System.Drawing.Point(3, 3)
        Me.tvwSchemaProp.Name = "tvwSchemaProp"
        Me.tvwSchemaProp.SelectedImageIndex = 9
        Me.tvwSchemaProp.Size = New System.Drawing.Size(230, 196)
        Me.tvwSchemaProp.TabIndex = 33
        '
        'CloseButton
        '
        Me.CloseButton.Enabled = False
        Me.CloseButton.Image = CType(resources.GetObject("btnAddProp.Image"), System.Drawing.Image)
        Me.CloseButton.Location = New System.Drawing.Point(506, 26)
        Me.CloseButton.Name = "btnAddProp"
        Me.CloseButton.Size = New System.Drawing.Size(30, 27)
        Me.CloseButton.TabIndex = 52
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Location = New System.Drawing.Point(372, 30)
        Me.SearchTextBox.Name = "txtProperty"
        Me.SearchTextBox.Size = New System.Drawing.Size(129, 20)
        Me.SearchTextBox.TabIndex = 51
        '
        'SearchLabel
        '
        Me.SearchLabel.AutoSize = True
        Me.SearchLabel.Location = New System.Drawing.Point(293, 32)
        Me.SearchLabel.Name = "lblAddProp"
        Me.SearchLabel.Size = New System.Drawing.Size(80, 13)
        Me.SearchLabel.TabIndex = 50
        Me.SearchLabel.Text = "Property Name:"
        '
        'CaptionLabel
        '
        Me.CaptionLabel.AutoSize = True
        Me.CaptionLabel.Location = New System.Drawing.Point(293, 7)
        Me.CaptionLabel.Name = "lblExProp"
        Me.CaptionLabel.Size = New System.Drawing.Size(104, 13)
        Me.CaptionLabel.TabIndex = 49
        Me.CaptionLabel.Text = "Excluded Properties:"
        '
        'lvwExProperty
        '
        Me.lvwExProperty.BackColor = System.Drawing.SystemColors.Window
        Me.lvwExProperty.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwExProperty.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwExProperty.LabelEdit = True
        Me.lvwExProperty.Location = New System.Drawing.Point(293, 78)
        Me.lvwExProperty.Name = "lvwExProperty"
        Me.lvwExProperty.Size = New System.Drawing.Size(243, 203)
        Me.lvwExProperty.TabIndex = 48
        Me.lvwExProperty.UseCompatibleStateImageBehavior = False
        '
        'cmdAddProp
        '
        Me.cmdAddProp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddProp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddProp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddProp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddProp.Location = New System.Drawing.Point(257, 143)
        Me.cmdAddProp.Name = "cmdAddProp"
        Me.cmdAddProp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddProp.Size = New System.Drawing.Size(30, 27)
        Me.cmdAddProp.TabIndex = 46
        Me.cmdAddProp.Text = "&>>"
        Me.cmdAddProp.UseVisualStyleBackColor = False
        '
        'cmdRemoveProp
        '
        Me.cmdRemoveProp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemoveProp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemoveProp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveProp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemoveProp.Location = New System.Drawing.Point(257, 177)
        Me.cmdRemoveProp.Name = "cmdRemoveProp"
        Me.cmdRemoveProp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemoveProp.Size = New System.Drawing.Size(30, 27)
        Me.cmdRemoveProp.TabIndex = 47
        Me.cmdRemoveProp.Text = "&<<"
        Me.cmdRemoveProp.UseVisualStyleBackColor = False
        '
        'DetailPanel
        '
        Me.DetailPanel.Controls.Add(Me.ConnectButton)
        Me.DetailPanel.Controls.Add(Me.InfoLabel)
        Me.DetailPanel.Controls.Add(Me.ObjectLabel)
        Me.DetailPanel.Controls.Add(Me.RefreshButton)
        Me.DetailPanel.Controls.Add(Me.FilterTextBox)
        Me.DetailPanel.Controls.Add(Me.FilterLabel)
        Me.DetailPanel.Controls.Add(Me.CountLabel)
        Me.DetailPanel.Controls.Add(Me.lvwSelectedObjects)
        Me.DetailPanel.Controls.Add(Me.cmdAddObject)
        Me.DetailPanel.Controls.Add(Me.cmdRemoveObject)
        Me.DetailPanel.Controls.Add(Me.DetailTabs)
        Me.DetailPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailPanel.Location = New System.Drawing.Point(0, 0)
        Me.DetailPanel.Name = "ObjectTypePanel"
        Me.DetailPanel.Size = New System.Drawing.Size(545, 287)
        Me.DetailPanel.TabIndex = 22
        '
        'ConnectButton
        '
        Me.ConnectButton.AutoSize = True
        Me.ConnectButton.BackColor = System.Drawing.SystemColors.Control
        Me.ConnectButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ConnectButton.FlatAppearance.BorderSize = 0
        Me.ConnectButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ConnectButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ConnectButton.Image = CType(resources.GetObject("btnInfo.Image"), System.Drawing.Image)
        Me.ConnectButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ConnectButton.Location = New System.Drawing.Point(473, 54)
        Me.ConnectButton.Name = "btnInfo"
        Me.ConnectButton.Size = New System.Drawing.Size(22, 22)
        Me.ConnectButton.TabIndex = 48
        Me.ConnectButton.UseVisualStyleBackColor = False
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.Location = New System.Drawing.Point(364, 56)
        Me.InfoLabel.Name = "lblegobj"
        Me.InfoLabel.Size = New System.Drawing.Size(107, 13)
        Me.InfoLabel.TabIndex = 47
        Me.InfoLabel.Text = "Example:domainDNS"
        '
        'ObjectLabel
        '
        Me.ObjectLabel.AutoSize = True
        Me.ObjectLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ObjectLabel.Location = New System.Drawing.Point(7, 7)
        Me.ObjectLabel.Name = "lblObjectType"
        Me.ObjectLabel.Size = New System.Drawing.Size(92, 13)
        Me.ObjectLabel.TabIndex = 46
        Me.ObjectLabel.Text = "Available Objects:"
        '
        'RefreshButton
        '
        Me.RefreshButton.Enabled = False
        Me.RefreshButton.Image = CType(resources.GetObject("btnAddObject.Image"), System.Drawing.Image)
        Me.RefreshButton.Location = New System.Drawing.Point(505, 25)
        Me.RefreshButton.Name = "btnAddObject"
        Me.RefreshButton.Size = New System.Drawing.Size(30, 27)
        Me.RefreshButton.TabIndex = 45
        Me.RefreshButton.UseVisualStyleBackColor = True
        '
        'FilterTextBox
        '
        Me.FilterTextBox.Location = New System.Drawing.Point(364, 28)
        Me.FilterTextBox.Name = "txtObject"
        Me.FilterTextBox.Size = New System.Drawing.Size(137, 20)
        Me.FilterTextBox.TabIndex = 44
        '
        'FilterLabel
        '
        Me.FilterLabel.AutoSize = True
        Me.FilterLabel.Location = New System.Drawing.Point(293, 29)
        Me.FilterLabel.Name = "lblAddObject"
        Me.FilterLabel.Size = New System.Drawing.Size(72, 13)
        Me.FilterLabel.TabIndex = 43
        Me.FilterLabel.Text = "Object Name:"
        '
        'CountLabel
        '
        Me.CountLabel.AutoSize = True
        Me.CountLabel.Location = New System.Drawing.Point(293, 7)
        Me.CountLabel.Name = "lblSelectedObj"
        Me.CountLabel.Size = New System.Drawing.Size(91, 13)
        Me.CountLabel.TabIndex = 42
        Me.CountLabel.Text = "Selected Objects:"
        '
        'lvwSelectedObjects
        '
        Me.lvwSelectedObjects.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedObjects.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedObjects.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedObjects.LabelEdit = True
        Me.lvwSelectedObjects.Location = New System.Drawing.Point(293, 78)
        Me.lvwSelectedObjects.Name = "lvwSelectedObjects"
        Me.lvwSelectedObjects.Size = New System.Drawing.Size(242, 203)
        Me.lvwSelectedObjects.TabIndex = 41
        Me.lvwSelectedObjects.UseCompatibleStateImageBehavior = False
        '
        'cmdAddObject
        '
        Me.cmdAddObject.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddObject.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddObject.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddObject.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddObject.Location = New System.Drawing.Point(257, 143)
        Me.cmdAddObject.Name = "cmdAddObject"
        Me.cmdAddObject.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddObject.Size = New System.Drawing.Size(30, 27)
        Me.cmdAddObject.TabIndex = 39
        Me.cmdAddObject.Text = "&>>"
        Me.cmdAddObject.UseVisualStyleBackColor = False
        '
        'cmdRemoveObject
        '
        Me.cmdRemoveObject.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemoveObject.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemoveObject.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveObject.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemoveObject.Location = New System.Drawing.Point(257, 177)
        Me.cmdRemoveObject.Name = "cmdRemoveObject"
        Me.cmdRemoveObject.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemoveObject.Size = New System.Drawing.Size(30, 27)
        Me.cmdRemoveObject.TabIndex = 40
        Me.cmdRemoveObject.Text = "&<<"
        Me.cmdRemoveObject.UseVisualStyleBackColor = False
        '
        'DetailTabs
        '
        Me.DetailTabs.Controls.Add(Me.GeneralTab)
        Me.DetailTabs.Controls.Add(Me.PropertiesTab)
        Me.DetailTabs.Location = New System.Drawing.Point(7, 29)
        Me.DetailTabs.Name = "tbctrlObject"
        Me.DetailTabs.SelectedIndex = 0
        Me.DetailTabs.Size = New System.Drawing.Size(244, 252)
        Me.DetailTabs.TabIndex = 38
        '
        'GeneralTab
        '
        Me.GeneralTab.Controls.Add(Me.PropertyList)
        Me.GeneralTab.Location = New System.Drawing.Point(4, 22)
        Me.GeneralTab.Name = "tbpgGenObject"
        Me.GeneralTab.Padding = New System.Windows.Forms.Padding(3)
        Me.GeneralTab.Size = New System.Drawing.Size(236, 226)
        Me.GeneralTab.TabIndex = 0
        Me.GeneralTab.Text = "General"
        Me.GeneralTab.UseVisualStyleBackColor = True
        '
        'PropertyList
        '
        Me.PropertyList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyList.Location = New System.Drawing.Point(3, 3)
        Me.PropertyList.Name = "lvwGeneralObject"
        Me.PropertyList.Size = New System.Drawing.Size(230, 220)
        Me.PropertyList.TabIndex = 0
        Me.PropertyList.UseCompatibleStateImageBehavior = False
        '
        'PropertiesTab
        '
        Me.PropertiesTab.Controls.Add(Me.tvwAllObject)
        Me.PropertiesTab.Location = New System.Drawing.Point(4, 22)
        Me.PropertiesTab.Name = "tbpgSchemaObj"
        Me.PropertiesTab.Padding = New System.Windows.Forms.Padding(3)
        Me.PropertiesTab.Size = New System.Drawing.Size(236, 226)
        Me.PropertiesTab.TabIndex = 1
        Me.PropertiesTab.Text = "From Schema"
        Me.PropertiesTab.UseVisualStyleBackColor = True
        '
        'tvwAllObject
        '
        Me.tvwAllObject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwAllObject.HideSelection = False
        Me.tvwAllObject.ImageIndex = 9
        Me.tvwAllObject.ImageList = Me.IconImageList
        Me.tvwAllObject.Indent = 20
        Me.tvwAllObject.ItemHeight = 18
        Me.tvwAllObject.Location = New System.Drawing.Point(3, 3)
        Me.tvwAllObject.Name = "tvwAllObject"
        Me.tvwAllObject.SelectedImageIndex = 10
        Me.tvwAllObject.Size = New System.Drawing.Size(230, 220)
        Me.tvwAllObject.TabIndex = 33
        '
        'StatusPanel
        '
        Me.StatusPanel.Controls.Add(Me.ValueLabel)
        Me.StatusPanel.Controls.Add(Me.ServerComboBox)
        Me.StatusPanel.Controls.Add(Me.ServerLabel)
        Me.StatusPanel.Controls.Add(Me.PrimaryRadioButton)
        Me.StatusPanel.Controls.Add(Me.ListGroup)
        Me.StatusPanel.Controls.Add(Me.PasswordValue)
        Me.StatusPanel.Controls.Add(Me.NameTextBox)
        Me.StatusPanel.Controls.Add(Me.SecondaryRadioButton)
        Me.StatusPanel.Controls.Add(Me.NameLabel)
        Me.StatusPanel.Controls.Add(Me.PasswordLabel)
        Me.StatusPanel.Controls.Add(Me.TypeLabel)
        Me.StatusPanel.Controls.Add(Me.HostLabel)
        Me.StatusPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusPanel.Location = New System.Drawing.Point(0, 0)
        Me.StatusPanel.Name = "SQLSettingsPanel"
        Me.StatusPanel.Size = New System.Drawing.Size(545, 287)
        Me.StatusPanel.TabIndex = 0
        '
        'ValueLabel
        '
        Me.ValueLabel.Location = New System.Drawing.Point(13, 72)
        Me.ValueLabel.Name = "lblSQLNote"
        Me.ValueLabel.Size = New System.Drawing.Size(514, 30)
        Me.ValueLabel.TabIndex = 21
        Me.ValueLabel.Text = "Label1"
        '
        'ServerComboBox
        '
        Me.ServerComboBox.FormattingEnabled = True
        Me.ServerComboBox.Location = New System.Drawing.Point(153, 188)
        Me.ServerComboBox.Name = "cboUserName"
        Me.ServerComboBox.Size = New System.Drawing.Size(181, 21)
        Me.ServerComboBox.TabIndex = 6
        '
        'ServerLabel
        '
        Me.ServerLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ServerLabel.Image = CType(resources.GetObject("Label2.Image"), System.Drawing.Image)
        Me.ServerLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ServerLabel.Location = New System.Drawing.Point(12, 113)
        Me.ServerLabel.Name = "Label2"
        Me.ServerLabel.Size = New System.Drawing.Size(128, 21)
        Me.ServerLabel.TabIndex = 2
        Me.ServerLabel.Text = "Authentication Mode:"
        Me.ServerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PrimaryRadioButton
        '
        Me.PrimaryRadioButton.AutoSize = True
        Me.PrimaryRadioButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrimaryRadioButton.Location = New System.Drawing.Point(56, 159)
        Me.PrimaryRadioButton.Name = "SQLAuthenticationOption"
        Me.PrimaryRadioButton.Size = New System.Drawing.Size(152, 17)
        Me.PrimaryRadioButton.TabIndex = 4
        Me.PrimaryRadioButton.Text = "S&QL Server Authentication"
        Me.PrimaryRadioButton.UseVisualStyleBackColor = True
        '
        'ListGroup
        '
        Me.ListGroup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListGroup.Location = New System.Drawing.Point(15, 105)
        Me.ListGroup.Name = "GroupBox1"
        Me.ListGroup.Size = New System.Drawing.Size(510, 3)
        Me.ListGroup.TabIndex = 3
        Me.ListGroup.TabStop = False
        '
        'PasswordValue
        '
        Me.PasswordValue.AcceptsReturn = True
        Me.PasswordValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PasswordValue.Location = New System.Drawing.Point(153, 215)
        Me.PasswordValue.Name = "PasswordValue"
        Me.PasswordValue.Size = New System.Drawing.Size(181, 21)
        Me.PasswordValue.TabIndex = 8
        Me.PasswordValue.UseSystemPasswordChar = True
        '
        'NameTextBox
        '
        Me.NameTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NameTextBox.Location = New System.Drawing.Point(83, 19)
        Me.NameTextBox.Name = "SQLServerValue"
        Me.NameTextBox.Size = New System.Drawing.Size(232, 21)
        Me.NameTextBox.TabIndex = 1
        '
        'SecondaryRadioButton
        '
        Me.SecondaryRadioButton.AutoSize = True
        Me.SecondaryRadioButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SecondaryRadioButton.Location = New System.Drawing.Point(56, 137)
        Me.SecondaryRadioButton.Name = "WinDowsAuthenticationOption"
        Me.SecondaryRadioButton.Size = New System.Drawing.Size(297, 17)
        Me.SecondaryRadioButton.TabIndex = 3
        Me.SecondaryRadioButton.Text = "&Windows Authentication (uses currently logged on user) "
        Me.SecondaryRadioButton.UseVisualStyleBackColor = True
        '
        'NameLabel
        '
        Me.NameLabel.AutoSize = True
        Me.NameLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NameLabel.Location = New System.Drawing.Point(84, 215)
        Me.NameLabel.Name = "PasswordLabel"
        Me.NameLabel.Size = New System.Drawing.Size(57, 13)
        Me.NameLabel.TabIndex = 7
        Me.NameLabel.Text = "&Password:"
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PasswordLabel.Location = New System.Drawing.Point(84, 188)
        Me.PasswordLabel.Name = "UserNameLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(63, 13)
        Me.PasswordLabel.TabIndex = 5
        Me.PasswordLabel.Text = "&User Name:"
        '
        'TypeLabel
        '
        Me.TypeLabel.AutoSize = True
        Me.TypeLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TypeLabel.Location = New System.Drawing.Point(85, 48)
        Me.TypeLabel.Name = "SQLExampleLabel"
        Me.TypeLabel.Size = New System.Drawing.Size(92, 13)
        Me.TypeLabel.TabIndex = 2
        Me.TypeLabel.Text = "e.g., MSSQLSRV1"
        '
        'HostLabel
        '
        Me.HostLabel.AutoSize = True
        Me.HostLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HostLabel.Location = New System.Drawing.Point(12, 22)
        Me.HostLabel.Name = "SQLServerLabel"
        Me.HostLabel.Size = New System.Drawing.Size(65, 13)
        Me.HostLabel.TabIndex = 0
        Me.HostLabel.Text = "&SQL Server:"
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.LayoutPanel)
        Me.BottomPanel.Controls.Add(Me.ObjectGrid)
        Me.BottomPanel.Controls.Add(Me.MainMenu)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BottomPanel.Location = New System.Drawing.Point(0, 0)
        Me.BottomPanel.Name = "DomainSettingsPAnel"
        Me.BottomPanel.Size = New System.Drawing.Size(545, 287)
        Me.BottomPanel.TabIndex = 7
        '
        'LayoutPanel
        '
        Me.LayoutPanel.AutoSize = True
        Me.LayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.LayoutPanel.ColumnCount = 1
        Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutPanel.Controls.Add(Me.tbOp, 0, 0)
        Me.LayoutPanel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayoutPanel.Location = New System.Drawing.Point(279, 2)
        Me.LayoutPanel.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.LayoutPanel.Name = "TableLayoutPanel1"
        Me.LayoutPanel.RowCount = 1
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutPanel.Size = New System.Drawing.Size(281, 29)
        Me.LayoutPanel.TabIndex = 14
        '
        'tbOp
        '
        Me.tbOp.Dock = System.Windows.Forms.DockStyle.None
        Me.tbOp.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbOp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddNewServerButton, Me.FirstSeparator, Me.EditServerButton, Me.SecondSeparator, Me.DeleteServerButton, Me.ThirdSeparator, Me.ServerPropertiesButton})
        Me.tbOp.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.tbOp.Location = New System.Drawing.Point(2, 2)
        Me.tbOp.Name = "tbOp"
        Me.tbOp.Size = New System.Drawing.Size(246, 25)
        Me.tbOp.TabIndex = 2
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
        'FirstSeparator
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
        'SecondSeparator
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
        'ThirdSeparator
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
        'ObjectGrid
        '
        Me.ObjectGrid.AllowUserToAddRows = False
        Me.ObjectGrid.AllowUserToDeleteRows = False
        Me.ObjectGrid.AllowUserToResizeRows = False
        Me.ObjectGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.ObjectGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ObjectGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.ObjectGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.ObjectGrid.Location = New System.Drawing.Point(9, 33)
        Me.ObjectGrid.MultiSelect = False
        Me.ObjectGrid.Name = "grdDomains"
        Me.ObjectGrid.ReadOnly = True
        Me.ObjectGrid.RowHeadersVisible = False
        Me.ObjectGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ObjectGrid.Size = New System.Drawing.Size(523, 240)
        Me.ObjectGrid.TabIndex = 12
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenuItem})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "ServerMenu"
        Me.MainMenu.Size = New System.Drawing.Size(545, 24)
        Me.MainMenu.TabIndex = 13
        Me.MainMenu.Text = "MenuStrip1"
        Me.MainMenu.Visible = False
        '
        'FileMenuItem
        '
        Me.FileMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditMenuItem, Me.ViewMenuItem, Me.ToolsMenuItem, Me.HelpMenuItem})
        Me.FileMenuItem.Name = "ServerShortcutsToolStripMenuItem"
        Me.FileMenuItem.Size = New System.Drawing.Size(100, 20)
        Me.FileMenuItem.Text = "Server Shortcuts"
        Me.FileMenuItem.Visible = False
        '
        'EditMenuItem
        '
        Me.EditMenuItem.Name = "AddServerToolStripMenuItem"
        Me.EditMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.EditMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.EditMenuItem.Text = "Add Server"
        '
        'ViewMenuItem
        '
        Me.ViewMenuItem.Name = "EditServerToolStripMenuItem"
        Me.ViewMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.ViewMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.ViewMenuItem.Text = "Edit Server"
        '
        'ToolsMenuItem
        '
        Me.ToolsMenuItem.Name = "DeleteServerToolStripMenuItem"
        Me.ToolsMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.ToolsMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.ToolsMenuItem.Text = "Delete Server"
        '
        'HelpMenuItem
        '
        Me.HelpMenuItem.Name = "ServerPropertiesToolStripMenuItem"
        Me.HelpMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.HelpMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.HelpMenuItem.Text = "Server Properties"
        '
        'MainSplitter
        '
        Me.MainSplitter.Location = New System.Drawing.Point(190, 0)
        Me.MainSplitter.Name = "Splitter2"
        Me.MainSplitter.Size = New System.Drawing.Size(3, 287)
        Me.MainSplitter.TabIndex = 2
        Me.MainSplitter.TabStop = False
        '
        'ServerTree
        '
        Me.ServerTree.Dock = System.Windows.Forms.DockStyle.Left
        Me.ServerTree.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ServerTree.HideSelection = False
        Me.ServerTree.ImageIndex = 0
        Me.ServerTree.ImageList = Me.IconImageList
        Me.ServerTree.ItemHeight = 20
        Me.ServerTree.Location = New System.Drawing.Point(0, 0)
        Me.ServerTree.Name = "tvwSettings"
        TreeNode1.ImageIndex = 8
        TreeNode1.Name = "DomainNode"
        TreeNode1.SelectedImageIndex = 8
        TreeNode1.Tag = "domain"
        TreeNode1.Text = "Domain Settings"
        TreeNode2.ImageIndex = 3
        TreeNode2.Name = "SQLNode"
        TreeNode2.SelectedImageKey = "dbs.ico"
        TreeNode2.Tag = "sql"
        TreeNode2.Text = "SQL Server Settings"
        TreeNode3.ImageIndex = 10
        TreeNode3.Name = "ObjectTypeNode"
        TreeNode3.SelectedImageKey = "field"
        TreeNode3.Tag = "ObjectType"
        TreeNode3.Text = "Object Settings"
        TreeNode4.ImageIndex = 13
        TreeNode4.Name = "Property"
        TreeNode4.SelectedImageIndex = 13
        TreeNode4.Tag = "Property"
        TreeNode4.Text = "Property Settings"
        TreeNode5.ImageKey = "CR.ico"
        TreeNode5.Name = "ADChangeTrackerNode"
        TreeNode5.SelectedImageKey = "CR.ico"
        TreeNode5.Tag = "ADChangeTracker Settings"
        TreeNode5.Text = "ADChangeTracker Settings"
        Me.ServerTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode5})
        Me.ServerTree.SelectedImageIndex = 0
        Me.ServerTree.Size = New System.Drawing.Size(190, 287)
        Me.ServerTree.TabIndex = 0
        '
        'TreeContextMenu
        '
        Me.TreeContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RenameMenuItem, Me.DeleteMenuItem})
        Me.TreeContextMenu.Name = "CtMenuStrip"
        Me.TreeContextMenu.Size = New System.Drawing.Size(153, 70)
        '
        'RenameMenuItem
        '
        Me.RenameMenuItem.Name = "ctxConnectAs"
        Me.RenameMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.RenameMenuItem.Text = "Connect ..."
        '
        'DeleteMenuItem
        '
        Me.DeleteMenuItem.Name = "ctxRefresh"
        Me.DeleteMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.DeleteMenuItem.Text = "Refresh..."
        Me.DeleteMenuItem.Visible = False
        '
        'ConfigurationSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(738, 391)
        Me.Controls.Add(Me.LeftPanel)
        Me.Controls.Add(Me.ContentPanel)
        Me.Controls.Add(Me.ToolbarPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MainMenuStrip = Me.MainMenu
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigurationSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ContentPanel.ResumeLayout(False)
        Me.ContentPanel.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolbarPanel.ResumeLayout(False)
        Me.LeftPanel.ResumeLayout(False)
        Me.RightPanel.ResumeLayout(False)
        Me.FooterPanel.ResumeLayout(False)
        Me.FooterPanel.PerformLayout()
        Me.MainTabs.ResumeLayout(False)
        Me.SchemaTab.ResumeLayout(False)
        Me.DetailPanel.ResumeLayout(False)
        Me.DetailPanel.PerformLayout()
        Me.DetailTabs.ResumeLayout(False)
        Me.GeneralTab.ResumeLayout(False)
        Me.PropertiesTab.ResumeLayout(False)
        Me.StatusPanel.ResumeLayout(False)
        Me.StatusPanel.PerformLayout()
        Me.BottomPanel.ResumeLayout(False)
        Me.BottomPanel.PerformLayout()
        Me.LayoutPanel.ResumeLayout(False)
        Me.LayoutPanel.PerformLayout()
        Me.tbOp.ResumeLayout(False)
        Me.tbOp.PerformLayout()
        CType(Me.ObjectGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.TreeContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
