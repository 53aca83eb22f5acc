' Lets the user browse directory schema classes and properties per domain controller in two trees,
' and build an excluded-properties list from them. Each domain controller node starts with a
' placeholder child and is filled on first expand. The fill uses the node's stored credentials, or
' shows a domain-selection dialog when it has none, and an error child replaces the contents when
' the server or schema cannot be reached. A right-click records the node and decides which context
' menu item appears; the chosen item then refreshes or re-authenticates that node. Other handlers
' keep the add and remove buttons in step with selection and text, and save or report SQL Server
' settings.
Option Strict On
Imports Pelvera.Windows.Application.UI
Imports Pelvera.ADChangeTracker.Common

Namespace Configuration
Partial Class ConfigurationSettingsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by SetContextMenuState on right-click and read when the context menu opens to show or
    ''' hide RenameMenuItem, the re-authenticate entry.
    ''' </summary>
    Private _isRetryVisible As Boolean

    ''' <summary>
    ''' Lazy loading for the object tree: a domain controller node arrives with one placeholder
    ''' child, and only the first expand replaces it with schema classes.
    ''' </summary>
    Private Sub OnAllObjectNodeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwAllObject.AfterExpand
        Try
            ' Once filled, the first child is no longer the placeholder, so collapsing and
            ' expanding again does not contact the server a second time.
            If String.Compare(e.Node.FirstNode.Name, DummyNodeName, False) = 0 Then
                FillDomainNode(e.Node)
                Me.tvwAllObject.Refresh()
            End If
        Catch FolderExpExcep As Exception
            MsgBox(FolderExpExcep.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Picks how to fill a domain controller node from the DomainSelectionInfo in its Tag. It fills
    ''' directly when alternate credentials are stored, the session is the current logon or the node
    ''' is already connected. Otherwise it asks for credentials first; both arms of the outer If
    ''' reach the same calls.
    ''' </summary>
    Private Sub FillDomainNode(ByRef dcNode As TreeNode)
        'At present AD schema classes are listed only under Domain Controllers
        Try
            Dim objSelectedNode As DomainSelectionInfo = CType(dcNode.Tag, DomainSelectionInfo)
            If objSelectedNode.IsAlternateCredentialsUsed Then ' Object has alternate credentials 
                If objSelectedNode.AuthInfo IsNot Nothing Then ' alternate credentials info is available
                    ' AuthInfo is passed in the password position of FillSchemaClassNodes.
                    FillSchemaClassNodes(dcNode, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo)
                ElseIf objSelectedNode.IsCurrentlyLogon Then 'Currently logged on object
                    FillSchemaClassNodes(dcNode, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo)
                ElseIf objSelectedNode.IsConnected Then
                    FillSchemaClassNodes(dcNode, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo)
                Else ' Alternate credentials is specified for the Domain Controller and is not authenticated.
                    'Authenticate the DC using alternate credentials.
                    'Populate results based on the alternate credentials.
                    AuthenticateAndRetry(objSelectedNode, dcNode)
                End If

            Else
                If objSelectedNode.IsCurrentlyLogon Then  'Currently logged on object
                    FillSchemaClassNodes(dcNode, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo)
                ElseIf objSelectedNode.IsConnected Then
                    FillSchemaClassNodes(dcNode, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo)
                Else ' The parent Domain Controller is not authenticated
                    'Authenticate the DC by user-name and password.
                    'Populate objects from the DC using the user-name and password.
                    AuthenticateAndRetry(objSelectedNode, dcNode)
                End If
            End If
        Catch objExp As Exception
            ' Failures are only logged, so the node keeps its placeholder child and can be
            ' expanded again later.
            Utilities.WriteToLog("frmConfigurationSettings", "FillDcNodeWithADSchemaclasses", objExp.Message, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the domain-selection dialog for a node without usable credentials. On a valid result
    ''' it stores the new credentials in the node's Tag and fills the node for whichever tree it
    ''' belongs to. On cancel or invalid input it leaves a filled node alone and turns a
    ''' placeholder-only node into an error node.
    ''' </summary>
    Private Sub AuthenticateAndRetry(ByVal objSelectedNode As DomainSelectionInfo, ByRef Node As TreeNode)
        'Authenticate the DC by user-name and password, then add objects from the schema, under current DC
        Dim objAuthenticatedConnection As New DomainSelectionInfo()
        Try
            ' The dialog returns the same instance it was given, whether or not OK was pressed, so
            ' success is judged only by IsDomainSelectionValid.
            objAuthenticatedConnection = ShowDomainSelectionDialog(objSelectedNode)
            If objAuthenticatedConnection.IsDomainSelectionValid = True Then
                objSelectedNode.UserName = objAuthenticatedConnection.UserName
                objSelectedNode.AuthInfo = objAuthenticatedConnection.AuthInfo
                ' Passes the node's position among its siblings so the domain row recorded for it
                ' lines up with this tree node.
                AddDomainRow(objAuthenticatedConnection, Node.Index)
                Node.Tag = objAuthenticatedConnection
                ' The same routine serves both trees, so the tree name decides whether classes or
                ' the properties of the class chosen in SortComboBox are loaded.
                If Node.TreeView.Name = "tvwAllObject" Then
                    FillSchemaClassNodes(Node, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo)
                Else
                    AddPropetiesFromSchema(Node, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo, Me.SortComboBox.SelectedItem.ToString)
                End If
            Else ' If Node is already populated with grandchild nodes, don't change anything. Else, populate error node.
                ' A single child here means only the placeholder is present; a node already
                ' holding schema entries is left as it was.
                If Node.Nodes.Count = 1 Then 'Existing DC node is empty, so populate it with error node.
                    Node.FirstNode.Remove()
                    If Node.TreeView.Name = "tvwAllObject" Then
                        Node.Nodes.Add(ObjectErrorKey, ObjectErrorText, "error", "error")
                    Else
                        Node.Nodes.Add(ObjectErrorKey, SchemaErrorText, "error", "error")
                    End If
                End If
            End If
        Catch objExp As Exception
            Utilities.WriteToLog("frmConfigurationSettings", "AuthenticateUsingConnectionForm", objExp.Message, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Checks that the domain controller is reachable, collects its schema classes and rebuilds the
    ''' node's children. Each class becomes a child keyed by its dictionary key and shown as "value
    ''' (key)"; for example, key "user" with value "User" gives the text "User (user)". An
    ''' unreachable server leaves one error child carrying the message from the accessibility check.
    ''' </summary>
    Private Sub FillSchemaClassNodes(ByRef treNode As TreeNode, ByVal strDcName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassWord As String)
        Dim strErrMessage As String = ""
        Dim schemaObject As Dictionary(Of String, String)
        Try
            ' strErrMessage is passed by reference and holds the failure text when the check
            ' returns False.
            If CommonFunctions.ISServerAccessible(strDcName, strUserName, strPassWord, True, strErrMessage) Then
                schemaObject = New Dictionary(Of String, String)()
                schemaObject = CollectSchemaClass(strDcName, strDomainName, strUserName, strPassWord)
                ' CollectSchemaClass returns Nothing on an exception, so a failed collection and
                ' an empty schema both end in the same error node.
                If schemaObject IsNot Nothing AndAlso schemaObject.Count > 0 Then
                    treNode.Nodes.Clear()
                    For Each item As KeyValuePair(Of String, String) In schemaObject
                        treNode.Nodes.Add(item.Key, item.Value + Space(1) + "(" + item.Key + ")", "field", "field")
                        ' The key is copied to Tag because the add and double-click handlers read
                        ' it from there.
                        treNode.Nodes(item.Key).Tag = item.Key
                    Next
                Else
                    treNode.Nodes.Clear()
                    treNode.Nodes.Add(ErrorNodeKey, ErrorNodeText, "error", "error")
                End If
            Else
                treNode.Nodes.Clear()
                ' Trailing whitespace is removed so the error message fits on one node line.
                strErrMessage = strErrMessage.TrimEnd()
                treNode.Nodes.Add(ErrorNodeKey, strErrMessage, "error", "error")
            End If
        Catch AddadObjExcep As Exception
            Utilities.WriteToLog("frmConfigurationSettings", "AddObjectsfromSchema", AddadObjExcep.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps SchemaBrowserControl: it hands in an empty dictionary, which the control fills with
    ''' class key and display value pairs. It returns that dictionary, or Nothing after logging when
    ''' the control throws.
    ''' </summary>
    Public Function CollectSchemaClass(ByVal strDcName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassWord As String) As Dictionary(Of String, String)
        'this function returns the schema classes in the domain
        'Declare objects
        Dim schemaObject As Dictionary(Of String, String)
        Dim objGetSchemaClass As New SchemaBrowserControl()
        schemaObject = Nothing
        Try
            schemaObject = New Dictionary(Of String, String)()
            objGetSchemaClass.CollectSchemaClasses(Me, strDcName, strDomainName, strUserName, strPassWord, schemaObject)
            Return schemaObject
        Catch objExcep As Exception
            Utilities.WriteToLog("frmConfigurationSettings", "CollectSchemaClass", objExcep.Message, 0)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs on every tab change and tells the user when the object tree has no domain controller
    ''' roots to browse.
    ''' </summary>
    Private Sub ShowNoDomainControllerWarning(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DetailTabs.SelectedIndexChanged
        If ActiveObjectsControl Is Me.tvwAllObject AndAlso Me.tvwAllObject.Nodes.Count = 0 Then
            MessageBox.Show("No Domain Controller is available. You can add a DC in 'Domain Settings'.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Root nodes are domain controllers and cannot be added, so each add button is enabled only
    ''' while a child node is selected in its own tree.
    ''' </summary>
    Private Sub UpdateAddButtonsState(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwAllObject.AfterSelect, tvwSchemaProp.AfterSelect
        Dim schemeTree As TreeView = DirectCast(sender, TreeView)
        If schemeTree Is Me.tvwAllObject Then
            If Me.tvwAllObject.SelectedNode.Parent IsNot Nothing Then
                Me.cmdAddObject.Enabled = True
            Else
                Me.cmdAddObject.Enabled = False
            End If
        ElseIf schemeTree Is Me.tvwSchemaProp Then
            If Me.tvwSchemaProp.SelectedNode.Parent IsNot Nothing Then
                Me.cmdAddProp.Enabled = True
            Else
                Me.cmdAddProp.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler serves three lists; the sender's reference picks the list and the button whose
    ''' state follows that list's selection count.
    ''' </summary>
    Private Sub UpdateRemoveButtonsState(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSelectedObjects.SelectedIndexChanged, lvwExProperty.SelectedIndexChanged, PropertyList.SelectedIndexChanged
        Dim listView As ListView = DirectCast(sender, ListView)
        If listView Is Me.PropertyList Then
            If Me.PropertyList.SelectedItems.Count > 0 Then
                Me.cmdAddObject.Enabled = True
            Else
                Me.cmdAddObject.Enabled = False
            End If
        ElseIf listView Is Me.lvwSelectedObjects Then
            If Me.lvwSelectedObjects.SelectedItems.Count > 0 Then
                Me.cmdRemoveObject.Enabled = True
            Else
                Me.cmdRemoveObject.Enabled = False
            End If
        ElseIf listView Is Me.lvwExProperty Then
            If Me.lvwExProperty.SelectedItems.Count > 0 Then
                Me.cmdRemoveProp.Enabled = True
            Else
                Me.cmdRemoveProp.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' selectedObject holds the class whose properties were last loaded and stays empty until the
    ''' first property fill. A different choice in SortComboBox reloads the property tree so
    ''' properties of the old class are not offered.
    ''' </summary>
    Private Sub ReloadSchemaPropsIfChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SortComboBox.SelectedIndexChanged
        If Me.selectedObject <> String.Empty Then
            If Me.SortComboBox.SelectedItem.ToString() <> selectedObject Then
                ' To clear the schema items in treeview if the property item is changed 
                LoadDomainDetailsinTreeview(Me.tvwSchemaProp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same placeholder-driven lazy load as the object tree, but it fills schema properties for the
    ''' class chosen in SortComboBox.
    ''' </summary>
    Private Sub OnSchemaNodeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwSchemaProp.AfterExpand
        Try
            If String.Compare(e.Node.FirstNode.Name, DummyNodeName, False) = 0 Then
                FillSchemaPropertyNode(e.Node)
                Me.tvwAllObject.Refresh()
            End If
        Catch FolderExpExcep As Exception
            MsgBox(FolderExpExcep.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors FillDomainNode for the property tree, with the same credential cases and fallback to
    ''' the dialog.
    ''' </summary>
    Private Sub FillSchemaPropertyNode(ByRef dcNode As TreeNode)
        'At present AD schema properties are listed only under Domain Controllers
        Try
            Dim objSelectedNode As DomainSelectionInfo = CType(dcNode.Tag, DomainSelectionInfo)
            ' The class is recorded before fetching, so ReloadSchemaPropsIfChanged can later tell
            ' whether the combo box has moved to another class.
            Me.selectedObject = Me.SortComboBox.SelectedItem.ToString()
            If objSelectedNode.IsAlternateCredentialsUsed Then ' Object has alternate credentials 
                If objSelectedNode.AuthInfo IsNot Nothing Then ' alternate credentials info is available
                    AddPropetiesFromSchema(dcNode, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo, Me.selectedObject)
                ElseIf objSelectedNode.IsCurrentlyLogon Then 'Currently logged on object
                    AddPropetiesFromSchema(dcNode, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo, Me.selectedObject)
                ElseIf objSelectedNode.IsConnected Then
                    AddPropetiesFromSchema(dcNode, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo, Me.selectedObject)
                Else ' Alternate credentials is specified for the Domain Controller and is not authenticated.
                    'Authenticate the DC using alternate credentials.
                    'Populate results based on the alternate credentials.
                    AuthenticateAndRetry(objSelectedNode, dcNode)
                End If

            Else
                If objSelectedNode.IsCurrentlyLogon Then  'Currently logged on object
                    AddPropetiesFromSchema(dcNode, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo, Me.selectedObject)
                ElseIf objSelectedNode.IsConnected Then
                    AddPropetiesFromSchema(dcNode, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo, Me.selectedObject)
                Else ' The parent Domain Controller is not authenticated
                    'Authenticate the DC by user-name and password.
                    'Populate properties from the DC using the user-name and password.
                    AuthenticateAndRetry(objSelectedNode, dcNode)
                End If
            End If
        Catch objExp As Exception
            Utilities.WriteToLog("frmConfigurationSettings", "FillDcNodeWithADSchemaProperties", objExp.Message, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Property counterpart of FillSchemaClassNodes: it collects the attributes of selectedObject
    ''' and shows each as "value (key)" with the propertyblue image. Unlike the class version, an
    ''' empty result shows the message returned by CollectPropfromSchema instead of a fixed text.
    ''' </summary>
    Public Sub AddPropetiesFromSchema(ByRef treNode As TreeNode, ByVal strDCName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassWord As String, ByVal selectedObject As String)
        Dim strErrMessage As String = ""
        Dim strEditObject As String = ""
        Dim objGetSchemaProp As New SchemaBrowserControl
        Dim schemaObject As Dictionary(Of String, String)
        Try
            If CommonFunctions.ISServerAccessible(strDCName, strUserName, strPassWord, True, strErrMessage) Then
                schemaObject = New Dictionary(Of String, String)()
                ' The same strErrMessage variable is reused for the collection step, so it carries
                ' that step's message when no properties come back.
                objGetSchemaProp.CollectPropfromSchema(Me, strDCName, strDomainName, strUserName, strPassWord, selectedObject, schemaObject, strErrMessage)
                If schemaObject IsNot Nothing AndAlso schemaObject.Count > 0 Then
                    treNode.Nodes.Clear()
                    For Each item As KeyValuePair(Of String, String) In schemaObject
                        treNode.Nodes.Add(item.Key, item.Value + Space(1) + "(" + item.Key + ")", "propertyblue", "propertyblue")
                        treNode.Nodes(item.Key).Tag = item.Key
                    Next
                Else
                    treNode.Nodes.Clear()
                    strErrMessage = strErrMessage.TrimEnd()
                    treNode.Nodes.Add(ErrorNodeKey, strErrMessage, "error", "error")
                End If
            Else
                treNode.Nodes.Clear()
                strErrMessage = strErrMessage.TrimEnd()
                treNode.Nodes.Add(ErrorNodeKey, strErrMessage, "error", "error")
            End If
        Catch AddPropationExcep As Exception
            Utilities.WriteToLog("frmConfigurationSettings", "AddPropetiesFromSchema", AddPropationExcep.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected property node into the excluded list. Only nodes with the propertyblue
    ''' image qualify, which rules out domain controller roots and error nodes. The node's Tag
    ''' becomes the list key, so each property appears at most once.
    ''' </summary>
    Private Sub AddSelectedProperty(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddProp.Click
        Try
            If Me.tvwSchemaProp.SelectedNode IsNot Nothing AndAlso String.Compare(Me.tvwSchemaProp.SelectedNode.ImageKey, "propertyblue", False) = 0 Then
                Dim item As ListViewItem = Nothing
                ' Duplicates are detected by key rather than display text, so the same attribute
                ' cannot be added twice under different labels.
                If Not Me.lvwExProperty.Items.ContainsKey(CStr(Me.tvwSchemaProp.SelectedNode.Tag)) Then
                    item = Me.lvwExProperty.Items.Add(CStr(Me.tvwSchemaProp.SelectedNode.Tag), Me.tvwSchemaProp.SelectedNode.Text, "propertyblue")
                    item.Tag = Me.tvwSchemaProp.SelectedNode.Tag
                    Me.tvwSchemaProp.Refresh()
                    Me.lvwExProperty.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                    Me.lvwExProperty.Refresh()
                    ' Marks the excluded list as modified.
                    blnExPropLstChanged = True
                    ' A new item is appended at the end, so selecting the last item selects the
                    ' one just added.
                    Me.lvwExProperty.Items(Me.lvwExProperty.Items.Count - 1).Selected = True
                Else
                    MsgBox("The " + Utilities.Quotes(Me.tvwSchemaProp.SelectedNode.Text) + " property already exists in 'Excluded Properties' list.", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "ADChangeTracker")
                End If
                ' Focus goes back to the tree so the user can keep adding with the keyboard or by
                ' double-clicking.
                If Me.tvwSchemaProp.Enabled Then
                    Me.tvwSchemaProp.Focus()
                End If
            End If
        Catch ex As Exception
            Utilities.WriteToLog("frmConfigurationSettings", "cmdAddProp_Click", ex.Message, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the selected entries from the excluded list, except those whose key is in
    ''' ExProperty; those defaults trigger a message and stay in the list.
    ''' </summary>
    Private Sub RemoveSelectedProperties(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveProp.Click
        Dim item As ListViewItem = Nothing
        Try
            If Me.lvwExProperty.SelectedItems.Count > 0 Then
                For Each item In Me.lvwExProperty.SelectedItems
                    ' ExProperty is keyed by the same Tag value stored on each list item.
                    If ExProperty.ContainsKey(CStr(item.Tag)) Then
                        MsgBox("You cannot remove the default property " + Utilities.Quotes(item.Text) + " from the 'Excluded Properties' list.", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "ADChangeTracker")
                    Else
                        Me.lvwExProperty.Items.Remove(item)
                        Me.lvwExProperty.Refresh()
                        blnExPropLstChanged = True
                    End If
                    Me.lvwExProperty.Items(Me.lvwExProperty.Items.Count - 1).Selected = True
                    Me.lvwExProperty.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                Next
            Else
                MsgBox("Select atleast one property to remove.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "ADChangeTracker")
            End If
        Catch ex As Exception
            Utilities.WriteToLog("frmConfigurationSettings", "cmdRemoveProp_Click", ex.Message, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a property typed into SearchTextBox; this handler is wired to CloseButton. The typed
    ''' name is trimmed and looked up for a display name, and the entry is shown as "display
    ''' (name)". When no display name is found, the typed name fills both parts; for example,
    ''' "givenName" found as "First Name" gives "First Name (givenName)", and an unknown "abc" gives
    ''' "abc (abc)".
    ''' </summary>
    Private Sub AddPropertyFromTextBox(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Dim item As ListViewItem = Nothing
        Dim propVal As String = Me.SearchTextBox.Text
        Dim strCommonName As String = ""
        Dim objSource As DataTable = Nothing
        Try
            propVal = propVal.Trim()
            ' Whitespace-only input is empty after trimming, so nothing is added, but the box is
            ' still cleared and focused below.
            If propVal <> String.Empty Then
                strCommonName = GetPropCommonName(propVal)
                If strCommonName IsNot Nothing AndAlso strCommonName.Length > 0 Then
                    ' The typed name is the key, matching the Tag keys that tree-added properties
                    ' use, so a property added either way is recognised as a duplicate.
                    If Not Me.lvwExProperty.Items.ContainsKey(propVal) Then
                        item = Me.lvwExProperty.Items.Add(propVal, strCommonName + Space(1) + "(" + propVal + ")", "propertyBlue")
                        item.Tag = propVal
                        Me.lvwExProperty.Refresh()
                        blnExPropLstChanged = True
                    Else
                        MsgBox("The " + Utilities.Quotes(strCommonName + Space(1) + "(" + propVal + ")") + " property already exists in 'Excluded Properties' list.", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "ADChangeTracker")
                    End If
                Else
                    If Not Me.lvwExProperty.Items.ContainsKey(propVal) Then
                        item = Me.lvwExProperty.Items.Add(propVal, propVal + Space(1) + "(" + propVal + ")", "propertyBlue")
                        item.Tag = propVal
                        Me.lvwExProperty.Refresh()
                        blnExPropLstChanged = True
                    Else
                        MsgBox("The " + Utilities.Quotes(propVal + Space(1) + "(" + propVal + ")") + " property already exists in 'Excluded Properties' list.", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "ADChangeTracker")
                    End If
                End If
            End If
            Me.lvwExProperty.Items(Me.lvwExProperty.Items.Count - 1).Selected = True
            Me.lvwExProperty.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            Me.SearchTextBox.Text = String.Empty
            Me.SearchTextBox.Focus()
        Catch ex As Exception
            Utilities.WriteToLog("frmConfigurationSettings", "btnAddProp_Click", ex.Message, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Double-click is a shortcut for the matching add button, and is ignored on root domain
    ''' controller nodes.
    ''' </summary>
    Private Sub HandleTreeDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwAllObject.DoubleClick, tvwSchemaProp.DoubleClick
        Dim treObject As TreeView = DirectCast(sender, TreeView)
        If treObject.Name = "tvwAllObject" Then
            If treObject.SelectedNode IsNot Nothing AndAlso treObject.SelectedNode.Parent IsNot Nothing Then
                OnAddObjectButtonClick(Me.cmdAddObject, New System.EventArgs())
            End If
        ElseIf treObject.Name = "tvwSchemaProp" Then
            If treObject.SelectedNode IsNot Nothing AndAlso treObject.SelectedNode.Parent IsNot Nothing Then
                AddSelectedProperty(Me.cmdAddProp, New System.EventArgs())
            End If
        End If
    End Sub
    ''' <summary>
    ''' Double-click on a list runs its remove or add action; the list is identified by control
    ''' name.
    ''' </summary>
    Private Sub HandleListDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSelectedObjects.DoubleClick, lvwExProperty.DoubleClick, PropertyList.DoubleClick
        Dim listItem As ListView = DirectCast(sender, ListView)
        If listItem.Name = "lvwSelectedObjects" Then
            OnRemoveObjectClick(Me.cmdRemoveObject, New System.EventArgs())
        ElseIf listItem.Name = "lvwExProperty" Then
            RemoveSelectedProperties(Me.cmdRemoveProp, New System.EventArgs())
        ElseIf listItem.Name = "lvwGeneralObject" Then
            AddGeneralObjectsToTargetListView()
        End If
    End Sub

    ''' <summary>
    ''' The RenameMenuItem entry re-runs authentication for the node recorded by the last
    ''' right-click.
    ''' </summary>
    Private Sub RetryRightClickedNode(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenameMenuItem.Click
        If _currentNode IsNot Nothing Then
            AuthenticateAndRetry(CType(_currentNode.Tag, DomainSelectionInfo), _currentNode)
        End If
    End Sub

    ''' <summary>
    ''' The DeleteMenuItem entry refetches the right-clicked node with its stored credentials and
    ''' expands it to show the new contents.
    ''' </summary>
    Private Sub RefreshRightClickedNode(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteMenuItem.Click

        Dim objSelectedNode As DomainSelectionInfo = Nothing
        If _currentNode IsNot Nothing Then
            objSelectedNode = CType(_currentNode.Tag, DomainSelectionInfo)
            ' The tree the node belongs to decides whether classes or properties of the current
            ' SortComboBox class are reloaded.
            If _currentNode.TreeView.Name = "tvwAllObject" Then
                FillSchemaClassNodes(_currentNode, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo)
                _currentNode.ExpandAll()
            Else
                AddPropetiesFromSchema(_currentNode, objSelectedNode.DCName, objSelectedNode.DomainName, objSelectedNode.UserName, objSelectedNode.AuthInfo, Me.SortComboBox.SelectedItem.ToString)
                _currentNode.ExpandAll()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the node under a single right-click and decides which context menu item the upcoming
    ''' Opening event will show. The "computers" image marks a domain controller node, and only
    ''' those get a menu.
    ''' </summary>
    Private Sub OnTreeMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles tvwAllObject.MouseDown, tvwSchemaProp.MouseDown
        Dim tree As TreeView = DirectCast(sender, TreeView)
        Dim objSelectedNode As DomainSelectionInfo = Nothing
        Try
            If (e.Clicks = 1) AndAlso (e.Button = MouseButtons.Right) Then
                _currentNode = tree.GetNodeAt(e.X, e.Y)
                If [String].Equals(_currentNode.SelectedImageKey, "computers") Then
                    objSelectedNode = CType(_currentNode.Tag, DomainSelectionInfo)
                    ' A node that can already reach its server gets the refresh item, and any
                    ' other domain controller gets only the retry item.
                    If objSelectedNode.IsConnected OrElse (objSelectedNode.IsAlternateCredentialsUsed AndAlso objSelectedNode.AuthInfo IsNot Nothing) OrElse objSelectedNode.IsCurrentlyLogon Then
                        _contextMenuAllowed = True
                        SetContextMenuState(True, False)
                    Else
                        _contextMenuAllowed = True
                        SetContextMenuState(False, True)
                    End If
                Else
                    ' Non-controller nodes suppress the menu entirely through _contextMenuAllowed.
                    _contextMenuAllowed = False
                    SetContextMenuState(True, False)
                End If
            End If
        Catch ex As Exception
            Utilities.WriteToLog("frmConfigurationSettings", "tvwAllObject_MouseDown", ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' The first flag drives DeleteMenuItem visibility through _isTreeLoaded and the second drives
    ''' RenameMenuItem through _isRetryVisible.
    ''' </summary>
    Private Sub SetContextMenuState(ByVal blnAddObject As Boolean, ByVal blnAddProperty As Boolean)
        _isTreeLoaded = blnAddObject
        _isRetryVisible = blnAddProperty
    End Sub

    ''' <summary>
    ''' Depends on OnTreeMouseDown having run for the same click, since it only reads the flags that
    ''' handler set.
    ''' </summary>
    Private Sub OnContextMenuOpening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TreeContextMenu.Opening
        If Not _contextMenuAllowed Then
            e.Cancel = True
            Exit Sub
        End If
        DeleteMenuItem.Visible = _isTreeLoaded
        RenameMenuItem.Visible = _isRetryVisible
    End Sub

    ''' <summary>
    ''' Shows the domain-selection dialog modally. Passing an existing object opens the dialog in
    ''' edit mode on that object; passing nothing leaves the dialog's object as Nothing. The same
    ''' reference is returned on OK, on cancel and after a logged exception, so callers check its
    ''' validity flag instead of the dialog result.
    ''' </summary>
    Private Function ShowDomainSelectionDialog(Optional ByVal objselectedObject As DomainSelectionInfo = Nothing) As DomainSelectionInfo
        Dim objfrmDCSelection As frmDCSelection
        Dim objDCSelection As DomainSelectionInfo = Nothing
        Dim strMode As String = [String].Empty
        Try
            objfrmDCSelection = New frmDCSelection(SharedDefinitions.SettingsCategory.DomainSettings)
            ' Using disposes the dialog after it closes, including on the early Return.
            Using objfrmDCSelection
            If objselectedObject IsNot Nothing Then
                strMode = "Edit"
                objDCSelection = objselectedObject
                objfrmDCSelection.IsEditMode = True
            End If
            With objfrmDCSelection
                .DomainSelectionObject = objDCSelection
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Return objDCSelection
                End If
            End With
            End Using
        Catch ex As Exception
            Utilities.WriteToLog("frmConfigurationSettings", "GetAuthenticatedDCInfo", ex.Message, 0)
        End Try
        Return objDCSelection
    End Function
    '************************************************************************************************************
    'To get Object name for an ldap name
    '************************************************************************************************************
    Public Function GetObjectName(ByVal strldapName As String) As String
        ' Looks up the display name for an object class's LDAP name in the table from
        ' Utilities.GetADObjectClasses. It returns the first match's "Display Name", or an empty
        ' string when nothing matches or the lookup fails.
        Dim dtrows() As DataRow
        Dim dtObjLookup As DataTable = Nothing
        Dim strObjName As String = ""
        Try
            Utilities.GetADObjectClasses(dtObjLookup)
            ' Single quotes are doubled for the DataTable filter syntax, so a name like o'x
            ' becomes [LDAP Name] = 'o''x' instead of ending the string early.
            Dim strQuery As String = "[LDAP Name] = '" + Replace(strldapName, "'", "''") + "'"
            dtrows = dtObjLookup.Select(strQuery)
            If dtrows.Length > 0 Then
                strObjName = CStr(dtrows(0).Item("Display Name"))
            End If
        Catch ex As Exception
            Utilities.WriteToLog("frmConfigurationSettings", "GetObjectName", ex.Message, 0)
        End Try
        Return strObjName
    End Function
    '************************************************************************************************************
    'To get Properties common name for an ldap name
    '************************************************************************************************************
    Public Function GetPropCommonName(ByVal strLdapName As String) As String
        ' Same lookup as GetObjectName but against the attribute table; the empty string it
        ' returns for no match makes AddPropertyFromTextBox fall back to the typed name.
        Dim dtrows() As DataRow
        Dim dtAttributes As DataTable = Nothing
        Dim strCommonName As String = ""
        Try
            Utilities.GetADAttributes(dtAttributes)
            Dim strQuery As String = "[LDAP Name] = '" + Replace(strLdapName, "'", "''") + "'"
            dtrows = dtAttributes.Select(strQuery)
            If dtrows.Length > 0 Then
                strCommonName = CStr(dtrows(0).Item("Display Name"))
            End If
        Catch ex As Exception
            Utilities.WriteToLog("frmConfigurationSettings", "GetPropCommonName", ex.Message, 0)
        End Try
        Return strCommonName
    End Function

    ''' <summary>
    ''' Shows a help tip beside ConnectButton for 10000 milliseconds, ten seconds, with examples of
    ''' object LDAP display names.
    ''' </summary>
    Private Sub ShowObjectHelp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectButton.Click
        ' The form's shared HelpToolTip is reconfigured on each click; setting the local variable
        ' to Nothing afterwards only drops the local reference.
        Dim tipExcludeObject As ToolTip = HelpToolTip
        tipExcludeObject.ToolTipIcon = ToolTipIcon.Info
        tipExcludeObject.ToolTipTitle = "Object Settings"
        tipExcludeObject.ShowAlways = False
        tipExcludeObject.IsBalloon = False
        tipExcludeObject.BackColor = Color.AliceBlue
        tipExcludeObject.Show("Example:" + vbCrLf + "1. domainDNS is LDAP Display Name of 'Domain-DNS' object." + vbCrLf + "2. lostAndFound is LDAP Display Name of 'Lost-And-Found' object." + vbCrLf + vbCrLf + "To know more about LDAP Display Name of objects in AD, visit the following link:" + vbCrLf + "http://msdn.microsoft.com/en-us/library/windows/desktop/ms680938(v=vs.85).aspx", Me.ConnectButton, 10000)
        tipExcludeObject = Nothing
    End Sub

    ''' <summary>
    ''' Same help tip as ShowObjectHelp, anchored on PropInfoButton and giving property examples.
    ''' </summary>
    Private Sub ShowPropertyHelp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropInfoButton.Click
        Dim tipExcludeProp As ToolTip = HelpToolTip
        tipExcludeProp.ToolTipIcon = ToolTipIcon.Info
        tipExcludeProp.ToolTipTitle = "Property Settings"
        tipExcludeProp.ShowAlways = False
        tipExcludeProp.IsBalloon = False
        tipExcludeProp.BackColor = Color.AliceBlue
        tipExcludeProp.Show("Example:" + vbCrLf + "1. givenName is LDAP Display Name of 'First Name' property." + vbCrLf + "2. wWWHomePage is LDAP Display Name of 'Web page' property." + vbCrLf + vbCrLf + "To know more about LDAP Display Name of properties in AD, visit the following link:" + vbCrLf + "http://msdn.microsoft.com/en-us/library/windows/desktop/ms677286(v=vs.85).aspx", Me.PropInfoButton, 10000)
        tipExcludeProp = Nothing
    End Sub

    ''' <summary>
    ''' CloseButton adds the typed property, so it is enabled only while SearchTextBox holds text.
    ''' </summary>
    Private Sub UpdatePropertyAddButtonState(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchTextBox.TextChanged
        If SearchTextBox IsNot Nothing AndAlso SearchTextBox.TextLength > 0 Then
            CloseButton.Enabled = True
        Else
            CloseButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' RefreshButton is enabled only while FilterTextBox holds text.
    ''' </summary>
    Private Sub UpdateSearchButtonState(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterTextBox.TextChanged
        If FilterTextBox IsNot Nothing AndAlso FilterTextBox.TextLength > 0 Then
            RefreshButton.Enabled = True
        Else
            RefreshButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Status text for the SQL Server validation step, naming the server from NameTextBox with
    ''' spaces trimmed.
    ''' </summary>
    Private Sub ReportSqlContacting()
        ProcessStatus.OnProcessStatusUpdate("Contacting and validating SQL Server '" + NameTextBox.Text.Trim() + "'. Please wait...")
    End Sub

    Private Sub ReportSqlStoring()
        ProcessStatus.OnProcessStatusUpdate("Storing SQL Server settings. Please wait...")
    End Sub

    ''' <summary>
    ''' IIf evaluates both branches and returns Object, so CType is needed under Option Strict. A
    ''' checked SecondaryRadioButton selects Windows authentication and anything else selects SQL
    ''' authentication.
    ''' </summary>
    Private Sub SaveSqlServerSettings()
        SettingsXmlWriter.WriteSQLServerSettingstoXML(NameTextBox.Text, CType(IIf(SecondaryRadioButton.Checked, Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeWindows, Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL), Utilities.SQLServerAuthenticationModeEnum), Trim(ServerComboBox.Text), PasswordValue.Text)
    End Sub

    Private Sub ReportDomainSaving()
        ProcessStatus.OnProcessStatusUpdate("Saving Domain settings...", 100)
    End Sub

End Class
End Namespace
