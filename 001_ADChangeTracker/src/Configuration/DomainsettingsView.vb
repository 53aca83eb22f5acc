' Runs a wizard page for keeping a grid of domain connections, one row per domain, built from a
' DomainSelectionInfo. On the first load for a given ReporterSettings object, it pulls rows from
' the main window's connection table into the settings grid through TransferDomainSettings calls.
' On every load it then copies the settings grid into the visible DomainsGrid. Toolbar buttons and
' their matching menu items add, edit, delete or inspect rows through dialogs. Save copies
' DomainsGrid back into the settings grid, so edits reach the shared settings only through Save.
Imports Pelvera.Windows.Application.UI
Imports Pelvera.DirectoryServices.ActiveDirectory
Imports System.DirectoryServices
Imports Pelvera.Utilities
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Manager
Imports Pelvera.Windows.Management
Imports System.IO
Imports Pelvera.ReportViewer.Manager
Namespace Configuration
Partial Class DomainSettingsView
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition

    ''' <summary>
    ''' Module label passed to Utilities.WriteToLog when reading a row fails.
    ''' </summary>
    Private Const ModuleName As String = "DomainsettingsView"
    ''' <summary>
    ''' Shared settings object given by the caller; OnLoad reads from its grid and Save writes back
    ''' into it.
    ''' </summary>
    Public _ConfigurationSettings As ReporterSettings

    Public Sub New(ByVal ViewName As String, ByVal settings As ReporterSettings)
        MyBase.New(ViewName)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        _ConfigurationSettings = settings
    End Sub

#Region " IWizardViewTransitions Implementation "

    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Next is offered only when at least one domain row exists, the same rule Validate uses.
    ''' </summary>
    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            If DomainsGrid.RowCount > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        'load if any existing info is there.
        If _ConfigurationSettings.blnDomainSettingsLoaded = False Then
            _ConfigurationSettings.blnDomainSettingsLoaded = True
            TransferDomainSettings(0, mdiADCTracker.CommectionManagerTable, Nothing)
            TransferDomainSettings(2, mdiADCTracker.CommectionManagerTable, Nothing)

            ' The settings grid is passed alone with mode 0 before the mode-1 call that names it
            ' as destination, the same pairing used for DomainsGrid below and in Save.
            TransferDomainSettings(0, _ConfigurationSettings.mConectionManagerGrid, Nothing)
            TransferDomainSettings(1, mdiADCTracker.CommectionManagerTable, _ConfigurationSettings.mConectionManagerGrid)
        End If

        ' Runs on every load, so DomainsGrid always shows the settings grid's current rows rather
        ' than unsaved edits from an earlier visit.
        TransferDomainSettings(0, DomainsGrid, Nothing)
        TransferDomainSettings(1, _ConfigurationSettings.mConectionManagerGrid, DomainsGrid)

        ButtonState(DomainsGrid.RowCount > 0)

        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Only the row-dependent buttons are toggled; AddNewServerButton keeps whatever state it
    ''' already has.
    ''' </summary>
    Private Sub ButtonState(ByVal state As Boolean)
        EditServerButton.Enabled = state
        DeleteServerButton.Enabled = state
        ServerPropertiesButton.Enabled = state
    End Sub

    ''' <summary>
    ''' One handler serves all four toolbar buttons, choosing the branch by the sender's Name. The
    ''' selection form is built for every button, even Delete and Properties, and is disposed after
    ''' the Select Case.
    ''' </summary>
    Private Sub OnToolStripButtonSelected(ByVal sender As Object, ByVal e As EventArgs) Handles AddNewServerButton.Click, EditServerButton.Click, DeleteServerButton.Click, ServerPropertiesButton.Click
        Dim toolToolStripButton As ToolStripButton = CType(sender, ToolStripButton)
        Dim dcSelectionForm As New ADChangeTracker.frmDCSelection(SharedDefinitions.SettingsCategory.DomainSettings)
        Dim dlgProperty As ServerPropertiesDialog
        Dim domainInfo As ADChangeTracker.DomainSelectionInfo

        Select Case toolToolStripButton.Name
            Case AddNewServerButton.Name
                dcSelectionForm.IsEditMode = False
                domainInfo = New ADChangeTracker.DomainSelectionInfo
                dcSelectionForm.DomainSelectionObject = domainInfo
                ' Passes the domain names already in the grid; this is Nothing when the grid is
                ' empty.
                dcSelectionForm.AlreadyConnectedDomains = GetConnectedDomains()
                If dcSelectionForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' A new entry gets the same time for creation and modification; an edit below
                    ' updates only ModifiedDate.
                    domainInfo.CreatedDate = Now
                    domainInfo.ModifiedDate = Now
                    setdomainInfo(domainInfo)
                End If
            Case EditServerButton.Name
                If DomainsGrid.SelectedRows.Count > 0 Then
                    domainInfo = New ADChangeTracker.DomainSelectionInfo
                    ' The row is copied into a fresh object first, so cancelling the dialog leaves
                    ' the grid untouched.
                    LoadDomainSelectionInfoObject(DomainsGrid.SelectedRows(0).Index, domainInfo)
                    dcSelectionForm.DomainSelectionObject = domainInfo
                    dcSelectionForm.IsEditMode = True
                    If dcSelectionForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        domainInfo.ModifiedDate = Now
                        ' Writes back to the same row index instead of appending.
                        setdomainInfo(domainInfo, DomainsGrid.SelectedRows(0).Index)
                    End If
                End If
            Case DeleteServerButton.Name
                If DomainsGrid.RowCount > 0 AndAlso DomainsGrid.SelectedRows.Count > 0 AndAlso DomainsGrid.SelectedRows(0).Index > -1 Then
                    ' The prompt shows cell 1, which setdomainInfo fills with the DC name.
                    If MessageBox.Show("Do you want to delete '" & DomainsGrid.Rows(DomainsGrid.SelectedRows(0).Index).Cells(1).Value & "' from the list?", "Delete Domain", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                        DomainsGrid.Rows.Remove(DomainsGrid.Rows(DomainsGrid.SelectedRows(0).Index))
                        ButtonState(True)
                    End If
                Else
                    MessageBox.Show("Select a valid server.", "Delete Directory Server", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Case ServerPropertiesButton.Name
                If DomainsGrid.RowCount > 0 AndAlso DomainsGrid.SelectedRows.Count > 0 AndAlso DomainsGrid.SelectedRows(0).Index > -1 Then
                    ' The properties dialog works on a copy of the selected row and changes
                    ' nothing in the grid.
                    dlgProperty = New ServerPropertiesDialog(ServerPropertiesDialog.DialogShowMode.DialogShowModeDomainProperties)
                    domainInfo = New ADChangeTracker.DomainSelectionInfo
                    LoadDomainSelectionInfoObject(DomainsGrid.SelectedRows(0).Index, domainInfo)
                    dlgProperty.DomainSelectionObject = domainInfo
                    dlgProperty.ShowDialog()
                    dlgProperty.Dispose()
                Else
                    MessageBox.Show("Select a valid server.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
        End Select
        domainInfo = Nothing
        dcSelectionForm.Dispose()
        ' Recomputes the button state from the final row count, so deleting the last row disables
        ' Edit, Delete and Properties.
        ButtonState(DomainsGrid.RowCount > 0)
        Navigator.SendInvalidateRequest(Me)
    End Sub

    ''' <summary>
    ''' Row -1 appends a new row, and any other value overwrites that row. The column layout here
    ''' must match LoadDomainSelectionInfoObject cell for cell. On Error Resume Next means a failing
    ''' cell is skipped and the rest are still written.
    ''' </summary>
    Private Sub setdomainInfo(ByRef domainInfo As ADChangeTracker.DomainSelectionInfo, ByVal row As Integer)
        On Error Resume Next
        Dim domainRow As DataGridViewRow
        With DomainsGrid
            If row = -1 Then
                domainRow = DomainsGrid.Rows(DomainsGrid.Rows.Add())
            Else
                domainRow = DomainsGrid.Rows(row)
            End If

            domainRow.Cells(0).Value = domainInfo.DomainName
            domainRow.Cells(1).Value = domainInfo.DCName
            ' The grid shows a label, and the real scope string is kept in the cell's Tag. The
            ' loader reads the Tag, so an empty Tag comes back as "Entire Domain".
            If String.IsNullOrEmpty(domainInfo.AuditingScope) = False Then
                domainRow.Cells(2).Value = "Specific OU(s)"
                domainRow.Cells(2).Tag = domainInfo.AuditingScope
            Else
                domainRow.Cells(2).Value = "Entire Domain"
                domainRow.Cells(2).Tag = Nothing
            End If
            domainRow.Cells(3).Value = domainInfo.UserName
            ' The secret is kept only in Tag and the cell shows a mask. When AuthInfo is empty,
            ' cell 4 is left as it was, so an edited row keeps its earlier Tag.
            If String.IsNullOrEmpty(domainInfo.AuthInfo) = False Then
                domainRow.Cells(4).Tag = domainInfo.AuthInfo
                domainRow.Cells(4).Value = "********"
            End If
            ' Every row written here is marked Connected; LoadDomainSelectionInfoObject does not
            ' read this cell back.
            domainRow.Cells(5).Value = "Connected"
            domainRow.Cells(5).Style.ForeColor = Color.Green
            ' Stored as an integer and assigned straight back to DCNameInputOption when a row is
            ' read.
            domainRow.Cells(6).Value = CInt(domainInfo.DCNameInputOption)
            domainRow.Cells(7).Value = domainInfo.IsAlternateCredentialsUsed
            domainRow.Cells(8).Value = domainInfo.CreatedDate
            domainRow.Cells(9).Value = domainInfo.ModifiedDate
            domainRow.Cells(10).Value = domainInfo.IncludeGPOAuditing
            domainRow.Cells(11).Value = domainInfo.CollectEventLog
        End With
    End Sub

    ''' <summary>
    ''' Overload for new entries: always appends through row index -1.
    ''' </summary>
    Private Sub setdomainInfo(ByRef domainInfo As ADChangeTracker.DomainSelectionInfo)
        setdomainInfo(domainInfo, -1)
    End Sub

    ''' <summary>
    ''' Fills the caller's object from one grid row. It does nothing for an empty grid or a negative
    ''' index. On an exception the error is logged and not rethrown, so domainInfo may be only
    ''' partly filled.
    ''' </summary>
    Private Sub LoadDomainSelectionInfoObject(ByVal Rowindex As Integer, ByRef domainInfo As ADChangeTracker.DomainSelectionInfo)
        Try
            If DomainsGrid.RowCount > 0 AndAlso Rowindex > -1 Then
                Dim rowRow As DataGridViewRow = DomainsGrid.Rows(Rowindex)

                With domainInfo
                    .DomainName = rowRow.Cells(0).Value
                    .DCName = rowRow.Cells(1).Value
                    .AuditingScope = rowRow.Cells(2).Tag
                    .UserName = rowRow.Cells(3).Value
                    .AuthInfo = rowRow.Cells(4).Tag
                    .DCNameInputOption = rowRow.Cells(6).Value
                    .IsAlternateCredentialsUsed = rowRow.Cells(7).Value
                    .CreatedDate = rowRow.Cells(8).Value
                    .ModifiedDate = rowRow.Cells(9).Value
                    .IncludeGPOAuditing = rowRow.Cells(10).Value
                    .CollectEventLog = rowRow.Cells(11).Value
                End With
                rowRow = Nothing
            End If
        Catch ex As Exception
            Utilities.WriteToLog(ModuleName, "LoadDomainSelectionInfoObject", ex.Message, 0, "")
        End Try
    End Sub

    ''' <summary>
    ''' The page is valid only with at least one domain; for example, after deleting the only row
    ''' this returns False.
    ''' </summary>
    Public Overrides Function Validate() As Boolean
        If DomainsGrid.RowCount > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shows the wait cursor while the rows are copied, then restores it before the base Save runs.
    ''' </summary>
    Public Overrides Sub Save()
        MyBase.Cursor = Windows.Forms.Cursors.WaitCursor

        TransferDomainSettings(0, _ConfigurationSettings.mConectionManagerGrid, Nothing)
        ' DomainsGrid is the source and the settings grid is the destination, the reverse of the
        ' direction used in OnLoad.
        TransferDomainSettings(1, DomainsGrid, _ConfigurationSettings.mConectionManagerGrid)

        MyBase.Cursor = Windows.Forms.Cursors.Default
        MyBase.Save()
    End Sub

    ''' <summary>
    ''' Menu items reuse the toolbar handler and act only when the matching button is visible and
    ''' enabled, so the menu follows the toolbar's state.
    ''' </summary>
    Private Sub OnServerMenuSelected(ByVal sender As Object, ByVal e As EventArgs) Handles AddServerMenuItem.Click, EditServerMenuItem.Click, DeleteServerMenuItem.Click, ServerPropertiesMenuItem.Click
        Dim toolToolStripMenuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        Select Case toolToolStripMenuItem.Name
            Case AddServerMenuItem.Name
                If (AddNewServerButton.Visible AndAlso AddNewServerButton.Enabled) Then
                    OnToolStripButtonSelected(AddNewServerButton, New EventArgs())
                End If
            Case EditServerMenuItem.Name
                If (EditServerButton.Visible AndAlso EditServerButton.Enabled) Then
                    OnToolStripButtonSelected(EditServerButton, New EventArgs())
                End If
            Case DeleteServerMenuItem.Name
                If (DeleteServerButton.Visible AndAlso DeleteServerButton.Enabled) Then
                    OnToolStripButtonSelected(DeleteServerButton, New EventArgs())
                End If
            Case ServerPropertiesMenuItem.Name
                If (ServerPropertiesButton.Visible AndAlso ServerPropertiesButton.Enabled) Then
                    OnToolStripButtonSelected(ServerPropertiesButton, New EventArgs())
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Returns column 0 of each row in order, or Nothing rather than an empty array when there are
    ''' no rows. For example, with 3 rows the array is sized 0 to 2.
    ''' </summary>
    Private Function GetConnectedDomains() As String()
        If DomainsGrid.Rows.Count > 0 Then
            Dim domainNames(DomainsGrid.Rows.Count - 1) As String
            For tmpCounter = 0 To DomainsGrid.Rows.Count - 1
                domainNames(tmpCounter) = DomainsGrid.Rows(tmpCounter).Cells(0).Value.ToString
            Next
            Return domainNames
        End If
        Return Nothing
    End Function


#End Region

End Class
End Namespace
