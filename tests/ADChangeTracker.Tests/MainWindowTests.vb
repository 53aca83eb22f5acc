Imports System.Reflection
Imports ADChangeTracker

''' <summary>
''' Runs the main window as ADChangeTracker's My.Application does (its default instance) on a
''' message loop, while a timer plays the user: it takes the given steps one by one (menu clicks),
''' steps each modal window it meets through its Next button and then closes it, and closes the
''' windows a step leaves open.
''' </summary>
Public Class MainWindowTests

    Private Shared ReadOnly Program As Assembly = GetType(mdiADCTracker).Assembly

    Friend Shared Function DefaultMainWindow() As mdiADCTracker
        Dim forms As Object = Program.GetType("ADChangeTracker.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Return CType(forms.GetType().GetProperty("mdiADCTracker").GetValue(forms), mdiADCTracker)
    End Function

    Private Class User
        Public Seen As New List(Of String)
        Public Errors As New List(Of Exception)
        Private ReadOnly _main As Form
        Private ReadOnly _steps As Queue(Of Action)
        Private ReadOnly _nexts As New Dictionary(Of Form, Integer)
        Private ReadOnly _timer As New Timer With {.Interval = 200}
        Private ReadOnly _deadline As Date = Now.AddMinutes(5)
        Private _busy As Boolean

        Public Sub New(ByVal main As Form, ByVal steps As IEnumerable(Of Action))
            _main = main
            _steps = New Queue(Of Action)(steps)
            AddHandler _timer.Tick, AddressOf Tick
            AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception)
            ' Stopped with its window, so that it plays no part in the next test's windows.
            AddHandler main.FormClosed, Sub(s, e) _timer.Stop()
            _timer.Start()
        End Sub

        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
            Dim dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
            If dialog IsNot Nothing Then
                Seen.Add(dialog.GetType().Name)
                Dim nextButton As Button = TryCast(dialog.Controls.Find("NextButton", True).FirstOrDefault(), Button)
                Dim count As Integer = 0
                _nexts.TryGetValue(dialog, count)
                _nexts(dialog) = count + 1
                If nextButton IsNot Nothing AndAlso nextButton.Enabled AndAlso count < 4 Then
                    dialog.BeginInvoke(New MethodInvoker(AddressOf nextButton.PerformClick))
                Else
                    dialog.Close()
                End If
            ElseIf Not _busy Then
                If _steps.Count = 0 OrElse Now > _deadline OrElse _main.IsDisposed Then
                    _timer.Stop()
                    If Not _main.IsDisposed Then _main.Close()
                    Return
                End If
                Dim [step] As Action = _steps.Dequeue()
                _busy = True
                _main.BeginInvoke(New MethodInvoker(Sub()
                                                        Try
                                                            [step]()
                                                        Catch ex As Exception
                                                            Errors.Add(ex)
                                                        End Try
                                                        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot _main).ToList()
                                                            Seen.Add(f.GetType().Name)
                                                            f.Close()
                                                        Next
                                                        _busy = False
                                                    End Sub))
            End If
        End Sub
    End Class

    Private Shared Function MenuItems(ByVal main As Form) As List(Of ToolStripItem)
        Dim items As New List(Of ToolStripItem)
        Dim walk As Action(Of ToolStripItemCollection) = Nothing
        walk = Sub(collection)
                   For Each item As ToolStripItem In collection
                       If Not item.Available OrElse TypeOf item Is ToolStripSeparator Then Continue For
                       Dim dropDown As ToolStripDropDownItem = TryCast(item, ToolStripDropDownItem)
                       If dropDown IsNot Nothing AndAlso dropDown.HasDropDownItems Then walk(dropDown.DropDownItems) Else items.Add(item)
                   Next
               End Sub
        For Each strip As ToolStrip In main.Controls.OfType(Of ToolStrip)()
            walk(strip.Items)
        Next
        Return items
    End Function

    ''' <summary>Shows one of the program's windows modally, made with the given arguments.</summary>
    Private Shared Function ShowWindow(ByVal typeName As String, ByVal ParamArray args As Object()) As Action
        Return Sub() CType(Activator.CreateInstance(Program.GetType(typeName), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, args, Nothing), Form).ShowDialog()
    End Function

    ''' <summary>Mono has no ServiceController (System.ServiceProcess throws NotImplementedException).</summary>
    Private Shared Function IsServiceControllerAbsence(ByVal ex As Exception) As Boolean
        Return TypeOf ex.GetBaseException() Is NotImplementedException AndAlso ex.GetBaseException().StackTrace.Contains("System.ServiceProcess")
    End Function

    <Fact>
    Public Sub RefusedLicenceClosesTheMainWindowAfterItsScreen()
        Product.giEvalFlag = 0
        Dim main As mdiADCTracker = DefaultMainWindow()
        Dim user As New User(main, New Action() {})
        Application.Run(main)
        Assert.NotEmpty(user.Seen)
        Assert.True(main.IsDisposed)
        Assert.Empty(user.Errors)
    End Sub

    <Fact>
    Public Sub LicensedMainWindowOpensTheWindowsOfItsMenus()
        Product.giEvalFlag = 2
        Product.gIsEvalPeriodExpired = False
        Product.LicenseType = "Standard"
        ' Without domain settings the start-up configuration wizard opens first.
        IO.File.Delete(Product.ApplicationSettingsPath(Utilities.DOMAIN_SETTINGS_FILE_NAME))
        Dim main As mdiADCTracker = DefaultMainWindow()
        Dim items As List(Of ToolStripItem) = MenuItems(main).Where(Function(i) i.Text.Replace("&", "") <> "Exit").OrderBy(Function(i) i.Text.StartsWith("&About")).ToList()
        Dim steps As List(Of Action) = items.Select(Function(i) New Action(AddressOf i.PerformClick)).ToList()
        ' The windows behind the listener-service check, which Mono's missing ServiceController stops:
        ' shown as the menus would show them.
        steps.InsertRange(steps.Count - 1, {ShowWindow("ADChangeTracker.AlertForm", "The service - 'ADCT Listener Service' is not installed.", 2),
            ShowWindow("ADChangeTracker.frmService", "ADCT Listener Service"), ShowWindow("ADChangeTracker.Configuration.ServiceAlertsForm"),
            ShowWindow("ADChangeTracker.Configuration.CheckForChangesWizardForm"), ShowWindow("ADChangeTracker.SearchReportsForm"), ShowWindow("ADChangeTracker.SearchEventsReportsForm")})
        Dim user As New User(main, steps)
        Application.Run(main)
        Assert.Empty(user.Errors.Where(Function(ex) Not IsServiceControllerAbsence(ex)))
        For Each window As String In {"ConfigurationWizardForm", "frmChangeReports", "SearchDialog", "SearchEventsForm", "frmTaskManager", "frmProfileManagerDialog", "ConfigurationSettingsForm", "TipsForm",
                                      "AlertForm", "frmService", "ServiceAlertsForm", "CheckForChangesWizardForm", "SearchReportsForm", "SearchEventsReportsForm"}
            Assert.Contains(window, user.Seen)
        Next
        ' The last step, About, shows the refusing licence screen, after which the window closes.
        Assert.True(main.IsDisposed)
    End Sub

End Class
