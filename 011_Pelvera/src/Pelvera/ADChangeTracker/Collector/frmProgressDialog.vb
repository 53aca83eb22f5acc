' Shows a progress dialog that runs a data-collection method on a background thread when it is
' first activated, then reports the outcome in a message box. The caller must set gProcessingInfo
' before showing the form. It supplies the target object, the name of a public parameterless
' method to invoke, and whether Cancel is enabled. The Activated handler starts the worker only
' once, guarded by gShownOnce, which Load resets. Cancel requests cancellation, raises
' OnCancelClicked and closes the form, while RunWorkerCompleted reports cancellation, an error or
' the returned value.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System
Imports Pelvera.ADChangeTracker.Common.Types
Namespace Pelvera.ADChangeTracker.Collector
Public Class frmProgressDialog
    Public Delegate Sub OnCancelClickedEventHandler() ' Declare a delegate
    Public Event OnCancelClicked As OnCancelClickedEventHandler 'event

    Private Sub cmdOKAY_Click(ByVal EventSender As System.Object, ByVal EventArgs As System.EventArgs)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    Dim gShownOnce As Boolean
    Public gProcessingInfo As ProcessingDialog  'object
    Private Sub cmdCancel_Click(ByVal EventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Cancellation is only a request. Unless the invoked method checks the worker itself,
        ' DoWork sees the flag only after that method returns.
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        Me.BackgroundWorker1.CancelAsync()
        RaiseEvent OnCancelClicked()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmProgressBar_Activated(ByVal o As Object, _
                    ByVal args As EventArgs) _
                Handles Me.Activated
        If gShownOnce Then
            Exit Sub
        End If
        gShownOnce = True
        If gProcessingInfo.CancelButtonEnabled = False Then
            Me.cmdCancel.Enabled = False
        End If
        Me.Refresh()
        Me.Cursor = Cursors.Default
        ' Pending paint messages are processed so the dialog is drawn before work begins.
        Application.DoEvents()
        Me.BackgroundWorker1.RunWorkerAsync()

    End Sub

    Private Sub frmProgressDialog_Load(ByVal o As Object, _
                             ByVal args As EventArgs) _
            Handles Me.Load
        gShownOnce = False
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal o As Object, _
        ByVal object_DoWorkEventArgs As DoWorkEventArgs) _
        Handles BackgroundWorker1.DoWork
        Dim lBGWorker As BackgroundWorker
        lBGWorker = CType(o, BackgroundWorker)
        Dim lStringDummy As String
        lStringDummy = gProcessingInfo.CallBackProcedureName
        Dim lType As Type
        Dim lMethodInfo As System.Reflection.MethodInfo
        lType = gProcessingInfo.DataCollectorObject.GetType
        ' GetMethod matches only a public method with this exact name. If none exists, Invoke
        ' fails, and RunWorkerCompleted receives that failure as e.Error.
        lMethodInfo = lType.GetMethod(gProcessingInfo.CallBackProcedureName)
        Try
            object_DoWorkEventArgs.Result = lMethodInfo.Invoke(gProcessingInfo.DataCollectorObject, Nothing)
        Catch ex As System.Reflection.TargetInvocationException When ex.InnerException IsNot Nothing
            ' Rethrowing the inner exception makes the error message show the collector's own
            ' failure rather than the reflection wrapper.
            Throw ex.InnerException
        End Try
        If lBGWorker.CancellationPending Then
            object_DoWorkEventArgs.Cancel = True
        End If
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal o As Object, _
        ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
        Handles BackgroundWorker1.RunWorkerCompleted

        If e.Cancelled Then
            MessageBox.Show("Operation was canceled")
        ElseIf e.Error IsNot Nothing Then
            Dim lStringDemo As String
            lStringDemo = String.Format("An error occurred: {0}", e.Error.Message)
            MessageBox.Show(lStringDemo)
        Else
            Dim lResultMessage As String
            lResultMessage = String.Format("Result = {0}", e.Result)
            MessageBox.Show(lResultMessage)
        End If
    End Sub
End Class
End Namespace
