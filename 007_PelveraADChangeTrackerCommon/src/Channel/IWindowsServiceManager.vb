Imports Pelvera.ADChangeTracker.Common.Channel.Operations

Namespace Channel
''' <summary>
''' PerformAction mirrors IWindowService.PerformAction, but ExecuteCustomCommand here returns an
''' Object instead of being a Sub.
''' </summary>
Public Interface IWindowsServiceManager
    ''' <summary>
    ''' Sync service status with sql table and reinitialize the listener handle
    ''' </summary>
    Sub SynchronizeService()

    ''' <summary>
    ''' Truncates the contents of the logs table based on the retain period customized by user
    ''' </summary>
    Sub TruncateLogsTable()

    ''' <summary>
    ''' Perform action such as START, STOP,PAUSE,RESUME,RESTART.
    ''' </summary>
    ''' <param name="Action">Necessary Action to be done with the listener</param>
    ''' <param name="IsWaitForAction">Whether to wait until the listener completes the above action</param>
    Function PerformAction(Action As WindowServiceAction, Optional ByVal IsWaitForAction As Boolean = False) As Boolean

    ''' <summary>
    ''' Execute customized commands given by the particular running Service application
    ''' </summary>
    Function ExecuteCustomCommand(Command As Integer) As Object

    ''' <summary>
    ''' Get listener's current status 
    ''' </summary>
    Function ServiceStatus() As String

    ''' <summary>
    ''' Returns a list, so one call can report several listener hosts.
    ''' </summary>
    Function GetHostStatus() As List(Of ListenerStatusInfo)

    ReadOnly Property Description As String

End Interface
End Namespace
