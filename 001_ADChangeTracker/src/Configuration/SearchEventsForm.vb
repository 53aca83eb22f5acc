' A Windows Forms dialog that collects search criteria (a date range or all dates, checked event
' IDs and checked domains) into a ReportCriteria object and can save, load and remove named
' templates in SearchEventsTemplates.xml. The form has two modes, chosen by its title. In "Search
' Events" mode, Generate closes the dialog with OK. In "Events History Manager" mode, set up by
' the two-argument constructor, Generate deletes matching rows from each domain's log table.
' Template names flow from the XML into the combo box; selecting one fills m_SearchTemplateObject,
' which LoadControlsForEnableSeacrhCriteria then pushes into the controls. Save and Generate go
' the other way: ValidateInputs, then LoadDataFromControlsToObject, then the XML write or the
' database delete.
Option Explicit On 

Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Channel
Imports Pelvera.ADChangeTracker.Common.Channel.BaseClasses

Namespace Configuration
''' <summary>
''' To load Search Events template details to Search Events by Event ID
''' </summary>
''' <remarks></remarks>
Friend Class SearchEventsForm

    'Process status updater
    Private WithEvents ProcessStatus As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    ''' <summary>
    ''' Used as the source name for every log entry in this form except those from
    ''' LoadDataFromControlsToObject and cleanUpEventLogHistory.
    ''' </summary>
    Private Const ClassName As String = "frmSearchEventID"
    'Reset string
    Private Const SearchtempRestString As String = "New search(unsaved)"
    'Object to create, edit, and remove search event template
    Private m_SearchTemplateObject As ReportCriteria
    ''' <summary>
    ''' Exposes the same ReportCriteria instance that template selection fills and that
    ''' LoadDataFromControlsToObject replaces with a fresh object on every Save or Generate.
    ''' </summary>
    Property SearchEveSettingsObject As ReportCriteria
        Set(value As ReportCriteria)
            m_SearchTemplateObject = value
        End Set
        Get
            Return m_SearchTemplateObject
        End Get
    End Property
    'Shows the Search Events by Event ID screen to schedule the search
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    'To Open Searc Events by Event ID window for cleanup History Manager
    Friend Sub New(ByVal strTitle As String, ByVal strLabelText As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        'KB#ADCT-1900-Refresh the layout of the Screen
        Me.Text = strTitle
        ' btnGenerate_Click branches on Me.Text, so the title passed here decides what Generate
        ' does: "Events History Manager" runs the cleanup, "Search Events" returns OK, and any
        ' other title makes Generate do nothing.
        Me.DescriptionLabel.Text = strLabelText
        ' Reuses the icon image from the default instance of frmTaskManager instead of loading its
        ' own.
        Me.InfoPictureBox.Image = My.Forms.frmTaskManager.IconPictureBox.Image


        'KB#ADCT-1900-Disable the unnecessary Controls
        Me.CancelButton.Text = "C&lose"
        ' Relabels Generate as the cleanup action and hides Save and Remove, so this mode can only
        ' run a delete.
        Me.GenerateButton.Text = "&Cleanup"
        Me.GenerateButton.Image = Nothing
        Me.GenerateButton.TextAlign = ContentAlignment.MiddleCenter
        Me.SaveButton.Visible = False
        Me.RemoveButton.Visible = False
    End Sub

    'To load the template details and controls value
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Setting the placeholder first and then loading blank criteria fires TextChanged from
        ' LoadControlsForEnableSeacrhCriteria. That handler puts the placeholder back in Search
        ' Events mode, or leaves the box empty in other modes.
        Try
            Me.SavedSearchComboBox.Text = SearchtempRestString
            ChangeSavedSearchComboText()
            LoadSearchTemplates()
            LoadControlsForEnableSeacrhCriteria(False)
            EnableDisableSaveResetRemoveButtons(False)
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "", ex.Message, 0, "")
        Finally
            ' Runs in Finally so the base Load event still fires when any setup step throws.
            MyBase.OnLoad(e)
        End Try
    End Sub
    'To change combobox test color
    Private Sub ChangeSavedSearchComboText()
        ' The placeholder is drawn in grey so it reads as a hint rather than a saved template
        ' name.
        If SavedSearchComboBox.Text = SearchtempRestString Then
            SavedSearchComboBox.ForeColor = SystemColors.GrayText
        Else
            SavedSearchComboBox.ForeColor = SystemColors.WindowText
        End If
    End Sub

    'Text changed action from combo box textbox
    Private Sub cboSavedSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavedSearchComboBox.TextChanged
        ' An emptied box is refilled with the placeholder only when the title is "Search Events".
        ' Assigning Text here re-enters this handler once, and on that pass the text is no longer
        ' empty, so it stops.
        If String.IsNullOrEmpty(SavedSearchComboBox.Text) Then
            If Me.Text = "Search Events" Then
                SavedSearchComboBox.Text = SearchtempRestString
            Else
                SavedSearchComboBox.Text = ""
            End If
        End If
        ChangeSavedSearchComboText()
    End Sub

    'To enable disable the save, reset and remove button
    Private Sub EnableDisableSaveResetRemoveButtons(Optional ByVal Value As Boolean = False)
        ' Remove is disabled only while the placeholder is shown; an empty box, as in cleanup
        ' mode, leaves it enabled.
        If Not String.IsNullOrEmpty(SavedSearchComboBox.Text) AndAlso SavedSearchComboBox.Text = SearchtempRestString Then
            RemoveButton.Enabled = False
        Else
            RemoveButton.Enabled = True
        End If
    End Sub

    'Selected event changed action from combo box control
    Private Sub cboSavedSearch_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavedSearchComboBox.SelectedIndexChanged
        ' Fetch the template details before LoadControlsForEnableSeacrhCriteria(True), because
        ' that call reads m_SearchTemplateObject back into the controls.
        If Not String.IsNullOrEmpty(CStr(SavedSearchComboBox.Items.Item(SavedSearchComboBox.SelectedIndex))) Then
            CommonFunctions.GetSearchEventsTemplateDetails(CStr(SavedSearchComboBox.Items.Item(SavedSearchComboBox.SelectedIndex)), m_SearchTemplateObject)
        End If

        EnableDisableSaveResetRemoveButtons(False)
        ChangeSavedSearchComboText()
        LoadControlsForEnableSeacrhCriteria(True)
        ' A loaded template is shown locked; Reset or Remove calls EnableDisableControls(True) to
        ' unlock the criteria.
        EnableDisableControls(False)
    End Sub
    
    'Method to load Search templates to the combo box
    Private Sub LoadSearchTemplates()
        Try
            Dim ObjDataTableTemp As DataTable = Nothing
            ' The combo is cleared and refilled from the "Report Name" column on every call, so it
            ' follows the XML file after saves and deletes.
            Me.SavedSearchComboBox.Items.Clear()
            ObjDataTableTemp = CommonFunctions.GetSearchEventsTemplatesFromXML()
            If ObjDataTableTemp IsNot Nothing AndAlso ObjDataTableTemp.Rows.Count > 0 Then
                For Each dr As DataRow In ObjDataTableTemp.Rows
                    Me.SavedSearchComboBox.Items.Add(dr.Item("Report Name").ToString)
                Next
            End If
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "LoadSearchTemplates", ex.Message, 0, "")
        End Try

    End Sub

    'All dates button check changed event
    Private Sub AllDatesRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllDatesRadioButton.CheckedChanged
        ' The date pickers are usable only in date-range mode.
        If AllDatesRadioButton.Checked = True Then
            FromDatePicker.Enabled = False
            ToDatePicker.Enabled = False
        Else
            FromDatePicker.Enabled = True
            ToDatePicker.Enabled = True
        End If
    End Sub

    'Method for load the control values for edit search template
    Private Sub LoadControlsForEnableSeacrhCriteria(ByVal IsEditMode As Boolean)

        'Load data from xml file to alert policy objects
        Dim objListADChannelEntries As List(Of ListenerMissionSettings) = Utilities.GetEmailAlertSettingsFromXML()
        'Reload the available doamin server
        LoadAvailableDomainsinListbox(objListADChannelEntries)
        ' Both lists are rebuilt on every call, so any earlier checks are cleared before a
        ' template's selections are applied.
        LoadAllEventIDDetailsinCheckedListbox(objListADChannelEntries)

        Dim lvItems() As String
        Dim tempItems() As String

        If IsEditMode Then
            With m_SearchTemplateObject
                ' A start date in year 1 is read as "no date range": LoadDataFromControlsToObject
                ' leaves StartDate unassigned when All dates is chosen.
                If CDate(.StartDate).Year.ToString() = "1" Then
                    AllDatesRadioButton.Checked = True
                Else
                    AllDatesRadioButton.Checked = False
                    DateRangeRadioButton.Checked = True
                    FromDatePicker.Value = .StartDate
                    ToDatePicker.Value = .ToDate
                End If

                ' Shows the template's name in the combo, which also fires TextChanged.
                Me.SavedSearchComboBox.Text = .ReportName

                Dim domainName As String = ""
                Dim domainServerName As String = ""
                Dim lvwItem As ListViewItem

                If .DomainNames IsNot Nothing Then

                    ' DomainNames has the form built in LoadDataFromControlsToObject: entries
                    ' joined by "|", each "domain;host".
                    lvItems = CStr(.DomainNames).Split("|"c)

                    For Each strDomains As String In lvItems

                        ' Example: "alpha;dc1|beta;dc2" splits into "alpha;dc1" and "beta;dc2";
                        ' the first gives domainName "alpha" and domainServerName "dc1". Only the
                        ' domain part is used to find the item to check.
                        domainName = strDomains.Substring(0, strDomains.IndexOf(";"))
                        domainServerName = strDomains.Substring(strDomains.IndexOf(";") + 1)
                        ' With isPrefixSearch False, FindItemWithText returns the first item whose
                        ' whole text equals the given string, ignoring case. It throws on an empty list.
                        lvwItem = If(Me.DomainsListView.Items.Count = 0, Nothing, Me.DomainsListView.FindItemWithText(domainName, False, 0, False))
                        If lvwItem IsNot Nothing Then
                            lvwItem.Checked = True
                        End If
                    Next strDomains

                End If

                Dim eventLogItem As ListViewItem
                If .EventIDs IsNot Nothing Then

                    ' EventIDs is the comma-joined list from LoadDataFromControlsToObject, for
                    ' example "4662,4720".
                    tempItems = (CStr(.EventIDs)).Split(","c)

                    For Each strEventIDs As String In tempItems
                        ' The one-argument overload does a prefix match, unlike the whole-text
                        ' domain lookup above. The list is never empty here, because
                        ' LoadAllEventIDDetailsinCheckedListbox always adds 4662.
                        eventLogItem = Me.EventIdListView.FindItemWithText(strEventIDs)
                        If eventLogItem IsNot Nothing Then
                            eventLogItem.Checked = True
                        End If
                    Next strEventIDs

                End If
            End With
        Else
            ' Blank criteria: the box is emptied, which fires TextChanged, and the range defaults
            ' to the last 30 days. For example, with today as March 31, From becomes March 1.
            Me.SavedSearchComboBox.Text = ""
            Me.FromDatePicker.Value = Today().AddDays(-30)
            Me.ToDatePicker.Value = Today()

        End If
    End Sub

    'Method to add event log descriptions to the check list box
    Private Sub LoadAllEventIDDetailsinCheckedListbox(ByVal objListADChannelEntries As List(Of ListenerMissionSettings))

        ' Builds the Event ID list from 4662 plus every EventID held by the alert settings.
        Dim lvwItem As ListViewItem = Nothing
        Dim arrListEventsIDs As New List(Of String)
        Dim i As Integer
        Try
            ResetCheckListBox()
            ' 4662 is added before the settings loop, so it is listed even when the settings list
            ' is Nothing or empty.
            arrListEventsIDs.Add("4662")
            If objListADChannelEntries IsNot Nothing Then
                For i = 0 To objListADChannelEntries.Count - 1
                    For Each EventIDDetail As EventInfoSpecification In objListADChannelEntries.Item(i).EventIDInfo
                        ' Each EventIDInfo entry is cast to EventInfoForAlerts. A cast failure
                        ' jumps to the Catch before any item is added, which leaves the list
                        ' empty.
                        arrListEventsIDs.Add(CType(EventIDDetail, EventInfoForAlerts).EventID)
                    Next

                Next
            End If
            ' Distinct keeps the first occurrence in order, so 4662,4720,4662 becomes 4662,4720
            ' and 4662 stays first.
            arrListEventsIDs = arrListEventsIDs.Distinct.ToList
            If arrListEventsIDs.Count > 0 Then
                For Each EventItem As String In arrListEventsIDs
                    lvwItem = Me.EventIdListView.Items.Add(EventItem.ToString())
                Next

            End If

        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "LoadAllEventIDDetailsinCheckedListbox", ex.Message, 0, "")
        End Try
    End Sub
    'Method to reset the list of event log
    Private Sub ResetCheckListBox()

        ' Configures a single-column details view with check boxes; checked items are what
        ' ValidateInputs and LoadDataFromControlsToObject read.
        With Me.EventIdListView
            .Items.Clear()
            .Columns.Clear()
            .View = System.Windows.Forms.View.Details
            .CheckBoxes = True
            .LabelEdit = False
            .HideSelection = False
            .FullRowSelect = True
            .MultiSelect = True
            .Columns.Add("", "Event ID", 100)
        End With
    End Sub

    'Method to load the Domain and Domain controller to check box
    Private Sub LoadAvailableDomainsinListbox(ByVal objListADChannelEntries As List(Of ListenerMissionSettings))
        Dim ds As DataTable = Nothing
        Dim lvwItems As ListViewItem = Nothing
        Dim i As Integer
        Try
            ResetListView()
            If objListADChannelEntries IsNot Nothing Then
                For i = 0 To objListADChannelEntries.Count - 1
                    ' Each alert-settings entry is cast to ADCConnection. Its host name goes into
                    ' Tag, and LoadDataFromControlsToObject later appends it after ";".
                    lvwItems = Me.DomainsListView.Items.Add(CType(objListADChannelEntries.Item(i), ADCConnection).DomainName, "domain")
                    lvwItems.Tag = CType(objListADChannelEntries.Item(i), ADCConnection).HostName
                Next
            Else
                ' The XML domain list is used only when the settings list is Nothing; an empty
                ' list gives no domains and no fallback.
                ds = Utilities.GetDomainServerSettingsFromXML()
                If ds IsNot Nothing Then
                    If ds.Rows.Count > 0 Then
                        For Each dr As DataRow In ds.Rows
                            lvwItems = Me.DomainsListView.Items.Add(dr.Item("Domain Name").ToString, "domain")
                            lvwItems.Tag = dr.Item("Domain Controller Name").ToString
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "LoadAvailableDomainsinListbox", ex.Message, 0, "")
        End Try
    End Sub

    'Method to reset the list of domains
    Private Sub ResetListView()

        With Me.DomainsListView
            .Items.Clear()
            .Columns.Clear()
            .View = System.Windows.Forms.View.Details
            .CheckBoxes = True
            .LabelEdit = False
            .HideSelection = False
            .FullRowSelect = True
            .MultiSelect = True
            ' Supplies the image keyed "domain" that is used when items are added in
            ' LoadAvailableDomainsinListbox.
            .SmallImageList = My.Forms.mdiADCTracker.img16by16
            .Columns.Add("", "Domain Name", 175)
        End With
    End Sub
    'Save button click action to save the controle value to the file path
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click
        Dim SearchTemplateName As String = Trim(SavedSearchComboBox.Text)
        If Not ValidateInputs() Then
            Exit Sub
        End If
        ' The criteria object is rebuilt from the controls before the name checks, so it is
        ' replaced even when the save is then refused.
        LoadDataFromControlsToObject()
        If SearchTemplateName = SearchtempRestString Then
            MessageBox.Show("To save this search template, you must change the default text.", "Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Replacing a template means deleting its rows and then appending a new row;
        ' DeleteSettingsForFromXML also reloads the combo.
        If IsSearchTemplateAlreadyExits(SearchTemplateName) Then
            If MessageBox.Show("The given search template already exists. Do you want to replace the existing one?", "ADChangeTracker", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                Me.DeleteSettingsForFromXML(SearchTemplateName)
            Else
                Exit Sub
            End If
        End If

        If WriteSearchSettingstoXML() Then
            MessageBox.Show("Saved successfully.", "Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
            LoadSearchTemplates()
        End If
    End Sub

    'Method to write the searc event template setting to XML file
    Private Function WriteSearchSettingstoXML() As Boolean

        Dim returnValue As Boolean = False
        Dim ds As New DataSet
        Dim dt As New DataTable("tblSearchEventsSettings")
        Dim dr As DataRow = Nothing
        Try

            ' The same file that DeleteSettingsForFromXML and the template loaders use.
            Dim FilePath As String = Product.ApplicationSettingsPath("SearchEventsTemplates.xml")

            ' The headed table is used only when the file is missing or has no
            ' tblSearchEventsSettings table; otherwise the table read from the file receives the
            ' new row.
            CommonFunctions.SetReportHeader("Search Events Templates", dt)
            If System.IO.File.Exists(FilePath) Then
                ds.ReadXml(FilePath)
                If ds.Tables.Contains("tblSearchEventsSettings") Then
                    dt = ds.Tables("tblSearchEventsSettings")
                Else
                    ds.Tables.Add(dt)
                End If

            Else

                ds.Tables.Add(dt)
            End If

            dr = dt.NewRow

            With m_SearchTemplateObject
                ' The dates are written even for an all-dates search, where
                ' LoadDataFromControlsToObject leaves them unassigned; that is what the year-1
                ' check reads back.
                dr.Item("From Date") = .StartDate
                dr.Item("To Date") = .ToDate
                dr.Item("Event IDs") = .EventIDs
                dr.Item("Domain Names") = .DomainNames
                dr.Item("Report Name") = .ReportName
            End With
            dt.Rows.Add(dr)
            dr = Nothing
            ds.AcceptChanges()
            ' The whole DataSet is rewritten, so every existing template is saved again along with
            ' the new row.
            ds.WriteXml(FilePath)
            returnValue = True
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "WriteSearchSettingstoXML", ex.Message, 0, "")
            returnValue = False
        Finally
            ' Assigning to the function name sets the return value on both the success and the
            ' failure path.
            WriteSearchSettingstoXML = returnValue
        End Try
    End Function

    'Seach criteria validation method
    Function ValidateInputs() As Boolean

        'Check any one event log is selected
        If EventIdListView.CheckedItems.Count <= 0 Then
            MessageBox.Show("Select atleast one Event ID to proceed.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If DomainsListView.CheckedItems.Count <= 0 Then
            MessageBox.Show("Select atleast one domain to proceed.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Return True
    End Function

    'Check search template is already exist
    Private Function IsSearchTemplateAlreadyExits(ByVal strCurrentTemplateName As String) As Boolean

        ' Returns True only when a row matches the name. Every other path, including a logged
        ' exception, falls through to the function's default of False.
        Try
            Dim ds As DataTable = Nothing
            Dim dr() As DataRow = Nothing

            ds = CommonFunctions.GetSearchEventsTemplatesFromXML()

            If ds IsNot Nothing Then

                If ds.Rows.Count > 0 Then
                    ' The name goes through Utilities.Quotes before it is placed in the DataTable
                    ' filter expression.
                    dr = ds.Select("[Report Name]=" & Utilities.Quotes(strCurrentTemplateName))
                    If dr IsNot Nothing Then
                        If dr.Length > 0 Then
                            Return True
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "IsSearchTemplateAlreadyExits", ex.Message, 0, "")
        End Try

    End Function

    'Remove button click action to the selected search template from file path
    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RemoveButton.Click

        ' Requires an actual selected item; a name typed into the box without being selected shows
        ' the prompt below instead.
        If SavedSearchComboBox.SelectedIndex >= 0 AndAlso Not String.IsNullOrEmpty(CStr(SavedSearchComboBox.Items.Item(SavedSearchComboBox.SelectedIndex))) Then
            If MessageBox.Show("Are you sure you want to remove the selected search template?", "Remove template", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.DeleteSettingsForFromXML(CStr(SavedSearchComboBox.Items.Item(SavedSearchComboBox.SelectedIndex)))
                ' Resetting to the placeholder disables Remove through
                ' EnableDisableSaveResetRemoveButtons below.
                Me.SavedSearchComboBox.Text = SearchtempRestString
                Me.Invalidate()
                Me.RemoveButton.Enabled = (SavedSearchComboBox.Items.Count > 0)
            End If
        Else
            MessageBox.Show("Select a search template to remove.", "Remove profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If


        EnableDisableSaveResetRemoveButtons()
        EnableDisableControls(True)
        ' Clears the criteria after a remove, or after the prompt when nothing was selected.
        LoadControlsForEnableSeacrhCriteria(False)

    End Sub

    'Delete setting for the selected search template from XML file
    Function DeleteSettingsForFromXML(ByVal strTemplateName As String) As Boolean

        Dim ds As New DataSet
        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing
        Dim returnValue As Boolean = False
        Dim FilePath As String = ""
        Dim datarows() As DataRow = Nothing

        Try

            ' FilePath starts empty, so it is resolved to SearchEventsTemplates.xml here.
            If String.IsNullOrEmpty(FilePath) Then
                FilePath = Product.ApplicationSettingsPath("SearchEventsTemplates.xml")
            End If
            If System.IO.File.Exists(FilePath) Then
                ds.ReadXml(FilePath)
                dt = New DataTable("tblSearchEventsSettings")
                dt = ds.Tables("tblSearchEventsSettings")
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' Every row with the name is removed, so duplicate template names are all
                        ' deleted together.
                        datarows = dt.Select("[Report Name]=" & Utilities.Quotes(strTemplateName))
                        For Each dr In datarows
                            dt.Rows.Remove(dr)
                        Next
                    End If
                End If
                ds.AcceptChanges()
                If dt IsNot Nothing Then dt.Dispose()
            End If

            ds.AcceptChanges()
            ' When the file did not exist, the still-empty DataSet is written, which creates the
            ' file.
            ds.WriteXml(FilePath)
            datarows = Nothing
            returnValue = True

        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "DeleteSettingsForFromXML", ex.Message, 0, "")
            returnValue = False
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
                ds.Dispose()
            End If
        End Try

        ' The combo is reloaded whatever the outcome of the delete.
        LoadSearchTemplates()
        DeleteSettingsForFromXML = returnValue

    End Function
    'Method to action on generate button click
    Private Sub btnGenerate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GenerateButton.Click

        Dim ClickedName As String = ""
        ClickedName = Trim(SavedSearchComboBox.Text)

        If Not ValidateInputs() Then
            Exit Sub
        End If

        If LoadDataFromControlsToObject() Then
            ' The mode is chosen by the title given in the constructor.
            If Me.Text = "Events History Manager" Then

                Dim message As String = "This action will permanently delete the selected Event IDs corresponding to the selected date range in the database."

                If MessageBox.Show(message & vbNewLine & vbNewLine & "Are you sure you want to proceed?", "Cleanup", _
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) _
                               = Windows.Forms.DialogResult.Yes Then

                    Me.cleanUpEventLogHistory()
                    ' After the database cleanup, the XML template named by the combo text is
                    ' deleted as well, and the form is reset to blank criteria.
                    Me.DeleteSettingsForFromXML(ClickedName)
                    LoadControlsForEnableSeacrhCriteria(False)
                    EnableDisableControls(True)
                End If

            ElseIf Me.Text = "Search Events" Then
                ' The caller reads the criteria through SearchEveSettingsObject after the dialog
                ' returns OK.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If


        End If
    End Sub
    'Method to close the form on cancel button click
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub
    'Load data from control to object 
    Private Function LoadDataFromControlsToObject() As Boolean

        Dim strEventIDs As String
        Dim lvwItem As ListViewItem
        Dim strDomainNames As String
        Dim lvwDomainItem As ListViewItem
        Try
            Cursor = Cursors.WaitCursor
            ' A fresh object replaces any template that was loaded, so only the current control
            ' values are kept.
            m_SearchTemplateObject = New ReportCriteria

            My.Forms.mdiADCTracker.StatusbarProgressLabel.Text = "Saving Search Events settings..."

            With m_SearchTemplateObject
                If AllDatesRadioButton.Checked = "True" Then
                    .selectEntireDB = True
                Else
                    .selectEntireDB = False
                    ' Start and end dates are set only for a date-range search; an all-dates
                    ' search sets selectEntireDB instead.
                    .StartDate = CDate(FromDatePicker.Value.ToString())
                    .ToDate = CDate(Me.ToDatePicker.Value.ToString())
                End If


                'nullable! -> however, validation shouldn't allow us to get this far
                If EventIdListView.CheckedItems.Count > 0 Then
                    ' Checked event IDs are joined with ",", for example "4662" and "4720" give
                    ' "4662,4720".
                    strEventIDs = ""
                    For Each lvwItem In EventIdListView.CheckedItems
                        If Not String.IsNullOrEmpty(strEventIDs) Then strEventIDs = strEventIDs & ","
                        strEventIDs += lvwItem.Text
                    Next
                    .EventIDs = strEventIDs
                End If

                'nullable! -> Can be null, for saving purpose
                .ReportName = SavedSearchComboBox.Text

                'nullable! -> however, validation shouldn't allow us to get this far
                If DomainsListView.CheckedItems.Count > 0 Then

                    strDomainNames = ""


                    For Each lvwDomainItem In DomainsListView.CheckedItems
                        If Not String.IsNullOrEmpty(strDomainNames) Then strDomainNames += "|"
                        ' Each domain becomes "text;tag", that is domain and host, joined by "|".
                        ' Checked alpha/dc1 and beta/dc2 give "alpha;dc1|beta;dc2", the format
                        ' that LoadControlsForEnableSeacrhCriteria and cleanUpEventLogHistory
                        ' split.
                        strDomainNames &= lvwDomainItem.Text & ";" & lvwDomainItem.Tag
                    Next
                    .DomainNames = strDomainNames

                End If

            End With

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Utilities.WriteToLog("frmSearchEventID", "LoadDataFromControlsToObject", ex.Message, 0, "")
        End Try
        ' The result is True on every path, so btnGenerate_Click continues whenever validation has
        ' passed.
        Return True
    End Function

    'Clean up the history instace 
    Private Sub cleanUpEventLogHistory()
        Dim strSql As String = ""
        Dim StrQuery As String = ""
        Dim sqlcon As SqlClient.SqlConnection = Nothing
        Dim oSearchEventsQry As New SearchEventsForm2
        Try
            Dim DBName As String = Utilities.SQLDBName
            Dim serverName As String = ""
            Dim DBPassword As String = ""
            Dim strLogTablename As String

            ' If the connection cannot be opened, the method returns without deleting anything or
            ' showing a message.
            If Not Database.OpenSQLConnection(DBName, sqlcon, serverName, DBPassword) Then Exit Sub

            Dim arrDomainNames As String() = Nothing

            Dim strDomainNames As String = m_SearchTemplateObject.DomainNames

            'Delete data from (Domainname)-ADCT_LogDumps tables

            arrDomainNames = strDomainNames.Split("|"c)

            For Each strDomainname As String In arrDomainNames

                ' The table name is the domain part of the entry plus a suffix, for example
                ' "alpha;dc1" gives "alpha-ADCT_LogDumps".
                strLogTablename = strDomainname.Substring(0, strDomainname.IndexOf(";")) & "-ADCT_LogDumps"
                ' SearchEventsForm2.GetSqlQuery builds the clause that follows the table name,
                ' from the whole entry and the current criteria.
                strSql = oSearchEventsQry.GetSqlQuery(strDomainname, m_SearchTemplateObject, sqlcon)
                ' Doubling "]" keeps a domain name that contains it inside the bracketed
                ' identifier.
                StrQuery = "DELETE FROM [" & strLogTablename.Replace("]", "]]") & "] " & strSql.ToString

                Database.ExecuteQuery(StrQuery, sqlcon, "CleanUpEventsHistoryInstance")
                ' Each delete statement is logged after it runs.
                Utilities.WriteToLog(Me.Text, "CleanEventsHistoryInstance", StrQuery, 0, "")
            Next
            StrQuery = ""

            Database.CloseSQLCOnnection(sqlcon)
        Catch ex As Exception
            Utilities.WriteToLog("frmEventsHistoryManager", "CleanEventsHistoryInstance", ex.Message, 0, "")
            ' The connection is closed on the error path too.
            If sqlcon IsNot Nothing Then Database.CloseSQLCOnnection(sqlcon)
        End Try
    End Sub
    'Method to rest all the control values
    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ResetButton.Click
        LoadControlsForEnableSeacrhCriteria(False)
        EnableDisableControls(True)
        ' After a reset no template is selected, so Remove is disabled.
        RemoveButton.Enabled = False
    End Sub
    'Method to enable or disable the controls
    Private Sub EnableDisableControls(ByVal Value As Boolean)
        ' With All dates checked, the date pickers keep the disabled state set by
        ' AllDatesRadioButton_CheckedChanged, so enabling the form does not unlock them.
        If AllDatesRadioButton.Checked Then
            AllDatesRadioButton.Enabled = Value
            DateRangeRadioButton.Enabled = Value
            
        Else
            AllDatesRadioButton.Enabled = Value
            DateRangeRadioButton.Enabled = Value
            FromDatePicker.Enabled = Value
            ToDatePicker.Enabled = Value            
        End If
        EventIdListView.Enabled = Value
        DomainsListView.Enabled = Value
    End Sub

    
End Class
End Namespace
