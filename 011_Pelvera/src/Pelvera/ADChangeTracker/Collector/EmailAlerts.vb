Imports System.Diagnostics.Eventing.Reader
Imports System.Text
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Channel
Imports Pelvera.ADChangeTracker.Utility.Equipments

Namespace Pelvera.ADChangeTracker.Collector
''' <summary>
''' Send's alerts to a recipient based on the configuration and stores it into database.
''' </summary>
Public Class EmailAlerts
    Implements IEmailAlertsForListener

    ''' <summary>
    ''' Name of the class.
    ''' </summary>
    Private Const ClassName As String = "Collector.EmailAlerts"

    ''' <summary>
    ''' Sent constant
    ''' </summary>
    Private Const Sent As String = "Sent"

    ''' <summary>
    ''' Failure constant
    ''' </summary>
    Private Const Failure As String = "Failure"

    ''' <summary>
    ''' Queued constant
    ''' </summary>
    Private Const Queued As String = "Queued"

    ''' <summary>
    ''' Special keyword
    ''' </summary>
    Private Const RecordNumber As String = "Record Number"

    ''' <summary>
    ''' Special keyword
    ''' </summary>
    Private Const AlertsFromEventlogListener As String = "Alerts from eventlog listener"

    ''' <summary>
    ''' Hostname that size of the object is mentained privately.
    ''' </summary>
    Private strHostName As String

    ''' <summary>
    ''' Domainname of the object is mentained privately.
    ''' </summary>
    Private strDomainName As String

    ''' <summary>
    ''' Connection string to the database
    ''' </summary>
    Private SqlConnection As SqlClient.SqlConnection

    ''' <summary>
    ''' Class to store the event specification.
    ''' </summary>
    Private _EventInfoSpecification As EventInfoSpecification

    ''' <summary>
    ''' Eventrecord corresponding to which the Eventrecord Detail object of the listener is set.
    ''' </summary>
    Private EventRecord As EventRecord

    ''' <summary>
    ''' Log path name of the event
    ''' </summary>
    Private Path As String

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="HostName">Hostname of the machine that raised the event.</param>
    ''' <param name="DomainName">Domainname of the machine that raised the event.</param>
    ''' <param name="SqlCon">Database connection from which the details need to be fetched/to be stored.</param>
    Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal SqlCon As SqlClient.SqlConnection)
        strHostName = HostName
        strDomainName = DomainName
        SqlConnection = SqlCon
    End Sub

    Public Property EventInfoSpecification() As EventInfoSpecification Implements IEmailAlertsForListener.EventInfoSpecification
        Get
            Return _EventInfoSpecification
        End Get
        Set(ByVal value As EventInfoSpecification)
            _EventInfoSpecification = value
        End Set
    End Property

    Public Property LogPathName() As String Implements IEmailAlertsForListener.LogPathName
        Get
            Return Path
        End Get
        Set(ByVal value As String)
            Path = value
        End Set
    End Property

    Public Property EventRecordDetail() As EventRecord Implements IEmailAlertsForListener.EventRecordDetail
        Get
            Return EventRecord
        End Get
        Set(ByVal value As EventRecord)
            EventRecord = value
        End Set
    End Property

    ''' <summary>
    ''' Store the alert details in the database.
    ''' </summary>
    Public Sub StoreAndTriggerAlertDetails() Implements IEmailAlertsForListener.StoreAndTriggerAlertDetails
        Try
            ' This is an empty string when the record is Nothing or cannot be formatted.
            Dim EventDescription As String = ConvertEventRecordToFriendlyMessage(EventRecord)
            Dim strBuilder As New Text.StringBuilder
            ' No column list is given, so the values must follow the table's column order: host,
            ' domain, event id, path, message, status, date.
            strBuilder.AppendFormat("INSERT INTO {0} VALUES ({1},{2},{3},{4},{5},{6},{7})", "ADCT_Listener_Alerts", _
                                    Utilities.Quotes(strHostName), Utilities.Quotes(strDomainName), Utilities.Quotes(EventRecord.Id), _
                                    Utilities.Quotes(Path), Utilities.Quotes(EventDescription), Utilities.Quotes(Queued), _
                                    Utilities.Quotes(Now))

            Database.ExecuteQuery(strBuilder.ToString, SqlConnection, "StoreAndTriggerAlertDetails")
            ' The insert must come first so the new alert is counted and can be mailed in this
            ' batch.
            CheckForThresholdLimitAndDispatchEmailMessage()
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "StoreAndTriggerAlertDetails", ex.Message, 0L, "")
        End Try
    End Sub

    ''<GenerateDocumentation>
    '''<Function>ConvertEventRecordToFriendlyMessage</Function>
    '''<Description>Converts the event record to text so that it can be send in mail.</Description>
    '''<Parameter Name="EventRecord">Event record that needs to be converted as string.</Parameter>
    '''<ReturnValue Type="String">Converted event.</ReturnValue>
    '''<Status>No Change Required.</Status>
    ''</GenerateDocumentation>
    Private Function ConvertEventRecordToFriendlyMessage(ByVal EventRecord As EventRecord) As String
        Dim Builder As StringBuilder = Nothing
        Try
            ' A missing record gives an empty description instead of an exception.
            If Not EventRecord Is Nothing Then
                Builder = New StringBuilder()
                With EventRecord
                    Builder.AppendFormat("Log Name:      {0}{1}", .LogName, Environment.NewLine)
                    Builder.AppendFormat("Source:        {0}{1}", .ProviderName, Environment.NewLine)
                    Builder.AppendFormat("Logged:          {0}{1}", .TimeCreated, Environment.NewLine)
                    Builder.AppendFormat("Event ID:      {0}{1}", .Id, Environment.NewLine)
                    Builder.AppendFormat("Task Category: {0}{1}", .TaskDisplayName, Environment.NewLine)
                    Builder.AppendFormat("Level:         {0}{1}", .LevelDisplayName, Environment.NewLine)
                    Builder.AppendFormat("Keywords:      {0}{1}", Common.DataUtilities.ConvertToCSV(.KeywordsDisplayNames, False), Environment.NewLine)
                    ' UserId can be Nothing for events without a user, so "N/A" is shown.
                    Builder.AppendFormat("User:          {0}{1}", If(Not .UserId Is Nothing, .UserId.ToString, "N/A"), Environment.NewLine)
                    Builder.AppendFormat("Opcode:        {0}{1}", .OpcodeDisplayName, Environment.NewLine)
                    Builder.AppendFormat("Computer:      {0}{1}", .MachineName, Environment.NewLine)
                    Builder.AppendFormat("Description:      {0}{1}{2}", Environment.NewLine, .FormatDescription(), Environment.NewLine)
                End With
                Return Builder.ToString
            End If
        Catch ex As Exception
            ' Any formatting error is logged and the caller gets an empty string.
            Utilities.WriteToLog(ClassName, "ConvertEventRecordToFriendlyMessage", ex.Message, 0L, "")
        End Try
        Return String.Empty
    End Function

    Private Sub CheckForThresholdLimitAndDispatchEmailMessage()
        Try
            ' Gets the filter condition
            Dim WhereStatement As String = "WHERE [{0}] ='{1}' AND [{2}] = '{3}' AND [{4}] = '{5}' AND [{6}] = '{7}'"
            ' EventInfoSpecification must be an EventInfoForAlerts, or the cast throws and the
            ' check is only logged. Single quotes are doubled so the names stay inside the SQL
            ' literals.
            Dim FilterCondition As String = String.Format(WhereStatement, "Host Name", If(strHostName, "").Replace("'", "''"), _
                                                          "Domain Name", If(strDomainName, "").Replace("'", "''"), _
                                                          "Event ID", CType(_EventInfoSpecification, EventInfoForAlerts).EventID, _
                                                          "Mail Alert Status", Queued)
            Dim SelectQuery As String = String.Format("SELECT COUNT(*) FROM [{0}] ", "ADCT_Listener_Alerts") & FilterCondition
            Dim RecordCount As Integer = Database.GetSingleValueFromTable(SelectQuery, SqlConnection, _
                                                                          "CheckForThresholdLimitAndDispatchEmailMessage")

            ' If record count is not greater than event record threshold limit then return from there.
            If RecordCount > 0 AndAlso RecordCount >= CType(_EventInfoSpecification, EventInfoForAlerts).AlertThreshold Then
                ' Sorts ascending order of capture date alone.
                Dim OrderByStatement As String = " ORDER BY [ReportGenerated Date] ASC"

                ' Fetches the queued records of this host, domain and event.
                Dim SelectQueryForDataTable As String = String.Format("SELECT * FROM [{0}] ", "ADCT_Listener_Alerts") & FilterCondition & OrderByStatement
                Dim Updator As New DataBaseUpdationUsingDatatable(SqlConnection, SelectQueryForDataTable)
                Dim Datatable As DataTable = Updator.GetDataTable("")

                ' Sends email message with the previous cached eventlog records (Temp)
                SendEventRecordMessagesThroughEmail(Datatable)
                ' Acknowledges the local record as sent in databases
                Updator.SendChangesToSQL("")
            End If
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, " CheckForThresholdLimitAndDispatchEmailMessage", ex.Message, 0L, "")
        End Try
    End Sub

    Private Sub SendEventRecordMessagesThroughEmail(ByRef Datatable As DataTable)
        Try
            Dim strBuilder As New StringBuilder
            ' Rows are taken in batches of AlertThreshold, oldest first, and one mail is sent per
            ' full batch. With a threshold of 3 and 7 queued rows, the record numbers run
            ' 1,2,3,1,2,3,1. Mails go out after rows 2 and 5, and row 6 stays Queued for a later
            ' round.
            For Count As Integer = 0 To Datatable.Rows.Count - 1
                ' AlertThreshold must be positive. Mod by zero throws, which is logged and sends
                ' nothing.
                Dim RecordNumberStartNumber As Integer = (Count + 1) Mod CType(_EventInfoSpecification, EventInfoForAlerts).AlertThreshold
                If RecordNumberStartNumber = 0 Then RecordNumberStartNumber = CType(_EventInfoSpecification, EventInfoForAlerts).AlertThreshold
                strBuilder.AppendFormat("{0} #{1}{2}", HTMLStyles.Bold(RecordNumber), HTMLStyles.Bold(RecordNumberStartNumber), Environment.NewLine)
                strBuilder.Append(HTMLStyles.HorizontalHTMLLine)
                strBuilder.Append(Datatable.Rows(Count)("Event Message"))
                strBuilder.Append(HTMLStyles.HorizontalHTMLLine)
                strBuilder.Append(Environment.NewLine)
                With CType(_EventInfoSpecification, EventInfoForAlerts)
                    If RecordNumberStartNumber = .AlertThreshold Then
                        Dim ErrorMessage As String = String.Empty
                        Dim MailResultStatus As String
                        ' The body holds exactly AlertThreshold records, each numbered from 1
                        ' within its mail.
                        If Utilities.SendEmailInNonInteractiveMode(.Sender, .Recipients, GetSubjectLine, strBuilder.ToString, _
                                      .SMTPServerName, ErrorMessage) Then
                            MailResultStatus = Sent
                        Else
                            ' The mail error text is kept with the status so the stored row shows
                            ' why sending failed.
                            MailResultStatus = IIf(String.IsNullOrEmpty(ErrorMessage), Failure, Failure & " - " & ErrorMessage)
                        End If
                        ' Sets mail status as success/failure
                        SetMailAlertStatus(MailResultStatus, Datatable, Count)
                        ' Clear the msg builder.
                        strBuilder.Clear()
                    End If
                End With
            Next
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "SendEventRecordMessagesThroughEmail", ex.Message, 0L, "")
        End Try
    End Sub

    Private Sub SetMailAlertStatus(ByVal MailResultStatus As String, ByRef Datatable As DataTable, ByVal Count As Integer)
        Try
            ' This is the index of the first row in the batch that ends at Count. With Count 5 and
            ' threshold 3, rows 3 to 5 get the status.
            Dim RecordsToUpdateCount As Integer = Count + 1 - CType(_EventInfoSpecification, EventInfoForAlerts).AlertThreshold
            For Cnt As Integer = RecordsToUpdateCount To Count
                With Datatable.Rows(Cnt)
                    .BeginEdit()
                    .Item("Mail Alert Status") = MailResultStatus
                    .EndEdit()
                End With
            Next
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "SetMailAlertStatus", ex.Message, 0L, "")
        End Try
    End Sub

    Private Function GetSubjectLine() As String
        With CType(_EventInfoSpecification, EventInfoForAlerts)
            If String.IsNullOrEmpty(.EventIDDescription) Then
                ' For host "srv01" and event 4720 with no description, this gives "ADCT Listener
                ' Service-SRV01-4720".
                Return String.Format("{0}-{1}-{2}", "ADCT Listener Service", _
                                     strHostName.ToUpper, .EventID)
            End If
            ' With description "User created", this gives "ADCT Listener Service-SRV01-4720(User
            ' created)".
            Return String.Format("{0}-{1}-{2}({3})", "ADCT Listener Service", _
                                 strHostName.ToUpper, .EventID, .EventIDDescription)
        End With
    End Function

End Class
End Namespace
