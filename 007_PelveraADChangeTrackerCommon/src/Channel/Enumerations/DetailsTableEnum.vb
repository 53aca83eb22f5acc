Namespace Channel.Enumerations
''' <summary>
''' Numbered from 1, so zero matches nothing; the other names point at the one table.
''' </summary>
Public Enum DetailsTableEnum
    ShowGeneralEventIDs = 1
    AuditDisplay = ShowGeneralEventIDs
    SecurityDescription = ShowGeneralEventIDs
    MainDetailsTable = ShowGeneralEventIDs
    ConfigureAlerts = ShowGeneralEventIDs
End Enum
End Namespace
