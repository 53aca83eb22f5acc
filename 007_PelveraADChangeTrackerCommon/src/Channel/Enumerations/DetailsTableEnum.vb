Namespace Channel.Enumerations
''' <summary>
''' Only one member, numbered from 1, so zero matches nothing.
''' </summary>
Public Enum DetailsTableEnum
    ShowGeneralEventIDs = 1
End Enum
End Namespace
