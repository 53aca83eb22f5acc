''' <summary>
''' Shows frmRotatingProgressDialog for the main window's snapshot runs, as 011's
''' Collector.ProcessingDialog shows its progress dialog: the settings are kept here and the dialog
''' reads them through its gProcessingInfo.
''' </summary>
Public Class clsDataCollectionProgress
    Private objProgressDlg As frmRotatingProgressDialog
    Private gobjDataCollector As Object
    Private gblnEnableCancelButton As Boolean = True
    Private gblnShowCancelButton As Boolean = True

    ''' <summary>Shown as the dialog's caption when set.</summary>
    Public Property ProcessName As String

    Public Property ProgressDialog() As Object
        Get
            Return objProgressDlg
        End Get
        Set(ByVal value As Object)
            objProgressDlg = CType(value, frmRotatingProgressDialog)
        End Set
    End Property

    Public Property DataCollectorObject() As Object
        Get
            Return gobjDataCollector
        End Get
        Set(ByVal value As Object)
            gobjDataCollector = value
        End Set
    End Property

    Public Property CancelButtonEnabled() As Boolean
        Get
            Return gblnEnableCancelButton
        End Get
        Set(ByVal value As Boolean)
            gblnEnableCancelButton = value
        End Set
    End Property

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        gblnShowCancelButton = blnShow
    End Sub

    ''' <summary>Modal: returns when the collection has finished and the dialog has closed.</summary>
    Public Sub ShowDialog()
        If objProgressDlg Is Nothing Then Exit Sub
        objProgressDlg.gProcessingInfo = Me
        objProgressDlg.CanCancel = gblnEnableCancelButton
        objProgressDlg.CancelCommand.Visible = gblnShowCancelButton
        If Not String.IsNullOrEmpty(ProcessName) Then objProgressDlg.Text = ProcessName
        objProgressDlg.ShowDialog()
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
