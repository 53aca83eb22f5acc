Imports System.Threading

Namespace Global.Pelvera.Windows.Application.UI

    ''' <summary>A wizard page: a user control that a NavigatorBase shows in its panel.</summary>
    Public Class FormView
        Inherits UserControl

        ''' <summary>
        ''' One error provider per view, reachable from subclasses and the rest of the assembly for
        ''' marking invalid fields.
        ''' </summary>
        Protected Friend FormViewError As New ErrorProvider()

        Public Sub New(ByVal viewName As String)
        End Sub

        Public Property Title As String
        Public Property Description As String
        ''' <summary>
        ''' Set by the view when its data changes; Commit carries it into NavigatorBase.IsDirty
        ''' before Save clears it.
        ''' </summary>
        Public Property IsDirty As Boolean
        ''' <summary>
        ''' Set by NavigatorBase.ActivateView before the view is docked into the panel.
        ''' </summary>
        Public Property Navigator As NavigatorBase

        ''' <summary>
        ''' Shadows hides Control.Validate; NavigatorBase calls it through a FormView reference, so
        ''' overrides here decide whether a move is allowed. The base accepts everything.
        ''' </summary>
        Public Overridable Shadows Function Validate() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' The base only clears IsDirty; the navigator has already read the flag when it calls
        ''' Save.
        ''' </summary>
        Public Overridable Sub Save()
            IsDirty = False
        End Sub
    End Class

    ''' <summary>
    ''' A view may implement this next to FormView; Navigate finds it with TryCast, and of its
    ''' members only ValidateOnBack changes what Navigate does.
    ''' </summary>
    Public Interface IWizardViewTransition
        ReadOnly Property SupportsCancel As Boolean
        ReadOnly Property SupportsFinish As Boolean
        ReadOnly Property SupportsBack As Boolean
        ReadOnly Property SupportsNext As Boolean
        ''' <summary>
        ''' When True, moving back validates and saves the view first and is refused if validation
        ''' fails; otherwise back leaves without saving.
        ''' </summary>
        ReadOnly Property ValidateOnBack As Boolean
    End Interface

    Public Class ViewActivatedEventArgs
        Inherits EventArgs
        Public Sub New(ByVal currentStep As Integer, ByVal maxStep As Integer, ByVal view As FormView)
            Me.CurrentStep = currentStep
            Me.MaxStep = maxStep
            Me.View = view
        End Sub
        ''' <summary>Zero-based place of the view in the view list; -1 when it is not listed.</summary>
        Public ReadOnly Property CurrentStep As Integer
        ''' <summary>
        ''' ViewList.Count, so CurrentStep runs from 0 to MaxStep - 1: the third of four views gives
        ''' 2 and 4.
        ''' </summary>
        Public ReadOnly Property MaxStep As Integer
        Public ReadOnly Property View As FormView
    End Class

    Public Class NavigationStateInfo
        ''' <summary>
        ''' Name of the view on screen; empty until the first view is activated.
        ''' </summary>
        Public Property ViewName As String = String.Empty
    End Class

    ''' <summary>
    ''' Walks the view names in ViewList, creating each page afresh when it is shown (so a page's
    ''' Load runs on every visit) and docking it in the container panel.
    ''' </summary>
    Public MustInherit Class NavigatorBase
        ''' <summary>
        ''' Host panel: views are added to and removed from it, but it is never disposed here.
        ''' </summary>
        Private ReadOnly _panel As Panel
        ''' <summary>
        ''' The view on screen; the navigator disposes it when the next one replaces it.
        ''' </summary>
        Private _view As FormView

        ''' <summary>
        ''' Raised after every view change and on SendInvalidateRequest, so a host can refresh its
        ''' buttons and step display.
        ''' </summary>
        Public Event ViewActivated(ByVal sender As Object, ByVal e As ViewActivatedEventArgs)

        Public Sub New(ByVal containerPanel As Panel)
            _panel = containerPanel
        End Sub

        ''' <summary>
        ''' View names in order, filled by an Initialize override. Lookups take the first match, so
        ''' a repeated name resolves to its first position.
        ''' </summary>
        Protected ReadOnly Property ViewList As New LinkedList(Of String)
        Public ReadOnly Property NavigationState As New NavigationStateInfo
        ''' <summary>
        ''' Commit only ORs views' flags into it, so once True it stays True until the host resets
        ''' it.
        ''' </summary>
        Public Property IsDirty As Boolean

        Protected Overridable Sub Initialize()
        End Sub

        ''' <summary>
        ''' Called on every activation; returning Nothing cancels the move and keeps the current
        ''' view.
        ''' </summary>
        Protected MustOverride Function CreateFormView(ByVal viewName As String) As FormView

        ''' <summary>Runs after the current view was validated and saved, before moving on.</summary>
        Protected Overridable Sub Validate()
        End Sub

        Public ReadOnly Property NextViewName As String
            Get
                Dim node As LinkedListNode(Of String) = ViewList.Find(NavigationState.ViewName)
                ' Empty when the current view is the last one or its name is not in ViewList.
                If node Is Nothing OrElse node.Next Is Nothing Then Return String.Empty
                Return node.Next.Value
            End Get
        End Property

        Public ReadOnly Property PreviousViewName As String
            Get
                Dim node As LinkedListNode(Of String) = ViewList.Find(NavigationState.ViewName)
                ' Empty when the current view is the first one or its name is not in ViewList.
                If node Is Nothing OrElse node.Previous Is Nothing Then Return String.Empty
                Return node.Previous.Value
            End Get
        End Property

        Public Sub StartNavigation()
            ' Clearing before Initialize lets navigation restart without the names being added
            ' twice; with an empty list no view is activated.
            ViewList.Clear()
            Initialize()
            If ViewList.Count > 0 Then ActivateView(ViewList.First.Value)
        End Sub

        ''' <summary>"next", "back" or "finish". False when the move is refused.</summary>
        Public Function Navigate(ByVal direction As String) As Boolean
            ' Nothing to leave before StartNavigation has shown a view.
            If _view Is Nothing Then Return False
            ' Case-insensitive; unknown directions fall through to False.
            Select Case direction.ToLowerInvariant()
                Case "next"
                    ' Commit runs before the end check, so Next on the last view still validates
                    ' and saves it, then returns False.
                    If Not Commit() OrElse NextViewName = String.Empty Then Return False
                    ActivateView(NextViewName)
                    Return True
                Case "back"
                    Dim transition As IWizardViewTransition = TryCast(_view, IWizardViewTransition)
                    ' Back skips validation unless the view implements IWizardViewTransition with
                    ' ValidateOnBack set.
                    If transition IsNot Nothing AndAlso transition.ValidateOnBack AndAlso Not Commit() Then Return False
                    If PreviousViewName = String.Empty Then Return False
                    ActivateView(PreviousViewName)
                    Return True
                Case "finish"
                    ' Finish saves the current view and stays on it.
                    Return Commit()
            End Select
            Return False
        End Function

        ''' <summary>Asks the host to read the view's transition flags again.</summary>
        Public Sub SendInvalidateRequest(ByVal view As FormView)
            ' Requests for a view that has already been replaced are ignored.
            If view Is _view Then OnViewActivated()
        End Sub

        Private Function Commit() As Boolean
            ' A failed Validate stops here: nothing is saved and the view stays.
            If Not _view.Validate() Then Return False
            ' Read before Save, which clears the view's flag.
            IsDirty = IsDirty Or _view.IsDirty
            _view.Save()
            ' The navigator's own Validate hook runs last, once the view is saved.
            Validate()
            Return True
        End Function

        Private Sub ActivateView(ByVal viewName As String)
            ' Created before the old view is removed, so a Nothing result changes nothing.
            Dim view As FormView = CreateFormView(viewName)
            If view Is Nothing Then Return
            view.Navigator = Me
            view.Dock = DockStyle.Fill
            If _view IsNot Nothing Then
                ' The old view is disposed, so whatever Save did not store from it is gone.
                _panel.Controls.Remove(_view)
                _view.Dispose()
            End If
            _view = view
            ' Updated before OnViewActivated, which finds the step number by this name.
            NavigationState.ViewName = viewName
            _panel.Controls.Add(view)
            OnViewActivated()
        End Sub

        Private Sub OnViewActivated()
            ' Counts nodes up to the current name: with views A, B, C and B showing this gives 1;
            ' a name not in the list gives -1.
            Dim stepIndex As Integer = 0
            Dim node As LinkedListNode(Of String) = ViewList.First
            While node IsNot Nothing AndAlso node.Value <> NavigationState.ViewName
                stepIndex += 1
                node = node.Next
            End While
            If node Is Nothing Then stepIndex = -1
            RaiseEvent ViewActivated(Me, New ViewActivatedEventArgs(stepIndex, ViewList.Count, _view))
        End Sub
    End Class

    Public Delegate Sub ProcessStatusCallback()

    Public Class ProcessStatusUpdateEventArgs
        Inherits EventArgs
        Public Sub New(ByVal statusText As String)
            Me.StatusText = statusText
        End Sub
        ''' <summary>
        ''' With the one-argument constructor PercentageCompleted stays 0.
        ''' </summary>
        Public Sub New(ByVal statusText As String, ByVal percentageCompleted As Integer)
            Me.StatusText = statusText
            Me.PercentageCompleted = percentageCompleted
        End Sub
        Public ReadOnly Property StatusText As String
        Public ReadOnly Property PercentageCompleted As Integer
    End Class

    Public Interface IProcessStatusUpdatable
        Event ProcessStatusUpdate(ByVal sender As Object, ByVal e As ProcessStatusUpdateEventArgs)
    End Interface

    Public Class ProcessStartEventArgs
        Inherits EventArgs
        Public Sub New(ByVal processName As String)
            Me.ProcessName = processName
        End Sub
        Public ReadOnly Property ProcessName As String
    End Class

    ''' <summary>
    ''' StartProcess shows a modal progress dialog and raises ProcessStart on a worker thread; it
    ''' returns when the handlers are done. Status updates may come from any thread.
    ''' </summary>
    Public Class ProcessStatusUpdater
        ''' <summary>
        ''' Handlers run on the worker thread, so they should reach the dialog only through
        ''' OnProcessStatusUpdate or the properties, which pass changes to the UI thread.
        ''' </summary>
        Public Event ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs)

        Private _canCancel As Boolean
        Private _marqueeStyle As Boolean
        ''' <summary>
        ''' Set by the worker when the handlers finish; the dialog's Activated and FormClosing
        ''' handlers read it on the UI thread.
        ''' </summary>
        Private _done As Boolean
        ''' <summary>
        ''' The dialog while StartProcess runs, Nothing otherwise; OnDialog drops updates while it
        ''' is Nothing.
        ''' </summary>
        Private _dialog As Form
        Private _label As Label
        Private _bar As ProgressBar

        Public Sub New(ByVal canCancel As Boolean)
            _canCancel = canCancel
        End Sub

        ''' <summary>Whether the user may close the dialog before the process ends.</summary>
        Public Property CanCancel As Boolean
            Get
                Return _canCancel
            End Get
            Set(ByVal value As Boolean)
                _canCancel = value
                ' With no dialog showing only the field changes, and StartProcess applies it to
                ' the next dialog.
                OnDialog(Sub() _dialog.ControlBox = value)
            End Set
        End Property

        Public Property MarqueeStyle As Boolean
            Get
                Return _marqueeStyle
            End Get
            Set(ByVal value As Boolean)
                _marqueeStyle = value
                OnDialog(Sub() _bar.Style = If(value, ProgressBarStyle.Marquee, ProgressBarStyle.Continuous))
            End Set
        End Property

        ''' <summary>
        ''' Callable from the worker thread; OnDialog carries the change over to the dialog's
        ''' thread.
        ''' </summary>
        Public Sub OnProcessStatusUpdate(ByVal statusText As String)
            OnDialog(Sub() _label.Text = statusText)
        End Sub

        Public Sub OnProcessStatusUpdate(ByVal statusText As String, ByVal percentageCompleted As Integer)
            OnDialog(Sub()
                         _label.Text = statusText
                         ' ProgressBar.Value throws outside its range, 0 to 100 by default;
                         ' through Invoke that exception reaches the caller.
                         _bar.Value = percentageCompleted
                     End Sub)
        End Sub

        Public Sub StartProcess(ByVal owner As IWin32Window, ByVal processName As String, ByVal argument As Object)
            ' An exception from a handler is kept here and thrown again on the calling thread once
            ' the dialog has closed.
            Dim failure As Exception = Nothing
            ' Without ControlBox the user has no close button, in step with the FormClosing check.
            Dim dialog As New Form With {.FormBorderStyle = FormBorderStyle.FixedDialog, .ControlBox = _canCancel, .ShowInTaskbar = False,
                .StartPosition = If(owner Is Nothing, FormStartPosition.CenterScreen, FormStartPosition.CenterParent),
                .ClientSize = New System.Drawing.Size(400, 80), .Text = System.Windows.Forms.Application.ProductName}
            _label = New Label With {.Location = New System.Drawing.Point(12, 12), .Size = New System.Drawing.Size(376, 30)}
            _bar = New ProgressBar With {.Location = New System.Drawing.Point(12, 48), .Size = New System.Drawing.Size(376, 18),
                .Style = If(_marqueeStyle, ProgressBarStyle.Marquee, ProgressBarStyle.Continuous)}
            dialog.Controls.Add(_label)
            dialog.Controls.Add(_bar)
            ' Reset so the same updater can run another process.
            _done = False
            Dim worker As New Thread(Sub()
                                         Try
                                             RaiseEvent ProcessStart(Me, New ProcessStartEventArgs(processName))
                                         Catch ex As Exception
                                             failure = ex
                                         Finally
                                             ' Set before the close is posted, so FormClosing lets
                                             ' it through.
                                             _done = True
                                             Try
                                                 ' BeginInvoke posts the close to the UI thread
                                                 ' without making the worker wait for it.
                                                 dialog.BeginInvoke(New MethodInvoker(AddressOf dialog.Close))
                                             Catch ex As InvalidOperationException
                                                 ' The user closed the dialog already (CanCancel).
                                             End Try
                                         End Try
                                     End Sub)
            ' A background thread does not keep the application alive if the user cancels while
            ' the work goes on.
            worker.IsBackground = True
            ' Started only once the dialog is shown, so its window handle exists when the worker's
            ' Invoke or BeginInvoke needs it.
            AddHandler dialog.Shown, Sub() worker.Start()
            ' Mono ignores a close while another modal window is still the active one (work that ends before
            ' the window manager has activated the dialog); the dialog then closes once it is activated.
            AddHandler dialog.Activated, Sub() If _done Then dialog.Close()
            ' The dialog closes only once the work is done, unless cancelling is allowed; a cancel
            ' returns from ShowDialog while the worker keeps running.
            AddHandler dialog.FormClosing, Sub(s, e) e.Cancel = Not (_done OrElse _canCancel)
            _dialog = dialog
            ' Blocks this thread until the dialog closes, while the dialog's message loop keeps
            ' serving the worker's updates.
            dialog.ShowDialog(owner)
            ' Cleared so that updates from a worker still running after a cancel are dropped.
            _dialog = Nothing
            If failure IsNot Nothing Then Throw failure
        End Sub

        Private Sub OnDialog(ByVal action As MethodInvoker)
            ' Read once into a local, since StartProcess may set _dialog to Nothing meanwhile.
            Dim dialog As Form = _dialog
            If dialog Is Nothing OrElse dialog.IsDisposed Then Return
            ' Invoke waits until the UI thread has applied the change; on the UI thread the action
            ' runs directly.
            If dialog.InvokeRequired Then dialog.Invoke(action) Else action()
        End Sub
    End Class

End Namespace
