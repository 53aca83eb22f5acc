Namespace Channel.BaseClasses
''' <summary>
''' The property may also hold DCNameInputOptionUnknown, which is -1.
''' </summary>
Public Interface IDCInputOption
    ''' <summary>
    ''' Set the DC input option whether to get from selected dc or user specified
    ''' </summary>
    Property DCInputOption() As DomainControllerNameInputOptionEnum
End Interface
End Namespace
