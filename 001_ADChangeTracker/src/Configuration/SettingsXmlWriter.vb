' Saves server, domain and listener settings to XML files in the application settings folder and
' tells subscribers about some of the changes through a shared event. The SQL and SMTP writers
' share ServerSettings.XML. Each one loads the whole DataSet, replaces the contents of its own
' table with a single row and writes every table back, so the other section is kept. Domain rows
' come from a grid and go to DomainSettings.XML, and listener settings are serialized as a list
' into EventLogAlertSettings.xml. Each writer catches its own exceptions, logs them under the
' Source tag and reports failure as False.
Imports System.Directoryservices
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Utilities
Imports Pelvera.ADChangeTracker.Common.Product
Imports Pelvera.ADChangeTracker.Common.Channel
Imports ADChangeTracker.Configuration.SharedDefinitions
Imports ADChangeTracker.Configuration.CommonFunctions

Namespace Configuration
Friend Class SettingsXmlWriter

    Private Const Source As String = "ADChangeTracker.WriteSettings" 'do not localize
    ''' <summary>
    ''' Raised after a SQL save that replaced an existing table, and after every successful SMTP
    ''' save; handlers receive the section and a fixed English message.
    ''' </summary>
    Friend Delegate Sub SettingsChangedHandler(ByVal SettingsType As SettingsSection, ByVal Message As String)
    Friend Shared Event SettingsChanged As SettingsChangedHandler

    Private Const DOMAINSETTINGSMODIFIED As String = "Domain settings modified" 'do not localize
    Private Const DOMAINSETTLINGSCANNOTBERETRIEVED As String = "Domain settings cannot be retrieved. XML file may be deleted" 'do not localize
    Private Const SQLSETTINGSMODIFIED As String = "SQL settings modified" 'do not localize
    Private Const SMTPSETTINGSMODIFIED As String = "SMTP settings modified" 'do not localize
    ''' <summary>
    ''' Writes one row holding the server name, a numeric authentication mode and the user name; the
    ''' password is never put in the XML.
    ''' </summary>
    Public Shared Function WriteSQLServerSettingstoXML(ByVal SQLServerName As String, ByVal AuthenticationMode As SQLServerAuthenticationModeEnum, ByVal UserName As String, ByVal Password As String) As Boolean
        Dim IsSettingsUpdatedMode As Boolean
        Dim IsSuccess As Boolean = False
        Dim ServerSettings As DataSet = New DataSet
        Dim SQLServerSettingsTable As DataTable = New DataTable("tblSQLServerSettings") 'do not localize
        Dim TimeBasedAlertSettingsRow As DataRow = Nothing
        IsSettingsUpdatedMode = False

        Try
            Dim appPath As String = ApplicationSettingsPath("ServerSettings.XML") 'do not localize
            Call SetReportHeader("SQL Server Settings", SQLServerSettingsTable) 'do not localize

            If IO.File.Exists(appPath) = True Then
                ServerSettings.ReadXml(appPath)
                If ServerSettings.Tables.Contains("tblSQLServerSettings") Then 'do not localize
                    ' The stored table is dropped rather than reused, so the new table prepared by
                    ' SetReportHeader is always the one written.
                    ServerSettings.Tables.Remove("tblSQLServerSettings") 'do not localize
                    ServerSettings.Tables.Add(SQLServerSettingsTable)
                    ' Only set when a previous SQL table existed, so the very first save raises no
                    ' SettingsChanged event.
                    IsSettingsUpdatedMode = True
                Else
                    ServerSettings.Tables.Add(SQLServerSettingsTable)
                End If
            Else
                ServerSettings.Tables.Add(SQLServerSettingsTable)
            End If
            If Not SQLServerSettingsTable Is Nothing AndAlso SQLServerSettingsTable.Rows.Count > 0 Then
                SQLServerSettingsTable.Rows.Clear()
            End If
            TimeBasedAlertSettingsRow = SQLServerSettingsTable.NewRow()

            TimeBasedAlertSettingsRow("SQL Server Name") = SQLServerName 'do not localize
            ' Mode mapping: SQL authentication stores 1, Windows stores 0 and any other enum value
            ' stores -1.
            If AuthenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL Then
                TimeBasedAlertSettingsRow("Authentication Mode") = 1 'do not localize
                ' A stored profile credential under the same user name is removed before the
                ' profile is added.
                If Pelvera.Windows.Management.StoredCredential.Exists(UserName, Pelvera.Windows.Management.StoredCredentialType.Windows) Then
                    Pelvera.Windows.Management.StoredCredential.Delete(UserName, Pelvera.Windows.Management.StoredCredentialType.Windows)
                End If
                ' The password only reaches the profile store here; on success the profile
                ' description is saved as empty, and on failure the error is logged but the XML is
                ' still written and True is still returned.
                If ProfileManagerBase.AddProfile(UserName, Password) Then
                    Call SaveProfileDescriptionSettings(UserName, "")
                Else
                    Call Utilities.WriteToLog(Source, "WriteSQLServerSettingstoXML", "Unable to add new profile", 0L, "") 'do not localize
                End If


            ElseIf AuthenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeWindows Then
                TimeBasedAlertSettingsRow("Authentication Mode") = 0 'do not localize
            Else
                TimeBasedAlertSettingsRow("Authentication Mode") = -1 'do not localize
            End If

            TimeBasedAlertSettingsRow("User Name") = UserName 'do not localize
            ' The row must be added before AcceptChanges and WriteXml, or the file would hold an
            ' empty SQL table.
            SQLServerSettingsTable.Rows.Add(TimeBasedAlertSettingsRow)
            TimeBasedAlertSettingsRow = Nothing
            ServerSettings.AcceptChanges()
            ServerSettings.WriteXml(appPath)
            IsSuccess = True
            If IsSettingsUpdatedMode = True Then
                RaiseEvent SettingsChanged(SettingsSection.SQLSettings, SQLSETTINGSMODIFIED) 'do not localize
            End If
        Catch ex As Exception
            WriteToLog(Source, "WriteSQLServerSettingstoXML", ex.Message, 0L, "") 'do not localize
            IsSuccess = False
        Finally
            ' Assigning the result in Finally means any exception above leaves the function
            ' returning False.
            WriteSQLServerSettingstoXML = IsSuccess
        End Try
    End Function

    ''' <summary>
    ''' The ByRef parameters are only read, so callers see their values unchanged.
    ''' </summary>
    Public Shared Function WriteSMTPServerSettingstoXML(ByRef SMTPServerName As String, ByRef FromAddress As String) As Boolean
        Dim IsSuccess As Boolean = False
        Dim ServerSettings As DataSet = New DataSet
        Dim SMTPServerSettingsTable As DataTable = New DataTable("tblSMTPServerSettings") 'do not localize
        Dim SMTPServerSettingsRow As DataRow = Nothing

        Try
            Dim appPath As String = ApplicationSettingsPath("ServerSettings.XML") 'do not localize
            Call SetReportHeader("SMTP Server Settings", SMTPServerSettingsTable) 'do not localize

            If IO.File.Exists(appPath) = True Then
                ServerSettings.ReadXml(appPath)

                If ServerSettings.Tables.Contains("tblSMTPServerSettings") Then 'do not localize
                    ' If the file already has an SMTP table, that loaded table is edited in place
                    ' and the header-prepared one is discarded; clearing its rows below keeps
                    ' exactly one SMTP row.
                    SMTPServerSettingsTable = ServerSettings.Tables("tblSMTPServerSettings") 'do not localize
                Else
                    ServerSettings.Tables.Add(SMTPServerSettingsTable)
                End If
            Else
                ServerSettings.Tables.Add(SMTPServerSettingsTable)
            End If
            If Not SMTPServerSettingsTable Is Nothing AndAlso SMTPServerSettingsTable.Rows.Count > 0 Then
                SMTPServerSettingsTable.Rows.Clear()
            End If
            SMTPServerSettingsRow = SMTPServerSettingsTable.NewRow()
            SMTPServerSettingsRow("SMTP Server Name") = SMTPServerName 'do not localize
            SMTPServerSettingsRow("From Address") = FromAddress 'do not localize
            SMTPServerSettingsTable.Rows.Add(SMTPServerSettingsRow)
            SMTPServerSettingsRow = Nothing
            ServerSettings.AcceptChanges()
            ServerSettings.WriteXml(appPath)
            IsSuccess = True
            ' Unlike the SQL writer, this event fires on every successful save, including the
            ' first one.
            RaiseEvent SettingsChanged(SettingsSection.SMTPServerSettings, SMTPSETTINGSMODIFIED) 'do not localize
        Catch ex As Exception
            WriteToLog(Source, "WriteSMTPServerSettingstoXML", ex.Message, 0L, "") 'do not localize
            IsSuccess = False
        Finally
            WriteSMTPServerSettingstoXML = IsSuccess
        End Try
    End Function


    ''' <summary>
    ''' Purpose of this function to change the way of storing domain settings
    ''' Call this function after adding/removing domain , modifying credentials , enabling or disabling event journaling details etc
    ''' </summary>
    Public Shared Function WriteDomainServerSettingstoXML(ByVal DomainGrid As DataGridView) As Boolean
        'update the server details in XML
        Dim IsSuccess As Boolean = False
        Dim ServerSettings As DataSet = New DataSet
        Dim ServerSettingsTable As DataTable = New DataTable("tblDomainList") 'do not localize
        Dim DomainListRow As DataRow = Nothing
        Try
            Dim appPath As String = ApplicationSettingsPath("DomainSettings.XML") 'do not localize
            Call SetReportHeader("Domain Settings", ServerSettingsTable) 'do not localize
            If IO.File.Exists(appPath) = True Then
                ServerSettings.ReadXml(appPath)
                If ServerSettings.Tables.Contains("tblDomainList") Then 'do not localize
                    ServerSettingsTable = ServerSettings.Tables("tblDomainList") 'do not localize
                Else
                    ServerSettings.Tables.Add(ServerSettingsTable)
                End If
            Else
                ServerSettings.Tables.Add(ServerSettingsTable)
            End If
            ' Setting the DataSet namespace makes WriteXml qualify the written elements with this
            ' URN.
            ServerSettings.Namespace = "urn:adc:files:domainsettings" 'do not localize
            If Not ServerSettingsTable Is Nothing AndAlso ServerSettingsTable.Rows.Count > 0 Then
                ServerSettingsTable.Rows.Clear()
            End If
            ' Fills the cleared table from the grid's rows; the True flag is passed through
            ' unchanged to the helper.
            Call FillDomainGridDetailsToTable(DomainGrid, ServerSettingsTable, True)
            ServerSettings.AcceptChanges()
            ServerSettings.WriteXml(appPath)
            IsSuccess = True
        Catch ex As Exception
            WriteToLog(Source, "WriteDomainServerSettingstoXML", ex.Message, 0L, "") 'do not localize
            IsSuccess = False
        Finally
            WriteDomainServerSettingstoXML = IsSuccess
        End Try
    End Function
    Friend Shared Function WriteListenerMissionSettingsToXML(ByVal list As List(Of ListenerMissionSettings)) As Boolean
        Try
            Dim appPath As String = Product.ApplicationSettingsPath("EventLogAlertSettings.xml")
            ' Truncate empties an existing file so that a shorter list leaves no trailing old XML;
            ' CreateNew is used when no file exists, because Truncate needs an existing file.
            Dim fs = New System.IO.FileStream(appPath, _
                               (If(System.IO.File.Exists(appPath), IO.FileMode.Truncate _
                                                                , IO.FileMode.CreateNew)))

            Using fs
                Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(List(Of ListenerMissionSettings)))
                ' XmlSerializer writes the whole list as one document whose root is the list type,
                ' so the reader must deserialize with the same List type.
                ser.Serialize(fs, list)
                fs.Close()
                ' Returning inside Using still disposes the stream; on an exception control
                ' reaches the end of the function, which returns the Boolean default False.
                Return True
            End Using
        Catch ex As Exception
            Utilities.WriteToLog(Source, "WriteAlertSettingsToXML", ex.Message, 0L, "")
        End Try
    End Function

    ''' <summary>
    ''' Decides whether a domain change touches security-event-log reading by comparing the rows
    ''' being saved with the connection details already stored in XML.
    ''' </summary>
    Private Shared Function IsChangedDomainSettingsAffectsService(ByVal domainTable As DataTable, ByRef msg As String) As Boolean
        Try
            Dim DomainDetails As List(Of ConnectionManagerDetails) = Utilities.DomainTableToDetails(domainTable)
            Dim ConnectionDetails As List(Of ConnectionManagerDetails) = Utilities.GetConnectionManagerDetailsFromXML()

            ' When both sides are missing, nothing changed; when only one side exists, the answer
            ' is whether any domain on that side reads security logs.
            If DomainDetails Is Nothing _
                AndAlso ConnectionDetails Is Nothing Then
                Return False
            ElseIf Not DomainDetails Is Nothing _
                AndAlso ConnectionDetails Is Nothing Then
                Return DomainDetails.Exists( _
                    Function(curr As ConnectionManagerDetails) curr.IsReadSecurityEventLogs = True)
            ElseIf DomainDetails Is Nothing _
                AndAlso Not ConnectionDetails Is Nothing Then
                Return ConnectionDetails.Exists( _
                    Function(curr As ConnectionManagerDetails) curr.IsReadSecurityEventLogs = True)
            ElseIf (Not ConnectionDetails Is Nothing _
                AndAlso Not DomainDetails Is Nothing) Then

                ' The anonymous object is held As Object, so its three flags are read later
                ' through late binding.
                Dim data As Object = New With {
                    .IsModifiedRestart = (From stored In ConnectionDetails
                                          Where DomainDetails.Exists(Function(cur As ConnectionManagerDetails)
                                                                         With stored
                                                                             If Utilities.IsStringsEqualsIgnoringCase(.DomainName, cur.DomainName) Then
                                                                                 If .IsReadSecurityEventLogs <> cur.IsReadSecurityEventLogs Then
                                                                                     Return True
                                                                                 End If
                                                                                 If .IsReadSecurityEventLogs And cur.IsReadSecurityEventLogs Then
                                                                                     If Not Utilities.IsStringsEqualsIgnoringCase(.UserName, cur.UserName) _
                                                                                         OrElse Not String.Equals(.Password, cur.Password) Then
                                                                                         Return True
                                                                                     End If
                                                                                 End If
                                                                             End If
                                                                         End With
                                                                     End Function)).Count > 0,
                    .IsAddedRestart = (From cur In DomainDetails
                                       Where Not ConnectionDetails.Select(Function(stor As ConnectionManagerDetails) stor.DomainName.ToUpper).Contains(cur.DomainName.ToUpper)
                                       ).FirstOrDefault(Function(added As ConnectionManagerDetails) added.IsReadSecurityEventLogs) Is Nothing = False,
                    .IsRemovedRestart = (From stor In ConnectionDetails
                                         Where Not DomainDetails.Select(Function(cur As ConnectionManagerDetails) cur.DomainName.ToUpper).Contains(stor.DomainName.ToUpper)
                                         ).FirstOrDefault(Function(added As ConnectionManagerDetails) added.IsReadSecurityEventLogs) Is Nothing = False}

                ' Each flag is shown in a message box before the combined result is returned,
                ' which blocks the calling thread until each box is dismissed.
                MsgBox("IsModifiedRestart -" & data.IsModifiedRestart)
                MsgBox("IsAddedRestart -" & data.IsAddedRestart)
                MsgBox("IsRemovedRestart " & data.IsRemovedRestart)

                ' Any one of the three conditions is enough to report that the service is
                ' affected.
                Return data.IsModifiedRestart OrElse data.IsAddedRestart OrElse data.IsRemovedRestart

            End If
        Catch ex As Exception
            Utilities.WriteToLog(Source, "IsChangedDomainSettingsAffectsService", ex.Message, 0L, "")
        End Try
        ' Reached only after an exception; Nothing converts to False for a Boolean return.
        Return Nothing
    End Function

End Class


End Namespace
