' Service actions numbered 1 to 5, with short aliases that share each value.
Namespace Channel
Public Enum WindowServiceAction
    StartService = 1
    StopService = 2
    PauseService = 3
    ResumeService = 4
    RestartService = 5
    Start = StartService
    [Stop] = StopService
    Pause = PauseService
    [Resume] = ResumeService
    Restart = RestartService
End Enum
End Namespace
