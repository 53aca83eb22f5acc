' Shows a modal progress window and runs a background job from inside it. Load resets the state,
' and the first Activated event after Load sets the Cancel button and detail label from
' gProcessingInfo. It then repaints, pumps messages and calls the job named by
' CallBackProcedureName. Cancel clicks are only raised as OnCancelClicked, so subscribers must
' stop the job themselves.
Namespace Configuration
Friend Class FindProgressDialog
    ''' <summary>
    ''' Must be assigned before the form is shown, because Activated reads it with no null check.
    ''' </summary>
    Public gProcessingInfo As ProgressReporter
    ''' <summary>
    ''' Guards Activated so that the settings and the job run once per Load, not on every refocus.
    ''' </summary>
    Dim MyFormLoaded As Boolean
    Dim LabelVisibility As Boolean
    Public Event OnCancelClicked As CancelClickedHandler

    Public Delegate Sub CancelClickedHandler()

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        RaiseEvent OnCancelClicked()
    End Sub

    Private Sub frmFindProgressDialog_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' Activation fires again whenever the window regains focus, and this check keeps
        ' SearchGrid from restarting.
        If MyFormLoaded = True Then
            Exit Sub
        Else
            MyFormLoaded = True
        End If
        cmdCancel.Enabled = True
        If gProcessingInfo.CancelButtonEnabled = False Then
            cmdCancel.Enabled = False
        End If
        LabelVisibility = gProcessingInfo.CurrentProgressLabelVisible
        lblCurrentProcessDescription.Visible = LabelVisibility
        Me.Refresh()
        Me.Cursor = System.Windows.Forms.Cursors.Default
        ' Paints the dialog before the job below runs on this same UI thread.
        System.Windows.Forms.Application.DoEvents()

        '--------------------------------------------------------------------------'
        ' Get callback procedure name from processinfo
        '--------------------------------------------------------------------------'
        Select Case gProcessingInfo.CallBackProcedureName
            ' Any other callback name matches no case, so the dialog stays open with no work
            ' started.
            Case "SearchGrid"
                gProcessingInfo.DataCollectorObject.SearchGrid()
        End Select
    End Sub

    Private Sub frmFindProgressDialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Load resets the guard, so a reopened instance runs its job again.
        MyFormLoaded = False
        LabelVisibility = False
        lblCurrentProcessDescription.Visible = False
    End Sub

    Private Sub lblCurrentProcessDescription_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblCurrentProcessDescription.Click
        ' Lets queued messages run while the job holds the UI thread.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub lblOverallProcessDescription_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblOverallProcessDescription.Click
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
End Namespace
