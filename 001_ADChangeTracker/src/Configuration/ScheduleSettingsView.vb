' Shows and edits the schedule of the change-tracking task as one step of a wizard, keeping a
' ScheduledTaskSettings object inside the shared ChangeTrackerSettings in step with a set of
' WinForms controls. OnLoad checks once per settings object whether the named task already exists.
' It then fills defaults through DefaultValues and ClearValue, or loads the existing task through
' populateSchedule. Most control events lead to SetScheduleParameters, which rebuilds a readable
' summary from the controls and the settings object. Save writes the controls back through
' SaveSettings, and Validate asks for a password when a run-as account is set. The schedule combo
' order (daily, weekly, monthly, once, startup, logon, idle) is relied on by index throughout.
Imports Pelvera.Windows.Application.UI
Namespace Configuration
Partial Friend Class ScheduleSettingsView
    Inherits FormView
    Implements IWizardViewTransition
    Const VIEW_NAME As String = "ScheduleSettingsView"
    ''' <summary>
    ''' Settings object shared with the rest of the wizard; it carries the one-time load flag, the
    ''' edit-mode flag, the task name and the objScheduleInfo that every method here reads and
    ''' writes.
    ''' </summary>
    Public _CheckForChangesSettings As ChangeTrackerSettings 'object containing settings

    ''' <summary>
    ''' The settings are stored only after InitializeComponent, so control events raised while the
    ''' designer builds the form find _CheckForChangesSettings still Nothing.
    ''' </summary>
    Public Sub New(ByVal ViewName As String, ByVal settings As ChangeTrackerSettings)
        MyBase.New(ViewName)
        InitializeComponent()
        _CheckForChangesSettings = settings
    End Sub
    ''' <summary>
    ''' The wizard host queries these Supports properties to decide which navigation buttons to
    ''' show; this view allows Back, Cancel and Next.
    ''' </summary>
    ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return True
        End Get
    End Property

    ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            'displayed only if it is the last view
            Return False
        End Get
    End Property

    ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return True
        End Get
    End Property

    ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            ' Nothing converted to Boolean is False, so the wizard does not validate this view
            ' when the user goes back.
            Return Nothing
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Both locals stay empty in this method, so DefaultValues and populateSchedule take the
        ' run-as account from the settings object rather than from these arguments.
        Dim strRunas As String = ""
        Dim StrPassword As String = ""

        With _CheckForChangesSettings
            If Not .blnScheduleSettingsLoaded Then    'block to avoid repetition of execution each time user comes back
                .blnScheduleSettingsLoaded = True

                ' Run-as text can only change through the settings object or the password dialog,
                ' not by typing, so it is locked and greyed here.
                txtRunas.ReadOnly = True
                txtRunas.BackColor = SystemColors.Control
                'populate scheduler component with default values
                UDDay.Minimum = 1
                UDDay.Maximum = Int16.MaxValue
                ' The edit-mode flag comes from whether LoadTaskJob succeeds for the current task
                ' name; it is computed once and reused on later visits to this view.
                .mblnIsScheduleTaskEditMode = CommonFunctions.LoadTaskJob(.mstrTaskName)
            End If

            'If cboScheduleTask is empty then define

            If cboScheduleTask.SelectedIndex = -1 Then
                .objScheduleInfo = New ScheduledTaskSettings
                If Not .mblnIsScheduleTaskEditMode Then
                    ''define it with default values and display to user
                    DefaultValues(.objScheduleInfo, strRunas, StrPassword)
                Else
                    'user entered schedule name exist so populate with existing values
                    populateSchedule(Trim(.mstrTaskName), .objScheduleInfo, strRunas, StrPassword)
                End If
                ' The summary is rebuilt at the end because the values set above may not have
                ' raised every change event, for example when a control already held the same
                ' value.
                SetScheduleParameters()
            End If
        End With
        MyBase.OnLoad(e)
    End Sub
#Region "Schedule values Functions"

    ''' <summary>
    ''' Resets the schedule object through ClearValue and then pushes those defaults into every
    ''' control, giving a daily schedule every 1 day at the default start time with Sunday-style
    ''' first weekday checked. The result is ClearValue's, which populateSchedule uses to abort
    ''' loading. The controls are still filled even when ClearValue fails.
    ''' </summary>
    Private Function DefaultValues(ByRef objScheduleInfo As ScheduledTaskSettings, Optional ByVal StrRunas As String = "", Optional ByVal strPassword As String = "") As Boolean
        'FOR SCHEDULING INTIALLIZE DEFAULT VALUES
        Dim blnrtrn As Boolean
        blnrtrn = ClearValue(objScheduleInfo)
        If String.IsNullOrEmpty(StrRunas) Then
            txtRunas.Text = objScheduleInfo.RunAs
        Else ' If user info there bind it with provided value
            txtRunas.Text = StrRunas
            objScheduleInfo.RunAs = StrRunas
            objScheduleInfo.Password = strPassword
        End If
        StartTimePicker.Value = CType(objScheduleInfo.StartTime, Date)
        ' Setting index 0 raises cboScheduleTask_SelectedIndexChanged, which shows the daily frame
        ' and enables the start time and Advanced button.
        cboScheduleTask.SelectedIndex = 0
        UDDay.Value = 1
        UDWeek.Value = 1
        uncheckWeek()
        chkday0.CheckState = CheckState.Checked
        OptDay.Checked = True
        ' The click handler is called directly because setting Checked in code does not raise
        ' Click, and the monthly controls must be enabled to match the day option.
        OptDay_Click(OptDay, New System.EventArgs())
        UDMonthDay.Value = 1
        cboWeek.SelectedIndex = 0
        cboday.SelectedIndex = 0
        DtpOnce.Value = Now
        ' The idle wait defaults to 10 minutes, the same value UDMin_ValueChanged restores when
        ' the user enters zero or less.
        UDMin.Value = 10
        Return blnrtrn
    End Function
    Private Function ClearValue(ByRef c As ScheduledTaskSettings) As Boolean
        On Error Resume Next
        If c Is Nothing Then
            Return False
        End If
        ' With 12 month names (UBound 11) the loop below adds entries 0 to 10, each followed by "
        ' | ", and the twelfth name is appended afterwards from MonthName(12), giving "JANUARY |
        ' ... | DECEMBER" in the current culture.
        Dim i As Int16, ABC As Int16, t As Object, l As Object
        With c
            .RunAs = Environ("USERDOMAIN") & "\" & Environ("USERNAME")
            .StartTime = DateAdd(DateInterval.Second, 300, Now())
            .StartDate = FormatDateTime(Today(), DateFormat.GeneralDate)
            .EndDateSelected = False
            .RepeatTask = False
            .SelectedMonths = ""
            .ScheduleType = 0
            l = CommonFunctions.GetMonthNames()
            If Not IsNothing(l) Then
                ABC = CInt(UBound(l))
                For i = 0 To ABC - 1
                    .SelectedMonths = .SelectedMonths & UCase(l(i))
                    ' Within the loop i never reaches ABC, so this condition is always true and
                    ' every looped name gets a separator.
                    If i < ABC Then
                        .SelectedMonths = .SelectedMonths & " | "
                    End If
                Next
            End If
            .SelectedMonths = .SelectedMonths & UCase(MonthName(12))
            ' A single dot marks a password that has not been entered yet; Validate tests for this
            ' exact value to decide whether to ask for one.
            .Password = "."
        End With
        ' Errors from the property setters above are swallowed by On Error Resume Next, so the
        ' error state is cleared before the COM creation is checked on its own.
        Err.Clear()

        ' Late-bound creation by ProgID; failure does not throw here because of On Error Resume
        ' Next and is detected only through Err.Number.
        t = CreateObject("ADCTSCHEDULEMGR.JobScheduler")
        If Err.Number <> 0 Then
            MessageBox.Show("Unable to create schedule component.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog("ScheduleSettingsView", "GetDefaultSchedule", Err.Description)
            Err.Clear()
            Return False
        End If
        t.ScheduleHandle = "ADCTScheduleMgrLIB_1286"
        Err.Clear()
        ' The component is released right after the handle is set; only its successful creation
        ' matters to the caller.
        t = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Clears all seven weekday boxes; each change raises chkday_CheckStateChanged and rebuilds the
    ''' summary.
    ''' </summary>
    Private Sub uncheckWeek()
        chkday0.CheckState = CheckState.Unchecked
        chkday1.CheckState = CheckState.Unchecked
        chkday2.CheckState = CheckState.Unchecked
        chkday3.CheckState = CheckState.Unchecked
        chkday4.CheckState = CheckState.Unchecked
        chkday5.CheckState = CheckState.Unchecked

        chkday6.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Loads an existing task into the schedule object and the controls. It first resets everything
    ''' through DefaultValues and returns False if that fails or if GetTaskDetails cannot read the
    ''' task. When the task no longer exists but its details were still read, the object is marked
    ''' for re-creation and the controls keep their defaults. The name parameters are ByRef, so the
    ''' trimmed task name passed in is a temporary copy.
    ''' </summary>
    Private Function populateSchedule(ByRef taskName As String, ByRef objschedule As ScheduledTaskSettings, Optional ByVal strUserName As String = "", Optional ByVal strPassword As String = "") As Boolean
        'Load the values of an existing schedule for modification
        On Error Resume Next
        Cursor.Current = Cursors.WaitCursor
        ''clear all values in objScheduleInfo
        Dim blnRtrn As Boolean
        blnRtrn = DefaultValues(objschedule)
        'If not True mean unable to load  schedule task (may be task already deleted or other errors)
        'so return
        If Not blnRtrn Then
            Cursor.Current = Cursors.Default
            Return blnRtrn
        End If
        Err.Clear()

        ' Existence is checked before the details are read, so IsReCreated reflects the state of
        ' the task before GetTaskDetails runs.
        Dim blnIsTaskExists As Boolean = CommonFunctions.IsTaskExists(taskName)
        blnRtrn = CommonFunctions.GetTaskDetails(taskName, objschedule)
        If Not blnRtrn Then
            'Schedule may be deleted through outside the application's management.
            Cursor.Current = Cursors.Default
            Return blnRtrn
        End If
        objschedule.IsReCreated = Not blnIsTaskExists

        ' The task name is copied back from what GetTaskDetails returned, so the settings carry
        ' the name as stored by the scheduler.
        _CheckForChangesSettings.mstrTaskName = objschedule.TaskName
        If String.IsNullOrEmpty(strUserName) Then ' no change in user parameter                
            txtRunas.Text = objschedule.RunAs
        Else ' User info there bind it with provided value
            txtRunas.Text = strUserName
            objschedule.Password = strPassword
            objschedule.RunAs = strUserName
        End If
        'bind values only if it is a schedule update
        If blnIsTaskExists Then
            'selecting schedule option like daily, once
            cboScheduleTask.SelectedIndex = IIf(objschedule.ScheduleType < 3, objschedule.ScheduleType, (objschedule.ScheduleType - 1))
            Select Case cboScheduleTask.Text
                Case "Daily"
                    'see its in every option how many days
                    UDDay.Value = objschedule.Interval
                Case "Weekly"
                    'get the number of weeks
                    UDWeek.Value = objschedule.Interval
                    'get the week days (sun ,mon ....)
                    chkday0.CheckState = IIf(InStr(objschedule.MaxIntervalValue, UCase(Replace(chkday0.Text, "&", ""))) > 0, CheckState.Checked, CheckState.Unchecked)
                    chkday1.CheckState = IIf(InStr(objschedule.MaxIntervalValue, UCase(Replace(chkday1.Text, "&", ""))) > 0, CheckState.Checked, CheckState.Unchecked)
                    chkday2.CheckState = IIf(InStr(objschedule.MaxIntervalValue, UCase(Replace(chkday2.Text, "&", ""))) > 0, CheckState.Checked, CheckState.Unchecked)
                    chkday3.CheckState = IIf(InStr(objschedule.MaxIntervalValue, UCase(Replace(chkday3.Text, "&", ""))) > 0, CheckState.Checked, CheckState.Unchecked)
                    chkday4.CheckState = IIf(InStr(objschedule.MaxIntervalValue, UCase(Replace(chkday4.Text, "&", ""))) > 0, CheckState.Checked, CheckState.Unchecked)
                    chkday5.CheckState = IIf(InStr(objschedule.MaxIntervalValue, UCase(Replace(chkday5.Text, "&", ""))) > 0, CheckState.Checked, CheckState.Unchecked)

                    chkday6.CheckState = IIf(InStr(objschedule.MaxIntervalValue, UCase(Replace(chkday6.Text, "&", ""))) > 0, CheckState.Checked, CheckState.Unchecked)
                Case "Monthly"
                    'for the schedule type "monthly" either a day of the month
                    'or a week and a weekday is selected
                    If objschedule.ScheduleType = 2 Then
                        OptDay.Checked = True
                        OptDay_Click(OptDay, New System.EventArgs())
                        UDMonthDay.Value = objschedule.Interval
                    Else
                        OptThe.Checked = True
                        OptThe_Click(OptThe, New System.EventArgs())
                        cboWeek.SelectedIndex = objschedule.RunWeek
                        cboday.SelectedIndex = objschedule.WeekDays
                    End If
                Case "Once"
                    'case once just bind the text box date with the property
                    DtpOnce.Value = CType(objschedule.StartDate, Date)
                Case "At System startup"
                Case "At Logon"
                Case "When idle"
                    'get when user has been idle for
                    UDMin.Value = objschedule.Interval
            End Select
            'the start time applies only to the daily to once schedule types
            Select Case cboScheduleTask.SelectedIndex
                ' Only the time-based types, daily through once, carry a start time; the
                ' event-triggered types leave the picker at its default.
                Case 0, 1, 2, 3
                    StartTimePicker.Value = CType(objschedule.StartTime, Date)
            End Select
        End If
        Cursor.Current = Cursors.Default
        Return True
    End Function

#Region "View_Events"

    'for the monthly schedule the selected radio button enables its corresponding controls
    Private Sub OptDay_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles OptDay.Click
        ' Click also fires when the option is already checked, so the guard avoids redoing the
        ' work unless this option is now the active one.
        If OptDay.Checked Then
            SetScheduleParameters()
            cboday.Enabled = False
            cboday.BackColor = SystemColors.Control
            cboWeek.Enabled = False
            cboWeek.BackColor = SystemColors.Control
            UDMonthDay.Enabled = True
            UDMonthDay.BackColor = SystemColors.Window
        End If
    End Sub

    Private Sub OptThe_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles OptThe.Click
        If OptThe.Checked Then
            SetScheduleParameters()
            UDMonthDay.Enabled = False
            UDMonthDay.BackColor = SystemColors.Control
            cboday.Enabled = True
            cboday.BackColor = SystemColors.Window
            cboWeek.Enabled = True
            cboWeek.BackColor = SystemColors.Window
        End If
    End Sub

    ''' <summary>
    ''' Shows only the frame matching the selected type: frames 0 to 3 for daily to once, frame 4
    ''' for when idle (index 6). Startup and logon have no frame. Errors are logged rather than
    ''' raised, because this runs during form setup and from code that sets the index.
    ''' </summary>
    Private Sub cboScheduleTask_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cboScheduleTask.SelectedIndexChanged
        Try
            fraScheduleInfo0.Visible = (cboScheduleTask.SelectedIndex = 0)
            fraScheduleInfo1.Visible = (cboScheduleTask.SelectedIndex = 1)
            fraScheduleInfo2.Visible = (cboScheduleTask.SelectedIndex = 2)
            fraScheduleInfo3.Visible = (cboScheduleTask.SelectedIndex = 3)
            fraScheduleInfo4.Visible = (cboScheduleTask.SelectedIndex = 6)
            Select Case cboScheduleTask.SelectedIndex
                Case 0, 1, 2, 3 'daily , weekly , monthly , once
                    StartTimePicker.Enabled = True
                    cmdAdvanced.Enabled = True
                Case 4, 5, 6 'startup , logon , idle
                    StartTimePicker.Enabled = False
                    cmdAdvanced.Enabled = False
            End Select
            ' The summary depends on the selected type, so it is rebuilt after every switch.
            SetScheduleParameters()
        Catch exc As Exception
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog("ScheduleSettingsView", "frmPowerExport - cboScheduleTask-SelectedIndexChanged", exc.Message)
        End Try
    End Sub

    Private Sub cboday_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cboday.SelectedIndexChanged
        SetScheduleParameters()
    End Sub

    Private Sub cboWeek_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cboWeek.SelectedIndexChanged
        SetScheduleParameters()
    End Sub

    Private Sub chkday_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles chkday0.CheckStateChanged, chkday1.CheckStateChanged, chkday2.CheckStateChanged, chkday3.CheckStateChanged, chkday4.CheckStateChanged, chkday5.CheckStateChanged, chkday6.CheckStateChanged
        SetScheduleParameters()
    End Sub

    Private Sub cmdAdvanced_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdAdvanced.Click
        ' The advanced form receives the same schedule object, so any changes it makes are applied
        ' directly without copying back.
        frmAdvanced.gAdvTaskInfo = _CheckForChangesSettings.objScheduleInfo
        frmAdvanced.ShowDialog()
        ' Releasing the default form instance makes the next click start from a fresh form.
        frmAdvanced = Nothing
        ' The advanced dialog can change repeat and end-date values that the summary reads, so the
        ' summary is rebuilt afterwards.
        SetScheduleParameters()
    End Sub

    Private Sub cmdSetpassword_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdSetpassword.Click
        Dim frm As frmPassword
        frm = New frmPassword()
        With frm
            .StartPosition = FormStartPosition.Manual
            ' The dialog is positioned just below the scheduled-task label in screen coordinates
            ' by adding the offsets of the parent form, this view and the wizard's description
            ' panel. The parent form must be a CheckForChangesWizardForm or the cast fails.
            .Top = lblScheduledTask.Top + lblScheduledTask.Height + 33 + Me.ParentForm.Top + Me.Top + CType(Me.ParentForm, CheckForChangesWizardForm).DescriptionPanel.Height
            .Left = lblScheduledTask.Left + Me.Left + 10 + Me.ParentForm.Left
            If .ShowDialog() = DialogResult.OK Then
                ' The password is stored only on OK; on cancel it keeps its old value, which may
                ' be the "." placeholder Validate checks.
                _CheckForChangesSettings.objScheduleInfo.Password = .Password
            End If
        End With
        'the modal form is disposed immediately
        frm.Dispose()
        ' The repaint clears the area left by the closed dialog.
        Me.Refresh()
    End Sub

    Private Sub cmdMonths_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdMonths.Click
        Dim frm As frmMonths
        frm = New frmMonths()
        With frm
            ' The month dialog is seeded with the current " | "-separated month list, and the
            ' result is written back only on OK.
            .SelectedMonths = _CheckForChangesSettings.objScheduleInfo.SelectedMonths
            If .ShowDialog() = DialogResult.OK Then
                _CheckForChangesSettings.objScheduleInfo.SelectedMonths = .SelectedMonths
            End If
        End With
        'the modal form is disposed immediately
        frm.Dispose()
        SetScheduleParameters()
    End Sub


    Private Sub UDDay_ValueChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles UDDay.ValueChanged
        ' A value of zero or less is reset to 1; that assignment raises this event again, and the
        ' second pass takes the Else branch and rebuilds the summary.
        If UDDay.Value <= 0 Then
            UDDay.Value = 1
        Else
            SetScheduleParameters()
        End If
    End Sub

    Private Sub UDMin_ValueChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles UDMin.ValueChanged
        If UDMin.Value <= 0 Then
            ' The idle time is reset to 10 minutes, which also re-enters this handler to refresh
            ' the summary.
            UDMin.Value = 10
        Else
            SetScheduleParameters()
        End If
    End Sub

    Private Sub UDMonthDay_ValueChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles UDMonthDay.ValueChanged
        If UDMonthDay.Value <= 0 Then
            UDMonthDay.Value = "1"
        Else
            ' A typed value above Maximum is clamped to Maximum after a warning, then the summary
            ' is rebuilt.
            If UDMonthDay.Value > UDMonthDay.Maximum Then
                MessageBox.Show("Invalid weekly task. Ensure one or more days are checked.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                UDMonthDay.Value = UDMonthDay.Maximum
            End If
            SetScheduleParameters()
        End If
    End Sub

    Private Sub UDWeek_ValueChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles UDWeek.ValueChanged
        If UDWeek.Value <= 0 Then
            ' As with the day counter, the reset re-raises ValueChanged and the summary is rebuilt
            ' on that second pass.
            UDWeek.Value = "1"
        Else
            SetScheduleParameters()
        End If
    End Sub

    Private Sub DtpOnce_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles DtpOnce.Validating
    End Sub

    Private Sub DtpOnce_ValueChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles DtpOnce.ValueChanged
        SetScheduleParameters()
    End Sub

    Private Sub StartTimePicker_ValueChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles StartTimePicker.ValueChanged
        SetScheduleParameters()
    End Sub

#End Region

    ''' <summary>
    ''' Builds the summary from the current controls and the schedule object and copies it to
    ''' txtSchedule in the Finally block. Every return path, including the Exit Sub cases and logged
    ''' exceptions, therefore leaves both texts the same. Nothing happens before objScheduleInfo
    ''' exists, which is why early designer events are harmless.
    ''' </summary>
    Private Sub SetScheduleParameters()
        '
        'This procedure builds the readable summary of the selected schedule
        '
        Try
            If _CheckForChangesSettings.objScheduleInfo IsNot Nothing Then
                With _CheckForChangesSettings.objScheduleInfo
                    lblSelected.Text = String.Empty
                    ' Indexes 0 to 3 are the time-based types, which start with a time phrase; the
                    ' others replace the whole text below.
                    If cboScheduleTask.SelectedIndex < 4 Then
                        If .RepeatTask Then
                            lblSelected.Text = "Every "
                            'parse trigger item for repeat
                            If .RepeatCount <> 0 Then
                                ' Minutes that divide evenly by 60 are shown in hours: a
                                ' RepeatCount of 120 gives "Every 2 hour(s)", and 90 gives "Every
                                ' 90 minute(s)".
                                If (.RepeatCount Mod 60) = 0 Then
                                    lblSelected.Text = lblSelected.Text & .RepeatCount / 60 & " hour(s)"
                                Else
                                    lblSelected.Text = lblSelected.Text & .RepeatCount & " minute(s)"
                                End If
                            End If

                            lblSelected.Text = lblSelected.Text & " from "
                            lblSelected.Text = lblSelected.Text & CommonFunctions.MakeTime(StartTimePicker.Value) & " for "

                            ' The duration is shown only when a repeat interval is set, using the
                            ' same hours-or-minutes rule: a RepeatDuration of 180 gives "3
                            ' hour(s)".
                            If .RepeatCount <> 0 Then
                                If (.RepeatDuration Mod 60) = 0 Then
                                    lblSelected.Text = lblSelected.Text & .RepeatDuration / 60 & " hour(s)"
                                Else
                                    lblSelected.Text = lblSelected.Text & .RepeatDuration & " minute(s)"
                                End If
                            End If
                        Else

                            lblSelected.Text = "At "

                            lblSelected.Text = lblSelected.Text & CommonFunctions.MakeTime(StartTimePicker.Value)
                        End If
                    End If

                    Select Case cboScheduleTask.Text
                        Case "Daily"
                            lblSelected.Text = lblSelected.Text & " every "
                            ' One day is worded in the singular: a value of 1 gives "every day",
                            ' and 3 gives "every 3 days".
                            If UDDay.Value <= 1 Then
                                lblSelected.Text = lblSelected.Text & "day"
                            Else
                                lblSelected.Text = lblSelected.Text & UDDay.Value & " days"
                            End If
                        Case "Weekly"
                            Dim temptext As String = ""

                            If chkday0.CheckState = CheckState.Checked Then
                                ' Each checked weekday adds the first three letters of its
                                ' caption, so captions must have at least three characters.
                                temptext = temptext & chkday0.Text.Substring(0, 3) & ", "
                            End If

                            If chkday1.CheckState = CheckState.Checked Then
                                temptext = temptext & chkday1.Text.Substring(0, 3) & ", "
                            End If

                            If chkday2.CheckState = CheckState.Checked Then
                                temptext = temptext & chkday2.Text.Substring(0, 3) & ", "
                            End If

                            If chkday3.CheckState = CheckState.Checked Then
                                temptext = temptext & chkday3.Text.Substring(0, 3) & ", "
                            End If

                            If chkday4.CheckState = CheckState.Checked Then
                                temptext = temptext & chkday4.Text.Substring(0, 3) & ", "
                            End If

                            If chkday5.CheckState = CheckState.Checked Then
                                temptext = temptext & chkday5.Text.Substring(0, 3) & ", "
                            End If

                            If chkday6.CheckState = CheckState.Checked Then
                                temptext = temptext & chkday6.Text.Substring(0, 3) & ", "
                            End If

                            ' If no weekday is checked, the weekly phrase is left out entirely;
                            ' otherwise the trailing ", " is cut, giving for example " every Mon,
                            ' Wed of every 2 weeks".
                            If Not String.IsNullOrEmpty(temptext) Then

                                temptext = temptext.Substring(0, temptext.Length - 2)
                                lblSelected.Text = lblSelected.Text & " every " & temptext & " of every "
                                If UDWeek.Value <= 1 Then
                                    lblSelected.Text = lblSelected.Text & "week"
                                Else
                                    lblSelected.Text = lblSelected.Text & UDWeek.Value & " weeks"
                                End If
                            End If
                        Case "Monthly"
                            Dim Months() As String
                            Dim MonthsSelected As String
                            Dim a As Int16
                            lblSelected.Text = lblSelected.Text & " on "
                            If OptDay.Checked Then
                                lblSelected.Text = lblSelected.Text & "day " & UDMonthDay.Value
                            ElseIf OptThe.Checked Then
                                lblSelected.Text = lblSelected.Text & "the " & LCase(cboWeek.Text) & " " & cboday.Text.Substring(0, 3)
                            End If
                            MonthsSelected = "every month"
                            ' SelectedMonths is " | "-separated, so twelve entries (UBound 11)
                            ' mean all months and read "every month". Otherwise each trimmed name
                            ' is cut to three letters with only the first upper case: "JANUARY |
                            ' MARCH" becomes "Jan, Mar".
                            Months = Split(.SelectedMonths, "|")
                            If UBound(Months) <> 11 Then
                                MonthsSelected = String.Empty
                                For a = 0 To UBound(Months)
                                    Months(a) = Trim(Months(a))
                                    MonthsSelected = MonthsSelected & Months(a).Substring(0, 1).ToUpper() & LCase(Mid(Months(a), 2, 2)) & ", "
                                Next
                                If Len(MonthsSelected) Then
                                    MonthsSelected = MonthsSelected.Substring(0, MonthsSelected.Length() - 2)
                                End If
                            End If
                            lblSelected.Text = lblSelected.Text & " of " & MonthsSelected
                        Case "Once"
                            ' Exit Sub skips the start and end date text, because a one-time task
                            ' already names its date here; Finally still copies the label.
                            lblSelected.Text = lblSelected.Text & " on " & DtpOnce.Value.Date
                            Exit Sub
                        Case "At System startup"
                            ' The event-triggered types overwrite the text instead of appending,
                            ' because they have no start time or date.
                            lblSelected.Text = "Run at system startup"
                            Exit Sub
                        Case "At Logon"
                            lblSelected.Text = "Run at user logon"
                            Exit Sub
                        Case "When idle"
                            lblSelected.Text = "Run When idle"
                            Exit Sub
                    End Select

                    ' The start and end dates are appended only for daily, weekly and monthly; the
                    ' end date also needs EndDateSelected, which ClearValue resets to False.
                    If Not String.IsNullOrEmpty(.StartDate) Then
                        lblSelected.Text = lblSelected.Text & ", starting " & FormatDateTime(CType(.StartDate, Date), DateFormat.GeneralDate)
                    End If
                    If (.EndDateSelected) Then
                        If Not String.IsNullOrEmpty(.EndDate) Then
                            lblSelected.Text = lblSelected.Text & " and ending " & FormatDateTime(CType(.EndDate, Date), DateFormat.GeneralDate)
                        End If
                    End If
                End With
            End If
        Catch exc As Exception
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog("ScheduleSettingsView", "preparelabel", exc.Message)
        Finally
            txtSchedule.Text = lblSelected.Text
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Copies the run-as account and the summary text into the shared settings, then fills the
    ''' schedule object from the controls before the base Save runs.
    ''' </summary>
    Public Overrides Sub Save()

        With _CheckForChangesSettings
            Cursor = Cursors.WaitCursor
            'Assign values from the form controls to the variables
            .TaskRunAs = Trim(txtRunas.Text)
            .ScheduledText = Trim(lblSelected.Text)
            SaveSettings(.objScheduleInfo)
            Cursor = Cursors.Default

        End With

        MyBase.Save()


    End Sub
    ''' <summary>
    ''' Writes the controls into the schedule object using the same type numbers populateSchedule
    ''' reads, for example monthly with the "the" option stores type 3 plus the week and weekday
    ''' indexes. The run-as account from Save overrides the object's value only when it is not
    ''' empty. Errors are swallowed by On Error Resume Next.
    ''' </summary>
    Private Sub SaveSettings(ByRef objScheduleInfo As ScheduledTaskSettings)

        On Error Resume Next
        Err.Clear()    'clear the error stacks 

        With _CheckForChangesSettings
            If .TaskRunAs <> "" Then
                objScheduleInfo.RunAs = Trim(.TaskRunAs)
            End If

            Select Case cboScheduleTask.Text
                Case "Daily"
                    objScheduleInfo.ScheduleType = 0
                    objScheduleInfo.Interval = UDDay.Value
                Case "Weekly"
                    Dim ReturnValue As String, t As Object
                    ReturnValue = ""
                    ' Weekday names come from CommonFunctions in the same order as chkday0 to
                    ' chkday6, so each box picks the name at its own index.
                    t = CommonFunctions.GetWeekDayNames()
                    If Not IsNothing(t) Then
                        If chkday0.CheckState = CheckState.Checked Then
                            ReturnValue = ReturnValue & t(0) & " | "
                        End If
                        If chkday1.CheckState = CheckState.Checked Then
                            ReturnValue = ReturnValue & t(1) & " | "
                        End If
                        If chkday2.CheckState = CheckState.Checked Then
                            ReturnValue = ReturnValue & t(2) & " | "
                        End If
                        If chkday3.CheckState = CheckState.Checked Then
                            ReturnValue = ReturnValue & t(3) & " | "
                        End If
                        If chkday4.CheckState = CheckState.Checked Then
                            ReturnValue = ReturnValue & t(4) & " | "
                        End If
                        If chkday5.CheckState = CheckState.Checked Then
                            ReturnValue = ReturnValue & t(5) & " | "
                        End If

                        If chkday6.CheckState = CheckState.Checked Then
                            ReturnValue = ReturnValue & t(6) & " | "
                        End If
                        t = Nothing
                    End If
                    'Trim the last occurrence of " | "
                    ReturnValue = ReturnValue.Substring(0, ReturnValue.Length - 3).ToUpper()
                    objScheduleInfo.ScheduleType = 1
                    objScheduleInfo.Interval = CStr(UDWeek.Value)
                    objScheduleInfo.MaxIntervalValue = CStr(ReturnValue)
                Case "Monthly"
                    If OptDay.Checked Then
                        objScheduleInfo.ScheduleType = 2
                        objScheduleInfo.Interval = CStr(UDMonthDay.Value)
                    Else
                        objScheduleInfo.ScheduleType = 3
                        objScheduleInfo.RunWeek = CInt(CStr(cboWeek.SelectedIndex))
                        objScheduleInfo.WeekDays = CInt(CStr(cboday.SelectedIndex))
                    End If
                Case "Once"
                    objScheduleInfo.ScheduleType = 4
                    objScheduleInfo.StartDate = CStr(DtpOnce.Value)
                Case "At System startup"
                    objScheduleInfo.ScheduleType = 5
                Case "At Logon"
                    objScheduleInfo.ScheduleType = 6
                Case "When idle"
                    objScheduleInfo.ScheduleType = 7
                    objScheduleInfo.Interval = UDMin.Value
            End Select

            ' Only daily to once store a start time, formatted as 24-hour "HH:mm" text, for
            ' example 14:05.
            Select Case cboScheduleTask.SelectedIndex
                Case 0, 1, 2, 3 'daily , weekly , monthly , once
                    objScheduleInfo.StartTime = Format(StartTimePicker.Value, "HH:mm")
            End Select

        End With
    End Sub

    ''' <summary>
    ''' Blocks leaving the view while the password is still the "." placeholder and a run-as account
    ''' is set. It opens the password dialog and fails if the user does not supply one. With no
    ''' run-as account, the placeholder is cleared to an empty password and validation passes.
    ''' </summary>
    Public Overrides Function Validate() As Boolean
        With _CheckForChangesSettings
            If .objScheduleInfo.Password = "." Then
                If txtRunas.Text <> "" Then
                    cmdSetpassword_Click(cmdSetpassword, New System.EventArgs())
                    If .objScheduleInfo.Password = "." Then
                        Return False
                    End If
                Else
                    .objScheduleInfo.Password = ""
                End If
            End If
        End With
        Return True
    End Function

End Class
End Namespace
