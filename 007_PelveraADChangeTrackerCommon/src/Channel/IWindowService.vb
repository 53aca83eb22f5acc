Imports System.ServiceProcess

Namespace Channel
''' <summary>
''' IsWaitForAction defaults to False, so callers must opt in to waiting. Windows accepts custom
''' service command codes only from 128 to 255.
''' </summary>
Public Interface IWindowService

    ''' <summary>
    ''' Attempt to perform actions like START,PAUSE,STOP,RESUME,RESTART the listener
    ''' </summary>
    ''' <param name="Action">Action necessary to do</param>
    ''' <returns>Success/Fail of the action and ensured by setting property IsAllowed.</returns>
    Function PerformAction(Action As WindowServiceAction, Optional ByVal IsWaitForAction As Boolean = False) As Boolean

    ''' <summary>
    ''' Check for the existance of this service at machine with the Name specified in ServiceName.
    ''' </summary>
    ''' <returns>Existance of the service</returns>
    Function IsExists() As Boolean

    ''' <summary>
    ''' Close the service
    ''' </summary>
    Sub Close()

    ''' <summary>
    ''' Execute the actions which shall be custom for that running Service application
    ''' </summary>
    ''' <param name="Command">Some special instruction based on the need of that service</param>
    Sub ExecuteCustomCommand(Command As Integer)

    ''' <summary>
    ''' Status uses the System.ServiceProcess enumeration, while
    ''' IWindowsServiceManager.ServiceStatus returns text.
    ''' </summary>
    ReadOnly Property Status() As ServiceControllerStatus
    ReadOnly Property Description As String

    ''' <summary>
    ''' Same signature as ICommandLinePerformer.Action_Performed, so one handler can serve both.
    ''' </summary>
    Event Action_Performed(ByVal Sender As Object, ByVal EventArgs As CustomActionDenoterArgs)

End Interface
End Namespace
