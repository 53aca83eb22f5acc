' Registers the listener with the service control manager, set to start automatically, when the
' assembly runs through the installer tool.
Imports System.ServiceProcess

<System.ComponentModel.RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ADCServiceProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller()
        Me.ADCListener = New System.ServiceProcess.ServiceInstaller()
        '
        'ADCServiceProcessInstaller
        '
        Me.ADCServiceProcessInstaller.Password = Nothing
        Me.ADCServiceProcessInstaller.Username = Nothing
        '
        'ADCListener
        '
        Me.ADCListener.ServiceName = "ADCT Listener Service"
        Me.ADCListener.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ADCServiceProcessInstaller, Me.ADCListener})

    End Sub

    ''' <summary>
    ''' No Account is set, so it stays at the default of User, and with a Nothing username
    ''' installation asks for credentials.
    ''' </summary>
    Friend WithEvents ADCServiceProcessInstaller As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents ADCListener As System.ServiceProcess.ServiceInstaller

    Public Sub New()
        MyBase.New()
        'This call is required by the Component Designer.
        InitializeComponent()
        ' Must equal the name ListenerService gives itself.
        ADCListener.ServiceName = "ADCT Listener Service"
        ADCListener.Description = "Listens to the security event logs of subscribed hosts, defined in Active Directory Change Tracker (ADChangeTracker)."
    End Sub
End Class
