' Where the domain controller name comes from; -1 means unknown.
Namespace Channel
Public Enum DomainControllerNameInputOptionEnum
    DCNameInputOptionUnknown = -1
    DCNameInputOptionSpecifiedDC = 0
    DCNameInputOptionSelectedDC = 1
End Enum
End Namespace
