Namespace Configuration
    ''' <summary>
    ''' First page of the Track Changes wizard: check for changes now, or schedule the check. The
    ''' choice goes to ChangeTrackerSettings.ISScheduleMode when the page is left, and marks the
    ''' page dirty so that WizardNavigator adds or drops the schedule page.
    ''' </summary>
    Friend Class WelcomeView
        Inherits Pelvera.Windows.Application.UI.FormView
        Implements Pelvera.Windows.Application.UI.IWizardViewTransition

        ''' <summary>
        ''' Shared with the other wizard pages; this page writes only ISScheduleMode, and only in
        ''' Save.
        ''' </summary>
        Private ReadOnly _settings As ChangeTrackerSettings
        Private WithEvents NowOption As New RadioButton With {.Text = "Check for changes &now", .Location = New Point(20, 70), .AutoSize = True}
        Private WithEvents ScheduleOption As New RadioButton With {.Text = "&Schedule a task that checks for changes", .Location = New Point(20, 100), .AutoSize = True}

        Public Sub New(ByVal viewName As String, ByVal settings As ChangeTrackerSettings)
            MyBase.New(viewName)
            _settings = settings
            Me.Title = "Track Changes"
            Me.Description = "Choose when ADChangeTracker checks Active Directory for changes."
            ' The radio states start from the saved mode, so reopening the page shows the earlier
            ' choice.
            NowOption.Checked = Not settings.ISScheduleMode
            ScheduleOption.Checked = settings.ISScheduleMode
            Me.Controls.AddRange(New Control() {New Label With {.Text = "Welcome to the Track Changes wizard, which takes a snapshot of Active Directory and reports the changes since the last one, now or on a schedule.", .Location = New Point(20, 16), .Size = New Size(560, 40)}, NowOption, ScheduleOption})
        End Sub

        ''' <summary>
        ''' One click raises CheckedChanged on both buttons, since one checks and the other
        ''' unchecks. Either way the page is only marked dirty; the settings are not touched until
        ''' Save.
        ''' </summary>
        Private Sub OnOptionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NowOption.CheckedChanged, ScheduleOption.CheckedChanged
            IsDirty = True
        End Sub

        ''' <summary>
        ''' The mode is stored before the base Save runs. NowOption needs no write of its own,
        ''' because it is always the opposite of ScheduleOption.
        ''' </summary>
        Public Overrides Sub Save()
            _settings.ISScheduleMode = ScheduleOption.Checked
            MyBase.Save()
        End Sub

        ''' <summary>
        ''' First page: there is no Back and no Finish, so Next and Cancel are the only ways out,
        ''' and Back validation is off.
        ''' </summary>
        Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
            Get
                Return False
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

        Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
            Get
                Return False
            End Get
        End Property
    End Class
End Namespace
