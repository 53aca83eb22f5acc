Imports System.Data.SqlClient
Imports System.Diagnostics.Eventing.Reader
Imports System.Threading
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Channel
Imports Pelvera.ADChangeTracker.Common.Channel.Operations
Imports Pelvera.ADChangeTracker.Common.Utilities
Imports Pelvera.ADChangeTracker.Utility

Namespace Pelvera.ADChangeTracker.Collector
''' <summary>
''' Security event logs of the domain controllers. As the listener (IEventLogListener), it watches
''' the Security log of every DC named in the domain settings (event 4662, when the domain reads
''' security event logs) and in the alert settings (their event IDs) through
''' Utility.EventLogListener, stores each event in ADCT_Listener_Logs and hands the alerting ones to
''' EmailAlerts. As the collector (CollectEventLogs), it moves the 4662 events stored for HostName
''' into the domain's ADCT_Logs table, where Audit matches them with the changes found.
''' </summary>
Public Class EventLogs
    Implements IEventLogListener
    Private Const strClassName As String = "Collector.EventLogs"
    ''' <summary>
    ''' The log name is passed to each listener's settings, to every status row and to EmailAlerts,
    ''' so all three refer to the same Security log.
    ''' </summary>
    Private Const LOG_PATH_NAME As String = "Security"

    Public Property DomainName As String
    ''' <summary>
    ''' CollectEventLogs migrates only the stored events of this host, and uses the name in its
    ''' progress message.
    ''' </summary>
    Public Property HostName As String
    Public Property UserName As String
    Public Property Password As String

    ''' <summary>
    ''' One watched host: its connection and the events listened for.
    ''' </summary>
    Private Class WatchedHost
        ''' <summary>
        ''' These are the credentials of the first settings entry that named this host; later
        ''' entries for the same host only add event IDs (see GetWatchedHost).
        ''' </summary>
        Public HostName, DomainName, UserName, Password As String
        ''' <summary>
        ''' Collects the 4662 spec from the domain settings and the alert specs from the alert
        ''' settings. An ID can appear more than once; alerting uses the first spec whose alert is
        ''' on.
        ''' </summary>
        Public EventIDs As New List(Of EventInfoSpecification)
        ''' <summary>
        ''' Set in StartListeningForEvents. StopListeningEvents joins the thread.
        ''' </summary>
        Public Listener As EventLogListener
        Public ListenerThread As Thread
    End Class

    ''' <summary>
    ''' Keyed by host name, ignoring case, so "DC1" and "dc1" share one entry and one listener. The
    ''' event handlers look up args.HostName here.
    ''' </summary>
    Private ReadOnly Hosts As New Dictionary(Of String, WatchedHost)(StringComparer.OrdinalIgnoreCase)

#Region "Collector"
    ''' <summary>
    ''' Opens its own connection and creates the target table if it is missing. It then moves the
    ''' stored rows only when the listener table exists. maxModificationDate and modCount are passed
    ''' straight through to the migration. Any exception is logged, and the connection is closed in
    ''' Finally.
    ''' </summary>
    Public Sub CollectEventLogs(ByVal eventHandler As OnCollectionChangeEventHandler, ByVal strTableName As String, ByVal reportGeneratedDate As DateTime, ByVal maxModificationDate As Date, ByVal modCount As Integer)
        Dim conn As SqlConnection = Nothing
        Try
            eventHandler("Collecting security event logs from " & Quotes(HostName.ToUpper) & "...", "")
            ' When the connection cannot be opened, nothing is done; Finally still runs with conn
            ' possibly Nothing.
            If Database.OpenSQLConnection(SQLDBName, conn, "CollectEventLogs", "") Then
                If Not Database.DoesTableExistsInDatabase(conn, strTableName) Then
                    ' Same layout as ADCT_Listener_Logs, whose rows are copied in by position.
                    Database.ExecuteQuery("CREATE TABLE [" & strTableName & "]([Host Name] nvarchar(255), [Domain Name] nvarchar(25), [ReportGenerated Date] DateTime, [Change made by] nvarchar(255), [Change made on] DateTime, [Object Type] nvarchar(255), [Object Path] nvarchar(max), [Property Name] nvarchar(255),[Source] nvarchar(255), [Category]  nvarchar(100), [Type]  nvarchar(50), [Event ID]  nvarchar(10), [User]  nvarchar(255), [Computer]  nvarchar(255), [Description]  nvarchar(max))", conn, "CollectEventLogs")
                End If
                ' The listener table exists only after the listener has stored something, so until
                ' then there is nothing to move.
                If Database.DoesTableExistsInDatabase(conn, "ADCT_Listener_Logs") Then
                    ListenerMissions.MigrateSecurityLogsToEventLogsTable(HostName, strTableName, conn, maxModificationDate, modCount, eventHandler)
                End If
            End If
        Catch ex As Exception
            WriteToLog(strClassName, "CollectEventLogs", ex.Message, 0, "")
        Finally
            Database.CloseSQLCOnnection(conn)
        End Try
    End Sub
#End Region

#Region "Listener"
    ''' <summary>
    ''' Works in order: it builds the host map from both settings files, publishes a default status
    ''' for each host, and only then creates and starts one listener per host. An exception stops
    ''' the loop, and hosts not reached by then are not started.
    ''' </summary>
    Public Sub StartListeningForEvents() Implements IEventLogListener.StartListeningForEvents
        Try
            Dim domains As List(Of ConnectionManagerDetails) = GetConnectionManagerDetailsFromXML()
            If domains IsNot Nothing Then
                ' Only domains with IsReadSecurityEventLogs add a spec; the others are watched
                ' only if an alert names their host.
                For Each domain As ConnectionManagerDetails In domains.Where(Function(d) d.IsReadSecurityEventLogs)
                    GetWatchedHost(domain.HostName, domain.DomainName, domain.UserName, domain.Password).EventIDs.Add(New EventInfoSpecification(True))
                Next
            End If
            Dim alerts As List(Of ListenerMissionSettings) = GetEmailAlertSettingsFromXML()
            If alerts IsNot Nothing Then
                For Each alert As ListenerMissionSettings In alerts
                    GetWatchedHost(alert.HostName, alert.DomainName, alert.UserName, alert.Password).EventIDs.AddRange(alert.EventIDInfo)
                Next
            End If

            ' Published before any listener starts, so every watched host has a status row before
            ' its first subscription message.
            ListenerStatusInfo.SetListenerStatusInfo(Hosts.Values.Select(Function(h) ListenerStatusInfo.GetMyActiveDirectoryDefaults(h.HostName, h.DomainName)).ToList())

            For Each host As WatchedHost In Hosts.Values
                ' An empty user name selects the host-only constructor; otherwise the host's
                ' domain and credentials are passed.
                host.Listener = If(String.IsNullOrEmpty(host.UserName), New EventLogListener(host.HostName), New EventLogListener(host.HostName, host.DomainName, host.UserName, host.Password))
                Dim settings As New EventLogSettings()
                settings.LogPathName = LOG_PATH_NAME
                settings.PathType = PathType.LogName
                settings.EventIDs = host.EventIDs
                ' Each host has its own bookmark file, named after the host, in the application
                ' settings folder.
                settings.BookmarkLocation = Product.ApplicationSettingsPath(host.HostName & ".bookmark")
                settings.IsWaitForHostIfNotReachable = True
                settings.RefreshInterval = 1
                host.Listener.EventLogSettings = settings
                ' Both handlers belong to this instance and find the host again through
                ' args.HostName in Hosts.
                AddHandler host.Listener.On_Event_Log_Record_Written, AddressOf OnEventLogRecordWritten
                AddHandler host.Listener.On_Subscription_Status, AddressOf OnSubscriptionStatus
                ' StartListening blocks until StopListening, so each host gets its own thread.
                host.ListenerThread = New Thread(AddressOf host.Listener.StartListening)
                ' A background thread does not keep the process alive if StopListeningEvents is
                ' never called.
                host.ListenerThread.IsBackground = True
                host.ListenerThread.Start()
            Next
        Catch ex As Exception
            WriteToLog(strClassName, "StartListeningForEvents", ex.Message, 0, "")
        End Try
    End Sub

    ''' <summary>
    ''' StopListening is called once on the EventLogListener type, not per host. Each thread then
    ''' gets up to 30 seconds. True is returned even if a thread is still running; False is returned
    ''' only when an exception was thrown.
    ''' </summary>
    Public Function StopListeningEvents() As Boolean Implements IEventLogListener.StopListeningEvents
        Try
            EventLogListener.StopListening()
            For Each host As WatchedHost In Hosts.Values
                If host.ListenerThread IsNot Nothing Then host.ListenerThread.Join(TimeSpan.FromSeconds(30))
            Next
            Return True
        Catch ex As Exception
            WriteToLog(strClassName, "StopListeningEvents", ex.Message, 0, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The first call for a host name creates the entry with the given credentials; later calls
    ''' return that entry unchanged and ignore their own credentials.
    ''' </summary>
    Private Function GetWatchedHost(ByVal strHostName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String) As WatchedHost
        Dim host As WatchedHost = Nothing
        If Not Hosts.TryGetValue(strHostName, host) Then
            host = New WatchedHost With {.HostName = strHostName, .DomainName = strDomainName, .UserName = strUserName, .Password = strPassword}
            Hosts.Add(strHostName, host)
        End If
        Return host
    End Function

    ''' <summary>
    ''' Status messages for a host name not in Hosts are dropped.
    ''' </summary>
    Private Sub OnSubscriptionStatus(ByVal sender As Object, ByVal e As EventArgs)
        Dim args As CustomSubscriptionStatusArgs = CType(e, CustomSubscriptionStatusArgs)
        Dim host As WatchedHost = Nothing
        If Hosts.TryGetValue(args.HostName, host) Then
            ListenerStatusInfo.SetListenerStatusInfo(New ListenerStatusInfo(args.HostName, host.DomainName, LOG_PATH_NAME, args.Message))
        End If
    End Sub

    ''' <summary>
    ''' Stores the event in ADCT_Listener_Logs; an event of 4662 gets one row per property it names,
    ''' with the object's path and class read from the directory. An event whose alert is on goes
    ''' to EmailAlerts.
    ''' </summary>
    Private Sub OnEventLogRecordWritten(ByVal sender As Object, ByVal e As EventArgs)
        ' Each event opens and closes its own connection; the same connection also serves
        ' EmailAlerts below.
        Dim conn As SqlConnection = Nothing
        Try
            Dim args As CustomEventLogWrittenArgs = CType(e, CustomEventLogWrittenArgs)
            Dim record As EventRecord = args.EventRecord
            ' An unknown host name throws KeyNotFoundException, which is caught and logged, so the
            ' event is not stored.
            Dim host As WatchedHost = Hosts(args.HostName)
            If Not Database.OpenSQLConnection(SQLDBName, conn, "OnEventLogRecordWritten", "") Then Exit Sub

            ' The event's property values as text, by position; the 4662 branch below reads them
            ' by index.
            Dim values As List(Of String) = record.Properties.Select(Function(p) Convert.ToString(p.Value)).ToList()
            ' The acting account is the event's subject, named in its data (at (1) and (2) only in 4662).
            Dim data As Dictionary(Of String, String) = XElement.Parse(record.ToXml()).Descendants().Where(Function(d) d.Name.LocalName = "Data").ToDictionary(Function(d) d.@Name, Function(d) d.Value)
            ' For example, SubjectDomainName "CORP" and SubjectUserName "admin" give "CORP\admin".
            ' Without a SubjectUserName the column is empty.
            Dim changeMadeBy As String = If(data.ContainsKey("SubjectUserName"), data("SubjectDomainName") & "\" & data("SubjectUserName"), "")
            Dim objectType As String = "", objectPath As String = ""
            Dim propertyNames As New List(Of String)
            With host
                ' At least 12 values are required because index 11 is read.
                If record.Id = 4662 AndAlso values.Count > 11 Then
                    ' %{guid} of the object's class, of the object, and the property GUIDs.
                    objectType = EventLogCollector.ConvertGUIDtoADObjectName.GUIDtoSchemaObjectName(values(5).Trim("%"c, "{"c, "}"c), .HostName, .UserName, .Password)
                    objectPath = mFunctions.ConvertGUIDtoADObjectName(values(6).Trim("%"c, "{"c, "}"c), .HostName, .UserName, .Password)
                    ' Splits on line breaks, tabs and spaces, keeps only the tokens that start
                    ' with "{", and drops the first. For example, "{a}\n\t{b}\n\t{c}" yields the
                    ' names for b and c.
                    For Each guid As String In values(11).Split({vbCrLf, vbLf, vbTab, " "}, StringSplitOptions.RemoveEmptyEntries).Where(Function(s) s.StartsWith("{")).Skip(1)
                        propertyNames.Add(EventLogCollector.ConvertGUIDtoADObjectName.GUIDtoSchemaObjectName(guid.Trim("{"c, "}"c), .HostName, .UserName, .Password))
                    Next
                End If
            End With
            ' A single empty property name makes sure every event, 4662 or not, writes at least
            ' one row.
            If propertyNames.Count = 0 Then propertyNames.Add("")

            For Each propertyName As String In propertyNames
                Using cmd As New SqlCommand("INSERT INTO [ADCT_Listener_Logs] VALUES (@Host, @Domain, @ReportDate, @By, @On, @ObjectType, @ObjectPath, @Property, @Source, @Category, @Type, @EventID, @User, @Computer, @Description)", conn)
                    cmd.Parameters.AddWithValue("@Host", args.HostName)
                    cmd.Parameters.AddWithValue("@Domain", host.DomainName)
                    ' The time of storing, not the report date of a collection run.
                    cmd.Parameters.AddWithValue("@ReportDate", Now)
                    cmd.Parameters.AddWithValue("@By", changeMadeBy)
                    ' TimeCreated is nullable; when it is missing, the time of storing is used.
                    cmd.Parameters.AddWithValue("@On", If(record.TimeCreated, Now))
                    cmd.Parameters.AddWithValue("@ObjectType", objectType)
                    cmd.Parameters.AddWithValue("@ObjectPath", objectPath)
                    cmd.Parameters.AddWithValue("@Property", If(propertyName, ""))
                    cmd.Parameters.AddWithValue("@Source", If(record.ProviderName, ""))
                    cmd.Parameters.AddWithValue("@Category", If(record.TaskDisplayName, ""))
                    cmd.Parameters.AddWithValue("@Type", DataUtilities.ConvertToCSV(record.KeywordsDisplayNames, False))
                    cmd.Parameters.AddWithValue("@EventID", record.Id.ToString())
                    ' "N/A" when the record carries no security identifier.
                    cmd.Parameters.AddWithValue("@User", If(record.UserId Is Nothing, "N/A", record.UserId.ToString()))
                    cmd.Parameters.AddWithValue("@Computer", If(record.MachineName, ""))
                    ' FormatDescription may return Nothing when the message cannot be formatted;
                    ' the empty string stands in for it.
                    cmd.Parameters.AddWithValue("@Description", If(record.FormatDescription(), ""))
                    cmd.ExecuteNonQuery()
                End Using
            Next

            ' Event IDs are compared as text. Only specs with IsAlertChanges set can raise an
            ' alert.
            Dim spec As EventInfoSpecification = host.EventIDs.FirstOrDefault(Function(s) s.IsAlertChanges AndAlso s.EventID = record.Id.ToString())
            If spec IsNot Nothing Then
                ' EmailAlerts gets the open connection, so it must run before Finally closes it.
                Dim alert As New EmailAlerts(args.HostName, host.DomainName, conn)
                alert.EventInfoSpecification = spec
                alert.EventRecordDetail = record
                alert.LogPathName = LOG_PATH_NAME
                alert.StoreAndTriggerAlertDetails()
            End If
        Catch ex As Exception
            WriteToLog(strClassName, "OnEventLogRecordWritten", ex.Message, 0, "")
        Finally
            Database.CloseSQLCOnnection(conn)
        End Try
    End Sub
#End Region
End Class
End Namespace
