' Runs a configuration wizard dialog. A navigator built over the form's container panel and a
' shared ReporterSettings object switches views, and each view activation updates the banner text
' and which buttons are enabled. Finish asks the navigator to accept the finish step, then runs a
' "Save Config" process through a status updater. That updater's ProcessStart handler writes
' domain settings and then SQL Server settings to XML. The save result is kept in a field that is
' read after the process returns and decides whether the dialog closes with OK.
Imports Pelvera.ADChangeTracker.Common


Namespace Configuration
Friend Class ConfigurationWizardForm

    Const CONFIGURATION_WIZARD_NAME As String = "frmConfigurationWizard"
    Private WithEvents _navigator As Pelvera.Windows.Application.UI.NavigatorBase
    ''' <summary>
    ''' Same instance handed to the navigator in OnLoad and read back by SaveConfigurationSettings
    ''' when Finish saves.
    ''' </summary>
    Public _ConfigurationSettings As New ReporterSettings
    Private WithEvents objProcessStatus As Pelvera.Windows.Application.UI.ProcessStatusUpdater
    ''' <summary>
    ''' Written by the ProcessStart handler and read by FinishButton_Click once StartProcess
    ''' returns; True only when both XML writes succeeded.
    ''' </summary>
    Private SavedConfigSettings As Boolean

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            Me.Text = "ADChangeTracker " & "Startup"
            ' If building or starting the navigator throws, the error is only logged and the
            ' Finally block still runs the base OnLoad.
            _navigator = New ConfigurationWizardNavigator(Me.ContainerPanel, _ConfigurationSettings)
            _navigator.StartNavigation()
        Catch ex As Exception
            Utilities.WriteToLog("CleanupUninstallWizard", "OnLoad", ex.Message, 0L, "")
        Finally
            MyBase.OnLoad(e)
        End Try
    End Sub

    Private Sub NextButton_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles NextButton.Click

        _navigator.Navigate("next")

    End Sub

    Private Sub BackButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BackButton.Click
        _navigator.Navigate("back")
    End Sub

    Private Sub FinishButton_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles FinishButton.Click

        ' Navigate returns a Boolean, and only True lets the save go ahead.
        If _navigator.Navigate("finish") Then
            Me.Cursor = Cursors.WaitCursor
            Me.Refresh()

            objProcessStatus = New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
            objProcessStatus.StartProcess(Me, "Save Config", Nothing)
            ' The status callbacks dereference objProcessStatus, so they must have run before the
            ' updater is cleared here.
            objProcessStatus = Nothing
            Me.Cursor = Cursors.Default
            Me.Refresh()

            ' Only a saved configuration closes the wizard as OK; otherwise it stays open.
            If SavedConfigSettings Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If

    End Sub

    Private Sub _navigator_ViewActivated(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ViewActivatedEventArgs) Handles _navigator.ViewActivated
        Dim currentView As Pelvera.Windows.Application.UI.FormView
        Dim stepNumber As String

        ' A step of -1 gets no prefix; for example CurrentStep 2 and MaxStep 5 give "Step 2 of 5:
        ' " before the view title.
        If e.CurrentStep <> -1 Then
            stepNumber = "Step " & e.CurrentStep & " of " & e.MaxStep & ": "
        Else
            stepNumber = ""
        End If

        ' Step 0 hides the description panel, and every other step shows it.
        If e.CurrentStep = 0 Then
            DescriptionPanel.Visible = False
        Else
            DescriptionPanel.Visible = True
        End If

        currentView = e.View

        If Not currentView Is Nothing Then
            Me.BannerTitleLabel.Text = stepNumber & currentView.Title
            Me.BannerDescriptionLabel.Text = currentView.Description
            Dim wizardView As Pelvera.Windows.Application.UI.IWizardViewTransition

            ' The view is also expected to implement IWizardViewTransition, whose four flags
            ' decide the Finish, Cancel, Back and Next buttons.
            wizardView = e.View

            Me.FinishButton.Enabled = wizardView.SupportsFinish
            Me.TaskCancelButton.Enabled = wizardView.SupportsCancel
            Me.BackButton.Enabled = wizardView.SupportsBack
            Me.NextButton.Enabled = wizardView.SupportsNext
        Else
            ' With no view, Cancel stays enabled as the only way out.
            Me.BackButton.Enabled = False
            Me.NextButton.Enabled = False
            Me.FinishButton.Enabled = False
            Me.TaskCancelButton.Enabled = True
        End If
    End Sub

    Private Sub TaskCancelButton_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles TaskCancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub objProcessStatus_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objProcessStatus.ProcessStart
        ' The save cannot be cancelled partway.
        Me.objProcessStatus.CanCancel = False

        Select Case e.ProcessName

            Case "Save Config"
                Me.objProcessStatus.MarqueeStyle = True
                ' Invoke runs the status text update on the form's thread; the save then runs in
                ' this handler and its result goes into the field.
                Me.Invoke(New Pelvera.Windows.Application.UI.ProcessStatusCallback(AddressOf SetConfigStatus_Saving))
                SavedConfigSettings = SaveConfigurationSettings()

        End Select
    End Sub

    ''' <summary>
    ''' Returns True only when the domain write and then the SQL write both report success. A failed
    ''' domain write skips the SQL write, and a failure or exception leaves the default False, with
    ''' the exception logged.
    ''' </summary>
    Private Function SaveConfigurationSettings() As Boolean
        Try
            Dim objGlobalConfigSettings As ReporterSettings = Me._ConfigurationSettings

            Me.Invoke(New Pelvera.Windows.Application.UI.ProcessStatusCallback(AddressOf SetConfigStatus_InitialStatus))

            If SettingsXmlWriter.WriteDomainServerSettingstoXML(objGlobalConfigSettings.mConectionManagerGrid) Then
                Me.Invoke(New Pelvera.Windows.Application.UI.ProcessStatusCallback(AddressOf StartStoringSQLServerSettings))

                If SettingsXmlWriter.WriteSQLServerSettingstoXML(objGlobalConfigSettings.SQLServerName, objGlobalConfigSettings.AuthenticationMode, objGlobalConfigSettings.SQLUserName, objGlobalConfigSettings.SQLPassword) Then
                    SaveConfigurationSettings = True
                    Exit Function
                End If

            End If
            ' Reached only when one of the writes returned False.
            objGlobalConfigSettings = Nothing

        Catch ex As Exception
            Utilities.WriteToLog(CONFIGURATION_WIZARD_NAME, "SaveConfigurationSettings", ex.Message, 0L, "")
        End Try
    End Function


    Private Sub SetConfigStatus_Saving()
        objProcessStatus.OnProcessStatusUpdate("Collecting domain list. Please wait...")
    End Sub

    ''' <summary>
    ''' Sends two status messages in a row, the general one first.
    ''' </summary>
    Private Sub SetConfigStatus_InitialStatus()
        objProcessStatus.OnProcessStatusUpdate("Saving configuration settings...")
        objProcessStatus.OnProcessStatusUpdate("Saving Domain settings...")
    End Sub

    Private Sub StartStoringSQLServerSettings()
        objProcessStatus.OnProcessStatusUpdate("Storing SQL Server settings. Please wait...")
    End Sub


End Class
End Namespace
