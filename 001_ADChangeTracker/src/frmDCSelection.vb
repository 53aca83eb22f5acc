#Region "Directory Services namespaces"
Imports System.DirectoryServices
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Dialogs
Imports Pelvera.ADChangeTracker.Common.Channel
Imports ADChangeTracker.Configuration
#End Region

''' <summary>
''' This dialog fills the DomainSelectionInfo it is given. It closes with OK only after format
''' checks, duplicate checks, domain validation and credential conflict resolution all succeed.
''' </summary>
Public Class frmDCSelection
    Inherits Form
    Implements SharedDefinitions.IDomainControllerTracker

#Region "CONSTANT DECLARATION"

    'Tooltip string.
    Private Const TOOLTEXT As String = "Specify a domain controller or select an Active Directory domain from the drop-down list, and then select a domain controller. Check 'Connect As' option to specify alternate credentials to connect to the DC."

    'Button texts for basic and advanced options display.
    Private Const CAPTIONOPTIONDISPLAY_ADVANCED As String = "Op&tions >>"
    Private Const CAPTIONOPTIONDISPLAY_BASIC As String = "Op&tions <<"

    'Strings used in the Domain Name combo box.
    Private Const SELECT_DOMAIN As String = "------SELECT A DOMAIN------"
    Private Const SELECT_DC As String = "------SELECT A DC------"
    Private Const NO_DOMAIN As String = "------NO DOMAIN FOUND------"
    Private Const NO_DC As String = "------NO DC FOUND------"

    ''' <summary>
    ''' -1 is the ComboBox SelectedIndex meaning no item is selected.
    ''' </summary>
    Private Const DEFAULTSELECTEDINDEX As Short = -1
#End Region

#Region "MEMBER VARIABLE DECLARATION"
    'Domain settings object. This object stores the selected domain information and returned to the frmDomainsNew to display.
    Private m_DomainSelectionObject As DomainSelectionInfo
    'This property is used to set the dialog behavior mode (Add/Edit).
    Private m_IsEditMode As Boolean

    Dim m_isAlreadyActivated As Boolean

    Dim m_AlreadyConnectedDomainNames() As String

    Dim m_ParentForm As SharedDefinitions.SettingsCategory

    Dim m_AlreadyConnectedDCs As List(Of String)
    ' One icon serves every opening, so its native handle is made only once.
    Private Shared m_DomainsIcon As System.Drawing.Icon
#End Region

#Region "CONSTRUCTOR DECLARATION"
    ''' <summary>
    ''' parentform decides which duplicate check runs on add and whether the tracking options are
    ''' disabled.
    ''' </summary>
    Friend Sub New(ByVal parentform As SharedDefinitions.SettingsCategory)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_ParentForm = parentform
    End Sub

#End Region

#Region "Public Properties Implementation"

    ''' <summary>
    ''' These are DC host names. In alert settings, adding a DC already in this list is refused,
    ''' ignoring case.
    ''' </summary>
    Public WriteOnly Property AlreadyConnectedDCs() As List(Of String) Implements SharedDefinitions.IDomainControllerTracker.AlreadyConnectedDCs
        Set(ByVal value As List(Of String))
            m_AlreadyConnectedDCs = value
        End Set
    End Property

    ''' <summary>
    ''' These are the domain names already added. In domain settings, adding one of them again is
    ''' refused, ignoring case.
    ''' </summary>
    Public Property AlreadyConnectedDomains() As String()
        Get
            Return m_AlreadyConnectedDomainNames
        End Get
        Set(ByVal Value As String())
            m_AlreadyConnectedDomainNames = Value
        End Set
    End Property

    ''' <summary>
    ''' This must be set before the dialog is shown. Edit mode reads it on first activation, and OK
    ''' and Tracking Scope write into it.
    ''' </summary>
    Public WriteOnly Property DomainSelectionObject() As DomainSelectionInfo
        Set(ByVal Value As DomainSelectionInfo)
            m_DomainSelectionObject = Value
        End Set
    End Property

    Public Property IsEditMode() As Boolean
        Get
            Return m_IsEditMode
        End Get
        Set(ByVal value As Boolean)
            m_IsEditMode = value
        End Set
    End Property

#End Region

#Region "Form Init Operations"

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : frmDCSelection_Activated
    ''' DESCRIPTION  : This event sets the DC name option and disables the connection
    '''                options when the form is first activated in edit mode.
    ''' PARAMETERS   : sender As Object, e As EventArgs
    ''' RETURNS      : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub frmDCSelection_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' Activated fires every time the window regains focus. This flag makes the edit-mode setup
        ' run only on the first activation, so later refocusing does not overwrite what the user
        ' changed.
        If m_isAlreadyActivated Then
            Exit Sub
        End If
        m_isAlreadyActivated = True
        Me.Refresh()
        ' Setting Checked raises optBindOption_CheckedChanged, which in edit mode reloads the
        ' stored domain, DC, credentials and options into the controls. If the option is already
        ' checked from Load, no event fires, because those values were filled in during Load.
        If m_IsEditMode Then
            If m_DomainSelectionObject.DCNameInputOption = DomainControllerNameInputOptionEnum.DCNameInputOptionSelectedDC Then
                optBindOption2.Checked = True
            Else
                optBindOption1.Checked = True
            End If
            ValidateRadioButtonOptionAndSetEnableProperty()
            ' Disable the Connection options in edit mode.
            EnableConnectionOptions(False)
        End If
    End Sub

    Private Sub frmDCSelection_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        If m_DomainsIcon Is Nothing Then
            Dim ExitBmp As Bitmap = CType(ADChangeTracker.mdiADCTracker.ImageList16x16.Images.Item("domains"), Bitmap)
            m_DomainsIcon = System.Drawing.Icon.FromHandle(ExitBmp.GetHicon)
        End If
        Me.Icon = m_DomainsIcon


        'Assign Tooltip text
        lblDescription.Text = TOOLTEXT

        'Assigning the form text based on the operation (Add/Edit)
        If m_IsEditMode Then
            Me.Text = "Edit domain"
        Else
            Me.Text = "Add domain"
        End If

        'Clear Domain and Domain Controller combobox
        cboDomain.Items.Clear()
        cboDomainController.Items.Clear()
        cboDomainController.Enabled = False

        ' The default user is the current logon in DOMAIN\USER form, which matches the format
        ' ValidateUserFormat requires.
        txtUserName.Text = Environ("USERDOMAIN") & "\" & Environ("USERNAME")

        'Initial form setting for Basic option display
        optBindOption1.Checked = True
        ' Connect As starts unchecked, so the credential fields start disabled.
        EnableAlternateCredentialsOption(chkConnectAs.CheckState = CheckState.Checked)
        ' m_ParentForm is set in the constructor, so this can run during Load.
        DisableTrackingScopeForAlertSettings()
    End Sub

    Private Sub EnableAlternateCredentialsOption(ByVal boolEnable As Boolean)
        txtUserName.Enabled = boolEnable
        txtPassword.Enabled = boolEnable

        'Set Alternate credentials text box background color
        txtUserName.BackColor = ColorTranslator.FromOle(IIf(txtUserName.Enabled = True, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control)))
        txtPassword.BackColor = ColorTranslator.FromOle(IIf(txtPassword.Enabled = True, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control)))

    End Sub
#End Region

#Region "Populate the Combo Boxes for Domain and DC Names"

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : SetDomainListInCombo
    ''' DESCRIPTION  : This method is used to add the domain names in combo box.
    ''' PARAMETERS   : Nil
    ''' RETURNS      : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub SetDomainListInCombo()
        Dim oDomainInfo As KeyValuePair(Of String, String())
        Dim oDomainDetailList As Dictionary(Of String, String())

        Try

            cboDomain.Items.Clear()

            oDomainDetailList = mdiADCTracker.DomainDetails

            'Add an entry to select the domain if any domains ared loaded; otherwise add an entry 'no domains' in domain combo box.
            If oDomainDetailList IsNot Nothing AndAlso oDomainDetailList.Count > 0 Then
                ' Index 0 is always a placeholder, so real domains start at index 1. The
                ' SelectedIndex > 0 tests elsewhere depend on this.
                cboDomain.Items.Add(SELECT_DOMAIN)
            Else
                cboDomain.Items.Add(NO_DOMAIN)
            End If

            ' If DomainDetails is Nothing, this loop throws. The placeholder is already added, so
            ' the Catch leaves a one-entry list showing NO_DOMAIN.
            For Each oDomainInfo In oDomainDetailList
                'Add name of the domain to combobox 
                cboDomain.Items.Add(oDomainInfo.Key)
            Next
        Catch ex As Exception
            'Ignore all errors
        Finally
            If cboDomain.Items.Count <> 0 Then
                ' Selecting index 0 raises cboDomain_SelectedIndexChanged, which clears and
                ' disables the DC list until a real domain is chosen.
                cboDomain.SelectedIndex = 0
            End If
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : SetDCListForSelectedDomain
    ''' DESCRIPTION  : This method is used to add the domain controller names for 
    '''                the passing domain name.
    ''' PARAMETERS   : ByVal DomainName as String
    ''' RETURNS      : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub SetDCListForSelectedDomain(ByVal DomainName As String)

        Dim DCArray() As String

        Dim Index As Integer
        Dim DCListFound As Boolean
        Dim oDomainDetailList As Dictionary(Of String, String())

        Try
            cboDomainController.Items.Clear()
            oDomainDetailList = mdiADCTracker.DomainDetails
            ' The dictionary indexer throws for a domain that is not a key. Because the list was
            ' just cleared, it then stays empty and the Finally block disables it.
            DCArray = oDomainDetailList(DomainName)


            'Add an entry to select the domain controller if any domain controllers are available; otherwise,
            'add an entry 'no dc' in domain combo.
            If Not DCArray Is Nothing AndAlso DCArray.Length > 0 Then
                cboDomainController.Items.Add(SELECT_DC)
                DCListFound = True

            Else
                cboDomainController.Items.Add(NO_DC)
                DCListFound = False
            End If

            ' Every DC found is listed, also a domain's only DC.
            For Each DCName As String In DCArray
                cboDomainController.Items.Add(DCName)
            Next
        Catch ex As Exception
            'Ignore all errors
        Finally
            If cboDomainController.Items.Count <> 0 Then
                cboDomainController.SelectedIndex = 0
            End If
            'Set enable property of the domain controller dropdown component
            cboDomainController.Enabled = (cboDomainController.Items.Count <> 0) And (DCListFound = True)
            cboDomainController.BackColor = CType(IIf(cboDomainController.Enabled = True, SystemColors.Window, SystemColors.Control), Drawing.Color)
        End Try

    End Sub

#End Region

#Region "Option Button Click Events"
    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : optBindOption_CheckedChanged
    ''' DESCRIPTION  : This is an event handler for chosse domain/dc option.
    ''' PARAMETERS   : sender As System.Object, e As System.EventArgs
    ''' RETURNS      : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub optBindOption_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optBindOption1.CheckedChanged, optBindOption2.CheckedChanged
        Dim CurrentIndex As Short
        Dim enableSpecifyDCControls As Boolean
        Dim enableSelectDCControls As Boolean
        ' Both radio buttons share this handler, and a switch raises CheckedChanged on the button
        ' being cleared as well as the one being set. Only the newly checked button passes this
        ' test, so the work runs once per switch. Checked is read through late binding on the
        ' sender.
        If eventSender.Checked Then
            CurrentIndex = eventSender.TabIndex

            'Setting the control's enable property based on radio button option selection
            On Error Resume Next
            ' Only optBindOption1 has TabIndex 17 (set in the designer), so this test is what
            ' tells the Specify option from the Select option. Changing that TabIndex in the
            ' designer reverses the enabling below unless this value changes with it.
            If CurrentIndex = 17 Then
                enableSpecifyDCControls = True
                enableSelectDCControls = False
            Else
                enableSpecifyDCControls = False
                enableSelectDCControls = True
            End If

            txtSpecifiedDCName.Enabled = enableSpecifyDCControls
            lblSpecifyDCName.Enabled = enableSpecifyDCControls

            lblSelectDCName.Enabled = enableSelectDCControls
            lblSelectDomainName.Enabled = enableSelectDCControls
            lblNetBiosNote.Enabled = enableSelectDCControls
            cboDomain.Enabled = enableSelectDCControls

            'Populate domain list in drop down if not populated already
            If optBindOption2.Checked Then
                ' The domain list is collected only while DomainDetails is missing or empty. After
                ' that the cached result is reused until Refresh is pressed.
                If mdiADCTracker.DomainDetails Is Nothing OrElse mdiADCTracker.DomainDetails.Count() <= 0 Then
                    Dim objProgress As ProgressClass
                    objProgress = New ProgressClass
                    objProgress.CollectDomainList(Me, mdiADCTracker.DomainDetails)
                    objProgress = Nothing
                End If

                SetDomainListInCombo()
            End If


            ' SetDomainListInCombo has just reset the selection to the placeholder, so in edit
            ' mode the stored domain and DC are selected again here.
            If m_IsEditMode Then
                SelectDomainAndDomainControllerInCombo()
            End If


            Dim boolEnableDCList As Boolean
            ' The DC list is enabled only when a real domain (index above 0) is selected and its
            ' list holds more than the NO_DC entry.
            If Not cboDomain.SelectedIndex = DEFAULTSELECTEDINDEX Then
                If cboDomain.SelectedIndex > 0 Then
                    If cboDomainController.Items.Count <> 0 Then
                        If cboDomainController.Text <> NO_DC Then
                            boolEnableDCList = True
                        End If
                    End If
                End If
            End If

            cboDomainController.Enabled = enableSelectDCControls And boolEnableDCList
            cmdRefreshDomains.Enabled = enableSelectDCControls
                
            'Set the black and white color for both specify DC name and choose DC name',DC options
            txtSpecifiedDCName.BackColor = CType(IIf(txtSpecifiedDCName.Enabled = True, SystemColors.Window, SystemColors.Control), Drawing.Color)
            cboDomain.BackColor = CType(IIf(cboDomain.Enabled = True, SystemColors.Window, SystemColors.Control), Drawing.Color)
            cboDomainController.BackColor = CType(IIf(cboDomainController.Enabled = True, SystemColors.Window, SystemColors.Control), Drawing.Color)

            ' Focus is moved only after the first activation, so the CheckedChanged raised from
            ' Load does not try to focus controls before the form is shown.
            If m_isAlreadyActivated Then
                If CurrentIndex = 17 Then
                    If txtSpecifiedDCName.Enabled = True Then
                        txtSpecifiedDCName.Focus()
                    End If
                Else
                    If cboDomainController.Enabled = True Then
                        cboDomainController.Focus()
                    ElseIf cboDomain.Enabled = True Then
                        cboDomain.Focus()
                    End If
                End If
            End If

            ValidateRadioButtonOptionAndSetEnableProperty()

        End If
    End Sub

#End Region

#Region "Checkbox Connect As Click Events"

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : chkConnectAs_CheckStateChanged
    ''' DESCRIPTION  : This method is used to change the enable/disable property of
    '''                user name and password.
    ''' PARAMETERS   : Nil
    ''' RETURNS      : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub chkConnectAs_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventargs As System.EventArgs) Handles chkConnectAs.CheckStateChanged
        EnableAlternateCredentialsOption(chkConnectAs.CheckState = CheckState.Checked)
    End Sub
#End Region

#Region "Enable/Disable Button enable property"

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : ValidateRadioButtonOptionAndSetEnableProperty
    ''' DESCRIPTION  : This method is used to set the enable property for the ok button
    '''                based on the selected DC name option.
    ''' PARAMETERS   : Nil
    ''' RETURNS      : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub ValidateRadioButtonOptionAndSetEnableProperty()

        Dim CommandButtonEnable As Boolean

        ' The Specify option always enables OK. An empty DC name is rejected later, in
        ' ValidateOverriderPageOperations.
        If optBindOption1.Checked Then 'Specify Domain controller option
            CommandButtonEnable = True
        Else 'Select Domain controller option
            If Not cboDomain.Items.Count = 0 And Not cboDomainController.Items.Count = 0 Then
                ' Both selections must be above index 0, because index 0 in each list is a
                ' placeholder.
                If cboDomain.SelectedIndex > 0 AndAlso cboDomainController.SelectedIndex > 0 Then
                    CommandButtonEnable = True
                End If
            End If
        End If

        cmdOK.Enabled = CommandButtonEnable

    End Sub

#End Region

#Region "OK and Cancel Button Click Events"
    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE	: cmdOK_Click
    ''' DESCRIPTION	: This is an event handler for ok button click event.
    ''' PARAMETERS	: sender As System.Object, e As System.EventArgs
    ''' RETURNS	    : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If Not ValidateGivenDomainInfo() Then
            Exit Sub
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE	: cmdCancel_Click
    ''' DESCRIPTION	: This is an event handler for cancel button click event.
    ''' PARAMETERS	: sender As System.Object, e As System.EventArgs
    ''' RETURNS	    : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' cmdCancel is also the form's CancelButton with DialogResult Cancel, so Escape closes the
        ' dialog the same way.
        Me.DialogResult = DialogResult.Cancel
    End Sub

#End Region

#Region "Button Click Events"

    ''' ----------------------------------------------------------------------------------------------------
    ''' PROCEDURE    : cmdRefreshDomains_Click
    ''' DESCRIPTION  : This is an event handler for the refresh button. It collects the
    '''                domain list again and displays it in the domain combo box.
    ''' PARAMETERS   : sender As Object, e As EventArgs
    ''' RETURNS      : Nil
    ''' ----------------------------------------------------------------------------------------------------
    Private Sub cmdRefreshDomains_Click(ByVal eventSender As System.Object, ByVal eventargs As System.EventArgs) Handles cmdRefreshDomains.Click
        ' Refresh always collects the domain list again, unlike the lazy load in
        ' optBindOption_CheckedChanged, and resets the selection to the placeholder.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim objProgress As ProgressClass
        objProgress = New ProgressClass()
        objProgress.CollectDomainList(Me, mdiADCTracker.DomainDetails)
        SetDomainListInCombo()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE	: cboDomain_SelectedIndexChanged
    ''' DESCRIPTION	: This is an event handler for domain name combo box selection change
    ''' PARAMETERS	: sender As System.Object, e As System.EventArgs
    ''' RETURNS	    : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub cboDomain_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDomain.SelectedIndexChanged
        Dim DomainChanged As Boolean

        Dim objDomainSelectionObject As DomainSelectionInfo
        objDomainSelectionObject = New DomainSelectionInfo

        'Load Domain controllers for the selected domain and display it
        If cboDomain.Items.Count > 0 AndAlso cboDomain.SelectedIndex <> DEFAULTSELECTEDINDEX Then
            'Load Domain controllers only if the domain has changed.
            If cboDomain.Tag <> cboDomain.Text Then
                cboDomain.Tag = cboDomain.Text
                DomainChanged = True
            End If

            If cboDomain.SelectedIndex > 0 Then
                If DomainChanged Then
                    system.windows.Forms.Cursor.Current = system.windows.Forms.Cursors.WaitCursor
                    objDomainSelectionObject.DomainName = cboDomain.Text
                    SetDCListForSelectedDomain(cboDomain.Text)
                    system.windows.Forms.Cursor.Current = system.windows.Forms.Cursors.Default
                End If

            Else
                cboDomainController.Items.Clear()
                cboDomainController.Enabled = False
                cboDomainController.BackColor = SystemColors.Control
            End If

        End If
        ' The OK state is updated after every domain change, including changes made from code.
        ValidateRadioButtonOptionAndSetEnableProperty()
    End Sub
#End Region

#Region "Text Box Enter event handlers."
    Private Sub txtPassword_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassword.Enter
        ' All text is selected on entry so typing replaces the old value.
        txtPassword.SelectionStart = 0
        txtPassword.SelectionLength = txtPassword.Text.Length
    End Sub

    Private Sub txtUserName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtUserName.Enter
        txtUserName.SelectionStart = 0
        txtUserName.SelectionLength = txtUserName.Text.Length
    End Sub

#End Region

#Region "Validate Domain Selection Information"
    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : ValidateGivenDomainInfo
    ''' DESCRIPTION  : This method validates the given domain information, stores it
    '''                in the domain selection object and resolves credential
    '''                conflicts.
    ''' PARAMETERS   : Nil
    ''' RETURNS      : TRUE|FALSE
    ''' -----------------------------------------------------------------------------
    Private Function ValidateGivenDomainInfo() As Boolean
        Dim strAuthInfo As String
        Dim strCredentialType As String
        Dim strDCName As String
        Dim strDomainName As String
        Dim blnFlag As Boolean

        strDCName = String.Empty
        strCredentialType = String.Empty
        strDomainName = String.Empty
        strAuthInfo = String.Empty
        blnFlag = False

        Try
            ' The user name format and the DC name are checked first, before any field of the
            ' selection object is written.
            If Not ValidateOverriderPageOperations() Then
                Return False
            End If

            If optBindOption1.Checked Then 'Specify DC option
                strDCName = Trim(txtSpecifiedDCName.Text)
                strDomainName = String.Empty
                m_DomainSelectionObject.DCNameInputOption = DomainControllerNameInputOptionEnum.DCNameInputOptionSpecifiedDC
            ElseIf optBindOption2.Checked Then 'Select DC option
                strDomainName = cboDomain.Text
                strDCName = cboDomainController.Text
                m_DomainSelectionObject.DCNameInputOption = DomainControllerNameInputOptionEnum.DCNameInputOptionSelectedDC
            End If
            'If Connect as checkbox is checked then set the Username and password
            'otherwise clean the base domain object Username and password
            If chkConnectAs.CheckState = CheckState.Checked Then
                m_DomainSelectionObject.UserName = Trim(txtUserName.Text)
                ' The password is kept as typed, with any leading and trailing spaces.
                strAuthInfo = txtPassword.Text
                'Setting Alternate credentials option is used flag
                m_DomainSelectionObject.IsAlternateCredentialsUsed = True
            Else
                m_DomainSelectionObject.UserName = ""
                strAuthInfo = ""
                m_DomainSelectionObject.IsAlternateCredentialsUsed = False
            End If

            m_DomainSelectionObject.AuthInfo = strAuthInfo
            'Assign the variable data into the base object
            m_DomainSelectionObject.DomainName = strDomainName
            m_DomainSelectionObject.DCName = strDCName

            'Event log selected option(Security and System event logs)
            m_DomainSelectionObject.CollectEventLog = EventViewerCheckBox.Checked

            'GPO collection option
            m_DomainSelectionObject.IncludeGPOAuditing = IncludeGpoCheckBox.Checked

            Dim oProgress As ProgressClass

            oProgress = New ProgressClass()
            Dim strInfoMsg = ""
            ' The result is read from IsDomainSelectionValid. If validation fails and the message
            ' is empty, the dialog stays open without showing any message.
            oProgress.ValidateDomain(Me, m_DomainSelectionObject, strInfoMsg)
            oProgress = Nothing
            If Not m_DomainSelectionObject.IsDomainSelectionValid Then
                If Not String.IsNullOrEmpty(strInfoMsg) Then
                    MessageBox.Show(strInfoMsg, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If

            ' Already selected/added domain should not be selected/added again. The check comes
            ' after the validation, which reads the domain name from the DC for both options.
            If Not m_IsEditMode Then
                Select Case m_ParentForm
                    Case SharedDefinitions.SettingsCategory.DomainSettings
                        If Not m_AlreadyConnectedDomainNames Is Nothing Then
                            For Each strDomainNameitem As String In m_AlreadyConnectedDomainNames
                                ' Domain names are compared ignoring case under the invariant
                                ' culture, so "CORP" and "corp" count as the same domain.
                                If String.Compare(strDomainNameitem, m_DomainSelectionObject.DomainName, True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                                    MessageBox.Show("The specified domain already available in Connection Manager.", "Add Domain", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return False
                                End If
                            Next
                        End If

                    ' Alert settings check the DC host name instead of the domain. Other
                    ' categories get no duplicate check.
                    Case SharedDefinitions.SettingsCategory.AlertSettings
                        ' Here, unlike in the add domain screen, a DC already added is refused.
                        If m_AlreadyConnectedDCs IsNot Nothing AndAlso m_AlreadyConnectedDCs.Count() > 0 Then
                            Dim dcname As String = m_AlreadyConnectedDCs.FirstOrDefault(Function(HostName) String.Equals(HostName, m_DomainSelectionObject.DCName, StringComparison.InvariantCultureIgnoreCase))
                            If Not String.IsNullOrEmpty(dcname) Then
                                MessageBox.Show("The specified domain controller already available.", "Add Domain", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return False
                            End If
                        End If
                End Select

            End If

            ' blnFlag is always False at this point, so credential conflicts are checked on every
            ' successful validation.
            If Not blnFlag Then
                blnFlag = ResolveCredentialConflicts()
            End If

            ' The DC and user pair is recorded only after conflicts are settled, so a Keep or
            ' Cancel choice leaves the record unchanged.
            If blnFlag Then
                CommonFunctions.UpdateAuthenticatedDCs(m_DomainSelectionObject.DCName, m_DomainSelectionObject.UserName)
            End If

            Return blnFlag

        Catch ex As Exception
            Utilities.WriteToLog("frmDCSelection", "ValidateGivenDomainInfo", ex.Message, 0, "")
        End Try
    End Function

    Private Function ResolveCredentialConflicts() As Boolean
        Dim objCredOverrider As CredentialsOverriderDialog = Nothing
        Dim objDomainSettingsOverridersBroker As SharedDefinitions.ICredentialProvider = New UniqueCredentialsVerifier(m_ParentForm, m_DomainSelectionObject.DCName, m_DomainSelectionObject.UserName)
        With objDomainSettingsOverridersBroker
            ' A conflict exists only when credentials differ from those already recorded for this
            ' DC. Otherwise True is returned at once.
            If .IsDifferentCredentialsProvided() Then
                Dim OverrideText As String = "Override"
                Dim KeepText As String = "Keep old"
                Dim CancelText As String = "Cancel"

                'To show CredentialsOverriderDialog,provide the alert message and title.
                objCredOverrider = New CredentialsOverriderDialog(.GetOverrideAlertMessage(OverrideText, KeepText), "Credential Overrider Dialog")

                'Set the button names in credoverriderconfirmation dialog.
                objCredOverrider.SetButtonTexts(OverrideText, KeepText, CancelText)
                objCredOverrider.ShowDialog()

                'Based on the CredentialOverrider's Confirmation window's button click,determine the appropriate return value

                Select Case objCredOverrider.CredentialOverriderConfirmationDialogResult
                    Case Pelvera.ADChangeTracker.Common.Dialogs.CredentialsOverriderType.Override
                        'Override the settings to all applications.
                        Return .OverrideAffectedCredentials(m_DomainSelectionObject.AuthInfo, m_DomainSelectionObject.DCNameInputOption)
                    ' Keep loads the existing credentials into the form and returns False. The
                    ' dialog stays open showing them, and the user must press OK again.
                    Case Pelvera.ADChangeTracker.Common.Dialogs.CredentialsOverriderType.KeepOld
                        'Continue to use old domain information and don't save new information
                        Dim strOldUserName As String = String.Empty
                        Dim strOldPassword As String = String.Empty
                        Dim isvalid As Boolean
                        isvalid = .ReturnExistingCredentials(strOldUserName, strOldPassword)
                        ' If the existing credentials cannot be read, the function ends returning
                        ' False without changing the fields.
                        If isvalid = False Then Exit Function
                        If Not String.IsNullOrEmpty(strOldUserName) Then
                            ' Setting Checked raises CheckStateChanged, which enables the user
                            ' name and password boxes before they are filled.
                            chkConnectAs.Checked = True
                            txtUserName.Text = strOldUserName
                            txtPassword.Text = strOldPassword
                        Else
                            chkConnectAs.Checked = False
                        End If
                        Return False
                    Case Pelvera.ADChangeTracker.Common.Dialogs.CredentialsOverriderType.Cancel
                        Return False
                    Case Else
                        Return False
                End Select
            End If
            Return True
        End With
    End Function

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : ValidateOverriderPageOperations
    ''' DESCRIPTION  : This method is used to validate the specified domain 
    '''                information and if the domain info is valid this method 
    '''                returns TRUE otherwise return FALSE.
    ''' PARAMETERS   : Nil
    ''' RETURNS      : TRUE|FALSE
    ''' -----------------------------------------------------------------------------
    Private Function ValidateOverriderPageOperations() As Boolean
        ' Any error in these checks is skipped, and the function can still reach the True at the
        ' end.
        On Error Resume Next

        'Restricted username & password format.
        If chkConnectAs.CheckState = CheckState.Checked Then
            If Not ValidateUserFormat(txtUserName.Text) Then

                ShowToolTip("Enter a valid user name in Domain\User format.", txtUserName, "ADChangeTracker", System.Windows.Forms.ToolTipIcon.Warning)
                ShowToolTip("Enter a valid user name in Domain\User format.", txtUserName, "ADChangeTracker", System.Windows.Forms.ToolTipIcon.Warning)
                If txtUserName.Enabled Then
                    txtUserName.Focus()
                End If
                Return False
            End If

        End If

        'Validate DC name for Specify DC option.
        If optBindOption1.Checked Then
            'Domain controller name may contain alphabets, numbers and dots. There may not be any smileys in dc names.
            If Len(Trim(txtSpecifiedDCName.Text)) = 0 Then
                ShowToolTip("Enter a domain controller name.", txtSpecifiedDCName, "ADChangeTracker", System.Windows.Forms.ToolTipIcon.Warning)
                ShowToolTip("Enter a domain controller name.", txtSpecifiedDCName, "ADChangeTracker", System.Windows.Forms.ToolTipIcon.Warning)
                If txtSpecifiedDCName.Enabled Then
                    txtSpecifiedDCName.Focus()
                End If
                Return False
            End If
        ElseIf optBindOption2.Checked Then
            'Domain Name vlaidation will be done while loading the domain list. Hence no need to validate the domain name here
        End If
        Return True

    End Function

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : ValidateUserFormat
    ''' DESCRIPTION  : This method is used to validate the user name [whether contains
    '''                backslash(\) or not. If yes, return true otherwise return
    '''                false.
    ''' PARAMETERS   : ByVal username as String
    ''' RETURNS      : TRUE|FALSE
    ''' -----------------------------------------------------------------------------
    Private Function ValidateUserFormat(ByVal username As String) As Boolean
        Dim flag As Boolean = False
        Dim BackSlashIndex As Short

        ' Trimming comes first, so surrounding spaces do not affect the position checks. An empty
        ' or all-blank name fails at once.
        username = Trim(username)
        If (Len(username) = 0) Then
            Return flag
        End If

        BackSlashIndex = InStr(username, "\")


        If BackSlashIndex = 0 Or BackSlashIndex = 1 Or BackSlashIndex = Len(username) Then
            Return flag
        End If

        'The username having at least one "\"(backslash) character.
        'If it contains more than one backslash character means, send the
        'message "Enter a valid user name or Enter avalid domain\user name".
        If InStr(BackSlashIndex + 1, username, "\") > 0 Then
            Return flag
        Else
            Return True
        End If
    End Function

#End Region

#Region "Show tooltip messages function"
    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : ShowToolTip
    ''' DESCRIPTION  : This method is used to show the tooltip messages in the form.
    ''' PARAMETERS   : ByVal ErrorMesg as String, ByRef ctrl as UI.IWin32Window, Optional
    '''                ByVal Titletext as String = "", Optional ByRef icon as
    '''                ToolTipIcon = ToolTipIcon.None)
    ''' RETURNS      : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub ShowToolTip(ByVal ErrorMesg As String, ByRef ctrl As System.Windows.Forms.IWin32Window, Optional ByVal Titletext As String = "", Optional ByRef icon As ToolTipIcon = ToolTipIcon.None)
        ' ToolTip1 is shared, so the title and icon set here stay in effect for any later Show
        ' call on it.
        With ToolTip1
            .ToolTipTitle = Titletext
            .ToolTipIcon = icon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = Color.AliceBlue
            .Show(ErrorMesg, ctrl)
        End With
    End Sub
#End Region


#Region "Select domain and Domain controller in combobox in edit mode"
    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : SelectDomainAndDomainControllerInCombo
    ''' DESCRIPTION  : This method selects the specified domain name and domain
    '''                controller name in edit mode. 
    ''' PARAMETERS   : Nil
    ''' RETURNS      : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub SelectDomainAndDomainControllerInCombo()
        ' Errors are skipped statement by statement. If DomainSelectionObject was never set,
        ' nothing is filled in and no error is raised.
        On Error Resume Next
        If m_DomainSelectionObject.DCNameInputOption = DomainControllerNameInputOptionEnum.DCNameInputOptionSelectedDC Then 'Choose DC option
            'Select the domain name in combo box
            If SelectItemInCombo(cboDomain, m_DomainSelectionObject.DomainName) Then
                'If the string in the dc combo box is SELECT DC then nothing is selected
                SelectItemInCombo(cboDomainController, m_DomainSelectionObject.DCName)
            End If
        Else
            txtSpecifiedDCName.Text = m_DomainSelectionObject.DCName
        End If

        If m_DomainSelectionObject.IsAlternateCredentialsUsed Then
            chkConnectAs.CheckState = CheckState.Checked
            txtUserName.Text = m_DomainSelectionObject.UserName
            txtPassword.Text = m_DomainSelectionObject.AuthInfo
            ' Setting CheckState raises CheckStateChanged only when the state actually changes.
            ' The direct call enables the credential fields even when the box was already checked.
            chkConnectAs_CheckStateChanged(chkConnectAs, New EventArgs())
        End If
        EventViewerCheckBox.Checked = m_DomainSelectionObject.CollectEventLog
        IncludeGpoCheckBox.Checked = m_DomainSelectionObject.IncludeGPOAuditing
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : SelectItemInCombo
    ''' DESCRIPTION  : This method selects the given item name in the given combo.
    ''' PARAMETERS   : ByRef cboCombo As System.Windows.Forms.ComboBox, ByVal strName 
    '''                As String
    ''' RETURNS      : Boolean
    ''' -----------------------------------------------------------------------------
    Private Function SelectItemInCombo(ByRef cboCombo As System.Windows.Forms.ComboBox, ByVal strName As String) As Boolean
        Dim CurrentIndex As Short
        Try
            If Not cboCombo Is Nothing Then
                SelectItemInCombo = False
                ' The search is case-insensitive and the first match wins. Returning without a
                ' match gives False.
                For CurrentIndex = 0 To cboCombo.Items.Count - 1
                    If String.Compare(strName, CStr(cboCombo.Items(CurrentIndex)), True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                        cboCombo.SelectedIndex = CurrentIndex
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
            Utilities.WriteToLog("frmDCSelection", "SelectItemInCombo", ex.Message, 0, "")
            Return False
        End Try
    End Function
#End Region


#Region "Methods to handle the selected index change event of the combos"

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : cboDomainController_SelectedIndexChanged
    ''' DESCRIPTION  : This is an event handler for DC combobox selectedindex changed
    ''' PARAMETERS   : sender As System.Object, e As System.EventArgs
    ''' RETURNS      : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub cboDomainController_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDomainController.SelectedIndexChanged
        'If the string in the dc combo box is SELECT DC then nothing is selected
        ValidateRadioButtonOptionAndSetEnableProperty()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : ChangeScopeButton_Click
    ''' DESCRIPTION  : This is an event handler for the tracking scope button click
    '''                event.
    ''' PARAMETERS   : sender As Object, e As EventArgs
    ''' RETURNS      : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub ChangeScopeButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChangeScopeButton.Click
        Dim frmADAuditingScope As frmAuditingScopeDialog
        ' The tracking scope runs the full OK validation first, including the credential conflict
        ' prompt. The scope dialog then receives the same selection object.
        If Not ValidateGivenDomainInfo() Then
            Exit Sub
        End If

        frmADAuditingScope = New frmAuditingScopeDialog()

        frmADAuditingScope.DomainSelectionObject = m_DomainSelectionObject
        frmADAuditingScope.ShowDialog()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Methods Name: IncludeGpoCheckBox_CheckedChanged
    ''' Description: The procedure validates the availability of the required GPMC COM 
    '''              interface and show message to install Group Policy Management Console
    '''              on the system that connected to the Tracker 
    ''' Arguments: Eventsender as object,e as Eventargs
    ''' Returns: Nothing
    ''' -----------------------------------------------------------------------------
    Private Sub IncludeGpoCheckBox_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles IncludeGpoCheckBox.CheckedChanged
        ' Creating an instance of GPMGMTLib.GPM by its ProgID fails when the GPMC components are
        ' not registered on this machine. The checkbox stays checked after the warning.
        If IncludeGpoCheckBox.Checked Then
            Dim obj As GPMGMTLib.GPM
            Try
                'To find out whether the GPMC components were installed in the system
                obj = CreateObject("GPMgmt.GPM")
                obj = Nothing
            Catch ex As Exception
                'Prompt the user to install Group Policy Management Console
                MessageBox.Show("In order to track GPO changes GPMC to be installed in computer ( " & Environment.MachineName & ") running ADChangeTracker.", "GPO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If
    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' PROCEDURE    : EnableConnectionOptions
    ''' DESCRIPTION  : This method used to enable/Disable Basic/Advanced Option.
    ''' PARAMETERS   : booleanvalue
    ''' RETURNS      : Nil
    ''' -----------------------------------------------------------------------------
    Private Sub EnableConnectionOptions(ByVal boolValue As Boolean)
        ' Credentials, the tracking options and OK are not touched, so they stay editable when
        ' this is called with False.
        cboDomain.Enabled = boolValue
        cboDomainController.Enabled = boolValue
        txtSpecifiedDCName.Enabled = boolValue
        lblSpecifyDCName.Enabled = boolValue
        cmdRefreshDomains.Enabled = boolValue
        optBindOption1.Enabled = boolValue
        optBindOption2.Enabled = boolValue
        lblSelectDCName.Enabled = boolValue
        lblSelectDomainName.Enabled = boolValue
        lblNetBiosNote.Enabled = boolValue
    End Sub

    Private Sub AuditLinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles AuditLinkLabel.LinkClicked
        'Ticket#5630- GPO changes document link change.
        Process.Start("hh.exe", Product.ProgramFilePath("ADChangeTracker.chm") & "::/getting-started/configure-ad-auditing.htm")
    End Sub

    Private Sub DisableTrackingScopeForAlertSettings()
        ' In alert settings only the connection matters, so the event log, GPO and scope options
        ' are disabled.
        If m_ParentForm = SharedDefinitions.SettingsCategory.AlertSettings Then 'In AlertSetting screen tracking scope not required.
            EventLogsGroupBox.Enabled = False
            IncludeGpoCheckBox.Enabled = False
            ChangeScopeButton.Enabled = False
        End If
    End Sub
End Class
