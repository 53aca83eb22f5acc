Namespace Dialogs
''' <summary>
''' Denotes validate,verification and refresh credential type call
''' </summary>
Public Enum CredentialsOverriderType
    ''' <summary>
    ''' Override creds with updated values
    ''' </summary>
    Override = 1
    ''' <summary>
    ''' Please keep old values as it is.Dont touch now.
    ''' </summary>
    KeepOld = 2
    ''' <summary>
    ''' Cancel the operation
    ''' </summary>
    Cancel = 3
End Enum
End Namespace
