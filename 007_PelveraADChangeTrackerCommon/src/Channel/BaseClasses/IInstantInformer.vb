Namespace Channel.BaseClasses
''' <summary>
''' Carries the same CustomActionDenoterArgs payload as the Action_Performed events in this library.
''' </summary>
Public Interface IInstantInformer

    ''' <summary>
    '''   Probably to be used to show activity information.
    ''' </summary>
    ''' <param name="Sender">Sender of this event</param>
    ''' <param name="Message">Information sent by the sender</param>
    Event Information_Rogered(Sender As Object, Message As CustomActionDenoterArgs)
End Interface
End Namespace
