''' <summary>
''' Runs the uninstall wizard as the application's main window.
''' </summary>
Module Program
    <STAThread()>
    Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New CleanupWizardForm())
    End Sub
End Module
