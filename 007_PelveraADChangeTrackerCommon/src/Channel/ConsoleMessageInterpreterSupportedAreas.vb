Namespace Channel
''' <summary>
''' Values start at 1, so a zero default matches no member.
''' </summary>
Public Enum ConsoleMessageInterpreterSupportedAreas
    ''' <summary>
    ''' Afford to perform on various service operations like START,PAUSE,STOP,RESUME,RESTART
    ''' </summary>
    ServiceOperations = 1

    ServiceInstallations = 2
    Service = ServiceOperations
    WindowsService = ServiceOperations
    Product = ServiceInstallations
End Enum
End Namespace
