Imports Pelvera.Windows.Application.Logging
Imports Pelvera.Windows.Application.UI

''' <summary>
''' The uninstall wizard: its navigator shows CleanupOptionsView, then CleanupProcessView. Finish on
''' the process page starts the clean-up; the page calls Finish when it is done, which closes the
''' wizard.
''' </summary>
Friend Class CleanupWizardForm
    Inherits Form

    ''' <summary>
    ''' Created in OnLoad. WithEvents lets ViewActivated update the banner and buttons; the button
    ''' handlers below go through it.
    ''' </summary>
    Private WithEvents _navigator As CleanupNavigator
    ''' <summary>
    ''' A single settings instance is passed to both views: the options page fills it and the
    ''' process page acts on it.
    ''' </summary>
    Private ReadOnly _cleanupSettings As New CleanupSettings
    Friend WithEvents BackButton As New Button With {.Name = "BackButton", .Text = "< &Back", .Location = New Drawing.Point(292, 11)}
    Friend WithEvents NextButton As New Button With {.Name = "NextButton", .Text = "&Next >", .Location = New Drawing.Point(373, 11)}
    Friend WithEvents FinishButton As New Button With {.Name = "FinishButton", .Text = "&Finish", .Location = New Drawing.Point(454, 11)}
    Friend WithEvents TaskCancelButton As New Button With {.Name = "TaskCancelButton", .Text = "&Cancel", .Location = New Drawing.Point(535, 11)}
    Private ReadOnly ContainerPanel As New Panel With {.Dock = DockStyle.Fill, .Padding = New Padding(5)}
    Private ReadOnly BannerTitleLabel As New Label With {.AutoSize = True, .Location = New Drawing.Point(10, 6), .Font = New Drawing.Font("Tahoma", 9.75!, Drawing.FontStyle.Bold)}
    Private ReadOnly BannerDescriptionLabel As New Label With {.Location = New Drawing.Point(25, 25), .Size = New Drawing.Size(580, 48)}

    Public Sub New()
        Dim descriptionPanel As New Panel With {.Dock = DockStyle.Top, .Height = 77, .BackColor = Drawing.SystemColors.Window}
        descriptionPanel.Controls.AddRange(New Control() {BannerTitleLabel, BannerDescriptionLabel})
        Dim navigationPanel As New Panel With {.Dock = DockStyle.Bottom, .Height = 42}
        navigationPanel.Controls.AddRange(New Control() {BackButton, NextButton, FinishButton, TaskCancelButton})
        ' ContainerPanel is added first, so it is docked last and its Fill takes the space left
        ' between the top and bottom panels.
        Controls.AddRange(New Control() {ContainerPanel, descriptionPanel, navigationPanel})
        ClientSize = New Drawing.Size(618, 401)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "ADChangeTracker Uninstall Wizard"
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Try
            ' The navigator receives this form so the process view can call Finish when the
            ' clean-up ends.
            _navigator = New CleanupNavigator(ContainerPanel, _cleanupSettings, Me)
            _navigator.StartNavigation()
        Catch ex As Exception
            ' Load errors are only logged. Finally still calls MyBase.OnLoad, so the Load event is
            ' raised anyway.
            ErrorLog.ActiveErrorLogWriter.WriteToLog("CleanupUninstallWizard", "OnLoad", ex.Message)
        Finally
            MyBase.OnLoad(e)
        End Try
    End Sub

    ''' <summary>Called by CleanupProcessView's worker thread when the clean-up is over.</summary>
    Public Sub Finish()
        ' Off the UI thread, BeginInvoke queues Finish back onto it, where InvokeRequired is False
        ' and the form closes.
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf Finish))
            Return
        End If
        ' OK marks a completed clean-up, while the Cancel button closes with Cancel.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub NextButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NextButton.Click
        _navigator.Navigate("next")
    End Sub

    Private Sub BackButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BackButton.Click
        _navigator.Navigate("back")
    End Sub

    Private Sub FinishButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FinishButton.Click
        ' The clean-up starts only if the navigator accepts "finish". ProcessView is assigned when
        ' CreateFormView builds the process page.
        If _navigator.Navigate("finish") Then _navigator.ProcessView.Start()
    End Sub

    Private Sub TaskCancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TaskCancelButton.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub _navigator_ViewActivated(ByVal sender As Object, ByVal e As ViewActivatedEventArgs) Handles _navigator.ViewActivated
        ' CurrentStep is zero-based, and -1 drops the step prefix; for example, CurrentStep 0 with
        ' MaxStep 2 gives "Step 1 of 2: " followed by the title.
        BannerTitleLabel.Text = If(e.CurrentStep <> -1, "Step " & (e.CurrentStep + 1) & " of " & e.MaxStep & ": ", "") & e.View.Title
        BannerDescriptionLabel.Text = e.View.Description
        ' Each view must implement IWizardViewTransition, because its flags decide which of the
        ' four buttons are enabled.
        Dim wizardView As IWizardViewTransition = e.View
        FinishButton.Enabled = wizardView.SupportsFinish
        TaskCancelButton.Enabled = wizardView.SupportsCancel
        BackButton.Enabled = wizardView.SupportsBack
        NextButton.Enabled = wizardView.SupportsNext
    End Sub

    Private Class CleanupNavigator
        Inherits NavigatorBase
        Private Const OptionsViewId As String = "CleanupOptions"
        Private Const ProcessViewId As String = "CleanupProcess"
        Private ReadOnly _settings As CleanupSettings
        Private ReadOnly _wizard As CleanupWizardForm
        Public ProcessView As CleanupProcessView

        Public Sub New(ByVal containerPanel As Panel, ByVal settings As CleanupSettings, ByVal wizard As CleanupWizardForm)
            MyBase.New(containerPanel)
            _settings = settings
            _wizard = wizard
        End Sub

        ''' <summary>
        ''' The order of the AddLast calls is the page order: options first, then process.
        ''' </summary>
        Protected Overrides Sub Initialize()
            ViewList.AddLast(OptionsViewId)
            ViewList.AddLast(ProcessViewId)
        End Sub

        ''' <summary>
        ''' Views are built from their ids, and an unknown id gives Nothing.
        ''' </summary>
        Protected Overrides Function CreateFormView(ByVal viewName As String) As FormView
            Select Case viewName
                Case OptionsViewId
                    Return New CleanupOptionsView(viewName, _settings)
                Case ProcessViewId
                    ' A reference to the process view is kept so that FinishButton_Click can start
                    ' it.
                    ProcessView = New CleanupProcessView(viewName, _settings, _wizard)
                    Return ProcessView
                Case Else
                    Return Nothing
            End Select
        End Function
    End Class
End Class
