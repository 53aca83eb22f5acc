' Shows the wizard's opening page with a fixed title and description. It tells the wizard that
' only Next and Cancel are offered, that Back does not trigger validation and that Validate always
' passes, so nothing on this page can block moving forward. It keeps the ReporterSettings passed
' to its constructor but does not read or change it.
Namespace Configuration
    Friend Class WelcomeView2
        Implements Pelvera.Windows.Application.UI.IWizardViewTransition

        ''' <summary>
        ''' Holds the settings reference given to the constructor; this page never changes it.
        ''' </summary>
        Public _ConfigurationSettings As ReporterSettings

        Public Sub New(ByVal ViewName As String, ByVal settings As ReporterSettings)
            MyBase.New(ViewName)
            InitializeComponent()
            _ConfigurationSettings = settings
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            MyBase.OnLoad(e)
            ' The texts are set in OnLoad after the base load runs, so they replace whatever the
            ' designer put in these labels.
            lblWelcomeTitle.Text = "ADChangeTracker Startup"
            lblWelcomedescription.Text = "Welcome to ADChangeTracker startup Wizard, which will guide you through the process of configuring ADChangeTracker."
        End Sub

        Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
            Get
                ' Returning False tells the wizard that this view offers no Back step.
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

        Public Overrides Function Validate() As Boolean
            ' Always True, so Next is accepted without any check of the settings.
            Return True
        End Function

    End Class
End Namespace
