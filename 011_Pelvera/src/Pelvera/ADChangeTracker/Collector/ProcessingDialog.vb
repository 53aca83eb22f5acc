' Wraps one progress form that reports a long collection run. A caller assigns the form through
' ProgressDialog, calls ShowDialog, and then updates labels and the cancel button. CloseDialog
' ends the cycle. The flag gblnISDialogShownFirstTime is set by ShowDialog and cleared by
' CloseDialog, and every setter does nothing while it is false. A cancel click on the form is
' re-raised as onReportCollectionCanceled. ISScheduleMode decides whether ShowDialog shows the
' form modeless and returns, or shows it modally and blocks until the form closes.
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Utility
Namespace Pelvera.ADChangeTracker.Collector
    Public Class ProcessingDialog
        Private Const CALLBACK_PROCEDURE_NAME As String = "PrepareReport"
        ''' <summary>
        ''' The flag is true between ShowDialog and CloseDialog. ShowDialog also reads it to decide
        ''' whether to reuse the current form or replace it.
        ''' </summary>
        Private gblnISDialogShownFirstTime As Boolean = False

        Public Event onReportCollectionCanceled()
        ''' <summary>
        ''' Because the field is WithEvents, assigning a new form in ShowDialog moves the Handles
        ''' binding onto the new form automatically.
        ''' </summary>
        WithEvents objProgressDlg As frmProgressDialog
        Dim gblnDialogLoaded As Boolean
        Dim gblnEnableCancelButton As Boolean = True
        Dim gblnShowCancelButton As Boolean = True
        Private gobjDataCollector As Object
        Dim gblnScheduleMode As Boolean
        Public Event SearchCompleted()

        ''' <summary>
        ''' The click is only forwarded; the wrapper does not close the form itself.
        ''' </summary>
        Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked

            If objProgressDlg IsNot Nothing Then
                RaiseEvent onReportCollectionCanceled()

            End If

        End Sub


        Public Sub SetReportDescription(ByVal strDescription As String)
            If objProgressDlg IsNot Nothing Then
                ' Text set before the first show or after CloseDialog is dropped without error.
                If gblnISDialogShownFirstTime = True Then
                    objProgressDlg.lblOverallProcessDescription.Text = strDescription
                    objProgressDlg.lblOverallProcessDescription.Refresh()
                End If
            End If
        End Sub

        Public Sub SetReportItemDescription(ByVal strDescription As String)
            If objProgressDlg IsNot Nothing Then
                If gblnISDialogShownFirstTime = True Then
                    objProgressDlg.lblCurrentProcessDescription.Text = strDescription
                    objProgressDlg.lblCurrentProcessDescription.Refresh()
                End If
            End If
        End Sub

        Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
            If objProgressDlg IsNot Nothing Then
                If gblnISDialogShownFirstTime = True Then
                    ' The stored flag changes only while the form is shown. The
                    ' CancelButtonEnabled setter changes it without touching the button.
                    gblnEnableCancelButton = blnEnable
                    objProgressDlg.cmdCancel.Enabled = blnEnable
                End If
            End If
        End Sub

        Public Sub ShowCancelButton(ByVal blnShow As Boolean)
            If objProgressDlg IsNot Nothing Then
                If gblnISDialogShownFirstTime = True Then
                    gblnShowCancelButton = blnShow
                    objProgressDlg.cmdCancel.Visible = blnShow
                End If
            End If
        End Sub

        Public Function GetCancelDialogHWND() As Integer
            ' The result stays 0 when there is no form or it is not currently shown.
            GetCancelDialogHWND = 0
            If objProgressDlg IsNot Nothing Then
                If gblnISDialogShownFirstTime = True Then
                    ' Reading Handle forces the window handle to be created if the form has none
                    ' yet.
                    GetCancelDialogHWND = objProgressDlg.Handle.ToInt32
                End If
            End If
        End Function

        Public Function GetCancelButtonHWND() As Integer
            GetCancelButtonHWND = 0
            If objProgressDlg IsNot Nothing Then
                If gblnISDialogShownFirstTime = True Then
                    GetCancelButtonHWND = objProgressDlg.cmdCancel.Handle.ToInt32
                End If
            End If
        End Function

        Public Sub ShowDialog()
            If objProgressDlg Is Nothing Then
                Exit Sub
            End If
            ' First show: the form is reused unless closing it disposed it. Repeat show without
            ' CloseDialog: the open form is closed and a fresh one is built.
            If gblnISDialogShownFirstTime = False Then
                gblnISDialogShownFirstTime = True
                ' A modeless form closed by CloseDialog is disposed and cannot be shown again.
                If objProgressDlg.IsDisposed Then
                    objProgressDlg = New frmProgressDialog
                End If
            Else
                objProgressDlg.Close()
                Dim obj As frmProgressDialog
                obj = New frmProgressDialog
                objProgressDlg = obj
            End If

            ' Gives the form a reference back to this wrapper before it is displayed.
            objProgressDlg.gProcessingInfo = Me
            If gblnScheduleMode = True Then
                objProgressDlg.Show()
            Else
                ' A modal show blocks here, so code after ShowDialog runs only once the form has
                ' closed.
                objProgressDlg.ShowDialog()
            End If

            ' Pumps pending messages so a modeless form can paint before control returns to the
            ' caller.
            System.Windows.Forms.Application.DoEvents()
        End Sub

        Public Sub CloseDialog()
            If objProgressDlg Is Nothing Then
                Exit Sub
            End If
            If gblnISDialogShownFirstTime = True Then
                ' Clearing the flag first sends the next ShowDialog down the first-show path,
                ' which replaces a disposed form.
                gblnISDialogShownFirstTime = False
                objProgressDlg.Close()
            End If
        End Sub

        Public Property ProgressDialog() As Object
            Get
                ProgressDialog = objProgressDlg
            End Get
            Set(ByVal value As Object)
                ' CType throws InvalidCastException for any object that is not a
                ' frmProgressDialog. Nothing is accepted.
                objProgressDlg = CType(value, Pelvera.ADChangeTracker.Collector.frmProgressDialog)
            End Set
        End Property

        Public Property DataCollectorObject() As Object
            Get
                DataCollectorObject = gobjDataCollector
            End Get
            Set(ByVal value As Object)
                gobjDataCollector = value
            End Set
        End Property

        Public Property CancelButtonEnabled() As Boolean
            Get
                CancelButtonEnabled = gblnEnableCancelButton
            End Get
            Set(ByVal value As Boolean)
                gblnEnableCancelButton = value
            End Set
        End Property

        Public Property CancelButtonVisible() As Boolean
            Get
                CancelButtonVisible = gblnShowCancelButton
            End Get
            Set(ByVal value As Boolean)
                gblnShowCancelButton = value
            End Set
        End Property

        Public ReadOnly Property CallBackProcedureName() As String
            Get
                CallBackProcedureName = "PrepareReport"
            End Get
        End Property

        ''' <summary>
        ''' This must be set before ShowDialog, which reads it once to pick a modal or modeless
        ''' show.
        ''' </summary>
        Public Property ISScheduleMode() As Boolean
            Get
                Return gblnScheduleMode
            End Get
            Set(ByVal value As Boolean)
                gblnScheduleMode = value
            End Set
        End Property
    End Class
End Namespace
