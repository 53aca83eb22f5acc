Namespace Channel
''' <summary>
''' Values start at 1. PerformAction and ExecuteCustomCommand match service operations, and the rest
''' match installation.
''' </summary>
Public Enum ConsoleMessageInterpreterSupportedMethods
    ''' <summary>
    ''' Afford to perform the listener which shall be for START,PAUSE,STOP,RESUME,RESTART
    ''' </summary>
    PerformAction = 1

    ''' <summary>
    ''' Necessary things are reserved to be performed on executing custom command
    ''' </summary>
    ExecuteCustomCommand = 2

    ''' <summary>
    ''' Afford to install listener 
    ''' </summary>
    Install = 3

    ''' <summary>
    ''' Afford to uninstall listener
    ''' </summary>
    UnInstall = 4

    ''' <summary>
    ''' Afford to repair listener
    ''' </summary>
    Repair = 5
    CustomCommand = ExecuteCustomCommand
    InstallService = Install
    UnInstallService = UnInstall
    RepairService = Repair
    Start = 6
    [Stop] = 7
    Shutdown = 8
End Enum
End Namespace
