Imports ADChangeTracker.Configuration

''' <summary>
''' Advanced schedule options of the Track Changes task: start and end date, and repetition
''' (every N minutes for M minutes, optionally stopping a still-running task at the end).
''' Reads and writes gAdvTaskInfo; only OK writes.
''' </summary>
Friend Class frmAdvanced
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be set by the caller before the form is shown. If it is Nothing, the form shows its
    ''' defaults, writes nothing and still closes with OK.
    ''' </summary>
    Public gAdvTaskInfo As ScheduledTaskSettings

    Private ReadOnly StartDatePicker As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Location = New Point(120, 12), .Width = 120}
    Private WithEvents EndDateCheck As New CheckBox With {.Text = "&End date:", .Location = New Point(12, 44), .AutoSize = True}
    Private ReadOnly EndDatePicker As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Location = New Point(120, 42), .Width = 120}
    Private WithEvents RepeatCheck As New CheckBox With {.Text = "Re&peat task every", .Location = New Point(12, 80), .AutoSize = True}
    ''' <summary>
    ''' Both counts are limited to 1 through 9999, and values loaded from gAdvTaskInfo are clamped
    ''' to this range.
    ''' </summary>
    Private ReadOnly IntervalValue As New NumericUpDown With {.Location = New Point(150, 78), .Width = 60, .Minimum = 1, .Maximum = 9999, .Value = 10}
    Private ReadOnly DurationValue As New NumericUpDown With {.Location = New Point(150, 108), .Width = 60, .Minimum = 1, .Maximum = 9999, .Value = 60}
    Private ReadOnly StopCheck As New CheckBox With {.Text = "&Stop the task if it is still running at the end", .Location = New Point(30, 140), .AutoSize = True}
    ''' <summary>
    ''' OK has no DialogResult, so its Click handler runs and saves first, while Cancel's
    ''' DialogResult closes the form without writing anything.
    ''' </summary>
    Private WithEvents OkButton As New Button With {.Text = "OK", .Location = New Point(176, 176)}
    Private ReadOnly CancelCommand As New Button With {.Text = "Cancel", .Location = New Point(260, 176), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = "Advanced Schedule Options"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(348, 212)
        Me.AcceptButton = OkButton
        Me.CancelButton = CancelCommand
        Me.Controls.AddRange(New Control() {New Label With {.Text = "Start &date:", .Location = New Point(12, 16), .AutoSize = True}, StartDatePicker, EndDateCheck, EndDatePicker, RepeatCheck, IntervalValue,
            New Label With {.Text = "minute(s)", .Location = New Point(216, 82), .AutoSize = True}, New Label With {.Text = "for", .Location = New Point(120, 112), .AutoSize = True}, DurationValue,
            New Label With {.Text = "minute(s)", .Location = New Point(216, 112), .AutoSize = True}, StopCheck, OkButton, CancelCommand})
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If gAdvTaskInfo IsNot Nothing Then
            With gAdvTaskInfo
                ' A stored date that IsDate rejects leaves the picker at its default value.
                If IsDate(.StartDate) Then StartDatePicker.Value = CDate(.StartDate)
                EndDateCheck.Checked = .EndDateSelected
                ' The end date is loaded even when EndDateSelected is False; the picker is then
                ' only disabled.
                If IsDate(.EndDate) Then EndDatePicker.Value = CDate(.EndDate)
                RepeatCheck.Checked = .RepeatTask
                If .RepeatTask Then
                    ' Val turns the stored value into a number, which is then clamped, because
                    ' NumericUpDown.Value throws outside Minimum..Maximum; for example, 0 becomes
                    ' 1 and 20000 becomes 9999.
                    IntervalValue.Value = Math.Max(IntervalValue.Minimum, Math.Min(IntervalValue.Maximum, CDec(Val(.RepeatCount))))
                    DurationValue.Value = Math.Max(DurationValue.Minimum, Math.Min(DurationValue.Maximum, CDec(Val(.RepeatDuration))))
                End If
                ' A RepeatFlag of 1 means stop at the end, and any other value leaves the box
                ' unchecked.
                StopCheck.Checked = (.RepeatFlag = 1)
            End With
        End If
        ' CheckedChanged fires only on a change, so this call brings the enabled states into line
        ' with the loaded values.
        UpdateControls(Me, EventArgs.Empty)
    End Sub

    Private Sub UpdateControls(ByVal sender As Object, ByVal e As EventArgs) Handles EndDateCheck.CheckedChanged, RepeatCheck.CheckedChanged
        EndDatePicker.Enabled = EndDateCheck.Checked
        IntervalValue.Enabled = RepeatCheck.Checked
        DurationValue.Enabled = RepeatCheck.Checked
        StopCheck.Enabled = RepeatCheck.Checked
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        If gAdvTaskInfo IsNot Nothing Then
            With gAdvTaskInfo
                ' The dates are saved as short-date text in the current culture, which OnLoad
                ' parses back with IsDate and CDate.
                .StartDate = StartDatePicker.Value.ToShortDateString()
                .EndDateSelected = EndDateCheck.Checked
                .EndDate = If(EndDateCheck.Checked, EndDatePicker.Value.ToShortDateString(), "")
                .RepeatTask = RepeatCheck.Checked
                ' With repetition off, 0 is stored for both counts; on the next load, RepeatTask
                ' is False, so the controls keep their defaults of 10 and 60.
                .RepeatCount = If(RepeatCheck.Checked, CInt(IntervalValue.Value), 0)
                .RepeatDuration = If(RepeatCheck.Checked, CInt(DurationValue.Value), 0)
                .RepeatFlag = If(RepeatCheck.Checked AndAlso StopCheck.Checked, 1, 0)
            End With
        End If
        ' Setting DialogResult reports OK to the caller of ShowDialog.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
