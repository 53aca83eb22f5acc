Namespace Channel
Public Interface ICommandLinePerformer
    ''' <summary>
    ''' Execute Listener action (START, PAUSE, STOP, RESUME, RESTART)
    ''' </summary>
    Function PerformAction() As Boolean

    ''' <summary>
    ''' Same signature as IWindowService.Action_Performed, but declared as a separate event.
    ''' </summary>
    Event Action_Performed(ByVal Sender As Object, ByVal EventArgs As CustomActionDenoterArgs)


End Interface
End Namespace
