' Shared helpers for a directory change tracker: a text error log, readers for XML settings files,
' ADSI binding and naming-context lookup, fixed tables that map LDAP names to labels, a ping check
' and two mail senders. WriteToLog is the common sink. It has InitializeErrorLog write a banner
' into each new log file. Most settings, directory and mail methods log the exceptions they catch
' there rather than rethrowing them. Settings files are located through
' Product.ApplicationSettingsPath, and passwords come from ProfileManagerBase by user name. Domain
' rows pass through GetDomainServerSettingsFromXML, DomainTableToDetails and GetPassWordFromVault.
' Directory lookups pass through GetDefaultNamingContext, GetNamingContextDistinguishedName and
' ADsOpenObjectEx.
Imports Pelvera.ADChangeTracker.Common.Channel.ADChangeTrackerConfiguration

Imports Pelvera.DirectoryServices
Imports Pelvera.Win.Management
Imports Pelvera.DirectoryServices.DirectoryObject
Imports Pelvera.ADChangeTracker.Data
Imports Pelvera.Win.Application
Imports System.Xml.Serialization
Imports System.Text
Imports System.Drawing.Printing
Imports System.IO
Imports System.Net.NetworkInformation


''' <summary>
''' Every method and property here is Shared, so callers use the class without creating an instance.
''' The nested ConnectionManagerFields and ServiceStatus classes group related string constants
''' under a shorter qualifier.
''' </summary>
Public NotInheritable Class Utilities

#Region "Constants & Variables"
	''' <summary>
	''' Module label that most methods pass as the first argument to WriteToLog. Their log lines
	''' therefore show this text, a hyphen, and the method label given as the second argument.
	''' </summary>
	Private Const cr As String = "Pelvera.ADChangeTracker.Utilities"
	''' <summary>
	''' Settings file names are bare names. GetDomainServerSettingsFromXML,
	''' GetSQLServerSettingsFromXML, GetExportSettingsFromXML and GetEmailAlertSettingsFromXML turn
	''' them into full paths with Product.ApplicationSettingsPath before testing File.Exists.
	''' </summary>
	Public Const DOMAIN_SETTINGS_FILE_NAME As String = "DomainSettings.XML"
	''' <summary>
	''' One file serves two readers: GetSQLServerSettingsFromXML takes the tblSQLServerSettings
	''' table from it and GetExportSettingsFromXML takes tblTaskExportSettings, so both tables are
	''' expected to sit side by side in the same XML document.
	''' </summary>
	Public Const OTHER_SERVER_SETTINGS_FILE_NAME As String = "ServerSettings.XML"
	Public Const PROFILE_DESCRIPTION_FILE_NAME As String = "ProfileDescription.XML"
	Public Const USN_SETTINGS_FILE_NAME As String = "USNSettings.xml"
       Public Const SEARCH_TEMPLATES_SETTINGS_FILE_NAME As String = "SearchTemplates.xml"
       Public Const EXCLUDED_ATTRIBUTES_SETTINGS_FILE_NAME As String = "ExcludedAttributes.xml"
       Public Const SEARCH_EVENTS_TEMPLATES_SETTINGS_FILE_NAME As String = "SearchEventsTemplates.xml"
	Public Const LISTENER_STATUS_SUBSCRIBED As String = "Subscribed"
	Public Const LISTENER_STATUS_STOPPED As String = "Stopped"
	''' <summary>
	''' Unlike the DataSet-based files, this file is read with XmlSerializer as a List of
	''' ListenerMissionSettings by GetEmailAlertSettingsFromXML, so its layout must follow that
	''' type's serialized form.
	''' </summary>
	Public Const LISTENER_ALERTS_SETTINGS_FILE_NAME As String = "EventLogAlertSettings.xml"
       Public Const XML_NAMESPACE_DOMAIN_SETTINGS As String = "urn:adc:files:domainsettings"
       Public Const XML_NAMESPACE_ALERT_SETTINGS As String = "arn:adc:files:alertsettings"
	Public Const STARTUP_ERROR_DETAILS_FILE_NAME As String = "StartUpServiceErrorDetails.xml"
       Public Const SELECTED_OBJECT_SETTINGS_FILE_NAME As String = "SelectedObjects.xml"


	''' <summary>
	''' Kinds of recorded change. No member has the value 0, so a variable of this type left at its
	''' default value matches no named member, including Unknown, which is -1.
	''' </summary>
	Public Enum ChangeAuditingTypeEnum
		Unknown = -1
		Added = 1
		Modified = 2
		Deleted = 3
       End Enum

       ''' <summary>
       ''' The values 0 and 1 mirror the text "0" and "1" stored in the Authentication Mode column.
       ''' GetSQLServerSettingsFromXML maps that text back to these members and maps any other text
       ''' to the -1 member.
       ''' </summary>
       Public Enum SQLServerAuthenticationModeEnum
		SQLServerAuthenticationModeUnknown = -1
		SQLServerAuthenticationModeWindows = 0
		SQLServerAuthenticationModeSQL = 1
	End Enum

	''' <summary>
	''' Column names of the domain settings table. DomainTableToDetails reads row values by these
	''' strings, and SetReportHeader declares the same names for its Domain Settings layout.
	''' Renaming one means changing both places and the saved XML, and the capitalisation of the
	''' controller column must stay exactly as stored.
	''' </summary>
	Public Class ConnectionManagerFields
		Public Const DOMAIN_NAME As String = "Domain Name"
		Public Const DOMAINCONTROLLER_NAME As String = "Domain COntroller Name"
		Public Const TRACKING_SCOPE As String = "Tracking Scope"
		Public Const USERNAME As String = "User Name"
		Public Const DC_INPUT_OPTION As String = "DC Input Option"
		Public Const IS_CREDENTIAL_STORED As String = "Is Credential Stored"
		Public Const CREATED_DATE As String = "Created Date"
		Public Const MODIFIED_DATE As String = "Modified Date"
		Public Const GPO_TRACKING As String = "GPO Tracking"
		Public Const EVENT_LOG_COLLECTION As String = "Event Log Collection"
	End Class

	''' <summary>
	''' Text labels for a service's state: one label for each of the three states, plus one label
	''' for a service that cannot be found.
	''' </summary>
	Public Class ServiceStatus
		Public Const SERVICE_STATUS_RUNNING As String = "Running"
		Public Const SERVICE_STATUS_STOPPED As String = "Stopped"
		Public Const SERVICE_STATUS_PAUSED As String = "Paused"
		Public Const SERVICE_STATUS_NOT_EXISTS As String = "Service not found"
       End Class
#End Region

#Region "Public Events"
       Public Event OnCollectionChange(ByVal messageTitle As String, ByVal messageDecription As String)
#End Region

#Region "Public Functions"
	''' <summary>
	''' Appends one line to a text log and never lets an error escape, because the empty Catch
	''' swallows failures in opening or writing the file. A logging problem therefore cannot break
	''' the caller. An empty or Nothing file name selects the default log under Product.CurrentPath.
	''' </summary>
	Public Shared Sub WriteToLog(ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strErrorMessage As String, _
								Optional ByVal ErrorNumber As Long = 0, Optional ByVal ErrLogFileName As String = "")

		Dim oStreamWriter As StreamWriter
		If String.IsNullOrEmpty(ErrLogFileName) = True Then
			ErrLogFileName = (Product.CurrentPath("ADChangeTrackerErrorLog.Log"))
		End If
		Try
               ' The existence check must come before AppendText. AppendText would create an empty
               ' file, and the banner from InitializeErrorLog would then never be written at the
               ' top of a new log.
               If File.Exists(ErrLogFileName) = False Then
                   Utilities.InitializeErrorLog(ErrLogFileName)
               End If

               ' File.AppendText opens the file for appending and creates it if it is still
               ' missing. The writer is closed before the method leaves, so the next call can open
               ' the file again.
               oStreamWriter = File.AppendText(ErrLogFileName)

               If ErrorNumber = 0 Then
				' A line is the timestamp in the current culture's format, three spaces,
				' Module-Function, a tab and the message, for example "<time>
				' Pelvera.ADChangeTracker.Utilities-IsComputerReachable<TAB><message>".
				oStreamWriter.WriteLine(Now.ToString() & Space(3) & strModuleName & "-" & strFunctionName & vbTab & strErrorMessage)
			Else
				' A nonzero ErrorNumber adds a second tab-separated field. For example, a call
				' with ErrorNumber 5 yields "<time>   Module-Function<TAB>5<TAB><message>".
				' Err.Number values widen into this Long parameter without any conversion code.
				oStreamWriter.WriteLine(Now.ToString() & Space(3) & strModuleName & "-" & strFunctionName & vbTab & ErrorNumber & vbTab & strErrorMessage)
			End If

			oStreamWriter.Flush()
			oStreamWriter.Close()
		Catch ex As Exception

		End Try

	End Sub


	''' <summary>
	''' Writes a banner, separator lines, the machine name and the OS version string to the given
	''' path, then closes the file. On Error Resume Next skips every failing statement silently. An
	''' unwritable path therefore leaves no file and raises nothing, and the AppendText that follows
	''' in WriteToLog then fails inside that method's empty Catch.
	''' </summary>
	Public Shared Sub InitializeErrorLog(ByVal ErrorLogFileName As String)
		On Error Resume Next

		Dim strLinuxRPMProcessPath As String = ""
		Dim strAIXRPMProcessPath As String = ""
		Dim strHPUXDepotRootPath As String = ""


		' The StreamWriter(String) constructor truncates an existing file, so calling this method
		' on a live log would erase it. WriteToLog calls it only after File.Exists has returned
		' False.
		Dim oStreamWriter As New StreamWriter((ErrorLogFileName))

		oStreamWriter.WriteLine(Space(24) & "Active Directory Change Tracker (ADChangeTracker) v2.3")

		oStreamWriter.WriteLine("-----------------------------------------------------------------------------------------------------------")
           oStreamWriter.WriteLine("Copyright © 2011-2013 Northwind Tools Ltd. All rights reserved.")
		oStreamWriter.WriteLine("-----------------------------------------------------------------------------------------------------------")

		oStreamWriter.WriteLine("System Information:")

		oStreamWriter.WriteLine("Server Name: " & Environment.MachineName)
		oStreamWriter.WriteLine("OS & Service Pack: " & Environment.OSVersion.ToString)

		oStreamWriter.WriteLine("-----------------------------------------------------------------------------------------------------------")

		oStreamWriter.Close()
	End Sub


	''' <summary>
	''' Fills the ByRef arguments from the tblSQLServerSettings table in the server settings file.
	''' Returns True when that table has at least one row. Returns False without logging anything
	''' when the file does not exist, and False with a log line when the table is missing, empty, or
	''' reading throws.
	''' </summary>
	Public Shared Function GetSQLServerSettingsFromXML(ByRef SQLServerName As String, ByRef AuthenticationMode As SQLServerAuthenticationModeEnum, ByRef UserName As String, ByRef Password As String) As Boolean
		Dim XMLSettingPath As String
		Dim ConnectionAvailable As Boolean = False
		Dim rowSQLServerSettings As System.Data.DataRow
		Dim NewDataset As New DataSet()
		Dim dtSQLServerSettings As New DataTable("tblSQLServerSettings")
		Dim Cred As Net.NetworkCredential
		rowSQLServerSettings = Nothing
		Try
			XMLSettingPath = Product.ApplicationSettingsPath(OTHER_SERVER_SETTINGS_FILE_NAME)
			dtSQLServerSettings.Columns.Add("SQL Server Name", GetType(String))
			dtSQLServerSettings.Columns.Add("Authentication Mode", GetType(String))
			dtSQLServerSettings.Columns.Add("User Name", GetType(String))
			If File.Exists(XMLSettingPath) Then
				NewDataset.ReadXml(XMLSettingPath)
				' ReadXml loads every table in the file. Tables("tblSQLServerSettings") returns
				' Nothing when that table is absent, and the next test treats that the same way as
				' a table with no rows.
				dtSQLServerSettings = NewDataset.Tables("tblSQLServerSettings")
				' A missing table and an empty table both reach the Else branch, which writes the
				' same unavailable-file message for either case.
				If Not dtSQLServerSettings Is Nothing AndAlso dtSQLServerSettings.Rows.Count > 0 Then
					' Each row overwrites the ByRef outputs, so with several rows the last row
					' wins. Password is written only for SQL-mode rows, so a password taken from
					' an earlier SQL-mode row survives a later Windows-mode row.
					For Each rowSQLServerSettings In dtSQLServerSettings.Rows
						SQLServerName = rowSQLServerSettings("SQL Server Name").ToString
						UserName = rowSQLServerSettings("User Name").ToString()
						If rowSQLServerSettings("Authentication Mode").ToString() = "0" Then
							AuthenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeWindows
						ElseIf rowSQLServerSettings("Authentication Mode").ToString() = "1" Then
							AuthenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL
							' The password is not read from the XML. It is looked up by user name
							' in the profile store. A missing profile leaves the caller's Password
							' value unchanged and only writes a log line.
							If ProfileManagerBase.IsProfileExists(UserName) Then
								Cred = ProfileManagerBase.GetNetworkCredential(UserName)
								Password = Cred.Password
								Cred = Nothing
							Else
								' This line is logged under the labels Data and OpenConnection()
								' rather than cr and this method's name. Searching the log for
								' GetSQLServerSettingsFromXML will not find it.
								WriteToLog("Data", "OpenConnection()", "Stored profile for the username '" & UserName & "' not available.")
							End If
						Else
							AuthenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeUnknown
						End If
					Next
					' True here means only that a row was read. An unrecognised mode or an empty
					' server name still returns True, which is why IsSQLServerSettingsAvailable
					' checks both again.
					ConnectionAvailable = True
				Else
					WriteToLog(cr, "GetSQLServerSettingsFromXML", "XML file " & XMLSettingPath & " is not available and Database connection cannot be established.")
				End If
			End If
		Catch ex As Exception
			WriteToLog(cr, "GetSQLServerSettingsFromXML", ex.Message)
		Finally
			' Assigning the function name in Finally sets the return value on every path. After a
			' caught exception ConnectionAvailable is still False, because nothing after the loop
			' can throw before it is set to True.
			GetSQLServerSettingsFromXML = ConnectionAvailable
			If Not dtSQLServerSettings Is Nothing Then
				dtSQLServerSettings.Dispose()
				NewDataset.Dispose()
			End If
			rowSQLServerSettings = Nothing
		End Try
	End Function


	''' <summary>
	''' Builds a single-quoted SQL string literal by doubling each embedded apostrophe. So it's
	''' becomes 'it''s', and a lone apostrophe becomes four apostrophes.
	''' </summary>
	Public Shared Function Quotes(ByVal varData As String) As String
		Dim strQuotedData As String = "'" & Replace(varData, "'", "''") & "'"
		Return strQuotedData
	End Function


	''' <summary>
	''' Wraps the value in double quotation marks and leaves any quotes already inside it as they
	''' are. For example, C:\My Files becomes the same text with a quote at each end.
	''' </summary>
	Public Shared Function DoubleQuotes(ByVal VarData As String) As String
		Return """" & VarData & """"
	End Function


	''' <summary>
	''' Gives each host its own database name: a fixed prefix and a hyphen followed by
	''' Environment.MachineName. For example, host SRV01 yields the prefix followed by -SRV01.
	''' </summary>
	Public Shared ReadOnly Property SQLDBName() As String
		Get
			Return "ADChangeTracker-" & Environment.MachineName
		End Get
	End Property


	Public Shared ReadOnly Property CurrentlyLoggedOnUserName() As String
		Get
			Dim strLoggedOnUserName As String
			Try
				strLoggedOnUserName = Environment.UserDomainName & "\" & Environment.UserName
			Catch ex As PlatformNotSupportedException
				WriteToLog(cr, "CurrentlyLoggedOnUserName", "The operating system does not support retrieving the network domain name")
				strLoggedOnUserName = Environment.UserName
			Catch ex As InvalidOperationException
				WriteToLog(cr, "CurrentlyLoggedOnUserName", "The network domain name cannot be retrieved.")
				strLoggedOnUserName = Environment.UserName
			End Try
			Return strLoggedOnUserName
		End Get
	End Property


	''' <summary>
	''' Returns strDefaultValue when varData is DBNull, Nothing, or converts to an empty string;
	''' otherwise it returns varData unchanged, still typed as the original object. Nothing reaches
	''' the second test because IsDBNull(Nothing) is False and CStr(Nothing) gives an empty string.
	''' A value CStr cannot convert throws to the caller, since there is no Catch. strDefaultValue
	''' is ByRef but is never assigned.
	''' </summary>
	Public Shared Function Nvl(ByVal varData As Object, ByRef strDefaultValue As String) As Object
		Dim objValue As Object
		If IsDBNull(varData) Then
			objValue = strDefaultValue
		ElseIf String.IsNullOrEmpty(CStr(varData)) Then
			objValue = strDefaultValue
		Else
			objValue = varData
		End If
		Return objValue
	End Function


	''' <summary>
	''' Binds to the RootDSE entry of a server and reads one attribute by name, such as
	''' defaultNamingContext, into the ByRef Object. Returns True on success. On a failed bind or
	''' any exception it returns False with the output set to Nothing, so a False result always
	''' comes with Nothing.
	''' </summary>
	Public Shared Function GetNamingContextDistinguishedName(ByVal strServerName As String, ByVal strUserName As String, ByVal strPassword As String, _
															 ByVal strNamingContextName As String, ByRef strNamingContextDistinguishedName As Object) As Boolean
		Dim blnResult As Boolean
		Dim ErrNumber As Integer
		Dim objRootDSE As Object = Nothing
		Dim strRootDSEPath As String
		Dim ErrDescription As String
		Try
			blnResult = False
			' The output is cleared first because a failed bind returns False without raising.
			' Without this, the caller's earlier value would survive on that path.
			strNamingContextDistinguishedName = Nothing
			strRootDSEPath = "LDAP://" & strServerName & "/RootDSE"
			If ADsOpenObjectEx(strRootDSEPath, strUserName, strPassword, objRootDSE) Then
				' objRootDSE is late bound, so Get is resolved at run time against the ADSI
				' object. Any error that Get raises, including one for an attribute name it does
				' not know, lands in the Catch below.
				strNamingContextDistinguishedName = objRootDSE.Get(strNamingContextName)
				blnResult = True
			End If
		Catch ex As Exception
			' Inside a VB Catch the Err object is filled from the caught exception. Err.Number and
			' Err.Description therefore describe it and go into the number and message fields of
			' the log line.
			ErrNumber = Err.Number
			ErrDescription = Err.Description
			WriteToLog(cr, "GetNamingContextDistinguishedName", ErrDescription, ErrNumber)
			blnResult = False
			strNamingContextDistinguishedName = Nothing
		Finally
			GetNamingContextDistinguishedName = blnResult
		End Try
	End Function


	Public Shared Function GetDefaultNamingContext(ByVal strServerName As String, ByVal strUserName As String, ByVal strPassword As String, _
												   ByRef strDefaultNamingContext As String) As Boolean
		Dim blnResult As Boolean
		Dim ErrNumber As Integer
		Dim ErrDescription As String
		Dim strDistinguishedName As String
		Try
			strDistinguishedName = ""
			strDefaultNamingContext = String.Empty
			' A String passed to the ByRef Object parameter is copied back after the call with a
			' conversion to String, so the attribute value arrives here as text.
			If GetNamingContextDistinguishedName(strServerName, strUserName, strPassword, "defaultNamingContext", strDistinguishedName) Then
				strDefaultNamingContext = "LDAP://" & strServerName & "/" & strDistinguishedName
				blnResult = True
			End If
		Catch ex As Exception
			ErrNumber = Err.Number
			ErrDescription = Err.Description
			WriteToLog(cr, "GetDefaultNamingContext", ErrDescription, ErrNumber)
			blnResult = False
			strDefaultNamingContext = String.Empty
		Finally
			GetDefaultNamingContext = blnResult
		End Try
	End Function


	''' <summary>
	''' Binds to an ADSI path and hands the bound object back through the ByRef argument. An empty
	''' or Nothing user name binds with GetObject(path) under the process's own account. Otherwise
	''' the LDAP namespace's OpenDSObject binds with the given user name and password. A caught
	''' exception is logged with Err's number and description under the label mFunctions.
	''' </summary>
	Public Shared Function ADsOpenObjectEx(ByVal strAdsPath As String, ByVal strUserName As String, ByVal strPassword As String, _
										   ByRef objBindedObjectReference As Object) As Boolean
		Dim objLDAPProvider As Object
		Try
			' The return value is preset to True so the early Exit Function returns success. Only
			' the Catch sets it to False, and the Finally block still runs on the early exit.
			ADsOpenObjectEx = True
			If String.IsNullOrEmpty(strUserName) Then
				objBindedObjectReference = GetObject(strAdsPath)
				Exit Function
			End If
			' GetObject("LDAP:") returns the ADSI LDAP namespace object. Its OpenDSObject performs
			' the credentialed bind, and because the call is late bound, the member is resolved
			' only at run time.
			objLDAPProvider = GetObject("LDAP:")
			objBindedObjectReference = objLDAPProvider.OpenDSObject(strAdsPath, strUserName, strPassword, 1)
		Catch ex As Exception
			ADsOpenObjectEx = False
			WriteToLog("mFunctions", "ADsOpenObjectEx", Err.Description, Err.Number)
		Finally
			objLDAPProvider = Nothing
		End Try
	End Function


	''' <summary>
	''' Replaces the caller's table with a new two-column lookup from LDAP attribute name to the
	''' label shown to users, filled from a fixed list. Several names share one label; for example,
	''' cn, name and ou all map to Name, so the mapping cannot be reversed uniquely. If adding a row
	''' fails, the error is logged and the caller keeps the partly filled table.
	''' </summary>
	Public Shared Sub GetADAttributes(ByRef dTable As DataTable)
		Try
			dTable = New DataTable()
			' With CaseSensitive False, DataTable.Select compares strings without regard to case.
			' The filter built in GetLDAPDiaplayName therefore finds distinguishedName even when
			' given DistinguishedName.
			dTable.CaseSensitive = False
			dTable.Columns.Add("LDAP Name", GetType(String))
			dTable.Columns.Add("Display Name", GetType(String))
			' Each row is a String array in column order: the LDAP name first, then the display
			' label.
			dTable.Rows.Add(New String() {"distinguishedName", "Distinguished Name"})
			dTable.Rows.Add(New String() {"cn", "Name"})
			dTable.Rows.Add(New String() {"name", "Name"})
			dTable.Rows.Add(New String() {"ou", "Name"})
			dTable.Rows.Add(New String() {"adspath", "Object Path(ADS Path)"})
			dTable.Rows.Add(New String() {"givenName", "First Name"})
			dTable.Rows.Add(New String() {"sn", "Last Name"})
			dTable.Rows.Add(New String() {"initials", "Initials"})
			dTable.Rows.Add(New String() {"displayName", "Display Name"})
			dTable.Rows.Add(New String() {"description", "Description"})
			dTable.Rows.Add(New String() {"physicalDeliveryOfficeName", "Office"})
			dTable.Rows.Add(New String() {"telephoneNumber", "Telephone Number"})
			dTable.Rows.Add(New String() {"otherTelephone", "Phone Number(Others)"})
			dTable.Rows.Add(New String() {"mail", "E-Mail"})
			dTable.Rows.Add(New String() {"wWWHomePage", "Web Page"})
			dTable.Rows.Add(New String() {"url", "Web Page Address(Others)"})
			dTable.Rows.Add(New String() {"street", "Street"})
			dTable.Rows.Add(New String() {"postOfficeBox", "P.O. Box"})
			dTable.Rows.Add(New String() {"l", "City"})
			dTable.Rows.Add(New String() {"st", "State/Province"})
			dTable.Rows.Add(New String() {"postalCode", "ZIP/Postal Code"})
			dTable.Rows.Add(New String() {"co", "Country/region "})
			dTable.Rows.Add(New String() {"c", "Country/region code"})
			dTable.Rows.Add(New String() {"countryCode", "Numeric Country Code"})
			dTable.Rows.Add(New String() {"homePhone", "Home Phone"})
			dTable.Rows.Add(New String() {"otherHomePhone", "Home Phone Number(Others)"})
			dTable.Rows.Add(New String() {"pager", "Pager Number"})
			dTable.Rows.Add(New String() {"otherPager", "Pager Number(Others)"})
			dTable.Rows.Add(New String() {"mobile", "Mobile number"})
			dTable.Rows.Add(New String() {"otherMobile", "Mobile number(Others)"})
			dTable.Rows.Add(New String() {"facsimileTelephoneNumber", "Fax Number"})
			dTable.Rows.Add(New String() {"otherFacsimileTelephoneNumber", "Fax Number(Others)"})
			dTable.Rows.Add(New String() {"ipPhone", "IP Phone Number"})
			dTable.Rows.Add(New String() {"otherIpPhone", "IP Phone Number(Others)"})
			dTable.Rows.Add(New String() {"info", "Notes"})
			dTable.Rows.Add(New String() {"title", "Job Title"})
			dTable.Rows.Add(New String() {"department", "Department"})
			dTable.Rows.Add(New String() {"company", "Company"})
			dTable.Rows.Add(New String() {"manager", "Manager"})
			dTable.Rows.Add(New String() {"directReports", "Direct Reports"})
			dTable.Rows.Add(New String() {"memberOf", "Member Of"})
			dTable.Rows.Add(New String() {"primaryGroupID", "Primary Group"})
			dTable.Rows.Add(New String() {"canonicalname", "Fully qualified domain name"})
			dTable.Rows.Add(New String() {"objectclass", "Object Class"})
			dTable.Rows.Add(New String() {"whenCreated", "Created Date"})
			dTable.Rows.Add(New String() {"whenChanged", "Modified Date"})
			dTable.Rows.Add(New String() {"uSNChanged", "Current USN"})
			dTable.Rows.Add(New String() {"uSNCreated", "Original USN"})
			dTable.Rows.Add(New String() {"nTSecurityDescriptor", "Object Security"})
			dTable.Rows.Add(New String() {"userPrincipalName", "User Logon Name"})
			dTable.Rows.Add(New String() {"sAMAccountName", "Name(pre-Windows 2000)"})
			dTable.Rows.Add(New String() {"logonHours", "Logon Hours"})
			dTable.Rows.Add(New String() {"userWorkstations", "Logon Workstations"})
			dTable.Rows.Add(New String() {"userAccountControl", "Account Options"})
			dTable.Rows.Add(New String() {"accountExpires", "Account Expires"})
			dTable.Rows.Add(New String() {"profilePath", "Profile Path"})
			dTable.Rows.Add(New String() {"scriptPath", "Logon Script"})
			dTable.Rows.Add(New String() {"homeDirectory", "Home Folder"})
			dTable.Rows.Add(New String() {"homeDrive", "Connect to"})
			dTable.Rows.Add(New String() {"msNPAllowDialin", "Remote Access Permission"})
			dTable.Rows.Add(New String() {"msRADIUSServiceType", "Callback options"})
			dTable.Rows.Add(New String() {"msRADIUSCallbackNumber", "Callback options"})
			dTable.Rows.Add(New String() {"msRASSavedCallbackNumber", "Callback to"})
			dTable.Rows.Add(New String() {"msNPCallingStationID", "Verify Caller ID"})
			dTable.Rows.Add(New String() {"msNPSavedCallingStationID", "Verify Caller ID"})
			dTable.Rows.Add(New String() {"msRASSavedFramedIPAddress", "Assign Static IP address"})
			dTable.Rows.Add(New String() {"msRADIUSFramedIPAddress", "Assign Static IP address"})
			dTable.Rows.Add(New String() {"msRASSavedFramedRoute", "Apply Static Routes"})
			dTable.Rows.Add(New String() {"msRADIUSFramedRoute", "Apply Static Routes"})
			dTable.Rows.Add(New String() {"msradius-framedinterfaceid", "Assign a static IPv4 address Interface ID"})
			dTable.Rows.Add(New String() {"msradius-framedipv6prefix", "Assign a static IPv4 address Prefix"})
			dTable.Rows.Add(New String() {"msradius-savedframedinterfaceid", "Assign a static IPv4 address Interface ID"})
			dTable.Rows.Add(New String() {"msradius-savedframedipv6prefix", "Assign a static IPv4 address Prefix"})
			dTable.Rows.Add(New String() {"pwdLastSet", "Password Last Set"})
			dTable.Rows.Add(New String() {"lockoutTime", "Lockout Time"})
			dTable.Rows.Add(New String() {"lockoutDuration", "Lockout Duration"})
			dTable.Rows.Add(New String() {"lastLogonTimestamp", "Last-Logon-Timestamp"})
			dTable.Rows.Add(New String() {"objectsid", "Object SID"})
			dTable.Rows.Add(New String() {"objectguid", "Object GUID"})
			dTable.Rows.Add(New String() {"lastLogon", "Last Logon"})
			dTable.Rows.Add(New String() {"lastLogoff", "Last Logoff"})
			dTable.Rows.Add(New String() {"badPasswordTime", "Last Bad Logon"})
			dTable.Rows.Add(New String() {"logonCount", "Logon Count"})
			dTable.Rows.Add(New String() {"badPwdCount", "Bad Password Count"})
			dTable.Rows.Add(New String() {"managedBy", "Managed By"})
			dTable.Rows.Add(New String() {"masteredBy", "Mastered By"})
			dTable.Rows.Add(New String() {"dNSHostName", "DNS Name"})
			dTable.Rows.Add(New String() {"operatingSystem", "Operating System name"})
			dTable.Rows.Add(New String() {"operatingSystemServicePack", "Operating System Service Pack"})
			dTable.Rows.Add(New String() {"operatingSystemVersion", "Operating System Version"})
			dTable.Rows.Add(New String() {"middleName", "Middle Name"})
			dTable.Rows.Add(New String() {"member", "Members"})
			dTable.Rows.Add(New String() {"notes", "Comment"})
			dTable.Rows.Add(New String() {"versionNumber", "Version Number"})
			dTable.Rows.Add(New String() {"streetAddress", "Street Address"})
			dTable.Rows.Add(New String() {"trustDirection", "Trust Direction"})
			dTable.Rows.Add(New String() {"trustAttributes", "Trust Attributes"})
			dTable.Rows.Add(New String() {"division", "Division"})
			dTable.Rows.Add(New String() {"employeeID", "Employee ID"})
			dTable.Rows.Add(New String() {"location", "Location"})
			dTable.Rows.Add(New String() {"assistant", "Assistant"})
			dTable.Rows.Add(New String() {"primaryTelexNumber", "Telex Number"})
			dTable.Rows.Add(New String() {"telexNumber", "Telex Number(Others)"})
			dTable.Rows.Add(New String() {"primaryInternationalISDNNumber", "Primary ISDN"})
			dTable.Rows.Add(New String() {"internationalISDNNumber", "International ISDN Number"})
			dTable.Rows.Add(New String() {"otherMailbox", "E-Mail Address(Others)"})
			dTable.Rows.Add(New String() {"PasswordReset", "Administrative Password Reset"})
			dTable.Rows.Add(New String() {"TerminalServicesProfilePath", "Terminal Services Profile Path"})
			dTable.Rows.Add(New String() {"TerminalServicesHomeDirectory", "Terminal Services Home Directory"})
			dTable.Rows.Add(New String() {"TerminalServicesHomeDrive", "Terminal Services Home Drive"})
			dTable.Rows.Add(New String() {"AllowLogon", "Deny this user permissions to log on to any Terminal Server"})
			dTable.Rows.Add(New String() {"EnableRemoteControl", "Remote control"})
			dTable.Rows.Add(New String() {"MaxDisconnectionTime", "End a disconnected session"})
			dTable.Rows.Add(New String() {"MaxConnectionTime", "Active session limit"})
			dTable.Rows.Add(New String() {"MaxIdleTime", "Idle session limit"})
			dTable.Rows.Add(New String() {"BrokenConnectionAction", "When a session limit is reached or connection is broken:"})
			dTable.Rows.Add(New String() {"ReconnectionAction", "Allow reconnection"})
			dTable.Rows.Add(New String() {"TerminalServicesInitialProgram", "Starting program file name"})
			dTable.Rows.Add(New String() {"TerminalServicesWorkDirectory", "Starting program start in"})
			dTable.Rows.Add(New String() {"ConnectClientDrivesAtLogon", "Connect client drives at logon"})
			dTable.Rows.Add(New String() {"ConnectClientPrintersAtLogon", "Connect client printers at logon"})
			dTable.Rows.Add(New String() {"DefaultToMainPrinter", "Default to main client printer"})
			dTable.Rows.Add(New String() {"userCertificate", "List of X509 certificates published for the user account"})
			dTable.Rows.Add(New String() {"gPOptions", "Block Policy Inheritance"})
			dTable.Rows.Add(New String() {"mswmi-parm1", "Description"})
			dTable.Rows.Add(New String() {"mswmi-changedate", "Change Date"})
			dTable.Rows.Add(New String() {"mswmi-parm2", "WMI FIlter Queries"})
			dTable.Rows.Add(New String() {"homeMDB", "Exchange Mailbox Store"})
			dTable.Rows.Add(New String() {"mailNickName", "Alias"})
			dTable.Rows.Add(New String() {"delivContLength", "Incoming message size Limit(KB)"})
			dTable.Rows.Add(New String() {"submissionContLength", "Outgoing Message Size Limit(KB)"})
			dTable.Rows.Add(New String() {"msExchRecipLimit", "Recipient Limits"})
			dTable.Rows.Add(New String() {"publicDelegates", "Send on behalf Grant this Permission to"})
			dTable.Rows.Add(New String() {"altRecipient", "Forwarding Address"})
			dTable.Rows.Add(New String() {"deliverAndRedirect", "Deliver message to both forwarding address and mailbox"})
			dTable.Rows.Add(New String() {"mdbusedefaults", "Use mailbox store defaults"})
			dTable.Rows.Add(New String() {"mdbstoragequota", "Issue warning at"})
			dTable.Rows.Add(New String() {"mdbOverquotalimit", "Prohibit send at"})
			dTable.Rows.Add(New String() {"mdbOverhardquotalimit", "Prohibit send and receive at"})
			dTable.Rows.Add(New String() {"deletedItemflags", "Deleted items retention"})
			dTable.Rows.Add(New String() {"displayNamePrintable", "Simple Display Name "})
			dTable.Rows.Add(New String() {"msExchHideFromAddressLists", "Hide from Exchange address lists"})
			dTable.Rows.Add(New String() {"securityProtocol", "Downgrade high priority mail bound for X400"})
			dTable.Rows.Add(New String() {"extensionAttribute1", "Custom Attribute 1"})
			dTable.Rows.Add(New String() {"extensionAttribute2", "Custom Attribute 2"})
			dTable.Rows.Add(New String() {"extensionAttribute3", "Custom Attribute 3"})
			dTable.Rows.Add(New String() {"extensionAttribute4", "Custom Attribute 4"})
			dTable.Rows.Add(New String() {"extensionAttribute5", "Custom Attribute 5"})
			dTable.Rows.Add(New String() {"extensionAttribute6", "Custom Attribute 6"})
			dTable.Rows.Add(New String() {"extensionAttribute7", "Custom Attribute 7"})
			dTable.Rows.Add(New String() {"extensionAttribute8", "Custom Attribute 8"})
			dTable.Rows.Add(New String() {"extensionAttribute9", "Custom Attribute 9"})
			dTable.Rows.Add(New String() {"extensionAttribute10", "Custom Attribute 10"})
			dTable.Rows.Add(New String() {"extensionAttribute11", "Custom Attribute 11"})
			dTable.Rows.Add(New String() {"extensionAttribute12", "Custom Attribute 12"})
			dTable.Rows.Add(New String() {"extensionAttribute13", "Custom Attribute 13"})
			dTable.Rows.Add(New String() {"extensionAttribute14", "Custom Attribute 14"})
			dTable.Rows.Add(New String() {"extensionAttribute15", "Custom Attribute 15"})
			dTable.Rows.Add(New String() {"autoReplyMessage", "ILS Server/Account"})
			dTable.Rows.Add(New String() {"msExchMailboxSecurityDescriptor", "Exchange Mailbox Security"})
			dTable.Rows.Add(New String() {"protocolsettings", "Protocol Settings"})
			dTable.Rows.Add(New String() {"proxyAddresses", "Exchange Proxy Addresses"})
			dTable.Rows.Add(New String() {"textEncodedORAddress", "X.400 E-Mail Address"})
			dTable.Rows.Add(New String() {"legacyExchangeDN", "Legacy Exchange Distinguished Name"})
			dTable.Rows.Add(New String() {"homeMTA", "Home MTA"})
			dTable.Rows.Add(New String() {"msExchHomeServerName", "Exchange Home Server Name"})
			dTable.Rows.Add(New String() {"msExchMasterAccountSid", "Exchange Master Account Sid"})
			dTable.Rows.Add(New String() {"showInAddressBook", "MAPI Address Books"})
			dTable.Rows.Add(New String() {"adminDescription", "Administrative note"})
			dTable.Rows.Add(New String() {"createTimeStamp", "Creation date"})
			dTable.Rows.Add(New String() {"modifyTimeStamp", "Last modification"})
		Catch ex As Exception
			WriteToLog(cr, "GetColumnNamesForSQLTable", ex.Message)
		End Try
	End Sub


	''' <summary>
	''' Returns the Display Name of the first row whose LDAP Name matches, or an empty string when
	''' no row matches. The table is one built by GetADAttributes or GetADObjectClasses. A Nothing
	''' table, or a name whose apostrophe breaks the filter expression, makes the call throw; the
	''' error is logged and an empty string is returned.
	''' </summary>
	Public Shared Function GetLDAPDiaplayName(ByVal dtLDAPFIeldsLookUp As DataTable, ByVal LDAPFieldsName As String) As String
		Dim strDisplayName As String = ""
		Try
			Dim drLDAPFields() As DataRow
			' For cn the filter is [LDAP Name] = 'cn'. The brackets are needed because the column
			' name contains a space.
			Dim strFilter As String = "[LDAP Name] = '" & LDAPFieldsName & "'"
			drLDAPFields = dtLDAPFIeldsLookUp.Select(strFilter)
			If drLDAPFields.Length > 0 Then
				strDisplayName = CStr(drLDAPFields(0)("Display Name"))
				Return strDisplayName
			End If
		Catch ex As Exception
			WriteToLog(cr, "GetLDAPDiaplayName", ex.Message)
		End Try
		Return strDisplayName
	End Function


	''' <summary>
	''' Builds the same two-column, case-insensitive layout as GetADAttributes, but for object class
	''' names, so GetLDAPDiaplayName can label classes with the same call. On failure the error is
	''' logged and the caller keeps whatever rows were already added.
	''' </summary>
	Public Shared Sub GetADObjectClasses(ByRef dTable As DataTable)
		Try
			dTable = New DataTable()
			dTable.CaseSensitive = False
			dTable.Columns.Add("LDAP Name", GetType(String))
			dTable.Columns.Add("Display Name", GetType(String))
			dTable.Rows.Add(New String() {"account", "account"})
			dTable.Rows.Add(New String() {"aCSPolicy", "ACS-Policy"})
			dTable.Rows.Add(New String() {"aCSResourceLimits", "ACS-Resource-Limits"})
			dTable.Rows.Add(New String() {"aCSSubnet", "ACS-Subnet"})
			dTable.Rows.Add(New String() {"addressBookContainer", "Address-Book-Container"})
			dTable.Rows.Add(New String() {"addressTemplate", "Address-Template"})
			dTable.Rows.Add(New String() {"applicationEntity", "Application-Entity"})
			dTable.Rows.Add(New String() {"applicationProcess", "Application-Process"})
			dTable.Rows.Add(New String() {"applicationSettings", "Application-Settings"})
			dTable.Rows.Add(New String() {"applicationSiteSettings", "Application-Site-Settings"})
			dTable.Rows.Add(New String() {"applicationVersion", "Application-Version"})
			dTable.Rows.Add(New String() {"attributeSchema", "Attribute-Schema"})
			dTable.Rows.Add(New String() {"bootableDevice", "bootableDevice"})
			dTable.Rows.Add(New String() {"builtinDomain", "Builtin-Domain"})
			dTable.Rows.Add(New String() {"categoryRegistration", "Category-Registration"})
			dTable.Rows.Add(New String() {"certificationAuthority", "Certification-Authority"})
			dTable.Rows.Add(New String() {"classRegistration", "Class-Registration"})
			dTable.Rows.Add(New String() {"classSchema", "Class-Schema"})
			dTable.Rows.Add(New String() {"classStore", "Class-Store"})
			dTable.Rows.Add(New String() {"comConnectionPoint", "Com-Connection-Point"})
			dTable.Rows.Add(New String() {"computer", "Computer"})
			dTable.Rows.Add(New String() {"configuration", "Configuration"})
			dTable.Rows.Add(New String() {"connectionPoint", "Connection-Point"})
			dTable.Rows.Add(New String() {"contact", "Contact"})
			dTable.Rows.Add(New String() {"container", "Container"})
			dTable.Rows.Add(New String() {"controlAccessRight", "Control-Access-Right"})
			dTable.Rows.Add(New String() {"country", "Country"})
			dTable.Rows.Add(New String() {"cRLDistributionPoint", "CRL-Distribution-Point"})
			dTable.Rows.Add(New String() {"crossRef", "Cross-Ref"})
			dTable.Rows.Add(New String() {"crossRefContainer", "Cross-Ref-Container"})
			dTable.Rows.Add(New String() {"device", "Device"})
			dTable.Rows.Add(New String() {"dfsConfiguration", "Dfs-Configuration"})
			dTable.Rows.Add(New String() {"dHCPClass", "DHCP-Class"})
			dTable.Rows.Add(New String() {"displaySpecifier", "Display-Specifier"})
			dTable.Rows.Add(New String() {"displayTemplate", "Display-Template"})
			dTable.Rows.Add(New String() {"dMD", "DMD"})
			dTable.Rows.Add(New String() {"dnsNode", "Dns-Node"})
			dTable.Rows.Add(New String() {"dnsZone", "Dns-Zone"})
			dTable.Rows.Add(New String() {"document", "document"})
			dTable.Rows.Add(New String() {"documentSeries", "documentSeries"})
			dTable.Rows.Add(New String() {"domain", "Domain"})
			dTable.Rows.Add(New String() {"domainDNS", "Domain-DNS"})
			dTable.Rows.Add(New String() {"domainPolicy", "Domain-Policy"})
			dTable.Rows.Add(New String() {"domainRelatedObject", "domainRelatedObject"})
			dTable.Rows.Add(New String() {"dSA", "DSA"})
			dTable.Rows.Add(New String() {"dSUISettings", "DS-UI-Settings"})
			dTable.Rows.Add(New String() {"dynamicObject", "Dynamic-Object"})
			dTable.Rows.Add(New String() {"fileLinkTracking", "File-Link-Tracking"})
			dTable.Rows.Add(New String() {"fileLinkTrackingEntry", "File-Link-Tracking-Entry"})
			dTable.Rows.Add(New String() {"foreignSecurityPrincipal", "Foreign-Security-Principal"})
			dTable.Rows.Add(New String() {"friendlyCountry", "friendlyCountry"})
			dTable.Rows.Add(New String() {"fTDfs", "FT-Dfs"})
			dTable.Rows.Add(New String() {"group", "Group"})
			dTable.Rows.Add(New String() {"groupOfNames", "Group-Of-Names"})
			dTable.Rows.Add(New String() {"groupOfUniqueNames", "groupOfUniqueNames"})
			dTable.Rows.Add(New String() {"groupPolicyContainer", "Group-Policy-Container"})
			dTable.Rows.Add(New String() {"ieee802Device", "ieee802Device"})
			dTable.Rows.Add(New String() {"indexServerCatalog", "Index-Server-Catalog"})
			dTable.Rows.Add(New String() {"inetOrgPerson", "inetOrgPerson"})
			dTable.Rows.Add(New String() {"infrastructureUpdate", "Infrastructure-Update"})
			dTable.Rows.Add(New String() {"intellimirrorGroup", "Intellimirror-Group"})
			dTable.Rows.Add(New String() {"intellimirrorSCP", "Intellimirror-SCP"})
			dTable.Rows.Add(New String() {"interSiteTransport", "Inter-Site-Transport"})
			dTable.Rows.Add(New String() {"interSiteTransportContainer", "Inter-Site-Transport-Container"})
			dTable.Rows.Add(New String() {"ipHost", "ipHost"})
			dTable.Rows.Add(New String() {"ipNetwork", "ipNetwork"})
			dTable.Rows.Add(New String() {"ipProtocol", "ipProtocol"})
			dTable.Rows.Add(New String() {"ipsecBase", "Ipsec-Base"})
			dTable.Rows.Add(New String() {"ipsecFilter", "Ipsec-Filter"})
			dTable.Rows.Add(New String() {"ipsecISAKMPPolicy", "Ipsec-ISAKMP-Policy"})
			dTable.Rows.Add(New String() {"ipsecNegotiationPolicy", "Ipsec-Negotiation-Policy"})
			dTable.Rows.Add(New String() {"ipsecNFA", "Ipsec-NFA"})
			dTable.Rows.Add(New String() {"ipsecPolicy", "Ipsec-Policy"})
			dTable.Rows.Add(New String() {"ipService", "ipService"})
			dTable.Rows.Add(New String() {"leaf", "Leaf"})
			dTable.Rows.Add(New String() {"licensingSiteSettings", "Licensing-Site-Settings"})
			dTable.Rows.Add(New String() {"linkTrackObjectMoveTable", "Link-Track-Object-Move-Table"})
			dTable.Rows.Add(New String() {"linkTrackOMTEntry", "Link-Track-OMT-Entry"})
			dTable.Rows.Add(New String() {"linkTrackVolEntry", "Link-Track-Vol-Entry"})
			dTable.Rows.Add(New String() {"linkTrackVolumeTable", "Link-Track-Volume-Table"})
			dTable.Rows.Add(New String() {"locality", "Locality"})
			dTable.Rows.Add(New String() {"lostAndFound", "Lost-And-Found"})
			dTable.Rows.Add(New String() {"mailRecipient", "Mail-Recipient"})
			dTable.Rows.Add(New String() {"meeting", "Meeting"})
			dTable.Rows.Add(New String() {"msAuthz-CentralAccessPolicies", "ms-Authz-Central-Access-Policies"})
			dTable.Rows.Add(New String() {"msAuthz-CentralAccessPolicy", "ms-Authz-Central-Access-Policy"})
			dTable.Rows.Add(New String() {"msAuthz-CentralAccessRule", "ms-Authz-Central-Access-Rule"})
			dTable.Rows.Add(New String() {"msAuthz-CentralAccessRules", "ms-Authz-Central-Access-Rules"})
			dTable.Rows.Add(New String() {"msCOM-Partition", "ms-COM-Partition"})
			dTable.Rows.Add(New String() {"msCOM-PartitionSet", "ms-COM-PartitionSet"})
			dTable.Rows.Add(New String() {"msDFS-DeletedLinkv2", "ms-DFS-Deleted-Link-v2"})
			dTable.Rows.Add(New String() {"msDFS-Linkv2", "ms-DFS-Link-v2"})
			dTable.Rows.Add(New String() {"msDFS-NamespaceAnchor", "ms-DFS-Namespace-Anchor"})
			dTable.Rows.Add(New String() {"msDFS-NamespaceAnchorv2", "ms-DFS-Namespace-v2"})
			dTable.Rows.Add(New String() {"msDFSR-Connection", "ms-DFSR-Connection"})
			dTable.Rows.Add(New String() {"msDFSR-Content", "ms-DFSR-Content"})
			dTable.Rows.Add(New String() {"msDFSR-ContentSet", "ms-DFSR-ContentSet"})
			dTable.Rows.Add(New String() {"msDFSR-GlobalSettings", "ms-DFSR-GlobalSettings"})
			dTable.Rows.Add(New String() {"msDFSR-localSettings", "ms-DFSR-LocalSettings"})
			dTable.Rows.Add(New String() {"msDFSR-Member", "ms-DFSR-Member"})
			dTable.Rows.Add(New String() {"msDFSR-ReplicationGroup", "ms-DFSR-ReplicationGroup"})
			dTable.Rows.Add(New String() {"msDFSR-Subscriber", "ms-DFSR-Subscriber"})
			dTable.Rows.Add(New String() {"msDFSR-Subscription", "ms-DFSR-Subscription"})
			dTable.Rows.Add(New String() {"msDFSR-Topology", "ms-DFSR-Topology"})
			dTable.Rows.Add(New String() {"msDNS-ServerSettings", "ms-DNS-Server-Settings"})
			dTable.Rows.Add(New String() {"msDS-App-Configuration", "ms-DS-App-Configuration"})
			dTable.Rows.Add(New String() {"msDS-AppData", "ms-DS-App-Data"})
			dTable.Rows.Add(New String() {"msDS-AzAdminManager", "ms-DS-Az-Admin-Manager"})
			dTable.Rows.Add(New String() {"msDS-AzApplication", "ms-DS-Az-Application"})
			dTable.Rows.Add(New String() {"msDS-AzOperation", "ms-DS-Az-Operation"})
			dTable.Rows.Add(New String() {"msDS-AzRole", "ms-DS-Az-Role"})
			dTable.Rows.Add(New String() {"msDS-AzScope", "ms-DS-Az-Scope"})
			dTable.Rows.Add(New String() {"msDS-AzTask", "ms-DS-Az-Task"})
			dTable.Rows.Add(New String() {"msDS-BindableObject", "ms-DS-Bindable-Object"})
			dTable.Rows.Add(New String() {"msDS-BindProxy", "ms-DS-Bind-Proxy"})
			dTable.Rows.Add(New String() {"msDS-ClaimsTransformationPolicies", "ms-DS-Claims-Transformation-Policies"})
			dTable.Rows.Add(New String() {"msDS-ClaimsTransformationPolicyType", "ms-DS-Claims-Transformation-Policy-Type"})
			dTable.Rows.Add(New String() {"msDS-ClaimType", "ms-DS-Claim-Type"})
			dTable.Rows.Add(New String() {"msDS-ClaimTypePropertyBase", "ms-DS-Claim-Type-Property-Base"})
			dTable.Rows.Add(New String() {"msDS-ClaimTypes", "ms-DS-Claim-Types"})
			dTable.Rows.Add(New String() {"msDS-GroupManagedServiceAccount", "ms-DS-Group-Managed-Service-Account"})
			dTable.Rows.Add(New String() {"msDS-ManagedServiceAccount", "ms-DS-Managed-Service-Account"})
			dTable.Rows.Add(New String() {"msDS-OptionalFeature", "ms-DS-Optional-Feature"})
			dTable.Rows.Add(New String() {"msDS-PasswordSettings", "ms-DS-Password-Settings"})
			dTable.Rows.Add(New String() {"msDS-PasswordSettingsContainer", "ms-DS-Password-Settings-Container"})
			dTable.Rows.Add(New String() {"msDS-QuotaContainer", "ms-DS-Quota-Container"})
			dTable.Rows.Add(New String() {"msDS-QuotaControl", "ms-DS-Quota-Control"})
			dTable.Rows.Add(New String() {"msDS-ResourceProperties", "ms-DS-Resource-Properties"})
			dTable.Rows.Add(New String() {"msDS-ResourceProperty", "ms-DS-Resource-Property"})
			dTable.Rows.Add(New String() {"msDS-ResourcePropertyList", "ms-DS-Resource-Property-List"})
			dTable.Rows.Add(New String() {"msDS-ServiceConnectionPointPublicationService", "ms-DS-Service-Connection-Point-Publication-Service"})
			dTable.Rows.Add(New String() {"msDS-ValueType", "ms-DS-Value-Type"})
			dTable.Rows.Add(New String() {"msExchConfigurationContainer", "ms-Exch-Configuration-Container"})
			dTable.Rows.Add(New String() {"msFVE-RecoveryInformation", "ms-FVE-RecoveryInformation"})
			dTable.Rows.Add(New String() {"msieee80211-Policy", "ms-ieee-80211-Policy"})
			dTable.Rows.Add(New String() {"msImaging-PostScanProcess", "ms-Imaging-PostScanProcess"})
			dTable.Rows.Add(New String() {"msImaging-PSPs", "ms-Imaging-PSPs"})
			dTable.Rows.Add(New String() {"msKds-ProvRootKey", "ms-Kds-Prov-RootKey"})
			dTable.Rows.Add(New String() {"msKds-ProvServerConfiguration", "ms-Kds-Prov-ServerConfiguration"})
			dTable.Rows.Add(New String() {"mSMQConfiguration", "MSMQ-Configuration"})
			dTable.Rows.Add(New String() {"msMQ-Custom-Recipient", "MSMQ-Custom-Recipient"})
			dTable.Rows.Add(New String() {"mSMQEnterpriseSettings", "MSMQ-Enterprise-Settings"})
			dTable.Rows.Add(New String() {"msMQ-Group", "MSMQ-Group"})
			dTable.Rows.Add(New String() {"mSMQMigratedUser", "MSMQ-Migrated-User"})
			dTable.Rows.Add(New String() {"mSMQQueue", "MSMQ-Queue"})
			dTable.Rows.Add(New String() {"mSMQSettings", "MSMQ-Settings"})
			dTable.Rows.Add(New String() {"mSMQSiteLink", "MSMQ-Site-Link"})
			dTable.Rows.Add(New String() {"ms-net-ieee-80211-GroupPolicy", "ms-net-ieee-80211-GroupPolicy"})
			dTable.Rows.Add(New String() {"ms-net-ieee-8023-GroupPolicy", "ms-net-ieee-8023-GroupPolicy"})
			dTable.Rows.Add(New String() {"msPKI-Enterprise-Oid", "ms-PKI-Enterprise-Oid"})
			dTable.Rows.Add(New String() {"msPKI-Key-Recovery-Agent", "ms-PKI-Key-Recovery-Agent"})
			dTable.Rows.Add(New String() {"msPKI-PrivateKeyRecoveryAgent", "ms-PKI-Private-Key-Recovery-Agent"})
			dTable.Rows.Add(New String() {"msPrint-ConnectionPolicy", "ms-Print-ConnectionPolicy"})
			dTable.Rows.Add(New String() {"msSFU30DomainInfo", "msSFU-30-Domain-Info"})
			dTable.Rows.Add(New String() {"msSFU30MailAliases", "msSFU-30-Mail-Aliases"})
			dTable.Rows.Add(New String() {"msSFU30NetId", "msSFU-30-Net-Id"})
			dTable.Rows.Add(New String() {"msSFU30NetworkUser", "msSFU-30-Network-User"})
			dTable.Rows.Add(New String() {"msSFU30NISMapConfig", "msSFU-30-NIS-Map-Config"})
			dTable.Rows.Add(New String() {"msSPP-ActivationObject", "ms-SPP-Activation-Object"})
			dTable.Rows.Add(New String() {"msSPP-ActivationObjectsContainer", "ms-SPP-Activation-Objects-Container"})
			dTable.Rows.Add(New String() {"mS-SQL-OLAPCube", "MS-SQL-OLAPCube"})
			dTable.Rows.Add(New String() {"mS-SQL-OLAPDatabase", "MS-SQL-OLAPDatabase"})
			dTable.Rows.Add(New String() {"mS-SQL-OLAPServer", "MS-SQL-OLAPServer"})
			dTable.Rows.Add(New String() {"mS-SQL-SQLDatabase", "MS-SQL-SQLDatabase"})
			dTable.Rows.Add(New String() {"mS-SQL-SQLPublication", "MS-SQL-SQLPublication"})
			dTable.Rows.Add(New String() {"mS-SQL-SQLRepository", "MS-SQL-SQLRepository"})
			dTable.Rows.Add(New String() {"mS-SQL-SQLServer", "MS-SQL-SQLServer"})
			dTable.Rows.Add(New String() {"msTAPI-RtConference", "ms-TAPI-Rt-Conference"})
			dTable.Rows.Add(New String() {"msTAPI-RtPerson", "ms-TAPI-Rt-Person"})
			dTable.Rows.Add(New String() {"msTPM-InformationObject", "ms-TPM-Information-Object"})
			dTable.Rows.Add(New String() {"msTPM-InformationObjectsContainer", "ms-TPM-Information-Objects-Container"})
			dTable.Rows.Add(New String() {"msWMI-IntRangeParam", "ms-WMI-IntRangeParam"})
			dTable.Rows.Add(New String() {"msWMI-IntSetParam", "ms-WMI-IntSetParam"})
			dTable.Rows.Add(New String() {"msWMI-MergeablePolicyTemplate", "ms-WMI-MergeablePolicyTemplate"})
			dTable.Rows.Add(New String() {"msWMI-ObjectEncoding", "ms-WMI-ObjectEncoding"})
			dTable.Rows.Add(New String() {"msWMI-PolicyTemplate", "ms-WMI-PolicyTemplate"})
			dTable.Rows.Add(New String() {"msWMI-PolicyType", "ms-WMI-PolicyType"})
			dTable.Rows.Add(New String() {"msWMI-RangeParam", "ms-WMI-RangeParam"})
			dTable.Rows.Add(New String() {"msWMI-RealRangeParam", "ms-WMI-RealRangeParam"})
			dTable.Rows.Add(New String() {"msWMI-Rule", "ms-WMI-Rule"})
			dTable.Rows.Add(New String() {"msWMI-ShadowObject", "ms-WMI-ShadowObject"})
			dTable.Rows.Add(New String() {"msWMI-SimplePolicyTemplate", "ms-WMI-SimplePolicyTemplate"})
			dTable.Rows.Add(New String() {"msWMI-SOM", "ms-WMI-Som"})
			dTable.Rows.Add(New String() {"msWMI-StringSetParam", "ms-WMI-StringSetParam"})
			dTable.Rows.Add(New String() {"msWMI-UintRangeParam", "ms-WMI-UintRangeParam"})
			dTable.Rows.Add(New String() {"msWMI-UintSetParam", "ms-WMI-UintSetParam"})
			dTable.Rows.Add(New String() {"msWMI-UnknownRangeParam", "ms-WMI-UnknownRangeParam"})
			dTable.Rows.Add(New String() {"msWMI-WMIGPO", "ms-WMI-WMIGPO"})
			dTable.Rows.Add(New String() {"nisMap", "nisMap"})
			dTable.Rows.Add(New String() {"nisNetgroup", "nisNetgroup"})
			dTable.Rows.Add(New String() {"nisObject", "nisObject"})
			dTable.Rows.Add(New String() {"nTDSConnection", "NTDS-Connection"})
			dTable.Rows.Add(New String() {"nTDSDSA", "NTDS-DSA"})
			dTable.Rows.Add(New String() {"nTDSDSARO", "NTDS-DSA-RO"})
			dTable.Rows.Add(New String() {"nTDSService", "NTDS-Service"})
			dTable.Rows.Add(New String() {"nTDSSiteSettings", "NTDS-Site-Settings"})
			dTable.Rows.Add(New String() {"nTFRSMember", "NTFRS-Member"})
			dTable.Rows.Add(New String() {"nTFRSReplicaSet", "NTFRS-Replica-Set"})
			dTable.Rows.Add(New String() {"nTFRSSettings", "NTFRS-Settings"})
			dTable.Rows.Add(New String() {"nTFRSSubscriber", "NTFRS-Subscriber"})
			dTable.Rows.Add(New String() {"nTFRSSubscriptions", "NTFRS-Subscriptions"})
			dTable.Rows.Add(New String() {"oncRpc", "oncRpc"})
			dTable.Rows.Add(New String() {"organization", "Organization"})
			dTable.Rows.Add(New String() {"organizationalPerson", "Organizational-Person"})
			dTable.Rows.Add(New String() {"organizationalRole", "Organizational-Role"})
			dTable.Rows.Add(New String() {"organizationalUnit", "Organizational-Unit"})
			dTable.Rows.Add(New String() {"packageRegistration", "Package-Registration"})
			dTable.Rows.Add(New String() {"person", "Person"})
			dTable.Rows.Add(New String() {"physicalLocation", "Physical-Location"})
			dTable.Rows.Add(New String() {"pKICertificateTemplate", "PKI-Certificate-Template"})
			dTable.Rows.Add(New String() {"pKIEnrollmentService", "PKI-Enrollment-Service"})
			dTable.Rows.Add(New String() {"posixAccount", "posixAccount"})
			dTable.Rows.Add(New String() {"posixGroup", "posixGroup"})
			dTable.Rows.Add(New String() {"printQueue", "Print-Queue"})
			dTable.Rows.Add(New String() {"queryPolicy", "Query-Policy"})
			dTable.Rows.Add(New String() {"remoteMailRecipient", "Remote-Mail-Recipient"})
			dTable.Rows.Add(New String() {"remoteStorageServicePoint", "Remote-Storage-Service-Point"})
			dTable.Rows.Add(New String() {"residentialPerson", "Residential-Person"})
			dTable.Rows.Add(New String() {"rFC822LocalPart", "rFC822LocalPart"})
			dTable.Rows.Add(New String() {"rIDManager", "RID-Manager"})
			dTable.Rows.Add(New String() {"rIDSet", "RID-Set"})
			dTable.Rows.Add(New String() {"room", "room"})
			dTable.Rows.Add(New String() {"rpcContainer", "Rpc-Container"})
			dTable.Rows.Add(New String() {"rpcEntry", "rpc-Entry"})
			dTable.Rows.Add(New String() {"rpcGroup", "rpc-Group"})
			dTable.Rows.Add(New String() {"rpcProfile", "rpc-Profile"})
			dTable.Rows.Add(New String() {"rpcProfileElement", "rpc-Profile-Element"})
			dTable.Rows.Add(New String() {"rpcServer", "rpc-Server"})
			dTable.Rows.Add(New String() {"rpcServerElement", "rpc-Server-Element"})
			dTable.Rows.Add(New String() {"rRASAdministrationConnectionPoint", "RRAS-Administration-Connection-Point"})
			dTable.Rows.Add(New String() {"rRASAdministrationDictionary", "RRAS-Administration-Dictionary"})
			dTable.Rows.Add(New String() {"samDomain", "Sam-Domain"})
			dTable.Rows.Add(New String() {"samDomainBase", "Sam-Domain-Base"})
			dTable.Rows.Add(New String() {"samServer", "Sam-Server"})
			dTable.Rows.Add(New String() {"secret", "Secret"})
			dTable.Rows.Add(New String() {"securityObject", "Security-Object"})
			dTable.Rows.Add(New String() {"securityPrincipal", "Security-Principal"})
			dTable.Rows.Add(New String() {"server", "Server"})
			dTable.Rows.Add(New String() {"serversContainer", "Servers-Container"})
			dTable.Rows.Add(New String() {"serviceAdministrationPoint", "Service-Administration-Point"})
			dTable.Rows.Add(New String() {"serviceClass", "Service-Class"})
			dTable.Rows.Add(New String() {"serviceConnectionPoint", "Service-Connection-Point"})
			dTable.Rows.Add(New String() {"serviceInstance", "Service-Instance"})
			dTable.Rows.Add(New String() {"shadowAccount", "shadowAccount"})
			dTable.Rows.Add(New String() {"simpleSecurityObject", "simpleSecurityObject"})
			dTable.Rows.Add(New String() {"site", "Site"})
			dTable.Rows.Add(New String() {"siteLink", "Site-Link"})
			dTable.Rows.Add(New String() {"siteLinkBridge", "Site-Link-Bridge"})
			dTable.Rows.Add(New String() {"sitesContainer", "Sites-Container"})
			dTable.Rows.Add(New String() {"storage", "Storage"})
			dTable.Rows.Add(New String() {"subnet", "Subnet"})
			dTable.Rows.Add(New String() {"subnetContainer", "Subnet-Container"})
			dTable.Rows.Add(New String() {"subSchema", "SubSchema"})
			dTable.Rows.Add(New String() {"top", "Top"})
			dTable.Rows.Add(New String() {"trustedDomain", "Trusted-Domain"})
			dTable.Rows.Add(New String() {"typeLibrary", "Type-Library"})
			dTable.Rows.Add(New String() {"user", "User"})
			dTable.Rows.Add(New String() {"volume", "Volume"})
		Catch ex As Exception
			WriteToLog(cr, "GetADObjectClass", ex.Message)
		End Try
	End Sub


	''' <summary>
	''' Sends one ICMP echo and returns True only when the reply status is Success; a timeout or any
	''' other status returns False. Exceptions, such as one raised for a name that cannot be
	''' resolved, are logged and also give False. The Using block disposes the Ping object on every
	''' return path.
	''' </summary>
	Public Shared Function IsComputerReachable(ByVal strComputerName As String) As Boolean
		Try
			Dim buffer() As Byte
			Dim strData As String
			Dim objPingOptions As PingOptions
			Using objPing As New Ping()
			objPingOptions = New PingOptions()
			objPingOptions.DontFragment = True
			strData = "aaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaa"
			' The echo payload is the ASCII bytes of the target name, so its length follows the
			' name; for example, SERVER01 gives 8 bytes. DontFragment asks that the packet not be
			' split on its way.
			buffer = Encoding.ASCII.GetBytes(strComputerName)
			Dim objPingReply As PingReply
			' Ping.Send takes the timeout in milliseconds, so a host that answers later than 120
			' ms counts as unreachable.
			Dim timeout As Integer = 120
			objPingReply = objPing.Send(strComputerName, timeout, buffer, objPingOptions)
			If objPingReply.Status = IPStatus.Success Then
				Return True
			End If
			Return False
			End Using
		Catch ex As Exception
			WriteToLog(cr, "IsComputerReachable", ex.Message)
			Return False
		End Try
	End Function


	''' <summary>
	''' Reads tblDomainList from the domain settings file. A missing file yields an empty table with
	''' the Domain Settings columns from SetReportHeader. A table with rows is returned as read. An
	''' absent table, a table without rows, or a read failure yields Nothing. Callers therefore need
	''' both a Nothing check and a row count, as IsDomainSettingsAvailable does.
	''' </summary>
	Public Shared Function GetDomainServerSettingsFromXML() As DataTable
		Dim rowDomainSettings As DataRow
		Dim NewDataset As New DataSet()
		Dim dtDomainSettings As New DataTable("tblDomainList")
		Dim XMLSettingPath As String
		rowDomainSettings = Nothing
		Try
			XMLSettingPath = Product.ApplicationSettingsPath(DOMAIN_SETTINGS_FILE_NAME)
			SetReportHeader("Domain Settings", dtDomainSettings)
			If File.Exists(XMLSettingPath) Then
				NewDataset.ReadXml(XMLSettingPath)
				' The table read from the file replaces the prepared one, so the columns returned
				' are the ones in the file, not the SetReportHeader layout.
				dtDomainSettings = NewDataset.Tables("tblDomainList")
				If Not dtDomainSettings Is Nothing AndAlso dtDomainSettings.Rows.Count <= 0 Then
					dtDomainSettings = Nothing
				End If
			End If
		Catch ex As Exception
			WriteToLog(cr, "GetServerSettingsFromXML", ex.Message)
			dtDomainSettings = Nothing
		Finally
			' The return value is whatever dtDomainSettings holds once the Try or Catch has run,
			' including Nothing after an exception.
			GetDomainServerSettingsFromXML = dtDomainSettings
			If Not dtDomainSettings Is Nothing Then
				dtDomainSettings.Dispose()
				NewDataset.Dispose()
			End If
			rowDomainSettings = Nothing
		End Try
	End Function


	''' <summary>
	''' Replaces all columns of the table with the fixed layout named by strHeaderType.
	''' Columns.Clear runs first, so a second call does not add the columns twice. A Nothing table
	''' is logged and left alone. An unknown type sets the caller's variable to Nothing through
	''' ByRef, so callers must check the variable afterwards.
	''' </summary>
	Private Shared Sub SetReportHeader(ByVal strHeaderType As String, ByRef dtHeader As DataTable)
		Try
			If dtHeader Is Nothing Then
				WriteToLog(cr, "SetReportHeader", "DataTable is Nothing")
				Exit Sub
			End If
			dtHeader.Columns.Clear()
			Select Case strHeaderType
				' These names equal the ConnectionManagerFields constants. The layout also adds
				' Password, Connection Status and Connection Option, which have no constant there.
				Case "Domain Settings"
					dtHeader.Columns.Add("Domain Name", GetType(String))
					dtHeader.Columns.Add("Domain COntroller Name", GetType(String))
					dtHeader.Columns.Add("Tracking Scope", GetType(String))
					dtHeader.Columns.Add("User Name", GetType(String))
					dtHeader.Columns.Add("Password", GetType(String))
					dtHeader.Columns.Add("Connection Status", GetType(String))
					dtHeader.Columns.Add("DC Input Option", GetType(Integer))
					dtHeader.Columns.Add("Connection Option", GetType(Integer))
					dtHeader.Columns.Add("Is Credential Stored", GetType(Boolean))
					dtHeader.Columns.Add("Created Date", GetType(DateTime))
					dtHeader.Columns.Add("Modified Date", GetType(DateTime))
					dtHeader.Columns.Add("GPO Tracking", GetType(Boolean))
					dtHeader.Columns.Add("Event Log Collection", GetType(Boolean))
				Case "Excluded Properties"
					dtHeader.Columns.Add("Display Name", GetType(String))
					dtHeader.Columns.Add("LDAP Name", GetType(String))
				Case "SQL Server Settings"
					dtHeader.Columns.Add("SQL Server Name", GetType(String))
					dtHeader.Columns.Add("Authentication Mode", GetType(String))
					dtHeader.Columns.Add("User Name", GetType(String))
				Case "SMTP Server Settings"
					dtHeader.Columns.Add("SMTP Server Name", GetType(String))
					dtHeader.Columns.Add("From Address", GetType(String))
				' These are the columns that GetExportSettingsFromXML reads. Margins and page
				' sizes are stored as text here and converted with CInt when they are read.
				Case "Task Export Settings"
					dtHeader.Columns.Add("Task Name", GetType(String))
					dtHeader.Columns.Add("Export", GetType(Boolean))
					dtHeader.Columns.Add("Export Format", GetType(String))
					dtHeader.Columns.Add("Export Path", GetType(String))
					dtHeader.Columns.Add("Create Time Stamp Folder", GetType(Boolean))
					dtHeader.Columns.Add("Print", GetType(Boolean))
					dtHeader.Columns.Add("Printer", GetType(String))
					dtHeader.Columns.Add("IsLandscape Mode", GetType(Boolean))
					dtHeader.Columns.Add("Page Right Margin", GetType(String))
					dtHeader.Columns.Add("Page Left Margin", GetType(String))
					dtHeader.Columns.Add("Page Top Margin", GetType(String))
					dtHeader.Columns.Add("Page Bottom Margin", GetType(String))
					dtHeader.Columns.Add("Page Raw Kind", GetType(String))
					dtHeader.Columns.Add("Page Height", GetType(String))
					dtHeader.Columns.Add("Page Width", GetType(String))
					dtHeader.Columns.Add("Paper Source Name", GetType(String))
					dtHeader.Columns.Add("E-mail", GetType(Boolean))
					dtHeader.Columns.Add("E-mail Format", GetType(String))
					dtHeader.Columns.Add("To Address", GetType(String))
					dtHeader.Columns.Add("From Address", GetType(String))
					dtHeader.Columns.Add("Mail Subject", GetType(String))
					dtHeader.Columns.Add("Mail Body Text", GetType(String))
					dtHeader.Columns.Add("SMTP Server", GetType(String))
					dtHeader.Columns.Add("Is Zip Format", GetType(Boolean))
				' Search template dates are kept as text columns, so no date parsing happens when
				' the table is built.
				Case "Search Templates"
					dtHeader.Columns.Add("From Date", GetType(String))
					dtHeader.Columns.Add("To Date", GetType(String))
					dtHeader.Columns.Add("Change Type", GetType(Integer))
					dtHeader.Columns.Add("Show Only", GetType(String))
					dtHeader.Columns.Add("Filter Field", GetType(String))
					dtHeader.Columns.Add("Filter Operator", GetType(String))
					dtHeader.Columns.Add("Filter Value", GetType(String))
					dtHeader.Columns.Add("Domain Names", GetType(String))
					dtHeader.Columns.Add("Report Name", GetType(String))
					dtHeader.Columns.Add("Report Description", GetType(String))
				Case "Selected Objects"
					dtHeader.Columns.Add("Display Name", GetType(String))
					dtHeader.Columns.Add("LDAP Name", GetType(String))
				Case Else
					dtHeader = Nothing
			End Select
		Catch ex As Exception
			WriteToLog(cr, "SetReportHeader", ex.Message)
		End Try
	End Sub


	''' <summary>
	''' Copies a task's export, print and e-mail options from tblTaskExportSettings in the server
	''' settings file into the caller's TaskInfo. The caller's object is changed only when that
	''' table exists with rows. A value that CBool, CStr or CInt rejects, such as DBNull in a
	''' Boolean column, throws; the error is logged, and fields assigned before it keep their new
	''' values.
	''' </summary>
	Public Shared Sub GetExportSettingsFromXML(ByRef ObjTaskInfo As Channel.TaskInfo)
		Dim rowTaskExportSettings As DataRow
		Dim NewDataset As New DataSet()
		Dim dtTaskExportSettings As New DataTable("tblTaskExportSettings")
		rowTaskExportSettings = Nothing
		Dim XMLSettingPath As String
		Try
			XMLSettingPath = Product.ApplicationSettingsPath(OTHER_SERVER_SETTINGS_FILE_NAME)
			SetReportHeader("Task Export Settings", dtTaskExportSettings)
			If File.Exists(XMLSettingPath) Then
				NewDataset.ReadXml(XMLSettingPath)
				dtTaskExportSettings = NewDataset.Tables("tblTaskExportSettings")
				If Not dtTaskExportSettings Is Nothing AndAlso dtTaskExportSettings.Rows.Count > 0 Then
					With ObjTaskInfo
						' Every row writes the same fields of the one TaskInfo, so with several
						' rows the last row's values remain.
						For Each rowTaskExportSettings In dtTaskExportSettings.Rows
							.ExportReport = CBool(rowTaskExportSettings("Export"))
							.ExportFormat = CStr(rowTaskExportSettings("Export Format"))
							.ExportPath = CStr(rowTaskExportSettings("Export Path"))
							.ExportToTimeStampFolder = CBool(rowTaskExportSettings("Create Time Stamp Folder"))
							.PrintReport = CBool(rowTaskExportSettings("Print"))
							.PrinterName = CStr(rowTaskExportSettings("Printer"))
							' Page setup is applied only when Page Height converts to a non-empty
							' string. Convert.ToString returns an empty string for DBNull, so a
							' null height skips the block instead of throwing, and PagesSetupInfo
							' keeps what it already held.
							If Not String.IsNullOrEmpty(Convert.ToString(rowTaskExportSettings("Page Height"))) Then
								.PagesSetupInfo.IsLandScape = CBool(rowTaskExportSettings("IsLandscape Mode"))
								' Margins takes left, right, top and bottom in that order, in
								' hundredths of an inch. For example, stored values 100, 100, 50
								' and 50 give one-inch side margins and half-inch top and bottom
								' margins.
								.PagesSetupInfo.MarginRegion = New Margins(CInt(rowTaskExportSettings("Page Left Margin")), CInt(rowTaskExportSettings("Page Right Margin")), _
																			CInt(rowTaskExportSettings("Page Top Margin")), CInt(rowTaskExportSettings("Page Bottom Margin")))
								' A new PaperSize is created so RawKind, Width and Height can be
								' set one by one. Width and Height are also in hundredths of an
								' inch, so 850 by 1100 describes an 8.5 by 11 inch sheet.
								.PagesSetupInfo.PapersSize = New PaperSize()
								.PagesSetupInfo.PapersSize.RawKind = CInt(rowTaskExportSettings("Page Raw Kind"))
								.PagesSetupInfo.PapersSize.Width = CInt(rowTaskExportSettings("Page Width"))
								.PagesSetupInfo.PapersSize.Height = CInt(rowTaskExportSettings("Page Height"))
								.PagesSetupInfo.SourceName = CStr(rowTaskExportSettings("Paper Source Name"))
							End If
							.EmailReport = CBool(rowTaskExportSettings("E-mail"))
							.EMailAttachFormat = CStr(rowTaskExportSettings("E-mail Format"))
							.EMailToAddress = CStr(rowTaskExportSettings("To Address"))
							.EMailFromAddress = CStr(rowTaskExportSettings("From Address"))
							.EMailSubjectText = CStr(rowTaskExportSettings("Mail Subject"))
							.EMailBodyText = CStr(rowTaskExportSettings("Mail Body Text"))
							.SMTPServerName = CStr(rowTaskExportSettings("SMTP Server"))
							.EMailCanCompress = CBool(rowTaskExportSettings("Is Zip Format"))
						Next
					End With
					dtTaskExportSettings = Nothing
				End If
			End If
		Catch ex As Exception
			WriteToLog(cr, "GetExportSettingsFromXML", ex.Message)
			dtTaskExportSettings = Nothing
		Finally
			If Not dtTaskExportSettings Is Nothing Then
				dtTaskExportSettings.Dispose()
				NewDataset.Dispose()
			End If
			rowTaskExportSettings = Nothing
		End Try
	End Sub


	''' <summary>
	''' Returns True when the server settings name a non-empty SQL Server and the authentication
	''' data is complete. Windows mode needs nothing more; SQL mode also needs a non-empty password
	''' from the profile store. Every other path, including an unknown mode, SQL mode without a
	''' password, or a failed read, reaches the end without a Return and yields the Boolean default,
	''' False.
	''' </summary>
	Public Shared Function IsSQLServerSettingsAvailable() As Boolean
		Dim AuthenticationMode As SQLServerAuthenticationModeEnum
		Dim Password As String
		Dim SQLServerName As String = ""
		Dim UserName As String = ""
		Password = ""
		If GetSQLServerSettingsFromXML(SQLServerName, AuthenticationMode, UserName, Password) AndAlso Not String.IsNullOrEmpty(SQLServerName) Then
			If AuthenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL Then
				If Not String.IsNullOrEmpty(Password) Then
					Return True
				End If
			ElseIf AuthenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeWindows Then
				Return True
			Else
				Return False
			End If
		End If
	End Function


	''' <summary>
	''' Returns True only when the domain settings yield at least one row. The Nothing check covers
	''' unreadable and empty files, and the row count covers the empty prepared table returned when
	''' the file is missing.
	''' </summary>
	Public Shared Function IsDomainSettingsAvailable() As Boolean
		Try
			Dim dtDomainSettings As DataTable = GetDomainServerSettingsFromXML()
			If Not dtDomainSettings Is Nothing AndAlso dtDomainSettings.Rows.Count > 0 Then
				Return True
			End If
			Return False
		Catch ex As Exception
			WriteToLog(cr, "IsDomainSettingsAvailable", ex.Message)
			Return False
		End Try
	End Function


	''' <summary>
	''' Loads the domain settings and converts them into ConnectionManagerDetails objects, returning
	''' Nothing when there are no rows or anything fails. The Return expression is evaluated before
	''' Finally runs, so the table is fully converted before it is disposed.
	''' </summary>
	Public Shared Function GetConnectionManagerDetailsFromXML() As List(Of Channel.ConnectionManagerDetails)
		Dim dtDomainSettings As DataTable = Nothing
		Try
			dtDomainSettings = GetDomainServerSettingsFromXML()
			Return DomainTableToDetails(dtDomainSettings)
		Catch ex As Exception
			WriteToLog(cr, "GetConnectionManagerDetails", ex.Message)
		Finally
			If Not dtDomainSettings Is Nothing Then
				dtDomainSettings.Dispose()
			End If
		End Try
		Return Nothing
	End Function


	''' <summary>
	''' Builds one ConnectionManagerDetails per row, reading columns by the ConnectionManagerFields
	''' names. A Nothing or empty table returns Nothing, not an empty list. If any row holds a value
	''' its conversion rejects, such as DBNull in a Date or Boolean column, the error is logged and
	''' Nothing is returned, which drops the rows already converted.
	''' </summary>
	Public Shared Function DomainTableToDetails(ByVal DomainTable As DataTable) As List(Of Channel.ConnectionManagerDetails)
		Dim lstConnectionDetails As List(Of Channel.ConnectionManagerDetails)
		Dim objConnectionDetails As Channel.ConnectionManagerDetails
		Dim rowDomain As DataRow
		Try
			If Not DomainTable Is Nothing AndAlso DomainTable.Rows.Count > 0 Then
				lstConnectionDetails = New List(Of Channel.ConnectionManagerDetails)
				For Each rowDomain In DomainTable.Rows
					objConnectionDetails = New Channel.ConnectionManagerDetails()
					With objConnectionDetails
						.HostName = CStr(rowDomain(ConnectionManagerFields.DOMAINCONTROLLER_NAME))
						.DomainName = CStr(rowDomain(ConnectionManagerFields.DOMAIN_NAME))
						.TrackingScope = CStr(rowDomain(ConnectionManagerFields.TRACKING_SCOPE))
						.UserName = CStr(rowDomain(ConnectionManagerFields.USERNAME))
						' DC Input Option is stored as a number and cast to
						' DomainControllerNameInputOptionEnum. CType does not check that the
						' number names a member, so an unknown value passes through as a plain
						' enum value.
						.DCInputOption = CType(rowDomain(ConnectionManagerFields.DC_INPUT_OPTION), Channel.DomainControllerNameInputOptionEnum)
						.IsCredentialStored = CBool(rowDomain(ConnectionManagerFields.IS_CREDENTIAL_STORED))
						.CreatedDate = CDate(rowDomain(ConnectionManagerFields.CREATED_DATE))
						.ModifiedDate = CDate(rowDomain(ConnectionManagerFields.MODIFIED_DATE))
						.IsGPOTracking = CBool(rowDomain(ConnectionManagerFields.GPO_TRACKING))
						.IsReadSecurityEventLogs = CBool(rowDomain(ConnectionManagerFields.EVENT_LOG_COLLECTION))
						' The password comes from GetPassWordFromVault rather than from the
						' table's Password column. A missing profile gives an empty string, so the
						' row still converts.
						.Password = GetPassWordFromVault(CStr(rowDomain(ConnectionManagerFields.USERNAME)))
					End With
					lstConnectionDetails.Add(objConnectionDetails)
				Next
				If lstConnectionDetails.Count > 0 Then
					Return lstConnectionDetails
				End If
			End If
		Catch ex As Exception
			WriteToLog(cr, "DomainTableToDetails", ex.Message)
		End Try
		Return Nothing
	End Function


	''' <summary>
	''' Deserializes the alert settings file, fills each entry's password from the profile store,
	''' and sets the event flags. Returns Nothing when the file is missing or holds no entries. Also
	''' returns Nothing, with a log line, when deserializing or setting the flags throws.
	''' </summary>
	Public Shared Function GetEmailAlertSettingsFromXML() As List(Of Channel.ListenerMissionSettings)
		Dim lstAlertSettings As List(Of Channel.ListenerMissionSettings) = Nothing
		Dim XMLSettingPath As String
		Dim objSerializer As XmlSerializer
		Dim intSettingIndex, intEventIndex As Integer
		Try
			XMLSettingPath = Product.ApplicationSettingsPath(LISTENER_ALERTS_SETTINGS_FILE_NAME)
			If File.Exists(XMLSettingPath) Then
				' Opening with FileAccess.Read lets other readers hold the file at the same time.
				' The Using block closes the stream even when Deserialize throws.
				Using objFileStream As New FileStream(XMLSettingPath, FileMode.Open, FileAccess.Read)
					objSerializer = Nothing
					objSerializer = New XmlSerializer(GetType(List(Of Channel.ListenerMissionSettings)))
					' The document must match the form XmlSerializer expects for List(Of
					' ListenerMissionSettings). Any other structure makes Deserialize throw
					' InvalidOperationException, which the Catch logs.
					lstAlertSettings = CType(objSerializer.Deserialize(objFileStream), List(Of Channel.ListenerMissionSettings))
					objFileStream.Close()
				End Using
				If Not lstAlertSettings Is Nothing AndAlso lstAlertSettings.Count > 0 Then
					For intSettingIndex = 0 To lstAlertSettings.Count - 1
						With lstAlertSettings(intSettingIndex)
							.Password = GetPassWordFromVault(lstAlertSettings(intSettingIndex).UserName)
							For intEventIndex = 0 To .EventIDInfo.Count - 1
								' Every event entry gets IsEnhanceADChange set to True, and
								' entries with a non-empty Sender also get IsAlertChanges set to
								' True. In VB, Nothing = "" is True, so a missing Sender counts as
								' empty and that entry keeps the IsAlertChanges value it was
								' loaded with. A Nothing EventIDInfo throws, and the whole list is
								' discarded.
								If .EventIDInfo(intEventIndex).Sender = "" Then
									.EventIDInfo(intEventIndex).IsEnhanceADChange = True
								Else
									.EventIDInfo(intEventIndex).IsEnhanceADChange = True
									.EventIDInfo(intEventIndex).IsAlertChanges = True
								End If
							Next
						End With
					Next
					Return lstAlertSettings
				End If
			End If
		Catch ex As Exception
			WriteToLog(cr, "GetEmailAlertSettingsFromXML", ex.Message)
		End Try
		Return Nothing
	End Function


	''' <summary>
	''' Returns the stored password for a user name, or an empty string, so callers never receive
	''' Nothing. An empty name returns quietly. An unknown profile and an empty stored password are
	''' each logged. A Nothing credential returns an empty string without a log line, and exceptions
	''' are logged.
	''' </summary>
	Public Shared Function GetPassWordFromVault(ByVal UserName As String) As String
		Try
			If Not String.IsNullOrEmpty(UserName) Then
				If ProfileManagerBase.IsProfileExists(UserName) Then
					Dim Cred As Net.NetworkCredential = ProfileManagerBase.GetNetworkCredential(UserName)
					If Not Cred Is Nothing Then
						If Not String.IsNullOrEmpty(Cred.Password) Then
							Return Cred.Password
						End If
						WriteToLog(cr, "GetPassWordFromVault", String.Format("User name - '{0}' returned empty password from vault", UserName))
						Return String.Empty
					End If
				Else
					WriteToLog(cr, "GetPassWordFromVault", String.Format("User name - '{0}' does not exists", UserName))
				End If
			End If
		Catch ex As Exception
			WriteToLog(cr, "GetPassWordFromVault", ex.Message)
		End Try
		Return String.Empty
	End Function


	''' <summary>
	''' Joins the exception's message with its direct inner exception's message, with no separator
	''' and without going deeper. For example, messages "Load failed." and "File not found." give
	''' "Load failed.File not found.". A Nothing argument throws NullReferenceException to the
	''' caller.
	''' </summary>
	Public Shared Function GetDetailedTextForException(ByVal OccuredExcepton As Exception) As String
		Dim sbDetailedText As New StringBuilder()
		sbDetailedText.Append(OccuredExcepton.Message)
		If Not OccuredExcepton.InnerException Is Nothing Then
			sbDetailedText.Append(OccuredExcepton.InnerException.Message)
		End If
		Return sbDetailedText.ToString()
	End Function


	''' <summary>
	''' Compares using invariant-culture case rules, so the result does not depend on the machine's
	''' culture. Two Nothing values compare equal, while Nothing compared with any string, even an
	''' empty one, compares unequal.
	''' </summary>
	Public Shared Function IsStringsEqualsIgnoringCase(ByVal String1 As String, ByVal String2 As String) As Boolean
		Return String.Equals(String1, String2, StringComparison.InvariantCultureIgnoreCase)
	End Function


	''' <summary>
	''' Sends mail in non-interactive mode with attachment
	''' </summary>
       Public Shared Function SendEmailInNonInteractiveMode(ByVal ReportName As String, ByVal sender As String, ByVal recipients As String, _
                                                                ByVal subject As String, ByVal body As String, _
                                                                ByVal attachmentFormat As String, ByVal smtpServerName As String, _
                                                                ByVal attachmentPath As String, ByVal IsZipNeeded As Boolean, _
                                                                ByVal HeaderServerName As String, ByVal ReportDataTable As DataTable, _
                                                               ByVal IsEvalVersion As Boolean, _
                                                                Optional ByRef MailDeliveryStatus As String = "") As Boolean

           Dim ObjMailer As Mailer
           Dim ErrDescription As String = ""
           Dim MailStatus As EMailStaus

           Try
               ' Builds a Mailer from fixed product labels, an Export folder under
               ' Product.CurrentPath, the same log file WriteToLog uses by default, the evaluation
               ' flag, the SMTP server and the sender. The report table is then sent in the
               ' requested attachment format.
               ObjMailer = New Mailer("Active Directory Change Tracker", "ADChangeTracker", "2.3", _
                      ReportName, (System.IO.Path.Combine(Product.CurrentPath(""), "Export")), _
                      Product.CurrentPath("ADChangeTrackerErrorLog.Log"), IsEvalVersion, 100, smtpServerName, sender)

               ' The report headers receive ReportName before the character replacements that
               ' follow. A header such as Users:Added therefore keeps its colon.
               ObjMailer.AddReportHeader("Report Name", ReportName)
               ObjMailer.AddReportHeader("Source", HeaderServerName)

               ReportName = ReportName.Replace(":", "-")
               ReportName = ReportName.Replace("/", "-")
               ReportName = ReportName.Replace("=", "-")

               ' MailDeliveryStatus is handed on by reference, so whatever text
               ' SendMailInScheduleMode places in it reaches this method's caller.
               MailStatus = ObjMailer.SendMailInScheduleMode(ReportDataTable, recipients, subject, body, attachmentFormat, _
                                                             IsZipNeeded, MailDeliveryStatus)

               ' Only MailDeliveryFailed is logged. The method returns True solely for
               ' MailDeliveredSuccessfully, so any other status yields False without a log line.
               If MailStatus = EMailStaus.MailDeliveryFailed Then
                   WriteToLog("Pelvera.ADChangeTracker.Utilities", "SendEmailInNonInteractiveMode-WithAttachment", String.Format("Error occured while sending mail from {0} to {1}", sender, recipients), 0)
               End If

               ' ReportDataTable was passed ByVal, so this clears only the local reference. The
               ' caller's table is neither cleared nor disposed.
               ReportDataTable = Nothing

               ObjMailer = Nothing

               Return (MailStatus = EMailStaus.MailDeliveredSuccessfully)
           Catch ex As Exception
               WriteToLog("Pelvera.ADChangeTracker.Utilities", "SendEmailInNonInteractiveMode-WithAttachment", ex.Message)
           End Try

       End Function

	''' <summary>
	''' Sends mail in non-interactive mode without attachment
	''' </summary>
	Public Shared Function SendEmailInNonInteractiveMode(ByVal Sender As String, ByVal Recipients As String, ByVal Subject As String, _
													 ByVal Body As String, ByVal SMTPServerName As String, _
													 Optional ByRef MailDeliveryStatus As String = "") As Boolean

		Dim ObjMailer As Mailer = Nothing
		Dim MailStatus As EMailStaus

		Try
			' Follows the same flow without a report table or attachment: a Mailer built from the
			' SMTP server and sender sends a plain body to Recipients. The method returns True
			' only for MailDeliveredSuccessfully.
			ObjMailer = New Mailer("Active Directory Change Tracker", "ADChangeTracker", "2.3", SMTPServerName, Sender, Product.CurrentPath("ADChangeTrackerErrorLog.Log"))

			MailStatus = ObjMailer.SendMailInScheduleMode(Recipients, Subject, Body, MailDeliveryStatus)
			' As in the attachment overload, only a failed delivery is logged, and a caught
			' exception ends the function with the default False.
			If MailStatus = EMailStaus.MailDeliveryFailed Then
				WriteToLog("Pelvera.ADChangeTracker.Utilities", "SendEmailInNonInteractiveMode-WithoutAttachment", String.Format("Error occured while sending mail from {0} to {1}", Sender, Recipients), 0)
			End If

			ObjMailer = Nothing

			Return (MailStatus = EMailStaus.MailDeliveredSuccessfully)
		Catch ex As Exception
			WriteToLog("Pelvera.ADChangeTracker.Utilities", "SendEmailInNonInteractiveMode-WithoutAttachment", ex.Message)
		End Try

	End Function

#End Region

End Class
