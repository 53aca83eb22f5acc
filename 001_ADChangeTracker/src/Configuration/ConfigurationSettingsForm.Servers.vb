' Backs the server and domain pages of the configuration dialog. Selecting a node in the settings
' tree hides every content panel and then shows the one that matches the node's Tag ("sql",
' "domain", "ObjectType" or "Property"); the SQL and domain pages load their data only once,
' guarded by flags. The domain grid is the working copy of domain connections. AddDomainRow writes
' a DomainSelectionInfo into a row, and LoadDomainSelectionFromRow reads one back, so both must
' agree on cell positions. OK validates the SQL inputs, saves changed object and property lists,
' and then runs the named processes in order through ProcessStatus. Failures are mostly logged
' through WriteToLog rather than shown to the user.
Imports System.Net
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Utilities
Imports Pelvera.ADChangeTracker.Common.Channel
Imports Pelvera.ADChangeTracker.Manager
Imports Pelvera.Windows.Application.UI

Namespace Configuration
Partial Friend Class ConfigurationSettingsForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents PropInfoButton As System.Windows.Forms.Button

    ''' <summary>
    ''' The getter ignores any stored value. It recomputes the control on every read: tvwAllObject
    ''' when the selected detail tab contains that tree, otherwise PropertyList. A value assigned
    ''' through the setter is therefore replaced on the next read.
    ''' </summary>
    Private Property ActiveObjectsControl As Control
        Get
            If Me.DetailTabs.SelectedTab.Controls.Contains(Me.tvwAllObject) Then
                Me._activeControl = Me.tvwAllObject
            Else
                Me._activeControl = Me.PropertyList
            End If
            Return Me._activeControl
        End Get
        Set(ByVal value As Control)
            Me._activeControl = value
        End Set
    End Property

    ''' <summary>
    ''' MyBase.OnLoad raises the Load event, so SyncDomainSettings runs first. That happens before
    ''' the tree selection below, whose AfterSelect handler fills the chosen page.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Me.ServerTree.ExpandAll()
        Me.Text = "Active Directory Change Tracker Configuration Settings"
        Me._isDomainsChanged = False
        ' Find searches every level of the tree by node key. If a key was passed in through
        ' SelectedNodeKey and a node has it, that node opens; otherwise the first root node opens.
        ' An empty tree leaves nothing selected.
        If Not String.IsNullOrEmpty(Me._currentServerName) AndAlso Me.ServerTree.Nodes.Find(Me._currentServerName, True).Length > 0 Then
            Me.ServerTree.SelectedNode = Me.ServerTree.Nodes.Find(Me._currentServerName, True)(0)
        ElseIf Me.ServerTree.Nodes.Count > 0 Then
            Me.ServerTree.SelectedNode = Me.ServerTree.Nodes(0)
        End If

        LoadDefaultsClassinListview(Me.lvwSelectedObjects)
        LoadDefaultsPropinListview(Me.lvwExProperty)
        LoadGenealADObjectClasses()
        UpdateButtonStates(False)
    End Sub

    ''' <summary>
    ''' Only OnLoad reads this value, so it must be set before the form is shown to have any effect.
    ''' </summary>
    Public WriteOnly Property SelectedNodeKey() As String
        Set(ByVal value As String)
            Me._currentServerName = value
        End Set
    End Property

    ''' <summary>
    ''' Each page switch depends on the node's Tag string. Nodes without a Tag leave the panels
    ''' exactly as they were.
    ''' </summary>
    Private Sub OnTreeNodeSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ServerTree.AfterSelect
        Me.ServerTree.SelectedNode = e.Node
        If Not String.IsNullOrEmpty(e.Node.Tag) Then
            ' All four panels are hidden first, so that each case below makes only its own panel
            ' visible.
            Me.StatusPanel.Visible = False
            Me.BottomPanel.Visible = False
            Me.DetailPanel.Visible = False
            Me.FooterPanel.Visible = False
            Select Case e.Node.Tag
                Case "sql"
                    Dim serverName As String = ""
                    Dim userName As String = ""
                    Dim pwd As String = ""
                    Dim authmode As SQLServerAuthenticationModeEnum
                    Me.TitleLabel.Text = e.Node.Text
                    Me.DescriptionLabel.Text = Me._defaultDescription
                    Me.StatusPanel.Visible = True
                    Me.ValueLabel.Text = "Note: ADChangeTracker will create a database named ADChangeTracker-<Current_Computer_Name> (" & Utilities.Quotes(Utilities.SQLDBName) & ") in the given SQL server."
                    ' The SQL page is filled only on the first visit. Later visits keep whatever
                    ' the user has typed since.
                    If Me._isObjectsLoaded = False Then
                        Me._isObjectsLoaded = True
                        Me.ServerComboBox.Items.Clear()
                        ' The combo is filled with the stored profile names. Selecting the first
                        ' profile raises SelectedIndexChanged, and OnProfileSelectionChanged then
                        ' fills the password box from that profile before any stored SQL settings
                        ' are applied.
                        Me.ServerComboBox.Items.AddRange(ProfileManagerBase.GetProfiles)

                        If Me.ServerComboBox.Items.Count > 0 Then
                            Me.ServerComboBox.SelectedItem = Me.ServerComboBox.Items(0)
                        End If

                        ' Stored settings decide the radio buttons. Primary stands for SQL
                        ' authentication and also restores the user name and password. Any other
                        ' stored mode, or no stored settings at all, checks Secondary, and
                        ' OnAuthModeChanged then disables the credential fields.
                        If GetSQLServerSettingsFromXML(serverName, authmode, userName, pwd) Then
                            Me.NameTextBox.Text = serverName
                            If authmode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL Then
                                Me.PrimaryRadioButton.Checked = True
                                Me.ServerComboBox.Text = userName
                                Me.PasswordValue.Text = pwd
                            Else
                                Me.SecondaryRadioButton.Checked = True
                            End If
                        Else
                            Me.SecondaryRadioButton.Checked = True
                        End If
                    End If

                Case "domain"
                    Me.TitleLabel.Text = e.Node.Text
                    Me.DescriptionLabel.Text = "You can track changes to different domains by specifying the domain and domain controller for each domain. Click Add to add a new domain. Select a domain in the list to Edit/Delete/Properties to edit connection parameters, delete the domain and view properties of the domain."
                    Me.BottomPanel.Visible = True

                    ' The notifier is created on the first visit only. The "Domain Settings"
                    ' process uses it only when it exists, so it hears about saved domains only if
                    ' this page was opened during the session.
                    If Me._domainSettingsLoaded = False Then
                        Me._domainSettingsLoaded = True
                        Me._currentSelection = New StoredSettingsChangeNotifier(SharedDefinitions.SettingsSection.DomainSettings)
                    End If
                    ' Edit, Delete and Properties need a row to act on, so they are enabled only
                    ' when the grid has at least one row.
                    SetServerButtonsEnabled(Me.ObjectGrid.RowCount > 0)
                Case "ObjectType"
                    Me.TitleLabel.Text = e.Node.Text
                    Me.DescriptionLabel.Text = "Select the list of objects in Active Directory for which you want to track the changes."
                    Me.DetailPanel.Visible = True
                    ' While the object list is unchanged, the defaults are reloaded on each visit.
                    ' Once the user has changed it, the list is kept and only the tree is redrawn.
                    If Me.blnObjListChanged = False Then
                        LoadDefaultsClassinListview(Me.lvwSelectedObjects)
                    Else
                        Me.tvwAllObject.Refresh()
                    End If
                    ' The domain tree is rebuilt on every visit to this page.
                    LoadDomainDetailsinTreeview(Me.tvwAllObject)

                Case "Property"
                    Me.TitleLabel.Text = e.Node.Text
                    Me.DescriptionLabel.Text = "Select the list of properties in Active Directory for which you want to exclude audit data collection."
                    Me.FooterPanel.Visible = True
                    ' The property page reloads the schema tree, the combo of selected objects and
                    ' the excluded-property list on every visit.
                    LoadDomainDetailsinTreeview(Me.tvwSchemaProp)
                    LoadSelectedObjectsintoCombo()
                    LoadDefaultsPropinListview(Me.lvwExProperty)

                ' Any other tag shows the welcome text, and every content panel stays hidden.
                Case Else
                    Me.TitleLabel.Text = "Welcome to AD Change Tracker configuration settings"
                    Me.DescriptionLabel.Text = "Select a setting from the list of settings to configure."
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so it fires for the button being unchecked and for
    ''' the one being checked. The outcome depends only on Secondary: when it is checked, the SQL
    ''' credential fields are disabled.
    ''' </summary>
    Private Sub OnAuthModeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrimaryRadioButton.CheckedChanged, SecondaryRadioButton.CheckedChanged
        If Me.SecondaryRadioButton.Checked Then
            SetServerButtonsEnabled(False)
        Else
            SetServerButtonsEnabled(True)
        End If
    End Sub

    ''' <summary>
    ''' Only the "sql" page is checked; any other selected page returns True. The checks run in
    ''' order: server name, then (for SQL authentication only) user name, then password. The first
    ''' empty or whitespace-only field shows a warning balloon on that control and returns False.
    ''' </summary>
    Private Function ValidateInputs() As Boolean
        Try
            If (Me.ServerTree.SelectedNode.Tag = "sql") Then
                If (Trim(Me.NameTextBox.Text) = "") Then
                    Me.StatusPanel.Visible = True
                    Me.ShowBalloonTip("Enter SQL server name.", Me.NameTextBox, "Invalid", ToolTipIcon.Warning)
                    Me.ShowBalloonTip("Enter SQL server name.", Me.NameTextBox, "Invalid", ToolTipIcon.Warning)
                    ValidateInputs = False
                    Return ValidateInputs
                End If
                If Me.PrimaryRadioButton.Checked Then
                    If (Trim(Me.ServerComboBox.Text) = "") Then
                        Me.StatusPanel.Visible = True
                        Me.ShowBalloonTip("For SQL authentication, user name should not be empty.", Me.ServerComboBox, "Invalid", ToolTipIcon.Warning)
                        Me.ShowBalloonTip("For SQL authentication, user name should not be empty.", Me.ServerComboBox, "Invalid", ToolTipIcon.Warning)
                        ValidateInputs = False
                        Return ValidateInputs
                    End If
                    If (Me.PasswordValue.Text.Trim = "") Then
                        Me.StatusPanel.Visible = True
                        Me.ShowBalloonTip("For SQL authentication, password should not be empty.", Me.PasswordValue, "Invalid", ToolTipIcon.Warning)
                        Me.ShowBalloonTip("For SQL authentication, password should not be empty.", Me.PasswordValue, "Invalid", ToolTipIcon.Warning)
                        ValidateInputs = False
                        Return ValidateInputs
                    End If
                End If
            End If
            Return True
        Catch exception1 As Exception
            WriteToLog("frmConfigurationSettings", "ValidateInputs()", exception1.Message, 0L, "")
        End Try
    End Function

    ''' <summary>
    ''' The connection test runs on the form's thread through Invoke, and its result is read back
    ''' from tester.IsConnectionOpen afterwards. If the test throws, the error is logged, shown
    ''' through the notifier on the form's thread, and the result is forced to False.
    ''' </summary>
    Private Function IsValidSqlServer() As Boolean
        Dim tester As New ConnectionTester()
        tester.Owner = Me
        tester.IsConnectionOpen = False
        tester.Connection = Nothing
        Try
            Me.Invoke(New ProcessStatusCallback(AddressOf tester.TestConnection))
        Catch exception1 As Exception
            Dim notifier As New ConnectionTester.ConnectionErrorNotifier()
            notifier.Tester = tester
            notifier.Error = exception1
            WriteToLog("frmConfigurationSettings", "IsValidSQLServer", notifier.Error.Message, 0L, "")
            Me.Invoke(New ProcessStatusCallback(AddressOf notifier.ShowError))
            tester.IsConnectionOpen = False
        End Try
        Return tester.IsConnectionOpen
    End Function

    ''' <summary>
    ''' Handles the Load event. It runs the shared domain-settings transfers between the main
    ''' window's connection table and ObjectGrid in the order shown, then builds the tree. The last
    ''' call passes the grid itself as its third argument.
    ''' </summary>
    Private Sub SyncDomainSettings(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ServerTree.ExpandAll()
        CommonFunctions.TransferDomainSettings(0, My.Forms.mdiADCTracker.CommectionManagerTable, Nothing)
        CommonFunctions.TransferDomainSettings(2, My.Forms.mdiADCTracker.CommectionManagerTable, Nothing)
        CommonFunctions.TransferDomainSettings(0, Me.ObjectGrid, Nothing)
        CommonFunctions.TransferDomainSettings(1, My.Forms.mdiADCTracker.CommectionManagerTable, Me.ObjectGrid)
        IntializeTreeview()
    End Sub

    ''' <summary>
    ''' Clicking any of these controls clears the open validation balloons.
    ''' </summary>
    Private Sub OnClearSelectedObjectsMouse(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, ServerComboBox.MouseDown, PasswordValue.MouseDown, NameTextBox.MouseDown
        Me.HelpToolTip.RemoveAll()
    End Sub

    ''' <summary>
    ''' Editing or leaving a field also clears the balloons, so a warning disappears as soon as the
    ''' user starts correcting the input.
    ''' </summary>
    Private Sub ClearSelectedObjects(ByVal sender As Object, ByVal e As System.EventArgs) Handles ServerComboBox.Validated, ServerComboBox.TextChanged, PasswordValue.Validated, PasswordValue.TextChanged, NameTextBox.Validated, NameTextBox.TextChanged
        Me.HelpToolTip.RemoveAll()
    End Sub

    ''' <summary>
    ''' Choosing a profile copies its stored password into the password box. A profile with an empty
    ''' password clears the box instead of leaving the previous value in place.
    ''' </summary>
    Private Sub OnProfileSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ServerComboBox.SelectedIndexChanged
        If Me.ServerComboBox.SelectedItem IsNot Nothing Then
            Dim userName As String = Trim(Me.ServerComboBox.SelectedItem)
            Dim credential As NetworkCredential = ProfileManagerBase.GetNetworkCredential(userName)
            If Not String.IsNullOrEmpty(credential.Password) Then
                Me.PasswordValue.Text = credential.Password
            Else
                Me.PasswordValue.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Process names must match exactly the strings that OnOkClick passes to StartProcess. Any
    ''' exception is logged and swallowed, and _isDirty keeps whatever value it had at that point.
    ''' </summary>
    Private Sub OnProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles ProcessStatus.ProcessStart
        Try
            Select Case e.ProcessName
                Case "ADCChangeTracker Settings"
                    ProcessStatus.MarqueeStyle = True
                    ProcessStatus.CanCancel = False
                    ' With a blank server name, this step does nothing, and _isDirty stays True
                    ' from OnOkClick. A failed connection test sets it to False, which keeps the
                    ' dialog open. A successful test followed by a failed save leaves it True.
                    If (Not String.IsNullOrEmpty(Me.NameTextBox.Text)) Then
                        Me.Invoke(New ProcessStatusCallback(AddressOf ReportSqlContacting))
                        If (Me.IsValidSqlServer = True) Then
                            Me.Invoke(New ProcessStatusCallback(AddressOf ReportSqlStoring))
                            ' Invoke returns the delegate's result as an Object, so CBool converts
                            ' the outcome of the save.
                            If CBool(Me.Invoke(New ProcessStatusCallback(AddressOf SaveSqlServerSettings))) Then
                                Me._isDirty = True
                            End If
                        Else
                            Me._isDirty = False
                        End If
                    End If
                Case "Move Data to SQL"
                    ProcessStatus.MarqueeStyle = True
                    ProcessStatus.CanCancel = False
                    Me.MoveDataToSqlServer(ProcessStatus)

                Case "Domain Settings"
                    Me.Invoke(New ProcessStatusCallback(AddressOf ReportDomainSaving))
                    ' Writes the grid to XML first. If the notifier exists, it then receives the
                    ' same grid contents as a table converted to details; that temporary table is
                    ' disposed afterwards.
                    SettingsXmlWriter.WriteDomainServerSettingstoXML(Me.ObjectGrid)
                    If Not _currentSelection Is Nothing Then
                        Dim domainSettingsTable As DataTable = Nothing
                        CommonFunctions.FillDomainGridDetailsToTable(Me.ObjectGrid, domainSettingsTable, False)
                        _currentSelection.CheckForChanges(Utilities.DomainTableToDetails(domainSettingsTable))
                        If Not domainSettingsTable Is Nothing Then domainSettingsTable.Dispose()
                    End If
            End Select
        Catch exception1 As Exception
            WriteToLog("frmConfigurationSettings", "Process start(frmConfigurationSettings)", exception1.Message, 0L, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reports database creation through the supplied status updater on the form's thread, then has
    ''' AuditingInfoBase check the database. A failure is only logged.
    ''' </summary>
    Private Sub MoveDataToSqlServer(ByVal statusUpdater As ProcessStatusUpdater)
        Dim creationStatus As New DatabaseCreationStatus()
        creationStatus.StatusUpdater = statusUpdater
        Try
            Me.Invoke(New ProcessStatusCallback(AddressOf creationStatus.ReportDatabaseCreation))
            Dim manager As New AuditingInfoBase()
            manager.CheckDB()
            manager = Nothing
        Catch exception1 As Exception
            WriteToLog("frmConfigurationSettings", "MoveDateTONewSQLServer", exception1.Message, 0L, "")
        End Try
    End Sub

    Private Sub OnOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            ' A failed validation leaves the dialog open and saves nothing.
            If (Me.ValidateInputs = True) Then
                ' The object and property lists are written only when their change flags are set.
                ' This happens before any process runs.
                If blnObjListChanged = True Then
                    Me.WriteIncludedobjectClassSettingstoXML()
                End If

                If blnExPropLstChanged = True Then
                    Me.SaveExcludedPropertySettings()
                End If
                ' _isDirty is preset so that only the SQL process can clear it. For example, if
                ' the connection test fails, _isDirty becomes False, the move and domain processes
                ' are skipped, and the form stays open for correction.
                Me._isDirty = True

                ProcessStatus.StartProcess(Me, "ADCChangeTracker Settings", Nothing)

                If Me._isDirty = True Then
                    ProcessStatus.StartProcess(Me, "Move Data to SQL", Nothing)
                    ProcessStatus.StartProcess(Me, "Domain Settings", Nothing)
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                End If
            End If
        Catch exception1 As Exception
            WriteToLog("frmConfigurationSettings", "OK_Button_Click", exception1.Message, 0L, "")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch with eight columns, of which 5 to 7 are hidden, and fills one
    ''' row for each domain stored in XML. Every row starts as "Not connected" in red.
    ''' </summary>
    Private Sub LoadDomainDetailsInGrid()
        Try
            Dim dtDomainSettings As DataTable = Nothing
            Dim drDomainSetting As DataRow
            Dim dngbConSts As DataGridView = Me.ObjectGrid
            dngbConSts.RowCount = 0
            dngbConSts.ColumnCount = 0
            dngbConSts.ColumnCount = 8
            dngbConSts.Columns.Item(0).HeaderText = "Domain Name"
            dngbConSts.Columns.Item(1).HeaderText = "Domain COntroller Name"
            dngbConSts.Columns.Item(2).HeaderText = "User Name"
            dngbConSts.Columns.Item(3).HeaderText = "Password"
            dngbConSts.Columns.Item(4).HeaderText = "Connection Status"
            dngbConSts.Columns.Item(5).HeaderText = "DC Input Option"
            dngbConSts.Columns.Item(6).HeaderText = "Connection Option"
            dngbConSts.Columns.Item(7).HeaderText = "Is Credential Stored"

            dngbConSts.Columns.Item(5).Visible = False
            dngbConSts.Columns.Item(6).Visible = False
            dngbConSts.Columns.Item(7).Visible = False

            dtDomainSettings = GetDomainServerSettingsFromXML()
            If ((Not dtDomainSettings Is Nothing) AndAlso (dtDomainSettings.Rows.Count > 0)) Then
                For Each drDomainSetting In dtDomainSettings.Rows
                    With Me.ObjectGrid
                        .RowCount = .RowCount + 1
                        .Rows.Item(.RowCount - 1).Cells(0).Value = drDomainSetting.Item("Domain Name")
                        .Rows.Item(.RowCount - 1).Cells(1).Value = drDomainSetting.Item("Domain COntroller Name")
                        .Rows.Item(.RowCount - 1).Cells(2).Value = drDomainSetting.Item("User Name")
                        ' When a stored profile exists for the user, its password is kept in the
                        ' cell's Tag, and only a mask is shown. Without a profile, the cell stays
                        ' empty and the gap is logged.
                        If ProfileManagerBase.IsProfileExists(.Rows.Item(.RowCount - 1).Cells(2).Value) Then
                            Dim pwdCred As NetworkCredential = ProfileManagerBase.GetNetworkCredential(.Rows.Item(.RowCount - 1).Cells(2).Value)
                            .Rows.Item(.RowCount - 1).Cells(3).Tag = pwdCred.Password
                            .Rows.Item(.RowCount - 1).Cells(3).Value = "********"
                            pwdCred = Nothing
                        Else
                            WriteToLog("frmConfigurationSettings", "LoadDomainDetailsInGrid", "Stored profile for the username '" & .Rows.Item(.RowCount - 1).Cells(2).Value & "' not available.", 0L, "")
                        End If
                        .Rows.Item(.RowCount - 1).Cells(4).Value = "Not connected"
                        .Rows.Item(.RowCount - 1).Cells(4).Style.ForeColor = System.Drawing.Color.Red
                        .Rows.Item(.RowCount - 1).Cells(5).Value = drDomainSetting.Item("DC Input Option")
                        .Rows.Item(.RowCount - 1).Cells(7).Value = drDomainSetting.Item("Is Credential Stored")
                    End With
                Next
                ' The source table is emptied once its rows have been copied into the grid.
                dtDomainSettings.Clear()
            End If
            dngbConSts = Nothing
        Catch exception1 As Exception
            WriteToLog("frmConfigurationSettings", "LoadDomainDetailsInGrid", exception1.Message, 0L, "")
        End Try
    End Sub

    ''' <summary>
    ''' One flag drives different controls depending on the selected page. On the SQL page it
    ''' governs the credential fields, and on the domain page the row buttons. With no selection, or
    ''' on any other page, it does nothing.
    ''' </summary>
    Private Sub SetServerButtonsEnabled(ByVal isEnable As Boolean)
        Try
            If ((Me.ServerTree.SelectedNode Is Nothing)) Then Exit Sub
            Select Case Me.ServerTree.SelectedNode.Tag
                Case "sql"
                    Me.PasswordLabel.Enabled = isEnable
                    Me.NameLabel.Enabled = isEnable
                    Me.ServerComboBox.Enabled = isEnable
                    Me.PasswordValue.Enabled = isEnable
                Case "domain"
                    EditServerButton.Enabled = isEnable
                    DeleteServerButton.Enabled = isEnable
                    ServerPropertiesButton.Enabled = isEnable
            End Select
        Catch exception1 As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The four toolbar buttons share this handler, which tells them apart by Name; the sender is
    ''' cast to ToolStripButton. One selection dialog is created for each click and disposed at the
    ''' end, whichever branch ran.
    ''' </summary>
    Private Sub OnServerButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddNewServerButton.Click, EditServerButton.Click, DeleteServerButton.Click, ServerPropertiesButton.Click
        Dim btnServer As ToolStripButton = CType(sender, ToolStripButton)
        Dim frmSelectDomainController As New frmDCSelection(SharedDefinitions.SettingsCategory.DomainSettings)
        Dim domainSelectionObject As DomainSelectionInfo
        Select Case btnServer.Name
            Case AddNewServerButton.Name
                frmSelectDomainController.IsEditMode = False
                domainSelectionObject = New DomainSelectionInfo
                frmSelectDomainController.DomainSelectionObject = domainSelectionObject

                ' The names of the domains already in the grid go to the dialog. With an empty
                ' grid, this is Nothing.
                frmSelectDomainController.AlreadyConnectedDomains = GetConnectedDomains()

                If frmSelectDomainController.ShowDialog(Me) = DialogResult.OK Then
                    ' A new domain gets the same time for both dates. Edit refreshes only
                    ' ModifiedDate and keeps the CreatedDate read back from the row.
                    domainSelectionObject.CreatedDate = DateAndTime.Now
                    domainSelectionObject.ModifiedDate = DateAndTime.Now
                    AddDomainRow(domainSelectionObject)
                End If
            Case EditServerButton.Name
                If (Me.ObjectGrid.SelectedRows.Count > 0) Then
                    domainSelectionObject = New DomainSelectionInfo
                    LoadDomainSelectionFromRow(Me.ObjectGrid.SelectedRows.Item(0).Index, domainSelectionObject)
                    frmSelectDomainController.DomainSelectionObject = domainSelectionObject
                    frmSelectDomainController.IsEditMode = True
                    If frmSelectDomainController.ShowDialog(Me) = DialogResult.OK Then
                        domainSelectionObject.ModifiedDate = DateAndTime.Now
                        ' The edited values are written back into the same row index instead of a
                        ' new row.
                        AddDomainRow(domainSelectionObject, Me.ObjectGrid.SelectedRows.Item(0).Index)
                    End If
                End If
            Case DeleteServerButton.Name
                If Me.ObjectGrid.RowCount > 0 AndAlso Me.ObjectGrid.SelectedRows IsNot Nothing AndAlso Me.ObjectGrid.SelectedRows.Count > 0 AndAlso Me.ObjectGrid.SelectedRows.Item(0).Index > -1 Then
                    ' The confirmation names the domain controller from cell 1 of the selected
                    ' row.
                    If MessageBox.Show("Do you want to delete '" & Me.ObjectGrid.Rows.Item(Me.ObjectGrid.SelectedRows.Item(0).Index).Cells(1).Value & "' from the list?", "Delete Domain", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                        Me.ObjectGrid.Rows.Remove(Me.ObjectGrid.Rows.Item(Me.ObjectGrid.SelectedRows.Item(0).Index))
                        ' Buttons re-enabled here are recomputed at the end of the handler.
                        ' Deleting the last row therefore leaves Edit, Delete and Properties
                        ' disabled.
                        SetServerButtonsEnabled(True)
                    End If
                Else
                    MessageBox.Show("Select a valid Domain.", "Delete Domain", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Case ServerPropertiesButton.Name
                If Me.ObjectGrid.RowCount > 0 AndAlso Me.ObjectGrid.SelectedRows IsNot Nothing AndAlso Me.ObjectGrid.SelectedRows.Count > 0 AndAlso Me.ObjectGrid.SelectedRows.Item(0).Index > -1 Then
                    Dim domainSettings As New ServerPropertiesDialog(ServerPropertiesDialog.DialogShowMode.DialogShowModeDomainProperties)
                    domainSelectionObject = New DomainSelectionInfo
                    LoadDomainSelectionFromRow(Me.ObjectGrid.SelectedRows.Item(0).Index, domainSelectionObject)
                    domainSettings.DomainSelectionObject = domainSelectionObject
                    domainSettings.ShowDialog()
                    domainSettings.Dispose()
                Else
                    MessageBox.Show("Select a valid Domain.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

        End Select
        domainSelectionObject = Nothing
        frmSelectDomainController.Dispose()
        ' Whatever the branch did, the row buttons finish enabled only when the grid still has
        ' rows.
        SetServerButtonsEnabled(Me.ObjectGrid.RowCount > 0)
    End Sub

    ''' <summary>
    ''' Returns the text of cell 0 for each grid row, in grid order, or Nothing when the grid is
    ''' empty.
    ''' </summary>
    Private Function GetConnectedDomains() As String()
        If Me.ObjectGrid.Rows.Count > 0 Then
            Dim strExisintsDomains(Me.ObjectGrid.Rows.Count - 1) As String
            For datagridValue As Integer = 0 To Me.ObjectGrid.Rows.Count - 1
                strExisintsDomains(datagridValue) = Me.ObjectGrid.Rows(datagridValue).Cells(0).Value.ToString()
            Next
            Return strExisintsDomains
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' A rowIndex of -1 appends a new row; Rows.Add returns its index. Any other value overwrites
    ''' the row at that index. The cell positions here must match LoadDomainSelectionFromRow: 0
    ''' domain, 1 DC, 2 scope, 3 user, 4 masked credential, 5 status, 6 input option, 7 alternate
    ''' credentials, 8 and 9 dates, 10 GPO auditing, 11 event log.
    ''' </summary>
    Private Sub AddDomainRow(ByRef domainSelectionObject As DomainSelectionInfo, ByVal rowIndex As Integer)
        On Error Resume Next
        Dim dgvConSts As DataGridView
        Dim drConSts As DataGridViewRow

        dgvConSts = Me.ObjectGrid
        If rowIndex = -1 Then
            drConSts = Me.ObjectGrid.Rows(Me.ObjectGrid.Rows.Add)
        Else
            drConSts = Me.ObjectGrid.Rows(rowIndex)
        End If
        drConSts.Cells(0).Value = domainSelectionObject.DomainName
        drConSts.Cells(1).Value = domainSelectionObject.DCName
        ' An empty scope means the whole domain. The Tag is cleared, and reading the row back gives a
        ' Nothing scope.
        If Not String.IsNullOrEmpty(domainSelectionObject.AuditingScope) Then
            drConSts.Cells(2).Value = "Specific OU(s)"
            drConSts.Cells(2).Tag = domainSelectionObject.AuditingScope
        Else
            drConSts.Cells(2).Value = "Entire Domain"
            drConSts.Cells(2).Tag = Nothing
        End If
        drConSts.Cells(3).Value = domainSelectionObject.UserName
        ' The real credential lives only in the Tag. The visible value is a fixed mask, or empty
        ' when there is no credential.
        If Not String.IsNullOrEmpty(domainSelectionObject.AuthInfo) Then
            drConSts.Cells(4).Tag = domainSelectionObject.AuthInfo
            drConSts.Cells(4).Value = "********"
        Else
            drConSts.Cells(4).Tag = Nothing
            drConSts.Cells(4).Value = String.Empty
        End If

        ' Every row written from the dialog is marked "Connected" in green.
        ' LoadDomainSelectionFromRow derives IsConnected from this exact text.
        drConSts.Cells(5).Value = "Connected"
        drConSts.Cells(5).Style.ForeColor = Drawing.Color.Green
        ' The input option is stored as an Integer, and reading it back converts it with CInt.
        drConSts.Cells(6).Value = CInt(domainSelectionObject.DCNameInputOption)
        drConSts.Cells(7).Value = domainSelectionObject.IsAlternateCredentialsUsed
        drConSts.Cells(8).Value = domainSelectionObject.CreatedDate
        drConSts.Cells(9).Value = domainSelectionObject.ModifiedDate
        drConSts.Cells(10).Value = domainSelectionObject.IncludeGPOAuditing
        drConSts.Cells(11).Value = domainSelectionObject.CollectEventLog

        dgvConSts = Nothing
    End Sub

    ''' <summary>
    ''' Appends a new row by passing -1 as the row index.
    ''' </summary>
    Private Sub AddDomainRow(ByRef domainSelectionObject As DomainSelectionInfo)
        AddDomainRow(domainSelectionObject, -1)
    End Sub

    ''' <summary>
    ''' Reverses AddDomainRow. Scope and credential are read from the cell Tags, not from their
    ''' displayed text. An empty grid or a negative index leaves the object untouched. A conversion
    ''' error is logged, and any fields already assigned keep their new values.
    ''' </summary>
    Private Sub LoadDomainSelectionFromRow(ByVal rowIndex As Integer, ByRef domainSelectionObject As DomainSelectionInfo)
        Dim drConSts As DataGridViewRow
        Try
            If (Me.ObjectGrid.RowCount > 0) AndAlso rowIndex > -1 Then
                drConSts = Me.ObjectGrid.Rows(rowIndex)
                With domainSelectionObject
                    .DomainName = drConSts.Cells(0).Value
                    .DCName = drConSts.Cells(1).Value
                    .AuditingScope = drConSts.Cells(2).Tag
                    .UserName = drConSts.Cells(3).Value
                    .AuthInfo = drConSts.Cells(4).Tag
                    ' IsConnected is True only when the status text is exactly "Connected". Rows
                    ' loaded from XML say "Not connected", so they read back as False.
                    If drConSts.Cells(5).Value = "Connected" Then
                        .IsConnected = True
                    Else
                        .IsConnected = False
                    End If
                    .DCNameInputOption = CInt(drConSts.Cells(6).Value)
                    .IsAlternateCredentialsUsed = CBool(drConSts.Cells(7).Value)
                    ' IsCurrentlyLogon is always the opposite of IsAlternateCredentialsUsed.
                    If .IsAlternateCredentialsUsed Then
                        .IsCurrentlyLogon = False
                    Else
                        .IsCurrentlyLogon = True
                    End If

                    .CreatedDate = drConSts.Cells(8).Value
                    .ModifiedDate = drConSts.Cells(9).Value
                    .IncludeGPOAuditing = CBool(drConSts.Cells(10).Value)
                    .CollectEventLog = CBool(drConSts.Cells(11).Value)
                End With
                drConSts = Nothing
            End If
        Catch exception1 As Exception
            WriteToLog("frmConfigurationSettings", "LoadDomainSelectionInfoObject", exception1.Message, 0L, "")
        End Try
    End Sub
End Class
End Namespace
