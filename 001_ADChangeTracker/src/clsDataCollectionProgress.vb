''' <summary>
''' Shows frmRotatingProgressDialog for the main window's snapshot runs, as 011's
''' Collector.ProcessingDialog shows its progress dialog: the settings are kept here and the dialog
''' reads them through its gProcessingInfo.
''' </summary>
Public Class clsDataCollectionProgress
    Private gblnShowCancelButton As Boolean = True

    ''' <summary>Shown as the dialog's caption when set.</summary>
    Public Property ProcessName As String
    Public Property ProgressDialog As frmRotatingProgressDialog
    Public Property DataCollectorObject As Object
    Public Property CancelButtonEnabled As Boolean = True

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        gblnShowCancelButton = blnShow
    End Sub

    ''' <summary>Modal: returns when the collection has finished and the dialog has closed.</summary>
    Public Sub ShowDialog()
        If ProgressDialog Is Nothing Then Exit Sub
        ProgressDialog.gProcessingInfo = Me
        ProgressDialog.CanCancel = CancelButtonEnabled
        ProgressDialog.CancelCommand.Visible = gblnShowCancelButton
        If Not String.IsNullOrEmpty(ProcessName) Then ProgressDialog.Text = ProcessName
        AddHandler ProgressDialog.OnCollectChangeEventHandler1, AddressOf ShowStatus
        ProgressDialog.ShowDialog()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Raised on the dialog's worker thread: the title goes to the overall label and the
    ''' description to the current one, on the dialog's UI thread.
    ''' </summary>
    Private Sub ShowStatus(ByVal messageTitle As String, ByVal messageDescription As String)
        ProgressDialog.BeginInvoke(New MethodInvoker(Sub()
                                                         ProgressDialog.OverallDescriptionLabel.Text = messageTitle
                                                         ProgressDialog.CurrentDescriptionLabel.Text = messageDescription
                                                     End Sub))
    End Sub
End Class
