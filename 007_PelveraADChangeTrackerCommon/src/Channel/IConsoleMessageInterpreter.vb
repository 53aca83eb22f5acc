Namespace Channel
''' <summary>
''' The outcome is returned as a String, not a success flag.
''' </summary>
Public Interface IConsoleMessageInterpreter
    ''' <summary>
    ''' Execute instruction from the console command entered
    ''' </summary>
    Function Interpret() As String
End Interface
End Namespace
