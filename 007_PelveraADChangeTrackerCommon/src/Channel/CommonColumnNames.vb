' Column header strings shared by data tables and SQL tables. They are grouped by inheritance, so
' each derived class also exposes its base constants; for example,
' EventLogAlertsColumnNames.HOST_NAME resolves to "Host Name" through PrimaryColumnNames.
Namespace Channel

    ''' <summary>
    ''' ListenerStatusInfo reads and writes the same Host Name and Domain Name text as literals, so
    ''' a change here must be matched there.
    ''' </summary>
    Public Class PrimaryColumnNames

        'Ideally should always appear as the first set of columns
        Public Const HOST_NAME As String = "Host Name"
        Public Const DOMAIN_NAME As String = "Domain Name"

    End Class
    Public Class EventLogColumnNames : Inherits PrimaryColumnNames

        Public Const EVENT_ID As String = "Event ID"
        Public Const LOG_PATH_NAME As String = "Log Path Name"
        Public Const REPORT_GENERATED_DATE As String = "ReportGenerated Date"

    End Class
    Public Class EventLogHostInfoColumnNames : Inherits PrimaryColumnNames

        ''' <summary>
        ''' Declared again here with the same text as EventLogColumnNames.LOG_PATH_NAME, because the
        ''' two classes share only PrimaryColumnNames.
        ''' </summary>
        Public Const LOG_PATH_NAME As String = "Log Path Name"
        Public Const STATUS As String = "Status"

    End Class
    Public Class EventLogAlertsColumnNames : Inherits EventLogColumnNames

        Public Const EVENT_MESSAGE As String = "Event Message"
        Public Const MAIL_ALERT_STATUS As String = "Mail Alert Status"
        Public Const RECORD_NUMBER As String = "Record Number"


    End Class
    ''' <summary>
    ''' Stands alone without PrimaryColumnNames, so it has no host or domain column.
    ''' </summary>
    Public Class EventIDSpecColumnNames

        Public Const EVENT_ID As String = "Event ID"
        Public Const MAIL_ALERT_CONFIGURED As String = "E-mail Alert Configured"
        Public Const IS_ENHANCE_TRACKING As String = "Is Enhance Tracking"
        Public Const IS_ALERT_CHANGES As String = "Is Alert Changes"
        Public Const SMTP_SERVER_NAME As String = "SMTP Server Name"
        Public Const SENDER As String = "Sender"
        Public Const RECIPIENTS As String = "Recipients"
        Public Const DESCRIPTION As String = "Description"
        Public Const ALERT_THRESHOLD As String = "Send Alerts for every __ events"

    End Class

End Namespace
