' Implements the e-mail alert configuration dialog. A tree lists domain controllers; selecting one
' shows a grid of its per-event-ID alert settings, and selecting the root shows a summary of every
' configured alert. Initialize reads the alert list from XML once, and the form and its nested
' AlertOperations helper share that same list object, so every add, edit, remove and credential
' change happens in memory. The controller nodes are loaded the first time the root expands, by
' merging alert entries with stored connection-manager entries. Nothing is written until OK calls
' PublishSettingsUpdate, which saves the list to XML and raises AlertSettingsUpdated so the change
' notifier can compare the new settings.
Imports Pelvera.ADChangeTracker.Common.Channel
Imports Pelvera.ADChangeTracker.Common.Channel.BaseClasses
Imports Pelvera.ADChangeTracker.Common

Namespace Configuration
Friend Class ServiceAlertsForm

#Region " Attributes "

  ''' <summary>
  ''' Source name passed to Utilities.WriteToLog by the form-level methods and also by
  ''' ApplyConnectionChange.
  ''' </summary>
  Private Const MODULE_NAME As String = "Pelvera.ADChangeTracker.frmServiceAlerts"
  Private Const FORM_TEXT As String = "E-mail alerts configuration settings"


  ''' <summary>
  ''' The one alert list the form works with. The same object is handed to AlertOperations, to
  ''' frmAlertsConfigure.MissionSettings and to the tree-merge code, so a change made through
  ''' MyAlerts shows up here at once.
  ''' </summary>
  Private ListenerMissionSrc As List(Of ListenerMissionSettings)
  Private MyAlerts As AlertOperations = Nothing

  ''' <summary>
  ''' Receives the saved list through PrepareDifference after a successful write, so it can detect
  ''' what changed in the alert settings section.
  ''' </summary>
  Private alertMonitor As SharedDefinitions.IListenerMissionObserver

  ''' <summary>
  ''' Set by the right-click handler and read when the context menu opens; AllowRemoveDC controls
  ''' the visibility of the Connect As item.
  ''' </summary>
  Private AllowAddDC As Boolean
  Private AllowRemoveDC As Boolean
  ''' <summary>
  ''' Node under the last right-click. CtxConnectAs_Click reads its Tag, so it must be set before
  ''' the menu item runs.
  ''' </summary>
  Private selectedNode As TreeNode = Nothing

  ''' <summary>
  ''' Makes sure the controller nodes are loaded only on the first expansion of the root node.
  ''' </summary>
  Private alreadyExpanded As Boolean

  ''' <summary>
  ''' Node keys are separate from display texts. The two placeholder keys (FalseNode and NoDC) are
  ''' removed by InitializeNodes before real controllers are added.
  ''' UpdatedServersWithSettingsDetails uses the literals "&lt;DC&gt;" and "Computer_Blue" directly,
  ''' so renaming these constants means changing those literals too.
  ''' </summary>
  Private Class UiLabels
    Friend Const DomainControllersRootText As String = "Domain Controllers"
    Friend Const ComputersImageKey As String = "Computers"
    Friend Const DcRootKey As String = "<DC>"
    Friend Const ComputerBlueImageKey As String = "Computer_Blue"
    Friend Const NoDcPlaceholderText As String = "<No Domain Controller available. Right click here to add one.>"
    Friend Const WarnImageKey As String = "warn"
    Friend Const NoDcNodeKey As String = "<NoDC>"
    Friend Const FalseNodeText As String = "FalseNode"
    Friend Const FalseNodeKey As String = "<FalseNode>"
  End Class

  Private Class ConfirmMessages
    ''' <summary>
    ''' Combined with the event ID through the format "{0} '{1}' ?", giving a prompt such as "...
    ''' EventID '4720' ?".
    ''' </summary>
    Friend Const RemoveEventPrompt As String = "Are you sure you want to remove the event information with respect to EventID"
    Friend Const RemoveDcPrompt As String = "Are you sure you want to remove the Domain Controller"
  End Class

  ''' <summary>
  ''' In-memory editor over the shared alert list. Each change is made directly on
  ''' ListenerMissionSettings objects inside the list, and nothing is saved until
  ''' PublishSettingsUpdate writes the whole list and raises AlertSettingsUpdated.
  ''' </summary>
  Private Class AlertOperations

    Private Const CLASS_NAME As String = "Pelvera.ADChangeTracker.frmServiceAlerts.AlertOperations"

    Private ListenerMission As List(Of ListenerMissionSettings)

    Friend Delegate Sub AlertSettingsUpdatedHandler(ByVal UpdatedAlertDetails As List(Of ListenerMissionSettings))

    ''' <summary>
    ''' Subscribed by the form's Initialize to PrepareDifference. It is raised only after the XML
    ''' write succeeds.
    ''' </summary>
    Friend Event AlertSettingsUpdated As AlertSettingsUpdatedHandler

    Friend Sub New(ByRef rcvSource As List(Of ListenerMissionSettings))
      ' Stores the reference and does not copy it, so this class and the form edit one shared
      ' list.
      ListenerMission = rcvSource
    End Sub

#Region " AlertSettings Operations"

    ''' <summary>
    ''' Returns the event ID details for a particular domain controller 
    ''' </summary>
    ''' <param name="ComputerName">Domain Controller Name</param>
    ''' <returns>Event ID details</returns>
    ''' <remarks>This will be used to show the event ID details in the UI
    ''' </remarks>
    Friend Function GetEventInfoForDc(ByVal ComputerName As String) As List(Of EventInfoForAlerts)

      ' Returns Nothing in four cases: no list, no matching host, a host with no events, or an
      ' exception. The caller treats Nothing as "no settings defined", which shows the empty
      ' panel.
      If ListenerMission Is Nothing Then
        Return Nothing
      End If

      Try
        ' Host names are compared without regard to case, so "dc01" finds an entry stored as
        ' "DC01".
        Dim DCInfo As ListenerMissionSettings = ListenerMission.FirstOrDefault(Function(Detail As ListenerMissionSettings) _
         String.Equals(Detail.HostName, ComputerName, StringComparison.InvariantCultureIgnoreCase))

        If DCInfo Is Nothing Then
          Return Nothing
        Else
          ' An entry that exists but has no events also returns Nothing, never an empty list. This
          ' lets UpdateEventIDDisplayForDC select row 0 without checking the count.
          If Not (DCInfo.EventIDInfo Is Nothing) AndAlso DCInfo.EventIDInfo.Count > 0 Then
            Dim EventIDInfo As New List(Of EventInfoForAlerts)
            DCInfo.EventIDInfo.ForEach(Sub(wholeDetail As EventInfoSpecification)
                                         With wholeDetail
                                           ' Copies each stored specification into a new
                                           ' EventInfoForAlerts, the shape the grid and the
                                           ' configuration dialog use.
                                           EventIDInfo.Add(New EventInfoForAlerts(.EventID, .EmailAlertConfigured, .SMTPServerName, .Sender, .Recipients, .AlertThreshold, .EventIDDescription))
                                         End With
                                       End Sub)

            Return EventIDInfo
          End If

        End If
      Catch ex As Exception
        Utilities.WriteToLog(CLASS_NAME, "GetEventIDDetails", ex.Message, 0, "")
      End Try
      Return Nothing
    End Function

    ''' <summary>
    ''' Turns one dialog entry into one or more stored specifications. A comma-separated ID such as
    ''' "4720,4722," gives two specifications, 4720 and 4722, because empty pieces are skipped.
    ''' Returns Nothing only when the input is Nothing.
    ''' </summary>
    Private Function ConvertEventInfoToEventSpec(ByVal CurrentEventDetail As EventInfoForAlerts) As List(Of EventInfoSpecification)

      Dim EventSpecList As New List(Of EventInfoSpecification)

      If Not CurrentEventDetail Is Nothing Then

        With CurrentEventDetail
          If .EventID.Contains(",") Then
            Dim PossibleEventIDs() As String = .EventID.Split(","c)
            For Each PossibleEventID As String In PossibleEventIDs
              ' For a multi-ID entry, only the "Yes" case copies the SMTP, sender, recipient,
              ' threshold and description values. The "No" case stores empty strings and a
              ' threshold of 0.
              If .EmailAlertConfigured = "Yes" AndAlso PossibleEventID <> String.Empty Then
                EventSpecList.Add(New EventInfoSpecification(PossibleEventID, CStr(True), "Yes", .SMTPServerName, .Sender, .Recipients, .AlertThreshold, .EventIDDescription))
              ElseIf PossibleEventID <> String.Empty Then
                EventSpecList.Add(New EventInfoSpecification(PossibleEventID, CStr(True), "No", String.Empty, String.Empty, String.Empty, 0, String.Empty))
              End If
            Next
          ' A single ID copies every field whether alerts are on or off; only the third argument
          ' changes between "Yes" and "No".
          ElseIf .EmailAlertConfigured = "Yes" Then
            EventSpecList.Add(New EventInfoSpecification(.EventID, CStr(True), "Yes", .SMTPServerName, .Sender, .Recipients, .AlertThreshold, .EventIDDescription))
          Else
            EventSpecList.Add(New EventInfoSpecification(.EventID, CStr(True), "No", .SMTPServerName, .Sender, .Recipients, .AlertThreshold, .EventIDDescription))
          End If
        End With

        Return EventSpecList
      End If

      Return Nothing
    End Function

    ''' <summary>
    ''' Compares the whole EventId string without regard to case. A Nothing list counts as "not
    ''' present".
    ''' </summary>
    Private Function CheckIfEventIDExists(ByVal EventId As String, ByVal RefEventSpecList As List(Of EventInfoSpecification)) As Boolean

      If RefEventSpecList Is Nothing Then Return False

      'Check if there is already Event ID information configured
      Return RefEventSpecList.Exists(Function(wholeDetail As EventInfoSpecification) _
               String.Equals(wholeDetail.EventID, EventId, StringComparison.InvariantCultureIgnoreCase))
    End Function

    ''' <summary>
    ''' Creates a new alert entry for a controller that has none, built from the dialog's
    ''' credentials and its first event. The caller must pass a non-null CurrentEventDetail, because
    ''' AddRange throws on the Nothing that ConvertEventInfoToEventSpec returns for that input.
    ''' </summary>
    Private Sub AddNewDCEvents(ByVal DCInfo As DomainSelectionInfo, ByVal CurrentEventDetail As EventInfoForAlerts)

      If ListenerMission Is Nothing Then Return

      With DCInfo
        Dim EventIDDetailList As New List(Of EventInfoSpecification)
        EventIDDetailList.AddRange(ConvertEventInfoToEventSpec(CurrentEventDetail))
        ' The password is not part of this constructor call, so a new entry gets no Password value
        ' here; the Add branch of ApplyAlertChange sets it only for entries that already exist.
        ListenerMission.Add(New ListenerMissionSettings(.DCName, .DomainName, .UserName, EventIDDetailList, .DCNameInputOption))
      End With

    End Sub

    ''' <summary>
    ''' Saves the alert settings and raises the AlertSettingsUpdated event
    ''' </summary>
    ''' <returns>True if the settings were saved</returns>
    Friend Function PublishSettingsUpdate() As Boolean

      ' The short-circuit means nothing is written when the list is Nothing. If the list is
      ' Nothing or the write fails, the function reaches End Function and returns the Boolean
      ' default, False, so BtnOk_Click keeps the form open.
      If Not ListenerMission Is Nothing AndAlso SettingsXmlWriter.WriteListenerMissionSettingsToXML(ListenerMission) Then
        'Raise Alert settings updated event
        RaiseEvent AlertSettingsUpdated(ListenerMission)


        Return True
      End If

    End Function
#End Region

#Region " AddOrUpdateOrDeleteAlertSettings "

  
    ''' <summary>
    ''' Adds or Updates or Deletes the AlertSettings based on the requirement
    ''' </summary>
    ''' <param name="dcInfo">Domain Controller information</param>
    ''' <param name="AlertInfo">Event alert information</param>
    ''' <param name="ModificationType">Type of Modification performed (Add/ Edit/ Remove)</param>
    ''' <returns>Successs/Failure</returns>
    ''' <remarks>
    ''' There can be many event settings for a particular DC.
    ''' So deleting/editing uses EventID. An already existing EventID cannot be added again
    ''' </remarks>
    Friend Function ApplyAlertChange(ByVal dcInfo As DomainSelectionInfo, ByVal AlertInfo As EventInfoForAlerts, ByVal ModificationType As SharedDefinitions.ObjectAction) As Boolean

      'Query the existing records for the DCName 
      Dim ExistingAlertSetting As ListenerMissionSettings = Nothing

      Try

        ' Both arguments must be non-null; if either is Nothing the method falls through to False
        ' without touching the list.
        If Not dcInfo Is Nothing AndAlso Not AlertInfo Is Nothing Then

          'Check if there is already Event ID information configured
          If ModificationType = SharedDefinitions.ObjectAction.Add AndAlso ListenerMission Is Nothing Then
            AddNewDCEvents(dcInfo, AlertInfo)

            Return True
          End If

          If Not ListenerMission Is Nothing Then
            ' Finds the controller's entry by host name without regard to case. Nothing here means
            ' the controller has no alert settings yet.
            ExistingAlertSetting = ListenerMission.FirstOrDefault(Function(Detail As ListenerMissionSettings) _
                                    String.Equals(Detail.HostName, dcInfo.DCName, StringComparison.InvariantCultureIgnoreCase))

            Select Case ModificationType
              Case SharedDefinitions.ObjectAction.Add
                'Add a new element 
                If ExistingAlertSetting Is Nothing Then
                  AddNewDCEvents(dcInfo, AlertInfo)
                  Return True
                Else
                  With ExistingAlertSetting
                    ' A duplicate event ID makes Add return False; the existing entry and its
                    ' credentials stay unchanged.
                    If Not CheckIfEventIDExists(AlertInfo.EventID, .EventIDInfo) Then
                      ' Adding an event also refreshes the stored credentials and input option
                      ' from the currently selected controller node.
                      .UserName = dcInfo.UserName
                      .Password = dcInfo.AuthInfo
                      .DCInputOption = dcInfo.DCNameInputOption
                      .EventIDInfo.AddRange(ConvertEventInfoToEventSpec(AlertInfo))
                      Return True
                    End If
                  End With
                End If

              ' Edit and Remove share the lookup: the event is found by ID without regard to case.
              ' If the ID is missing, both return False.
              Case SharedDefinitions.ObjectAction.Edit, SharedDefinitions.ObjectAction.Remove
                If Not ExistingAlertSetting Is Nothing Then
                  With ExistingAlertSetting
                    If Not .EventIDInfo Is Nothing Then
                      Dim EventInfo As EventInfoSpecification = .EventIDInfo.FirstOrDefault(Function(Eve As EventInfoSpecification) _
                                            String.Equals(Eve.EventID, AlertInfo.EventID, StringComparison.InvariantCultureIgnoreCase))

                      If Not EventInfo Is Nothing Then
                        If ModificationType = SharedDefinitions.ObjectAction.Edit Then
                          With EventInfo
                            ' Every field is overwritten in place on the stored object, so the
                            ' change is visible through ListenerMissionSrc immediately.
                            .EventID = AlertInfo.EventID
                            .EmailAlertConfigured = AlertInfo.EmailAlertConfigured
                            .SMTPServerName = AlertInfo.SMTPServerName
                            .Sender = AlertInfo.Sender
                            .Recipients = AlertInfo.Recipients
                            .AlertThreshold = AlertInfo.AlertThreshold
                            .EventIDDescription = AlertInfo.EventIDDescription
                          End With
                        End If

                        If ModificationType = SharedDefinitions.ObjectAction.Remove Then
                          .EventIDInfo.Remove(EventInfo)

                          ' Removing the last event also drops the controller's entry, so a saved
                          ' list never holds a controller with zero events from this path. For
                          ' example, a controller with events {4720}, after removing 4720,
                          ' disappears from the summary.
                          If .EventIDInfo.Count = 0 Then
                            ListenerMission.Remove(ExistingAlertSetting)
                          End If
                        End If

                        Return True
                      End If
                    End If
                  End With
                End If
            End Select
          End If
        End If

      Catch ex As Exception
        Utilities.WriteToLog(CLASS_NAME, "AddOrUpdateOrDeleteAlertSettings", ex.Message, 0, "")
      End Try
      ' Reached when the arguments are null, the action is a duplicate Add or an unmatched Edit or
      ' Remove, the action has no case (such as ShowProperties), or an exception occurs.
      Return False
    End Function
#End Region

#Region " Update Or Delete ConnectionSpecification "

    ''' <summary>
    ''' Accepts the updates in Domain Controllers and deletes the AlertSettings for the DC if it is removed
    ''' </summary>
    ''' <param name="dcInfo">Domain controller info</param>
    ''' <param name="OperationType">Denotes the type of operation (ConnectAs/ Remove)</param>
    Friend Function ApplyConnectionChange(ByVal dcInfo As DomainSelectionInfo, ByVal OperationType As DomainAction) As Boolean

      'Get the Connection Specification for th DC Name
      Dim ExistingAlertSetting As ListenerMissionSettings = Nothing
      Try
        If Not dcInfo Is Nothing AndAlso Not ListenerMission Is Nothing Then
          ExistingAlertSetting = ListenerMission.FirstOrDefault(Function(Detail As ListenerMissionSettings) _
                                  String.Equals(Detail.HostName, dcInfo.DCName, StringComparison.InvariantCultureIgnoreCase))

          If Not ExistingAlertSetting Is Nothing Then

            Select Case OperationType

              Case DomainAction.ConnectAs
                'Update the User name/ Password
                With dcInfo
                  ' ConnectAs copies the new user name and password onto the stored entry, which
                  ' is saved on the next successful OK.
                  ExistingAlertSetting.UserName = .UserName
                  ExistingAlertSetting.Password = .AuthInfo
                  Return True
                End With

              Case DomainAction.Remove
                'Delete the DC 
                ListenerMission.Remove(ExistingAlertSetting)
                Return True

            End Select
          End If
        End If
      Catch ex As Exception
        Utilities.WriteToLog(MODULE_NAME, "UpdateORDeleteConnectionSettings", ex.Message, 0, "")
      End Try
      Return False
    End Function

#End Region
  End Class

#End Region

  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Initialize()

  End Sub

  ''' <summary>
  ''' Must run before the form loads, because ShowAlerts and every later handler depend on MyAlerts
  ''' and ListenerMissionSrc.
  ''' </summary>
  Private Sub Initialize()

    ListenerMissionSrc = Utilities.GetEmailAlertSettingsFromXML()
    If ListenerMissionSrc Is Nothing Then
      ' Replacing a missing list with an empty one means MyAlerts always receives a real list, so
      ' its Nothing checks do not block adding the first controller.
      ListenerMissionSrc = New List(Of ListenerMissionSettings)
    End If

    MyAlerts = New AlertOperations(ListenerMissionSrc)

    alertMonitor = New StoredSettingsChangeNotifier(SharedDefinitions.SettingsSection.AlertSettings)
    ' Connects the save event to the change notifier; without it, a successful OK would write the
    ' XML but report no difference.
    AddHandler MyAlerts.AlertSettingsUpdated, AddressOf PrepareDifference
  End Sub

  Private Sub ServiceAlertsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ShowAlerts()
  End Sub

  ''' <summary>
  ''' Gets the List of Servers added
  ''' </summary>
  ''' <value>List of Servers added</value>
  ''' <returns>List of Domain Controller servers shown in the tree view</returns>
  ''' <remarks>Returns Nothing if there are no servers in the tree view</remarks>
  Private ReadOnly Property UpdatedServersWithSettingsDetails() As List(Of String)
    Get
      ' Collects the display texts (upper-cased names) of the real controller nodes. Placeholder
      ' nodes do not use the blue computer image, so they are excluded. Returns Nothing rather
      ' than an empty list when no controller nodes exist.
      Dim listOfServers As List(Of String) = Nothing
      Dim ChildNodeForDCs As TreeNode
      If tvwDomainControllers.Nodes("<DC>").Nodes.Count > 0 Then
        listOfServers = New List(Of String)
        For Each ChildNodeForDCs In tvwDomainControllers.Nodes("<DC>").Nodes
          If String.Equals(ChildNodeForDCs.ImageKey, "Computer_Blue") Then
            listOfServers.Add(ChildNodeForDCs.Text)
          End If
        Next

        If listOfServers.Count = 0 Then
          listOfServers = Nothing
        End If
      End If

      Return listOfServers
    End Get

  End Property

  ''' <summary>
  ''' Rebuilds the tree from scratch with only the root and a placeholder child; the real
  ''' controllers come later from the AfterExpand handler.
  ''' </summary>
  Private Sub ShowAlerts()

    Me.Text = FORM_TEXT

    'Hide the controls
    InitializeControls()

    With tvwDomainControllers
      .Refresh()
      .Nodes.Clear()

      .ImageList = My.Forms.mdiADCTracker.img16by16
      .ContextMenuStrip = CtxMenuStrip
      .Nodes.Add(UiLabels.DcRootKey, UiLabels.DomainControllersRootText, UiLabels.ComputersImageKey, UiLabels.ComputersImageKey)
      ' The placeholder gives the root a child to expand. InitializeNodes removes it before the
      ' real controllers are added.
      .Nodes(UiLabels.DcRootKey).Nodes.Add(UiLabels.FalseNodeKey, UiLabels.FalseNodeText)
      .ExpandAll()
    End With

    'Prepare datagrid
    GridHelpers.GridFormatter.GetDataGridEnhanced(GrdAlertsConfigured, SharedDefinitions.ColumnSizeMode.DefaultEnhanceWithScrollBars)
    ' Starts with the summary grid visible and the "no settings" panel hidden.
    DefineAlert(True)
    GridHelpers.GridFormatter.GetDataGridEnhanced(GrdAlertSummary, SharedDefinitions.ColumnSizeMode.DefaultEnhanceWithScrollBars)
    ' Paired with GrdAlertSummary_CellFormatting, which paints selected rows in the same color.
    GrdAlertSummary.DefaultCellStyle.SelectionBackColor = Color.CornflowerBlue

    'Select SERVER node
    tvwDomainControllers.SelectedNode = tvwDomainControllers.Nodes(UiLabels.DcRootKey)

  End Sub


#Region " TreeNode updates "

  ''' <summary>
  ''' Updates the Tree View Control 
  ''' </summary>
  ''' <param name="DCSrvNode">Root Node</param>
  ''' <remarks>Loads the nodes based on the Listener Mission Settings</remarks>
  Private Sub UpdateDCNodes(ByVal DCSrvNode As TreeNode)

    Try
      ' Removes the placeholder nodes before adding controllers, so "FalseNode" never sits beside
      ' a real controller.
      InitializeNodes()
      ' The merged list comes from alert entries and connection-manager entries; when a name
      ' appears in both, the alert entry wins.
      Dim lmsDomainControllers As List(Of DomainSelectionInfo) = RetrieveUpdatedDomainControllers()
      If Not lmsDomainControllers Is Nothing AndAlso lmsDomainControllers.Count > 0 Then

        For Each ListenerMission As DomainSelectionInfo In lmsDomainControllers
          ' Node keys are the raw DC names and texts are upper-cased. A name whose key already
          ' exists is skipped, so repeated calls do not add duplicates.
          If Not tvwDomainControllers.Nodes(UiLabels.DcRootKey).Nodes.ContainsKey(ListenerMission.DCName) Then
            DCSrvNode.Nodes.Add(ListenerMission.DCName, ListenerMission.DCName.ToUpper, UiLabels.ComputerBlueImageKey, UiLabels.ComputerBlueImageKey)
            ' The Tag holds the DomainSelectionInfo, which CurrentDCLoaded, Connect As and alert
            ' edits later read back.
            DCSrvNode.Nodes(ListenerMission.DCName).Tag = ListenerMission
          End If
        Next
      Else
        ' With no controllers at all, a warning node is shown. Right-clicking it still enables Add
        ' DC, because the MouseDown handler treats the NoDC key like the root.
        DCSrvNode.Nodes.Add(UiLabels.NoDcNodeKey, UiLabels.NoDcPlaceholderText, UiLabels.WarnImageKey, UiLabels.WarnImageKey)
      End If
    Catch ex As Exception
      Utilities.WriteToLog(MODULE_NAME, "AddDCsToTreeView", ex.Message, 0, "")
    End Try
  End Sub

  ''' <summary>
  ''' Maps any UIADCConnection sequence to DomainSelectionInfo: HostName becomes DCName and Password
  ''' becomes AuthInfo. It is used for both connection-manager entries and alert entries. Returns
  ''' Nothing for a null or empty input, never an empty list.
  ''' </summary>
  Private Function ConvertToDomainSelectionInfo(ByVal ResultedDCList As IEnumerable(Of UIADCConnection)) As List(Of DomainSelectionInfo)

    Try
      If Not ResultedDCList Is Nothing AndAlso ResultedDCList.Count > 0 Then
        Dim listenerMissionSettings As List(Of DomainSelectionInfo) = New List(Of DomainSelectionInfo)()
        Dim updatedDomainSelection As DomainSelectionInfo
        For Each ResultedDCInfo As UIADCConnection In ResultedDCList
          updatedDomainSelection = New DomainSelectionInfo()
          With ResultedDCInfo
            updatedDomainSelection.DCName = .HostName
            updatedDomainSelection.DomainName = .DomainName
            updatedDomainSelection.UserName = .UserName
            updatedDomainSelection.AuthInfo = .Password
            updatedDomainSelection.DCNameInputOption = .DCInputOption
          End With

          listenerMissionSettings.Add(updatedDomainSelection)
          updatedDomainSelection = Nothing
        Next

        Return listenerMissionSettings
      End If
    Catch ex As Exception
      Utilities.WriteToLog(MODULE_NAME, "ConvertToDomainSelectionInfo", ex.Message, 0, "")
    End Try


    Return Nothing
  End Function

  ''' <summary>
  ''' Merges the two sources by upper-cased name, and alert entries keep priority. For example,
  ''' alerts {DC1} and connections {dc1, DC2} intersect on {DC1}, dc1 is removed from the connection
  ''' list, and the result is DC1 (from alerts) followed by DC2.
  ''' </summary>
  Private Function RetrieveUpdatedDomainControllers() As List(Of DomainSelectionInfo)

    Try
      Dim FullList As List(Of DomainSelectionInfo) = ConvertToDomainSelectionInfo(Utilities.GetConnectionManagerDetailsFromXML())
      Dim listenerResults As List(Of DomainSelectionInfo) = ConvertToDomainSelectionInfo(ListenerMissionSrc)

      If Not listenerResults Is Nothing AndAlso Not FullList Is Nothing Then

        'Check if there are common elements
        Dim CombinedList As IEnumerable(Of String) = listenerResults.Select(Function(AlertInfo As DomainSelectionInfo) AlertInfo.DCName.ToUpper).Intersect(FullList.Select(Function(TrackInfo As DomainSelectionInfo) TrackInfo.DCName.ToUpper))
        ' RemoveAll changes the list built from connection-manager data, not the stored settings.
        If CombinedList.Count > 0 Then FullList.RemoveAll(Function(FullInfo As DomainSelectionInfo) (CombinedList.Contains(FullInfo.DCName.ToUpper())))
        If Not FullList Is Nothing Then
          listenerResults.AddRange(FullList)
        End If

        Return listenerResults
      ElseIf Not listenerResults Is Nothing Then
        Return listenerResults
      ElseIf Not FullList Is Nothing Then
        Return FullList
      End If


    Catch ex As Exception
      Utilities.WriteToLog(MODULE_NAME, "GetConvertedDomainSelectionInfoFromStoredSettings", ex.Message, 0, "")
    End Try

    Return Nothing
  End Function

  ''' <summary>
  ''' Adds or Updates the Domain Controllers in the Treeview (for Alerts settings)
  ''' </summary>
  ''' <param name="DCName">Domain Controller name to be added in the treeview</param>
  ''' <param name="DCInfo">Prior settings if any</param>
  ''' <remarks>If the Domain Controller already exists in the treeview, it is not added again</remarks>
  Private Sub AddOrUpdateDCsinTreeview(ByVal DCName As String, ByVal DCInfo As DomainSelectionInfo, ByVal DCOperation As DomainAction)

    ' Used by both Add DC and Connect As. It adds a node only when the key is missing, then
    ' refreshes its Tag and, for Connect As, the labels.
    Dim ExistingNodes() As TreeNode
    Try
      ' Find searches every level by node key, so a controller already present under the root is
      ' not added twice.
      ExistingNodes = tvwDomainControllers.Nodes.Find(DCName, True)

      If ExistingNodes Is Nothing OrElse ExistingNodes.Count = 0 Then
        tvwDomainControllers.Nodes(UiLabels.DcRootKey).Nodes.Add(DCName, DCName.ToUpper, UiLabels.ComputerBlueImageKey, UiLabels.ComputerBlueImageKey)
        tvwDomainControllers.ExpandAll()
        ' Selecting the new node raises AfterSelect, which reloads the right-hand views for it.
        tvwDomainControllers.SelectedNode = tvwDomainControllers.Nodes(UiLabels.DcRootKey).Nodes(DCName)
      End If

      If Not DCInfo Is Nothing Then
        ' Replacing the Tag keeps the node's connection details in step with what the dialog
        ' returned.
        tvwDomainControllers.Nodes(UiLabels.DcRootKey).Nodes(DCName).Tag = DCInfo
      End If

      If DCOperation = DomainAction.ConnectAs Then
        'show load events 
        LoadDomainControllerInformation(DCInfo)
      End If

      With DCInfo
        ' Registers the dialog's credentials as a profile the first time a user name is seen;
        ' later calls for the same name do not overwrite the stored credentials.
        If Not ProfileManagerBase.IsProfileExists(.UserName) Then
          ProfileManagerBase.AddProfile(.UserName, .AuthInfo)
        End If
      End With


    Catch ex As Exception
      Utilities.WriteToLog(MODULE_NAME, "AddOrUpdateDCsinTreeview", ex.Message, 0, "")
    End Try
  End Sub
#End Region

#Region " Connect As... Or Add DC .... "

  ''' <summary>
  ''' Opens the controller selection dialog. With an argument it works in edit mode on that same
  ''' object; without one it starts from a new object. Returns the object on OK, and Nothing on
  ''' cancel or error.
  ''' </summary>
  Private Function GetAuthenticatedDCInfo(Optional ByVal dcDomainInfo As DomainSelectionInfo = Nothing) As DomainSelectionInfo

    Dim Operation As String = String.Empty

    Try
      Using objSelectDCs As New frmDCSelection(SharedDefinitions.SettingsCategory.AlertSettings)
      Dim resultedAuthInfo As DomainSelectionInfo

      If Not dcDomainInfo Is Nothing Then
        Operation = "Edit"
        ' The dialog receives the node's own Tag object, so any values it changes are changed on
        ' that object directly.
        resultedAuthInfo = dcDomainInfo 'Gets the info to the instance
        objSelectDCs.IsEditMode = True
      Else
        'Get possible DC
        Operation = "Add"
        ' The list of names already in the tree goes to the dialog in add mode.
        objSelectDCs.AlreadyConnectedDCs = UpdatedServersWithSettingsDetails
        resultedAuthInfo = New DomainSelectionInfo() 'This would be filled by defintion (no param) 
      End If

      With objSelectDCs
        .DomainSelectionObject = resultedAuthInfo
        If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
          Return resultedAuthInfo
        End If
      End With
      End Using

    Catch ex As Exception
      ' Operation exists only to label the log entry "Add" or "Edit".
      Utilities.WriteToLog(MODULE_NAME, "GetAuthenticatedDCInfo - " & Operation, ex.Message, 0, "")
    End Try

    Return Nothing
  End Function

  ''' <summary>
  ''' Removes the two placeholder nodes if they exist. Runs before real controllers are added, and
  ''' is safe to call repeatedly.
  ''' </summary>
  Private Sub InitializeNodes()
    If tvwDomainControllers.Nodes(UiLabels.DcRootKey).Nodes.ContainsKey(UiLabels.FalseNodeKey) Then
      tvwDomainControllers.Nodes(UiLabels.DcRootKey).Nodes(UiLabels.FalseNodeKey).Remove()
    End If

    If tvwDomainControllers.Nodes(UiLabels.DcRootKey).Nodes.ContainsKey(UiLabels.NoDcNodeKey) Then
      tvwDomainControllers.Nodes(UiLabels.DcRootKey).Nodes(UiLabels.NoDcNodeKey).Remove()
    End If
  End Sub

#End Region


  Private Sub tvwDomainControllers_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwDomainControllers.MouseDown
    Try
      ' Only a single right click changes the menu state, and it runs before the context menu
      ' opens.
      If e.Clicks = 1 AndAlso e.Button = System.Windows.Forms.MouseButtons.Right Then
        selectedNode = tvwDomainControllers.GetNodeAt(e.X, e.Y)
        ' Empty space, the root and the NoDC warning allow only Add DC.
        If selectedNode Is Nothing OrElse String.Equals(selectedNode.Name, UiLabels.DcRootKey) OrElse String.Equals(selectedNode.Name, UiLabels.NoDcNodeKey) Then
          ResetMPMCommand(True, False)
        Else
          ' A real controller node allows only Connect As. Other nodes, such as FalseNode, leave
          ' the previous flags unchanged.
          If String.Equals(selectedNode.SelectedImageKey, UiLabels.ComputerBlueImageKey) Then
            ResetMPMCommand(False, True)
          End If
        End If

        If Not selectedNode Is Nothing Then
          ' Selecting the clicked node makes the right-hand view and CurrentDCLoaded match the
          ' node the menu acts on.
          tvwDomainControllers.SelectedNode = selectedNode
        End If
      End If
    Catch ex As Exception
      Utilities.WriteToLog(MODULE_NAME, "tvwDomainControllers_MouseDown", ex.Message, 0, "")
    End Try

  End Sub

  'This is to get the context menu
  Private Sub ResetMPMCommand(ByVal shwAddDc As Boolean, ByVal shwRemoveDC As Boolean)
    AllowAddDC = shwAddDc
    AllowRemoveDC = shwRemoveDC
  End Sub

  ''' <summary>
  ''' Applies the flags set in the MouseDown handler to the two menu items.
  ''' </summary>
  Private Sub CtxMenuStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CtxMenuStrip.Opening
    CtxAddDc.Visible = AllowAddDC
    CtxConnectAs.Visible = AllowRemoveDC
  End Sub

  ''' <summary>
  ''' Adding a controller only puts it in the tree. It enters the alert settings when its first
  ''' event is added through ApplyAlertChange.
  ''' </summary>
  Private Sub CtxAddDc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxAddDc.Click

    Dim dcDestination As DomainSelectionInfo = GetAuthenticatedDCInfo()

    If Not dcDestination Is Nothing Then
      'reset the initialize Nodes
      InitializeNodes()
      ' DomainAction.Add skips the label refresh that ConnectAs performs in
      ' AddOrUpdateDCsinTreeview.
      AddOrUpdateDCsinTreeview(dcDestination.DCName, dcDestination, DomainAction.Add)
    End If
  End Sub

  Private Sub CtxConnectAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CtxConnectAs.Click
    If Not selectedNode Is Nothing Then
      ' Passes the node's Tag so the dialog opens in edit mode with the current details.
      Dim dcDestination As DomainSelectionInfo = GetAuthenticatedDCInfo(CType(selectedNode.Tag, DomainSelectionInfo))
      If Not dcDestination Is Nothing Then
        AddOrUpdateDCsinTreeview(dcDestination.DCName, dcDestination, DomainAction.ConnectAs)
        ' Updates the stored credentials only when the controller already has alert settings;
        ' otherwise this call returns False and only the tree changes.
        MyAlerts.ApplyConnectionChange(dcDestination, DomainAction.ConnectAs)
      End If
    End If

  End Sub


  Private Sub tvwDomainControllers_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomainControllers.AfterSelect
    LoadEventInfoViews()
  End Sub

  Private Sub tvwDomainControllers_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomainControllers.AfterExpand
    ' The root's first expansion, including the ExpandAll in ShowAlerts, loads the controller
    ' nodes once; later expansions do nothing.
    If String.Equals(e.Node.Name, UiLabels.DcRootKey) AndAlso Not alreadyExpanded Then
    UpdateDCNodes(e.Node)
    alreadyExpanded = True
    End If
  End Sub

  Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOk.Click
    ' The form stays open when the write fails, so the edited settings are kept.
    If Not MyAlerts.PublishSettingsUpdate() Then
      MessageBox.Show("The e-mail alert settings could not be saved.", Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
      Return
    End If
    ' Closing only after a successful write means the notifier has already received
    ' AlertSettingsUpdated.
    Close()
  End Sub

  Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCancel.Click
    ' Closes without writing, so in-memory changes to ListenerMissionSrc are not saved to the XML.
    Close()
  End Sub


#Region " Viewing EventInfo "

  Private Sub LoadEventInfoViews()

    Try
      If Not CurrentSelectedDC Is Nothing Then
        ' The node's image key decides the view: a blue computer is a controller, and the
        ' Computers image is the root.
        If String.Equals(CurrentSelectedImageKey, UiLabels.ComputerBlueImageKey) Then
          GrdAlertSummary.Visible = False
          LoadDomainControllerInformation(CurrentDCLoaded)

          If Not MyAlerts Is Nothing Then
            ' Looks up settings by the node key, which is the raw DC name used when the node was
            ' added.
            Dim eventIDSetting As List(Of EventInfoForAlerts) = MyAlerts.GetEventInfoForDc(tvwDomainControllers.SelectedNode.Name)
            UpdateEventIDDisplayForDC(eventIDSetting)
          End If
        Else
          'either DC Server Root/ No DC / Folder
          DisplayControls(False, False)

          ' The root shows the cross-controller summary; placeholder nodes show nothing.
          If String.Equals(CurrentSelectedImageKey, UiLabels.ComputersImageKey) Then
            'summarize the alerts data
            SummarizeUpdatedAlertSettingsData()
          End If
        End If
      End If


    Catch ex As Exception
      Utilities.WriteToLog(MODULE_NAME, "LoadEventInfoViews", ex.Message, 0, "")
    End Try

  End Sub

  Private Sub InitializeControls()
    GpboxStatus.Visible = False
    tlstrpOperations.Visible = False
    GrdAlertsConfigured.Visible = False
    pnlNoSettingsDefined.Visible = False
  End Sub

  ''' <summary>
  ''' With StatusToBeShown False, every detail control is hidden. Otherwise the grid or the "no
  ''' settings" panel shows depending on AlertInfoExists, and Edit, Delete and Properties are
  ''' enabled only when rows exist.
  ''' </summary>
  Private Sub DisplayControls(ByVal StatusToBeShown As Boolean, ByVal AlertInfoExists As Boolean)
    If StatusToBeShown Then
      GpboxStatus.Visible = StatusToBeShown
      tlstrpOperations.Visible = StatusToBeShown

      'If No Settings defined for the DC
      pnlNoSettingsDefined.Visible = Not AlertInfoExists

      GrdAlertsConfigured.Visible = AlertInfoExists

      EditEventIDButton.Enabled = AlertInfoExists
      DeleteEventIDButton.Enabled = AlertInfoExists
      PropertiesButton.Enabled = AlertInfoExists

    Else
      InitializeControls()
    End If
  End Sub


  Private Sub LoadDomainControllerInformation(ByVal AuthData As DomainSelectionInfo)
    If Not AuthData Is Nothing Then
      LblDcName.Text = AuthData.DCName
      ' A blank user name means the current logon is used, so the label shows that user instead.
      LblUserName.Text = If(String.IsNullOrEmpty(AuthData.UserName), Utilities.CurrentlyLoggedOnUserName, AuthData.UserName)
    Else
      LblDcName.Text = String.Empty
      LblUserName.Text = String.Empty
    End If
  End Sub

  ''' <summary>
  ''' A Nothing argument means the controller has no events and shows the empty panel. A non-null
  ''' list always has at least one item, because GetEventInfoForDc returns Nothing for an empty
  ''' list.
  ''' </summary>
  Private Sub UpdateEventIDDisplayForDC(ByVal dcAlertSettings As List(Of EventInfoForAlerts))

    Dim alertSettingsDataTable As DataTable = Nothing
    Try
      If Not dcAlertSettings Is Nothing Then
        alertSettingsDataTable = New DataTable()
        ' The column names written below must match the header defined for "EmailAlertsSettings";
        ' GetCurrentlySelectedEventInfo reads the same names back.
        CommonFunctions.SetReportHeader("EmailAlertsSettings", alertSettingsDataTable)


        Dim alertSettingsForDCRow As DataRow
        For Each alertInfo As EventInfoForAlerts In dcAlertSettings
          alertSettingsForDCRow = alertSettingsDataTable.NewRow()
          With alertInfo
            alertSettingsForDCRow("Event ID") = .EventID
            alertSettingsForDCRow("E-mail Alert Configured") = .EmailAlertConfigured
            alertSettingsForDCRow("Sender") = .Sender
            alertSettingsForDCRow("Recipients") = .Recipients
            alertSettingsForDCRow("SMTP Server Name") = .SMTPServerName
            alertSettingsForDCRow("Send Alerts for every __ events") = .AlertThreshold
            alertSettingsForDCRow("Description") = .EventIDDescription
          End With

          alertSettingsDataTable.Rows.Add(alertSettingsForDCRow)
        Next

        GrdAlertsConfigured.DataSource = alertSettingsDataTable

        ' Selecting the first row gives Edit, Delete and Properties a row to act on through
        ' GetCurrentlySelectedEventInfo.
        GrdAlertsConfigured.Rows(0).Selected = True

        DisplayControls(True, True)
      Else
        DisplayControls(True, False)
      End If
    Catch ex As Exception
      Utilities.WriteToLog(MODULE_NAME, "UpdateEventIDDisplayForDC", ex.Message, 0, "")
    Finally
      If Not alertSettingsDataTable Is Nothing Then alertSettingsDataTable.Dispose()

    End Try

  End Sub

#End Region

#Region " Adding Event ID settings "

  'Shows either the alert summary grid or the "no settings" panel
  Private Sub DefineAlert(ByVal NeedConfig As Boolean)

    ' Shows the summary grid when NeedConfig is True, and the "no settings" panel otherwise.
    pnlNoSettingsDefined.Visible = Not NeedConfig
    GrdAlertSummary.Visible = NeedConfig

  End Sub

  ''' <summary>
  ''' ConnectAs makes AddOrUpdateDCsinTreeview refresh the labels; ConnectAs and Remove are the two
  ''' cases ApplyConnectionChange acts on.
  ''' </summary>
  Private Enum DomainAction As Integer
    ConnectAs = 1
    Add = 2
    Remove = 3
  End Enum

  ''' <summary>
  ''' One handler serves all four toolbar buttons; the sender's Name decides the action.
  ''' </summary>
  Private Sub EventIDButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _
    AddNewEventIDButton.Click, EditEventIDButton.Click, DeleteEventIDButton.Click, PropertiesButton.Click
    PerformCRUDoperationOnEventInfo(sender)
  End Sub

  ''' <summary>
  ''' Provides the CRUD operations for alert information
  ''' </summary>
  ''' <param name="sender">Control which initiated it</param>
  ''' <remarks>This would either be AddNewEventIDButton/ DeleteEventIDButton/ ... </remarks>
  Private Sub PerformCRUDoperationOnEventInfo(ByVal sender As Object)

    'Define the type of CRUD operation taking place

    Dim ModificationType As SharedDefinitions.ObjectAction = GetModificationType(sender)

    Dim ModificationStatus As Boolean
    Try

      ' An unrecognised sender gives Unknown, and nothing happens.
      If Not ModificationType = SharedDefinitions.ObjectAction.Unknown Then
        Dim AlertInfoForDC As EventInfoForAlerts = Nothing

        If ModificationType = SharedDefinitions.ObjectAction.Add Then
          ' For Add, a blank object goes to the dialog, and that same object then goes to
          ' ApplyAlertChange, so the values set on it are the ones stored.
          AlertInfoForDC = New EventInfoForAlerts()
        Else
          ' Edit, Remove and Properties start from the selected grid row, rebuilt from its cells.
          AlertInfoForDC = GetCurrentlySelectedEventInfo()
        End If

        Select Case ModificationType
          Case SharedDefinitions.ObjectAction.Remove
            'Display the message 
            ModificationStatus = System.Windows.Forms.DialogResult.Yes = MessageBox.Show(String.Format("{0} '{1}' ?", ConfirmMessages.RemoveEventPrompt, AlertInfoForDC.EventID), Me.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Information)

          Case SharedDefinitions.ObjectAction.Add, SharedDefinitions.ObjectAction.Edit, SharedDefinitions.ObjectAction.ShowProperties
            ' The dialog reports through the ByRef ModificationStatus, and only an OK with IsSaved
            ' set lets the change go through.
            OpenAlertConfigDialog(ModificationType, AlertInfoForDC, ModificationStatus)
        End Select

        ' ShowProperties can reach this point too, but ApplyAlertChange has no case for it and
        ' returns False, so the grid is not refreshed.
        If ModificationStatus Then
          Dim dcSettings As DomainSelectionInfo = CurrentDCLoaded
          If MyAlerts.ApplyAlertChange(dcSettings, AlertInfoForDC, ModificationType) Then
            LoadDomainControllerInformation(dcSettings)
            ' The grid is re-read from the shared list by node key, so it shows the stored result
            ' rather than what the dialog returned.
            UpdateEventIDDisplayForDC(MyAlerts.GetEventInfoForDc(CurrentDCName))
          End If
        End If
      End If
    Catch ex As Exception
      Utilities.WriteToLog(MODULE_NAME, "PerformCRUDoperationOnEventInfo", ex.Message, 0, "")
    End Try
  End Sub

  Private Function GetModificationType(ByVal sender As Object) As SharedDefinitions.ObjectAction

    ' Name is read late-bound from an Object sender and matched against each button's Name.
    Dim operationValue As Object = sender.Name

    If operationValue = AddNewEventIDButton.Name Then
      Return SharedDefinitions.ObjectAction.Add
    ElseIf operationValue = EditEventIDButton.Name Then
      Return SharedDefinitions.ObjectAction.Edit
    ElseIf operationValue = DeleteEventIDButton.Name Then
      Return SharedDefinitions.ObjectAction.Remove
    ElseIf operationValue = PropertiesButton.Name Then
      Return SharedDefinitions.ObjectAction.ShowProperties
    End If

    Return SharedDefinitions.ObjectAction.Unknown
  End Function

  ''' <summary>
  ''' Returns True only when the dialog closes with OK; otherwise it falls through to the Boolean
  ''' default, False. The caller uses only ModificationStatus, which stays unchanged unless OK is
  ''' pressed.
  ''' </summary>
  Private Function OpenAlertConfigDialog(ByVal modificationType As SharedDefinitions.ObjectAction, ByVal AlertInfo As EventInfoForAlerts, ByRef ModificationStatus As Boolean) As Boolean
    Try
      Using AlertConfig As New frmAlertsConfigure(modificationType, CurrentDCName, AlertInfo)
      ' The dialog receives the shared list and the IDs already configured for this controller,
      ' for its own checks.
      AlertConfig.MissionSettings = ListenerMissionSrc

      Dim CurrentAlertsForDC As List(Of EventInfoForAlerts) = MyAlerts.GetEventInfoForDc(CurrentDCName)
      If Not CurrentAlertsForDC Is Nothing Then
        AlertConfig._existingEventIds = CurrentAlertsForDC.Select(Function(cur As EventInfoForAlerts) cur.EventID).ToList()
      End If


      If AlertConfig.ShowDialog = System.Windows.Forms.DialogResult.OK Then
        ModificationStatus = AlertConfig.IsSaved
        Return True
      End If
      End Using

    Catch ex As Exception
      Utilities.WriteToLog(MODULE_NAME, "OpenAlertConfigDialog", ex.Message, 0, "")
    End Try
  End Function

#End Region

  Private Function GetCurrentlySelectedEventInfo() As EventInfoForAlerts
    Try
      If GrdAlertsConfigured.Rows.Count > 0 Then
        ' If rows exist but none is selected, SelectedRows(0) throws; the catch logs it and the
        ' method returns Nothing.
        Dim rowIndex As Integer = GrdAlertsConfigured.SelectedRows(0).Index
        If rowIndex > -1 Then
          Dim selectedRow As DataGridViewRow = GrdAlertsConfigured.Rows(rowIndex)
          With selectedRow
            ' The column names must match the "EmailAlertsSettings" header. CInt fails when the
            ' threshold cell is empty or not numeric, and the catch then returns Nothing.
            Return New EventInfoForAlerts(CStr(.Cells("Event ID").Value), CStr(.Cells("E-mail Alert Configured").Value), CStr(.Cells("SMTP Server Name").Value), CStr(.Cells("Sender").Value), CStr(.Cells("Recipients").Value), CInt(.Cells("Send Alerts for every __ events").Value), CStr(.Cells("Description").Value))
          End With
        End If
      End If
    Catch ex As Exception
      Utilities.WriteToLog(MODULE_NAME, "GetCurrentlySelectedEventInfo", ex.Message, 0, "")
    End Try

    Return Nothing
  End Function

  'Retrieves the image key of the selected node
  Private ReadOnly Property CurrentSelectedImageKey() As String
    Get
      If Not CurrentSelectedDC Is Nothing Then
        ' Returns an empty string when nothing is selected, so string comparisons on it simply
        ' fail to match.
        Return CurrentSelectedDC.SelectedImageKey
      End If
      Return String.Empty
    End Get
  End Property

  'Retrieves the current Selected Node
  Private ReadOnly Property CurrentSelectedDC() As TreeNode
    Get
      Return tvwDomainControllers.SelectedNode
    End Get
  End Property

  'Retrieves the current selected DC (if not null)
  Private ReadOnly Property CurrentDCLoaded() As DomainSelectionInfo
    Get
      If Not CurrentSelectedDC Is Nothing Then
        ' Only controller nodes carry a DomainSelectionInfo Tag; the root and placeholder nodes
        ' give Nothing.
        Return CType(CurrentSelectedDC.Tag, DomainSelectionInfo)
      End If
      Return Nothing
    End Get
  End Property

  Private ReadOnly Property CurrentDCName() As String
    Get
      If Not CurrentSelectedDC Is Nothing Then
        ' For controller nodes this is the raw DC name key, which is the key GetEventInfoForDc and
        ' the configuration dialog use.
        Return CurrentSelectedDC.Name
      End If
      Return String.Empty
    End Get
  End Property


#Region " E-mail alert settings summary "

  ''' <summary>
  ''' Runs only after a successful XML write and passes the saved list to the change notifier.
  ''' </summary>
  Private Sub PrepareDifference(ByVal UpdatedAlertDetails As List(Of ListenerMissionSettings))

    alertMonitor.CheckForChanges(UpdatedAlertDetails)

  End Sub

  'This summarizes the view for Alert Settings
  Private Sub SummarizeUpdatedAlertSettingsData()

    Dim AlertSettingsSummaryDT As DataTable
    Try

      ' An empty list counts the same as a missing one: the summary grid is hidden and the panel
      ' shown.
      Dim ZeroConfigs As Boolean = ListenerMissionSrc Is Nothing OrElse ListenerMissionSrc.Count <= 0

      DefineAlert(Not ZeroConfigs)

      pnlNoSettingsDefined.Visible = ZeroConfigs

      If Not ZeroConfigs Then

        AlertSettingsSummaryDT = New DataTable()
        CommonFunctions.SetReportHeader("EmailAlertsSummary", AlertSettingsSummaryDT)

        Dim AlertSummary As DataRow
        'For each current DCs
        For Each cur As ListenerMissionSettings In ListenerMissionSrc

          'Fill the configurations for all EventIDs
          For Each DetailInfo As EventInfoSpecification In cur.EventIDInfo
            AlertSummary = AlertSettingsSummaryDT.NewRow()

            With cur
              AlertSummary("Domain Controller Name") = .HostName
              AlertSummary("Domain Name") = .DomainName
              ' Shows the current logon name when a controller has no stored user name, matching
              ' LblUserName.
              AlertSummary("User Name") = If(String.IsNullOrEmpty(.UserName), Utilities.CurrentlyLoggedOnUserName, .UserName)
            End With


            With DetailInfo
              AlertSummary("Event ID") = .EventID
              AlertSummary("E-mail Alert Configured") = .EmailAlertConfigured
              AlertSummary("SMTP Server Name") = .SMTPServerName
              AlertSummary("Sender") = .Sender
              AlertSummary("Recipients") = .Recipients
              AlertSummary("Send Alerts for every __ events") = .AlertThreshold
              AlertSummary("Description") = .EventIDDescription
            End With

            AlertSettingsSummaryDT.Rows.Add(AlertSummary)
          Next
        Next

        ' The grid is rebound each time the root is selected, so it reflects in-memory edits not
        ' yet saved.
        GrdAlertSummary.DataSource = AlertSettingsSummaryDT
      Else
        pnlNoSettingsDefined.Visible = True
      End If
    Catch ex As Exception
      Utilities.WriteToLog(MODULE_NAME, "SummarizeUpdatedAlertSettingsData", ex.Message, 0, "")
    End Try
  End Sub


#End Region

#Region " Toolbar operations "

  Private Sub GrdAlertSummary_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles GrdAlertSummary.CellPainting
    ' Merges cells for column indexes 0 through Count - 8. With the ten columns filled in
    ' SummarizeUpdatedAlertSettingsData, that is 0 to 2: the controller name, domain and user name
    ' repeated on every row. With fewer than eight columns the loop does not run.
    For cnt As Integer = 0 To GrdAlertSummary.Columns.Count - 8
      Call GridHelpers.GridFormatter.MergeSelectedRow(GrdAlertSummary, cnt, e)
    Next
  End Sub

  Private Sub GrdAlertSummary_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles GrdAlertSummary.CellFormatting
    ' Repeats the selection color on selected rows so the merged cells match the highlight set in
    ' ShowAlerts.
    If GrdAlertSummary.Rows(e.RowIndex).Selected Then
      e.CellStyle.BackColor = Color.CornflowerBlue
    End If
  End Sub

#End Region

End Class
End Namespace
