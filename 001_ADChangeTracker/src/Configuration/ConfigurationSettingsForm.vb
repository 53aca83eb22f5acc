' Declares the designer-side half of a configuration window: the controls it hosts, the state
' fields its other members share, and its help text. It also holds two lookup tables that pair
' directory attribute and object class names with hyphenated display names. Construction builds
' the controls through InitializeComponent before anything else touches them, and Dispose releases
' the designer's component container. The fields are grouped as the SQL connection settings, the
' domain list, and the object and excluded-property tabs, with flags recording what has been
' loaded or changed.
Imports Pelvera.ADChangeTracker.Collector
Imports Pelvera.ADChangeTracker.Manager
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.Windows.Application.UI

Namespace Configuration
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ConfigurationSettingsForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets event handlers bind to them with Handles clauses.
    ''' Friend access keeps them reachable from the rest of the assembly but not from outside it.
    ''' </summary>
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents SepTop As System.Windows.Forms.GroupBox
    Friend WithEvents DescriptionTitle As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents CotrolsPanel As System.Windows.Forms.Panel
    Friend WithEvents RightPane As System.Windows.Forms.Panel
    Friend WithEvents SQLSettingsPanel As System.Windows.Forms.Panel
    Friend WithEvents cboUserName As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SQLAuthenticationOption As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents SQLServerValue As System.Windows.Forms.TextBox
    Friend WithEvents WinDowsAuthenticationOption As System.Windows.Forms.RadioButton
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents SQLExampleLabel As System.Windows.Forms.Label
    Friend WithEvents SQLServerLabel As System.Windows.Forms.Label
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents tvwSettings As System.Windows.Forms.TreeView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents grdDomains As System.Windows.Forms.DataGridView
    Friend WithEvents ServerMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents ServerShortcutsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddServerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditServerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteServerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ServerPropertiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dlgPageSetup As System.Windows.Forms.PageSetupDialog
    Friend WithEvents DomainSettingsPAnel As Panel
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents lblSQLNote As System.Windows.Forms.Label
    Friend WithEvents ObjectTypePanel As System.Windows.Forms.Panel
    Friend WithEvents tbctrlObject As System.Windows.Forms.TabControl
    Friend WithEvents tbpgGenObject As System.Windows.Forms.TabPage
    Friend WithEvents tbpgSchemaObj As System.Windows.Forms.TabPage
    Friend WithEvents btnAddObject As System.Windows.Forms.Button
    Friend WithEvents txtObject As System.Windows.Forms.TextBox
    Friend WithEvents lblAddObject As System.Windows.Forms.Label
    Friend WithEvents lblSelectedObj As System.Windows.Forms.Label
    Friend WithEvents ExPropertyPanel As System.Windows.Forms.Panel
    Friend WithEvents btnAddProp As System.Windows.Forms.Button
    Friend WithEvents txtProperty As System.Windows.Forms.TextBox
    Friend WithEvents lblAddProp As System.Windows.Forms.Label
    Friend WithEvents lblExProp As System.Windows.Forms.Label
    Friend WithEvents lblObjectType As System.Windows.Forms.Label
    Friend WithEvents cboObject As System.Windows.Forms.ComboBox
    Friend WithEvents lblSelctedObjType As System.Windows.Forms.Label
    Friend WithEvents lblTitleProp As System.Windows.Forms.Label
    Friend WithEvents CtxtMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxConnectAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lvwGeneralObject As System.Windows.Forms.ListView
    Friend WithEvents tabCtrlProp As System.Windows.Forms.TabControl
    Friend WithEvents tabpgSchemaProp As System.Windows.Forms.TabPage
    Friend WithEvents lblExample As System.Windows.Forms.Label
    Friend WithEvents lblegobj As System.Windows.Forms.Label
    Friend WithEvents btnInfo As System.Windows.Forms.Button
    Friend WithEvents btnPropInfo As System.Windows.Forms.Button

#Region "Variables"

    Private Const SettingsFormKey As String = "frmConfigurationSettings"

    ''' <summary>
    ''' WithEvents lets handlers bind to this updater's events. Because it is created in the field
    ''' initializer, it already exists before the constructor calls InitializeComponent.
    ''' </summary>
    Private WithEvents ProcessStatus As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)

    Private _isDirty As Boolean

    ''' <summary>
    ''' This is an instance field, not a constant like the help texts below it, so its text can be
    ''' replaced at run time.
    ''' </summary>
    Private _defaultDescription As String = "Enter a SQL server running SQL Server 2008 / 2005 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database."

    Private Const DefaultSettingsText As String = "Select a setting from the list of settings to configure."

    Private Const DomainHelpText As String = "You can track changes to different domains by specifying the domain and domain controller for each domain. Click Add to add a new domain. Select a domain in the list to Edit/Delete/Properties to edit connection parameters, delete the domain and view properties of the domain."

    ''' <summary>
    ''' These flags, together with the name and store fields, are shared state across the form. They
    ''' record what has been loaded or edited, so that work is done once and unsaved changes can be
    ''' detected.
    ''' </summary>
    Private _currentServerName As String
    Private _isDomainsChanged As Boolean
    Private _domainSettingsLoaded As Boolean
    Private _isSettingsLoaded As Boolean
    Private _isDomainDirty As Boolean
    Private _isObjectsLoaded As Boolean
    Private _isPropertiesLoaded As Boolean
    Private _store As ScheduledTaskSettings

    ''' <summary>
    ''' The initializer supplies a default database name. The field is not constant, so the value
    ''' can be overwritten.
    ''' </summary>
    Private _auditDatabaseName As String = "ADChangeTracker-Auditing"

    Private _isConnectedToDc As Boolean
    Private _dcConnection As SharedDefinitions.ReportExportOptions = Nothing
    Private _isAuthenticated As Boolean
    Private _serverNameText As String

    Private Const ObjectsHelpText As String = "Select the list of objects in Active Directory for which you want to track the changes."
    Private Const PropertiesHelpText As String = "Select the list of properties in Active Directory for which you want to exclude audit data collection."
    ''' <summary>
    ''' Unlike the Const help texts above, these keys and messages are ordinary instance fields
    ''' initialized per form.
    ''' </summary>
    Private _defaultObjectType As String = "computers"
    Private DummyNodeName As String = "Wait"
    Private ObjectErrorKey As String = "Credentials"
    Private ErrorNodeKey As String = "Error"
    Private ErrorNodeText As String = "Error occurred."
    Private ObjectErrorText As String = "Connect to DC (by right clicking on it) to retrieve objects from schema"
    Private SchemaErrorText As String = "Connect to DC (by right clicking on it) to retrieve properties from schema"
    ''' <summary>
    ''' Maps each attribute name to its display name, with 18 pairs in all. The dictionary uses the
    ''' default comparer, which is ordinal and case-sensitive. For example, ExProperty("memberOf")
    ''' returns "Is-Member-Of-DL", but ExProperty("memberof") throws KeyNotFoundException. A
    ''' repeated key in the From initializer would throw ArgumentException while the form is being
    ''' constructed.
    ''' </summary>
    Public ExProperty As Dictionary(Of String, String) = New Dictionary(Of String, String) From {
    {"adminCount", "Admin-Count"},
    {"authOrigBL", "ms-Exch-Auth-Orig-BL"},
    {"badPasswordTime", "Bad-Password-Time"},
    {"badPwdCount", "Bad-Pwd-Count"},
    {"directReports", "Reports"},
    {"lastLogoff", "Last-Logoff"},
    {"lastLogon", "Last-Logon"},
    {"lastLogonTimestamp", "Last-Logon-Timestamp"},
    {"logonCount", "Logon-Count"},
    {"managedObjects", "Managed-Objects"},
    {"memberOf", "Is-Member-Of-DL"},
    {"modifiedCount", "Modified-Count"},
    {"msExchALObjectVersion", "ms-Exch-AL-Object-Version"},
    {"sAMAccountType", "SAM-Account-Type"},
    {"userParameters", "User-Parameters"},
    {"uSNCreated", "Original USN"},
    {"uSNChanged", "Current USN"},
    {"whenChanged", "When-Changed"}
    }

    ''' <summary>
    ''' Maps nine object class names to display names under the same case-sensitive rules. For
    ''' example, DefaultObjects("groupPolicyContainer") yields "Group-Policy-Container". Because the
    ''' field is Public and mutable, other code in the assembly can add or remove entries after
    ''' construction.
    ''' </summary>
    Public DefaultObjects As Dictionary(Of String, String) = New Dictionary(Of String, String) From {
        {"builtinDomain", "Builtin-Domain"},
        {"computer", "Computer"},
        {"contact", "Contact"},
        {"domain", "Domain"},
        {"domainDNS", "Domain-DNS"},
        {"group", "Group"},
        {"groupPolicyContainer", "Group-Policy-Container"},
        {"organizationalUnit", "Organizational-Unit"},
        {"user", "User"}
    }

    ''' <summary>
    ''' These public fields carry the current object selection and two change flags. They start as
    ''' an empty string and False, so a fresh form reports no selection and no edits.
    ''' </summary>
    Public selectedObject As String = String.Empty
    Public blnObjListChanged As Boolean = False
    Public blnExPropLstChanged As Boolean = False

    ''' <summary>
    ''' This state covers the tree view, the current node and selection, and whether processing or
    ''' the context menu is active. It begins as Nothing and False until the form sets it.
    ''' </summary>
    Private _activeControl As System.Windows.Forms.Control
    Private _currentSelection As SharedDefinitions.IConnectionChangeListener
    Private _currentNode As System.Windows.Forms.TreeNode = Nothing
    Private _isTreeLoaded As Boolean
    Private _isProcessing As Boolean
    Private _contextMenuAllowed As Boolean

#End Region

    ''' <summary>
    ''' The controls must be created here before any field that refers to them is used. Code added
    ''' to this constructor belongs after the InitializeComponent call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit dispose, when disposing is True. The
        ' Nothing check covers a form that never added anything to the container.
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        ' The base class call runs on both paths, so the form's own window and handle resources
        ' are released even when _components is Nothing.
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
