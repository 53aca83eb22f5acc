<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mdiADCTracker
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mdiADCTracker))
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.FileMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UserProfilesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PropertyExclusionMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ConfigurationMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolBarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusBarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EventViewerPaneMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WindowsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CascadeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TileVerticalMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TileHorizontalMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseAllMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ArrangeIconsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.TipsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.CheckForChangesButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ChangeReportsButton = New System.Windows.Forms.ToolStripDropDownButton()
        Me.AdReportsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GpoReportsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SearchButton = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ChangeHistoryMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EventsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EventsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.HistoryManagerButton = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ChangeHistoryManagerMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearEventsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ServiceSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.RealTimeEventsButton = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ServiceControllerItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlertsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.ProgressImageLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusbarProgressLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.InfoToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ImageList16x16 = New System.Windows.Forms.ImageList(Me.components)
        Me.picAboutImage = New System.Windows.Forms.PictureBox()
        Me.img16by16 = New System.Windows.Forms.ImageList(Me.components)
        Me.MainMenu.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.StatusBar.SuspendLayout()
        CType(Me.picAboutImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenuItem, Me.ToolsMenuItem, Me.ViewMenuItem, Me.WindowsMenuItem, Me.HelpMenuItem})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.MdiWindowListItem = Me.WindowsMenuItem
        Me.MainMenu.Name = "MenuStrip"
        Me.MainMenu.Size = New System.Drawing.Size(749, 24)
        Me.MainMenu.TabIndex = 5
        Me.MainMenu.Text = "MenuStrip"
        '
        'FileMenuItem
        '
        Me.FileMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitMenuItem})
        Me.FileMenuItem.ImageTransparentColor = System.Drawing.SystemColors.ActiveBorder
        Me.FileMenuItem.Name = "FileMenu"
        Me.FileMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileMenuItem.Text = "&File"
        '
        'ExitMenuItem
        '
        Me.ExitMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitMenuItem.Size = New System.Drawing.Size(103, 22)
        Me.ExitMenuItem.Text = "E&xit"
        '
        'ToolsMenuItem
        '
        Me.ToolsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UserProfilesMenuItem, Me.PropertyExclusionMenuItem, Me.ToolsSeparator, Me.ConfigurationMenuItem})
        Me.ToolsMenuItem.Name = "ToolsMenu"
        Me.ToolsMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ToolsMenuItem.Text = "&Tools"
        '
        'UserProfilesMenuItem
        '
        Me.UserProfilesMenuItem.Name = "UsersProfileManagerToolStripMenuItem"
        Me.UserProfilesMenuItem.Size = New System.Drawing.Size(204, 22)
        Me.UserProfilesMenuItem.Text = "User Profiles..."
        '
        'PropertyExclusionMenuItem
        '
        Me.PropertyExclusionMenuItem.Name = "PropertyExclusionToolStripMenuItem"
        Me.PropertyExclusionMenuItem.Size = New System.Drawing.Size(204, 22)
        Me.PropertyExclusionMenuItem.Text = "Exclude Properties..."
        Me.PropertyExclusionMenuItem.Visible = False
        '
        'ToolsSeparator
        '
        Me.ToolsSeparator.Name = "ToolStripSeparator9"
        Me.ToolsSeparator.Size = New System.Drawing.Size(201, 6)
        '
        'ConfigurationMenuItem
        '
        Me.ConfigurationMenuItem.Name = "OptionsToolStripMenuItem"
        Me.ConfigurationMenuItem.Size = New System.Drawing.Size(204, 22)
        Me.ConfigurationMenuItem.Text = "&Configuration Settings..."
        '
        'ViewMenuItem
        '
        Me.ViewMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolBarMenuItem, Me.StatusBarMenuItem, Me.EventViewerPaneMenuItem})
        Me.ViewMenuItem.Name = "ViewMenu"
        Me.ViewMenuItem.Size = New System.Drawing.Size(41, 20)
        Me.ViewMenuItem.Text = "&View"
        '
        'ToolBarMenuItem
        '
        Me.ToolBarMenuItem.Checked = True
        Me.ToolBarMenuItem.CheckOnClick = True
        Me.ToolBarMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToolBarMenuItem.Name = "ToolBarToolStripMenuItem"
        Me.ToolBarMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.ToolBarMenuItem.Text = "&Toolbar"
        '
        'StatusBarMenuItem
        '
        Me.StatusBarMenuItem.Checked = True
        Me.StatusBarMenuItem.CheckOnClick = True
        Me.StatusBarMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.StatusBarMenuItem.Name = "StatusBarToolStripMenuItem"
        Me.StatusBarMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.StatusBarMenuItem.Text = "&Status Bar"
        '
        'EventViewerPaneMenuItem
        '
        Me.EventViewerPaneMenuItem.Checked = True
        Me.EventViewerPaneMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.EventViewerPaneMenuItem.Name = "EventViewerReferencePaneToolStripMenuItem"
        Me.EventViewerPaneMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.EventViewerPaneMenuItem.Text = "Event Viewer Reference Pane"
        '
        'WindowsMenuItem
        '
        Me.WindowsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CascadeMenuItem, Me.TileVerticalMenuItem, Me.TileHorizontalMenuItem, Me.CloseAllMenuItem, Me.ArrangeIconsMenuItem})
        Me.WindowsMenuItem.Name = "WindowsMenu"
        Me.WindowsMenuItem.Size = New System.Drawing.Size(57, 20)
        Me.WindowsMenuItem.Text = "&Window"
        '
        'CascadeMenuItem
        '
        Me.CascadeMenuItem.Name = "CascadeToolStripMenuItem"
        Me.CascadeMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.CascadeMenuItem.Text = "&Cascade"
        '
        'TileVerticalMenuItem
        '
        Me.TileVerticalMenuItem.Name = "TileVerticalToolStripMenuItem"
        Me.TileVerticalMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.TileVerticalMenuItem.Text = "Tile &Vertically"
        '
        'TileHorizontalMenuItem
        '
        Me.TileHorizontalMenuItem.Name = "TileHorizontalToolStripMenuItem"
        Me.TileHorizontalMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.TileHorizontalMenuItem.Text = "Tile &Horizontally"
        '
        'CloseAllMenuItem
        '
        Me.CloseAllMenuItem.Name = "CloseAllToolStripMenuItem"
        Me.CloseAllMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.CloseAllMenuItem.Text = "C&lose All"
        '
        'ArrangeIconsMenuItem
        '
        Me.ArrangeIconsMenuItem.Name = "ArrangeIconsToolStripMenuItem"
        Me.ArrangeIconsMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.ArrangeIconsMenuItem.Text = "&Arrange Icons"
        '
        'HelpMenuItem
        '
        Me.HelpMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsMenuItem, Me.ContentsSeparator, Me.TipsMenuItem, Me.AboutSeparator, Me.AboutMenuItem})
        Me.HelpMenuItem.Name = "HelpMenu"
        Me.HelpMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpMenuItem.Text = "&Help"
        '
        'ContentsMenuItem
        '
        Me.ContentsMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.ContentsMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.ContentsMenuItem.Text = "&Contents"
        '
        'ContentsSeparator
        '
        Me.ContentsSeparator.Name = "ToolStripSeparator8"
        Me.ContentsSeparator.Size = New System.Drawing.Size(145, 6)
        '
        'TipsMenuItem
        '
        Me.TipsMenuItem.Name = "TipsToolStripMenuItem"
        Me.TipsMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.TipsMenuItem.Text = "&Tips..."
        '
        'AboutSeparator
        '
        Me.AboutSeparator.Name = "ToolStripSeparator2"
        Me.AboutSeparator.Size = New System.Drawing.Size(145, 6)
        '
        'AboutMenuItem
        '
        Me.AboutMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.AboutMenuItem.Text = "&About..."
        '
        'MainToolStrip
        '
        Me.MainToolStrip.AutoSize = False
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckForChangesButton, Me.ToolbarSeparator, Me.ChangeReportsButton, Me.ReportsSeparator, Me.SearchButton, Me.EventsSeparator, Me.HistoryManagerButton, Me.ServiceSeparator, Me.RealTimeEventsButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 24)
        Me.MainToolStrip.Name = "NewSearchButton"
        Me.MainToolStrip.Size = New System.Drawing.Size(749, 59)
        Me.MainToolStrip.TabIndex = 6
        Me.MainToolStrip.Text = "ToolStrip"
        '
        'CheckForChangesButton
        '
        Me.CheckForChangesButton.Image = CType(resources.GetObject("CheckForChangesButton.Image"), System.Drawing.Image)
        Me.CheckForChangesButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.CheckForChangesButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CheckForChangesButton.Name = "CheckForChangesButton"
        Me.CheckForChangesButton.Size = New System.Drawing.Size(82, 56)
        Me.CheckForChangesButton.Text = "Track Changes"
        Me.CheckForChangesButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolbarSeparator
        '
        Me.ToolbarSeparator.Name = "ToolStripSeparator1"
        Me.ToolbarSeparator.Size = New System.Drawing.Size(6, 59)
        '
        'ChangeReportsButton
        '
        Me.ChangeReportsButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AdReportsMenuItem, Me.GpoReportsMenuItem})
        Me.ChangeReportsButton.Image = CType(resources.GetObject("NewToolStripButton.Image"), System.Drawing.Image)
        Me.ChangeReportsButton.ImageTransparentColor = System.Drawing.Color.Black
        Me.ChangeReportsButton.Name = "NewToolStripButton"
        Me.ChangeReportsButton.Size = New System.Drawing.Size(98, 56)
        Me.ChangeReportsButton.Text = "Change Reports"
        Me.ChangeReportsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'AdReportsMenuItem
        '
        Me.AdReportsMenuItem.Name = "ADReportsToolStripMenuItem"
        Me.AdReportsMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
                    Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.AdReportsMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.AdReportsMenuItem.Text = "&AD Reports..."
        '
        'GpoReportsMenuItem
        '
        Me.GpoReportsMenuItem.Name = "GPOReportsToolStripMenuItem"
        Me.GpoReportsMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
                    Or System.Windows.Forms.Keys.G), System.Windows.Forms.Keys)
        Me.GpoReportsMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.GpoReportsMenuItem.Text = "&GPO Reports..."
        '
        'ReportsSeparator
        '
        Me.ReportsSeparator.Name = "ToolStripSeparator4"
        Me.ReportsSeparator.Size = New System.Drawing.Size(6, 59)
        '
        'SearchButton
        '
        Me.SearchButton.AutoSize = False
        Me.SearchButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ChangeHistoryMenuItem, Me.EventsMenuItem})
        Me.SearchButton.Image = CType(resources.GetObject("SearchDropDownButton.Image"), System.Drawing.Image)
        Me.SearchButton.ImageTransparentColor = System.Drawing.Color.Black
        Me.SearchButton.Name = "SearchDropDownButton"
        Me.SearchButton.Size = New System.Drawing.Size(82, 56)
        Me.SearchButton.Text = "Search"
        Me.SearchButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ChangeHistoryMenuItem
        '
        Me.ChangeHistoryMenuItem.Name = "ChangeHistoryMnuItem"
        Me.ChangeHistoryMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
                    Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.ChangeHistoryMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.ChangeHistoryMenuItem.Text = "&Change History..."
        '
        'EventsMenuItem
        '
        Me.EventsMenuItem.Name = "EventsMenuItem"
        Me.EventsMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
                    Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.EventsMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.EventsMenuItem.Text = "&Events..."
        '
        'EventsSeparator
        '
        Me.EventsSeparator.Name = "ToolStripSeparator6"
        Me.EventsSeparator.Size = New System.Drawing.Size(6, 59)
        '
        'HistoryManagerButton
        '
        Me.HistoryManagerButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ChangeHistoryManagerMenuItem, Me.ClearEventsMenuItem})
        Me.HistoryManagerButton.Image = CType(resources.GetObject("OpenToolStripButton.Image"), System.Drawing.Image)
        Me.HistoryManagerButton.ImageTransparentColor = System.Drawing.Color.Black
        Me.HistoryManagerButton.Name = "OpenToolStripButton"
        Me.HistoryManagerButton.Size = New System.Drawing.Size(99, 56)
        Me.HistoryManagerButton.Text = "History Manager"
        Me.HistoryManagerButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ChangeHistoryManagerMenuItem
        '
        Me.ChangeHistoryManagerMenuItem.Name = "ChangeHistoryToolStripMenuItem"
        Me.ChangeHistoryManagerMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
                    Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.ChangeHistoryManagerMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.ChangeHistoryManagerMenuItem.Text = "C&hange History..."
        '
        'ClearEventsMenuItem
        '
        Me.ClearEventsMenuItem.Name = "ClearEventsToolStripMenuItem"
        Me.ClearEventsMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
                    Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.ClearEventsMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.ClearEventsMenuItem.Text = "E&vents History..."
        '
        'ServiceSeparator
        '
        Me.ServiceSeparator.Name = "ToolStripSeparator3"
        Me.ServiceSeparator.Size = New System.Drawing.Size(6, 59)
        '
        'RealTimeEventsButton
        '
        Me.RealTimeEventsButton.AutoSize = False
        Me.RealTimeEventsButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ServiceControllerItem, Me.AlertsMenuItem})
        Me.RealTimeEventsButton.Image = CType(resources.GetObject("ServiceDropDown.Image"), System.Drawing.Image)
        Me.RealTimeEventsButton.ImageTransparentColor = System.Drawing.Color.Black
        Me.RealTimeEventsButton.Name = "ServiceDropDown"
        Me.RealTimeEventsButton.Size = New System.Drawing.Size(110, 56)
        Me.RealTimeEventsButton.Text = "Real Time Events"
        Me.RealTimeEventsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ServiceControllerItem
        '
        Me.ServiceControllerItem.Name = "ServiceControllerMenuItem"
        Me.ServiceControllerItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.ServiceControllerItem.Size = New System.Drawing.Size(216, 22)
        Me.ServiceControllerItem.Text = "S&ervice Controller..."
        '
        'AlertsMenuItem
        '
        Me.AlertsMenuItem.Name = "AlertsMenuItem"
        Me.AlertsMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.AlertsMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.AlertsMenuItem.Text = "&Alerts..."
        '
        'StatusBar
        '
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProgressImageLabel, Me.StatusbarProgressLabel})
        Me.StatusBar.Location = New System.Drawing.Point(0, 366)
        Me.StatusBar.Name = "StatusStrip"
        Me.StatusBar.Size = New System.Drawing.Size(749, 22)
        Me.StatusBar.TabIndex = 7
        Me.StatusBar.Text = "StatusStrip"
        '
        'ProgressImageLabel
        '
        Me.ProgressImageLabel.Image = CType(resources.GetObject("imgProgress.Image"), System.Drawing.Image)
        Me.ProgressImageLabel.Name = "imgProgress"
        Me.ProgressImageLabel.Size = New System.Drawing.Size(16, 17)
        Me.ProgressImageLabel.Visible = False
        '
        'StatusbarProgressLabel
        '
        Me.StatusbarProgressLabel.Name = "lblStatusbarProgressLabel"
        Me.StatusbarProgressLabel.Size = New System.Drawing.Size(38, 17)
        Me.StatusbarProgressLabel.Text = "Status"
        Me.StatusbarProgressLabel.Visible = False
        '
        'ImageList16x16
        '
        Me.ImageList16x16.ImageStream = CType(resources.GetObject("img16x16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList16x16.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList16x16.Images.SetKeyName(0, "added")
        Me.ImageList16x16.Images.SetKeyName(1, "modified")
        Me.ImageList16x16.Images.SetKeyName(2, "deleted")
        Me.ImageList16x16.Images.SetKeyName(3, "Domains")
        Me.ImageList16x16.Images.SetKeyName(4, "User")
        Me.ImageList16x16.Images.SetKeyName(5, "propertiesORoptions.ico")
        '
        'picAboutImage
        '
        Me.picAboutImage.BackColor = System.Drawing.Color.Transparent
        Me.picAboutImage.Cursor = System.Windows.Forms.Cursors.Default
        Me.picAboutImage.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picAboutImage.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picAboutImage.Image = CType(resources.GetObject("picAboutImage.Image"), System.Drawing.Image)
        Me.picAboutImage.Location = New System.Drawing.Point(346, 202)
        Me.picAboutImage.Name = "picAboutImage"
        Me.picAboutImage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picAboutImage.Size = New System.Drawing.Size(60, 60)
        Me.picAboutImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picAboutImage.TabIndex = 11
        Me.picAboutImage.TabStop = False
        Me.picAboutImage.Visible = False
        '
        'img16by16
        '
        Me.img16by16.ImageStream = CType(resources.GetObject("img16by16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img16by16.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.img16by16.Images.SetKeyName(0, "starter gpos")
        Me.img16by16.Images.SetKeyName(1, "reportwindow")
        Me.img16by16.Images.SetKeyName(2, "report")
        Me.img16by16.Images.SetKeyName(3, "filter_old")
        Me.img16by16.Images.SetKeyName(4, "field")
        Me.img16by16.Images.SetKeyName(5, "BRreport")
        Me.img16by16.Images.SetKeyName(6, "computers")
        Me.img16by16.Images.SetKeyName(7, "sites")
        Me.img16by16.Images.SetKeyName(8, "users")
        Me.img16by16.Images.SetKeyName(9, "groups")
        Me.img16by16.Images.SetKeyName(10, "foreign security principals")
        Me.img16by16.Images.SetKeyName(11, "computer accounts")
        Me.img16by16.Images.SetKeyName(12, "rsop")
        Me.img16by16.Images.SetKeyName(13, "wmi filters")
        Me.img16by16.Images.SetKeyName(14, "domain")
        Me.img16by16.Images.SetKeyName(15, "clock")
        Me.img16by16.Images.SetKeyName(16, "SchFolder")
        Me.img16by16.Images.SetKeyName(17, "filter")
        Me.img16by16.Images.SetKeyName(18, "export")
        Me.img16by16.Images.SetKeyName(19, "refreshdata")
        Me.img16by16.Images.SetKeyName(20, "image16.ico")
        Me.img16by16.Images.SetKeyName(21, "image17.ico")
        Me.img16by16.Images.SetKeyName(22, "group policy objects")
        Me.img16by16.Images.SetKeyName(23, "contacts")
        Me.img16by16.Images.SetKeyName(24, "password settings objects")
        Me.img16by16.Images.SetKeyName(25, "document.ico")
        Me.img16by16.Images.SetKeyName(26, "custom report 24x24_old.ico")
        Me.img16by16.Images.SetKeyName(27, "security reports")
        Me.img16by16.Images.SetKeyName(28, "auditing reports")
        Me.img16by16.Images.SetKeyName(29, "FindData")
        Me.img16by16.Images.SetKeyName(30, "customize")
        Me.img16by16.Images.SetKeyName(31, "email")
        Me.img16by16.Images.SetKeyName(32, "adsummary")
        Me.img16by16.Images.SetKeyName(33, "quickreport")
        Me.img16by16.Images.SetKeyName(34, "folder")
        Me.img16by16.Images.SetKeyName(35, "dsquery")
        Me.img16by16.Images.SetKeyName(36, "nodata")
        Me.img16by16.Images.SetKeyName(37, "warn")
        Me.img16by16.Images.SetKeyName(38, "Computers_Blue")
        Me.img16by16.Images.SetKeyName(39, "Computer_Blue")
        '
        'mdiADCTracker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(749, 388)
        Me.Controls.Add(Me.picAboutImage)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Controls.Add(Me.MainMenu)
        Me.Controls.Add(Me.StatusBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "mdiADCTracker"
        Me.Text = "mdiADCTracker"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        CType(Me.picAboutImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ContentsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContentsSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ArrangeIconsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseAllMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CascadeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileVerticalMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileHorizontalMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfigurationMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents StatusbarProgressLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolbarSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents ViewMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolBarMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBarMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList16x16 As System.Windows.Forms.ImageList
    Friend WithEvents UserProfilesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents picAboutImage As System.Windows.Forms.PictureBox
    Public WithEvents img16by16 As System.Windows.Forms.ImageList
    Friend WithEvents PropertyExclusionMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckForChangesButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents EventViewerPaneMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProgressImageLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ChangeReportsButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents AdReportsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GpoReportsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ServiceSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ReportsSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RealTimeEventsButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ServiceControllerItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EventsSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SearchButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ChangeHistoryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EventsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HistoryManagerButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ChangeHistoryManagerMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearEventsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlertsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TipsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
