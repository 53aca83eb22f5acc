' Audits Group Policy objects in one of two runs, chosen by GPOActionToPerform. A backup run
' replaces the contents of a folder with a fresh backup of every GPO that the domain search
' returns. A compare run checks the live GPOs against that folder and writes the differences into
' a SQL Server table named from the domain. CollectGPOSnapShot stores the run settings and the
' progress callback in fields, then calls PrepareReport, which dispatches to BackupGPO or
' CompareGPOSnapShot. The compare run matches GPOs by ID to find added and deleted ones. For GPOs
' on both sides, it parses each side's HTML report into DataTables keyed by heading path and
' compares them cell by cell, bulk-copying every finding into the table.
Imports System.Text
Imports System.IO
Imports System.Xml
Namespace Pelvera.ADChangeTracker.Collector
Public Class GroupPolicy
    Implements IAuditingDataCollector
    ''' <summary>
    ''' Class label passed to WriteToLog with every logged error, so log entries can be traced back
    ''' to this collector.
    ''' </summary>
    Private Const strClassName As String = "Collector.GroupPolicy"

#Region "Private variables"

    ''' <summary>
    ''' Written into the Domain Name column of every result row, and used to build the result table
    ''' name in CompareGPOSnapShot.
    ''' </summary>
    Private _Domain_Name As String
    ''' <summary>
    ''' Has no setter. It is passed to mFunctions.GetDnsDomainName in PrepareReport and is then
    ''' given as the first argument of GPM GetDomain, with _Host_Name as the second.
    ''' </summary>
    Private _DomainControllerName As String
    ''' <summary>
    ''' Host given to GetDomain and to the LDAP lookup for deleted GPOs, and written into the Host
    ''' Name column of each result row.
    ''' </summary>
    Private _Host_Name As String
    Private _UserName As String
    Private _Password As String
    ''' <summary>
    ''' Folder that BackupGPO empties of subfolders and refills, and that CompareGPOSnapShot reads
    ''' back as the baseline snapshot.
    ''' </summary>
    Private _strGPOBackupLocation As String
    ''' <summary>
    ''' Read by PrepareReport to choose a backup run or a compare run; any other value makes
    ''' PrepareReport do nothing after the DNS lookup.
    ''' </summary>
    Private _ActionPerform As mVariables.GPOActionToPerform
    ''' <summary>
    ''' Run timestamp stamped into the ReportGenerated Date column of every row this run produces.
    ''' </summary>
    Private _dtReportGenerationTime As DateTime

    ''' <summary>
    ''' Progress callback taking two strings: callers pass a phase message first and a per-item
    ''' detail second. It is set only by CollectGPOSnapShot, and the run methods call it directly.
    ''' </summary>
    Private ev_OnCollectionChange As Pelvera.ADChangeTracker.Common.Utilities.OnCollectionChangeEventHandler

#End Region
#Region "Private Enumeration"
    ''' <summary>
    ''' Passed to both GetGPOCollections overloads to mark whether live GPOs or backups are wanted;
    ''' which overload runs depends on the other arguments.
    ''' </summary>
    Private Enum DomainGroupPolicySourceType
        Fromdomain = 1
        FromBackupLocation = 2
    End Enum
    Private Enum GPOChangeType
        AuditAddedObjects = 1
        AuditDeletedObjects = 2
        AuditModifiedObjects = 3
    End Enum

#End Region

#Region "Property"
    Public Property DomainName() As String
        Get
            Return _Domain_Name
        End Get
        Set(ByVal value As String)
            _Domain_Name = value
        End Set
    End Property

    Public Property HostName() As String
        Get
            Return _Host_Name
        End Get
        Set(ByVal value As String)
            _Host_Name = value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Stores the run settings and callback in fields before calling PrepareReport, which reads
    ''' them. Exceptions are logged and not rethrown, so the caller gets no failure signal.
    ''' </summary>
    Public Sub CollectGPOSnapShot(ByVal eventHandler As Pelvera.ADChangeTracker.Common.Utilities.OnCollectionChangeEventHandler, _
                                  ByVal ActionPerform As mVariables.GPOActionToPerform, ByVal dtReportGenerationTime As DateTime, _
                                  ByVal strGPOBackupLocation As String)
        Try
            Me._strGPOBackupLocation = strGPOBackupLocation
            Me._ActionPerform = ActionPerform
            Me._dtReportGenerationTime = dtReportGenerationTime
            Me.ev_OnCollectionChange = eventHandler
            PrepareReport()
        Catch ex As Exception
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(strClassName, "CollectGPOSnapShot", ex.Message, 0, "")
        Finally
        End Try
    End Sub
#End Region

#Region "Private funtions "
    ''' <summary>
    ''' Under On Error Resume Next, a failing statement is skipped and execution goes on with the
    ''' next one, so a failed callback or DNS lookup does not stop the chosen run.
    ''' </summary>
    Public Sub PrepareReport() Implements IAuditingDataCollector.PrepareReport
        On Error Resume Next
        ' A False result is only logged; the run continues with whatever value
        ' _DomainControllerName holds at this point.
        If mFunctions.GetDnsDomainName(Me._Host_Name, Me._UserName, Me._Password, _DomainControllerName) = False Then
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(strClassName, "PrepareReport", "Error occured while reading domain DNS name", 0, "")
        End If
        ' Each branch first reports its phase through the callback, then runs the matching
        ' operation.
        If Me._ActionPerform = mVariables.GPOActionToPerform.BackupGPO Then
            ev_OnCollectionChange("Collecting GPO data...", "")
            Call BackupGPO()
        ElseIf Me._ActionPerform = mVariables.GPOActionToPerform.CompareGPO Then
            ev_OnCollectionChange("Processing GPO changes...", "")
            Call CompareGPOSnapShot()
        End If
    End Sub
    ''' <summary>
    ''' Backs up every GPO the domain search returns into _strGPOBackupLocation, after removing the
    ''' folder's earlier subfolders. CompareGPOSnapShot later reads this folder as the baseline.
    ''' </summary>
    Private Sub BackupGPO()
        Dim oSearchResult As GPMGMTLib.GPMResult
        Dim strFolderName, strFile As String
        Try
            Dim gpmgmt As GPMGMTLib.GPM
            ' The same ProgID is used in GetGPOCollections for both live and backup searches. Keep
            ' all three in sync.
            gpmgmt = CreateObject("GPMgmt.GPM")
            ' Unfiltered search criteria make SearchGPOs return every GPO the domain query yields.
            Dim dom As GPMGMTLib.GPMDomain = gpmgmt.GetDomain(_DomainControllerName, _Host_Name, 0)
            Dim gpoSearchCriteria As GPMGMTLib.GPMSearchCriteria = gpmgmt.CreateSearchCriteria()
            Dim gpoCollection As GPMGMTLib.GPMGPOCollection = dom.SearchGPOs(gpoSearchCriteria)
            Dim gpo As GPMGMTLib.GPMGPO
            ' A missing folder is created. An existing one loses every subfolder, so the backup
            ' search in CompareGPOSnapShot sees only backups written by this run.
            If Directory.Exists(Me._strGPOBackupLocation) = False Then
                Directory.CreateDirectory(Me._strGPOBackupLocation)
            Else
                ' Only subdirectories are removed; files directly under the backup folder are left
                ' in place.
                For Each strFolderName In Directory.GetDirectories(Me._strGPOBackupLocation)
                    For Each strFile In Directory.GetFiles(strFolderName)
                        File.Delete(strFile)
                    Next
                    Directory.Delete(strFolderName, True)
                Next
            End If
            For Each gpo In gpoCollection
                ev_OnCollectionChange("", "Processing " & gpo.DisplayName)
                ' Each GPO is backed up into the same folder, and the per-item callback shows
                ' which GPO is being processed.
                oSearchResult = gpo.Backup(Me._strGPOBackupLocation, "Test Comment")
                Try
                    ' OverallStatus raises an exception when the backup reported errors. The inner
                    ' catch logs that GPO by name and lets the loop go on to the next one.
                    oSearchResult.OverallStatus()
                Catch exp As Exception
                    Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(strClassName, "BackUpAllDomainGPOs", "The following error occured while backup '" & gpo.DisplayName & "':" & exp.Message, 0, "")
                End Try
            Next
            ' The COM references are cleared only on the success path; an exception skips straight
            ' to the outer catch, which logs it.
            gpoCollection = Nothing
            gpoSearchCriteria = Nothing
            dom = Nothing
            gpmgmt = Nothing

        Catch ex As Exception
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(strClassName, "BackUpAllDomainGPOs", ex.Message, 0, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds or empties the result table, loads the live GPOs and the backup snapshot, and runs
    ''' the added, deleted and modified passes in that order on one shared connection. Under On
    ''' Error Resume Next, a failing step is skipped and the later passes still run.
    ''' </summary>
    Private Sub CompareGPOSnapShot()
        On Error Resume Next
        Dim oSQLDBCon As SqlClient.SqlConnection = Nothing
        Dim strQuery As String = ""
        ' The result table name is derived from the domain name, so each domain gets its own
        ' table.
        Dim strGPOTableName As String = GetTableName(Me._Domain_Name, "ADCT_GPOCH")
        Dim strDBName As String = Pelvera.ADChangeTracker.Common.Utilities.SQLDBName
        Dim strAgentName As String = ""
        Dim strCreateRecord As StringBuilder
        Dim gpoBackUpcollections As GPMGMTLib.GPMBackupCollection
        Dim DomainGPOs As GPMGMTLib.GPMGPOCollection
        Dim strErrorMessage As String = ""
        ' Without an open connection nothing is compared or written, and no progress message is
        ' sent.
        If Pelvera.ADChangeTracker.Common.Database.OpenSQLConnection(strDBName, oSQLDBCon, strAgentName, strErrorMessage) = False Then
            Exit Sub
        Else
            ' A new table is created on first use; otherwise it is truncated, so the table holds
            ' only the findings of the latest compare run.
            If Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(oSQLDBCon, strGPOTableName) = False Then
                ' The column names here must match the names written in SaveAuditingReportInTable,
                ' because rows are built from this table's schema and bulk-copied into it by name.
                strQuery = "CREATE TABLE [" & strGPOTableName & "]([Domain Name] nvarchar(25), [Host Name] nvarchar(255), [ReportGenerated Date] DateTime, [Object Name] nvarchar(255), [Object Path] nvarchar(4000), [Change Type] nvarchar(50), [Category] nvarchar(255), [Property Name] nvarchar(255),[Old Value] nvarchar(max),[New Value] nvarchar(max), [Change made by] nvarchar(255), [Change made on] DateTime)"
                Pelvera.ADChangeTracker.Common.Database.ExecuteQuery(strQuery, oSQLDBCon, "PrepareReport")
            Else
                Pelvera.ADChangeTracker.Common.Database.ExecuteQuery("TRUNCATE TABLE [" & strGPOTableName & "]", oSQLDBCon, "PrepareReport")
            End If
            strCreateRecord = New StringBuilder("")
            ' The live collection and the backup collection are each read once and shared by all
            ' three passes.
            DomainGPOs = GetGPOCollections(DomainGroupPolicySourceType.Fromdomain, Me._DomainControllerName, Me._Host_Name)
            gpoBackUpcollections = GetGPOCollections(DomainGroupPolicySourceType.FromBackupLocation, Me._strGPOBackupLocation)
            Call ev_OnCollectionChange("", "Searching newly added GPOs...")
            ' The same method serves all three passes; the enum argument selects the branch, and
            ' each pass bulk-copies its own rows before the next pass starts.
            LookUpNewlyAddedGPO(DomainGPOs, gpoBackUpcollections, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Added, strGPOTableName, oSQLDBCon)
            Call ev_OnCollectionChange("", "Searching deleted GPOs...")
            LookUpNewlyAddedGPO(DomainGPOs, gpoBackUpcollections, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Deleted, strGPOTableName, oSQLDBCon)
            Call ev_OnCollectionChange("", "Searching modified GPOs...")
            LookUpNewlyAddedGPO(DomainGPOs, gpoBackUpcollections, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified, strGPOTableName, oSQLDBCon)
            Pelvera.ADChangeTracker.Common.Database.CloseSQLCOnnection(oSQLDBCon)
        End If
    End Sub
    ''' <summary>
    ''' Returns the live GPO collection from the GPM domain object, or Nothing when any COM call
    ''' fails.
    ''' </summary>
    Private Function GetGPOCollections(ByVal sourceType As DomainGroupPolicySourceType, ByVal DName As String, ByVal Hname As String) As GPMGMTLib.GPMGPOCollection
        Dim gpoSearchCriteria As GPMGMTLib.GPMSearchCriteria
        Dim gpoCollection As GPMGMTLib.GPMGPOCollection
        Dim dom As GPMGMTLib.GPMDomain
        Dim gpmgmt As GPMGMTLib.GPM
        Try
            gpmgmt = CreateObject("GPMgmt.GPM")
            dom = gpmgmt.GetDomain(DName, Hname, 0)
            gpoSearchCriteria = gpmgmt.CreateSearchCriteria()
            gpoCollection = dom.SearchGPOs(gpoSearchCriteria)
            ' The return value is captured before Finally runs, so clearing gpoCollection below
            ' does not affect what the caller receives.
            Return gpoCollection
        Catch ex As Exception
            Return Nothing
        Finally
            gpoCollection = Nothing
            gpoSearchCriteria = Nothing
            dom = Nothing
            gpmgmt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every backup found in srcLocation, or Nothing when the folder cannot be opened or
    ''' searched. A Nothing result makes the For Each loops in LookUpNewlyAddedGPO throw, and that
    ''' exception is logged there.
    ''' </summary>
    Private Function GetGPOCollections(ByVal sourceType As DomainGroupPolicySourceType, ByVal srcLocation As String) As GPMGMTLib.GPMBackupCollection
        Try
            Dim gpmgmt As GPMGMTLib.GPM
            gpmgmt = CreateObject("GPMgmt.GPM")
            Dim gpoBackupDir As GPMGMTLib.GPMBackupDir = gpmgmt.GetBackupDir(srcLocation)
            Dim gpoSearchCriteria As GPMGMTLib.GPMSearchCriteria = gpmgmt.CreateSearchCriteria()
            Dim gpoBackupCollection As GPMGMTLib.GPMBackupCollection = gpoBackupDir.SearchBackups(gpoSearchCriteria)
            Return gpoBackupCollection
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs one pass of the GPO diff, chosen by chAuditingType. Added lists live GPOs with no
    ''' backup, Deleted lists backups with no live GPO, and Modified compares the settings of GPOs
    ''' present on both sides. It returns an empty string only when an exception is logged.
    ''' </summary>
    Private Function LookUpNewlyAddedGPO(ByVal DomainGPOs As GPMGMTLib.GPMGPOCollection, ByVal gpoBackUpcollections As GPMGMTLib.GPMBackupCollection, ByVal chAuditingType As Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum, _
        ByVal strTableName As String, ByRef oSQLDBCon As SqlClient.SqlConnection) As String
        Try
            ' A closed connection makes the pass do nothing, because both the schema read and the
            ' bulk copy need it.
            If oSQLDBCon.State = ConnectionState.Open Then
                ' The always-false WHERE clause returns no rows but carries the table's columns,
                ' so NewRow in SaveAuditingReportInTable produces rows that already match the
                ' destination schema.
                Dim DT_rejectionforBUlkUpload As DataTable = Pelvera.ADChangeTracker.Common.Database.OpenDataTableWithQuery("SELECT * FROM [" & strTableName & "] WHERE 1=2", oSQLDBCon, "GetAddedGPOs")
                If chAuditingType = Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Added Then
                    Dim gpo As GPMGMTLib.GPMGPO
                    Dim gBacup As GPMGMTLib.GPMBackup
                    Dim ishas As Boolean
                    ' Nested scan over backups for each live GPO, comparing GPO IDs
                    ' case-insensitively; Exit For stops at the first backup with the same ID.
                    For Each gpo In DomainGPOs
                        ishas = False
                        For Each gBacup In gpoBackUpcollections
                            If String.Compare(gpo.ID, gBacup.GPOID, True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                                ishas = True
                                Exit For
                            End If
                        Next
                        If ishas = False Then
                            ' Added GPOs use the GPO's own ModificationTime as the change time; no
                            ' category, property or values are recorded.
                            SaveAuditingReportInTable(gpo.DisplayName, gpo.Path, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Added, mVariables.AuditTypeEnum.Unknown, "", "", "", "", "", gpo.ModificationTime, DT_rejectionforBUlkUpload)
                        End If
                    Next
                    ' Rows are sent only when the pass found something, in batches of 50, and the
                    ' buffer is then cleared so later passes start empty.
                    If DT_rejectionforBUlkUpload.Rows.Count > 0 Then
                        Using sqlbulk As New SqlClient.SqlBulkCopy(oSQLDBCon)
                            sqlbulk.BatchSize = 50
                            sqlbulk.DestinationTableName = "[dbo].[" & strTableName & "]"
                            sqlbulk.WriteToServer(DT_rejectionforBUlkUpload)
                        End Using
                    End If
                    DT_rejectionforBUlkUpload.Rows.Clear()
                ElseIf chAuditingType = Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Deleted Then
                    Dim gDefaultLocation As String = ""
                    ' Fallback container used to build an object path when the directory lookup
                    ' cannot find a deleted GPO.
                    gDefaultLocation = GetGPODefaultLocation(_Host_Name, _UserName, _Password)
                    Dim gpo As GPMGMTLib.GPMGPO
                    Dim gBacup As GPMGMTLib.GPMBackup
                    Dim ishas As Boolean
                    Dim strgpoPath As String

                    ' The mirror of the added pass: each backup is checked against the live
                    ' collection, and a backup with no live match is reported as deleted.
                    For Each gBacup In gpoBackUpcollections
                        ishas = False
                        For Each gpo In DomainGPOs
                            If String.Compare(gpo.ID, gBacup.GPOID, True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                                ishas = True
                                Exit For
                            End If
                        Next
                        If ishas = False Then
                            ' Searches the directory for any object whose cn contains the backup's
                            ' GPO ID, to recover a path for the GPO that is no longer live.
                            strgpoPath = mFunctions.ConvertGUIDtoADObjectName(gBacup.GPOID, _Host_Name, _UserName, _Password, True, String.Format("(&(objectClass=*)(cn=*{0}*))", gBacup.GPOID))
                            If String.IsNullOrEmpty(strgpoPath) Then
                                ' With no directory hit, the path is composed as cn=<GPO ID> under
                                ' the default location.
                                strgpoPath = "cn=" & gBacup.GPOID & "," & gDefaultLocation
                            End If
                            ' A deleted GPO has no live timestamp, so the current time is recorded
                            ' as the change time.
                            SaveAuditingReportInTable(gBacup.GPODisplayName, strgpoPath, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Deleted, mVariables.AuditTypeEnum.Unknown, "", "", "", "", "", Now, DT_rejectionforBUlkUpload)
                        End If
                    Next
                    If DT_rejectionforBUlkUpload.Rows.Count > 0 Then
                        Using sqlbulk As New SqlClient.SqlBulkCopy(oSQLDBCon)
                            sqlbulk.BatchSize = 50
                            sqlbulk.DestinationTableName = "[dbo].[" & strTableName & "]"
                            sqlbulk.WriteToServer(DT_rejectionforBUlkUpload)
                        End Using
                    End If
                    DT_rejectionforBUlkUpload.Rows.Clear()
                ElseIf chAuditingType = Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified Then
                    Dim gpo As GPMGMTLib.GPMGPO
                    Dim gBacup As GPMGMTLib.GPMBackup
                    Dim ishas As Boolean
                    Dim reportGPO_Xml, reportBackUp_Xml As GPMGMTLib.GPMResult
                    Dim dicDataTable_BackUp As Dictionary(Of String, DataTable) = Nothing
                    Dim dicDataTable_Source As Dictionary(Of String, DataTable) = Nothing

                    ' Only pairs with the same GPO ID are compared. For each pair, both sides are
                    ' rendered as HTML reports, parsed into dictionaries of tables, and handed to
                    ' CompareGPOModifiedSettings, which writes the findings.
                    For Each gpo In DomainGPOs
                        ishas = False
                        For Each gBacup In gpoBackUpcollections
                            If String.Compare(gpo.ID, gBacup.GPOID, True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                                Call ev_OnCollectionChange("", "Processing " & gpo.DisplayName)
                                reportGPO_Xml = gpo.GenerateReport(GPMGMTLib.GPMReportType.repHTML)
                                ' LoadGPOSettingsToCollections replaces the dictionary through
                                ' ByRef, so every pair is compared on fresh tables. A report that
                                ' fails to parse as XML throws out to the Catch below, which ends
                                ' the pass.
                                LoadGPOSettingsToCollections(reportGPO_Xml.Result.ToString(), dicDataTable_Source)
                                reportBackUp_Xml = gBacup.GenerateReport(GPMGMTLib.GPMReportType.repHTML)
                                LoadGPOSettingsToCollections(reportBackUp_Xml.Result.ToString(), dicDataTable_BackUp)
                                CompareGPOModifiedSettings(dicDataTable_Source, dicDataTable_BackUp, gpo.DisplayName, gpo.Path, strTableName, DT_rejectionforBUlkUpload, oSQLDBCon)
                                Exit For
                            End If
                        Next
                    Next
                    ' The row buffer is disposed here instead of cleared, because the modified
                    ' pass is the last of the three; rows were already flushed by the compare
                    ' methods.
                    DT_rejectionforBUlkUpload.Dispose()
                End If
            End If
        Catch ex As Exception
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(strClassName, "LookUpNewlyAddedGPO", ex.Message, 0, "")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Parses report markup as XML and turns every table element into a DataTable. Each table is
    ''' stored under a key made of its heading path, a semicolon, and the table kind from
    ''' PrepareDataTableForHTMLTag.
    ''' </summary>
    Private Sub LoadGPOSettingsToCollections(ByVal xmlData As String, ByRef dicDataTable As Dictionary(Of String, DataTable))
        Dim DataTabler As DataTable
        Dim ncollection As XmlNodeList

        Dim xmlDoc = New XmlDocument()
        ' LoadXml requires well-formed markup, and no exception is caught at this level, so a
        ' parse failure goes back to the caller.
        xmlDoc.LoadXml(xmlData)
        ncollection = xmlDoc.GetElementsByTagName("table")
        ' A new dictionary is assigned to the ByRef argument, so anything the caller held in it is
        ' discarded.
        dicDataTable = New Dictionary(Of String, DataTable)
        For Each node As XmlNode In ncollection
            Dim key As String = GeneratedKeyForDictionary(node)
            ' Tables with no container heading above them give an empty key and are skipped.
            If String.IsNullOrEmpty(key) = False Then
                PrepareDataTableForHTMLTag(node.OuterXml, DataTabler)
                ' Appending the kind keeps a one-row property table and a header-based table apart
                ' even under the same heading, and CompareGPOModifiedSettings splits the key on
                ' ";" to recover both parts.
                key = key & ";" & DataTabler.TableName
                Try
                    ' Tables that share a key are merged by appending their rows to the first one.
                    ' A row whose cell count does not fit the first table's columns throws, and
                    ' that exception is logged per table.
                    If dicDataTable.ContainsKey(key) = False Then
                        dicDataTable.Add(key, DataTabler)
                    Else
                        For Each dr As DataRow In DataTabler.Rows
                            dicDataTable(key).Rows.Add(dr.ItemArray)
                        Next
                    End If
                Catch ex As Exception
                    Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(strClassName, "LoadGPOSettingsToCollections", ex.Message, 0, "")
                End Try
            End If
        Next
    End Sub
    ''' <summary>
    ''' Diffs two dictionaries built by LoadGPOSettingsToCollections for one GPO. Keys on both sides
    ''' are compared cell by cell in DoComparetwoDataTableValues. Keys found only in the live
    ''' dictionary are written as added values, and keys found only in the backup dictionary are
    ''' written as removed values.
    ''' </summary>
    Private Sub CompareGPOModifiedSettings(ByVal srcDic As Dictionary(Of String, DataTable), ByVal backDic As Dictionary(Of String, DataTable), ByVal objectName As String, ByVal objObjectPath As String, ByVal strTablename As String, ByRef DT_rejectionforBUlkUpload As DataTable, ByRef oSQLDBCon As SqlClient.SqlConnection)
        Dim strCatagoryName As String = ""
        Dim s As StringBuilder
        Dim countUniqueType As String = ""
        For Each entry In srcDic
            ' Part 0 of the key is the heading path, used as the category; part 1 is the table
            ' kind, "1" or "2".
            strCatagoryName = entry.Key.Split(";")(0)
            countUniqueType = entry.Key.Split(";")(1)
            Dim dt = entry.Value
            ' Keys present on both sides are compared cell by cell; that method writes its own
            ' rows to the server.
            If backDic.ContainsKey(entry.Key) Then
                Dim dt_back = backDic(entry.Key)
                DoComparetwoDataTableValues(dt, dt_back, objectName, objObjectPath, strCatagoryName, strTablename, DT_rejectionforBUlkUpload, oSQLDBCon)
            Else
                For Each dr As DataRow In dt.Rows
                    Dim sValue As StringBuilder
                    Dim ssValue As String
                    ' Kind "1" tables hold one property per column, so each column becomes its own
                    ' record, with the caption as property name and the cell as the new value.
                    If countUniqueType = "1" Then
                        For i = 0 To dt.Columns.Count - 1
                            SaveAuditingReportInTable(objectName, objObjectPath, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified, mVariables.AuditTypeEnum.Added, strCatagoryName, dt.Columns.Item(i).Caption, "", dr(i).ToString, "", Now, DT_rejectionforBUlkUpload)
                        Next
                    ElseIf countUniqueType = "2" Then
                        ' Kind "2" rows become one record each: the first column forms the
                        ' property name and the rest are joined by newlines. For example, columns
                        ' Name, State, Scope and row (X, On, All) give property "Name: X" and
                        ' value "State: On" and "Scope: All" on two lines.
                        s = New StringBuilder("")
                        sValue = New StringBuilder("")
                        ssValue = ""
                        For i = 0 To dt.Columns.Count - 1
                            If String.IsNullOrEmpty(ssValue) Then
                                ssValue = dt.Columns.Item(i).Caption & ": " & dr(0).ToString
                            Else
                                If String.IsNullOrEmpty(sValue.ToString) Then
                                    sValue.Append(dt.Columns.Item(i).Caption & ": " & dr(i).ToString)
                                Else
                                    sValue.Append(vbNewLine & dt.Columns.Item(i).Caption & ": " & dr(i).ToString)
                                End If
                            End If
                        Next
                        SaveAuditingReportInTable(objectName, objObjectPath, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified, mVariables.AuditTypeEnum.Added, strCatagoryName, ssValue, "", sValue.ToString, "", Now, DT_rejectionforBUlkUpload)
                    End If
                Next
                ' Rows for this key are flushed in batches of 50 and the buffer is cleared before
                ' the next key.
                If DT_rejectionforBUlkUpload.Rows.Count > 0 Then
                    Using sqlbulk As New SqlClient.SqlBulkCopy(oSQLDBCon)
                        sqlbulk.BatchSize = 50
                        sqlbulk.DestinationTableName = "[dbo].[" & strTablename & "]"
                        sqlbulk.WriteToServer(DT_rejectionforBUlkUpload)
                    End Using
                End If
                DT_rejectionforBUlkUpload.Rows.Clear()
            End If
        Next
        ' Second sweep from the backup side: a key missing from the live dictionary means the
        ' whole table was removed, and its cells go into the old value instead of the new one.
        For Each entry In backDic
            strCatagoryName = entry.Key.Split(";")(0)
            countUniqueType = entry.Key.Split(";")(1)
            Dim dt = entry.Value
            If srcDic.ContainsKey(entry.Key) = False Then
                For Each dr As DataRow In dt.Rows
                    Dim sValue As StringBuilder
                    Dim ssValue As String
                    If countUniqueType = "1" Then
                        For i = 0 To dt.Columns.Count - 1
                            SaveAuditingReportInTable(objectName, objObjectPath, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified, mVariables.AuditTypeEnum.Removed, strCatagoryName, dt.Columns.Item(i).Caption, dr(i).ToString, "", "", Now, DT_rejectionforBUlkUpload)
                        Next
                    ElseIf countUniqueType = "2" Then
                        s = New StringBuilder("")
                        sValue = New StringBuilder("")
                        ssValue = ""
                        For i = 0 To dt.Columns.Count - 1
                            If String.IsNullOrEmpty(ssValue) Then
                                ssValue = dt.Columns.Item(i).Caption & ": " & dr(0).ToString
                            Else
                                ' The removed-side text is built in s and written as the old
                                ' value; sValue stays empty here.
                                If String.IsNullOrEmpty(s.ToString) Then
                                    s.Append(dt.Columns.Item(i).Caption & ": " & dr(i).ToString)
                                Else
                                    s.Append(vbNewLine & dt.Columns.Item(i).Caption & ": " & dr(i).ToString)
                                End If
                            End If
                        Next
                        SaveAuditingReportInTable(objectName, objObjectPath, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified, mVariables.AuditTypeEnum.Removed, strCatagoryName, ssValue, s.ToString, "", "", Now, DT_rejectionforBUlkUpload)
                    End If
                Next
                If DT_rejectionforBUlkUpload.Rows.Count > 0 Then
                    Using sqlbulk As New SqlClient.SqlBulkCopy(oSQLDBCon)
                        sqlbulk.BatchSize = 50
                        sqlbulk.DestinationTableName = "[dbo].[" & strTablename & "]"
                        sqlbulk.WriteToServer(DT_rejectionforBUlkUpload)
                    End Using
                End If
                DT_rejectionforBUlkUpload.Rows.Clear()
            End If
        Next

    End Sub
    ''' <summary>
    ''' Compares the live table (dt) with the backup table (dt_back) of one key. Kind "1" tables are
    ''' compared column by column through row 0, matching captions case-insensitively. Kind "2"
    ''' tables are compared row by row, matching rows on the first cell. Findings go into the
    ''' buffer, which is bulk-copied and cleared at the end.
    ''' </summary>
    Private Sub DoComparetwoDataTableValues(ByVal dt As DataTable, ByVal dt_back As DataTable, ByVal objObjectName As String, ByVal objObjectPath As String, ByVal strCatoryName As String, ByVal strTableName As String, ByRef DT_rejectionforBUlkUpload As DataTable, ByRef oSQLDBCon As SqlClient.SqlConnection)

        Dim sOldValue As String = ""
        Dim sNewValue As String = ""
        Dim ishas As Boolean
        Dim str As StringBuilder
        Dim str_NewvalueAdded, str_OldvalueDeleted As StringBuilder
        Dim ss As String
        Try
            ' When either table has no rows, this key produces no record at all.
            If dt.Rows.Count > 0 AndAlso dt_back.Rows.Count > 0 Then
                ' TableName carries the kind set by PrepareDataTableForHTMLTag, not a real table
                ' name.
                If dt.TableName = "1" Then
                    For i = 0 To dt_back.Columns.Count - 1
                        ishas = False
                        For j = 0 To dt.Columns.Count - 1

                            ' Captions are matched ignoring case, so a property whose name only
                            ' changed case is treated as the same property.
                            If String.Compare(dt_back.Columns(i).Caption, dt.Columns(j).Caption, True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                                ishas = True
                                sOldValue = dt_back.Rows(0)(i).ToString()
                                sNewValue = dt.Rows(0)(j).ToString()
                                ' Values are also compared ignoring case, so a value that only
                                ' changed case is not reported.
                                If String.Compare(sOldValue, sNewValue, True, Globalization.CultureInfo.InvariantCulture) = 0 Then ''means there is no change
                                    Exit For
                                End If
                                SaveAuditingReportInTable(objObjectName, objObjectPath, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified, mVariables.AuditTypeEnum.Changed, strCatoryName, dt_back.Columns.Item(i).Caption, sOldValue, sNewValue, "", Now, DT_rejectionforBUlkUpload)
                                Exit For
                            End If
                        Next
                        ' A backup property with no matching live caption is recorded as removed,
                        ' with its backup value as the old value.
                        If ishas = False Then
                            SaveAuditingReportInTable(objObjectName, objObjectPath, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified, mVariables.AuditTypeEnum.Removed, strCatoryName, dt_back.Columns.Item(i).Caption, dt_back.Rows(0)(i).ToString(), "", "", Now, DT_rejectionforBUlkUpload)
                        End If
                    Next
                    ' Reverse scan: live properties with no backup caption are recorded as added;
                    ' matched ones were handled in the first loop.
                    For i = 0 To dt.Columns.Count - 1


                        ishas = False
                        For j = 0 To dt_back.Columns.Count - 1
                            If String.Compare(dt.Columns(i).Caption, dt_back.Columns(j).Caption, True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                                ishas = True
                                Exit For
                            End If
                        Next
                        If ishas = False Then
                            SaveAuditingReportInTable(objObjectName, objObjectPath, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified, mVariables.AuditTypeEnum.Added, strCatoryName, dt.Columns.Item(i).Caption, "", dt.Rows(0)(i).ToString(), "", Now, DT_rejectionforBUlkUpload)
                        End If
                    Next
                    If DT_rejectionforBUlkUpload.Rows.Count > 0 Then
                        Using sqlbulk As New SqlClient.SqlBulkCopy(oSQLDBCon)
                            sqlbulk.BatchSize = 50
                            sqlbulk.DestinationTableName = "[dbo].[" & strTableName & "]"
                            sqlbulk.WriteToServer(DT_rejectionforBUlkUpload)
                        End Using
                    End If
                    DT_rejectionforBUlkUpload.Rows.Clear()
                ElseIf dt.TableName = "2" Then
                    ' Each backup row is looked up by its first cell among the live rows, ignoring
                    ' case; the first match is used.
                    For i = 0 To dt_back.Rows.Count - 1
                        ishas = False

                        For j = 0 To dt.Rows.Count - 1
                            If String.Compare(dt_back.Rows(i)(0).ToString, dt.Rows(j)(0).ToString, True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                                ishas = True
                                ' Cell comparison runs only when both tables have more than one
                                ' column, and only over the column positions both tables share.
                                ' For example, 3 backup columns and 2 live columns compare
                                ' positions 0 and 1.
                                If dt_back.Columns.Count > 1 Then
                                    If dt.Columns.Count > 1 Then
                                        ' Position 0 is the matching key cell, so it never differs
                                        ' and never produces a record.
                                        For k = 0 To Math.Min(dt_back.Columns.Count, dt.Columns.Count) - 1
                                            sOldValue = dt_back.Rows(i)(k).ToString
                                            sNewValue = dt.Rows(j)(k).ToString()

                                            If String.Compare(sOldValue, sNewValue, True, Globalization.CultureInfo.InvariantCulture) <> 0 Then
                                                ' The property name is the row key. Both old and new
                                                ' values are prefixed with the backup column
                                                ' caption, such as "State:Off" and "State:On".
                                                SaveAuditingReportInTable(objObjectName, objObjectPath, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified, mVariables.AuditTypeEnum.Changed, strCatoryName, dt_back.Rows(i)(0).ToString, dt_back.Columns(k).Caption & ":" & sOldValue, dt_back.Columns(k).Caption & ":" & sNewValue, "", Now, DT_rejectionforBUlkUpload)
                                            End If
                                        Next
                                    End If
                                End If
                                Exit For
                            End If
                        Next
                        ' A backup row with no live match is recorded as removed. The same
                        ' first-cell format is used as in CompareGPOModifiedSettings, with the
                        ' remaining cells joined by newlines into the old value.
                        If ishas = False Then
                            str = New StringBuilder("")
                            str_NewvalueAdded = New StringBuilder("")
                            str_OldvalueDeleted = New StringBuilder("")
                            ss = ""
                            For k = 0 To dt_back.Columns.Count - 1

                                If String.IsNullOrEmpty(ss) Then
                                    ss = dt_back.Columns(k).Caption & ": " & dt_back.Rows(i)(k).ToString
                                Else
                                    If String.IsNullOrEmpty(str_OldvalueDeleted.ToString) Then
                                        str_OldvalueDeleted.Append(dt_back.Columns(k).Caption & ": " & dt_back.Rows(i)(k).ToString)
                                    Else
                                        str_OldvalueDeleted.Append(vbNewLine & dt_back.Columns(k).Caption & ": " & dt_back.Rows(i)(k).ToString)
                                    End If

                                End If
                            Next
                            SaveAuditingReportInTable(objObjectName, objObjectPath, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified, mVariables.AuditTypeEnum.Removed, strCatoryName, ss, str_OldvalueDeleted.ToString, "", "", Now, DT_rejectionforBUlkUpload)
                        End If
                    Next

                    ' Live rows with no backup match by first cell are recorded as added, with
                    ' their remaining cells as the new value.
                    For i = 0 To dt.Rows.Count - 1
                        ishas = False
                        For j = 0 To dt_back.Rows.Count - 1
                            If String.Compare(dt.Rows(i)(0).ToString, dt_back.Rows(j)(0).ToString, True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                                ishas = True
                                Exit For
                            End If
                        Next
                        If ishas = False Then
                            str_OldvalueDeleted = New StringBuilder("")
                            str_NewvalueAdded = New StringBuilder("")
                            ss = ""
                            For k = 0 To dt.Columns.Count - 1

                                If String.IsNullOrEmpty(ss) Then
                                    ss = dt.Columns(k).Caption & ": " & dt.Rows(i)(k).ToString
                                Else
                                    If String.IsNullOrEmpty(str_NewvalueAdded.ToString) Then
                                        str_NewvalueAdded.Append(dt.Columns(k).Caption & ": " & dt.Rows(i)(k).ToString)
                                    Else
                                        str_NewvalueAdded.Append(vbNewLine & dt.Columns(k).Caption & ": " & dt.Rows(i)(k).ToString)
                                    End If

                                End If
                            Next
                            SaveAuditingReportInTable(objObjectName, objObjectPath, Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified, mVariables.AuditTypeEnum.Added, strCatoryName, ss, "", str_NewvalueAdded.ToString, "", Now, DT_rejectionforBUlkUpload)
                        End If
                    Next
                    If DT_rejectionforBUlkUpload.Rows.Count > 0 Then
                        Using sqlbulk As New SqlClient.SqlBulkCopy(oSQLDBCon)
                            sqlbulk.BatchSize = 50
                            sqlbulk.DestinationTableName = "[dbo].[" & strTableName & "]"
                            sqlbulk.WriteToServer(DT_rejectionforBUlkUpload)
                        End Using
                    End If
                    DT_rejectionforBUlkUpload.Rows.Clear()
                End If

            End If

        Catch ex As Exception
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(strClassName, "CompareGPOModifiedSettings", ex.Message, 0, "")
        End Try

    End Sub
    ''' <summary>
    ''' Appends one finding to the buffer table, filling every column of the result table. The run
    ''' fields supply the domain, host and report time, and the arguments supply the rest. A failing
    ''' row is logged and skipped, so one bad value does not stop the pass.
    ''' </summary>
    Private Sub SaveAuditingReportInTable(ByVal sObjectName As String, ByVal objectPath As String, ByVal chAuditingType As Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum, _
                                          ByVal AuditType As mVariables.AuditTypeEnum, ByVal itemCategory As String, _
                                          ByVal itemProperty As String, ByVal oldVvalue As String, ByVal newvalue As String, ByVal changeMadeBy As String, ByVal changeMadeOn As DateTime, ByRef DT_rejectionforBUlkUpload As DataTable)
        Dim drExchange As DataRow
        Dim changeType As String
        Try
            changeType = ""
            drExchange = DT_rejectionforBUlkUpload.NewRow()
            drExchange("Domain Name") = Me._Domain_Name
            drExchange("Host Name") = Me._Host_Name
            ' The run timestamp is converted to local time and formatted with the sortable "s"
            ' pattern, which drops fractional seconds.
            drExchange("ReportGenerated Date") = _dtReportGenerationTime.ToLocalTime.ToString("s")
            drExchange("Object Name") = sObjectName
            drExchange("Object Path") = objectPath
            changeType = chAuditingType.ToString
            ' Only modified findings carry a sub-type. For example, Modified with Changed gives
            ' "Modified ( Value Changed)", while Added with Unknown stays "Added".
            If chAuditingType = Pelvera.ADChangeTracker.Common.Utilities.ChangeAuditingTypeEnum.Modified AndAlso AuditType <> mVariables.AuditTypeEnum.Unknown Then
                changeType = changeType & " ( Value " & AuditType.ToString & ")"
            End If
            drExchange("Change Type") = changeType
            drExchange("Category") = itemCategory
            drExchange("Property Name") = itemProperty
            drExchange("Old Value") = oldVvalue
            drExchange("New Value") = newvalue
            drExchange("Change made by") = changeMadeBy
            drExchange("Change made on") = changeMadeOn
            ' The row is only buffered here; callers bulk-copy the buffer to the server and clear
            ' it.
            DT_rejectionforBUlkUpload.Rows.Add(drExchange)
            drExchange = Nothing
        Catch exp As Exception
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(strClassName, "SaveAuditingReportInTable", exp.Message, 0, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a heading path for a table by climbing through its enclosing container elements and
    ''' taking the text of the element just before each one. Outer headings are prepended with "/".
    ''' For example, a table in a container preceded by "B", inside a container preceded by "A",
    ''' gives "A/B". The result is empty when no container with a preceding sibling is found.
    ''' </summary>
    Private Function GeneratedKeyForDictionary(ByVal xNode As XmlNode) As String
        Dim xCNode = GetImmediateContainerParentNode(xNode)
        Dim s As String = ""
        Do While xCNode IsNot Nothing
            If xCNode.PreviousSibling IsNot Nothing Then
                If String.IsNullOrEmpty(s) Then
                    s = xCNode.PreviousSibling.InnerText()
                Else
                    s = xCNode.PreviousSibling.InnerText() & "/" & s
                End If
            End If
            ' The heading is the container's sibling, so its ancestors are the container's own
            ' ancestors. The search therefore continues upward from the container itself.
            xCNode = GetImmediateContainerParentNode(xCNode)
        Loop
        Return s
    End Function
    ''' <summary>
    ''' Returns the nearest ancestor element of xNode whose class attribute is exactly "container",
    ''' or Nothing when the climb reaches the top of the document without finding one.
    ''' </summary>
    Private Function GetImmediateContainerParentNode(ByVal xNode As XmlNode) As XmlNode
        Dim xCNode = xNode.ParentNode
        Try
            Do While xCNode IsNot Nothing
                If xCNode.NodeType = XmlNodeType.Element Then
                    If xCNode.Attributes.Count > 0 Then
                        For Each att As XmlAttribute In xCNode.Attributes
                            ' Exit Do leaves xCNode on the container itself, so the caller can
                            ' read its preceding sibling and continue climbing from it.
                            If att.Name = "class" AndAlso att.Value = "container" Then Exit Do
                        Next
                    End If
                End If
                xCNode = xCNode.ParentNode
            Loop
        Catch ex As Exception
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(strClassName, "GetImmediateContainerParentNode", ex.Message, 0, "")
        End Try
        Return xCNode
    End Function
    ''' <summary>
    ''' Turns the outer markup of one table element into a new DataTable, passed back through ByRef.
    ''' Tables with th cells become kind "2", with header columns and one row per data row. Tables
    ''' without th cells become kind "1", with one column per row's first cell and a single row
    ''' holding the second cells. Errors are logged and leave whatever was built so far.
    ''' </summary>
    Private Sub PrepareDataTableForHTMLTag(ByVal xNode As String, ByRef dtclone As DataTable)
        Try
            Dim xDoc = New XmlDocument
            Dim xNodeCollectionTh As XmlNodeList
            Dim xNodeCollectionTr As XmlNodeList
            Dim headerList = New List(Of String)
            dtclone = New DataTable
            xDoc.LoadXml(xNode)
            xNodeCollectionTh = xDoc.GetElementsByTagName("th")
            ' The presence of any th element decides the table kind, which later selects the
            ' comparison rule.
            If xNodeCollectionTh.Count > 0 Then
                dtclone.TableName = "2"
                For Each tNode As XmlNode In xNodeCollectionTh
                    ' Columns.Add with a name sets the caption to that name, so the Caption
                    ' comparisons elsewhere compare header texts.
                    dtclone.Columns.Add(tNode.InnerText)
                Next
                Dim drclone As DataRow
                Dim i, j As Integer
                xNodeCollectionTr = xDoc.GetElementsByTagName("tr")
                ' Row 0 is skipped because it holds the headers; each child of a later row fills
                ' the column at the same position. A row with more cells than headers throws and
                ' is logged.
                For i = 1 To xNodeCollectionTr.Count - 1
                    drclone = dtclone.NewRow
                    For j = 0 To xNodeCollectionTr(i).ChildNodes.Count - 1
                        drclone(j) = xNodeCollectionTr(i).ChildNodes(j).InnerText()
                    Next
                    dtclone.Rows.Add(drclone)
                Next
            Else
                ' Each tr holds a name cell and a value cell; the names become columns and the
                ' values become one row. A duplicate name makes Columns.Add throw, and the
                ' exception is logged.
                dtclone.TableName = "1"
                xNodeCollectionTr = xDoc.GetElementsByTagName("tr")
                Dim drclone As DataRow
                Dim i As Integer
                Dim newList = New List(Of String)
                For Each tNode As XmlNode In xNodeCollectionTr
                    If tNode.HasChildNodes() Then
                        dtclone.Columns.Add(tNode.FirstChild().InnerText())
                        If tNode.FirstChild().NextSibling() IsNot Nothing Then
                            ' A row without a second cell contributes an empty value, so newList
                            ' stays aligned with the columns.
                            newList.Add(tNode.FirstChild().NextSibling().InnerText())
                        Else
                            newList.Add("")
                        End If
                    End If
                Next
                ' The single row is filled by position, and newList matches the column order
                ' because both are built in the same loop.
                drclone = dtclone.NewRow
                For i = 0 To newList.Count - 1
                    drclone(i) = newList(i)
                Next
                dtclone.Rows.Add(drclone)
            End If
        Catch ex As Exception
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(strClassName, "PrepareDataTableForHTMLTag", ex.Message, 0, "")
        End Try
    End Sub
#End Region
End Class
End Namespace
