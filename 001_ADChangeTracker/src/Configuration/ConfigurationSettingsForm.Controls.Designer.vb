Namespace Configuration
Partial Class ConfigurationSettingsForm
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents SettingsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents IconPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents IconImageList As System.Windows.Forms.ImageList
    Friend WithEvents ToolbarPanel As System.Windows.Forms.Panel
    Friend WithEvents ObjectGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents LeftPanel As System.Windows.Forms.Panel
    Friend WithEvents RightPanel As System.Windows.Forms.Panel
    Friend WithEvents StatusPanel As System.Windows.Forms.Panel
    Friend WithEvents ServerComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ServerLabel As System.Windows.Forms.Label
    Friend WithEvents PrimaryRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ListGroup As System.Windows.Forms.GroupBox
    Public WithEvents PasswordValue As System.Windows.Forms.TextBox
    Friend WithEvents NameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SecondaryRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents TypeLabel As System.Windows.Forms.Label
    Friend WithEvents HostLabel As System.Windows.Forms.Label
    Friend WithEvents MainSplitter As System.Windows.Forms.Splitter
    Friend WithEvents ServerTree As System.Windows.Forms.TreeView
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ObjectGrid As System.Windows.Forms.DataGridView
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents FileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PageSetup As System.Windows.Forms.PageSetupDialog
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents LayoutPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents tbOp As System.Windows.Forms.ToolStrip
    Public WithEvents AddNewServerButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents EditServerButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DeleteServerButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ThirdSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ServerPropertiesButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ValueLabel As System.Windows.Forms.Label
    Friend WithEvents DetailPanel As System.Windows.Forms.Panel
    Public WithEvents lvwSelectedObjects As System.Windows.Forms.ListView
    Public WithEvents cmdAddObject As Button
    Public WithEvents cmdRemoveObject As Button
    Friend WithEvents DetailTabs As System.Windows.Forms.TabControl
    Friend WithEvents GeneralTab As System.Windows.Forms.TabPage
    Friend WithEvents PropertiesTab As System.Windows.Forms.TabPage
    Public WithEvents tvwAllObject As System.Windows.Forms.TreeView
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents FilterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FilterLabel As System.Windows.Forms.Label
    Friend WithEvents CountLabel As System.Windows.Forms.Label
    Friend WithEvents FooterPanel As System.Windows.Forms.Panel
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents SearchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SearchLabel As System.Windows.Forms.Label
    Friend WithEvents CaptionLabel As System.Windows.Forms.Label
    Public WithEvents lvwExProperty As Windows.Forms.ListView
    Public WithEvents cmdAddProp As Button
    Public WithEvents cmdRemoveProp As Button
    Friend WithEvents ObjectLabel As System.Windows.Forms.Label
    Friend WithEvents SortComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SortLabel As System.Windows.Forms.Label
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents TreeContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RenameMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PropertyList As System.Windows.Forms.ListView
    Friend WithEvents MainTabs As System.Windows.Forms.TabControl
    Friend WithEvents SchemaTab As System.Windows.Forms.TabPage
    Public WithEvents tvwSchemaProp As System.Windows.Forms.TreeView
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ConnectButton As System.Windows.Forms.Button
#End Region
End Class
End Namespace
