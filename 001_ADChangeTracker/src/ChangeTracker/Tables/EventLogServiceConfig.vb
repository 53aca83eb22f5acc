' Keeps the event log service's table name and settings source name together with its column
' names.
Imports ADChangeTracker
Namespace Global.ChangeTracker.Tables
Friend Class EventLogServiceConfig

#Region "PelveraDB constants"

    ' Table names
    Friend Const EventLogServiceTableName As String = "tblEventLogService"

    ' Source names
    Friend Const EventLogServiceSettingsName As String = "EventLogServiceSettings"

#End Region

#Region "Column Names"

    ''' <summary>
    ''' Declares no members of its own, so its columns come entirely from the base class.
    ''' </summary>
    Friend Class EventLogHostInfoColumns
        Inherits Pelvera.ADChangeTracker.Common.Channel.EventLogHostInfoColumnNames

    End Class

#End Region

End Class
End Namespace
