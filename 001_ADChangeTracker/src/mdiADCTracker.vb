' Main MDI window of the change tracker. On load it checks the licence state, and if domain or SQL
' Server settings are missing it runs the configuration wizard and then a first snapshot
' collection through a progress dialog. Menu handlers open the report, search, configuration,
' alert and service screens, either as modal dialogs that are disposed after use or as MDI
' children parented to this form. Check For Changes warns about the listener service, makes sure
' settings exist, runs the snapshot wizard and collection, then opens an AD change report child
' expanded to today's entries. The form hands itself to the progress helper as the data collector
' and exposes its status-bar progress members publicly.
Imports System.IO
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Utility
Imports ADChangeTracker.Configuration

Public Class mdiADCTracker
    Inherits System.Windows.Forms.Form

#Region " Member Variables "

    ''' <summary>
    ''' Module name passed to WriteToLog so logged errors show which form raised them.
    ''' </summary>
    Private Const cMODULE = "mdiADCTracker"

    Private mblnFlag As Boolean

    ''' <summary>
    ''' Grid built in OnLoad and filled through TransferDomainSettings; it is Nothing until OnLoad
    ''' has run.
    ''' </summary>
    Private dgvCommectionManagerTable As DataGridView
    ''' <summary>
    ''' Read by the Tips handler to set the tips dialog's check box to the opposite of this value.
    ''' </summary>
    Public blnShowTipsWindow As Boolean = True
    ''' <summary>
    ''' Set True for AD reports and False for GPO reports before a Change Reports child is filled;
    ''' CollectChanges passes it to AddHistoryInstanceToTreeViewEX.
    ''' </summary>
    Public BlnValue As Boolean
    Dim count As Integer = 0
    Private mDomainDetails As Dictionary(Of String, String())

    ''' <summary>
    ''' Recreated for each collection run, in OnLoad and in CheckForChangesButton_Click, instead of
    ''' being reused.
    ''' </summary>
    Private WithEvents objProcessingDlg As clsDataCollectionProgress

#End Region

    ''' <summary>
    ''' Gives other code the grid created in OnLoad; assigning a new grid replaces the one filled at
    ''' load.
    ''' </summary>
    Public Property CommectionManagerTable() As DataGridView
        Get
            Return dgvCommectionManagerTable
        End Get
        Set(ByVal value As DataGridView)
            dgvCommectionManagerTable = value
        End Set
    End Property

    Public Property DomainDetails() As Dictionary(Of String, String())
        Get
            Return mDomainDetails
        End Get
        Set(ByVal value As Dictionary(Of String, String()))
            mDomainDetails = value
        End Set
    End Property

    ''' <summary>
    ''' Startup sequence: load domain settings into the grid, apply the licence screen and title,
    ''' close when unlicensed, and otherwise run the first-time configuration and snapshot when
    ''' settings are missing.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Me.Text = "Active Directory Change Tracker (ADChangeTracker) v2.3"
        Me.AboutMenuItem.Text = "&About ADChangeTracker..."

        dgvCommectionManagerTable = New DataGridView()
        dgvCommectionManagerTable.AllowUserToAddRows = False

        ' The same grid goes through TransferDomainSettings twice, first with argument 0 and then
        ' with 2, with no source object.
        CommonFunctions.TransferDomainSettings(0, dgvCommectionManagerTable, Nothing)
        CommonFunctions.TransferDomainSettings(2, dgvCommectionManagerTable, Nothing)

        ' The licence screen appears at startup when the evaluation period has expired or the
        ' evaluation flag is 0, 1 or 3; for any other flag value it is skipped.
        If Product.gIsEvalPeriodExpired = True Or Product.giEvalFlag = 0 Or Product.giEvalFlag = 1 Or Product.giEvalFlag = 3 Then
            Dim objAbout As New Product()
            objAbout.ShowAboutScreenFromLicenseComponent(Me, True, Me.picAboutImage.Image)
            objAbout = Nothing
        End If
        ' Flag values 1 and 3 add the evaluation suffix to the title; the same check is repeated
        ' after the About screen.
        If Product.giEvalFlag = 1 Or Product.giEvalFlag = 3 Then
            Me.Text = "Active Directory Change Tracker (ADChangeTracker) v2.3 (Evaluation Version)"
        Else
            Me.Text = "Active Directory Change Tracker (ADChangeTracker) v2.3"
        End If
        
        ' The licence screen above runs first so the user sees it before the window closes; Exit
        ' Sub keeps the configuration wizard from opening on a closing form. Inside Load the close is
        ' posted, as Mono cannot close a form before its Load has returned.
        If Product.gIsEvalPeriodExpired = True Or Product.LicenseType = "" Then
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
            Exit Sub
        End If


        ''Checking the Domain Settings details... 
        Dim bln As Boolean = True
        Dim strInfo As String = ""
        ' Settings count as present only when both domain and SQL Server settings exist; if either
        ' is missing, bln stays True and the wizard opens.
        If Utilities.IsDomainSettingsAvailable() Then
            If Utilities.IsSQLServerSettingsAvailable() Then
                bln = False
            End If
        End If

        If bln = True Then

            ''If Required Details Are not available,then show DoministrationComponents (Domain ,SQL Server Settings)
            Dim objdlg As New ConfigurationWizardForm
            ' If the wizard is cancelled, the form stays open without collecting a snapshot and
            ' the user must configure later from the menu.
            If objdlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim dtDomainTable As DataTable
                Me.Refresh()
                dtDomainTable = Utilities.GetDomainServerSettingsFromXML()

                ' A Nothing or empty domain table after the wizard means nothing can be collected,
                ' so the error is shown and the close is posted the same way as for an unlicensed
                ' start.
                If (dtDomainTable Is Nothing) OrElse dtDomainTable.Rows.Count <= 0 Then
                    MessageBox.Show("Unable to save Active Directory snapshot due to following reason:" & vbCrLf & "Could not find Domain Settings", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
                    Return
                End If
                ' The progress helper gets the rotating dialog with the domain table and this form
                ' as its data collector; ShowDialog blocks until collection ends.
                objProcessingDlg = New clsDataCollectionProgress


                Dim frmDlg As New frmRotatingProgressDialog
                frmDlg.mdtDomainTable = dtDomainTable
                ' Alerts are switched off for the startup snapshot, while
                ' CheckForChangesButton_Click switches them on for a user-started run.
                frmDlg.mCanAlert = False
                objProcessingDlg.ProgressDialog = frmDlg
                objProcessingDlg.DataCollectorObject = Me
                objProcessingDlg.ShowCancelButton(True)
                ' The Cancel button is shown but disabled, so the user cannot stop the run.
                objProcessingDlg.CancelButtonEnabled = False
                objProcessingDlg.ShowDialog()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Shared handler for the AD and GPO report menu items; it branches on the sender's Name, and
    ''' if the name matches neither branch the child opens with the plain "Change Reports" title and
    ''' its options unchanged.
    ''' </summary>
    Private Sub NewToolStripButton_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles AdReportsMenuItem.Click, GpoReportsMenuItem.Click

        Dim ObjfrmchangeReports As New frmChangeReports

        ObjfrmchangeReports.MdiParent = Me
        count += 1
        ObjfrmchangeReports.Text = "Change Reports"
        Dim ObjToolStripItem As ToolStripItem = CType(sender, ToolStripItem)

        If ObjToolStripItem.Name = "ADReportsToolStripMenuItem" Then
            ObjfrmchangeReports.AdOnlyOption.Checked = True
            ObjfrmchangeReports.GpoOnlyOption.Checked = False
            BlnValue = True
            ObjfrmchangeReports.Text = "Change Reports" & " - " + "[AD Reports]"

        ElseIf ObjToolStripItem.Name = "GPOReportsToolStripMenuItem" Then
            ObjfrmchangeReports.AdOnlyOption.Checked = False
            ObjfrmchangeReports.GpoOnlyOption.Checked = True
            BlnValue = False
            ObjfrmchangeReports.Text = "Change Reports" & " - " + "[GPO Reports]"

        End If


        ObjfrmchangeReports.Show()
    End Sub

    Private Sub OpenToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeHistoryManagerMenuItem.Click
        ' Modal dialogs such as this one are disposed right after ShowDialog returns, because a
        ' form closed from ShowDialog is only hidden, not disposed.
        Dim FrmTaskManager As New frmTaskManager()
        FrmTaskManager.ShowDialog()
        FrmTaskManager.Dispose()
    End Sub

    Private Sub ClearEventsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearEventsMenuItem.Click
        Dim objvwclnRptSettings As ReportCriteria = Nothing
        ' Title and description strings are passed to the constructor, so the same search form
        ' runs here as a clean-up manager.
        Dim actfrmHistory As New SearchEventsForm("Events History Manager", "This manager provides the option to clean up the Event IDs for the selected date range in the associated database.")
        actfrmHistory.ShowDialog()
        actfrmHistory.Dispose()
    End Sub

    Private Sub tsmSaveAndExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim objDialog As New SaveFileDialog
        objDialog.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        objDialog.Filter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*"
        Dim dResult As DialogResult
        dResult = objDialog.ShowDialog(Me)
        Dim strpath As String
        If dResult = Windows.Forms.DialogResult.OK Then
            strpath = objDialog.FileName
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles ExitMenuItem.Click
        Application.Exit()
    End Sub

    Private Sub SaveToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub PrintToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub PrintPreviewToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Makes the toolbar's visibility follow the menu item's Checked state, whatever value it holds
    ''' when the click is handled.
    ''' </summary>
    Private Sub ToolBarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolBarMenuItem.Click
        ''Check Or Uncheck the Toolbar
        MainToolStrip.Visible = Me.ToolBarMenuItem.Checked
    End Sub

    ''' <summary>
    ''' Works only when the active child is one of the three report forms, each of which must
    ''' contain a control named "fraEventViewer"; otherwise the click does nothing.
    ''' </summary>
    Private Sub EventViewerReferencePaneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EventViewerPaneMenuItem.Click
        If Me.ActiveMdiChild IsNot Nothing Then
            If Me.ActiveMdiChild.Name = "frmChangeReports" OrElse Me.ActiveMdiChild.Name = "frmSearchReports" OrElse Me.ActiveMdiChild.Name = "frmSearchEventsReports" Then

                ' The menu check is read before it is flipped, and the pane is then set to the
                ' opposite, so pane and check mark change together. For example, checked True
                ' hides the pane and clears the check.
                Dim blnIsVisible As Boolean = Me.EventViewerPaneMenuItem.Checked
                Me.ActiveMdiChild.Controls("fraEventViewer").Visible = Not (blnIsVisible)
                Me.EventViewerPaneMenuItem.Checked = Not (blnIsVisible)
            End If
        End If
    End Sub

    Private Sub StatusBarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusBarMenuItem.Click
        ''Check Or Uncheck the StatusStrip
        StatusBar.Visible = Me.StatusBarMenuItem.Checked
    End Sub

    Private Sub CascadeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CascadeMenuItem.Click
        Me.LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub TileVerticalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TileVerticalMenuItem.Click
        Me.LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub TileHorizontalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TileHorizontalMenuItem.Click
        Me.LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub ArrangeIconsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArrangeIconsMenuItem.Click
        Me.LayoutMdi(MdiLayout.ArrangeIcons)
    End Sub

    ''' <summary>
    ''' Each child is closed in turn; MdiChildren returns an array, so closing a child during the
    ''' loop does not change the collection being iterated.
    ''' </summary>
    Private Sub CloseAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseAllMenuItem.Click
        For Each frmchlid As Form In Me.MdiChildren
            frmchlid.Close()
        Next
    End Sub

    Private Sub OptionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfigurationMenuItem.Click
        Dim dlgDomainSettings As New ConfigurationSettingsForm
        dlgDomainSettings.ShowDialog(Me)
        dlgDomainSettings.Dispose()
    End Sub

    Private Sub UsersProfileManagerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserProfilesMenuItem.Click
        Dim objAction As frmProfileManagerDialog = New frmProfileManagerDialog(frmProfileManagerDialog.ShowWindowForEnum.ShowWindowForUserProfileManager)
        objAction.ShowDialog()
        objAction.Dispose()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutMenuItem.Click

        Dim objAbout As New Product()
        objAbout.ShowAboutScreenFromLicenseComponent(Me, False, Me.picAboutImage.Image)
        objAbout = Nothing
        If Product.giEvalFlag = 1 Or Product.giEvalFlag = 3 Then
            Me.Text = "Active Directory Change Tracker (ADChangeTracker) v2.3 (Evaluation Version)"
        Else
            Me.Text = "Active Directory Change Tracker (ADChangeTracker) v2.3"
        End If
       
        ' Closing the About screen can change the licence state, so the same expiry and
        ' license-type test as at startup is applied again. Here Close is called directly, since
        ' the form has already finished loading.
        If Product.gIsEvalPeriodExpired = True Or Product.LicenseType = "" Then
            Me.Close()
            Exit Sub
        End If

    End Sub

    Private Sub ContentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContentsMenuItem.Click
        Try

            ' The help file is looked up in the program folder; ProgramFilePath("") gives that
            ' folder for the not-found message.
            Dim strHelpPath As String = Pelvera.ADChangeTracker.Common.Product.ProgramFilePath("ADChangeTracker.chm")
            If File.Exists(strHelpPath) Then
                System.Windows.Forms.Help.ShowHelp(Me, strHelpPath)
            Else
                MessageBox.Show("Unable to show help contents as help document 'ADChangeTracker.chm' is not found in '" & Pelvera.ADChangeTracker.Common.Product.ProgramFilePath("") & "'.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("The following error occured while launching help file: " & vbCrLf & ex.Message, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub TipsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TipsMenuItem.Click
        ' The check box is set to the opposite of blnShowTipsWindow before the dialog opens.
        If Me.blnShowTipsWindow = False Then
            TipsForm.ShowTipCheckBox.Checked = True
        Else
            TipsForm.ShowTipCheckBox.Checked = False
        End If
        TipsForm.ShowDialog()
        ' TipsForm is the default form instance; setting it to Nothing disposes it, so the next
        ' access builds a fresh tips form.
        TipsForm = Nothing
    End Sub

    ''' <summary>
    ''' Shows or hides the progress label and image together, and always clears the text;
    ''' ProgressStatusText then updates the text while the label is visible.
    ''' </summary>
    Public Sub ShowProgressStatus(ByVal Value As Boolean)
        Me.StatusbarProgressLabel.Visible = Value
        Me.ProgressImageLabel.Visible = Value
        Me.StatusbarProgressLabel.Text = ""
    End Sub


    Public WriteOnly Property ProgressStatusText() As String
        Set(ByVal Value As String)
            Me.StatusbarProgressLabel.Text = Value
        End Set
    End Property

    Private Sub AboutToolStripMenuItem_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ContentsToolStripMenuItem_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Flow: warn about the listener service, ensure settings exist, run the snapshot wizard,
    ''' collect when not scheduling, and then open the report view.
    ''' </summary>
    Private Sub CheckForChangesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForChangesButton.Click
        Dim blnSettingsMissing As Boolean

        ' Service problems only raise an alert; the method continues either way, so a snapshot can
        ' still be taken without the service.
        If (Equipments.WindowsService.IsExists("ADCT Listener Service") = True) Then
            If (Equipments.WindowsService.IsRunning("ADCT Listener Service") = False) Then
                Dim wrkHlpr As New AlertForm("ADCT Listener Service is currently not running. You can start the " + vbCrLf + "service using 'Service Controller' window by clicking " + vbCrLf + "(Real Time Events -> Service Controller) menu in the toolbar." + vbCrLf, 1)
                wrkHlpr.ShowDialog()
            End If
        Else
            Dim wrkHlpr As New AlertForm("The service - 'ADCT Listener Service' is not installed in your " + vbCrLf + " machine." + vbCrLf, 1)
            wrkHlpr.ShowDialog()
        End If

        ''Checking the Domain Settings details... 
        blnSettingsMissing = True
        Dim strInfo As String = ""
        If Utilities.IsDomainSettingsAvailable() Then
            If Utilities.IsSQLServerSettingsAvailable() Then
                blnSettingsMissing = False
            End If
        End If

        ' Despite its name, blnCancel True means go on to the snapshot wizard. It is False only
        ' when the configuration wizard was needed and then cancelled. For example, settings
        ' present gives True, while settings missing and the wizard cancelled gives False and the
        ' method ends.
        Dim blnCancel As Boolean = True
        If blnSettingsMissing = True Then

            ''If Required Details Are not available,then show DoministrationComponents (Domain ,SQL Server Settings)
            Dim objdlg As New ConfigurationWizardForm
            If objdlg.ShowDialog() = Windows.Forms.DialogResult.OK Then

                blnCancel = True

            Else
                blnCancel = False
            End If
        Else
            blnCancel = True

        End If
        If blnCancel = True Then

            Dim objdg As DialogResult = Windows.Forms.DialogResult.Cancel
            Dim objCheckForSetting As New CheckForChangesWizardForm
            objdg = objCheckForSetting.ShowDialog()
            Me.Refresh()

            ' A scheduled setup ends after the wizard; only an immediate run (OK with
            ' ISScheduleMode False) collects now.
            If objdg = Windows.Forms.DialogResult.OK AndAlso (objCheckForSetting._CheckForChangesSettings.ISScheduleMode = False) Then
                Dim dtDomainTable As DataTable
                dtDomainTable = Utilities.GetDomainServerSettingsFromXML()

                ' On a missing domain table the wizard form is disposed here, because the Return
                ' skips the Dispose at the end of the block.
                If dtDomainTable Is Nothing OrElse dtDomainTable.Rows.Count <= 0 Then
                    MessageBox.Show("Unable to save Active Directory snapshot due to following reason:" & vbCrLf & "Could not find Domain Settings", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    objCheckForSetting.Dispose()
                    Return
                End If
                objProcessingDlg = New clsDataCollectionProgress
                Dim frmDlg As New frmRotatingProgressDialog
                frmDlg.mdtDomainTable = dtDomainTable
                ' Alerts are enabled for a user-started run, and ProcessName labels this run as a
                ' snapshot collection.
                frmDlg.mCanAlert = True
                objProcessingDlg.ProgressDialog = frmDlg
                objProcessingDlg.DataCollectorObject = Me
                objProcessingDlg.ShowCancelButton(True)
                objProcessingDlg.CancelButtonEnabled = False
                objProcessingDlg.ProcessName = "Collect Snapshot"
                objProcessingDlg.ShowDialog()
                ' CollectChanges runs after the modal progress dialog has closed, so the report
                ' reflects the snapshot just taken; the wait cursor covers the tree load.
                Me.Cursor = Cursors.WaitCursor
                CollectChanges()
                Me.Cursor = Cursors.Default
            End If
            objCheckForSetting.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' Opens an AD-only Change Reports child, fills its tree with history instances, and for each
    ''' root node selects its first child, expanding it if its text is "Today".
    ''' </summary>
    Private Sub CollectChanges()

        Dim ObjfrmchangeReports As New frmChangeReports
        ObjfrmchangeReports.MdiParent = Me

        Dim i, j As Integer
        count += 1
        ObjfrmchangeReports.AdOnlyOption.Checked = True
        ObjfrmchangeReports.GpoOnlyOption.Checked = False
        ObjfrmchangeReports.Text = "Change Reports" & " - " + "[AD Reports]"

        ObjfrmchangeReports.ReportTree.Nodes.Clear()
        BlnValue = True
        ' Argument 1 and BlnValue True are passed together so the tree is filled for the AD view
        ' chosen above.
        CommonFunctions.AddHistoryInstanceToTreeViewEX(ObjfrmchangeReports.ReportTree, 1, BlnValue)

        If ObjfrmchangeReports.ReportTree.Nodes Is Nothing = False Then
            If ObjfrmchangeReports.ReportTree.Nodes.Count = 1 Then
                ' A single root selected with this placeholder text means there is no history, so
                ' the method exits and the child is never shown.
                If ObjfrmchangeReports.ReportTree.SelectedNode.Text = "No history instances available to view" Then
                    Exit Sub
                End If
                ObjfrmchangeReports.Show()
                ' Each pass overwrites SelectedNode, so after the loop the selection is the first
                ' child of the last root node. With roots A and B, B's first child ends up
                ' selected.
                For i = 0 To ObjfrmchangeReports.ReportTree.Nodes.Count - 1
                    ObjfrmchangeReports.ReportTree.SelectedNode = ObjfrmchangeReports.ReportTree.Nodes(i).FirstNode
                    If ObjfrmchangeReports.ReportTree.SelectedNode Is Nothing = False Then
                        If ObjfrmchangeReports.ReportTree.SelectedNode.Text = "Today" Then
                            ObjfrmchangeReports.ReportTree.SelectedNode.ExpandAll()
                        End If
                    End If
                Next
            Else
                ObjfrmchangeReports.Show()
                For j = 0 To ObjfrmchangeReports.ReportTree.Nodes.Count - 1
                    ObjfrmchangeReports.ReportTree.SelectedNode = ObjfrmchangeReports.ReportTree.Nodes(j).FirstNode
                    If ObjfrmchangeReports.ReportTree.SelectedNode Is Nothing = False Then
                        If ObjfrmchangeReports.ReportTree.SelectedNode.Text = "Today" Then
                            ObjfrmchangeReports.ReportTree.SelectedNode.ExpandAll()
                        End If
                    End If
                Next
            End If
        End If


    End Sub

    Private Sub AlertsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlertsMenuItem.Click
        ' The alert manager opens only when CheckForServiceAndInstall returns True; otherwise the
        ' click does nothing here.
        If CommonFunctions.CheckForServiceAndInstall() = True Then
            Dim objAlertMngr As ServiceAlertsForm = Nothing
            Try
                objAlertMngr = New ServiceAlertsForm
                objAlertMngr.ShowDialog()
                objAlertMngr = Nothing
            Catch ex As Exception
                ' Errors are written to the log with module and method names instead of being
                ' shown to the user.
                Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(cMODULE, "AlertsMenuItem_Click", ex.Message, 0L, "")
            Finally
                If Not objAlertMngr Is Nothing Then
                    objAlertMngr.Dispose()
                End If
            End Try
        End If
    End Sub

    Private Sub ServiceControllerMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServiceControllerItem.Click
        If CommonFunctions.CheckForServiceAndInstall() = True Then
            ' The same service name is checked in CheckForChangesButton_Click; the controller form
            ' is built for it.
            Dim strServiceName As String = "ADCT Listener Service"
            Dim srvCtrlr As frmService = Nothing
            Try
                srvCtrlr = New frmService(strServiceName)
                srvCtrlr.ShowDialog()
                srvCtrlr = Nothing
            Catch ex As Exception
                Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(cMODULE, "ServiceControllerMenuItem_Click", ex.Message, 0L, "")
            Finally
                If Not srvCtrlr Is Nothing Then
                    srvCtrlr.Dispose()
                End If
            End Try
        End If
    End Sub

    Private Sub ChangeHistoryMnuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeHistoryMenuItem.Click
        Dim blnCancel As DialogResult = Windows.Forms.DialogResult.Cancel
        Dim objSearchSetting As ReportFilter = Nothing
        Dim cls As New SearchDialog
        ' The search dialog returns a ReportFilter only on OK; any other result just disposes the
        ' dialog.
        blnCancel = cls.ShowDialog()

        If blnCancel = Windows.Forms.DialogResult.OK Then
            objSearchSetting = cls.SearchSettingsObject
            Dim ns As New SearchReportsForm
            ' Settings are assigned before Show, and CollectData runs only after the child is
            ' parented and shown, so the query uses the chosen filter.
            ns.SearchSettingsObject = objSearchSetting
            ns.MdiParent = Me
            ns.Show()
            ns.CollectData()

        End If
        cls.Dispose()
    End Sub

    Private Sub EventsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EventsMenuItem.Click
        Dim blnCancel As DialogResult = Windows.Forms.DialogResult.Cancel
        Dim objSearchEventsSetting As ReportCriteria = Nothing
        ' Built with the parameterless constructor, unlike the clean-up manager, and it yields a
        ' ReportCriteria on OK.
        Dim cls As New SearchEventsForm
        blnCancel = cls.ShowDialog()
        If blnCancel = Windows.Forms.DialogResult.OK Then
            objSearchEventsSetting = cls.SearchEveSettingsObject
            Dim ns As New SearchEventsReportsForm
            ns.SearchSettingsObject = objSearchEventsSetting
            ns.MdiParent = Me
            ns.Show()
            ' Collect runs after Show, using the criteria assigned just before, in the same order
            ' as the change history search.
            ns.Collect()
        End If
        cls.Dispose()
    End Sub
End Class
