' Wraps a FindProgressDialog so callers can configure it, show it modally, then push progress text
' and cancel-button state into it. Properties only store values. ShowDialog applies the caption
' and size, hands the form this reporter through gProcessingInfo, and blocks until the form
' closes. The label and button methods, and CloseDialog, act only while blnDialogShown is True, so
' they do nothing before ShowDialog. A cancel click on the form is passed on as
' onReportCollectionCanceled.
Namespace Configuration
Friend Class ProgressReporter
    Private strCallBackProcedureName As String
    Public Event onReportCollectionCanceled As ReportCancelledHandler
    ''' <summary>
    ''' Set just before the modal call and cleared only by CloseDialog, so it stays True if the user
    ''' closes the form some other way.
    ''' </summary>
    Private blnDialogShown As Boolean = False
    ''' <summary>
    ''' WithEvents makes the Handles clause on CancelButtonClick follow whichever form is assigned,
    ''' including one swapped in through ProgressDialog.
    ''' </summary>
    Private WithEvents objProgressDlg As FindProgressDialog

    Public Property CurrentProgressLabelVisible() As Boolean
        Get
            Return blnCurrentProgressLabelVisible
        End Get
        Set(ByVal value As Boolean)
            blnCurrentProgressLabelVisible = value
        End Set
    End Property

    Public Property DialogWidth() As System.Int16
        Get
            Return intDialogWidth
        End Get
        Set(ByVal value As System.Int16)
            intDialogWidth = value
        End Set
    End Property

    Public Property DialogHeight() As System.Int16
        Get
            Return intDialogHeight
        End Get
        Set(ByVal value As System.Int16)
            intDialogHeight = value
        End Set
    End Property


    Public Property DialogCaption() As String
        Get
            Return strDialogCaption
        End Get
        Set(ByVal value As String)
            strDialogCaption = value
        End Set
    End Property
    ''' <summary>
    ''' Typed Object but stored in a FindProgressDialog field, so assigning any other kind of object
    ''' fails with an invalid cast at run time.
    ''' </summary>
    Public Property ProgressDialog() As Object
        Get
            Return objProgressDlg
        End Get
        Set(ByVal objData As Object)
            objProgressDlg = objData
        End Set
    End Property

    Public Property DataCollectorObject() As DataCollector
        Get
            Return objDataCollector
        End Get
        Set(ByVal objData As DataCollector)
            objDataCollector = objData
        End Set
    End Property
    Public Property CancelButtonEnabled() As Boolean
        Get
            Return blnCancelButtonEnabled
        End Get
        Set(ByVal value As Boolean)
            blnCancelButtonEnabled = value
        End Set
    End Property

    Public Property CancelButtonVisible() As Boolean
        Get
            Return blnCancelButtonVisible
        End Get
        Set(ByVal value As Boolean)
            blnCancelButtonVisible = value
        End Set
    End Property

    Public Property CallBackProcedureName() As String
        Get
            Return strCallBackProcedureName
        End Get
        Set(ByVal value As String)
            strCallBackProcedureName = value
        End Set
    End Property
    ''' <summary>
    ''' The form and DataCollectorObject must both be set first. A missing form returns silently; a
    ''' missing collector shows a message box and returns.
    ''' </summary>
    Public Sub ShowDialog()
        If objProgressDlg Is Nothing Then Exit Sub
        If objDataCollector Is Nothing Then
            MsgBox("DataCollectorObject property not set.")
            Exit Sub
        End If

        blnDialogShown = True
        objProgressDlg.gProcessingInfo = Me

        ' The constructor sets the caption to an empty string rather than Nothing, so the form's
        ' own title is replaced even when no caption was given.
        If IsNothing(strDialogCaption) = False Then objProgressDlg.Text = strDialogCaption
        ' Zero or negative keeps the designed size. For example, DialogWidth = 0 leaves Width
        ' unchanged, while 400 sets it.
        If intDialogWidth > 0 Then objProgressDlg.Width = intDialogWidth
        If intDialogHeight > 0 Then objProgressDlg.Height = intDialogHeight
        ' Returns only once the form is closed; DoEvents then lets queued window messages run.
        objProgressDlg.ShowDialog()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Public Sub CloseDialog()
        If objProgressDlg Is Nothing Then Exit Sub
        If blnDialogShown = False Then Exit Sub
        blnDialogShown = False
        objProgressDlg.Close()
    End Sub

    Public Sub New()
        blnCancelButtonEnabled = True
        blnCancelButtonVisible = True
        strDialogCaption = String.Empty
        intDialogHeight = 0
        intDialogWidth = 0
    End Sub
    ''' <summary>
    ''' Passes the cancel click to subscribers; the reporter itself does not close the form.
    ''' </summary>
    Private Sub CancelButtonClick() Handles objProgressDlg.OnCancelClicked
        If objProgressDlg Is Nothing Then Exit Sub
        RaiseEvent onReportCollectionCanceled()
    End Sub

    Public Sub SetReportDescription(ByVal strDescription As String)
        If objProgressDlg Is Nothing Then Exit Sub
        If blnDialogShown = False Then Exit Sub
        objProgressDlg.lblOverallProcessDescription.Text = strDescription
        objProgressDlg.lblOverallProcessDescription.Refresh()
    End Sub
    Public Sub SetReportItemDescription(ByVal strDescription As String)
        If objProgressDlg Is Nothing Then Exit Sub
        If blnDialogShown = False Then Exit Sub
        objProgressDlg.lblCurrentProcessDescription.Text = strDescription
        objProgressDlg.lblCurrentProcessDescription.Refresh()
    End Sub
    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
        If objProgressDlg Is Nothing Then Exit Sub
        If blnDialogShown = False Then Exit Sub
        ' The stored flag and the live button change together, so CancelButtonEnabled reports the
        ' last value applied while shown.
        blnCancelButtonEnabled = blnEnable
        objProgressDlg.cmdCancel.Enabled = blnEnable
    End Sub
    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        If objProgressDlg Is Nothing Then Exit Sub
        If blnDialogShown = False Then Exit Sub
        blnCancelButtonVisible = blnShow
        objProgressDlg.cmdCancel.Visible = blnShow
    End Sub
    Private blnOverallProgressLabelVisible As Boolean
    Private blnCurrentProgressLabelVisible As Boolean
    Private blnCancelButtonEnabled As Boolean
    Private blnCancelButtonVisible As Boolean
    Private objDataCollector As DataCollector
    Private strDialogCaption As String
    Private intDialogWidth As System.Int16
    Private intDialogHeight As System.Int16

    Public Delegate Sub ReportCancelledHandler()

End Class

End Namespace
