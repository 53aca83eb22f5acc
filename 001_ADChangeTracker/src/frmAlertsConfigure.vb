' A modal dialog for adding, editing or viewing the e-mail alert settings of one event ID entry.
' The caller passes a mode, a title and an EventInfoForAlerts to the constructor, and may assign
' MissionSettings and _existingEventIds before showing the dialog. Load builds the caption,
' attaches numeric filters, locks controls for the mode, fills them from EventInfo and builds
' autocomplete lists. On OK, the fields are validated: required fields, numeric IDs and threshold,
' e-mail format, and duplicates in Add mode. The values are then written back into EventInfo and
' IsSaved becomes True. Validating events and the send-mail check box keep error icons and
' editability in step with whether mail alerts are on.
Imports Pelvera.ADChangeTracker.Common.Channel
Imports Common = Pelvera.ADChangeTracker.Common
Imports ADChangeTracker.Configuration.SharedDefinitions

Public Class frmAlertsConfigure

#Region " Variables"
    ''' <summary>
    ''' Passed as the first argument to Common.Utilities.WriteToLog in each Catch here, so logged
    ''' errors are tagged with this form.
    ''' </summary>
    Private Const MODULE_NAME As String = "Pelvera.ADChangeTracker.frmAlertsConfigure"

    ''' <summary>
    ''' Set once in the constructor. It decides the caption, which controls are locked, whether OK
    ''' validates and writes, and whether duplicate IDs are checked.
    ''' </summary>
    Private formMode As ObjectAction

    Private FormTitle As String

    ''' <summary>
    ''' Backing field for EventInfo; the same object is shown on load and overwritten by
    ''' FillEventInfo.
    ''' </summary>
    Private _EventIDInformation As EventInfoForAlerts

    ''' <summary>
    ''' Event IDs already configured, assigned by the caller before showing. In Add mode
    ''' CheckValidation rejects or strips these and the event ID suggestions leave them out; Nothing
    ''' or an empty list turns off both.
    ''' </summary>
    Friend _existingEventIds As List(Of String)

    ''' <summary>
    ''' Exposed as IsSaved. FillEventInfo sets it True on success. DisableEventIDFieldEdition also
    ''' sets it True when it fills controls from an entry whose EmailAlertConfigured is "Yes" or
    ''' "No", so in Edit and ShowProperties mode it can be True before OK is pressed.
    ''' </summary>
    Private AreEventDetailsModified As Boolean

    ''' <summary>
    ''' Gate for SetSourceForAutoCompletion; only the MissionSettings setter assigns it.
    ''' </summary>
    Private IsListenerSettingsSet As Boolean

    Private ListenerSettings As List(Of ListenerMissionSettings)

    ''' <summary>
    ''' Texts shown through InputErrorProvider. SetErrorMessage picks the required-field texts by
    ''' control name, and ValidateControl uses the format texts.
    ''' </summary>
    Private Class ValidationMessages
        Friend Const InvalidEmailMessage As String = "E-mail address must be a valid e-mail address format." & ControlChars.Cr _
                                               & "For example 'someone@example.com'."

        Friend Const InvalidNumberMessage As String = "Enter a valid number."

        Friend Const SmtpRequiredMessage As String = "'SMTP server name' field is mandatory."

        Friend Const EventIdRequiredMessage As String = "'EVENT ID' field is mandatory."

        Friend Const SenderRequiredMessage As String = "'Sender' field is mandatory."

        Friend Const RecipientsRequiredMessage As String = "'Recipients' field is mandatory."

        Friend Const ThresholdRequiredMessage As String = "'Send Alerts for every __ events' field is mandatory."
    End Class

    ''' <summary>
    ''' GetHeaderTitle maps each ObjectAction to one of these titles.
    ''' </summary>
    Private Class WindowTitles
        Private Const CaptionText As String = "Event Information"

        Friend Const AddTitle As String = "Add Event Information"

        Friend Const EditTitle As String = "Modify Event Information"

        Friend Const PropertiesTitle As String = "Properties"
    End Class
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Only stores the arguments; all control setup waits for Load. MissionSettings and
    ''' _existingEventIds can therefore still be assigned after construction, as long as it is
    ''' before the dialog is shown. EventInfo must not be Nothing, because GetDialogCaption (outside
    ''' Add mode) and FillEventInfo dereference it.
    ''' </summary>
    Friend Sub New(ByVal FormMode As ObjectAction,
                   ByVal FormTitle As String,
                   ByVal EventIDTypeDeclaration As EventInfoForAlerts)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        Me.formMode = FormMode
        Me.FormTitle = FormTitle
        Me.EventInfo = EventIDTypeDeclaration
    End Sub
#End Region

#Region " Properties "
    Friend Property EventInfo() As EventInfoForAlerts
        Get
            Return Me._EventIDInformation
        End Get
        Set(ByVal value As EventInfoForAlerts)
            Me._EventIDInformation = value
        End Set
    End Property

    ''' <summary>
    ''' Read by the caller after the dialog closes to decide whether EventInfo holds values from
    ''' this form; see AreEventDetailsModified for when it is True.
    ''' </summary>
    Friend ReadOnly Property IsSaved() As Boolean
        Get
            Return Me.AreEventDetailsModified
        End Get
    End Property

    ''' <summary>
    ''' Must be assigned before Load, because the autocomplete lists are built once in LoadForm. In
    ''' ShowProperties mode the list is stored but the flag stays False, so no suggestions are
    ''' built.
    ''' </summary>
    Friend WriteOnly Property MissionSettings() As List(Of ListenerMissionSettings)
        Set(ByVal value As List(Of ListenerMissionSettings))
            Me.IsListenerSettingsSet = (Not Me.formMode = ObjectAction.ShowProperties)
            Me.ListenerSettings = value
        End Set
    End Property
#End Region

#Region " Form and Controls Events"
    Private Sub frmAlertsConfigure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.LoadForm()
    End Sub

    ''' <summary>
    ''' Runs once per Load. The caption comes first and needs EventInfo outside Add mode. Control
    ''' filling happens inside SetControlsAccessibility, after the numeric filters are attached.
    ''' </summary>
    Private Sub LoadForm()
        Me.Text = Me.GetDialogCaption()

        ' Set Restrictions For Main Controls
        Me.SetRestrictions()

        ' Enable/Disable Main Controls based on Form Mode
        Me.SetControlsAccessibility()

        ' Set Auto Completion Sources
        Me.SetSourceForAutoCompletion()
    End Sub

    ''' <summary>
    ''' Example: in Add mode with FormTitle "Alerts" the caption is "ALERTS - Add Event
    ''' Information". Other modes put Common.DataUtilities.GetBoundedWord of the current EventID
    ''' between the two parts.
    ''' </summary>
    Private Function GetDialogCaption() As String
        Return If(Me.formMode = ObjectAction.Add, String.Format("{0} - {1}", Me.FormTitle.ToUpper, Me.GetHeaderTitle), String.Format("{0} - {1} - {2}", Me.FormTitle.ToUpper, Common.DataUtilities.GetBoundedWord(Me.EventInfo.EventID, Nothing), Me.GetHeaderTitle))
    End Function

    ''' <summary>
    ''' An ObjectAction outside the three listed gives an empty header, so the caption ends in " -
    ''' ".
    ''' </summary>
    Private Function GetHeaderTitle() As String
        Select Case Me.formMode
            Case ObjectAction.Add
                Return WindowTitles.AddTitle
            Case ObjectAction.Edit
                Return WindowTitles.EditTitle
            Case ObjectAction.ShowProperties
                Return WindowTitles.PropertiesTitle
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Both boxes get a NumericTextBoxFilter. They differ only in IsRestrictZero, which is True for
    ''' the threshold and False for the event ID.
    ''' </summary>
    Private Sub SetRestrictions()
        'To Restrict user to enter only valid format
        Dim EventId As TextInputs.NumericInputRestrictor = New TextInputs.NumericTextBoxFilter(EventIdBox)
        EventId.IsRestrictZero = False
        EventId.RestrictNonNumberedInput()
        Dim alertsThresholds As TextInputs.NumericInputRestrictor = New TextInputs.NumericTextBoxFilter(AlertThresholdBox)
        alertsThresholds.IsRestrictZero = True
        alertsThresholds.RestrictNonNumberedInput()
    End Sub

    ''' <summary>
    ''' Add mode matches no case, so every control keeps its designer state and nothing is filled
    ''' from EventInfo.
    ''' </summary>
    Private Sub SetControlsAccessibility()
        Select Case Me.formMode
            Case ObjectAction.Edit, ObjectAction.ShowProperties
                Me.ToggleEditingMode(Me.formMode = ObjectAction.Edit)
                Me.DisableEventIDFieldEdition()
        End Select
    End Sub

    ''' <summary>
    ''' True (Edit) locks only the event ID box and the picker button, so the ID being edited cannot
    ''' change while the alert fields stay editable. False (ShowProperties) also disables the check
    ''' box and makes every text box read-only.
    ''' </summary>
    Private Sub ToggleEditingMode(ByVal IsEditMode As Boolean)
        If IsEditMode Then
            Me.EventIdBox.ReadOnly = True
            Me.SelectButton.Enabled = False
        Else
            Me.SelectButton.Enabled = False
            Me.SendMailCheckBox.Enabled = False
            Me.EventIdBox.ReadOnly = True
            Me.SelectButton.Enabled = False

            Me.SenderBox.ReadOnly = True
            Me.RecipientsBox.ReadOnly = True
            Me.SmtpServerBox.ReadOnly = True
            Me.AlertThresholdBox.ReadOnly = True
            Me.DescriptionBox.ReadOnly = True
        End If
    End Sub

    ''' <summary>
    ''' Copies EventInfo into the controls for Edit and ShowProperties. For "No" the check box is
    ''' cleared and the threshold box is left blank rather than showing the stored value. Any other
    ''' EmailAlertConfigured value fills nothing and leaves the flag unchanged.
    ''' </summary>
    Private Sub DisableEventIDFieldEdition()
        If Not Me.EventInfo Is Nothing Then
            With Me.EventInfo
                If .EmailAlertConfigured = "Yes" Then
                    ' Setting Checked raises CheckedChanged only when the value changes. That
                    ' handler acts only in Add and Edit mode, so in ShowProperties the read-only
                    ' state from ToggleEditingMode holds.
                    Me.SendMailCheckBox.Checked = True
                    Me.EventIdBox.Text = .EventID
                    Me.SenderBox.Text = .Sender
                    Me.RecipientsBox.Text = .Recipients
                    Me.SmtpServerBox.Text = .SMTPServerName
                    Me.AlertThresholdBox.Text = CStr(.AlertThreshold)
                    Me.DescriptionBox.Text = .EventIDDescription
                    Me.AreEventDetailsModified = True

                ElseIf .EmailAlertConfigured = "No" Then
                    Me.SendMailCheckBox.Checked = False
                    Me.EventIdBox.Text = .EventID
                    Me.SenderBox.Text = .Sender
                    Me.RecipientsBox.Text = .Recipients
                    Me.SmtpServerBox.Text = .SMTPServerName
                    Me.AlertThresholdBox.Text = String.Empty
                    Me.DescriptionBox.Text = .EventIDDescription
                    Me.AreEventDetailsModified = True
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' ShowProperties returns True with no validation or write, so OK simply closes. Otherwise, if
    ''' CheckValidation fails, execution reaches End Function and returns the Boolean default False,
    ''' which keeps the dialog open.
    ''' </summary>
    Private Function ProcessOnOkButtonClick(ByRef IsUnique As Boolean) As Boolean
        If Me.formMode = ObjectAction.ShowProperties Then
            Return True
        End If

        If Me.CheckValidation(IsUnique) Then
            Return Me.FillEventInfo()
        End If
    End Function

    ''' <summary>
    ''' DialogResult is set to OK only when processing returned True. A False leaves the dialog open
    ''' with its error icons or message box already shown.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim IsUnique As Boolean = False
        If Me.ProcessOnOkButtonClick(IsUnique) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes into the EventInfo object held by the form. With mail on, every field comes from its
    ''' box. With mail off, the ID is kept, EmailAlertConfigured becomes "No", and every other field
    ''' is cleared with the threshold at 0. Any exception, including a Nothing EventInfo, is logged
    ''' and the function returns the default False, so the dialog stays open.
    ''' </summary>
    Private Function FillEventInfo() As Boolean
        Try
            With Me.EventInfo
                If Me.SendMailCheckBox.Checked Then
                    .EventID = Me.EventIdBox.Text
                    .EmailAlertConfigured = "Yes"
                    .SMTPServerName = Me.SmtpServerBox.Text
                    .Sender = Me.SenderBox.Text
                    .Recipients = Me.RecipientsBox.Text
                    ' CInt converts text that IsNumeric accepted: "25" gives 25 and "2.5" gives 2
                    ' by banker's rounding. Text beyond the Integer range, such as "3000000000",
                    ' throws an overflow that the Catch below logs.
                    .AlertThreshold = CInt(Me.AlertThresholdBox.Text)
                    .EventIDDescription = Me.DescriptionBox.Text

                ElseIf Me.SendMailCheckBox.Checked = False Then
                    .EventID = Me.EventIdBox.Text
                    .EmailAlertConfigured = "No"
                    .SMTPServerName = String.Empty
                    .Sender = String.Empty
                    .Recipients = String.Empty
                    .AlertThreshold = 0
                    .EventIDDescription = String.Empty
                End If
            End With
            ' Set after both branches, so IsSaved is True whichever mail setting was saved.
            Me.AreEventDetailsModified = True
            Return True
        Catch ex As Exception
            Common.Utilities.WriteToLog(MODULE_NAME, "FillEventInfo", ex.Message, 0, "")
        End Try
    End Function

    ''' <summary>
    ''' With mail on, all five boxes must pass; with mail off, only the event ID box. The
    ''' non-short-circuit And calls ValidateControl on every box, so each failing box gets its icon
    ''' in one click. Duplicates are checked only in Add mode, and only when _existingEventIds has
    ''' items.
    ''' </summary>
    Private Function CheckValidation(ByRef IsEventExists As Boolean) As Boolean
        Dim EventIDs As New List(Of String)

        Dim eventDuplicates As String = ""

        If Me.SendMailCheckBox.Checked Then
            If Me.ValidateControl(Me.EventIdBox, "IsValidInputs", True) And Me.ValidateControl(Me.SmtpServerBox, "IsValidInputs", True) And Me.ValidateControl(Me.SenderBox, "IsValidInputs", True) And
               Me.ValidateControl(Me.RecipientsBox, "IsValidInputs", True) And Me.ValidateControl(Me.AlertThresholdBox, "IsValidInputs", True) Then
                If Me.formMode = ObjectAction.Add Then
                    If Not Me._existingEventIds Is Nothing AndAlso Me._existingEventIds.Count > 0 Then
                        If Me.EventIdBox.Text.Contains(",") Then
                            ' Example: existing {"4720","4726"} and text "4720,4722,4722,4726".
                            ' Distinct gives {"4720","4722","4726"} and Except leaves {"4722"}.
                            ' The box is rewritten to "4722" and accepted. The save is refused
                            ' only when every entered ID already exists, and pieces are compared
                            ' exactly as typed.
                            EventIDs = Me.EventIdBox.Text.Split(","c).Distinct().ToList
                            EventIDs = EventIDs.Except(Me._existingEventIds).ToList()

                            If EventIDs.Count = 0 Then
                                MessageBox.Show(String.Format("Event ID '{0}' already exists.", Me.EventIdBox.Text), "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Return False
                            Else
                                For Each eventitem As String In EventIDs
                                    eventDuplicates = eventDuplicates & "," & eventitem
                                Next

                                ' The loop puts a comma before each ID, and TrimStart removes the
                                ' first one. FillEventInfo later stores this rewritten text as the
                                ' EventID.
                                Me.EventIdBox.Text = eventDuplicates.TrimStart(","c)
                                Return True
                            End If
                        Else
                            ' A single duplicate shows the message and sets IsEventExists. The If
                            ' chain then ends without a Return, so the function returns False.
                            If Me._existingEventIds.Contains(Me.EventIdBox.Text) Then
                                MessageBox.Show(String.Format("Event ID '{0}' already exists.", Me.EventIdBox.Text), "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                IsEventExists = True

                            Else
                                Return True
                            End If
                        End If
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                Return False
            End If

        ElseIf Me.SendMailCheckBox.Checked = False Then
            If Me.ValidateControl(Me.EventIdBox, "IsValidInputs", True) Then
                If Me.formMode = ObjectAction.Add Then
                    If Not Me._existingEventIds Is Nothing AndAlso Me._existingEventIds.Count > 0 Then
                        If Me.EventIdBox.Text.Contains(",") Then
                            EventIDs = Me.EventIdBox.Text.Split(","c).Distinct().ToList
                            EventIDs = EventIDs.Except(Me._existingEventIds).ToList()

                            If EventIDs.Count = 0 Then
                                MessageBox.Show(String.Format("Event ID '{0}' already exists.", Me.EventIdBox.Text), "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Return False
                            Else
                                For Each eventitem As String In EventIDs
                                    eventDuplicates = eventDuplicates & "," & eventitem
                                Next

                                Me.EventIdBox.Text = eventDuplicates.TrimStart(","c)
                                Return True
                            End If
                        Else
                            If Me._existingEventIds.Contains(Me.EventIdBox.Text) Then
                                MessageBox.Show(String.Format("Event ID '{0}' already exists.", Me.EventIdBox.Text), "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Return False

                            Else
                                Return True
                            End If
                        End If
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Gives per-field feedback as focus leaves a box. It never sets e.Cancel, so focus is never
    ''' held. With mail off, only EventIdBox is rechecked whichever box raised the event, so the
    ''' mail fields show no required-field icons. ShowProperties mode is skipped.
    ''' </summary>
    Private Sub Textboxes_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles RecipientsBox.Validating, AlertThresholdBox.Validating, EventIdBox.Validating,
                SenderBox.Validating, SmtpServerBox.Validating
        If Me.formMode = ObjectAction.Add OrElse Me.formMode = ObjectAction.Edit Then
            If Me.SendMailCheckBox.Checked Then
                Me.ValidateControl(TryCast(sender, Control), "TextBoxes_Validating", True)
            ElseIf Me.SendMailCheckBox.Checked = False Then
                Me.ValidateControl(Me.EventIdBox, "IsValidInputs", True)
            End If
        End If
    End Sub
#End Region

#Region " Control Validations "
    ''' <summary>
    ''' Common Code for validating Control
    ''' </summary>
    Private Function ValidateControl(ByVal ControlToValidate As Control,
                                     ByVal ErrorMessage As String, Optional ByVal ShowAllError As Boolean = True) As Boolean
        ' True comes only from the explicit Return True paths. An empty box, a bad event ID or
        ' threshold, an unlisted control or an exception reaches End Function and yields False.
        ' ShowAllError False suppresses new icons, but a non-empty box still has its earlier error
        ' cleared first.
        Dim EventIDs As String() = Nothing
        Dim splitString As String()
        Dim emailIDPattern As String
        Dim eventID As String
        Dim allEMailIDValid As Boolean

        Try
            If Not ControlToValidate Is Nothing Then
                ' An empty box gets the required-field text chosen by its name in SetErrorMessage.
                If Not String.IsNullOrEmpty(ControlToValidate.Text) Then
                    Me.SetErrorProvider(ControlToValidate, String.Empty)
                    Select Case ControlToValidate.Name

                        Case RecipientsBox.Name, SenderBox.Name
                            splitString = ControlToValidate.Text.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                            allEMailIDValid = True
                            For Each emailIDPattern In splitString
                                If Common.DataUtilities.IsValidEmailID(emailIDPattern) Then
                                    Me.SetErrorProvider(ControlToValidate, String.Empty)
                                Else
                                    If ShowAllError Then
                                        Me.SetErrorProvider(ControlToValidate, ValidationMessages.InvalidEmailMessage)
                                    End If
                                    allEMailIDValid = False
                                    Exit For
                                End If
                            Next
                            Return allEMailIDValid

                        Case EventIdBox.Name
                            'Validate the Multiple EventIDs are valid
                            If ControlToValidate.Text.Contains(",") Then
                                ' Worked cases for the rule below: "4720,,4722" gives
                                ' {"4720","","4722"} and passes. "," collapses through Distinct to
                                ' {""}, length 1, and fails. "4720,abc" fails on "abc".
                                EventIDs = ControlToValidate.Text.Split(","c).Distinct.ToArray
                                ' Every piece must be numeric. Empty pieces pass, as the alert service
                                ' skips them, unless nothing else is given.
                                For Each eventID In EventIDs
                                    If Not IsNumeric(eventID) AndAlso (eventID <> String.Empty OrElse EventIDs.Length = 1) Then
                                        If ShowAllError Then
                                            Me.SetErrorProvider(ControlToValidate, ValidationMessages.InvalidNumberMessage)
                                        End If
                                        Return False
                                    End If
                                Next
                                Me.SetErrorProvider(ControlToValidate, String.Empty)
                                Return True

                            Else
                                ' IsNumeric accepts any text the runtime can convert to a number,
                                ' so decimals pass here as well as whole IDs.
                                If IsNumeric(ControlToValidate.Text) Then
                                    Me.SetErrorProvider(ControlToValidate, String.Empty)
                                    Return True
                                Else
                                    If ShowAllError Then
                                        Me.SetErrorProvider(ControlToValidate, ValidationMessages.InvalidNumberMessage)
                                    End If
                                End If
                            End If

                        ' Non-empty threshold text must pass IsNumeric; FillEventInfo later
                        ' converts it with CInt.
                        Case AlertThresholdBox.Name
                            If IsNumeric(ControlToValidate.Text) Then
                                Me.SetErrorProvider(ControlToValidate, String.Empty)
                                Return True
                            Else
                                If ShowAllError Then
                                    Me.SetErrorProvider(ControlToValidate, ValidationMessages.InvalidNumberMessage)
                                End If
                            End If

                        ' The SMTP server name only has to be non-empty; its format is not
                        ' checked.
                        Case SmtpServerBox.Name
                            Me.SetErrorProvider(ControlToValidate, String.Empty)
                            Return True
                    End Select

                Else
                    If ShowAllError Then
                        SetErrorMessage(ControlToValidate)
                    End If
                End If
            End If
        Catch ex As Exception
            Common.Utilities.WriteToLog(MODULE_NAME, "ValidateControl", ex.Message, 0, "")
        End Try
    End Function

    ''' <summary>
    ''' A control not listed here, such as DescriptionBox, gets no message.
    ''' </summary>
    Private Sub SetErrorMessage(ByVal oControl As Control)
        Select Case oControl.Name
            Case EventIdBox.Name
                Me.SetErrorProvider(oControl, ValidationMessages.EventIdRequiredMessage)

            Case SmtpServerBox.Name
                Me.SetErrorProvider(oControl, ValidationMessages.SmtpRequiredMessage)

            Case SenderBox.Name
                Me.SetErrorProvider(oControl, ValidationMessages.SenderRequiredMessage)

            Case RecipientsBox.Name
                Me.SetErrorProvider(oControl, ValidationMessages.RecipientsRequiredMessage)

            Case AlertThresholdBox.Name
                Me.SetErrorProvider(oControl, ValidationMessages.ThresholdRequiredMessage)
        End Select
    End Sub

    ''' <summary>
    ''' Puts the icon left of the box, then sets the text. An empty message clears the icon, which
    ''' is how each success path removes an earlier error.
    ''' </summary>
    Private Sub SetErrorProvider(ByVal oControl As Control, ByVal ErrorMsg As String)
        Me.InputErrorProvider.SetIconAlignment(oControl, ErrorIconAlignment.MiddleLeft)
        Me.InputErrorProvider.SetError(oControl, ErrorMsg)
    End Sub

    ''' <summary>
    ''' Flattens the EventIDInfo of every listener setting into new EventInfoForAlerts objects.
    ''' DirectCast requires each EventInfoSpecification to be an EventInfoForAlerts; any other type
    ''' throws, the Catch logs it, and no box gets suggestions, since the lists are assigned only
    ''' after the loops.
    ''' </summary>
    Private Sub SetSourceForAutoCompletion()
        Dim AlertThresholdValue As AutoCompleteStringCollection
        Dim SMTPValue As AutoCompleteStringCollection
        Dim SenderValue As AutoCompleteStringCollection
        Dim EventIDValue As AutoCompleteStringCollection
        Dim MainEventIDs As AutoCompleteStringCollection
        Dim EventIDCollection As List(Of String)
        Dim EventIDInfo As List(Of EventInfoForAlerts) = Nothing
        Dim alertConfiguration As ListenerMissionSettings
        Dim eventInformation As EventInfoSpecification
        Dim EventInfoTypeDetails As EventInfoForAlerts

        Try
            EventIDInfo = Nothing
            If Me.IsListenerSettingsSet Then
                If Not Me.ListenerSettings Is Nothing Then
                    EventIDInfo = New List(Of EventInfoForAlerts)
                    For Each alertConfiguration In Me.ListenerSettings
                        For Each eventInformation In alertConfiguration.EventIDInfo
                            With DirectCast(eventInformation, EventInfoForAlerts)
                                EventIDInfo.Add(New EventInfoForAlerts(.EventID, .EmailAlertConfigured, .SMTPServerName, .Sender, .Recipients, .AlertThreshold, .EventIDDescription))
                            End With
                        Next
                    Next

                    If EventIDInfo.Count > 0 Then
                        ' Event ID suggestions are skipped in Edit mode, where that box is
                        ' read-only. In Add mode, IDs in _existingEventIds are left out, so
                        ' suggestions offer only IDs that would pass the duplicate check. This
                        ' list is not passed through Distinct.
                        If Me.formMode <> ObjectAction.Edit Then

                            MainEventIDs = New AutoCompleteStringCollection
                            EventIDCollection = New List(Of String)
                            If Not Me._existingEventIds Is Nothing Then
                                For Each EventInfoTypeDetails In EventIDInfo
                                    If Not Me._existingEventIds.Contains(EventInfoTypeDetails.EventID) Then
                                        EventIDCollection.Add(EventInfoTypeDetails.EventID)
                                    End If
                                Next
                            Else
                                EventIDCollection.AddRange(From eve In EventIDInfo Select eve.EventID)
                            End If

                            If Not EventIDCollection Is Nothing Then
                                MainEventIDs.AddRange(EventIDCollection.ToArray)
                                Me.SetIntellisenseTextBox(Me.EventIdBox, MainEventIDs)
                            End If
                        End If

                        ' These lists pass through Distinct. Entries saved with mail off
                        ' contribute an empty SMTP name and sender and a threshold of 0, which
                        ' CStr turns into "0".
                        SMTPValue = New AutoCompleteStringCollection
                        SMTPValue.AddRange((From SMTP In EventIDInfo Select SMTP.SMTPServerName).Distinct.ToArray)
                        Me.SetIntellisenseTextBox(Me.SmtpServerBox, SMTPValue)

                        SenderValue = New AutoCompleteStringCollection
                        SenderValue.AddRange((From Sender In EventIDInfo Select Sender.Sender).Distinct.ToArray)
                        Me.SetIntellisenseTextBox(Me.SenderBox, SenderValue)

                        AlertThresholdValue = New AutoCompleteStringCollection
                        AlertThresholdValue.AddRange((From threshold In EventIDInfo Select CStr(threshold.AlertThreshold)).Distinct.ToArray)
                        Me.SetIntellisenseTextBox(Me.AlertThresholdBox, AlertThresholdValue)

                        EventIDValue = New AutoCompleteStringCollection
                        EventIDValue.AddRange((From Desc In EventIDInfo Select CStr(Desc.EventIDDescription)).Distinct.ToArray)
                        Me.SetIntellisenseTextBox(Me.DescriptionBox, EventIDValue)
                    End If
                End If
            End If
        Catch ex As Exception
            Common.Utilities.WriteToLog(MODULE_NAME, "SetSourceForAutoCompletion", ex.Message, 0, "")
        End Try
    End Sub

    ''' <summary>
    ''' Suggest mode shows a drop-down of matches without appending text. A Nothing collection
    ''' leaves the box unchanged.
    ''' </summary>
    Private Sub SetIntellisenseTextBox(ByVal oControl As TextBox, ByVal oAutoComplete As AutoCompleteStringCollection)
        Try
            If Not oAutoComplete Is Nothing Then
                With oControl
                    .AutoCompleteCustomSource = oAutoComplete
                    .AutoCompleteMode = AutoCompleteMode.Suggest
                    .AutoCompleteSource = AutoCompleteSource.CustomSource
                End With
            End If
        Catch ex As Exception
            Common.Utilities.WriteToLog(MODULE_NAME, "SetIntellisenseTextBox", ex.Message, 0, "")
        End Try
    End Sub
#End Region

#Region " EventID Selector "
    ''' <summary>
    ''' Example: with the box holding "4720," and the picker returning "4722,4723,", the text
    ''' becomes "4720,4722,4723". If the picker returns nothing, "4720" becomes "4720," and is
    ''' trimmed back to "4720".
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectButton.Click
        Dim findEVENTID As String = String.Empty
        Dim selectEventID As New frmEventIDPicker(Enumerations.DetailsTableEnum.ConfigureAlerts, "Event ID - Selector:", findEVENTID)
        ' ShowDialog blocks until the picker closes. _FindEventID is read afterwards whether or
        ' not anything was chosen, and the picker is disposed explicitly because a form shown with
        ' ShowDialog is not disposed on close.
        selectEventID.ShowDialog()

        If Me.EventIdBox.Text = String.Empty Then
            Me.EventIdBox.Text = selectEventID._FindEventID.TrimEnd(","c)

        Else
            Me.EventIdBox.Text = Me.EventIdBox.Text.TrimEnd(","c)
            Me.EventIdBox.Text = Me.EventIdBox.Text & "," & selectEventID._FindEventID.TrimEnd(","c)
            Me.EventIdBox.Text = Me.EventIdBox.Text.TrimEnd(","c)
        End If
        selectEventID.Dispose()
    End Sub
#End Region

#Region " Channel Mail Configuration "
    ''' <summary>
    ''' Ignored in ShowProperties mode. RecipientsBox is toggled through Enabled while the other
    ''' mail fields use ReadOnly. EventIdBox is untouched because an ID is required either way.
    ''' </summary>
    Private Sub chkSendmail_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SendMailCheckBox.CheckedChanged
        If Me.formMode = ObjectAction.Add Or Me.formMode = ObjectAction.Edit Then
            If Me.SendMailCheckBox.Checked Then
                Me.SmtpServerBox.ReadOnly = False
                Me.SenderBox.ReadOnly = False
                Me.RecipientsBox.Enabled = True
                Me.AlertThresholdBox.ReadOnly = False
                Me.DescriptionBox.ReadOnly = False

            ElseIf Me.SendMailCheckBox.Checked = False Then
                Me.DisableMailAlerts()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Text already typed stays in the boxes, but with mail off FillEventInfo stores empty values
    ''' for these fields.
    ''' </summary>
    Private Sub DisableMailAlerts()
        Me.SmtpServerBox.ReadOnly = True
        Me.SenderBox.ReadOnly = True
        Me.RecipientsBox.Enabled = False
        Me.AlertThresholdBox.ReadOnly = True
        Me.DescriptionBox.ReadOnly = True
    End Sub
#End Region
End Class
