' Hosts the listener as a Windows service. Main hands one ListenerService to the service control
' manager, the constructor builds the ListenerController, and the start and stop callbacks forward
' to it. Shutdown and custom commands are only logged before the base handling runs.
Imports System.ServiceProcess
Imports Pelvera.ADChangeTracker.Common

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ListenerService
    Inherits System.ServiceProcess.ServiceBase

#Region "VARIABLES"

    Private components As System.ComponentModel.IContainer
    Private objListenerController As ListenerController
    Private Const MODULE_NAME As String = "EventListenerService.ListenerService"
    ''' <summary>
    ''' Holds the worker thread started by OnStart; nothing waits on it when the service stops.
    ''' </summary>
    Private thrService As System.Threading.Thread

#End Region

#Region "SERVICE OPERATIONS"

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (Me.components IsNot Nothing) Then
                Me.components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    <MTAThread()> _
    Public Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New ListenerService()}
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        ServiceName = "ADC Listener Service"
    End Sub

    ''' <summary>
    ''' Starts listening on a worker thread, so the service control manager is answered at once.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' The controller is created in the constructor, so it is never Nothing here; failed
        ' prerequisites show up as start-up error details, not as a failed start.
        thrService = New System.Threading.Thread(AddressOf objListenerController.StartListening)
        thrService.Start()
    End Sub

    Protected Overrides Sub OnStop()
        Try
            If objListenerController IsNot Nothing Then
                ' The Boolean result is ignored; the stop is logged either way.
                objListenerController.StopListening()
                Utilities.WriteToLog(MODULE_NAME, "OnStop", "Stopped service")
            End If
        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "OnStop", ex.Message)
        End Try
    End Sub

    Protected Overrides Sub OnShutdown()
        Utilities.WriteToLog(MODULE_NAME, "OnShutdown", "Shutting down")
        MyBase.OnShutdown()
    End Sub

    Protected Overrides Sub OnCustomCommand(ByVal command As Integer)
        Utilities.WriteToLog(MODULE_NAME, "OnCustomCommand", "OnCustomCommand")
        MyBase.OnCustomCommand(command)
    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Replaces the name InitializeComponent set; it has to match the ServiceName the installer
        ' registers.
        Me.ServiceName = "ADCT Listener Service"
        objListenerController = New ListenerController()

    End Sub

#End Region

End Class
