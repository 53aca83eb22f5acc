Namespace Configuration
    ''' <summary>Pages of the start-up configuration wizard: welcome, domain settings, SQL Server settings.</summary>
    Friend Class ConfigurationWizardNavigator : Inherits Pelvera.Windows.Application.UI.NavigatorBase
        ''' <summary>
        ''' View keys: Initialize queues them and CreateFormView maps each back to its page, so a
        ''' renamed key must change in both places.
        ''' </summary>
        Private Const WelcomeViewId As String = "Welcome"
        Private Const DomainSettingsId As String = "DomainSettings"
        Private Const SqlSettingsId As String = "SqlSettings"

        ''' <summary>
        ''' One settings object is handed to every page, so what one page stores is seen by the
        ''' others.
        ''' </summary>
        Private ReadOnly wizardSettings As ReporterSettings

        Public Sub New(ByVal ContainerPanel As System.Windows.Forms.Panel, ByVal settings As ReporterSettings)
            MyBase.New(ContainerPanel)
            Me.wizardSettings = settings
        End Sub

        ''' <summary>
        ''' The order of AddLast is the order the wizard shows its pages: welcome, domain settings,
        ''' then SQL Server settings.
        ''' </summary>
        Protected Overrides Sub Initialize()
            ViewList.AddLast(WelcomeViewId)
            ViewList.AddLast(DomainSettingsId)
            ViewList.AddLast(SqlSettingsId)
        End Sub

        Protected Overrides Function CreateFormView(ByVal viewName As String) As Pelvera.Windows.Application.UI.FormView
            Select Case viewName
                Case WelcomeViewId
                    Return New WelcomeView2(viewName, wizardSettings)
                Case DomainSettingsId
                    Return New DomainSettingsView(viewName, wizardSettings)
                Case SqlSettingsId
                    Return New SqlSettingsView(viewName, wizardSettings)
                ' A name that Initialize did not queue gets no view (Nothing).
                Case Else
                    Return Nothing
            End Select
        End Function
    End Class
End Namespace
