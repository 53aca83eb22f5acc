' Decides whether newly saved alert or domain settings differ enough from a snapshot taken at
' construction to call for a service synchronization, and triggers that synchronization when they
' do. The constructor loads the snapshot from XML for the chosen settings section. Each observer
' interface has its own CheckForChanges entry point. Each entry point runs a comparison against
' the snapshot and calls SynchronizeService when the result is True. If the snapshot is not the
' list type a comparison expects, the cast fails and that comparison logs and returns False. Each
' comparison also catches and logs any other exception and then yields False.
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Channel

Namespace Configuration
    ''' <summary>
    ''' Serves both as a listener-mission observer and as a connection-change listener, and one
    ''' instance tracks a single settings section.
    ''' </summary>
    Friend Class StoredSettingsChangeNotifier
        Implements SharedDefinitions.IListenerMissionObserver, SharedDefinitions.IConnectionChangeListener

#Region "Fields, Enums and Constructors"
        ''' <summary>
        ''' Source name passed to every Utilities.WriteToLog call in this class.
        ''' </summary>
        Private Const LogTitle As String = "Pelvera.ADChangeTracker.StoredSettingsChangeNotifier"
        ''' <summary>
        ''' Set at construction; it selects which snapshot InitializeDependancies loads and is
        ''' tested against a bit mask in SynchronizeService.
        ''' </summary>
        Private mdlChangeNotifierType As SharedDefinitions.SettingsSection
        ''' <summary>
        ''' Holds whatever the section's loader returned, which the comparisons cast to List(Of
        ''' ListenerMissionSettings) or List(Of ConnectionManagerDetails). It is assigned only
        ''' during construction, so every later comparison is against the settings as they were when
        ''' this instance was created.
        ''' </summary>
        Private mdlStoredSettings As Object
#End Region
#Region "Initialization for Modules to be monitored for changes."
        Friend Sub New(ByVal ChangeNotifierType As SharedDefinitions.SettingsSection)
            MyBase.New()
            mdlChangeNotifierType = ChangeNotifierType
            ' The section field must already be set at this point, because the loader is chosen
            ' from it.
            InitializeDependancies()
        End Sub
        Private Sub InitializeDependancies()
            ' Any section other than these two leaves the snapshot as Nothing, so both comparisons
            ' then treat the stored side as having no entries.
            Select Case mdlChangeNotifierType
                Case SharedDefinitions.SettingsSection.AlertSettings
                    mdlStoredSettings = Utilities.GetEmailAlertSettingsFromXML()
                Case SharedDefinitions.SettingsSection.DomainSettings
                    Dim DomainTable As DataTable = Utilities.GetDomainServerSettingsFromXML()
                    ' Domain settings are read as a DataTable and converted into connection
                    ' details, so they can be compared entry by entry with the list passed to
                    ' CheckForChanges1.
                    mdlStoredSettings = Utilities.DomainTableToDetails(DomainTable)
            End Select
        End Sub
#End Region
#Region "ICollectorMethodForStoredSettintgsChaneNotifier - CheckForChanges Interface Implementation - Executed on a monitor call"
        ''' <summary>
        ''' Receives the alert missions about to take effect; synchronization happens only when they
        ''' differ from the snapshot in hosts, credentials or event alert settings.
        ''' </summary>
        Public Sub CheckForChanges(ByVal FinalListenerMissionDetails As List(Of ListenerMissionSettings)) Implements SharedDefinitions.IListenerMissionObserver.CheckForChanges
            If (IsFinalAlertSettingsInducesServiceRestart(FinalListenerMissionDetails)) Then
                SynchronizeService()
            End If
        End Sub
        ''' <summary>
        ''' Implements the connection listener's CheckForChanges under another name, because the
        ''' mission observer's CheckForChanges already uses that name.
        ''' </summary>
        Public Sub CheckForChanges1(ByVal FinalConnectionDetails As List(Of ConnectionManagerDetails)) Implements SharedDefinitions.IConnectionChangeListener.CheckForChanges
            If (IsFinalDomainSettingsInducesServiceRestart(FinalConnectionDetails)) Then
                SynchronizeService()
            End If
        End Sub
        ''' <summary>
        ''' Returns True only when a change touches a domain that reads security event logs. Domains
        ''' whose flag is False on both sides can be added, removed or edited without any effect.
        ''' </summary>
        Private Function IsFinalDomainSettingsInducesServiceRestart(ByVal FinalConnectionDetails As List(Of ConnectionManagerDetails)) As Boolean
            Dim CachedConnections As List(Of ConnectionManagerDetails) = Nothing
            Try
                Try
                    ' CType of Nothing yields Nothing, so only a snapshot of some other type
                    ' reaches this catch.
                    CachedConnections = CType(mdlStoredSettings, List(Of ConnectionManagerDetails))
                Catch exCast As InvalidCastException
                    Utilities.WriteToLog(LogTitle, "IsFinalDomainSettingsInducesServiceRestart", String.Concat("Cast failed for domain settings . Message - ", exCast.Message), 0L, "")
                    Return False
                End Try

                If FinalConnectionDetails Is Nothing AndAlso CachedConnections Is Nothing Then
                    Return False
                End If

                ' With nothing stored, every final domain counts as added, so the result depends
                ' on whether any of them reads security logs.
                If FinalConnectionDetails IsNot Nothing AndAlso CachedConnections Is Nothing Then
                    Return FinalConnectionDetails.Exists(Function(curr) curr.IsReadSecurityEventLogs)
                End If

                ' Likewise, a Nothing final list means every stored domain was removed.
                If FinalConnectionDetails Is Nothing AndAlso CachedConnections IsNot Nothing Then
                    Return CachedConnections.Exists(Function(curr) curr.IsReadSecurityEventLogs)
                End If

                If (CachedConnections IsNot Nothing) AndAlso (FinalConnectionDetails IsNot Nothing) Then
                    ' Stored and final entries are matched by domain name, ignoring case. Example:
                    ' stored CORP reads logs as svc, and final corp reads logs as SVC with the
                    ' same password. The names and user names match ignoring case, so the entry is
                    ' not modified. A different password, which is compared case-sensitively,
                    ' would make it modified.
                    Dim RestartInfo As Object = New With {
                        .IsModifiedRestart = (From stored In CachedConnections Select stored
                                              Where FinalConnectionDetails.Exists(Function(cur)
                                                                                      With stored
                                                                                          If Utilities.IsStringsEqualsIgnoringCase(.DomainName, cur.DomainName) Then
                                                                                              ' A flag switch in either direction counts as a
                                                                                              ' modification on its own.
                                                                                              If .IsReadSecurityEventLogs <> cur.IsReadSecurityEventLogs Then
                                                                                                  Return True
                                                                                              End If

                                                                                              ' Credentials are compared only when both sides read
                                                                                              ' security logs.
                                                                                              If .IsReadSecurityEventLogs And cur.IsReadSecurityEventLogs Then
                                                                                                  If Not (Utilities.IsStringsEqualsIgnoringCase(.UserName, cur.UserName) AndAlso String.Equals(.Password, cur.Password)) Then
                                                                                                      Return True
                                                                                                  End If
                                                                                              End If
                                                                                          End If
                                                                                      End With
                                                                                  End Function)).Count() > 0,
                        .IsAddedRestart = (From cur In FinalConnectionDetails Select cur
                                           Where Not (From stor In CachedConnections Select stor.DomainName.ToUpper()).Contains(cur.DomainName.ToUpper())).FirstOrDefault(Function(added) added.IsReadSecurityEventLogs) IsNot Nothing,
                        .IsRemovedRestart = (From stor In CachedConnections Select stor
                                             Where Not (From cur In FinalConnectionDetails Select cur.DomainName.ToUpper()).Contains(stor.DomainName.ToUpper())).FirstOrDefault(Function(added) added.IsReadSecurityEventLogs) IsNot Nothing}

                    ' Added and removed domains are found by comparing upper-cased names. A
                    ' renamed domain therefore counts as one removal plus one addition, and each
                    ' counts only if that domain reads security logs.
                    Return (RestartInfo.IsModifiedRestart OrElse RestartInfo.IsAddedRestart OrElse RestartInfo.IsRemovedRestart)
                End If

            Catch ex As Exception
                ' After logging, the function ends without a Return and yields False, so an error
                ' here does not trigger synchronization.
                Utilities.WriteToLog(LogTitle, "IsFinalDomainSettingsInducesServiceRestart", ex.Message, 0L, "")
            End Try
        End Function
        ''' <summary>
        ''' Returns True when hosts were added, removed or replaced, or when a host present on both
        ''' sides changed its credentials or event alert settings.
        ''' </summary>
        Private Function IsFinalAlertSettingsInducesServiceRestart(ByVal FinalListenerMissionDetails As List(Of ListenerMissionSettings)) As Boolean
            Dim StoredMissions As List(Of ListenerMissionSettings) = Nothing
            Try
                Try
                    StoredMissions = CType(mdlStoredSettings, List(Of ListenerMissionSettings))
                Catch eX As InvalidCastException
                    Utilities.WriteToLog(LogTitle, "IsFinalAlertSettingsInducesServiceRestart", "Cast failed for Alert settings . Message - " & eX.Message, 0L, "")
                    Return False
                End Try
                If FinalListenerMissionDetails Is Nothing AndAlso StoredMissions Is Nothing Then
                    Utilities.WriteToLog(LogTitle, "IsFinalAlertSettingsInducesServiceRestart", "No alert settings is configured yet.", 0L, "") 'not configured yet
                    Return False
                End If
                ' GetMissionCount maps Nothing to 0, so a Nothing list and an empty list compare
                ' equal here. A differing count, such as 3 stored against 4 final, returns True
                ' without any further checks.
                If Not GetMissionCount(FinalListenerMissionDetails) = GetMissionCount(StoredMissions) Then 'hosts added or removed
                    Utilities.WriteToLog(LogTitle, "IsFinalAlertSettingsInducesServiceRestart", "Hosts added or removed", 0L, "")
                    Return True
                End If
                ' With equal counts, a host renamed on one side appears as a host missing from the
                ' other list. This catches replacements that the count check cannot see.
                If FinalListenerMissionDetails IsNot Nothing AndAlso StoredMissions IsNot Nothing AndAlso
                   (FinalListenerMissionDetails.Exists(Function(fin) Not StoredMissions.Exists(Function(sto) Utilities.IsStringsEqualsIgnoringCase(sto.HostName, fin.HostName))) OrElse
                    StoredMissions.Exists(Function(sto) Not FinalListenerMissionDetails.Exists(Function(fin) Utilities.IsStringsEqualsIgnoringCase(fin.HostName, sto.HostName)))) Then 'hosts replaced
                    Utilities.WriteToLog(LogTitle, "IsFinalAlertSettingsInducesServiceRestart", "Hosts added or removed", 0L, "")
                    Return True
                End If
                ' From here on, hosts correspond one to one, so only per-host details remain to be
                ' compared.
                Dim ret As Boolean = IsAnyAlertSettingsModificationInSameDCsAlone(StoredMissions, FinalListenerMissionDetails)
                If ret Then
                    Utilities.WriteToLog(LogTitle, "IsFinalAlertSettingsInducesServiceRestart", "Hosts are stable. EventInfo is changed.", 0L, "")
                End If
                Return ret
            Catch ec As Exception
                Utilities.WriteToLog(LogTitle, "IsFinalAlertSettingsInducesServiceRestart", ec.Message, 0L, "")
            End Try
        End Function
        ''' <summary>
        ''' Returning Nothing from an Integer function yields 0.
        ''' </summary>
        Private Function GetMissionCount(ByVal Missions As List(Of ListenerMissionSettings)) As Integer
            If Missions Is Nothing Then Return Nothing
            Return Missions.Count()
        End Function
        ''' <summary>
        ''' Returns True as soon as some final mission has a stored mission with the same host name
        ''' whose credentials or event list differ. Final hosts with no stored match make the lambda
        ''' return False and are ignored. When no difference is found, the function ends without a
        ''' Return and yields False.
        ''' </summary>
        Private Function IsAnyAlertSettingsModificationInSameDCsAlone(ByVal StoredMissions As List(Of ListenerMissionSettings), ByVal FinalMissions As List(Of ListenerMissionSettings)) As Boolean
            Try
                ' A Nothing FinalMissions throws at this point and is caught below, giving False.
                For Each CurrentMission As ListenerMissionSettings In FinalMissions
                    If StoredMissions.FirstOrDefault(Function(Initial)
                                                         With Initial
                                                             If Utilities.IsStringsEqualsIgnoringCase(.HostName, CurrentMission.HostName) Then
                                                                 ' User names are compared ignoring case, and
                                                                 ' passwords are compared exactly.
                                                                 If Not (Utilities.IsStringsEqualsIgnoringCase(.UserName, CurrentMission.UserName) AndAlso String.Equals(.Password, CurrentMission.Password)) Then
                                                                     Return True
                                                                 End If
                                                                 ' A different number of events for the same host is
                                                                 ' a modification by itself.
                                                                 If .EventIDInfo.Count = CurrentMission.EventIDInfo.Count Then
                                                                     ' Pairs every stored event with every final event
                                                                     ' that has the same EventID, and keeps the pairs
                                                                     ' where any alert field differs. Every element is
                                                                     ' cast to EventInfoForAlerts, so an element of
                                                                     ' another type throws and ends in the catch.
                                                                     ' Example: stored 4720 with threshold 5 against
                                                                     ' final 4720 with threshold 10 yields one pair, so
                                                                     ' the result is True.
                                                                     Dim ModifiedEvents As IEnumerable(Of EventInfoSpecification) =
                                                                         From ini In .EventIDInfo
                                                                         Let initialeve = ini
                                                                         From fieve In CurrentMission.EventIDInfo
                                                                         Let finaleve = fieve
                                                                         Where CType(initialeve, EventInfoForAlerts).EventID = CType(finaleve, EventInfoForAlerts).EventID AndAlso
                                                                               (CType(initialeve, EventInfoForAlerts).AlertThreshold <> CType(finaleve, EventInfoForAlerts).AlertThreshold OrElse
                                                                                Not Utilities.IsStringsEqualsIgnoringCase(CType(initialeve, EventInfoForAlerts).SMTPServerName, CType(finaleve, EventInfoForAlerts).SMTPServerName) OrElse
                                                                                Not Utilities.IsStringsEqualsIgnoringCase(CType(initialeve, EventInfoForAlerts).Sender, CType(finaleve, EventInfoForAlerts).Sender) OrElse
                                                                                Not Utilities.IsStringsEqualsIgnoringCase(CType(initialeve, EventInfoForAlerts).EventIDDescription, CType(finaleve, EventInfoForAlerts).EventIDDescription) OrElse
                                                                                Not Utilities.IsStringsEqualsIgnoringCase(CType(initialeve, EventInfoForAlerts).EmailAlertConfigured, CType(finaleve, EventInfoForAlerts).EmailAlertConfigured) OrElse
                                                                                Not Utilities.IsStringsEqualsIgnoringCase(CType(initialeve, EventInfoForAlerts).Recipients, CType(finaleve, EventInfoForAlerts).Recipients))
                                                                         Select initialeve
                                                                     If ModifiedEvents.Count() > 0 Then 'EventInfo edited
                                                                         Return True
                                                                     End If
                                                                     ' With equal counts and no field changes, any stored
                                                                     ' EventID missing from the final list means an event
                                                                     ' was swapped. Example: stored {4720, 4726} against
                                                                     ' final {4720, 4740} leaves 4726, so the result is
                                                                     ' True.
                                                                     Return (From iniUneve In .EventIDInfo Select CType(iniUneve, EventInfoForAlerts).EventID).Except(From finUneve In CurrentMission.EventIDInfo Select CType(finUneve, EventInfoForAlerts).EventID).Count() > 0
                                                                 Else 'eventinfo count modified
                                                                     Return True
                                                                 End If
                                                             End If
                                                         End With
                                                     End Function) IsNot Nothing Then 'found
                        ' A non-Nothing result means the lambda found a stored mission for this
                        ' host that differs from the final one.
                        Return True
                    End If
                Next
            Catch current As Exception
                ' After logging, the function ends without a Return and yields False.
                Utilities.WriteToLog(LogTitle, "IsAnyAlertSettingsModificationInSameDCsAlone", current.Message, 0L, "")
            End Try
        End Function
        ''' <summary>
        ''' Called from both entry points after a comparison returns True.
        ''' </summary>
        Private Sub SynchronizeService()
            ' Proceeds only when the section value has no bits set outside those of 11, that is,
            ' when masking it with 11 leaves it unchanged.
            If (mdlChangeNotifierType And CType(11, SharedDefinitions.SettingsSection)) = mdlChangeNotifierType Then
                ' A new Audit manager is created for each synchronization and is used only through
                ' the IWindowsServiceManager interface.
                Dim ServiceManager As IWindowsServiceManager = New Pelvera.ADChangeTracker.Manager.Audit()
                ServiceManager.SynchronizeService()
            End If
        End Sub
#End Region
    End Class
End Namespace
