' Keeps the table and source name strings for the email alerts summary together with its column
' names.
Imports ADChangeTracker
Namespace Global.ChangeTracker.Tables
Friend Class EmailAlertsSummaryConfig

#Region "PelveraDB constants"

    ' Table names
    Friend Const EmailAlertsSummaryTableName As String = "tblEmailAlertsSummary"

    ' Source names
    Friend Const EmailAlertsSummaryName As String = "EmailAlertsSummary"

#End Region

#Region "Column Names"

    ''' <summary>
    ''' Inherits the event ID spec column names and adds the three names below.
    ''' </summary>
    Friend Class EmailAlertsSummaryColumns
        Inherits Pelvera.ADChangeTracker.Common.Channel.EventIDSpecColumnNames

        ''' <summary>
        ''' Each added value contains spaces and is used as written.
        ''' </summary>
        Friend Const DomainControllerNameColumn As String = "Domain Controller Name"
        Friend Const DomainNameColumn As String = "Domain Name"
        Friend Const UserNameColumn As String = "User Name"

    End Class

#End Region


End Class
End Namespace
