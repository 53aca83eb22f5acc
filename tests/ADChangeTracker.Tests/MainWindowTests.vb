Imports System.Reflection
Imports ADChangeTracker

''' <summary>
''' Runs the main window as ADChangeTracker's My.Application does (its default instance) on a
''' message loop, while a timer plays the user: it takes the given steps one by one (menu clicks),
''' plays a modal window its part where the test gives one, else steps it through its Next button
''' and then closes it, waits for the windows that close themselves, and closes the windows a step
''' leaves open.
''' </summary>
Public Class MainWindowTests

    Private Shared ReadOnly Program As Assembly = GetType(mdiADCTracker).Assembly

    ''' <summary>
    ''' My.MyProject.Forms is Friend, so it is reached by reflection; its mdiADCTracker property is
    ''' VB's default instance, which is created again once the previous one is disposed, so each
    ''' test gets a fresh main window.
    ''' </summary>
    Friend Shared Function DefaultMainWindow() As mdiADCTracker
        Dim forms As Object = Program.GetType("ADChangeTracker.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Return CType(forms.GetType().GetProperty("mdiADCTracker").GetValue(forms), mdiADCTracker)
    End Function

    ''' <summary>
    ''' Plays the user from a Windows Forms timer, whose Tick runs on the UI thread and keeps firing
    ''' inside the message loop of any modal dialog, so dialogs opened by a step are driven while
    ''' that step is still blocked in ShowDialog.
    ''' </summary>
    Private Class User
        ''' <summary>
        ''' Type names of the windows met, added again on each tick that sees them.
        ''' </summary>
        Public Seen As New List(Of String)
        ''' <summary>
        ''' Exceptions from steps and from unhandled UI-thread exceptions, so that tests assert on
        ''' them instead of crashing the loop.
        ''' </summary>
        Public Errors As New List(Of Exception)
        ''' <summary>
        ''' Keyed by window type name: the action that plays that window, run once for each window
        ''' instance.
        ''' </summary>
        Public Plays As New Dictionary(Of String, Action(Of Form))
        ''' <summary>
        ''' Type names of windows that are only recorded and left to close by themselves.
        ''' </summary>
        Public Waits As New List(Of String)
        Private ReadOnly _main As Form
        Private ReadOnly _steps As Queue(Of Action)
        ''' <summary>
        ''' Per dialog instance, the number of Next clicks made; its presence also marks a played
        ''' dialog as already played.
        ''' </summary>
        Private ReadOnly _nexts As New Dictionary(Of Form, Integer)
        Private ReadOnly _timer As New Timer With {.Interval = 200}
        Private ReadOnly _deadline As Date = Now.AddMinutes(5)
        ''' <summary>
        ''' True while a step's queued delegate has not finished, so that no further step is
        ''' dequeued meanwhile.
        ''' </summary>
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

        ''' <summary>
        ''' Each tick does one thing, in this order: it records a waited dialog, starts a play,
        ''' steps or closes any other dialog, or else runs the next step.
        ''' </summary>
        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
            ' OpenForms keeps the order of opening, so the last visible modal is the top of any
            ' stack of dialogs.
            Dim dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
            If dialog IsNot Nothing AndAlso Waits.Contains(dialog.GetType().Name) Then
                If Not Seen.Contains(dialog.GetType().Name) Then Seen.Add(dialog.GetType().Name)
            ElseIf dialog IsNot Nothing AndAlso Plays.ContainsKey(dialog.GetType().Name) AndAlso Not _nexts.ContainsKey(dialog) Then
                Seen.Add(dialog.GetType().Name)
                _nexts(dialog) = 0
                ' BeginInvoke runs the play after this Tick returns rather than inside the timer
                ' handler.
                dialog.BeginInvoke(New MethodInvoker(Sub() Plays(dialog.GetType().Name)(dialog)))
            ElseIf dialog IsNot Nothing Then
                Seen.Add(dialog.GetType().Name)
                Dim nextButton As Button = TryCast(dialog.Controls.Find("NextButton", True).FirstOrDefault(), Button)
                Dim count As Integer = 0
                _nexts.TryGetValue(dialog, count)
                _nexts(dialog) = count + 1
                ' Up to four Next clicks per dialog: the count read is 0 to 3 on the first four
                ' ticks, and on the fifth, or as soon as Next is missing or disabled, the dialog
                ' is closed.
                If nextButton IsNot Nothing AndAlso nextButton.Enabled AndAlso count < 4 Then
                    dialog.BeginInvoke(New MethodInvoker(AddressOf nextButton.PerformClick))
                Else
                    dialog.Close()
                End If
            ElseIf Not _busy Then
                ' Ending the steps, passing the deadline or losing the window stops the timer, and
                ' closing the main window ends Application.Run.
                If _steps.Count = 0 OrElse Now > _deadline OrElse _main.IsDisposed Then
                    _timer.Stop()
                    If Not _main.IsDisposed Then _main.Close()
                    Return
                End If
                Dim [step] As Action = _steps.Dequeue()
                _busy = True
                ' The step runs on the window's thread; a step that shows a dialog blocks here
                ' until ticks close it. Every window other than the main one is then closed, and
                ' only after that is _busy cleared, so each step starts with the main window
                ' alone.
                _main.BeginInvoke(New MethodInvoker(Sub()
                                                        Try
                                                            [step]()
                                                        Catch ex As Exception
                                                            Errors.Add(ex)
                                                        End Try
                                                        ' Copied with ToList because closing a form changes
                                                        ' OpenForms during the loop.
                                                        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot _main).ToList()
                                                            Seen.Add(f.GetType().Name)
                                                            f.Close()
                                                        Next
                                                        _busy = False
                                                    End Sub))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Collects the clickable items of every ToolStrip that is a direct control of the window,
    ''' menus included: available items that have drop-down children are descended into, not
    ''' collected, and separators are skipped.
    ''' </summary>
    Private Shared Function MenuItems(ByVal main As Form) As List(Of ToolStripItem)
        Dim items As New List(Of ToolStripItem)
        ' Declared first and assigned after, so that the lambda can call itself.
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
        ' Builds an action for queuing as a step; the constructor, public or not, is chosen by the
        ' given arguments, and ShowDialog blocks until the User closes the window.
        Return Sub() CType(Activator.CreateInstance(Program.GetType(typeName), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, args, Nothing), Form).ShowDialog()
    End Function

    ''' <summary>Clicks the menu or toolbar item of that name.</summary>
    Private Shared Function Click(ByVal main As Form, ByVal name As String) As Action
        ' The item is looked up when the step runs; if none has the name, First throws inside the
        ' step and the exception lands in User.Errors.
        Return Sub() MenuItems(main).First(Function(i) i.Name = name).PerformClick()
    End Function

    Private Shared Function Button(ByVal window As Form, ByVal name As String) As Button
        Return window.Controls.Find(name, True).OfType(Of Button).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Only an unset variable gives the fallback; a variable set to an empty string is returned as
    ''' empty.
    ''' </summary>
    Friend Shared Function Setting(ByVal name As String, ByVal fallback As String) As String
        Return If(Environment.GetEnvironmentVariable(name), fallback)
    End Function

    ''' <summary>Gives the account a new description in the directory, so that the next snapshot finds a change.</summary>
    Friend Shared Sub ChangeDescription(ByVal account As String, ByVal description As String)
        Dim directory As New DirectoryServices.DirectoryEntry("LDAP://" & Setting("SECURITY_AD_HOST", "localhost") & "/DC=example,DC=test", Setting("SECURITY_AD_USER", "EXAMPLE\Administrator"), Setting("SECURITY_AD_PASSWORD", "Security#1"))
        ' The account is found by sAMAccountName under the domain root; if none matches, FindOne
        ' returns Nothing and the call fails there.
        Dim entry As DirectoryServices.DirectoryEntry = New DirectoryServices.DirectorySearcher(directory, "(sAMAccountName=" & account & ")").FindOne().GetDirectoryEntry()
        entry.Properties("description").Value = description
        entry.CommitChanges()
    End Sub

    <Fact>
    Public Sub RefusedLicenceClosesTheMainWindowAfterItsScreen()
        ' With no steps, the first idle tick closes the window; the test expects the program's own
        ' start-up to have shown a window by then and the main window to be disposed.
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
        ' Without domain settings the start-up configuration wizard opens first.
        IO.File.Delete(Product.ApplicationSettingsPath(Utilities.DOMAIN_SETTINGS_FILE_NAME))
        Dim main As mdiADCTracker = LicensedMainWindow()
        ' All leaf items except Exit, with those whose text starts with &About moved last; OrderBy
        ' is stable, so the rest keep their menu order.
        Dim items As List(Of ToolStripItem) = MenuItems(main).Where(Function(i) i.Text.Replace("&", "") <> "Exit").OrderBy(Function(i) i.Text.StartsWith("&About")).ToList()
        Dim steps As List(Of Action) = items.Select(Function(i) New Action(AddressOf i.PerformClick)).ToList()
        ' Inserted before the last step, so the two search windows are shown just before About;
        ' with n items they take indices n-1 and n, and About moves to n+1.
        steps.InsertRange(steps.Count - 1, {ShowWindow("ADChangeTracker.SearchReportsForm"), ShowWindow("ADChangeTracker.SearchEventsReportsForm")})
        Dim user As New User(main, steps)
        Application.Run(main)
        Assert.Empty(user.Errors)
        ' AlertForm: Track Changes finds the listener service installed but stopped.
        For Each window As String In {"ConfigurationWizardForm", "frmChangeReports", "SearchDialog", "SearchEventsForm", "frmTaskManager", "frmProfileManagerDialog", "ConfigurationSettingsForm", "TipsForm",
                                      "AlertForm", "frmService", "ServiceAlertsForm", "SearchReportsForm", "SearchEventsReportsForm"}
            Assert.Contains(window, user.Seen)
        Next
        ' The last step, About, shows the refusing licence screen, after which the window closes.
        Assert.True(main.IsDisposed)
    End Sub

    Friend Shared Function LicensedMainWindow() As mdiADCTracker
        ' The licence flags are shared and static, so each test sets them itself before fetching
        ' the window.
        Product.giEvalFlag = 2
        Product.gIsEvalPeriodExpired = False
        Product.LicenseType = "Standard"
        Return DefaultMainWindow()
    End Function

    <Fact>
    Public Sub HelpContentsOpensTheHelpDocumentInTheViewer()
        Dim main As mdiADCTracker = LicensedMainWindow()
        Dim user As New User(main, {Click(main, "ContentsToolStripMenuItem")})
        Application.Run(main)
        Assert.Empty(user.Errors)
        ' Message boxes appear among the open forms as MessageBoxForm, so their absence means no
        ' error box was shown.
        Assert.DoesNotContain("MessageBoxForm", user.Seen)
        ' The viewer is a separate process, found by name and by its /proc command line containing
        ' the help file's path; it is killed so that it does not outlive the test.
        Dim viewer As Process = Process.GetProcessesByName("xchm").FirstOrDefault(Function(p) IO.File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains(Product.ProgramFilePath("ADChangeTracker.chm")))
        Assert.NotNull(viewer)
        viewer.Kill()
    End Sub

    <Fact>
    Public Sub ServiceControllerStartsRestartsAndStopsTheListener()
        Dim main As mdiADCTracker = LicensedMainWindow()
        Dim statuses As New List(Of String)
        Dim user As New User(main, {Click(main, "ServiceControllerMenuItem")})
        ' Reads the status label, then clicks Start, Restart and Stop by their texts, mnemonics
        ' included, recording after each click both the label and the status the service itself
        ' reports.
        user.Plays("frmService") = Sub(window)
                                       Dim status As Label = window.Controls.OfType(Of Label).First(Function(l) l.Text.StartsWith("Status:"))
                                       statuses.Add(status.Text)
                                       For Each action As String In {"&Start", "&Restart", "S&top"}
                                           window.Controls.OfType(Of Button).First(Function(b) b.Text = action).PerformClick()
                                           statuses.Add(status.Text)
                                           statuses.Add(New Pelvera.ADChangeTracker.Utility.Equipments.WindowsService("ADCT Listener Service").Status.ToString())
                                       Next
                                       window.Close()
                                   End Sub
        Dim log As String = Product.CurrentPath("ADChangeTrackerErrorLog.Log")
        ' Deleted so that the OnStop lines counted below come only from this test.
        IO.File.Delete(log)
        Application.Run(main)
        Assert.Empty(user.Errors)
        ' One entry before the buttons and two after each of the three clicks: the label shows
        ' Running after Start and Restart, Stopped after Stop, and the service agrees each time.
        Assert.Equal({"Status: Stopped", "Status: Running", "Running", "Status: Running", "Running", "Status: Stopped", "Stopped"}, statuses)
        ' The listener itself ran: it was stopped twice, by Restart and by Stop.
        Assert.Equal(2, IO.File.ReadAllLines(log).Count(Function(l) l.Contains("ListenerService-OnStop")))
    End Sub

    <Fact>
    Public Sub TrackChangesNowTakesASnapshotAndShowsTheChangeReports()
        Dim main As mdiADCTracker = LicensedMainWindow()
        Dim adUser As String = Setting("SECURITY_AD_USER", "EXAMPLE\Administrator")
        Assert.True(ProfileManagerBase.AddProfile(adUser, Setting("SECURITY_AD_PASSWORD", "Security#1")))
        IO.File.Delete(Product.ApplicationSettingsPath(Utilities.OTHER_SERVER_SETTINGS_FILE_NAME))
        Dim writer As Type = Program.GetType("ADChangeTracker.Configuration.SettingsXmlWriter")
        Assert.True(writer.GetMethod("WriteSQLServerSettingstoXML").Invoke(Nothing, {Setting("SECURITY_SQL_SERVER", "127.0.0.1,14330"), Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL, "sa", Setting("SECURITY_SQL_PASSWORD", "Security#1")}))
        IO.File.Delete(Product.ApplicationSettingsPath(Utilities.DOMAIN_SETTINGS_FILE_NAME))
        ' Another test's snapshot (of a narrower scope) may have left its highest USN: without it, the first snapshot here is
        ' a baseline of the whole domain.
        IO.File.Delete(Product.ApplicationSettingsPath(Utilities.USN_SETTINGS_FILE_NAME))
        Dim domains As DataTable = Utilities.GetDomainServerSettingsFromXML()
        ' The same row as in ListenerTests except the last value, False here.
        domains.Rows.Add("example.test", Setting("SECURITY_AD_HOST", "localhost"), "", adUser, Nothing, Nothing, 0, 0, True, Now, Now, False, False)
        Dim settings As New DataSet() With {.Namespace = "urn:adc:files:domainsettings"}
        settings.Tables.Add(domains)
        settings.WriteXml(Product.ApplicationSettingsPath(Utilities.DOMAIN_SETTINGS_FILE_NAME))
        ' The tick count makes the description unique, so the query below matches only this run's
        ' change.
        Dim description As String = "Sales lead " & Now.Ticks
        Dim changeAlice As Action = Sub() ChangeDescription("alice", description)

        ' A snapshot, a change in the directory, and the snapshot that finds it.
        Dim user As New User(main, {Click(main, "CheckForChangesButton"), changeAlice, Click(main, "CheckForChangesButton")})
        ' Check for changes now: Next to the delivery page, then Finish. The second time the export
        ' path is left empty, as export is off.
        Dim wizards As Integer = 0
        user.Plays("CheckForChangesWizardForm") = Sub(window)
                                                      Button(window, "NextButton").PerformClick()
                                                      wizards += 1
                                                      If wizards = 2 Then window.Controls.Find("txtExportPath", True)(0).Text = ""
                                                      Button(window, "FinishButton").PerformClick()
                                                  End Sub
        ' The snapshot runs from the progress dialog's own Activated, which closes the dialog when done:
        ' the user waits for it, and the change it finds below is its work.
        user.Waits.Add("frmRotatingProgressDialog")
        Application.Run(main)
        Assert.Empty(user.Errors)
        For Each window As String In {"AlertForm", "CheckForChangesWizardForm", "frmChangeReports"}
            Assert.Contains(window, user.Seen)
        Next
        Dim cn As SqlClient.SqlConnection = Nothing
        Assert.True(Database.OpenSQLConnection(Utilities.SQLDBName, cn))
        ' The change found by the second snapshot must be stored for the domain's table as
        ' Modified.
        Using changes As New SqlClient.SqlCommand("SELECT [Change Type] FROM [example.test-ADCT_CH] WHERE [Property Name] = 'description' AND [New Value] = @value", cn)
            changes.Parameters.AddWithValue("@value", description)
            Assert.Equal("Modified", changes.ExecuteScalar())
        End Using
        Database.CloseSQLCOnnection(cn)
    End Sub

End Class
