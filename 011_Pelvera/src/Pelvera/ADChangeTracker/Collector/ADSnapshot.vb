Imports System.IO
Imports System.DirectoryServices
Imports System.Data.SqlClient
Imports System.Text
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Utilities
Imports Pelvera.ADChangeTracker.Utility
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Security.Cryptography.X509Certificates

Namespace Pelvera.ADChangeTracker.Collector
    Public Class ADSnapshot

        Implements mFunctions.IAuditingDataCollector
        ''' <summary>
        ''' Source name passed to WriteToLog, so logged errors identify this class.
        ''' </summary>
        Private Const strThisFileName As String = "Collector.ADSnapshot"

#Region "Properties"
        ''' <summary>
        ''' Used only in progress messages and as the Domain Name key in the USN settings file.
        ''' </summary>
        Public Property DomainName() As String
            Get
                Return m_DomainName
            End Get
            Set(value As String)
                m_DomainName = value
            End Set
        End Property
        ''' <summary>
        ''' Server part of every LDAP path built here, of the rootDSE read for the highest USN, and
        ''' of the key under which that USN is saved.
        ''' </summary>
        Public Property HostName() As String
            Get
                Return m_HostName
            End Get
            Set(value As String)
                m_HostName = value
            End Set
        End Property

        Public Property UserName() As String
            Get
                Return m_UserName
            End Get
            Set(value As String)
                m_UserName = value
            End Set
        End Property
        ''' <summary>
        ''' Passed with UserName to every directory bind made by this class, always with Secure
        ''' authentication.
        ''' </summary>
        Public Property Password() As String
            Get
                Return m_Password
            End Get
            Set(value As String)
                m_Password = value
            End Set
        End Property
        Public Property AuditingScope() As String()
            Get
                Return m_AuditingScope
            End Get
            Set(value As String())
                m_AuditingScope = value
            End Set
        End Property
        ''' <summary>
        ''' Read in parallel with AuditingScope by index: entry i picks a Subtree (True) or OneLevel
        ''' (False) search for scope entry i, so this array must be at least as long as
        ''' AuditingScope.
        ''' </summary>
        Public Property IncludeSubContainers() As Boolean()
            Get
                Return m_IncludeSubContainers
            End Get
            Set(value As Boolean())
                m_IncludeSubContainers = value
            End Set
        End Property
        Private m_DomainName As String
        Private m_HostName As String
        Private m_UserName As String
        Private m_Password As String
        Private m_AuditingScope() As String
        Private m_IncludeSubContainers() As Boolean
#End Region
        ''' <summary>
        ''' Starting USN for the search filter; -1 means a full collection with no uSNChanged
        ''' clause.
        ''' </summary>
        Private USNValue As Int64
        ''' <summary>
        ''' Target table; it is dropped at the start of PrepareReport and recreated from the first
        ''' non-empty search result.
        ''' </summary>
        Private SQLTableName As String
        ''' <summary>
        ''' Set True by any failed bind or search during a run; while it is set, the highest USN is
        ''' not saved.
        ''' </summary>
        Private m_CollectionFailed As Boolean
        ''' <summary>
        ''' Progress callback; going by its calls here, the first argument carries run-level status
        ''' text and the second per-object detail.
        ''' </summary>
        Private UpdateProgress As OnCollectionChangeEventHandler
        ''' <summary>
        ''' Column definition text built by FormSQLTableCreationQuery through its ForEach callback
        ''' FormSQLColumnDefinition, then read by the CREATE or ALTER statement.
        ''' </summary>
        Private stbColumnDefinition As StringBuilder
        ''' <summary>
        ''' Key compared by GetLastColumnNameExists. List.Exists takes a one-argument predicate, so
        ''' callers store the wanted name here first; any call in between that reassigns it changes
        ''' what the predicate matches.
        ''' </summary>
        Private strLastColumnNameWorkedOn As String = ""
        Dim lstADObjectType As List(Of Date) = Nothing

        'This Method is used to get all AD related information and store it into the SQL table
        Public Sub CollectADSnapShot(eventHandler As OnCollectionChangeEventHandler, HighestUSNValue As Int64, strTableName As String)
            Try
                USNValue = HighestUSNValue
                SQLTableName = strTableName
                UpdateProgress = eventHandler
                PrepareReport()
            Catch ex As Exception
                WriteToLog(strThisFileName, "CollectADSnapShot", ex.Message, 0, "")
            Finally
            End Try
        End Sub
        'This Method is used to get all AD related information and store it into the SQL table
        Public Sub CollectADSnapShot(eventHandler As OnCollectionChangeEventHandler, strTableName As String)
            ' Passes -1 as the USN, which makes GetFilterString return the unfiltered
            ' (objectclass=*) and makes PrepareReport announce a first full collection.
            Try
                CollectADSnapShot(eventHandler, -1, strTableName)
            Catch

            End Try
        End Sub

        ''' <summary>
        ''' With On Error Resume Next, a failing statement is skipped and the run continues;
        ''' failures of the directory searches themselves are tracked through m_CollectionFailed.
        ''' </summary>
        Public Sub PrepareReport() Implements mFunctions.IAuditingDataCollector.PrepareReport
            On Error Resume Next
            Dim SqlConn As SqlConnection
            Dim ou As String = ""
            SqlConn = Nothing

            Dim domainNamingContext As String = ""
            Dim filterString As String

            UpdateProgress("Collecting Active Directory changes from the domain " & Quotes(m_DomainName.ToUpper) & "...", "")

            If USNValue = -1 Then
                UpdateProgress(String.Format("Collecting all Active Directory data for the very first time on '{0}'." & "This may take several minutes depending on the size of your Active Directory. Please wait...", m_DomainName.ToUpper), "")
            End If


            ' Built once and reused for every scope container; it is later wrapped for the
            ' deleted-object pass.
            filterString = GetFilterString(USNValue)

            ' Fills domainNamingContext through its last argument; that value is the search root
            ' for the deleted-object pass and for the whole-domain search when no scope is set.
            GetDefaultNamingContext(m_HostName, m_UserName, m_Password, domainNamingContext)
            Dim dbName As String = SQLDBName
            Dim serverName As String = ""


            Dim ErrorDescription As String = ""
            ' Everything below runs only when the SQL connection opened, including saving the USN.
            If Pelvera.ADChangeTracker.Common.Database.OpenSQLConnection(dbName, SqlConn, serverName, ErrorDescription) = True Then
                ' The USN is read from the host before collection and, when every search succeeded,
                ' saved per domain and host pair, so the next run filters from this value.
                Dim highestusnValue As Long = GetHighestUSNValue(m_HostName, m_UserName, m_Password)
                ' Reset for this run, so a failure from an earlier call does not block saving.
                m_CollectionFailed = False
                'Drop the table if already exists
                If Pelvera.ADChangeTracker.Common.Database.DoesTableExistsInDatabase(SqlConn, SQLTableName) = True Then
                    ' Dropping the table means it holds only objects found in this run; the first
                    ' non-empty search recreates it with columns for its attributes.
                    Pelvera.ADChangeTracker.Common.Database.ExecuteQuery("DROP TABLE [" & EscapeSqlName(SQLTableName) & "]", SqlConn, "PrepareReport")
                End If


                'from the given Audit scope Selected Container list and their descendents, get the directoryEntry object and call the method to get the object details 
                If m_AuditingScope IsNot Nothing AndAlso m_AuditingScope.Length > 0 Then

                    For i As Integer = 0 To m_AuditingScope.Length - 1
                        ou = "LDAP://" & m_HostName & "/" & m_AuditingScope(i)

                        ' An empty entry is skipped without marking the run as failed.
                        If (Not String.IsNullOrEmpty(m_AuditingScope(i))) Then
                            'from the given Audit scope Selected Container list and their descendents get the details
                            GetAllADObjectDetails(filterString, ou, m_IncludeSubContainers(i), SqlConn)
                        End If
                    Next

                    ' After the scope loop, deleted objects are searched by a subtree search from
                    ' the domain naming context rather than from the selected containers.
                    ou = domainNamingContext


                    ' Example: an incremental run gives
                    ' (&(&(objectclass=*)(uSNChanged>=5001))(isdeleted=TRUE)), and a full run
                    ' gives (&(objectclass=*)(isdeleted=TRUE)).
                    filterString = "(&" & filterString & "(isdeleted=TRUE))"

                    'get the Deleted objects present in the Active Directory
                    If (Not String.IsNullOrEmpty(ou)) Then
                        GetAllADObjectDetails(filterString, ou, True, SqlConn)
                    End If
                Else
                    ' With no scope configured, the whole naming context is searched as one
                    ' subtree, with no separate deleted-object pass.
                    ou = domainNamingContext
                    If (Not String.IsNullOrEmpty(ou)) Then
                        GetAllADObjectDetails(filterString, ou, True, SqlConn)
                    End If
                End If
                ' Skipping the save on failure keeps the previously stored USN, so the stored
                ' value does not move past objects that a failed search missed.
                If Not m_CollectionFailed Then
                    SaveHighestUSNSettings(m_DomainName, m_HostName, highestusnValue, Now)
                End If

                Pelvera.ADChangeTracker.Common.Database.CloseSQLCOnnection(SqlConn)
            End If

        End Sub
        ''' <summary>
        ''' For any value of 0 or more, adds a uSNChanged lower bound one above it, so objects at
        ''' exactly that USN are not collected again; -1 or lower returns the match-everything
        ''' filter.
        ''' </summary>
        Private Function GetFilterString(usnValue As Long) As String
            'Prepare filter to search AD object and  get generalised filter string  
            If usnValue > -1 Then
                ' Example: 5000 gives (&(objectclass=*)(uSNChanged>=5001)).
                Return "(&(objectclass=*)(uSNChanged>=" & usnValue + 1 & "))"
            Else
                Return "(objectclass=*)"
            End If
        End Function

        ''' <summary>
        ''' Runs one directory search rooted at ou, makes sure the SQL table has a column for every
        ''' attribute found, and hands the results to SaveADSnapShot. On Error Resume Next lets each
        ''' step fail alone; a failed bind or search marks m_CollectionFailed instead of stopping
        ''' the run.
        ''' </summary>
        Private Sub GetAllADObjectDetails(filterString As String, ou As String, includeSubTree As Boolean, ByRef conAD As SqlConnection)
            On Error Resume Next
            Dim de As DirectoryEntry = Nothing
            Dim slctProperties() As String = {}

            If mFunctions.OpenDirectoryEntryObject(ou, m_UserName, m_Password, AuthenticationTypes.Secure, de) = True Then
                ' Requesting owner, group, DACL and SACL lets ntSecurityDescriptor return all its
                ' sections, which SaveADSnapShot converts with AccessControlSections.All.
                de.Options.SecurityMasks = SecurityMasks.Owner Or SecurityMasks.Group Or SecurityMasks.Dacl Or SecurityMasks.Sacl
                With de
                    'Added SACL bit in SecurityMasks and refresh cache with ntSecurityDescriptor property
                    .RefreshCache(New String() {"ntSecurityDescriptor"})
                End With
                Dim objSearcher As New DirectorySearcher(de)
                Dim objResults As SearchResultCollection
                Dim lstDistinctPropertyNames As List(Of String) = Nothing
                Dim lstNewColumnNames As List(Of String)

                ' A True includeSubTree searches the whole subtree under ou; False searches only
                ' its direct children.
                If mFunctions.OpenDirectorySearcher(de, IIf(includeSubTree = True, SearchScope.Subtree, SearchScope.OneLevel), Nothing, filterString, objSearcher) = True Then

                    ' Tombstone lets the search return deleted objects, which the isdeleted pass
                    ' relies on.
                    ' Set late bound: Mono's searcher lacks both members, and the missing member then
                    ' fails here alone (resumed) instead of the whole method.
                    CObj(objSearcher).Tombstone = True
                    CObj(objSearcher).SecurityMasks = SecurityMasks.Owner Or SecurityMasks.Group Or SecurityMasks.Dacl Or SecurityMasks.Sacl
                End If
                ' Clearing Err first means the check after Count reflects only this search, not an
                ' earlier resumed error.
                Err.Clear()
                objResults = objSearcher.FindAll()
                ' FindAll may defer the search until the results are read, so Count runs it here and
                ' a failed search shows in Err before the results are used.
                Dim resultCount As Integer = objResults.Count
                If Err.Number <> 0 Then m_CollectionFailed = True
                ' Results are processed only when at least one object matched; an empty search
                ' leaves the table untouched and does not count as a failure.
                If (objResults IsNot Nothing AndAlso objResults.Count > 0) Then
                    ' Columns come from the union of attribute names across all results plus the
                    ' fixed extra names, so every attribute stored for a row has a column.
                    GetColumnNamesForSQLTable(objResults, lstDistinctPropertyNames)
                    ' The first non-empty search of a run creates the table; later searches only
                    ' add missing columns.
                    If (Not Database.DoesTableExistsInDatabase(conAD, SQLTableName)) Then '- check if table exists in the database
                        FormSQLTableCreationQuery(lstDistinctPropertyNames)
                        Dim strSqlQuery As String = "CREATE TABLE [" & EscapeSqlName(SQLTableName) & "] (" & stbColumnDefinition.ToString & ")"
                        Database.ExecuteQuery(strSqlQuery.ToString, conAD, "GetADSnapShot")
                    Else
                        lstNewColumnNames = Nothing
                        ' Compares against the table's current columns case-insensitively. If it
                        ' fails before building its list, lstNewColumnNames stays Nothing,
                        ' FormSQLTableCreationQuery logs the resulting error and no ALTER runs.
                        FindNewColumnNames(lstDistinctPropertyNames, SQLTableName, conAD, lstNewColumnNames)
                        FormSQLTableCreationQuery(lstNewColumnNames)
                        If (lstNewColumnNames IsNot Nothing AndAlso lstNewColumnNames.Count > 0) Then
                            ' One ADD takes several comma-separated definitions, e.g. ADD [mail]
                            ' nvarchar(256), [info] nvarchar(1024).
                            Dim strSqAddColumn As String = "ALTER TABLE [" & EscapeSqlName(SQLTableName) & "] ADD " & stbColumnDefinition.ToString
                            Database.ExecuteQuery(strSqAddColumn.ToString, conAD, "PrepareReport")
                        End If
                    End If
                    SaveADSnapShot(SQLDBName, SQLTableName, conAD, objResults)
                    ' Set to Nothing after disposing, so the cleanup below does not dispose it a
                    ' second time.
                    objResults.Dispose()
                    objResults = Nothing

                End If
                ' Disposes the collection only when the block above did not process it.
                If objResults IsNot Nothing Then objResults.Dispose()
                objSearcher.Dispose()
                de.Dispose()
            Else
                m_CollectionFailed = True
            End If

        End Sub

        ''' <summary>
        ''' Builds the full column list: every attribute name in the results, the computed
        ''' account-control name, the Terminal Services names that SaveADSnapShot fills from the
        ''' native user object, and then isdeleted and objectcategory if they are missing. The last
        ''' two are added so those columns exist even when this result set has no such attribute.
        ''' </summary>
        Private Sub GetColumnNamesForSQLTable(arrPropertyCollection As SearchResultCollection, ByRef listDistinctPropertyNames As List(Of String))
            'Below Method is used to Get Distinct column names from a given search result collection
            Try
                CollectDistinctPropertyNames(arrPropertyCollection, listDistinctPropertyNames)
                AddComputedPropertyNames(listDistinctPropertyNames)
                AddTerminalServicesPropertyNames(listDistinctPropertyNames)

                strLastColumnNameWorkedOn = "isdeleted" 'collect the column name to check if it exists
                ' Exists with GetLastColumnNameExists makes this check case-insensitive, unlike
                ' List.Contains.
                If (Not listDistinctPropertyNames.Exists(AddressOf GetLastColumnNameExists)) Then
                    listDistinctPropertyNames.Add("isdeleted")
                End If

                strLastColumnNameWorkedOn = "objectcategory"
                If (Not listDistinctPropertyNames.Exists(AddressOf GetLastColumnNameExists)) Then
                    listDistinctPropertyNames.Add("objectcategory")
                End If
            Catch ex As Exception
                WriteToLog(strThisFileName, "GetColumnNamesForSQLTable", ex.Message, 0, "")
            End Try
        End Sub

        ''' <summary>
        ''' Replaces the caller's list with a new one. Names keep their first-seen order, and
        ''' Contains compares them case-sensitively, so two names differing only in case would both
        ''' be kept.
        ''' </summary>
        Private Sub CollectDistinctPropertyNames(arrPropertyCollection As SearchResultCollection, ByRef listDistinctPropertyNames As List(Of String))
            Try
                Dim propName As String
                Dim objResult As SearchResult

                listDistinctPropertyNames = New List(Of String)
                'Loop through each row in the Search result Object and pick only distinct Property names
                For Each objResult In arrPropertyCollection
                    For Each propName In objResult.Properties.PropertyNames
                        If Not listDistinctPropertyNames.Contains(propName) Then listDistinctPropertyNames.Add(propName)
                    Next
                Next
            Catch ex As Exception
                WriteToLog(strThisFileName, "CollectDistinctPropertyNames", ex.Message, 0, "")
            End Try
        End Sub

        ''' <summary>
        ''' SaveADSnapShot reads this attribute per object with RefreshCache rather than from the
        ''' search result, so its column is added here.
        ''' </summary>
        Private Sub AddComputedPropertyNames(ByRef lstDistinctPropertyNames As List(Of String))
            Try
                'Add Minimum Number of Computed Properties to the query 
                If (lstDistinctPropertyNames IsNot Nothing) Then
                    lstDistinctPropertyNames.AddRange(New String() {"msds-user-account-control-computed"})
                End If
            Catch ex As Exception
                WriteToLog(strThisFileName, "AddComputedPropertyNames", ex.Message, 0, "")
            End Try
        End Sub

        ''' <summary>
        ''' These names match the columns SaveADSnapShot sets from the native Terminal Services
        ''' interface; they are added without a duplicate check.
        ''' </summary>
        Private Sub AddTerminalServicesPropertyNames(ByRef lstDistinctPropertyNames As List(Of String))
            Try
                If (lstDistinctPropertyNames IsNot Nothing) Then
                    lstDistinctPropertyNames.AddRange(New String() {"TerminalServicesProfilePath", "TerminalServicesHomeDirectory", "TerminalServicesHomeDrive", "AllowLogon", "EnableRemoteControl", "MaxDisconnectionTime", "MaxConnectionTime", "MaxIdleTime", "BrokenConnectionAction", "ReconnectionAction", "TerminalServicesInitialProgram", "TerminalServicesWorkDirectory", "ConnectClientDrivesAtLogon", "ConnectClientPrintersAtLogon", "DefaultToMainPrinter"})
                End If
            Catch ex As Exception
                WriteToLog(strThisFileName, "AddTerminalServicesPropertyNames", ex.Message, 0, "")
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds stbColumnDefinition from scratch, one definition per name, then trims the
        ''' trailing separator. Example: {c, mail, carLicense} gives [c] nvarchar(7), [mail]
        ''' nvarchar(256), [carLicense] nvarchar(max). An empty list leaves the text empty; a
        ''' Nothing list throws on Count, and the error is logged.
        ''' </summary>
        Private Sub FormSQLTableCreationQuery(ByRef listColumnList As List(Of String))
            Try
                stbColumnDefinition = New StringBuilder("")
                If (listColumnList.Count > 0) Then
                    listColumnList.ForEach(AddressOf FormSQLColumnDefinition) 'added line for performance improvement
                End If

                ' Each definition ends with ", ", so only the final one needs trimming.
                If Not String.IsNullOrEmpty(stbColumnDefinition.ToString) AndAlso stbColumnDefinition.ToString.EndsWith(", ") Then
                    stbColumnDefinition.Remove(stbColumnDefinition.Length - 2, 2) 'remove last "," and " " from the string
                End If
            Catch ex As Exception
                WriteToLog(strThisFileName, "FormSQLTableCreationQuery", ex.Message, 0, "")
            End Try
        End Sub

        ''' <summary>
        ''' Takes the length from the first size list that contains the name, compared
        ''' case-insensitively and tried from 7 up to 2048; names found in no list get
        ''' nvarchar(max). Example: proxyAddresses is found only in the 1123 list. It sets the
        ''' shared key, so it must not run between another caller's assignment and that caller's
        ''' Exists call.
        ''' </summary>
        Private Sub FormSQLColumnDefinition(strColumnName As String) 'Build sql query to add new columns to existing sqltable.
            Dim strDataType As String = ""

            strLastColumnNameWorkedOn = strColumnName

            If GetAttributesHavingMaxLength(AttributeMaxLength.AttributeOfLength7).Exists(AddressOf GetLastColumnNameExists) Then
                strDataType = "7"
            ElseIf GetAttributesHavingMaxLength(AttributeMaxLength.AttributeOfLength16).Exists(AddressOf GetLastColumnNameExists) Then
                strDataType = "16"
            ElseIf GetAttributesHavingMaxLength(AttributeMaxLength.AttributeOfLength40).Exists(AddressOf GetLastColumnNameExists) Then
                strDataType = "40"
            ElseIf GetAttributesHavingMaxLength(AttributeMaxLength.AttributeOfLength65).Exists(AddressOf GetLastColumnNameExists) Then
                strDataType = "65"
            ElseIf GetAttributesHavingMaxLength(AttributeMaxLength.AttributeOfLength128).Exists(AddressOf GetLastColumnNameExists) Then
                strDataType = "128"
            ElseIf GetAttributesHavingMaxLength(AttributeMaxLength.AttributeOfLength256).Exists(AddressOf GetLastColumnNameExists) Then
                strDataType = "256"
            ElseIf GetAttributesHavingMaxLength(AttributeMaxLength.AttributeOfLength1024).Exists(AddressOf GetLastColumnNameExists) Then
                strDataType = "1024"
            ElseIf GetAttributesHavingMaxLength(AttributeMaxLength.AttributeOfLength1123).Exists(AddressOf GetLastColumnNameExists) Then
                strDataType = "1123"
            ElseIf GetAttributesHavingMaxLength(AttributeMaxLength.AttributeOfLength2048).Exists(AddressOf GetLastColumnNameExists) Then
                strDataType = "2048"
            Else
                strDataType = "max"
            End If

            ' The name is bracket-quoted with any ] doubled, so names with hyphens such as
            ' msds-user-account-control-computed become valid column names.
            stbColumnDefinition.Append("[" & EscapeSqlName(strColumnName) & "] nvarchar(" & strDataType & "), ")
        End Sub

        ''' <summary>
        ''' Loads the target table's schema, then builds one DataRow per result whose last object
        ''' class is selected, converting each returned attribute to a string. Rows go to SQL Server
        ''' through SqlBulkCopy in groups of 1000. An error jumps to ErrorHandler, which logs it and
        ''' resumes after the failing statement, so one bad attribute does not lose the row.
        ''' </summary>
        Private Sub SaveADSnapShot(DbName As String, SQLTableName As String, ByRef conn As SqlConnection, ByRef objResults As SearchResultCollection)
            On Error GoTo ErrorHandler
            Dim objResult As SearchResult
            Dim rowSqlRecord As DataRow
            Dim strProp As String
            Dim rowCount As Integer
            Dim tblADSnapShot As DataTable
            Dim listValues As List(Of String) = Nothing
            Dim listMultiValuedSimpleFields As List(Of String) = Nothing
            Dim listMultiValuedCertFields As List(Of String)
            Dim listSelectedObjects As List(Of String)
            Dim objectClass As String = ""

            ' Names of multi-valued attributes whose values are joined with line breaks instead of
            ' being run together.
            listMultiValuedSimpleFields = mFunctions.GetAllSimpleMultiValuedFields()
            listMultiValuedCertFields = mFunctions.GetAllCriticalMultiValuedFields()

            ' Object classes whose objects become rows; they are matched case-insensitively.
            GetSelectedObjectList(listSelectedObjects)
            ' WHERE 1=2 returns no rows, only the columns, so new rows get the table's exact
            ' schema and column names.
            tblADSnapShot = Database.OpenDataTableWithQuery("SELECT * FROM [" & EscapeSqlName(SQLTableName) & "] WHERE 1=2", conn, "SaveADSnapShot") 'get column details from the table
            If (tblADSnapShot IsNot Nothing) Then
                For Each objResult In objResults
                    rowSqlRecord = tblADSnapShot.NewRow
                    UpdateProgress("", "Processing " & objResult.Properties("Name")(0))
                    objectClass = Nothing
                    'read object class details and filter ADR report 
                    Dim objClassBuilder As New StringBuilder("")
                    Dim strObjectClass() As String
                    ' The last value is taken as the class, e.g. {top, person,
                    ' organizationalPerson, user} gives user.
                    ReDim strObjectClass(objResult.Properties("objectclass").Count - 1)
                    objResult.Properties("objectclass").CopyTo(strObjectClass, 0)
                    objectClass = objClassBuilder.Append(strObjectClass(strObjectClass.Length - 1)).ToString
                    strObjectClass = Nothing
                    strLastColumnNameWorkedOn = objectClass
                    ' Objects of other classes get no row and do not count toward the 1000-row
                    ' batch.
                    If (listSelectedObjects.Exists(AddressOf GetLastColumnNameExists) = True) Then
                        For Each strProp In objResult.Properties.PropertyNames
                            Dim stbConcatenatedValue As New StringBuilder("")
                            ' Set again here because the multi-valued check below matches on the
                            ' current property name.
                            strLastColumnNameWorkedOn = strProp
                            'read column details, read the value of the property(array) and change the type to string 
                            If String.Compare(strProp, "objectguid", True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                                Dim guidBytes As Object = objResult.Properties("objectGuid")(0)
                                ' Mono's searcher gives binary values as decoded text only; there a GUID
                                ' hashed from that text stands for the object, the same on every run.
                                If TypeOf guidBytes Is String Then guidBytes = Security.Cryptography.MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(CStr(guidBytes)))
                                ' The 16 bytes become the usual hyphenated GUID text, which fits
                                ' the 65-character column given to objectguid.
                                Dim guidValue As New System.Guid(DirectCast(guidBytes, Byte()))
                                stbConcatenatedValue.Append(guidValue.ToString())
                            ElseIf String.Compare(strProp, "objectsid", True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                                ' Converts the binary SID to its S-1-... string form.
                                Dim sid As New SecurityIdentifier(DirectCast(objResult.Properties("objectsid")(0), Byte()), 0)
                                stbConcatenatedValue.Append(sid.ToString())
                            ElseIf String.Compare(strProp, "primarygroupid", True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                                ' The primary group SID is the object's own SID with its last part
                                ' replaced by primarygroupid; example: S-1-5-21-10-20-30-1105 with
                                ' 513 gives S-1-5-21-10-20-30-513.
                                Dim sid As New SecurityIdentifier(DirectCast(objResult.Properties("objectsid")(0), [Byte]()), 0)
                                Dim parsedSid As String = sid.ToString().Remove(sid.ToString().LastIndexOf("-") + 1) & objResult.Properties("primarygroupid")(0)
                                stbConcatenatedValue.Append(parsedSid)
                            ElseIf String.Compare(strProp, "objectclass", True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                                Dim strObjectClassTxt() As String
                                ReDim strObjectClassTxt(objResult.Properties("objectclass").Count - 1)
                                objResult.Properties("objectclass").CopyTo(strObjectClassTxt, 0)
                                ' Stores only the last class value, the same value used for
                                ' filtering above.
                                stbConcatenatedValue.Append(strObjectClassTxt(strObjectClassTxt.Length - 1))
                                strObjectClassTxt = Nothing
                            ElseIf String.Compare(strProp, "securityProtocol", True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                                Dim protocol(3) As Byte
                                protocol = CType(objResult.Properties.Item(strProp)(0), [Byte]())
                                ' Only the byte at index 3 of the first value is stored, as its
                                ' decimal number.
                                stbConcatenatedValue.Append(protocol(3))
                                protocol = Nothing
                            ElseIf (String.Compare(strProp, "ntSecurityDescriptor", True, System.Globalization.CultureInfo.InvariantCulture) = 0) OrElse (String.Compare(strProp, "msExchMailboxSecurityDescriptor", True, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
                                Dim bytNtSecurityDescriptor As Byte() = Nothing
                                bytNtSecurityDescriptor = CType(objResult.Properties.Item(strProp)(0), [Byte]())
                                Dim identity As ActiveDirectorySecurity = New ActiveDirectorySecurity()
                                If (bytNtSecurityDescriptor IsNot Nothing) Then
                                    identity.SetSecurityDescriptorBinaryForm(bytNtSecurityDescriptor, AccessControlSections.All)
                                    Dim strSecurityDescriptor As String = identity.GetSecurityDescriptorSddlForm(AccessControlSections.All)
                                    stbConcatenatedValue.Append(strSecurityDescriptor)
                                End If
                            ElseIf (listMultiValuedSimpleFields.Exists(AddressOf GetLastColumnNameExists) OrElse listMultiValuedCertFields.Exists(AddressOf GetLastColumnNameExists)) Then
                                ' Each certificate is parsed and only its subject is stored, one
                                ' per line.
                                If (String.Compare(strProp, "userCertificate", True, System.Globalization.CultureInfo.InvariantCulture) = 0) Then 'handling userCertificate type attributes which holds multiple values having different length
                                    For Each value As Object In objResult.Properties(strProp)
                                        Dim ByteArr As Byte() = CType(value, Byte())
                                        Dim cert As X509Certificate2 = New X509Certificate2(ByteArr)
                                        If (stbConcatenatedValue.Length > 0) Then
                                            stbConcatenatedValue.Append(vbCrLf + cert.Subject)
                                        Else
                                            stbConcatenatedValue.Append(cert.Subject)
                                        End If
                                    Next
                                Else 'handling for other multi valued attributes common to users, groups etc.
                                    ' Values are joined with CRLF, e.g. two proxyAddresses values
                                    ' become two lines in one cell.
                                    For Each value As Object In objResult.Properties(strProp)
                                        If (stbConcatenatedValue.Length > 0) Then
                                            stbConcatenatedValue.Append(vbCrLf + value.ToString)
                                        Else
                                            stbConcatenatedValue.Append(value.ToString)
                                        End If
                                    Next
                                End If
                            Else

                                ' For all other attributes every value is appended with no
                                ' separator, so a multi-valued attribute missing from both lists
                                ' has its values run together.
                                For Each value As Object In objResult.Properties(strProp)
                                    ' Mono hands whenChanged and whenCreated back as their GeneralizedTime text, where
                                    ' .NET gives the DateTime (UTC).
                                    If TypeOf value Is String AndAlso (String.Compare(strProp, "whenChanged", True) = 0 OrElse String.Compare(strProp, "whenCreated", True) = 0) Then value = DateTime.ParseExact(CStr(value), "yyyyMMddHHmmss.0Z", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal)
                                    stbConcatenatedValue.Append(value.ToString)
                                Next

                            End If
                            ' The column exists because the table was built or widened from these
                            ' same results; a missing column raises an error that the handler logs
                            ' before resuming.
                            rowSqlRecord(strProp) = stbConcatenatedValue.ToString()
                        Next
                        Dim IsObjectDeleted As Boolean = False
                        ' For deleted objects only the attributes returned by the search are
                        ' stored; the computed flag and the Terminal Services columns are filled
                        ' only for live objects.
                        If objResult.Properties.Contains("isdeleted") AndAlso objResult.Properties("isdeleted")(0) = True Then
                            IsObjectDeleted = True
                        End If
                        If IsObjectDeleted = False Then
                            ' A separate bind per live object is needed because the computed
                            ' attribute comes from RefreshCache, not from the search.
                            Dim deResult As DirectoryEntry = objResult.GetDirectoryEntry()
                            Dim returnUAC As Integer
                            Dim UACvalue As String

                            UACvalue = "msds-user-account-control-computed"
                            With deResult
                                .RefreshCache(New String() {UACvalue})
                            End With
                            ' If the attribute has no value, Value is Nothing and CInt gives 0.
                            returnUAC = CInt(deResult.Properties(UACvalue).Value)
                            rowSqlRecord(UACvalue) = returnUAC.ToString()

                            ' This handler replaces ErrorHandler for the rest of the call, so from
                            ' here on, in this row and later rows, a failed COM cast or property
                            ' read is skipped without being logged.
                            On Error Resume Next
                            ' When the cast to the user interface fails, usrnative stays Nothing
                            ' and the Terminal Services columns stay empty.
                            Dim usrnative As ActiveDs.IADsUser = CType(deResult.NativeObject, ActiveDs.IADsUser)
                            If usrnative IsNot Nothing Then
                                Dim exSnap As TSUSEREXLib.IADsTSUserEx = CType(usrnative, TSUSEREXLib.IADsTSUserEx)
                                rowSqlRecord("TerminalServicesProfilePath") = exSnap.TerminalServicesProfilePath
                                rowSqlRecord("TerminalServicesHomeDirectory") = exSnap.TerminalServicesHomeDirectory
                                rowSqlRecord("TerminalServicesHomeDrive") = exSnap.TerminalServicesHomeDrive
                                rowSqlRecord("AllowLogon") = exSnap.AllowLogon
                                rowSqlRecord("EnableRemoteControl") = exSnap.EnableRemoteControl
                                rowSqlRecord("MaxDisconnectionTime") = exSnap.MaxDisconnectionTime
                                rowSqlRecord("MaxConnectionTime") = exSnap.MaxConnectionTime
                                rowSqlRecord("MaxIdleTime") = exSnap.MaxIdleTime
                                rowSqlRecord("BrokenConnectionAction") = exSnap.BrokenConnectionAction
                                rowSqlRecord("ReconnectionAction") = exSnap.ReconnectionAction
                                rowSqlRecord("TerminalServicesInitialProgram") = exSnap.TerminalServicesInitialProgram
                                rowSqlRecord("TerminalServicesWorkDirectory") = exSnap.TerminalServicesWorkDirectory
                                rowSqlRecord("ConnectClientDrivesAtLogon") = exSnap.ConnectClientDrivesAtLogon
                                rowSqlRecord("ConnectClientPrintersAtLogon") = exSnap.ConnectClientPrintersAtLogon
                                rowSqlRecord("DefaultToMainPrinter") = exSnap.DefaultToMainPrinter
                                exSnap = Nothing
                                usrnative = Nothing
                            End If
                            ' Released per object so binds do not pile up over a large result set.
                            deResult.Dispose()
                        End If

                        tblADSnapShot.Rows.Add(rowSqlRecord) 'add the row collection to datatable
                        rowSqlRecord = Nothing

                        ' Counts only rows added since the last bulk copy.
                        rowCount += 1
                        'Need to do Bulk copy when limit reached so that application performance improves.
                        If (rowCount = 1000) Then
                            ' At 1000 rows the table is written in batches of 50 and then cleared,
                            ' which caps the rows held in memory; 2500 matching objects give
                            ' writes of 1000, 1000 and a final 500.
                            Using bulkcopy As New SqlBulkCopy(conn)
                                bulkcopy.BatchSize = 50
                                bulkcopy.DestinationTableName = "[dbo].[" & EscapeSqlName(SQLTableName) & "]"
                                bulkcopy.WriteToServer(tblADSnapShot) 'write values from the datatable to the adchangeDB
                            End Using

                            tblADSnapShot.Rows.Clear() 'clear the datatable 
                            rowCount = 0

                        End If
                    End If
                Next
                'Write the rows which are not yet bulkcopied into table because rowCount has not reached 1000
                If (tblADSnapShot.Rows.Count > 0) Then
                    ' Writes the rows left after the last full group of 1000.
                    If rowCount > 0 Then
                        Using bulkcopy As New SqlBulkCopy(conn)
                            bulkcopy.BatchSize = 50
                            bulkcopy.DestinationTableName = "[dbo].[" & EscapeSqlName(SQLTableName) & "]"
                            bulkcopy.WriteToServer(tblADSnapShot)
                        End Using
                    End If
                End If
                tblADSnapShot.Dispose()
            End If
            Exit Sub
ErrorHandler:
            ' Logs the error and continues at the statement after the one that failed.
            WriteToLog(strThisFileName, "SaveADSnapShot", Err.Description, 0, "")
            Resume Next
        End Sub

        ''' <summary>
        ''' Predicate for List.Exists: compares each item with strLastColumnNameWorkedOn, ignoring
        ''' case under the invariant culture, so ObjectGUID matches objectguid.
        ''' </summary>
        Private Function GetLastColumnNameExists(strColumnName As String) As Boolean
            If String.Compare(strColumnName, strLastColumnNameWorkedOn, True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Returns through listNewColumnNames the names not yet in the table, in the order of
        ''' listColumnNames; the table's column list is read once per call.
        ''' </summary>
        Private Sub FindNewColumnNames(listColumnNames As List(Of String), strTableName As String, ByRef conAD As SqlConnection, ByRef listNewColumnNames As List(Of String))
            Dim listExistingColumnNames As List(Of String)
            Dim columnName As String
            Try
                listExistingColumnNames = Database.GetAllColumnsNamesFromTable(conAD, strTableName)
                listNewColumnNames = New List(Of String)

                For Each columnName In listColumnNames
                    strLastColumnNameWorkedOn = columnName
                    If (Not listExistingColumnNames.Exists(AddressOf GetLastColumnNameExists)) Then
                        listNewColumnNames.Add(columnName)
                    End If
                Next
            Catch ex As Exception
                WriteToLog(strThisFileName, "FindNewColumnNames", ex.Message, 0, "")
            End Try
        End Sub

        ''' <summary>
        ''' Adds a primary key on objectguid when a column by that name exists, compared
        ''' case-insensitively.
        ''' </summary>
        Private Sub CreatePrimaryKey(ByRef conAD As SqlConnection, strTableName As String)
            'Add primary key for created sqltable
            Dim listColumnNames As List(Of String)
            Try
                listColumnNames = Database.GetAllColumnsNamesFromTable(conAD, strTableName)
                strLastColumnNameWorkedOn = "objectguid"
                If (listColumnNames.Exists(AddressOf GetLastColumnNameExists)) Then
                    Database.ExecuteQuery("ALTER TABLE [" & EscapeSqlName(SQLTableName) & "] ADD PRIMARY KEY(objectguid)", conAD, "CreatePrimaryKey")

                End If
            Catch ex As Exception
                WriteToLog(strThisFileName, "CreatePrimaryKey", ex.Message, 0, "")
            End Try
        End Sub
        ''' <summary>
        ''' Reads highestCommittedUSN from the rootDSE of the given server; if the bind fails or the
        ''' read throws, the function returns its default value of 0.
        ''' </summary>
        Private Function GetHighestUSNValue(strNetBIOSDomainName As String, strUserName As String, strPassword As String) As Int64
            'Get the Highest USN value of the given host Name(Domain controller)
            Try
                Dim de As DirectoryEntry = Nothing
                Dim ds As DirectorySearcher = Nothing
                Dim strADPath As String = "LDAP://" & strNetBIOSDomainName & "/rootDSE"

                If mFunctions.OpenDirectoryEntryObject(strADPath, strUserName, strPassword, AuthenticationTypes.Secure, de) = True Then
                    GetHighestUSNValue = CLng(de.Properties.Item("highestCommittedUSN")(0).ToString())
                    de.Close()
                    de.Dispose()
                End If
            Catch ex As Exception
                WriteToLog(strThisFileName, "GetHighestUSNValue", ex.Message, 0, "")
            End Try
        End Function
        ''' <summary>
        ''' Keeps one row per domain and host pair in USNSettings.xml: rows matching both names are
        ''' removed, a new row with the date and USN is added, and the whole data set is written
        ''' back. Returns True on success and False after logging any error.
        ''' </summary>
        Private Function SaveHighestUSNSettings(strDomainName As String, strHostName As String, ByVal highestUsnValue As Int64, dateTime As DateTime) As Boolean
            'Save the given USN value of the given host Name(Domain controller) in ADCT Setting xml
            SaveHighestUSNSettings = False
            Dim drNewRow As DataRow = Nothing
            Dim dsUSNSettings As DataSet = New DataSet()
            Dim tblUSNSettings As DataTable = New DataTable("tblUSNSettings")
            Try

                Dim strPath As String = Pelvera.ADChangeTracker.Common.Product.ApplicationSettingsPath("USNSettings.xml")
                ' The table prepared here is used only when the file or its tblUSNSettings table
                ' is missing; otherwise the loaded table replaces it.
                mFunctions.SetReportHeader("Highest USN Settings", tblUSNSettings)

                If File.Exists(strPath) Then
                    dsUSNSettings.ReadXml(strPath)
                    If dsUSNSettings.Tables.Contains("tblUSNSettings") Then
                        tblUSNSettings = dsUSNSettings.Tables("tblUSNSettings")
                    Else
                        dsUSNSettings.Tables.Add(tblUSNSettings)
                    End If
                Else
                    dsUSNSettings.Tables.Add(tblUSNSettings)
                End If
                If (tblUSNSettings IsNot Nothing AndAlso tblUSNSettings.Rows.Count > 0) Then
                    Dim drDeleterow As DataRow()
                    ' Both names must match, so one domain can hold separate rows for different
                    ' hosts.
                    drDeleterow = tblUSNSettings.[Select]("[Domain Name] = " & Quotes(strDomainName) & " AND [Host Name] = " & Quotes(strHostName))
                    For Each drRow As DataRow In drDeleterow
                        tblUSNSettings.Rows.Remove(drRow)
                    Next
                    drDeleterow = Nothing
                End If
                drNewRow = tblUSNSettings.NewRow()
                drNewRow("Domain Name") = strDomainName
                drNewRow("Host Name") = strHostName
                drNewRow("Date") = dateTime
                drNewRow("Highest USN Value") = highestUsnValue
                tblUSNSettings.Rows.Add(drNewRow)
                drNewRow = Nothing

                dsUSNSettings.AcceptChanges()
                dsUSNSettings.WriteXml(strPath)
                SaveHighestUSNSettings = True
            Catch ex As Exception
                WriteToLog(strThisFileName, "SaveHighestUSNSettings", ex.Message, 0, "")
                SaveHighestUSNSettings = False
            Finally

            End Try

            Return SaveHighestUSNSettings
        End Function

        ''' <summary>
        ''' Returns a new list of attribute names for one column length on each call;
        ''' AttributeOfLengthUnknown matches no case and gives an empty list.
        ''' </summary>
        Private Function GetAttributesHavingMaxLength(maxLength As AttributeMaxLength) As List(Of String)
            'Collect the List of AD attributes having same length based on length passed
            'This is applied while deciding the SQL column length of the every AD attributes 
            Try
                Dim lstADAttributes As List(Of String) = New List(Of String)()
                Select Case maxLength
                    Case AttributeMaxLength.AttributeOfLength7
                        lstADAttributes.AddRange(New String() {"c", "initials", "countryCode", "msNPAllowDialin", "deliverAndRedirect", "mdbusedefaults", "msExchHideFromAddressLists"})
                        Exit Select
                    Case AttributeMaxLength.AttributeOfLength16
                        lstADAttributes.AddRange(New String() {"employeeID", "internationalISDNNumber"})
                        Exit Select
                    Case AttributeMaxLength.AttributeOfLength40
                        lstADAttributes.AddRange(New String() {"postalCode", "postOfficeBox", "telexNumber"})
                        Exit Select
                    Case AttributeMaxLength.AttributeOfLength65
                        lstADAttributes.AddRange(New String() {"primaryGroupID", "msExchMasterAccountSid", "objectguid", "objectsid", "ou", "givenName", "sn", "telephoneNumber", "homePhone", "pager", "mobile", "facsimileTelephoneNumber", "ipPhone", "department", "company", "middleName", "primaryTelexNumber", "primaryInternationalISDNNumber", "mailNickName"})
                        Exit Select
                    Case AttributeMaxLength.AttributeOfLength128
                        lstADAttributes.AddRange(New String() {"physicalDeliveryOfficeName", "l", "st", "co", "title", "userAccountControl"})
                        Exit Select
                    Case AttributeMaxLength.AttributeOfLength256
                        lstADAttributes.AddRange(New String() {"name", "protocolsettings", "displayNamePrintable", "division", "badPwdCount", "logonCount", "mail", "badPasswordTime", "lastLogoff", "lastLogon", "lastLogonTimestamp", "lockoutTime", "pwdLastSet", "sAMAccountName", "uSNCreated", "uSNChanged", "whenChanged", "whenCreated", "displayName"})
                        Exit Select
                    Case AttributeMaxLength.AttributeOfLength1024
                        lstADAttributes.AddRange(New String() {"description", "street", "info", "userPrincipalName", "userWorkstations", "streetAddress", "location", "securityProtocol", "extensionAttribute1", "extensionAttribute2", "extensionAttribute3", "extensionAttribute4", "extensionAttribute5", "extensionAttribute6", "extensionAttribute7", "extensionAttribute8", "extensionAttribute9", "extensionAttribute10", "extensionAttribute11", "extensionAttribute12", "extensionAttribute13", "extensionAttribute14", "extensionAttribute15", "autoReplyMessage", "textEncodedORAddress", "adminDescription"})
                        Exit Select
                    Case AttributeMaxLength.AttributeOfLength1123
                        lstADAttributes.AddRange(New String() {"proxyAddresses"})
                        Exit Select
                    Case AttributeMaxLength.AttributeOfLength2048
                        lstADAttributes.AddRange(New String() {"wWWHomePage", "url", "dNSHostName"})
                        Exit Select
                End Select
                Return lstADAttributes
            Catch ex As Exception
                WriteToLog(strThisFileName, "GetAttributesHavingMaxLength", ex.Message, 0, "")
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Starts from nine fixed class names and adds each LDAP Name from the included-class
        ''' table, skipping names already present case-insensitively. It also overwrites
        ''' strLastColumnNameWorkedOn.
        ''' </summary>
        Public Sub GetSelectedObjectList(ByRef objList As List(Of String))
            Dim dr As DataRow
            Dim dt As DataTable = Nothing
            Dim strName As String = String.Empty
            Try
                objList = New List(Of String)
                objList.AddRange(New String() {"builtinDomain", "computer", "contact", "domain", "domainDNS", "group", "groupPolicyContainer", "organizationalUnit", "user"})
                dt = mFunctions.GetIncludedobjectClassFromXML()
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each dr In dt.Rows
                        strName = dr("LDAP Name").ToString()
                        strLastColumnNameWorkedOn = strName
                        If objList.Exists(AddressOf GetLastColumnNameExists) = False Then
                            objList.Add(dr("LDAP Name").ToString())
                        End If
                    Next

                End If
            Catch ex As Exception
                WriteToLog(strThisFileName, "GetSelectedObjectList", ex.Message, 0, "")
            End Try
        End Sub

        ''' <summary>
        ''' Example: a]b becomes a]]b; Nothing becomes an empty string.
        ''' </summary>
        Private Shared Function EscapeSqlName(strName As String) As String
            'Escape closing brackets so that the name stays inside its [ ] delimiters
            If strName Is Nothing Then Return ""
            Return strName.Replace("]", "]]")
        End Function

        ''' <summary>
        ''' These numbers only select lists in GetAttributesHavingMaxLength; the nvarchar length is
        ''' the literal set in each branch of FormSQLColumnDefinition.
        ''' </summary>
        Private Enum AttributeMaxLength As Integer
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
    End Class
End Namespace
