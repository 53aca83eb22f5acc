' Keeps the table and source name strings for email alert settings together with their column
' names.
Imports ADChangeTracker
Namespace Global.ChangeTracker.Tables
Friend Class EmailAlertsSettingsConfig
#Region "PelveraDB constants"

    ' Table names
    Friend Const EmailAlertsSettingsTableName As String = "tblEmailAlertsSettings"

    ' Source names
    Friend Const EmailAlertsSettingsName As String = "EmailAlertsSettings"

#End Region

#Region "Column Names"
    ''' <summary>
    ''' Declares no members of its own, so its column names are exactly the inherited ones.
    ''' </summary>
    Friend Class EventIdSpecColumns
        Inherits Pelvera.ADChangeTracker.Common.Channel.EventIDSpecColumnNames

    End Class

#End Region

End Class
End Namespace
