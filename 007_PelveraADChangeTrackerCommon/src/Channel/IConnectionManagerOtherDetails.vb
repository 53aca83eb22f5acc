Namespace Channel
Public Interface IConnectionManagerOtherDetails
    ''' <summary>
    ''' Contains the change tracking scope with flow information of Domain,DC,OUs,Containers
    ''' </summary>
    Property TrackingScope As String

    ''' <summary>
    ''' Creation date of the connectionmanager
    ''' </summary>
    Property CreatedDate As Date

    ''' <summary>
    ''' Modified date of the connectionmanager
    ''' </summary>
    Property ModifiedDate As Date

    ''' <summary>
    ''' These flags have no summary. A Boolean left unset in an implementation reads as False.
    ''' </summary>
    Property IsGPOTracking As Boolean
    Property IsCredentialStored As Boolean
    Property IsReadSecurityEventLogs As Boolean
End Interface
End Namespace
