' Runs one audit pass for a domain and manages the listener Windows service. Collect first takes a
' directory snapshot. It compares that snapshot with the stored one into the domain's CH table and
' can stamp each change with who made it and when, taken from collected security event logs. It
' then merges the new snapshot into the Latest table, archives change and log rows into history
' tables and records a report date; the group policy pass follows the same pattern, using backups
' on disk. Steps share no object state: they pass data through per-domain SQL tables named
' "<domain>-<suffix>", the USN settings XML and the GPO backup folder, so they must run in the
' order Collect uses. The remaining members start or stop event listening and send service and
' installer actions through an external evaluator process, whose exit code decides success.
Imports System.ServiceProcess
Imports System.Data.SqlClient

Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Utility
Imports Pelvera.ADChangeTracker.Common.Channel
Imports Pelvera.ADChangeTracker.Common.Utilities
Imports Pelvera.ADChangeTracker.Common.Channel.BaseClasses
Imports Pelvera.ADChangeTracker.Common.Channel.Operations
Imports Pelvera.ADChangeTracker.Collector
Imports Pelvera.ADChangeTracker.Utility.Equipments

Namespace Pelvera.ADChangeTracker.Manager
''' <summary>
''' Callers must fill the connection properties before Collect, because each step copies them into
''' its own new worker object (ADSnapshot, Compare, EventLogs, GroupPolicy) at the moment it runs.
''' </summary>
Public Class Audit
    Inherits ADCConnection
    Implements IEventLogListener, IWindowsServiceManager

    ''' <summary>
    ''' Source tag passed to every WriteToLog call here, so log lines can be traced back to this
    ''' class.
    ''' </summary>
    Private Const MODULE_NAME As String = "Manager.Audit"

#Region "EnumClassify - AttributesOfLengthX"
    ''' <summary>
    ''' The ordinal values are not the widths. processColumn1 maps each member to a width by looking
    ''' up its attribute list, and AttributeOfLengthUnknown has no Case in
    ''' GetAttributesHavingMaxLength, so it yields an empty list.
    ''' </summary>
    Private Enum AttributesOfLength
        AttributeOfLengthUnknown = -1
        AttributeOfLength7 = 1
        AttributeOfLength16 = 2
        AttributeOfLength40 = 3
        AttributeOfLength65 = 4
        AttributeOfLength128 = 5
        AttributeOfLength256 = 6
        AttributeOfLength1024 = 7
        AttributeOfLength1123 = 8
        AttributeOfLength2048 = 9
    End Enum
#End Region

#Region "GlobalVariables"

    ''' <summary>
    ''' Prefix of every per-domain table name and of the GPO backup subfolder, and half of the key
    ''' looked up in the USN settings XML. The history tables created here declare their Domain Name
    ''' columns as nvarchar(25).
    ''' </summary>
    Private _DomainName As String
    Public Property DomainName() As String
        Get
            Return _DomainName
        End Get
        Set(ByVal value As String)
            _DomainName = value
        End Set
    End Property

    ''' <summary>
    ''' Paired with DomainName as the key of the stored highest USN, and written into every history
    ''' row.
    ''' </summary>
    Private _HostName As String
    Public Property HostName() As String
        Get
            Return _HostName
        End Get
        Set(ByVal value As String)
            _HostName = value
        End Set
    End Property


    ''' <summary>
    ''' Copied into each collector object (ADSnapshot, Compare, EventLogs, GroupPolicy) just before
    ''' that collector is used.
    ''' </summary>
    Private _UserName As String
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    ''' <summary>
    ''' Copied along with UserName into each collector.
    ''' </summary>
    Private _Password As String
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    ''' <summary>
    ''' Passed unchanged only to ADSnapshot; the compare, event log and GPO steps do not receive it.
    ''' </summary>
    Private _AuditingScope As String()
    Public Property AuditingScope() As String()
        Get
            Return _AuditingScope
        End Get
        Set(ByVal value As String())
            _AuditingScope = value
        End Set
    End Property

    ''' <summary>
    ''' Passed unchanged only to ADSnapshot, together with AuditingScope.
    ''' </summary>
    Private _IncludeSubContainers As Boolean()
    Public Property IncludeSubContainers() As Boolean()
        Get
            Return _IncludeSubContainers
        End Get
        Set(ByVal value As Boolean())
            _IncludeSubContainers = value
        End Set
    End Property

    ''' <summary>
    ''' When True, Collect runs the GPO pass after the directory pass; when False, Collect empties
    ''' the Logs and GPOCH tables instead.
    ''' </summary>
    Private _IncludeGPOAuditing As Boolean
    Public Property IncludeGPOAuditing() As Boolean
        Get
            Return _IncludeGPOAuditing
        End Get
        Set(ByVal value As Boolean)
            _IncludeGPOAuditing = value
        End Set
    End Property

    ''' <summary>
    ''' Controls whether the security event logs are collected and merged into the change tables, in
    ''' both the directory pass and the GPO pass.
    ''' </summary>
    Private _CollectEventLog As Boolean
    Public Property CollectEventLog() As Boolean
        Get
            Return _CollectEventLog
        End Get
        Set(ByVal value As Boolean)
            _CollectEventLog = value
        End Set
    End Property

    ''' <summary>
    ''' Shared input for the processColumn predicate, since List.Exists and ForEach pass only the
    ''' item. Callers must set it immediately before each Exists call.
    ''' </summary>
    Dim CurrentProcessingPropertyNAme As String = ""
    ''' <summary>
    ''' Column definitions for the ALTER TABLE in MoveModifiedObjectsToMainTable.
    ''' CollectDistinctPropertyNames rebuilds it on every call.
    ''' </summary>
    Dim strNewColumnProperty As System.Text.StringBuilder
    ''' <summary>
    ''' Set by StartListeningForEvents; stays Nothing until then, which makes StopListeningEvents
    ''' return False.
    ''' </summary>
    Dim EventLogsListener As IEventLogListener = Nothing
#End Region

#Region "TakeADSnapShot"
    ''' <summary>
    ''' Entry point for one audit run: the directory snapshot and compare always run first, then the
    ''' optional GPO pass. Failures are logged, never raised to the caller.
    ''' </summary>
    Public Sub Collect(ByVal eventHandler As OnCollectionChangeEventHandler)


        Try

            ' Read once, so the directory pass, the GPO pass and the history row all carry the
            ' same report date.
            Dim ScanDate As Date = Now

            TakeADSnapShot_2(eventHandler, ScanDate)

            ' The Logs table filled during the directory pass is left in place for the GPO pass,
            ' which reuses it and empties it at the end.
            If (_IncludeGPOAuditing) Then
                TakeGPOSnapShot(eventHandler, ScanDate)
            Else
                ' Without a GPO pass nothing else empties Logs or GPOCH, so they are cleared here;
                ' otherwise the next run would start with this run's log rows still present.
                Dim srcConnection As System.Data.SqlClient.SqlConnection = Nothing

                Dim strDBName As String = Utilities.SQLDBName
                Dim strCallerName As String = ""
                Dim status As String = ""

                If (Pelvera.ADChangeTracker.Common.Database.OpenSQLConnection(strDBName, srcConnection, strCallerName, status)) Then

                    ' CheckandClearTableContens skips tables that do not exist, so a first run
                    ' with no GPO tables causes no error.
                    CheckandClearTableContens(srcConnection, GetTableName(_DomainName, "ADCT_Logs")) 'Empty ADCT_Logs Table

                    CheckandClearTableContens(srcConnection, GetTableName(_DomainName, "ADCT_GPOCH")) 'Empty ADCT_GPOCH Table

                    Pelvera.ADChangeTracker.Common.Database.CloseSQLCOnnection(srcConnection)

                End If

            End If

        Catch ex As Exception
            ' Only the message is logged. A failure in the directory pass stops the GPO pass,
            ' because both run in this one Try block.
            WriteToLog(MODULE_NAME, "Collect", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the stored highest USN for this domain and host in USNSettings.xml. Returns True
    ''' only when at least one row matches both names, and if several match, the last row read wins.
    ''' Highestusnvalue is left as the caller set it when the file is missing, has no rows or has no
    ''' match.
    ''' </summary>
    Private Function GetPreviouslySearchedHighestUSNNumber(ByVal sDomainName As String, ByVal hostname As String, ByRef Highestusnvalue As Long) As Boolean

        Dim ret As Boolean = False

        Dim ds As New DataSet
        Dim dt As New DataTable("tblUSNSettings")
        Dim dr As DataRow = Nothing
        Dim drCol As DataRow() = Nothing

        Try
            Dim xmlFilePath As String = Product.ApplicationSettingsPath("USNSettings.xml")

            ' Gives dt the expected columns. When the file exists, dt is replaced by the table
            ' read from XML, so this header is only what gets disposed when there is no file.
            SetReportHeader("Highest USN Settings", dt)

            If (IO.File.Exists(xmlFilePath)) Then

                ds.ReadXml(xmlFilePath)

                ' ds.Tables returns Nothing when the XML has no table of that name, and the next
                ' check covers that case.
                dt = ds.Tables("tblUSNSettings")

                If (Not dt Is Nothing AndAlso dt.Rows.Count > 0) Then

                    ' Both names go through Utilities.Quotes so that they are compared as string
                    ' literals inside the DataTable filter expression.
                    drCol = dt.Select("[Domain Name]=" & Utilities.Quotes(sDomainName) & " AND [Host Name]=" & Utilities.Quotes(hostname))

                    If (Not drCol Is Nothing AndAlso drCol.Length > 0) Then

                        For Each dr In drCol

                            ' CLng throws on a value that is empty or not numeric; the Catch then
                            ' logs it and returns False, so the run takes a full snapshot.
                            Highestusnvalue = CLng(dr("Highest USN Value"))

                            ret = True

                        Next

                    End If

                End If

            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "GetPreviouslySearchedHighestUSNNumber", ex.Message)
            ret = False
        Finally
            ' The result is assigned in Finally, so the exception path also returns the False set
            ' in the Catch.
            GetPreviouslySearchedHighestUSNNumber = ret

            If (Not dt Is Nothing) Then
                dt.Dispose()
                ds.Dispose()
            End If

            dr = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Returns True when the database already exists or was just created. It returns False, with a
    ''' log entry, when creation fails, and also on an exception, because the function then ends
    ''' without a Return and keeps its default False.
    ''' </summary>
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        Try
            If (Database.DoesDatabaseExist(strDBName)) Then
                Return True
            Else

                If (Database.CreateDatabase(strDBName)) Then
                    Return True
                Else
                    WriteToLog(MODULE_NAME, "CheckDB", "Error occured while creating SQL DB")
                    Return False '' error 
                End If

            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "CheckDB", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Builds a per-domain table name, for example ("corp", "X") gives "corp-X". The hyphen is why
    ''' every query wraps these names in square brackets.
    ''' </summary>
    Private Function GetTableName(ByVal domainName As String, ByVal suffixText As String) As String
        Return domainName & "-" & suffixText
    End Function

    ''' <summary>
    ''' Chooses between a full snapshot and an incremental one. It is incremental only when a
    ''' positive highest USN is stored for this domain and host and the Latest table already exists.
    ''' An incremental run collects changed objects into LatestRef, compares them against Latest
    ''' into CH, can add event log authorship, merges LatestRef into Latest and archives CH and the
    ''' logs. A full run only fills Latest. Either way, a history row is written when CH has data.
    ''' </summary>
    Private Sub TakeADSnapShot_2(ByVal eventHandler As OnCollectionChangeEventHandler, ByVal reportGeneratedDate As DateTime)

        Dim ADSnapShotInstance As ADSnapshot = Nothing


        Try

            Dim HighestusnKnownToADCT As Boolean = False
            Dim srcConnection As System.Data.SqlClient.SqlConnection = Nothing

            ' The default target is Latest, used for a full snapshot. It changes to LatestRef only
            ' when the incremental conditions below hold.
            Dim strTableName As String = GetTableName(_DomainName, "ADCT_Latest")
            Dim Highestusnvalue As Long = -1

            '' Get the highest usn value associated with host maintained in 'USNSettings.xml'

            If (GetPreviouslySearchedHighestUSNNumber(_DomainName, _HostName, Highestusnvalue)) Then '' HighestUSN known earlier (ie value stored in the XML is greater than 0)
                ' A stored value of 0 or below is treated the same as no stored value, so the run
                ' takes a full snapshot.
                If (Highestusnvalue > 0) Then
                    Dim strDBName As String = Utilities.SQLDBName
                    Dim strCallerName As String = "TakeADSnapshot"
                    Dim status As String = ""

                    If (Pelvera.ADChangeTracker.Common.Database.OpenSQLConnection(strDBName, srcConnection, strCallerName, status)) Then
                        ' If Latest is missing (for example, it was dropped), there is nothing to
                        ' compare with, so the known USN is ignored and Latest is rebuilt from
                        ' scratch.
                        If (Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(srcConnection, GetTableName(_DomainName, "ADCT_Latest"))) Then
                            HighestusnKnownToADCT = True
                            strTableName = GetTableName(_DomainName, "ADCT_LatestRef")
                        End If

                        Pelvera.ADChangeTracker.Common.Database.CloseSQLCOnnection(srcConnection)
                    End If
                End If
            End If

            ADSnapShotInstance = New ADSnapshot()

            With ADSnapShotInstance
                .UserName = _UserName
                .Password = _Password
                .DomainName = _DomainName
                .HostName = _HostName
                .AuditingScope = _AuditingScope
                .IncludeSubContainers = _IncludeSubContainers
            End With

            ' On this path ADSnapshot receives the stored USN and writes into LatestRef; the
            ' compare below depends on both tables existing.
            If (HighestusnKnownToADCT) Then '' HighestUSN known earlier (ie value stored in the XML is greater than 0)

                ADSnapShotInstance.CollectADSnapShot(eventHandler, Highestusnvalue, strTableName)
                ADSnapShotInstance = Nothing

                Dim strDBName As String = Utilities.SQLDBName
                Dim strCallerName As String = ""
                Dim status As String = ""

                If (Pelvera.ADChangeTracker.Common.Database.OpenSQLConnection(strDBName, srcConnection, strCallerName, status)) Then

                    ' CH is emptied before the compare so that it holds only this run's changes;
                    ' the history archive and UpdateHistoryTable both read it afterwards.
                    CheckandClearTableContens(srcConnection, GetTableName(_DomainName, "ADCT_CH")) 'Empty CH Table

                    ' Every later step needs LatestRef. If the collector created no LatestRef
                    ' table, nothing is compared, merged or archived, and LatestRef-based cleanup
                    ' does not run.
                    If (Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(srcConnection, strTableName)) Then

                        CompareADSnapshots(eventHandler, reportGeneratedDate)

                        If (_CollectEventLog) Then

                            Dim maxModDate As DateTime
                            Dim modDataCount As Integer

                            ' When LatestRef has rows with a whenchanged value, log collection
                            ' receives the newest change time and the number of changed objects.
                            ' Otherwise the optional defaults (midnight of the default date and 0)
                            ' are passed.
                            If GetMaxAndMinModifiedDateTime(maxModDate, modDataCount) Then
                                CollectSecurityEventLogs(eventHandler, reportGeneratedDate, maxModDate, modDataCount)
                            Else
                                CollectSecurityEventLogs(eventHandler, reportGeneratedDate)
                            End If

                            ' False selects non-GPO log rows and matches them to CH rows by path,
                            ' and also by property for modified objects.
                            SynchronizeAuditingReportWithEventLogs(GetTableName(_DomainName, "ADCT_CH"), GetTableName(_DomainName, "ADCT_Logs"), srcConnection, False)
                        End If

                        ' The merge must come after the compare and the sync, because it
                        ' overwrites Latest with the LatestRef rows the compare needs to see as
                        ' different.
                        MoveModifiedObjectsToMainTable(GetTableName(_DomainName, "ADCT_Latest"), GetTableName(_DomainName, "ADCT_LatestRef"), srcConnection)

                        ' Empties LatestRef and appends CH and the Logs rows to the history
                        ' tables. It does not empty Logs itself, so the GPO pass can still read
                        ' the logs.
                        ClearTempTableContentsForAD(srcConnection)

                    End If

                    Pelvera.ADChangeTracker.Common.Database.CloseSQLCOnnection(srcConnection)

                End If

            Else '' HighestUSN not known earlier

                ' -1 tells the collector there is no known USN; the rows go to Latest and no
                ' compare or history archive happens on this path.
                ADSnapShotInstance.CollectADSnapShot(eventHandler, -1, strTableName)
                ADSnapShotInstance = Nothing

            End If

            ' HasData opens its own connection by database name, so this check works even though
            ' srcConnection is already closed.
            If (Pelvera.ADChangeTracker.Common.Database.HasData(Utilities.SQLDBName, GetTableName(_DomainName, "ADCT_CH"))) Then
                UpdateHistoryTable(reportGeneratedDate)
            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "TakeADSnapshot", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the newest whenchanged value and the row count from LatestRef for the event log
    ''' window. Returns False when LatestRef has no rows, all its whenchanged values are null, the
    ''' connection fails or a query throws. In the exception case the function ends without a Return
    ''' and keeps its default False.
    ''' </summary>
    Private Function GetMaxAndMinModifiedDateTime(ByRef maxModDate As DateTime, ByRef modCount As Integer) As Boolean

        Dim srcConnection As System.Data.SqlClient.SqlConnection = Nothing

        Try

            Dim LatestRef As String

            ' Built by hand, but it equals GetTableName(_DomainName, "ADCT_LatestRef").
            LatestRef = _DomainName & "-ADCT_LatestRef"

            If (Pelvera.ADChangeTracker.Common.Database.HasData(Utilities.SQLDBName, LatestRef)) Then

                Dim strDBName As String = Utilities.SQLDBName
                Dim strCallerName As String = "GetMaxAndMinModifiedData"
                Dim status As String = ""

                If (Pelvera.ADChangeTracker.Common.Database.OpenSQLConnection(strDBName, srcConnection, strCallerName, status)) Then

                    Dim QueryMaxDate As String = "Select MAX([whenchanged]) FROM [" & LatestRef & "]"
                    Dim QueryModCount As String = "Select COUNT(*) FROM [" & LatestRef & "]"

                    Dim objMaxDate As Object = Pelvera.ADChangeTracker.Common.Database.GetSingleValueFromTable(QueryMaxDate, srcConnection, "GetMaxMinModifiedDateTimeWithADChangesCount")

                    ' MAX returns SQL NULL, which arrives as DBNull, when every whenchanged value
                    ' is null, even though HasData found rows.
                    If (Not DBNull.Value.Equals(objMaxDate)) Then
                        ' CDate yields a DateTime of unspecified kind, and ToLocalTime treats that
                        ' as UTC. For example, a stored 10:00 becomes 12:00 on a UTC+2 machine.
                        maxModDate = CDate(objMaxDate).ToLocalTime()
                        ' The count covers every LatestRef row, whether or not its whenchanged
                        ' value is null.
                        modCount = CInt(Pelvera.ADChangeTracker.Common.Database.GetSingleValueFromTable(QueryModCount, srcConnection, "GetMaxMinModifiedDateTimeWithADChangesCount"))
                        Return True
                    Else
                        Return False
                    End If

                End If

            End If

            ' Reached when LatestRef is empty or the connection could not be opened.
            Return False

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "GetMaxAndMinModifiedDateTime", ex.Message)
        Finally
            ' Runs on every path, including the early Returns inside the Try.
            Pelvera.ADChangeTracker.Common.Database.CloseSQLCOnnection(srcConnection)
        End Try

    End Function

#End Region


#Region "Compare ADSnapShot"

    ''' <summary>
    ''' Sets up a Compare worker with the connection settings and asks it to diff Latest (previous
    ''' state) against LatestRef (changed objects) into CH, stamping rows with reportGeneratedDate.
    ''' CH was already emptied by the caller.
    ''' </summary>
    Private Sub CompareADSnapshots(ByVal eventHandler As OnCollectionChangeEventHandler, ByRef reportGeneratedDate As DateTime)

        Try

            Dim strLatestTable As String = GetTableName(_DomainName, "ADCT_Latest")
            Dim strLatestRefTable As String = GetTableName(_DomainName, "ADCT_LatestRef")
            Dim strTargetTable As String = GetTableName(_DomainName, "ADCT_CH")

            Dim ADChanges As Compare = New Compare()

            With ADChanges
                .UserName = _UserName
                .Password = _Password
                .DomainName = _DomainName
                .HostName = _HostName
            End With

            ADChanges.CompareSnapshots(eventHandler, strLatestTable, strLatestRefTable, strTargetTable, reportGeneratedDate)


            ADChanges = Nothing

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "CompareADSnapshots", ex.Message)
        End Try

    End Sub

#End Region

#Region "SecurityEventLogs"

    ''' <summary>
    ''' Fills the domain's Logs table through an EventLogs worker. The default maxModificationDate
    ''' and modCount are what the calls without a window pass; how EventLogs uses them is decided
    ''' inside that class.
    ''' </summary>
    Private Sub CollectSecurityEventLogs(ByVal eventHandler As OnCollectionChangeEventHandler, ByRef reportGeneratedDate As DateTime, Optional ByVal maxModificationDate As Date = #12:00:00 AM#, Optional modCount As Integer = 0)

        Try

            Dim eventLogsInstance As EventLogs = New EventLogs()

            With eventLogsInstance
                .UserName = _UserName
                .Password = _Password
                .DomainName = _DomainName
                .HostName = _HostName
            End With

            eventLogsInstance.CollectEventLogs(eventHandler, GetTableName(_DomainName, "ADCT_Logs"), reportGeneratedDate, maxModificationDate, modCount)

            eventLogsInstance = Nothing

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "CollectSecurityEventLogs", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Merges LatestRef into Latest. It deletes from Latest every object whose objectguid appears
    ''' in LatestRef, widens Latest with any LatestRef columns it lacks, then bulk-copies every
    ''' LatestRef row into Latest. Despite their names, dtCurLatestRef holds the schema of Latest
    ''' and dtCurLatest holds the rows of LatestRef.
    ''' </summary>
    Private Sub MoveModifiedObjectsToMainTable(ByVal strLatestTable As String, ByVal strLatestRefTable As String, ByRef srcConnection As System.Data.SqlClient.SqlConnection)

        Dim dtCurLatestRef As DataTable
        Dim curRow As DataRow
        Dim dr As DataRow
        Dim dtCurLatest As DataTable

        Try


            Dim count As Integer
            ' Removes the old copy of each changed object first, so after the insert below each
            ' objectguid appears once with its new values.
            Dim strQuery As String = "DELETE FROM [" & strLatestTable & "] " & _
                " WHERE EXISTS (SELECT * FROM [" & strLatestRefTable & "] T2 WHERE T2.[objectguid]=[" & strLatestTable & "].[objectguid])"

            Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "MoveModifiedObjectsToMainTable")

            Dim NewColumns As List(Of String) = Nothing
            Dim LatestColumns As List(Of String) = Pelvera.ADChangeTracker.Common.Database.GetAllColumnsNamesFromTable(srcConnection, strLatestTable)

            ' Compares column names case-insensitively, so a column differing from an existing one
            ' only by case is not added again.
            FindNewColumnNames(LatestColumns, strLatestRefTable, srcConnection, NewColumns)

            CollectDistinctPropertyNames(NewColumns)

            ' strNewColumnProperty holds a list such as "[mail] nvarchar(65), [foo]
            ' nvarchar(max)", so a single ALTER TABLE adds all the missing columns at once.
            If (NewColumns IsNot Nothing AndAlso NewColumns.Count > 0) Then
                Dim query As String = "ALTER TABLE [" & strLatestTable & "] ADD " & strNewColumnProperty.ToString & ""

                Pelvera.ADChangeTracker.Common.Database.ExecuteQuery((query.ToString), srcConnection, "MoveModifiedObjectsToMainTable")

            End If

            ' The WHERE 1=2 filter returns no rows but gives an empty table with Latest's columns,
            ' read after the ALTER so that the new columns are included. SqlBulkCopy maps by
            ' column position, so this table must match Latest's layout.
            dtCurLatestRef = Pelvera.ADChangeTracker.Common.Database.OpenDataTableWithQuery("SELECT * FROM [" & strLatestTable & "] WHERE 1=2", srcConnection, "MoveModifiedObjectsToMainTable")

            If Not dtCurLatestRef Is Nothing Then

                dtCurLatest = Pelvera.ADChangeTracker.Common.Database.OpenDataTableWithQuery("SELECT * FROM [" & strLatestRefTable & "]", srcConnection, "MoveModifiedObjectsToMainTable")


                If (Not dtCurLatest Is Nothing) AndAlso (dtCurLatest.Rows.Count > 0) Then

                    For Each dr In dtCurLatest.Rows

                        curRow = dtCurLatestRef.NewRow

                        For i As Integer = 0 To dtCurLatest.Columns.Count - 1

                            ' Copying by column name works because every LatestRef column now
                            ' exists in Latest. Each value is written as text, and DBNull.ToString
                            ' gives an empty string, so nulls arrive as empty strings.
                            curRow(dtCurLatest.Columns(i).ColumnName) = dr(i).ToString()

                        Next

                        dtCurLatestRef.Rows.Add(curRow)
                        curRow = Nothing

                        count = count + 1
                        ' Rows are flushed every 1000 to bound memory. For example, 2500 rows
                        ' produce two flushes of 1000 inside the loop and one of 500 after it.
                        If (count = 1000) Then
                            Using bulkCopy As New SqlBulkCopy(srcConnection)
                                ' Each bulk write commits in server batches of 50 rows.
                                bulkCopy.BatchSize = 50
                                bulkCopy.DestinationTableName = "[dbo].[" & strLatestTable & "]"
                                bulkCopy.WriteToServer(dtCurLatestRef)
                            End Using

                            ' Clear drops only the rows, so the table keeps Latest's schema for
                            ' the next chunk.
                            dtCurLatestRef.Rows.Clear()
                            count = 0
                        End If

                    Next

                    ' Flushes what is left after the last full chunk; when the row count is an
                    ' exact multiple of 1000, count is 0 and nothing more is written.
                    If (dtCurLatestRef.Rows.Count > 0 AndAlso count > 0) Then
                        Using bulkCopy As New SqlBulkCopy(srcConnection)
                            bulkCopy.BatchSize = 50
                            bulkCopy.DestinationTableName = "[dbo].[" & strLatestTable & "]"
                            bulkCopy.WriteToServer(dtCurLatestRef)
                        End Using
                    End If

                    dtCurLatestRef.Dispose()


                End If

            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "MoveModifiedObjectsToMainTable", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns in newColumns the LatestRef columns that have no case-insensitive match in Latest.
    ''' For example, Latest {cn, mail} and LatestRef {CN, mail, title} give {title}. If reading the
    ''' LatestRef columns throws, newColumns keeps whatever the caller passed.
    ''' </summary>
    Private Sub FindNewColumnNames(ByVal columnsLatestTable As List(Of String), ByVal LatestRef As String, ByRef Connection As System.Data.SqlClient.SqlConnection, ByRef newColumns As List(Of String))

        Try

            Dim ColumnsLatestRef As List(Of String) = Pelvera.ADChangeTracker.Common.Database.GetAllColumnsNamesFromTable(Connection, LatestRef)

            newColumns = New List(Of String)

            For Each Column As String In ColumnsLatestRef

                ' Must be set before Exists, because processColumn compares each Latest column
                ' with this field.
                CurrentProcessingPropertyNAme = Column

                If Not (columnsLatestTable.Exists(AddressOf processColumn)) Then
                    newColumns.Add(Column)
                End If

            Next

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "FindNewColumnNames", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Predicate for List.Exists: compares the candidate with CurrentProcessingPropertyNAme,
    ''' ignoring case and using the invariant culture.
    ''' </summary>
    Private Function processColumn(ByVal itemToCompare As String) As Boolean
        If (String.Compare(itemToCompare, CurrentProcessingPropertyNAme, True, Globalization.CultureInfo.InvariantCulture) = 0) Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Turns the column names into a comma-separated list of "[name] nvarchar(width)" definitions
    ''' in strNewColumnProperty. A Nothing list throws inside the Try and is logged, leaving the
    ''' builder empty.
    ''' </summary>
    Private Sub CollectDistinctPropertyNames(ByRef columnNameList As List(Of String))

        Try

            strNewColumnProperty = New System.Text.StringBuilder("")

            If (columnNameList.Count > 0) Then
                columnNameList.ForEach(AddressOf processColumn1)
            End If

            If (Not String.IsNullOrEmpty(strNewColumnProperty.ToString())) Then
                ' Each processColumn1 call ends with ", ", so the final separator is cut off to
                ' leave a valid ALTER TABLE column list.
                If (strNewColumnProperty.ToString().EndsWith(", ")) Then
                    strNewColumnProperty.Remove((strNewColumnProperty.Length - 2), 2)
                End If
            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "CollectDistinctPropertyNames", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Picks a width for one column by checking the attribute lists in ascending width order; the
    ''' first list containing the name wins. For example, "proxyAddresses" gets nvarchar(1123),
    ''' "mail" gets nvarchar(65) and a name in no list gets nvarchar(max). Each test builds a fresh
    ''' list through GetAttributesHavingMaxLength.
    ''' </summary>
    Private Sub processColumn1(ByVal ColumnName As String)

        Dim length As String = ""
        ' Set before the chain of Exists calls, since processColumn reads it.
        CurrentProcessingPropertyNAme = ColumnName

        If (GetAttributesHavingMaxLength(AttributesOfLength.AttributeOfLength7).Exists(AddressOf processColumn)) Then
            length = "7"
        ElseIf (GetAttributesHavingMaxLength(AttributesOfLength.AttributeOfLength16).Exists(AddressOf processColumn)) Then
            length = "16"
        ElseIf (GetAttributesHavingMaxLength(AttributesOfLength.AttributeOfLength40).Exists(AddressOf processColumn)) Then
            length = "40"
        ElseIf (GetAttributesHavingMaxLength(AttributesOfLength.AttributeOfLength65).Exists(AddressOf processColumn)) Then
            length = "65"
        ElseIf (GetAttributesHavingMaxLength(AttributesOfLength.AttributeOfLength128).Exists(AddressOf processColumn)) Then
            length = "128"
        ElseIf (GetAttributesHavingMaxLength(AttributesOfLength.AttributeOfLength256).Exists(AddressOf processColumn)) Then
            length = "256"
        ElseIf (GetAttributesHavingMaxLength(AttributesOfLength.AttributeOfLength1024).Exists(AddressOf processColumn)) Then
            length = "1024"
        ElseIf (GetAttributesHavingMaxLength(AttributesOfLength.AttributeOfLength1123).Exists(AddressOf processColumn)) Then
            length = "1123"
        ElseIf (GetAttributesHavingMaxLength(AttributesOfLength.AttributeOfLength2048).Exists(AddressOf processColumn)) Then
            length = "2048"
        Else
            length = "max"
        End If

        ' The name is bracketed because column names can contain characters that need escaping in
        ' T-SQL.
        strNewColumnProperty.Append("[" & ColumnName & "] nvarchar(" + length + "), ")
    End Sub

    ''' <summary>
    ''' Returns the attribute names assigned to one width bucket. A value with no Case
    ''' (AttributeOfLengthUnknown) returns an empty list; on an exception it returns Nothing, which
    ''' makes the caller's Exists call throw.
    ''' </summary>
    Private Function GetAttributesHavingMaxLength(ByVal enumSizeOfAttribute As AttributesOfLength) As List(Of String)

        Try

            Dim attributeList As List(Of String) = New List(Of String)

            Select Case (enumSizeOfAttribute)

                Case AttributesOfLength.AttributeOfLength7
                    attributeList.AddRange({"c", "initials", "countryCode", "msNPAllowDialin", "deliverAndRedirect", "mdbusedefaults", "msExchHideFromAddressLists"})

                Case AttributesOfLength.AttributeOfLength16
                    attributeList.AddRange({"employeeID", "internationalISDNNumber"})

                Case AttributesOfLength.AttributeOfLength40

                    attributeList.AddRange({"postalCode", "postOfficeBox", "telexNumber"})

                Case AttributesOfLength.AttributeOfLength65

                    attributeList.AddRange({"primaryGroupID", "msExchMasterAccountSid", "objectguid", "objectsid", "cn", "ou", "givenName", "sn", "telephoneNumber", "otherTelephone", "mail", "homePhone", "otherHomePhone", "pager", "otherPager", "mobile", "otherMobile", "facsimileTelephoneNumber", "otherFacsimileTelephoneNumber", "ipPhone", "otherIpPhone", "department", "company", "middleName", "primaryTelexNumber", "primaryInternationalISDNNumber", "mailNickName"})

                Case AttributesOfLength.AttributeOfLength128

                    attributeList.AddRange({"physicalDeliveryOfficeName", "l", "st", "co", "title", "userAccountControl"})

                Case AttributesOfLength.AttributeOfLength256

                    attributeList.AddRange({"name", "protocolsettings", "displayNamePrintable", "division", "badPwdCount", "logonCount", "badPasswordTime", "lastLogoff", "lastLogon", "lastLogonTimestamp", "lockoutTime", "pwdLastSet", "sAMAccountName", "uSNCreated", "uSNChanged", "whenChanged", "whenCreated", "displayName"})

                Case AttributesOfLength.AttributeOfLength1024

                    attributeList.AddRange({"description", "street", "info", "userPrincipalName", "userWorkstations", "streetAddress", "location", "securityProtocol", "extensionAttribute1", "extensionAttribute2", "extensionAttribute3", "extensionAttribute4", "extensionAttribute5", "extensionAttribute6", "extensionAttribute7", "extensionAttribute8", "extensionAttribute9", "extensionAttribute10", "extensionAttribute11", "extensionAttribute12", "extensionAttribute13", "extensionAttribute14", "extensionAttribute15", "autoReplyMessage", "msExchMailboxSecurityDescriptor", "textEncodedORAddress", "adminDescription"})

                Case AttributesOfLength.AttributeOfLength1123
                    attributeList.AddRange({"proxyAddresses"})

                Case AttributesOfLength.AttributeOfLength2048


                    attributeList.AddRange({"wWWHomePage", "url", "dNSHostName"})
            End Select


            Return attributeList

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "GetAttributesHavingMaxLength", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies "who" and "when" from event log rows onto matching change rows. Log rows are read
    ''' oldest first, and each one overwrites the matching change rows, so the newest log entry for
    ''' an object wins. For example, two log rows for the same path at 09:00 and 10:00 leave 10:00
    ''' on the change row. In GPO mode only groupPolicyContainer log rows are used and matching is
    ''' by domain and path alone.
    ''' </summary>
    Private Sub SynchronizeAuditingReportWithEventLogs(ByVal TableName_CH As String, ByVal TableName_logs As String, ByRef connection As System.Data.SqlClient.SqlConnection, ByVal _IsGPOAuditEnabled As Boolean)

        Dim dataReader As SqlDataReader
        Dim query As String = ""

        Try

            If (connection.State = ConnectionState.Open) Then

                Dim dtTable As DataTable

                Dim strObjectPath As String = ""
                Dim strPropertyName As String = ""
                Dim strChangeType As String = ""

                If _IsGPOAuditEnabled Then
                    ' The GPO pass takes only group policy container events; the directory pass
                    ' takes all the others, so the two passes split Logs between them.
                    dataReader = Pelvera.ADChangeTracker.Common.Database.OpenDataReaderWithQuery("SELECT * FROM [" & TableName_logs & "] WHERE [Object Type]='groupPolicyContainer' ORDER BY [Change made on] ASC", connection, "SynchronizeAuditingReportWithEventLogs")

                Else
                    dataReader = Pelvera.ADChangeTracker.Common.Database.OpenDataReaderWithQuery("SELECT * FROM [" & TableName_logs & "] WHERE [Object Type]<>'groupPolicyContainer' ORDER BY [Change made on] ASC", connection, "SynchronizeAuditingReportWithEventLogs")

                End If


                ' An empty log selection skips the update loop entirely; the reader is still
                ' closed below.
                If (Not dataReader Is Nothing) AndAlso dataReader.HasRows Then

                    ' Fetching Object path & Change Type from CH table
                    dtTable = Pelvera.ADChangeTracker.Common.Database.OpenDataTableWithQuery("SELECT [Object Path],[Change Type] FROM [" & TableName_CH & "]", connection, "SynchronizeAuditingReportWithEventLogs")


                    ' When CH is empty there is nothing to stamp, so the log rows are read no
                    ' further.
                    If (Not dtTable Is Nothing) AndAlso (dtTable.Rows.Count > 0) Then


                        While (dataReader.Read())

                            Dim includePropertyName As Boolean = False

                            If (_IsGPOAuditEnabled = False) Then

                                ' Fetching change type
                                Dim ChangeType As ChangeAuditingTypeEnum = GetChangeTypeForObjectPath(dataReader("Object Path").ToString(), dtTable)

                                ' Values are sent as parameters; only the table name is
                                ' concatenated into the text.
                                query = "UPDATE [" & TableName_CH & "] SET [Change made on]=@ChangeMadeOn, [Change made by] =@ChangeMadeBy WHERE [Domain Name] = @DomainName AND [Object Path]= @ObjectPath"

                                ' A modified object has one CH row per changed property, so the
                                ' match is narrowed to the property named in the log row. Added,
                                ' deleted or unknown changes update every row for the path.
                                If (ChangeType = ChangeAuditingTypeEnum.Modified) Then

                                    query = query & " AND [Property Name]= @PropertyName"
                                    includePropertyName = True

                                End If
                            Else

                                query = "UPDATE [" & TableName_CH & "] SET [Change made on]=@ChangeMadeOn, [Change made by] =@ChangeMadeBy WHERE [Domain Name] = @DomainName AND [Object Path]= @ObjectPath"

                            End If

                            Using updateCommand As New SqlCommand(query, connection)
                                ' Both values are sent as their ToString text, so the server
                                ' converts the text back to a date when it stores Change made on.
                                updateCommand.Parameters.AddWithValue("@ChangeMadeOn", dataReader("Change made on").ToString())
                                updateCommand.Parameters.AddWithValue("@ChangeMadeBy", dataReader("Change made by").ToString())
                                updateCommand.Parameters.AddWithValue("@DomainName", dataReader("Domain Name").ToString())
                                updateCommand.Parameters.AddWithValue("@ObjectPath", dataReader("Object Path").ToString())

                                If (includePropertyName) Then
                                    updateCommand.Parameters.AddWithValue("@PropertyName", dataReader("Property Name").ToString())
                                End If

                                ' Each update has its own Try, so one failing row is logged and
                                ' the loop goes on to the next log row.
                                Try
                                    updateCommand.ExecuteNonQuery()
                                Catch exUpdate As Exception
                                    WriteToLog(MODULE_NAME, "SynchronizeAuditingReportWithEventLogs", exUpdate.Message)
                                End Try
                            End Using

                        End While

                    End If

                    If Not dtTable Is Nothing Then
                        dtTable.Dispose()
                    End If

                End If

                ' The reader holds the connection busy; it must be closed before the caller runs
                ' further commands on srcConnection.
                If (Not dataReader Is Nothing) Then
                    dataReader.Close()
                    dataReader = Nothing
                End If

            Else
                ' A closed connection is only logged; the caller gets no signal that nothing was
                ' synchronized.
                WriteToLog(MODULE_NAME, "SynchronizeAuditingReportWithEventLogs", "SQL conenction state was closed")
            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "SynchronizeAuditingReportWithEventLogs", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Classifies a path by the first CH row with that Object Path. Any value containing "Modified"
    ''' (case-sensitive) is Modified, while "Added" and "Deleted" must match exactly, ignoring case.
    ''' No matching row, an empty table or an exception gives Unknown.
    ''' </summary>
    Private Function GetChangeTypeForObjectPath(ByVal ObjectPath As String, ByVal dtTable As DataTable) As ChangeAuditingTypeEnum

        Try


            Dim ChangeAuditingType As ChangeAuditingTypeEnum
            Dim drCol As DataRow()
            Dim strchangeType As String

            If (Not dtTable Is Nothing) AndAlso (dtTable.Rows.Count > 0) Then

                ' The path is quoted for the DataTable filter expression, so paths with spaces
                ' compare as one literal.
                Dim sWhereClause As String = String.Format("[Object Path] = {0}", Utilities.Quotes(ObjectPath))

                strchangeType = String.Empty
                drCol = dtTable.Select(sWhereClause)

                If (Not drCol Is Nothing) AndAlso (drCol.Length > 0) Then

                    strchangeType = CStr(drCol(0)("Change Type"))

                    If (strchangeType.Contains("Modified")) Then 'Contains--Modified
                        ChangeAuditingType = ChangeAuditingTypeEnum.Modified
                    ElseIf (String.Compare(strchangeType, "Added", True) = 0) Then
                        ChangeAuditingType = ChangeAuditingTypeEnum.Added
                    ElseIf (String.Compare(strchangeType, "Deleted", True) = 0) Then
                        ChangeAuditingType = ChangeAuditingTypeEnum.Deleted
                    Else
                        ChangeAuditingType = ChangeAuditingTypeEnum.Unknown
                    End If

                    Return ChangeAuditingType

                End If

            End If

            Return ChangeAuditingTypeEnum.Unknown

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "GetChangeTypeForObjectPath", ex.Message)
            Return ChangeAuditingTypeEnum.Unknown
        End Try
    End Function

#End Region


#Region "ClearTempTable"


    ''' <summary>
    ''' Appends one row (domain, host, report date) to the shared ADCT_TS table, which is not
    ''' prefixed with a domain, creating the table if needed. In an evaluation build, the oldest
    ''' report for the domain is pruned first.
    ''' </summary>
    Private Sub UpdateHistoryTable(ByVal GeneratedDate As DateTime)

        Dim _sqlConnection As System.Data.SqlClient.SqlConnection = Nothing

        Dim strQuery As String = ""
        Dim strTableName As String = "ADCT_TS"

        Try

            Dim strDBName As String = Utilities.SQLDBName
            Dim strCallerName As String = "UpdateHistoryTable"
            Dim status As String = ""

            If (Pelvera.ADChangeTracker.Common.Database.OpenSQLConnection(strDBName, _sqlConnection, strCallerName, status)) Then


                If (Not Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(_sqlConnection, strTableName)) Then
                    strQuery = "CREATE TABLE [" & strTableName & "] ([Domain Name] nvarchar(25), [Host Name] nvarchar(255), [Report Generated Date] DATETIME)"
                    ' A failed CREATE is logged; the INSERT below is still attempted.
                    If (Not Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, _sqlConnection, "UpdateHistoryTable")) Then
                        WriteToLog(MODULE_NAME, "UpdateHistoryTable", "Error occured while executing query: " & strQuery)
                    End If
                End If

                ' Runs before the INSERT, so the count it checks does not include the row being
                ' added.
                If (Product.IsEvalVersion) Then
                    CheckEvalRestrictions(_sqlConnection, strTableName, _DomainName)
                End If

                strQuery = "INSERT INTO [" & strTableName & "] " & _
                "VALUES(" & Utilities.Quotes(_DomainName) & "," & Utilities.Quotes(_HostName) & "," & Quotes(GeneratedDate.ToString("s")) & ")"

                If (Not Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, _sqlConnection, "UpdateHistoryTable")) Then
                    WriteToLog(MODULE_NAME, "UpdateHistoryTable", "Error occured while executing query: " & strQuery)
                End If

                Pelvera.ADChangeTracker.Common.Database.CloseSQLCOnnection(_sqlConnection)

            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "UpdateHistoryTable", ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Archives one run's results. It empties LatestRef, appends Logs to LogDumps and CH to TS_D,
    ''' and creates either archive table the first time it is needed. INSERT ... SELECT * copies by
    ''' column position, so each archive's CREATE TABLE layout must match its source table.
    ''' </summary>
    Private Sub ClearTempTableContentsForAD(ByVal srcConnection As System.Data.SqlClient.SqlConnection)

        Dim strQuery As String, strTempTableName As String

        Try

            strTempTableName = ""
            strQuery = ""
            strTempTableName = GetTableName(_DomainName, "ADCT_LatestRef")

            ' Emptied so that the next incremental snapshot starts LatestRef afresh; LatestRef has
            ' already been merged into Latest.
            CheckandClearTableContens(srcConnection, strTempTableName) ''   empty latestRef

            '' ------ ADCT_Logs Table (Start) --------

            If (Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(srcConnection, GetTableName(_DomainName, "ADCT_Logs"))) Then

                strTempTableName = ""
                strTempTableName = GetTableName(_DomainName, "ADCT_LogDumps")

                If Not Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(srcConnection, strTempTableName) Then
                    strQuery = "CREATE TABLE [" & strTempTableName & "]([Host Name] nvarchar(255), [Domain Name] nvarchar(25), [ReportGenerated Date] DateTime, [Change made by] nvarchar(255), [Change made on] DateTime, [Object Type] nvarchar(255), [Object Path] nvarchar(max), [Property Name] nvarchar(255),[Source] nvarchar(255), [Category]  nvarchar(100), [Type]  nvarchar(50), [Event ID]  nvarchar(10), [User]  nvarchar(255), [Computer]  nvarchar(255), [Description]  nvarchar(max))"

                    Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "ClearTempTableContentsForAD")

                End If

                strQuery = "INSERT INTO [" & strTempTableName & "] " & _
                 "SELECT * FROM [" & GetTableName(_DomainName, "ADCT_Logs") & "] "

                Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "ClearTempTableContentsForAD")

            End If

            '' ------ ADCT_Logs  Table (End) --------

            ''  ------ Main History Table (Start) ------

            strTempTableName = GetTableName(_DomainName, "ADCT_TS_D")

            ' Created once, with an index on Object Path, because history lookups filter on that
            ' column.
            If Not Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(srcConnection, strTempTableName) Then

                strQuery = "CREATE TABLE [" & strTempTableName & "]([Domain Name] nvarchar(25), [Host Name] nvarchar(255), [ReportGenerated Date] DateTime, [Object Name] nvarchar(255), [Object Path] nvarchar(4000), [Object Class] nvarchar(255), [Change Type] nvarchar(50),[Property Name] nvarchar(255),[Old Value] nvarchar(max),[New Value] nvarchar(max), [Change made by] nvarchar(255), [Change made on] DateTime)"

                Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "ClearTempTableContentsForAD")

                strQuery = "CREATE INDEX idxObjectPathTSD ON [" & strTempTableName & "] ([Object Path])"

                Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "ClearTempTableContentsForAD")

            End If

            strQuery = "INSERT INTO [" & strTempTableName & "] " & _
                    "SELECT * FROM [" & GetTableName(_DomainName, "ADCT_CH") & "] "

            Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "ClearTempTableContentsForAD")
            '' ------   Main History Table (End) --------

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "ClearTempTableContentsForAD", ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Deletes all rows from a table only when the connection is open, the name is non-empty and
    ''' the table exists; otherwise it does nothing.
    ''' </summary>
    Private Sub CheckandClearTableContens(ByVal srcConnection As System.Data.SqlClient.SqlConnection, ByVal strTableNametoClear As String)

        Try

            If (srcConnection.State = ConnectionState.Open) AndAlso (Not String.IsNullOrEmpty(strTableNametoClear)) AndAlso (Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(srcConnection, strTableNametoClear)) Then

                Dim strQuery As String = "DELETE FROM [" & strTableNametoClear & "]"

                Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "CheckandClearTableContens")

            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "CheckandClearTableContens", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the history size down in an evaluation build. When the domain already has 15 or more
    ''' report dates in the history table, the oldest date's rows are deleted there and in the
    ''' matching archives. For example, with 15 rows present, the oldest is removed and
    ''' UpdateHistoryTable's insert brings the count back to 15.
    ''' </summary>
    Private Sub CheckEvalRestrictions(ByRef srcConnection As System.Data.SqlClient.SqlConnection, ByVal strTableName As String, ByVal strDomainName As String)

        Dim sqlCommand As SqlCommand
        Dim dataReader As SqlDataReader
        Dim result As Object
        Dim strQuery As String

        Try

            dataReader = Nothing
            sqlCommand = New SqlCommand()
            sqlCommand.Connection = srcConnection

            strQuery = "SELECT COUNT([Report Generated Date]) FROM [" & strTableName & "] WHERE [Domain Name]=" & Utilities.Quotes(_DomainName)
            sqlCommand.CommandText = strQuery

            result = sqlCommand.ExecuteScalar()

            ' ExecuteScalar returns an Object, so this comparison uses late binding on the
            ' returned count.
            If (Not result Is Nothing AndAlso result >= 15) Then

                strQuery = "SELECT TOP 1 [Report Generated Date] FROM [" & strTableName & "] WHERE [Domain Name]=" & Utilities.Quotes(_DomainName) & "   ORDER BY [Report Generated Date] ASC"
                sqlCommand.CommandText = strQuery

                result = sqlCommand.ExecuteScalar()

                If (Not result Is Nothing) Then

                    ' The date read back is turned into text with CStr, which uses the current
                    ' culture's format and drops fractions of a second.
                    strQuery = "DELETE FROM [" & strTableName & "] WHERE [Domain Name]=" & Utilities.Quotes(_DomainName) & " AND [Report Generated Date]=" & Utilities.Quotes(CStr(result))
                    sqlCommand.CommandText = strQuery

                    Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "CheckEvalRestrictions")

                    ' Deletes the same report date from the per-domain archives so that they stay
                    ' in step with the history table.
                    CleanUpHistoryInstance(srcConnection, CStr(result), _DomainName)

                End If

            End If

            dataReader = Pelvera.ADChangeTracker.Common.Database.OpenDataReaderWithQuery(strQuery, srcConnection, "CheckEvalRestrictions")

            If (Not dataReader Is Nothing) Then
                If (dataReader.HasRows) Then
                End If
                dataReader.Close()
            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "CheckEvalRestrictions", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Removes every row of one report instance from the change archive, the log archive and the
    ''' history table. Each delete matches a half-open one-second range starting at the given time,
    ''' so a stored value with a fraction of a second still matches text that lacks it.
    ''' </summary>
    Private Sub CleanUpHistoryInstance(ByRef srcConnection As System.Data.SqlClient.SqlConnection, ByVal reportGeneratedDate As String, ByVal domainName As String)

        Dim strQuery As String, strTableName As String

        Try

            strTableName = ""
            strQuery = ""

            If (srcConnection.State = ConnectionState.Open) Then

                ' Built by hand, but it equals GetTableName(domainName, "ADCT_TS_D").
                strTableName = domainName & "-ADCT_TS_D"
                strQuery = "DELETE FROM [" & strTableName & "] WHERE [ReportGenerated Date] >=" & Utilities.Quotes(reportGeneratedDate) & " AND [ReportGenerated Date] < DATEADD(second,1," & Utilities.Quotes(reportGeneratedDate) & ")"

                Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "CleanUpHistoryInstance")

                strQuery = ""
                strTableName = ""
                strTableName = domainName & "-ADCT_LogDumps"
                strQuery = "DELETE FROM [" & strTableName & "] WHERE [ReportGenerated Date] >=" & Utilities.Quotes(reportGeneratedDate) & " AND [ReportGenerated Date] < DATEADD(second,1," & Utilities.Quotes(reportGeneratedDate) & ")"

                Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "CleanUpHistoryInstance")

                strQuery = ""
                strTableName = ""
                strTableName = "ADCT_TS"
                strQuery = "DELETE FROM [" & strTableName & "] WHERE [Report Generated Date] >=" & Utilities.Quotes(reportGeneratedDate) & " AND [Report Generated Date] < DATEADD(second,1," & Utilities.Quotes(reportGeneratedDate) & ")"

                Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "CleanUpHistoryInstance")

            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "CleanUpHistoryInstance", ex.Message)
        End Try

    End Sub

#End Region

#Region "EventLogListener"

    ''' <summary>
    ''' Creates a new EventLogs listener, makes sure the shared listener tables exist and then
    ''' starts listening. The tables must exist first, because the listener is the one that writes
    ''' to them.
    ''' </summary>
    Public Sub StartListeningForEvents() Implements Pelvera.ADChangeTracker.Common.Channel.IEventLogListener.StartListeningForEvents

        Try

            EventLogsListener = New EventLogs()

            CheckForServiceTables()

            EventLogsListener.StartListeningForEvents()

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "StartListeningForEvents", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns what the listener reports, or False when listening was never started or stopping
    ''' throws.
    ''' </summary>
    Public Function StopListeningEvents() As Boolean Implements Pelvera.ADChangeTracker.Common.Channel.IEventLogListener.StopListeningEvents

        Try

            If (Not EventLogsListener Is Nothing) Then
                Return EventLogsListener.StopListeningEvents()
            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "StopListeningEvents", ex.Message)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Creates, when missing, the three shared listener tables: the logs, service info and alerts
    ''' tables. These names have no domain prefix, so all domains share them.
    ''' </summary>
    Private Sub CheckForServiceTables()

        Dim srcConnection As System.Data.SqlClient.SqlConnection = Nothing

        Dim strQuery As String = ""

        Dim strTableName As String
        Dim strServiceInfoTable As String
        Dim strServiceAlertTable As String

        Try

            Dim strDBName As String = Utilities.SQLDBName
            Dim strCallerName As String = "CheckForServiceTables"
            Dim status As String = ""

            If (Pelvera.ADChangeTracker.Common.Database.OpenSQLConnection(strDBName, srcConnection, strCallerName, status)) Then

                strTableName = "ADCT_Listener_Logs"
                strServiceInfoTable = "ADCT_Listener_Info"
                strServiceAlertTable = "ADCT_Listener_Alerts"

                If Not Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(srcConnection, strTableName) Then
                    strQuery = "CREATE TABLE [" & strTableName & "]([Host Name] nvarchar(255), [Domain Name] nvarchar(25), [ReportGenerated Date] DateTime,[Change made by] nvarchar(255), [Change made on] DateTime, [Object Type] nvarchar(255), [Object Path] nvarchar(max), [Property Name] nvarchar(255),[Source] nvarchar(255), [Category]  nvarchar(100), [Type]  nvarchar(50), [Event ID]  nvarchar(10), [User]  nvarchar(255), [Computer]  nvarchar(255), [Description]  nvarchar(max))"

                    Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "CheckForServiceTables")

                End If

                If Not Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(srcConnection, strServiceInfoTable) Then

                    strQuery = String.Format("CREATE TABLE [{0}] ([{1}] nvarchar(255),[{2}] nvarchar(255),[{3}] nvarchar(255),[{4}] nvarchar(20))", strServiceInfoTable, "Host Name", "Domain Name", "Status", "Log Path Name")
                    Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "CheckForServiceTables")

                End If

                If Not Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(srcConnection, strServiceAlertTable) Then

                    ' Record Number is an IDENTITY primary key, so the server numbers alerts and
                    ' rows never need a key from the caller.
                    strQuery = String.Format("CREATE TABLE [{0}] ([{1}] bigint IDENTITY PRIMARY KEY,[{2}] nvarchar(255),[{3}] nvarchar(255),[{4}] nvarchar(255),[{5}] nvarchar(20),[{6}] nvarchar(max),[{7}] nvarchar(255),[{8}] DateTime)", strServiceAlertTable, "Record Number", "Host Name", "Domain Name", "Event ID", "Log Path Name", "Event Message", "Mail Alert Status", "ReportGenerated Date")
                    Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, srcConnection, "CheckForServiceTables")

                End If

                Pelvera.ADChangeTracker.Common.Database.CloseSQLCOnnection(srcConnection)

            End If


        Catch ex As Exception
            WriteToLog(MODULE_NAME, "CheckForServiceTables", ex.Message)
        End Try

    End Sub
#End Region

#Region "GPOSnapShot"
    ''' <summary>
    ''' GPO counterpart of the directory pass. If the domain's backup folder already holds a backup,
    ''' it runs the ExportGPO action against it and can merge event log authorship into GPOCH. It
    ''' then writes a history row if needed, takes a fresh backup and archives GPOCH. With no
    ''' earlier backup, it only takes the first full backup.
    ''' </summary>
    Private Sub TakeGPOSnapShot(ByVal eventHandler As OnCollectionChangeEventHandler, ByVal ReportCDate As DateTime)

        Try

            Dim IsGPOSnapShotExists As Boolean = False
            Dim ConnectionObject As System.Data.SqlClient.SqlConnection = Nothing

            If (Pelvera.ADChangeTracker.Common.Database.OpenSQLConnection(Utilities.SQLDBName, ConnectionObject, "TakeGPOSnapShot", "")) Then
                ' GPOCH is emptied first so that it holds only this run's GPO changes for the sync
                ' and the archive below.
                CheckandClearTableContens(ConnectionObject, GetTableName(_DomainName, "ADCT_GPOCH")) 'Empty GPOCH Table
                Pelvera.ADChangeTracker.Common.Database.CloseSQLCOnnection(ConnectionObject)
            End If

            Dim BackupPath_GPO As String = Product.ApplicationSettingsPath("GPOs Backup")

            ' One backup folder per domain, so domains never compare against each other's backups.
            BackupPath_GPO = IO.Path.Combine(BackupPath_GPO, _DomainName)

            If Not IO.Directory.Exists(BackupPath_GPO) Then
                IO.Directory.CreateDirectory(BackupPath_GPO)
            Else

                ' Any subfolder counts as an earlier backup; an existing empty folder is treated
                ' as a first run.
                If IO.Directory.GetDirectories(BackupPath_GPO).Length > 0 Then
                    IsGPOSnapShotExists = True
                End If
            End If

            Dim GPOSnapShot As GroupPolicy = New Pelvera.ADChangeTracker.Collector.GroupPolicy()

            With GPOSnapShot
                .UserName = _UserName
                .Password = _Password
                .DomainName = _DomainName
                .HostName = _HostName
            End With

            If IsGPOSnapShotExists = True Then

                ' Runs against the previous backup before BackupGPO replaces it; the steps that
                ' follow read GPOCH, which is expected to hold the differences found here.
                GPOSnapShot.CollectGPOSnapShot(eventHandler, mVariables.GPOActionToPerform.ExportGPO, ReportCDate, BackupPath_GPO)

                If (_CollectEventLog) Then

                    ' Logs normally already holds this run's events from the directory pass; they
                    ' are collected here only when that pass left the table empty.
                    If Not Pelvera.ADChangeTracker.Common.Database.HasData(Pelvera.ADChangeTracker.Common.Utilities.SQLDBName, GetTableName(_DomainName, "ADCT_Logs")) Then
                        CollectSecurityEventLogs(eventHandler, ReportCDate)
                    End If

                    '' Compare
                    Dim strDBName As String = Utilities.SQLDBName
                    Dim strCallerName As String = "TakeADSnapshot"
                    Dim status As String = ""

                    If (Pelvera.ADChangeTracker.Common.Database.OpenSQLConnection(strDBName, ConnectionObject, strCallerName, status)) Then
                        ' True restricts the sync to group policy container log rows and matches
                        ' GPOCH rows by domain and path only.
                        SynchronizeAuditingReportWithEventLogs(GetTableName(_DomainName, "ADCT_GPOCH"), GetTableName(_DomainName, "ADCT_Logs"), ConnectionObject, True)
                        Pelvera.ADChangeTracker.Common.Database.CloseSQLCOnnection(ConnectionObject)
                    End If

                End If

                ' GPO changes with no AD change (the policies lie outside the tracking scope) get their history
                ' entry here, as the AD pass gives one only when ADCT_CH has rows.
                If Pelvera.ADChangeTracker.Common.Database.HasData(Utilities.SQLDBName, GetTableName(_DomainName, "ADCT_GPOCH")) AndAlso Not Pelvera.ADChangeTracker.Common.Database.HasData(Utilities.SQLDBName, GetTableName(_DomainName, "ADCT_CH")) Then
                    UpdateHistoryTable(ReportCDate)
                End If

                ' The new backup is taken after the compare so that the next run compares against
                ' this run's state.
                GPOSnapShot.CollectGPOSnapShot(eventHandler, mVariables.GPOActionToPerform.BackupGPO, ReportCDate, BackupPath_GPO)

                GPOSnapShot = Nothing

                ' Also empties Logs, which ends the sharing of that table between the two passes.
                ClearTempTableContentsForGPO()

            Else

                ' With no earlier backup there is nothing to compare, so GPOCH stays empty and no
                ' history row is added.
                GPOSnapShot.CollectGPOSnapShot(eventHandler, mVariables.GPOActionToPerform.BackupGPO, ReportCDate, BackupPath_GPO) '' full gpo backup
                GPOSnapShot = Nothing

            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "TakeGPOSnapShot", ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Final GPO cleanup: empties the shared Logs table and appends GPOCH to the GPOCH_D archive,
    ''' which is created with an Object Path index on first use. GPOCH_D must keep GPOCH's column
    ''' order for INSERT ... SELECT *.
    ''' </summary>
    Private Sub ClearTempTableContentsForGPO()

        Dim strTempTableName As String
        Dim strQuery As String
        Dim ConnectionObject As SqlConnection

        Try
            strTempTableName = ""
            strQuery = ""

            ConnectionObject = Nothing

            Dim strDBName As String = Utilities.SQLDBName
            Dim strCallerName As String = ""
            Dim status As String = ""

            If (Pelvera.ADChangeTracker.Common.Database.OpenSQLConnection(strDBName, ConnectionObject, strCallerName, status)) Then

                If (Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(ConnectionObject, GetTableName(_DomainName, "ADCT_Logs"))) Then

                    CheckandClearTableContens(ConnectionObject, GetTableName(_DomainName, "ADCT_Logs"))

                End If

                strTempTableName = GetTableName(_DomainName, "ADCT_GPOCH_D")

                If Not Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(ConnectionObject, strTempTableName) Then

                    strQuery = "CREATE TABLE [" & strTempTableName & "]([Domain Name] nvarchar(25), [Host Name] nvarchar(255), [ReportGenerated Date] DateTime, [Object Name] nvarchar(255), [Object Path] nvarchar(4000), [Change Type] nvarchar(50), [Category] nvarchar(255), [Property Name] nvarchar(255),[Old Value] nvarchar(max),[New Value] nvarchar(max), [Change made by] nvarchar(255), [Change made on] DateTime)"

                    Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, ConnectionObject, "ClearTempTableContentsForGPO")

                    strQuery = "CREATE INDEX idxObjectPathGPOCHD ON [" & strTempTableName & "] ([Object Path])"

                    Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, ConnectionObject, "ClearTempTableContentsForAD")

                End If

                strQuery = "INSERT INTO [" & strTempTableName & "] " & _
                  "SELECT * FROM [" & GetTableName(_DomainName, "ADCT_GPOCH") & "] "

                Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, ConnectionObject, "ClearTempTableContentsForGPO")
                Pelvera.ADChangeTracker.Common.Database.CloseSQLCOnnection(ConnectionObject)

            End If


        Catch ex As Exception
            WriteToLog(MODULE_NAME, "ClearTempTableContentsForGPO", ex.Message)
        End Try

    End Sub

#End Region


#Region "Channel Methods"
    ''' <summary>
    ''' Restarts the listener service through the elevation channel, only when it is installed and
    ''' not stopped, so that it picks up current settings. A stopped service is left stopped; a
    ''' missing service is only logged.
    ''' </summary>
    Private Sub SynchronizeService() Implements IWindowsServiceManager.SynchronizeService
        Dim _windowService As WindowsService = Nothing

        Try
            _windowService = New WindowsService("ADCT Listener Service")

            If (_windowService.IsExists()) Then

                Dim status As ServiceControllerStatus = _windowService.Status

                ' The service handle is released before the restart, which is carried out by a
                ' separate process.
                _windowService.Dispose()

                If (status <> ServiceControllerStatus.Stopped) Then

                    ' True makes the evaluator wait for the restart to finish, so the logged
                    ' outcome reflects its end state.
                    If (PerformAction(Common.Channel.WindowServiceAction.RESTART, True)) Then

                        WriteToLog(MODULE_NAME, "SynchronizeService", "Service Restarted")

                    Else

                        WriteToLog(MODULE_NAME, "SynchronizeService", "Service failed to Restart")

                    End If

                End If

            Else

                WriteToLog(MODULE_NAME, "SynchronizeService", "Service doesn't exists - ADCT Listener Service")

            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "SynchronizeService", ex.Message)
        Finally
            If Not _windowService Is Nothing Then
                _windowService.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Empties the shared listener logs table if it exists. TRUNCATE removes all rows at once
    ''' instead of deleting them row by row.
    ''' </summary>
    Private Sub TruncateLogsTable() Implements IWindowsServiceManager.TruncateLogsTable

        Dim _sqlConnection As System.Data.SqlClient.SqlConnection = Nothing

        Try

            Dim strDBName As String = Utilities.SQLDBName
            Dim strCallerName As String = "TruncateLogsTable"
            Dim status As String = ""

            If (Database.OpenSQLConnection(strDBName, _sqlConnection, strCallerName, status)) Then

                If (Database.DoesTableExistsInDatabase(_sqlConnection, "ADCT_Listener_Logs")) Then

                    Database.ExecuteQuery(String.Format("TRUNCATE TABLE [{0}]", "ADCT_Listener_Logs"), _sqlConnection, "TruncateLogsTable")
                    Database.CloseSQLCOnnection(_sqlConnection)
                End If

            End If

        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "TruncateLogsTable", ex.Message)
        Finally
            Database.CloseSQLCOnnection(_sqlConnection)
        End Try

    End Sub

    ''' <summary>
    ''' Sends a service action (such as RESTART or STOP) to the external evaluator; returns True
    ''' only when that process exits with code 0.
    ''' </summary>
    Function PerformAction(ByVal Action As WindowServiceAction, Optional ByVal IsWaitForAction As Boolean = False) As Boolean Implements IWindowsServiceManager.PerformAction
        Return ChannelEvaluate(ConsoleMessageInterpreterSupportedAreas.WindowsService, Utilities.DoubleQuotes("ADCT Listener Service"), ConsoleMessageInterpreterSupportedMethods.PerformAction, {Action, IsWaitForAction})
    End Function

    ''' <summary>
    ''' Sends a numbered custom command to the listener service through the same channel; the Object
    ''' returned is the Boolean result of ChannelEvaluate.
    ''' </summary>
    Function ExecuteCustomCommand(ByVal Command As Integer) As Object Implements IWindowsServiceManager.ExecuteCustomCommand
        Return ChannelEvaluate(ConsoleMessageInterpreterSupportedAreas.WindowsService, Utilities.DoubleQuotes("ADCT Listener Service"), ConsoleMessageInterpreterSupportedMethods.CustomCommand, {Command})
    End Function

    ''' <summary>
    ''' Returns the listener status list, or Nothing when reading it throws.
    ''' </summary>
    Function GetHostStatus() As System.Collections.Generic.List(Of Pelvera.ADChangeTracker.Common.Channel.Operations.ListenerStatusInfo) Implements IWindowsServiceManager.GetHostStatus

        Try

            Return ListenerStatusInfo.GetListenerStatusInfo()

        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "GetHostStatus", ex.Message)
        Finally

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Maps the service state to text: "Running", "Stopped" or "Paused", the enum name for other
    ''' states, "Service not found" when the service is absent and "0" when an exception occurs.
    ''' </summary>
    Function ServiceStatus() As String Implements IWindowsServiceManager.ServiceStatus

        Dim sReturn As String
        Dim _windowService As WindowsService = Nothing

        Try

            _windowService = New WindowsService("ADCT Listener Service")

            If (_windowService.IsExists()) Then
                Select Case _windowService.Status
                    Case ServiceControllerStatus.Running
                        sReturn = "Running"
                    Case ServiceControllerStatus.Stopped
                        sReturn = "Stopped"
                    Case ServiceControllerStatus.Paused
                        sReturn = "Paused"
                    Case Else
                        sReturn = _windowService.Status.ToString()
                End Select
            Else
                sReturn = "Service not found"
            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "ServiceStatus", ex.Message)
            sReturn = CStr(0)
        Finally
            If Not _windowService Is Nothing Then
                _windowService.Dispose()
            End If
        End Try

        Return sReturn

    End Function

    ''' <summary>
    ''' Opens a handle to the listener service only to read its description, and releases it through
    ''' Finally even if the read throws.
    ''' </summary>
    Public ReadOnly Property Description() As String Implements IWindowsServiceManager.Description
        Get
            Dim _wService As WindowsService = Nothing

            _wService = New WindowsService("ADCT Listener Service")
            Try
                Return _wService.Description
            Finally
                _wService.Dispose()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Installs the service from the given installer package through the evaluator process; the
    ''' result is the Boolean success flag, boxed as Object.
    ''' </summary>
    Public Shared Function InstallService(ByVal MsiAbsolutePath As String) As Object
        Return ChannelEvaluate(ConsoleMessageInterpreterSupportedAreas.Product, Utilities.DoubleQuotes(MsiAbsolutePath), ConsoleMessageInterpreterSupportedMethods.InstallService, Nothing)
    End Function

    ''' <summary>
    ''' Uninstalls through the same channel; success means the evaluator exited with code 0.
    ''' </summary>
    Public Shared Function UnInstallService(ByVal MsiAbsolutePath As String) As Object
        Return ChannelEvaluate(ConsoleMessageInterpreterSupportedAreas.Product, Utilities.DoubleQuotes(MsiAbsolutePath), ConsoleMessageInterpreterSupportedMethods.UnInstallService, Nothing)
    End Function

    ''' <summary>
    ''' Repairs the installation through the same channel and returns the Boolean result boxed as
    ''' Object.
    ''' </summary>
    Public Shared Function RepairService(ByVal MsiAbsolutePath As String) As Object
        Return ChannelEvaluate(ConsoleMessageInterpreterSupportedAreas.Product, Utilities.DoubleQuotes(MsiAbsolutePath), ConsoleMessageInterpreterSupportedMethods.RepairService, Nothing)
    End Function

    ''' <summary>
    ''' Runs a privileged action out of process. The interpreter turns the area, subject, method and
    ''' parameters into one argument string, the evaluator executable runs it without a window, and
    ''' exit code 0 means success. Any exception, including a failed start, returns False.
    ''' </summary>
    Private Shared Function ChannelEvaluate(ByVal area As ConsoleMessageInterpreterSupportedAreas, ByVal subject As String, ByVal method As ConsoleMessageInterpreterSupportedMethods, ByVal methodParameters As Object()) As Boolean
        Dim appProcess As Process = Nothing

        Try

            Dim ci As New TWKZN.WindowsServiceMessageInterpreter(area, subject, method, methodParameters)
            Dim appStarsMsg As String = ci.Interpret()

            appProcess = New Process()

            With appProcess
                .StartInfo.FileName = Product.ProgramFilePath("ADChangeTrackerTokenEvaluator.exe")
                .StartInfo.Arguments = appStarsMsg
                .StartInfo.CreateNoWindow = True

                .Start()
            End With

            ' WaitForExit with no timeout blocks the calling thread until the evaluator ends.
            appProcess.WaitForExit()

            Return (appProcess.ExitCode = 0)

        Catch ex As InvalidOperationException
            WriteToLog(MODULE_NAME, "StartConsoleAppForElevatedRights-InvalidOperationException", ex.Message)
        Catch ex As Exception
            WriteToLog(MODULE_NAME, "StartConsoleAppForElevatedRights", ex.Message)
        Finally
            ' Dispose runs on every path, so the process handle is released even when Start
            ' throws.
            If (Not appProcess Is Nothing) Then
                appProcess.Dispose()
            End If
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Gets the listener service ready for removal. A running service is stopped through the
    ''' channel and the result of that stop is returned, while an installed but stopped service
    ''' returns True. An exception also returns True. When the service is not installed, no Return
    ''' runs, so the function gives its default False.
    ''' </summary>
    Public Shared Function IsServiceUninstallConditionsSuitable() As Boolean
        Try

            If (WindowsService.IsExists("ADCT Listener Service")) Then
                If (WindowsService.IsRunning("ADCT Listener Service")) Then
                    Return ChannelEvaluate(ConsoleMessageInterpreterSupportedAreas.WindowsService, Utilities.DoubleQuotes("ADCT Listener Service"), ConsoleMessageInterpreterSupportedMethods.PerformAction, {Common.Channel.WindowServiceAction.STOP, True})
                Else
                    Return True
                End If
            End If

        Catch ex As Exception
            WriteToLog(MODULE_NAME, "IsServiceUninstallConditionsSuitable", ex.Message)
            Return True
        End Try
    End Function

#End Region

End Class
End Namespace
