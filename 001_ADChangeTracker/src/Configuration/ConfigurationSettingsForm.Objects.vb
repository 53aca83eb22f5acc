' Manages the object and property lists of the settings form. It loads domain controllers into
' tree views, fills list views with built-in and user-chosen object classes and excluded
' attributes, and moves entries between source lists and the 'Selected Objects' list. User choices
' are stored in SelectedObjects.xml (table tblADObjects) and ExcludedAttributes.xml (table
' tblAttributes) under the application settings path, one row per entry with 'Display Name' and
' 'LDAP Name' columns. Built-in entries from DefaultObjects and ExProperty are listed first on
' load and stripped before saving, so the files hold only additions. List items are keyed by LDAP
' name and carry it in Tag, which duplicate checks, removal protection and saving all rely on.
Imports System.IO
Imports Pelvera.ADChangeTracker.Common

Namespace Configuration
    Partial Friend Class ConfigurationSettingsForm
        Inherits System.Windows.Forms.Form

#Region " Context Menu Events"
        ''' <summary>
        ''' Each context menu item forwards to a server button's click handler, but only when the
        ''' selected tree node is tagged "domain" and that button is both visible and enabled. The
        ''' menu therefore offers no action the buttons currently refuse. The mapping is Edit to
        ''' Add, View to Edit, Tools to Delete and Help to Properties.
        ''' </summary>
        Private Sub OnServerMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditMenuItem.Click, ViewMenuItem.Click, ToolsMenuItem.Click, HelpMenuItem.Click
            Dim objSelectedMenuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If ServerTree.SelectedNode.Tag = "domain" Then
                Select Case objSelectedMenuItem.Name
                    Case EditMenuItem.Name
                        If Me.AddNewServerButton.Visible Then If Me.AddNewServerButton.Enabled Then Me.OnServerButtonClick(Me.AddNewServerButton, New System.EventArgs())
                    Case ViewMenuItem.Name
                        If Me.EditServerButton.Visible Then If Me.EditServerButton.Enabled Then Me.OnServerButtonClick(Me.EditServerButton, New System.EventArgs())
                    Case ToolsMenuItem.Name
                        If Me.DeleteServerButton.Visible Then If Me.DeleteServerButton.Enabled Then Me.OnServerButtonClick(Me.DeleteServerButton, New System.EventArgs())
                    Case HelpMenuItem.Name
                        If Me.ServerPropertiesButton.Visible Then If Me.ServerPropertiesButton.Enabled Then Me.OnServerButtonClick(Me.ServerPropertiesButton, New System.EventArgs())
                End Select
            End If

        End Sub

        ''' <summary>
        ''' Shows a balloon on the shared HelpToolTip for 10000 ms (10 seconds). Title and icon are
        ''' overwritten on every call, so a previous balloon's settings never carry over.
        ''' </summary>
        Private Sub ShowBalloonTip(ByVal message As String, ByRef vTarget As System.Windows.Forms.IWin32Window, Optional ByVal ToolTitle As String = "", Optional ByRef MessageType As ToolTipIcon = ToolTipIcon.None)
            With HelpToolTip
                .ToolTipTitle = ToolTitle
                .ToolTipIcon = MessageType
                .ShowAlways = False
                .IsBalloon = True
                .BackColor = Color.AliceBlue
                .Show(message, vTarget, 10000)
            End With
        End Sub

#End Region

#Region " Load TreeView "
        ''' <summary>
        ''' Empties both tree views and gives them the same context menu, so menu handlers must work
        ''' out which tree raised them.
        ''' </summary>
        Public Sub IntializeTreeview()
            With tvwAllObject
                .Refresh()
                .Nodes.Clear()
                .ContextMenuStrip = TreeContextMenu
            End With
            With tvwSchemaProp
                .Refresh()
                .Nodes.Clear()
                .ContextMenuStrip = TreeContextMenu
            End With
        End Sub

        ''' <summary>
        ''' Each grid row becomes a top-level node keyed by DC name and tagged with its
        ''' DomainSelectionInfo. For example, DC "dc1" in domain "corp.local" shows as "DC1
        ''' (CORP.LOCAL)".
        ''' </summary>
        Public Sub LoadDomainDetailsinTreeview(ByVal objTree As System.Windows.Forms.TreeView)
            ' this function will load Active Directory domains in Treeview
            objTree.Refresh()
            objTree.Nodes.Clear()
            Dim objDomain As DomainSelectionInfo = Nothing
            If Not ObjectGrid Is Nothing Then
                If ObjectGrid.RowCount > 0 Then
                    For Each objrow As DataGridViewRow In ObjectGrid.Rows
                        objDomain = New DomainSelectionInfo()
                        LoadDomainSelectionFromRow(objrow.Index, objDomain)
                        With objTree
                            ' The node is added with DCName as its key, and the next two lines
                            ' look it up again by that key. If two rows share a DC name, the
                            ' lookup returns the first matching node.
                            .Nodes.Add(objDomain.DCName, objDomain.DCName.ToUpper + Space(1) + "(" + objDomain.DomainName.ToUpper + ")", _defaultObjectType, _defaultObjectType)
                            .Nodes(objDomain.DCName).Tag = objDomain
                            ' A placeholder child keyed DummyNodeName makes the node show an
                            ' expand glyph before any real children exist; it can be found again
                            ' by that key.
                            .Nodes(objDomain.DCName).Nodes.Add(DummyNodeName, "Please wait...", "torch", "torch")
                        End With
                    Next
                Else
                    ' The "no DC" message is suppressed for tvwAllObject, so only the other tree
                    ' warns the user when the grid is empty or missing.
                    If objTree.Name <> "tvwAllObject" Then
                        MessageBox.Show("No Domain Controller is available. You can add a DC in 'Domain Settings'.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Else
                If objTree.Name <> "tvwAllObject" Then
                    MessageBox.Show("No Domain Controller is available. You can add a DC in 'Domain Settings'.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            ' Selecting the first node, when there is one, leaves the tree with a current
            ' selection for handlers that read SelectedNode.
            If objTree.Nodes.Count > 0 Then
                objTree.SelectedNode = objTree.Nodes(0)
            End If
        End Sub

        ''' <summary>
        ''' Fills the list with DefaultObjects first, then appends the classes saved in
        ''' SelectedObjects.xml. Every item's key and Tag is the LDAP name.
        ''' </summary>
        Public Sub LoadDefaultsClassinListview(ByVal lstView As ListView)
            'load default included classes
            Dim dtObjClass As DataTable = Nothing
            Dim objrow As DataRow = Nothing
            Dim strDisplay As String = ""
            'load selected included classes
            Dim strClass As String = ""
            Try
                'Load default included classes
                lstView.Items.Clear()
                ConfigureListView(lstView)
                Dim lstviewitm As ListViewItem = Nothing
                For Each kvn As KeyValuePair(Of String, String) In DefaultObjects
                    ' Built-in entries show as "Value (Key)", e.g. key "user" with value "User"
                    ' gives "User (user)". Saved rows already store that full text, so they are
                    ' shown unchanged.
                    strDisplay = kvn.Value + Space(1) + "(" + kvn.Key + ")"
                    lstviewitm = lstView.Items.Add(kvn.Key, strDisplay, "field")
                    lstviewitm.Tag = kvn.Key
                    strDisplay = String.Empty
                Next
                'Load selected included classes
                dtObjClass = GetIncludedobjectClassFromXML()
                If Not dtObjClass Is Nothing Then
                    If dtObjClass.Rows.Count > 0 Then
                        For Each objrow In dtObjClass.Rows
                            strDisplay = objrow("Display Name").ToString
                            strClass = objrow("LDAP Name").ToString
                            ' If a saved class has the same key as a default, a second item with
                            ' that key is added; ContainsKey-based checks elsewhere then only see
                            ' the first.
                            lstviewitm = lstView.Items.Add(strClass, strDisplay, "field")
                            lstviewitm.Tag = strClass
                        Next
                    End If
                End If
                lstView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            Catch exp As Exception
                Utilities.WriteToLog("frmConfigurationSettings", "LoadDefaultsClassinListview", exp.Message, 0, "")

            End Try
        End Sub

        ''' <summary>
        ''' Same pattern as the class list: ExProperty defaults first, then the attributes saved in
        ''' ExcludedAttributes.xml, all with the "propertyblue" icon.
        ''' </summary>
        Public Sub LoadDefaultsPropinListview(ByVal lstView As ListView)
            'load default excluded attributes
            Dim dtObjProp As DataTable = Nothing
            Dim objrow As DataRow = Nothing
            Dim strDisplay As String = ""
            Dim strProp As String = String.Empty
            Try
                'Load default excluded attributes
                lstView.Items.Clear()
                ConfigureListView(lstView)
                lstView.SmallImageList = IconImageList
                Dim lstviewitm As ListViewItem = Nothing
                For Each kvn As KeyValuePair(Of String, String) In ExProperty
                    lstviewitm = lstView.Items.Add(kvn.Key, kvn.Value + Space(1) + "(" + kvn.Key + ")", "propertyblue")
                    lstviewitm.Tag = kvn.Key
                Next
                'Load excluded properties based on settings
                dtObjProp = GetExcludedPropertySettingsFromXML()
                If Not dtObjProp Is Nothing Then
                    If dtObjProp.Rows.Count > 0 Then
                        For Each objrow In dtObjProp.Rows
                            strDisplay = objrow("Display Name").ToString
                            strProp = objrow("LDAP Name").ToString
                            lstviewitm = lstView.Items.Add(strProp, strDisplay, "propertyblue")
                            lstviewitm.Tag = strProp
                        Next
                    End If
                End If
                lstView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            Catch exp As Exception
                Utilities.WriteToLog("frmConfigurationSettings", "LoadDefaultsPropinListview", exp.Message, 0, "")

            End Try
        End Sub

        ''' <summary>
        ''' Puts a list view into the single-column, details, single-select layout used throughout.
        ''' The column title depends on the control's name, and the header row is hidden.
        ''' </summary>
        Private Sub ConfigureListView(ByVal objlstview As ListView)
            With objlstview
                .Items.Clear()
                .Columns.Clear()
                .View = View.Details
                .CheckBoxes = False
                .LabelEdit = False
                .HideSelection = False
                .FullRowSelect = True
                .SmallImageList = IconImageList
                If objlstview.Name = "lvwSelectedObjects" Then
                    ' MultiSelect is False in every branch, so the loops over SelectedItems
                    ' elsewhere see at most one item.
                    .MultiSelect = False
                    .Columns.Add("", "Selected Objects", 225)
                ElseIf objlstview.Name = "lvwExProperty" Then
                    .MultiSelect = False
                    .Columns.Add("", "Excluded Properties", 225)
                Else
                    .MultiSelect = False
                    .Columns.Add("", "General Objects", 225)
                End If
                .HeaderStyle = ColumnHeaderStyle.None
            End With
        End Sub

        ''' <summary>
        ''' Copies the LDAP names (Tags) of the selected objects into the sort combo, selects the
        ''' first one and records it in selectedObject.
        ''' </summary>
        Public Sub LoadSelectedObjectsintoCombo()
            SortComboBox.Items.Clear()
            For Each objItem As ListViewItem In lvwSelectedObjects.Items
                SortComboBox.Items.Add(objItem.Tag)
            Next
            SortComboBox.SelectedItem = SortComboBox.Items(0)
            selectedObject = CStr(SortComboBox.SelectedItem)
        End Sub

        ''' <summary>
        ''' Fills PropertyList with the object classes returned by Utilities.GetADObjectClasses.
        ''' Each item shows "Display Name (LDAP Name)", uses image index 10 and keeps the LDAP name
        ''' in Tag for AddGeneralObjectsToTargetListView.
        ''' </summary>
        Public Sub LoadGenealADObjectClasses()
            Dim dtClasses As DataTable
            Dim drRow As DataRow
            Dim lstViewItem As ListViewItem
            Try
                dtClasses = Nothing
                lstViewItem = Nothing
                PropertyList.Items.Clear()
                ConfigureListView(PropertyList)
                Utilities.GetADObjectClasses(dtClasses)
                If Not dtClasses Is Nothing Then
                    If dtClasses.Rows.Count > 0 Then
                        For Each drRow In dtClasses.Rows
                            ' This Add overload takes text and an image index, so these items have
                            ' no key. Duplicate checks against PropertyList itself would not work;
                            ' only the target list is keyed.
                            lstViewItem = PropertyList.Items.Add(drRow("Display Name").ToString() + Space(1) + "(" + drRow("LDAP Name").ToString() + ")", 10)
                            lstViewItem.Tag = drRow("LDAP Name").ToString()
                        Next
                    End If
                End If
                PropertyList.Items(0).Selected = True
                PropertyList.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            Catch exp As Exception
                Utilities.WriteToLog("frmConfigurationSettings", "LoadGenealADObjectClasses", exp.Message, 0, "")
            End Try
        End Sub

#End Region

#Region " Exclude Properties "
        ''' <summary>
        ''' Returns the saved excluded attributes, or Nothing when the file has no tblAttributes
        ''' table, the table has no rows, or reading fails. If the file does not exist, the fresh
        ''' table prepared by SetReportHeader is returned instead of Nothing. Callers check both
        ''' Nothing and the row count.
        ''' </summary>
        Public Function GetExcludedPropertySettingsFromXML() As DataTable
            Dim dtExcludedFields As DataTable
            Dim drow As DataRow
            Dim fInfo As String
            Dim ds As New DataSet
            Dim dt As New DataTable("tblAttributes")
            drow = Nothing
            Try
                fInfo = Product.ApplicationSettingsPath("ExcludedAttributes.xml")
                CommonFunctions.SetReportHeader("Excluded Properties", dt)
                If File.Exists(fInfo) Then
                    ds.ReadXml(fInfo)
                    dt = ds.Tables("tblAttributes")
                    If Not dt Is Nothing Then
                        If dt.Rows.Count <= 0 Then dt = Nothing
                    End If
                End If
            Catch exp As Exception
                Utilities.WriteToLog("frmConfigurationSettings", "GetExcludedPropertySettingsFromXML", exp.Message, 0, "")
                dt = Nothing
            Finally
                dtExcludedFields = dt
                If Not dt Is Nothing Then dt.Dispose() : ds.Dispose()
                drow = Nothing
            End Try
            Return dtExcludedFields
        End Function

        ''' <summary>
        ''' Rewrites the tblAttributes table of ExcludedAttributes.xml from the current list and
        ''' returns True on success. Other tables already in the file are read into the DataSet and
        ''' written back with it.
        ''' </summary>
        Private Function SaveExcludedPropertySettings() As Boolean
            Dim fInfo As String
            Dim ds As New DataSet
            Dim blnResult As Boolean = False
            Dim dt As New DataTable("tblAttributes")
            Dim drow As DataRow = Nothing
            Try
                fInfo = Product.ApplicationSettingsPath("ExcludedAttributes.xml")
                CommonFunctions.SetReportHeader("Excluded Properties", dt)
                ' When the file already has the table, that table and its columns are reused and
                ' the one prepared by SetReportHeader is discarded. Otherwise the prepared table
                ' is added so WriteXml has something to write.
                If File.Exists(fInfo) Then
                    ds.ReadXml(fInfo)
                    If ds.Tables.Contains("tblAttributes") Then
                        dt = ds.Tables("tblAttributes")
                    Else
                        ds.Tables.Add(dt)
                    End If
                Else
                    ds.Tables.Add(dt)
                End If

                If Not dt Is Nothing Then
                    ' Existing rows are cleared so the file reflects exactly the list's contents,
                    ' not a merge.
                    If dt.Rows.Count > 0 Then dt.Rows.Clear()
                End If

                ' Built-in ExProperty entries are removed from the list view itself before saving,
                ' so only user additions reach the file. They disappear from the screen until the
                ' list is reloaded.
                For Each indkey As String In ExProperty.Keys
                    Dim blnNode As Boolean = lvwExProperty.Items.ContainsKey(indkey)
                    If blnNode Then
                        lvwExProperty.Items.RemoveByKey(indkey)
                    End If
                Next

                For Each lstviewitm As ListViewItem In lvwExProperty.Items
                    drow = dt.NewRow()
                    ' The stored display name is the item's full text, e.g. "Name (ldapName)",
                    ' which the load method shows as is.
                    drow("Display Name") = lstviewitm.Text
                    drow("LDAP Name") = lstviewitm.Tag
                    dt.Rows.Add(drow)
                    drow = Nothing
                Next
                ds.AcceptChanges()
                ds.WriteXml(fInfo)
                blnResult = True
            Catch exp As Exception
                Utilities.WriteToLog("frmConfigurationSettings", "WriteExcludedPropertySettingstoXML", exp.Message, 0, "")
                blnResult = False
            Finally
                SaveExcludedPropertySettings = blnResult
            End Try
        End Function


#End Region


#Region " Included Classes"

        ''' <summary>
        ''' Saves the user-added object classes to tblADObjects in SelectedObjects.xml, the same way
        ''' excluded properties are saved, and returns True on success.
        ''' </summary>
        Public Function WriteIncludedobjectClassSettingstoXML() As Boolean
            Dim fInfo As String
            Dim ds As New DataSet
            Dim blnResult As Boolean = False
            Dim dt As New DataTable("tblADObjects")
            Dim drow As DataRow = Nothing
            Try
                ' will write the included objects classes into selectedobjects xml file
                fInfo = Product.ApplicationSettingsPath("SelectedObjects.xml")
                CommonFunctions.SetReportHeader("Selected Objects", dt)
                If File.Exists(fInfo) Then
                    ds.ReadXml(fInfo)
                    If ds.Tables.Contains("tblADObjects") Then
                        dt = ds.Tables("tblADObjects")
                    Else
                        ds.Tables.Add(dt)
                    End If
                Else
                    ds.Tables.Add(dt)
                End If

                If Not dt Is Nothing Then
                    ' Clearing first makes the saved list a full replacement of the previous one.
                    If dt.Rows.Count > 0 Then dt.Rows.Clear()
                End If
                'remove the default objects
                For Each kvn As String In DefaultObjects.Keys
                    Dim bln As Boolean = lvwSelectedObjects.Items.ContainsKey(kvn)
                    ' DefaultObjects entries leave lvwSelectedObjects here as a side effect;
                    ' LoadDefaultsClassinListview adds them back from DefaultObjects on the next
                    ' load.
                    If bln Then lvwSelectedObjects.Items.RemoveByKey(kvn)
                Next

                For Each lstviewitm As ListViewItem In lvwSelectedObjects.Items
                    drow = dt.NewRow()
                    drow("Display Name") = lstviewitm.Text
                    drow("LDAP Name") = lstviewitm.Tag
                    dt.Rows.Add(drow)
                    drow = Nothing
                Next
                ds.AcceptChanges()
                ds.WriteXml(fInfo)
                blnResult = True
            Catch exp As Exception
                Utilities.WriteToLog("frmConfigurationSettings", "WriteIncludedobjectClassSettingstoXML", exp.Message, 0, "")
                blnResult = False
            Finally
                WriteIncludedobjectClassSettingstoXML = blnResult
            End Try
        End Function

        ''' <summary>
        ''' Returns the saved classes, or Nothing if the table is absent, empty or unreadable. As
        ''' with the excluded-properties reader, a missing file yields the fresh prepared table.
        ''' </summary>
        Public Function GetIncludedobjectClassFromXML() As DataTable
            Dim dtIncludedClasses As DataTable
            Dim drow As DataRow
            Dim fInfo As String
            Dim ds As New DataSet
            Dim dt As New DataTable("tblADObjects")
            drow = Nothing
            Try
                fInfo = Product.ApplicationSettingsPath("SelectedObjects.xml")
                CommonFunctions.SetReportHeader("Selected Objects", dt)
                If File.Exists(fInfo) Then
                    ds.ReadXml(fInfo)
                    dt = ds.Tables("tblADObjects")
                    If Not dt Is Nothing Then
                        If dt.Rows.Count <= 0 Then dt = Nothing
                    End If
                End If
            Catch exp As Exception
                Utilities.WriteToLog("frmConfigurationSettings", "GetIncludedobjectClassFromXML", exp.Message, 0, "")
                dt = Nothing
            Finally
                dtIncludedClasses = dt
                If Not dt Is Nothing Then dt.Dispose() : ds.Dispose()
                drow = Nothing
            End Try
            Return dtIncludedClasses
        End Function

#End Region

#Region " TreeView Controls "
        ''' <summary>
        ''' With blnDisable True all four buttons are turned off. Otherwise each button follows its
        ''' source: a selection in PropertyList, in lvwSelectedObjects or in lvwExProperty, and any
        ''' nodes at all in tvwSchemaProp.
        ''' </summary>
        Private Sub UpdateButtonStates(Optional ByVal blnDisable As Boolean = False)
            If blnDisable Then
                cmdAddObject.Enabled = False
                cmdRemoveObject.Enabled = False
                cmdAddProp.Enabled = False
                cmdRemoveProp.Enabled = False
            Else
                cmdAddObject.Enabled = PropertyList.SelectedItems.Count > 0
                cmdRemoveObject.Enabled = lvwSelectedObjects.SelectedItems.Count > 0
                cmdAddProp.Enabled = tvwSchemaProp.Nodes.Count > 0
                cmdRemoveProp.Enabled = lvwExProperty.SelectedItems.Count > 0
            End If
        End Sub

        ''' <summary>
        ''' ActiveObjectsControl decides which source the Add button takes from: the general class
        ''' list, or otherwise the selected node in tvwAllObject.
        ''' </summary>
        Private Sub OnAddObjectButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddObject.Click
            ' will add included objects in selected objects listview
            If ActiveObjectsControl Is PropertyList Then
                AddGeneralObjectsToTargetListView()
            Else
                AddDynamicObjectToTargetListView()
            End If
        End Sub

        ''' <summary>
        ''' Copies selected PropertyList items into lvwSelectedObjects, keyed by their LDAP Tag. An
        ''' existing key only triggers an information message, so no duplicate is added.
        ''' </summary>
        Private Sub AddGeneralObjectsToTargetListView()
            Dim lstViewitm As ListViewItem
            Dim lstSelViewitm As ListViewItem = Nothing
            Dim strClass As String = String.Empty
            Try
                lstViewitm = Nothing
                For Each lstSelViewitm In PropertyList.SelectedItems
                    strClass = CStr(lstSelViewitm.Tag)
                    If Not lvwSelectedObjects.Items.ContainsKey(strClass) Then
                        lstViewitm = lvwSelectedObjects.Items.Add(strClass, lstSelViewitm.Text, "field")
                        lstViewitm.Tag = lstSelViewitm.Tag
                        lvwSelectedObjects.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                        PropertyList.Refresh()
                        lvwSelectedObjects.Refresh()
                        ' Flags that the selected-objects list now differs from what was loaded.
                        blnObjListChanged = True
                    Else
                        MsgBox("The " + Utilities.Quotes(lstSelViewitm.Text) + " object already exists in 'Selected Objects' list.", MsgBoxStyle.Information, "ADChangeTracker")
                    End If
                    ' The last item of the target list is selected after every pass, whether or
                    ' not anything was added.
                    lvwSelectedObjects.Items(lvwSelectedObjects.Items.Count - 1).Selected = True
                Next

            Catch exp As Exception
                Utilities.WriteToLog("frmConfigurationSettings", "AddGeneralObjectsToTargetListView", exp.Message, 0, "")
            End Try
        End Sub

        ''' <summary>
        ''' Adds the selected tvwAllObject node only when its ImageKey is exactly "field"
        ''' (case-sensitive compare). Any other node is ignored without a message.
        ''' </summary>
        Private Sub AddDynamicObjectToTargetListView()
            Try
                If tvwAllObject.SelectedNode IsNot Nothing Then
                    If String.Compare(tvwAllObject.SelectedNode.ImageKey, "field", False) = 0 Then
                        Dim lstViewitm As ListViewItem = Nothing
                        ' The node's Tag is the LDAP name and becomes both key and Tag of the new
                        ' item, matching items added from PropertyList.
                        If Not lvwSelectedObjects.Items.ContainsKey(CStr(tvwAllObject.SelectedNode.Tag)) Then
                            lstViewitm = lvwSelectedObjects.Items.Add(CStr(tvwAllObject.SelectedNode.Tag), tvwAllObject.SelectedNode.Text, "field")
                            lstViewitm.Tag = tvwAllObject.SelectedNode.Tag
                            tvwAllObject.Refresh()
                            lvwSelectedObjects.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                            lvwSelectedObjects.Refresh()
                            blnObjListChanged = True
                            lvwSelectedObjects.Items(lvwSelectedObjects.Items.Count - 1).Selected = True
                        Else
                            MsgBox("The " + Utilities.Quotes(tvwAllObject.SelectedNode.Text) + " object already exists in 'Selected Objects' list.", MsgBoxStyle.Information, "ADChangeTracker")
                        End If
                        ' Returning focus to the tree lets the user pick and add the next node
                        ' without clicking back.
                        If tvwAllObject.Enabled Then tvwAllObject.Focus()
                    End If
                End If

            Catch exp As Exception
                Utilities.WriteToLog("frmConfigurationSettings", "AddDynamicObjectsToTargetListView", exp.Message, 0, "")
            End Try
        End Sub

        '' Remove Object from the list
        Private Sub OnRemoveObjectClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveObject.Click
            '' will remove selected objects from lvwSelectedObjects
            Dim lstViewitm As ListViewItem = Nothing
            Dim lstSelViewitm As ListViewItem = Nothing
            Try
                ' Items whose Tag is a DefaultObjects key are refused with a message. Others are
                ' removed, the change flag is set and the last remaining item is selected.
                If lvwSelectedObjects.SelectedItems.Count > 0 Then
                    For Each lstSelViewitm In lvwSelectedObjects.SelectedItems
                        If DefaultObjects.ContainsKey(CStr(lstSelViewitm.Tag)) Then
                            MsgBox("You cannot remove the default object " + Utilities.Quotes(lstSelViewitm.Text) + " from the 'Selected Objects' list.", MsgBoxStyle.Information, "ADChangeTracker")
                        Else
                            lvwSelectedObjects.Items.Remove(lstSelViewitm)
                            lvwSelectedObjects.Refresh()
                            blnObjListChanged = True
                            lvwSelectedObjects.Items(lvwSelectedObjects.Items.Count - 1).Selected = True
                        End If
                    Next
                Else
                    MsgBox("Select atleast one object to remove.", MsgBoxStyle.Information, "ADChangeTracker")
                End If

            Catch exp As Exception
                Utilities.WriteToLog("frmConfigurationSettings", "cmdRemoveObject_Click", exp.Message, 0, "")
            End Try
        End Sub

        '' Add New Object to the list
        Private Sub OnAddTypedObjectClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshButton.Click
            '' will add new object class into the lvwSelectedObjects
            Dim lstViewitm As ListViewItem = Nothing
            ' Handles adding a class typed into FilterTextBox. The input is trimmed, and blank
            ' input adds nothing but still clears the box.
            Dim strObjName As String
            Dim strLDAPName As String = FilterTextBox.Text
            strObjName = ""
            Try
                strLDAPName = strLDAPName.Trim()
                If strLDAPName <> String.Empty Then
                    ' GetObjectName looks up a display name for the typed LDAP name. When one is
                    ' found the item shows "Name (ldap)"; otherwise the LDAP name is used twice,
                    ' so typing "printQueue" with no match gives "printQueue (printQueue)".
                    strObjName = GetObjectName(strLDAPName)
                    If Not strObjName Is Nothing AndAlso strObjName.Length > 0 Then
                        If Not lvwSelectedObjects.Items.ContainsKey(strLDAPName) Then
                            lstViewitm = lvwSelectedObjects.Items.Add(strLDAPName, strObjName + Space(1) + "(" + strLDAPName + ")", "field")
                            lstViewitm.Tag = strLDAPName
                            lvwSelectedObjects.Refresh()
                            blnObjListChanged = True
                            lvwSelectedObjects.Items(lvwSelectedObjects.Items.Count - 1).Selected = True
                        Else
                            MsgBox("The " + Utilities.Quotes(strObjName + Space(1) + "(" + strLDAPName + ")") + " object already exists in 'Selected Objects' list.", MsgBoxStyle.Information, "ADChangeTracker")
                        End If
                    Else
                        ' This fallback branch adds the item without selecting it, unlike the
                        ' branch above.
                        If Not lvwSelectedObjects.Items.ContainsKey(strLDAPName) Then
                            lstViewitm = lvwSelectedObjects.Items.Add(strLDAPName, strLDAPName + Space(1) + "(" + strLDAPName + ")", "field")
                            lstViewitm.Tag = strLDAPName
                            lvwSelectedObjects.Refresh()
                            blnObjListChanged = True
                        Else
                            MsgBox("The " + Utilities.Quotes(strLDAPName) + " object already exists in 'Selected Objects' list.", MsgBoxStyle.Information, "ADChangeTracker")
                        End If
                    End If
                End If
                ' The text box is cleared and refocused in every non-failing case, ready for the
                ' next entry.
                FilterTextBox.Text = String.Empty
                FilterTextBox.Focus()
            Catch exp As Exception
                Utilities.WriteToLog("frmConfigurationSettings", "btnAddObject_Click", exp.Message, 0, "")
            End Try
        End Sub
#End Region

    End Class
End Namespace
