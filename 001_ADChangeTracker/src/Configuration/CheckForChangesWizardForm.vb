' Runs the Track Changes wizard: a WizardNavigator built on ContainerPanel shows each step view,
' and every view works on the one ChangeTrackerSettings instance this form owns. Back and Next are
' passed to the navigator as commands, and each ViewActivated event resets the banner text and the
' enabled buttons from the new view. Finish runs only if the navigator accepts it. It then saves,
' in order, the SMTP server settings, the task's row in ServerSettings.XML and, when a schedule
' was set, the scheduled task, reports the outcome in message boxes and closes with OK.
Imports Pelvera.Windows.Application
Imports Pelvera.ADChangeTracker.Common

Namespace Configuration
Friend Class CheckForChangesWizardForm
    Private Const ModuleName As String = "CheckForChangesWizard"
    ''' <summary>
    ''' Created in OnLoad and called by the button handlers; WithEvents lets the ViewActivated
    ''' handler below receive its events.
    ''' </summary>
    Private WithEvents _navigator As UI.NavigatorBase

    ''' <summary>
    ''' Handed to the navigator so the step views can fill it, then read by the Finish handler and
    ''' SaveExportOptions.
    ''' </summary>
    Public _CheckForChangesSettings As New ChangeTrackerSettings()

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Setup errors are only logged, not shown. MyBase.OnLoad sits in Finally, so the Load event is
    ''' still raised when building the navigator fails.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            Text = "Track Changes"
            _navigator = New WizardNavigator(Me.ContainerPanel, _CheckForChangesSettings)
            _navigator.StartNavigation()
        Catch ex As Exception
            Utilities.WriteToLog(ModuleName, "OnLoad", ex.Message, 0L, "")
        Finally
            MyBase.OnLoad(e)
        End Try
    End Sub
    Private Sub NextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        _navigator.Navigate("next")
    End Sub

    Private Sub BackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click
        _navigator.Navigate("back")
    End Sub

    ''' <summary>
    ''' Refreshes the banner and buttons for the newly shown view. A CurrentStep of -1 gives no step
    ''' prefix; otherwise the step is zero-based, so CurrentStep 0 with MaxStep 3 shows "Step 1 of
    ''' 3: " before the view title. When the view is Nothing, only Cancel stays enabled.
    ''' </summary>
    Private Sub _navigator_ViewActivated(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ViewActivatedEventArgs) Handles _navigator.ViewActivated
        Dim formView As UI.FormView
        Dim wizardViewTransition As UI.IWizardViewTransition
        Dim titlePrefix As String
        If e.CurrentStep <> -1 Then
            titlePrefix = "Step " & (e.CurrentStep + 1) & " of " & e.MaxStep & ": "
        Else
            titlePrefix = ""
        End If

        formView = CType(e.View, UI.FormView)

        If formView IsNot Nothing Then
            BannerTitleLabel.Text = titlePrefix & formView.Title
            BannerDescriptionLabel.Text = formView.Description
            ' Each button's state comes from the view itself through IWizardViewTransition, so
            ' each step decides whether Back, Next, Finish or Cancel is allowed.
            wizardViewTransition = e.View
            FinishButton.Enabled = wizardViewTransition.SupportsFinish
            TaskCancelButton.Enabled = wizardViewTransition.SupportsCancel
            BackButton.Enabled = wizardViewTransition.SupportsBack
            NextButton.Enabled = wizardViewTransition.SupportsNext
        Else
            BackButton.Enabled = False
            NextButton.Enabled = False
            FinishButton.Enabled = False
            TaskCancelButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Replaces this task's export, print and e-mail row in ServerSettings.XML and keeps the other
    ''' tables and rows read from the file. It returns True when the file was written, and False
    ''' after logging any exception; the result is set in Finally.
    ''' </summary>
    Private Function SaveExportOptions() As Boolean
        Dim _blnValidStatus As Boolean = False

        Dim _objDSSettings As DataSet
        Dim _objTable As DataTable
        Dim _objExportRow As DataRow = Nothing
        Dim _strSettingsFilePath As String = ""

        _objDSSettings = New DataSet()
        _objTable = New DataTable("tblTaskExportSettings")

        Try

            _strSettingsFilePath = Product.ApplicationSettingsPath("ServerSettings.XML")

            ' The header is applied to the new table. If the file already holds
            ' tblTaskExportSettings, that loaded table is used instead and the new one is dropped.
            CommonFunctions.SetReportHeader("Task Export Settings", _objTable)

            If System.IO.File.Exists(_strSettingsFilePath) Then
                _objDSSettings.ReadXml(_strSettingsFilePath)
                If _objDSSettings.Tables.Contains("tblTaskExportSettings") Then
                    _objTable = _objDSSettings.Tables("tblTaskExportSettings")
                Else
                    _objDSSettings.Tables.Add(_objTable)
                End If
            Else
                _objDSSettings.Tables.Add(_objTable)
            End If

            With _CheckForChangesSettings

                If Not _objTable Is Nothing Then
                    If _objTable.Rows.Count > 0 Then
                        ' Rows are first collected by Select and then removed, so deleting does
                        ' not disturb the loop. Saving the same task again therefore replaces its
                        ' earlier row and does not add a second one.
                        Dim _objDataRows() As DataRow = _objTable.Select("[Task Name] = " & Utilities.Quotes(.mstrTaskName))
                        For Each dr As DataRow In _objDataRows
                            _objTable.Rows.Remove(dr)
                        Next
                        _objDataRows = Nothing
                    End If
                End If

                _objExportRow = _objTable.NewRow()

                _objExportRow.Item("Task Name") = .mstrTaskName
                _objExportRow.Item("Export") = .ExportReport
                _objExportRow.Item("Export Format") = .ExportFormat
                _objExportRow.Item("Export Path") = .ExportPath
                _objExportRow.Item("Create Time Stamp Folder") = .ExportToTimeStampFolder

                _objExportRow.Item("Print") = .PrintReport
                _objExportRow.Item("Printer") = .PrinterName

                ' Page fields are filled only when a paper size was chosen. Otherwise they are
                ' written as blanks and landscape as False.
                If Not .PagesSetupInfo._paperSize Is Nothing Then
                    _objExportRow.Item("IsLandscape Mode") = .PagesSetupInfo._isLandscape
                    _objExportRow.Item("Page Left Margin") = .PagesSetupInfo._margins.Left
                    _objExportRow.Item("Page Top Margin") = .PagesSetupInfo._margins.Top
                    _objExportRow.Item("Page Bottom Margin") = .PagesSetupInfo._margins.Bottom
                    _objExportRow.Item("Page Right Margin") = .PagesSetupInfo._margins.Right
                    _objExportRow.Item("Page Raw Kind") = .PagesSetupInfo._paperSize.RawKind.ToString
                    _objExportRow.Item("Page Height") = .PagesSetupInfo._paperSize.Height.ToString
                    _objExportRow.Item("Page Width") = .PagesSetupInfo._paperSize.Width.ToString
                    _objExportRow.Item("Paper Source Name") = .PagesSetupInfo._paperSourceName
                Else
                    _objExportRow.Item("IsLandscape Mode") = False
                    _objExportRow.Item("Page Left Margin") = ""
                    _objExportRow.Item("Page Top Margin") = ""
                    _objExportRow.Item("Page Bottom Margin") = ""
                    _objExportRow.Item("Page Right Margin") = ""
                    _objExportRow.Item("Page Raw Kind") = ""
                    _objExportRow.Item("Page Height") = ""
                    _objExportRow.Item("Page Width") = ""
                    _objExportRow.Item("Paper Source Name") = ""
                End If

                _objExportRow.Item("E-mail") = .EmailReport
                _objExportRow.Item("E-mail Format") = .EMailAttachFormat
                _objExportRow.Item("To Address") = .EMailToAddress
                _objExportRow.Item("From Address") = .EmailFromAddress
                _objExportRow.Item("Mail Subject") = .EMailSubjectText
                _objExportRow.Item("Mail Body Text") = .EMailBodyText
                _objExportRow.Item("SMTP Server") = .SMTPServerName
                _objExportRow.Item("Is Zip Format") = .EMailCanCompress
            End With
            _objTable.Rows.Add(_objExportRow)
            _objExportRow = Nothing
            ' AcceptChanges clears the row states before WriteXml, which rewrites the whole file
            ' from the data set, including the tables read from it.
            _objDSSettings.AcceptChanges()
            _objDSSettings.WriteXml(_strSettingsFilePath)

            _blnValidStatus = True
        Catch ex As Exception
            Utilities.WriteToLog(ModuleName, "SaveExportOptions", ex.Message, 0L, "")
            _blnValidStatus = False
        Finally
            SaveExportOptions = _blnValidStatus
        End Try
    End Function

    ''' <summary>
    ''' Names the scheduled task after mstrTaskName and passes that name, wrapped in double quotes,
    ''' as its parameter, then returns whatever CommonFunctions.SaveTask reports. The caller checks
    ''' objScheduleInfo for Nothing before calling.
    ''' </summary>
    Private Function SaveActiveDirectoryDataCollectorTask() As Boolean
        With _CheckForChangesSettings
            .objScheduleInfo.TaskName = .mstrTaskName
            .objScheduleInfo.TaskParameters = Chr(34) & .mstrTaskName & Chr(34)
            SaveActiveDirectoryDataCollectorTask = CommonFunctions.SaveTask(.mblnIsScheduleTaskEditMode, .objScheduleInfo)
        End With
    End Function
    ''' <summary>
    ''' Nothing is saved, and the dialog stays open, unless the navigator accepts the finish
    ''' command.
    ''' </summary>
    Private Sub FinishButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FinishButton.Click
        If _navigator.Navigate("finish") Then
            DialogResult = DialogResult.OK
            Cursor = Cursors.WaitCursor

            Dim _blnErrorUpdateStatus As Boolean
            Dim _blnTaskSavedStatus As Boolean

            With _CheckForChangesSettings
                My.Forms.mdiADCTracker.StatusbarProgressLabel.Text = "Saving configuration settings..."
                My.Forms.mdiADCTracker.StatusbarProgressLabel.Text = "Storing SMTP Server settings. Please wait..."
                ' SMTP settings are written only when a server name was given. A failure there or
                ' in SaveExportOptions sets one shared error flag, which is shown as a single
                ' message.
                If Not String.IsNullOrEmpty(.SMTPServerName) Then
                    If Not SettingsXmlWriter.WriteSMTPServerSettingstoXML(.SMTPServerName, .EmailFromAddress) Then
                        _blnErrorUpdateStatus = True
                    End If
                End If
                My.Forms.mdiADCTracker.StatusbarProgressLabel.Text = "Storing SQL Server settings. Please wait..."

                If Not SaveExportOptions() Then
                    _blnErrorUpdateStatus = True
                End If

                ' The task is saved last, and only when a schedule was set. Its success message
                ' depends on edit mode, and a failed save shows no message.
                If Not .objScheduleInfo Is Nothing Then
                    _blnTaskSavedStatus = SaveActiveDirectoryDataCollectorTask()
                End If
                If _blnErrorUpdateStatus = True Then
                    MessageBox.Show("Error occured while saving settings.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                If _blnTaskSavedStatus = True Then
                    If Not .mblnIsScheduleTaskEditMode Then
                        MessageBox.Show("Task created successfully.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(Utilities.Quotes(Trim(.mstrTaskName)) & " has been updated.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If

            End With
            Cursor = Cursors.Default
            ' The dialog closes with OK even when a save failed; any error was already reported
            ' above.
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Closes without saving anything, so settings made in the steps stay only in the in-memory
    ''' object.
    ''' </summary>
    Private Sub TaskCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TaskCancelButton.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
End Class
End Namespace
