Namespace Channel
''' <summary>
''' Derived types turn their data into console message text returned by Interpret.
''' </summary>
Public MustInherit Class ObjectToMessageInterpreter : Implements IConsoleMessageInterpreter

#Region " Methods "

    ''' <summary>
    ''' Interprets data to a string
    ''' </summary>
    ''' <returns>String representing data</returns>
    Public MustOverride Function Interpret() As String Implements IConsoleMessageInterpreter.Interpret

#End Region

End Class
End Namespace
