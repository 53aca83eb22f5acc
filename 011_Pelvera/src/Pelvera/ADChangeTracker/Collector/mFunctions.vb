' Shared helpers for the collector that bind to Active Directory over LDAP, run searches and shape
' report tables. OpenDirectoryEntryObject and OpenDirectorySearcher are the building blocks. The
' lookup functions first get a naming context, either from Utilities.GetDefaultNamingContext or
' from the rootDSE. They then bind to it with the same credentials, search, and close and dispose
' the entry and searcher themselves. Failures are logged through Utilities.WriteToLog and turned
' into return values (False, an empty string, the input value or Nothing) rather than rethrown, so
' callers must check results. The remaining members hand out fixed attribute lists, a table-name
' rule, report column layouts and an object list loaded from XML.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.IO
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Utility


Namespace Pelvera.ADChangeTracker.Collector
Public Module mFunctions

    ''' <summary>
    ''' Source tag passed to every Utilities.WriteToLog call in this module.
    ''' </summary>
    Private Const MODULE_NAME As String = "Collector.mFunctions"

#Region "General Activities"


    ''' <summary>
    ''' Builds a searcher over the given entry and hands it back by reference, so the caller owns
    ''' its disposal. Returns True once it is configured. If any setting throws, it logs and returns
    ''' False, and objDirectorySearcher may already hold the new searcher.
    ''' </summary>
    Public Function OpenDirectorySearcher(ByVal objDirectoryEntry As DirectoryEntry, ByVal SearchScopeMode As SearchScope, ByVal PropertiesToLoad() As String, ByVal FilterString As String, ByRef objDirectorySearcher As DirectorySearcher) As Boolean
        Const fm As String = MODULE_NAME
        
        Try
            objDirectorySearcher = New DirectorySearcher(objDirectoryEntry)


            With objDirectorySearcher


                .SearchScope = SearchScopeMode

                ' A null list leaves PropertiesToLoad empty, so the server returns the attributes
                ' it sends by default.
                If PropertiesToLoad IsNot Nothing Then
                    .PropertiesToLoad.AddRange(PropertiesToLoad)
                End If

                ' A non-zero page size turns on paged searching, so FindAll keeps fetching pages
                ' of 1000 until all matches arrive instead of stopping at the server's size limit.
                .PageSize = 1000

                .Filter = FilterString

                ' Each page request may run on the server for at most 10 seconds, after which the
                ' server returns what it has found for that page.
                .ServerPageTimeLimit = TimeSpan.FromSeconds(10)

            End With

            Return True

        Catch ex As Exception
            Utilities.WriteToLog(fm, "OpenDirectorySearcher", Err.Description, 0L, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates, but does not yet bind, a DirectoryEntry for ADsPath. The connection and the
    ''' credential check happen on first property access, so True does not prove the path or
    ''' password is valid. A null or empty path skips creation and returns the function's default,
    ''' False.
    ''' </summary>
    Public Function OpenDirectoryEntryObject(ByVal ADsPath As String, ByVal strUserName As String, ByVal strPassword As String, ByVal AuthenticationMode As AuthenticationTypes, ByRef objDirectoryEntry As DirectoryEntry) As Boolean
        Try

            If String.IsNullOrEmpty(ADsPath) = False Then
                ' Mono reads the rootDSE at the server's empty DN and takes "rootDSE" for a DN.
                If Type.GetType("Mono.Runtime") IsNot Nothing AndAlso ADsPath.EndsWith("/rootDSE", StringComparison.OrdinalIgnoreCase) Then ADsPath = ADsPath.Substring(0, ADsPath.Length - 7)

                ' In VB, Nothing = "" is True, so a null user name also takes this branch and
                ' binds with the current process identity, ignoring AuthenticationMode.
                If strUserName = "" Then
                    objDirectoryEntry = New DirectoryEntry(ADsPath)
                Else
                    objDirectoryEntry = New DirectoryEntry(ADsPath, strUserName, strPassword, AuthenticationMode)
                End If

                Return True

            End If

        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "OpenDirectoryEntryObject " & " Binding to the object path '" & ADsPath & "' using credential '" & strUserName & "'", Err.Description, 0L, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the columns of SettingsDataTable with the layout named by SettingsName. Columns are
    ''' cleared first, so calling it twice on one table never duplicates them. An unrecognized name
    ''' sets the caller's variable to Nothing through ByRef, so callers must recheck it after the
    ''' call.
    ''' </summary>
    Public Sub SetReportHeader(ByVal SettingsName As String, ByRef SettingsDataTable As DataTable)
        Try

            If SettingsDataTable Is Nothing Then
                Utilities.WriteToLog(MODULE_NAME, "SetReportHeader", "DataTable is Nothing", 0L, "")
                Exit Sub
            End If

            SettingsDataTable.Columns.Clear()

            Select Case SettingsName
                ' This layout keeps Date as DateTime but the USN value as text; the event-log
                ' layout below also stores its timestamp as text.
                Case "Highest USN Settings"
                    SettingsDataTable.Columns.Add("Domain Name", GetType(String))
                    SettingsDataTable.Columns.Add("Host Name", GetType(String))
                    SettingsDataTable.Columns.Add("Date", GetType(DateTime))
                    SettingsDataTable.Columns.Add("Highest USN Value", GetType(String))
                Case "Security Event Logs"
                    SettingsDataTable.Columns.Add("Domain Name", GetType(String))
                    SettingsDataTable.Columns.Add("Host Name", GetType(String))
                    SettingsDataTable.Columns.Add("Date and Time", GetType(String))
                Case Else
                    SettingsDataTable = Nothing
            End Select

        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "SetReportHeader", ex.Message, 0L, "")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns a fresh list on each call, so a caller may add or remove entries without affecting
    ''' later calls.
    ''' </summary>
    Public Function GetAllSimpleMultiValuedFields() As List(Of String)
        Dim lstSimpleMultiValuedAttributes As New List(Of String)
        lstSimpleMultiValuedAttributes.AddRange(New String() {"member", "memberof", "otherTelephone", "url", _
                                                    "otherFacsimileTelephoneNumber", "otherHomePhone", "otheripphone", "otherPager", _
                                                    "othermobile", "proxyAddresses", "showInAddressBook", "publicDelegates", "userCertificate"})
        Return lstSimpleMultiValuedAttributes
    End Function

    ''' <summary>
    ''' Holds only "protocolsettings"; like the simple list, a new List is built on each call.
    ''' </summary>
    Public Function GetAllCriticalMultiValuedFields() As List(Of String)
        Dim lstCriticalMultiValuedAttributes As New List(Of String)
        lstCriticalMultiValuedAttributes.AddRange(New String() {"protocolsettings"})
        Return lstCriticalMultiValuedAttributes
    End Function

    ''' <summary>
    ''' Reads domainControllerFunctionality from the named controller's rootDSE and maps its text to
    ''' ActiveDirectoryVersionEnum, whose values equal the numbers tested here. For example, "4"
    ''' gives DS_BEHAVIOR_WIN2008R2, while "1" or anything above "5" gives Unknown.
    ''' </summary>
    Public Function GetActiveDirectoryVersion(ByVal DomainControllerName As String, ByVal UserName As String, ByVal Password As String) As ActiveDirectoryVersionEnum
        Try
            Dim strFunctionalLevel As String = String.Empty
            Dim objDomainControllerDirectoryEntry As DirectoryEntry = Nothing
            Dim strADsPath As String = "LDAP://" & DomainControllerName & "/rootDSE"

            If OpenDirectoryEntryObject(strADsPath, UserName, Password, AuthenticationTypes.Secure, objDomainControllerDirectoryEntry) Then
                ' The inner Finally closes the entry even when the attribute read throws, so only
                ' the string is carried into the Select below.
                Try
                    strFunctionalLevel = objDomainControllerDirectoryEntry.Properties("domainControllerFunctionality").Item(0).ToString()
                Finally
                    objDomainControllerDirectoryEntry.Close()
                    objDomainControllerDirectoryEntry.Dispose()
                End Try

                Select Case strFunctionalLevel
                    Case "0"
                        Return ActiveDirectoryVersionEnum.DS_BEHAVIOR_WIN2000
                    Case "2"
                        Return ActiveDirectoryVersionEnum.DS_BEHAVIOR_WIN2003
                    Case "3"
                        Return ActiveDirectoryVersionEnum.DS_BEHAVIOR_WIN2008
                    Case "4"
                        Return ActiveDirectoryVersionEnum.DS_BEHAVIOR_WIN2008R2
                    Case "5"
                        Return ActiveDirectoryVersionEnum.DS_BEHAVIOR_WIN2012
                    Case Else
                        Return ActiveDirectoryVersionEnum.Unknown
                End Select

            End If
        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "GetActiveDirectoryVersion", ex.Message & " - " & DomainControllerName & " - " & UserName, 0L, "")
        End Try
    End Function

    ''' <summary>
    ''' Resolves an objectGUID string to the object's distinguished name by searching the whole
    ''' default naming context of strHostName. Returns the DN, or the ADsPath when no DN attribute
    ''' came back. Returns GUIDString unchanged when the text is not a GUID or nothing matched. An
    ''' unexpected exception is logged and the function returns Nothing. A non-null strFilter
    ''' replaces the GUID filter entirely, and ISTombStone widens the search to deleted objects.
    ''' </summary>
    Public Function ConvertGUIDtoADObjectName(ByVal GUIDString As String, ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String, Optional ByVal ISTombStone As Boolean = False, Optional ByVal strFilter As String = Nothing) As String

        Dim strDefaultNamingContext As String = ""
        Dim strDistinguishName As String = ""

        Try
            Dim sdGUID As Guid

            ' Text that is not a GUID returns the input unchanged before any directory call is
            ' made.
            Try
                sdGUID = New Guid(GUIDString)
            Catch ex As System.FormatException
                Utilities.WriteToLog(MODULE_NAME, "ConvertGUIDtoADObjectName", "FormatException - " & GUIDString, 0L, "")
                Return GUIDString
            Catch ex As OverflowException
                Utilities.WriteToLog(MODULE_NAME, "ConvertGUIDtoADObjectName", "OverflowException - " & GUIDString, 0L, "")
                Return GUIDString
            End Try


            ' The helper's result becomes the value matched against objectGUID in the default
            ' filter below.
            Dim strGuidStringSddl As String = Utility.ActiveDirectory.ConvetSDDLGUIDToFilterString(GUIDString)
            Dim objDirectoryEntry As DirectoryEntry = Nothing
            Dim objDirectorySearcher As DirectorySearcher = Nothing

            If Utilities.GetDefaultNamingContext(strHostName, strUserName, strPassword, strDefaultNamingContext) Then
                If OpenDirectoryEntryObject(strDefaultNamingContext, strUserName, strPassword, AuthenticationTypes.Secure, objDirectoryEntry) Then
                    Try
                    ' IIf evaluates both branches, so the GUID filter text is built even when
                    ' strFilter overrides it. With strFilter Nothing, the filter is "(objectGUID="
                    ' followed by the converted value and ")".
                    If OpenDirectorySearcher(objDirectoryEntry, SearchScope.Subtree, {"name", "cn", "distinguishedname", "ADsPath"}, IIf(strFilter Is Nothing, "(objectGUID=" & strGuidStringSddl & ")", strFilter), objDirectorySearcher) Then
                        If ISTombStone = True Then
                            ' Tombstone lets the search also match deleted objects.
                            ' Late bound, as Mono's searcher lacks it (see ADSnapshot).
                            CObj(objDirectorySearcher).Tombstone = True
                        End If
                        Dim objSearchResult As SearchResult = objDirectorySearcher.FindOne()
                        If objSearchResult IsNot Nothing Then
                            ' distinguishedname is preferred; ADsPath is the fallback and is a
                            ' full LDAP path rather than a bare DN.
                            If objSearchResult.Properties.Contains("distinguishedname") Then
                                strDistinguishName = objSearchResult.Properties("distinguishedname").Item(0)
                            ElseIf objSearchResult.Properties.Contains("ADsPath") Then
                                strDistinguishName = objSearchResult.Properties("ADsPath").Item(0)
                            End If
                        End If
                    End If
                    Finally
                        ' Cleanup runs whether or not the search succeeded. The entry is non-null
                        ' here because OpenDirectoryEntryObject returned True.
                        If objDirectorySearcher IsNot Nothing Then objDirectorySearcher.Dispose()
                        objDirectoryEntry.Close()
                        objDirectoryEntry.Dispose()
                    End Try
                End If
            End If

            ' An empty DN covers every miss: no naming context, a failed bind or searcher, no
            ' result, or no DN or ADsPath property.
            If Not String.IsNullOrEmpty(strDistinguishName) Then
                Return strDistinguishName
            Else
                Return GUIDString
            End If

        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "ConvertGUIDtoADObjectName", ex.Message, 0L, "")
        End Try

    End Function

    ''' <summary>
    ''' Lists the names of domain controllers in the domain served by strHostName. Returns an empty
    ''' array when the naming context or entry is unavailable, one entry per matching computer
    ''' otherwise, and Nothing after logging an exception.
    ''' </summary>
    Public Function FindAllDomainControllers(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassowrd As String) As String()
        Try
            Dim objSearchResultCollection As SearchResultCollection = Nothing
            Dim objSearchResult As SearchResult
            Dim objDirectoryEntry As DirectoryEntry = Nothing
            Dim objDirectorySearcher As DirectorySearcher = Nothing
            Dim strAllDomaincontrollerList As String() = New String() {}
            ' The OID is the LDAP bitwise-AND matching rule, so this matches computers whose
            ' userAccountControl has bit 8192 set (&H2000, ADS_UF_SERVER_TRUST_ACCOUNT in
            ' mVariables).
            Dim strFilter As String = "(&(objectCategory=computer)(userAccountControl:1.2.840.113556.1.4.803:=8192))"
            Dim strDefaultNamingContext As String = ""

            ' The Boolean result is ignored; an empty naming context is what stops the search.
            Utilities.GetDefaultNamingContext(strHostName, strUserName, strPassowrd, strDefaultNamingContext)
            If String.IsNullOrEmpty(strDefaultNamingContext) = False Then
                If OpenDirectoryEntryObject(strDefaultNamingContext, strUserName, strPassowrd, AuthenticationTypes.Secure, objDirectoryEntry) Then
                    Try
                    If OpenDirectorySearcher(objDirectoryEntry, SearchScope.Subtree, {"name", "cn"}, strFilter, objDirectorySearcher) Then
                        objSearchResultCollection = objDirectorySearcher.FindAll()
                        If objSearchResultCollection IsNot Nothing Then
                            ' Sizing the array to Count keeps indexes 0 to Count-1 valid for the
                            ' loop; with 3 results the array gets slots 0, 1 and 2.
                            Array.Resize(strAllDomaincontrollerList, objSearchResultCollection.Count)
                            Dim nCount As Integer = 0
                            For Each objSearchResult In objSearchResultCollection
                                strAllDomaincontrollerList(nCount) = objSearchResult.Properties("name").Item(0)
                                ' Falls back to cn when name comes back empty.
                                If String.IsNullOrEmpty(strAllDomaincontrollerList(nCount)) Then
                                    strAllDomaincontrollerList(nCount) = objSearchResult.Properties("cn").Item(0)
                                End If
                                nCount = nCount + 1
                            Next
                            objSearchResultCollection.Dispose()
                        End If
                    End If
                    Finally
                    If objSearchResultCollection IsNot Nothing Then objSearchResultCollection.Dispose()
                    If objDirectorySearcher IsNot Nothing Then objDirectorySearcher.Dispose()
                    objDirectoryEntry.Close()
                    objDirectoryEntry.Dispose()
                    End Try
                End If
            End If
            Return strAllDomaincontrollerList

        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "FindAllDomainControllers", ex.Message, 0L, "")
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Joins domain and table name with a hyphen: ("dom.local", "Changes") gives
    ''' "dom.local-Changes".
    ''' </summary>
    Public Function GetTableName(ByVal strDomainName As String, ByVal strTableName As String) As String

        GetTableName = strDomainName & "-" & strTableName

    End Function


    ''' <summary>
    ''' Derives the DNS domain name from the canonicalName of the domain root, found through the
    ''' host's RootDSE. Returns True with strDNSDomainName set on success; otherwise it returns
    ''' False.
    ''' </summary>
    Public Function GetDnsDomainName(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String, ByRef strDNSDomainName As String) As Boolean
        Dim objRootDSEDirectoryEntry As DirectoryEntry = Nothing
        Dim objDefaultNamingContextDirectoryEntry As DirectoryEntry = Nothing
        Try
            ' Cleared up front so a lookup that fails before canonicalName is read leaves an empty
            ' string rather than the caller's old value.
            strDNSDomainName = String.Empty
            Dim strADsPath As String = "LDAP://" & strHostName & "/RootDSE"
            If OpenDirectoryEntryObject(strADsPath, strUserName, strPassword, AuthenticationTypes.Secure, objRootDSEDirectoryEntry) Then
                ' defaultNamingContext is the domain root DN; it is appended to the same host, so
                ' both binds go to one server.
                strADsPath = "LDAP://" & strHostName & "/" & objRootDSEDirectoryEntry.Properties("defaultNamingContext").Item(0)

                If OpenDirectoryEntryObject(strADsPath, strUserName, strPassword, AuthenticationTypes.Secure, objDefaultNamingContextDirectoryEntry) Then
                    ' canonicalName is a constructed attribute that is not loaded into the cache
                    ' by default, so it must be requested explicitly before it can be read.
                    objDefaultNamingContextDirectoryEntry.RefreshCache(New String() {"canonicalName"})
                    Dim strcanonicalName As String = objDefaultNamingContextDirectoryEntry.Properties("canonicalName").Item(0)
                    ' The domain root's canonicalName ends in a slash, e.g. "dom.local/", so
                    ' dropping the last character yields "dom.local".
                    strDNSDomainName = Left(strcanonicalName, Len(strcanonicalName) - 1)
                    GetDnsDomainName = True

                    objDefaultNamingContextDirectoryEntry.Close()
                    objDefaultNamingContextDirectoryEntry.Dispose()
                End If

                objRootDSEDirectoryEntry.Close()
                objRootDSEDirectoryEntry.Dispose()
            End If
        Catch ex As Exception
            GetDnsDomainName = False
            Utilities.WriteToLog(MODULE_NAME, "GetDnsDomainName", ex.Message, 0L, "")
        Finally
            ' Disposing again in Finally covers the paths where an exception skipped the explicit
            ' Close and Dispose calls above.
            If objDefaultNamingContextDirectoryEntry IsNot Nothing Then objDefaultNamingContextDirectoryEntry.Dispose()
            If objRootDSEDirectoryEntry IsNot Nothing Then objRootDSEDirectoryEntry.Dispose()
            objDefaultNamingContextDirectoryEntry = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the DN of the first object with cn Policies under the default naming context.
    ''' Returns an empty string when none is found or anything fails.
    ''' </summary>
    Public Function GetGPODefaultLocation(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String) As String
        Dim strDefaultNamingContext As String = ""
        Dim strPolicieDN As String = ""
        Try
            If Utilities.GetDefaultNamingContext(strHostName, strUserName, strPassword, strDefaultNamingContext) Then


                'GPO Default location
                Dim objDirectoryEntry As DirectoryEntry = Nothing
                Dim objDirectorySearcher As DirectorySearcher = Nothing

                If OpenDirectoryEntryObject(strDefaultNamingContext, strUserName, strPassword, AuthenticationTypes.Secure, objDirectoryEntry) Then
                    ' Subtree search from the domain root; FindOne takes the first match if
                    ' several objects share that cn.
                    If OpenDirectorySearcher(objDirectoryEntry, SearchScope.Subtree, {"name", "cn", "distinguishedname"}, "(cn=Policies)", objDirectorySearcher) Then

                        Dim objSearchResult As SearchResult = objDirectorySearcher.FindOne()

                        If objSearchResult IsNot Nothing Then

                            strPolicieDN = objSearchResult.Properties("distinguishedname").Item(0).ToString()

                        End If

                        objDirectorySearcher.Dispose()

                    End If

                    objDirectoryEntry.Close()
                    objDirectoryEntry.Dispose()

                End If

            End If


            Return strPolicieDN
        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "GetGPODefaultLocation", ex.Message, 0L, "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Loads the selected object classes from SelectedObjects.xml in the application settings
    ''' folder and returns its tblADObjects table. Returns Nothing when the file is absent, lacks
    ''' that table, has no rows or cannot be read.
    ''' </summary>
    Public Function GetIncludedobjectClassFromXML() As DataTable

        Dim objDatarow As DataRow = Nothing
        Dim objAuditReportSettingsDataSet As New DataSet
        Dim objAuditReportSettings As New DataTable("tblADObjects")
        Dim strADObjects As String

        Try

            strADObjects = Product.ApplicationSettingsPath("SelectedObjects.xml")

            ' No Case matches "Selected Objects", so SetReportHeader sets objAuditReportSettings
            ' to Nothing here; only a table read from the file can replace it.
            SetReportHeader("Selected Objects", objAuditReportSettings)

            If File.Exists(strADObjects) Then
                objAuditReportSettingsDataSet.ReadXml(strADObjects)
                objAuditReportSettings = objAuditReportSettingsDataSet.Tables("tblADObjects")

                If objAuditReportSettings IsNot Nothing Then
                    If objAuditReportSettings.Rows.Count <= 0 Then
                        objAuditReportSettings = Nothing
                    End If
                End If

            End If

        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "GetIncludedobjectClassFromXML", ex.Message, 0L, "")
            objAuditReportSettings = Nothing
        Finally
            ' The return value is assigned in Finally, so each exit path, including the Catch,
            ' returns the current table reference.
            GetIncludedobjectClassFromXML = objAuditReportSettings

            If objAuditReportSettings IsNot Nothing Then
                objAuditReportSettings.Dispose()
                objAuditReportSettingsDataSet.Dispose()
            End If

            objDatarow = Nothing
        End Try
    End Function
    
#End Region


#Region "Interfaces"

    ''' <summary>
    ''' Contract for collectors that build a report; PrepareReport is its only member.
    ''' </summary>
    Public Interface IAuditingDataCollector

        Sub PrepareReport()
    End Interface

#End Region

End Module

End Namespace
