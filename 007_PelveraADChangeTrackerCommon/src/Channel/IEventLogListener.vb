Namespace Channel
''' <summary>
''' Starting is a Sub with no result. Only stopping reports success as a Boolean.
''' </summary>
Public Interface IEventLogListener
    ''' <summary>
    ''' Executed to start retrieving event records from eventlog 
    ''' </summary>
    Sub StartListeningForEvents()

    ''' <summary>
    ''' Attempt to stop executing or retrieving event records from eventlog 
    ''' </summary>
    Function StopListeningEvents() As Boolean
End Interface
End Namespace
