Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Channel
Imports Pelvera.ADChangeTracker.Utility

''' <summary>Service Controller: shows the listener service's state and starts, stops or restarts it.</summary>
Public Class frmService
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The service this form controls is fixed when the form is constructed.
    ''' </summary>
    Private ReadOnly mServiceName As String
    Private ReadOnly StatusLabel As New Label With {.Location = New Point(12, 40), .AutoSize = True}
    Private WithEvents StartButton As New Button With {.Text = "&Start", .Location = New Point(12, 72)}
    Private WithEvents StopButton As New Button With {.Text = "S&top", .Location = New Point(96, 72)}
    Private WithEvents RestartButton As New Button With {.Text = "&Restart", .Location = New Point(180, 72)}
    ''' <summary>
    ''' Because it is also the form's CancelButton, Esc closes the form with Cancel.
    ''' </summary>
    Private WithEvents CloseButton As New Button With {.Text = "&Close", .Location = New Point(264, 72), .DialogResult = DialogResult.Cancel}

    Public Sub New(ByVal serviceName As String)
        mServiceName = serviceName
        Me.Text = "Service Controller"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(352, 108)
        Me.CancelButton = CloseButton
        Me.Controls.AddRange(New Control() {New Label With {.Location = New Point(12, 12), .AutoSize = True, .Text = "Service: " & serviceName}, StatusLabel, StartButton, StopButton, RestartButton, CloseButton})
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ShowStatus()
    End Sub

    ''' <summary>
    ''' A new WindowsService is opened and disposed on each refresh. If that fails, the label shows
    ''' the error and running stays False, so only Start is enabled; the same happens for any state
    ''' other than Running.
    ''' </summary>
    Private Sub ShowStatus()
        Dim running As Boolean = False
        Try
            Using service As New Equipments.WindowsService(mServiceName)
                running = (service.Status = ServiceProcess.ServiceControllerStatus.Running)
                StatusLabel.Text = "Status: " & service.Status.ToString()
            End Using
        Catch ex As Exception
            StatusLabel.Text = "Status: unknown (" & ex.Message & ")"
        End Try
        StartButton.Enabled = Not running
        StopButton.Enabled = running
        RestartButton.Enabled = running
    End Sub

    Private Sub ActionButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StartButton.Click, StopButton.Click, RestartButton.Click
        ' The sender selects the action, and any sender other than Start or Stop is taken as
        ' Restart.
        Dim action As WindowServiceAction = If(sender Is StartButton, WindowServiceAction.Start, If(sender Is StopButton, WindowServiceAction.Stop, WindowServiceAction.Restart))
        Me.Cursor = Cursors.WaitCursor
        Try
            Using service As New Equipments.WindowsService(mServiceName)
                service.PerformAction(action, True)
            End Using
        Catch ex As Exception
            ' The error is logged and then shown, and the status is still refreshed afterwards.
            Utilities.WriteToLog("frmService", "PerformAction", ex.Message, 0, "")
            MessageBox.Show("The following error occurred while controlling the service '" & mServiceName & "':" & vbCrLf & ex.Message, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The cursor is restored whether or not the action failed.
            Me.Cursor = Cursors.Default
        End Try
        ' Refreshing after each attempt keeps the label and buttons in line with the service's
        ' real state.
        ShowStatus()
    End Sub
End Class
