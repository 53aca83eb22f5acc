''' <summary>What the clean-up wizard's options page chose and its process page carries out.</summary>
Public Class CleanupSettings
    Public Property CleanupScheduleTasks As Boolean
    Public Property CleanupStoredProfiles As Boolean
    Public Property CleanupWorkerFiles As Boolean
    Public Property UninstallProduct As Boolean
    Public Property DeleteSQLDB As Boolean
End Class
