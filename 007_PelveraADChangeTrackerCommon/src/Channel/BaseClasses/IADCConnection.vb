' Interface for the host, domain, user name and password used to connect.
Namespace Channel.BaseClasses
Public Interface IADCConnection
    Property HostName() As System.String
    Property DomainName() As System.String
    Property UserName() As System.String
    Property Password() As System.String
End Interface
End Namespace
