' Whether copied settings stay as they are, are copied or are moved.
Namespace Dialogs
Public Enum SettingsCopierConfirmationType
    LeaveAsIs = 0
    CopySettings = 1
    MoveSettings = 2
End Enum
End Namespace
