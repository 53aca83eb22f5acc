Imports System.Reflection
Imports ADChangeTracker

''' <summary>
''' A new user's runs of the main window behind the licence: the start-up configuration wizard adds
''' the domain and the SQL Server, the snapshot runs, then a history window. A timer on the UI thread
''' plays the user: each step waits for its window on top, then types or clicks (PerformClick, posted
''' as MainWindowTests' User does, so that a window it opens runs its own loop). Tips and message
''' boxes that no step waits for are noted and closed.
''' </summary>
Public Class NewUserRunTests

    Private Shared ReadOnly Password As String = MainWindowTests.Setting("SECURITY_AD_PASSWORD", "Security#1")
    Private Shared ReadOnly Host As String = MainWindowTests.Setting("SECURITY_AD_HOST", "localhost")

    ''' <summary>A control of a window, by the window's field for it.</summary>
    Private Shared Function Part(ByVal owner As Object, ByVal name As String) As Object
        ' VB exposes a WithEvents control field as a property, so the property lookup finds
        ' designer controls first and the field lookup covers plain fields, non-public ones
        ' included. If neither exists, GetField returns Nothing and GetValue throws; inside a
        ' step, Tick records that and the step is retried.
        Const flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim p As PropertyInfo = owner.GetType().GetProperty(name, flags)
        Return If(p IsNot Nothing, p.GetValue(owner), owner.GetType().GetField(name, flags).GetValue(owner))
    End Function

    ''' <summary>The modal window on top, when it is of the given type.</summary>
    Private Shared Function Window(ByVal typeName As String) As Form
        ' Application.OpenForms keeps forms in opening order, so the last visible modal form is
        ' the dialog on top. When that dialog is of another type, Nothing is returned, so a step
        ' never acts on a window that lies under another dialog.
        Dim top As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        Return If(top IsNot Nothing AndAlso top.GetType().Name = typeName, top, Nothing)
    End Function

    ''' <summary>
    ''' Set by the current Player's Shown handler and cleared in each Player's constructor, so
    ''' Main() stays Nothing until this run's main window has appeared, even when a test runs twice.
    ''' </summary>
    Private Shared _shown As Boolean

    ''' <summary>The main window, once shown, when no modal window is open.</summary>
    Private Shared Function Main() As Form
        ' Any visible modal form, such as the wizard, a tip or a message box, makes this Nothing,
        ' so steps that click the main window's menus wait until it is free.
        Return If(Not _shown OrElse Application.OpenForms.Cast(Of Form).Any(Function(f) f.Modal AndAlso f.Visible), Nothing, MainWindowTests.DefaultMainWindow())
    End Function

    ''' <summary>The shown page of the given type in the start-up wizard.</summary>
    Private Shared Function Page(ByVal typeName As String) As Control
        Dim wizard As Form = Window("ConfigurationWizardForm")
        ' Only a visible descendant counts, so a page that exists but is not shown gives Nothing
        ' and the step waits for a later tick.
        Return If(wizard Is Nothing, Nothing, Descendants(wizard).FirstOrDefault(Function(c) c.Visible AndAlso c.GetType().Name = typeName))
    End Function

    Private Shared Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        ' Flattens depth-first with each control before its children, so every nested page or
        ' control is found whatever panel holds it.
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    Private Shared Function Nodes(ByVal collection As TreeNodeCollection) As IEnumerable(Of TreeNode)
        ' Each node is followed by all of its descendants in collection order, so LastOrDefault on
        ' the result gives the last node of the deepest last branch.
        Return collection.Cast(Of TreeNode).SelectMany(Function(n) {n}.Concat(Nodes(n.Nodes)))
    End Function

    ''' <summary>Posts the user's action on the UI thread.</summary>
    Private Shared Function Post(ByVal action As MethodInvoker) As Boolean
        ' BeginInvoke queues the action and returns at once, so the timer tick that posted it ends
        ' first; a modal dialog the action opens then runs its own loop while the timer keeps
        ' ticking. Returning True lets a step chain the post with AndAlso as its success.
        MainWindowTests.DefaultMainWindow().BeginInvoke(action)
        Return True
    End Function

    Private Shared Function Click(ByVal item As Object) As Boolean
        ' Item is late-bound, so one helper clicks a Button or a menu item alike.
        Return Post(Sub() item.PerformClick())
    End Function

    ''' <summary>The message box's text; answers it with the button of the given text.</summary>
    Private Shared Function Answer(ByVal box As Form, ByVal button As String) As String
        ' Button text is compared with ampersands removed, so "&Yes" matches "Yes"; First throws
        ' when no button matches. The text is read right after posting, before the posted click
        ' runs, so the box is still open.
        Click(box.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = button))
        Return CStr(Part(box, "msgbox_text"))
    End Function

    Private Class Player
        Public ReadOnly Main As Form = MainWindowTests.DefaultMainWindow()
        Public ReadOnly Seen As New List(Of String)
        Public ReadOnly Errors As New List(Of Exception)
        ''' <summary>
        ''' A step returns False while its window is not ready and is tried again on the next tick;
        ''' it is dequeued only after it returns True.
        ''' </summary>
        Private ReadOnly _steps As Queue(Of Func(Of Boolean))
        ''' <summary>
        ''' A Windows Forms timer ticks on the UI thread every 100 ms, and it keeps ticking inside
        ''' the message loop of any modal dialog.
        ''' </summary>
        Private ReadOnly _timer As New Timer With {.Interval = 100}
        ''' <summary>
        ''' Fixed when the Player is built, so the whole run, all steps together, has one minute.
        ''' </summary>
        Private ReadOnly _deadline As Date = Now.AddMinutes(1)

        Public Sub New(ByVal steps As IEnumerable(Of Func(Of Boolean)))
            _steps = New Queue(Of Func(Of Boolean))(steps)
            _shown = False
            AddHandler Main.Shown, Sub(s, e) _shown = True
            ' Once the main window closes, ticking stops and Application.Run returns to the
            ' caller.
            AddHandler Main.FormClosed, Sub(s, e) _timer.Stop()
            AddHandler _timer.Tick, AddressOf Tick
            ' Exceptions thrown in UI event handlers, posted clicks included, are collected here,
            ' and Run asserts that the list is empty.
            AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception)
            _timer.Start()
        End Sub

        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
            Try
                ' An exception from a step is recorded and the step stays queued, so it is tried
                ' again until the deadline.
                Take()
            Catch ex As Exception
                Errors.Add(ex)
            End Try
        End Sub

        ''' <summary>Takes the next step; at the end, or past the deadline, closes the windows from the top.</summary>
        Private Sub Take()
            ' The top dialog is taken before the step runs, and it is the form closed below when
            ' nothing awaits it.
            Dim top As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
            ' On timeout, the note is kept and the queue is emptied, so the following ticks close
            ' every window and Run fails on the note.
            If _steps.Count > 0 AndAlso Now > _deadline Then
                Seen.Add("timed out, steps left: " & _steps.Count)
                _steps.Clear()
            End If
            ' With no steps left, each tick closes one window: first the top modal dialog, then
            ' the main window once it has been shown. Closing one per tick lets each dialog's loop
            ' unwind before the next Close.
            If _steps.Count = 0 Then
                If top IsNot Nothing Then
                    top.Close()
                ElseIf _shown Then
                    Main.Close()
                End If
            ElseIf _steps.Peek()() Then
                _steps.Dequeue()
            ElseIf Window("MessageBoxForm") IsNot Nothing OrElse Window("TipsForm") IsNot Nothing Then
                Seen.Add(If(Window("TipsForm") IsNot Nothing, "TipsForm", CStr(Part(top, "msgbox_text"))))
                top.Close()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Runs the main window behind the licence with no settings: the wizard's steps (Add domain, with
    ''' the given steps in its dialog, then the SQL Server and Finish) and the snapshot, then the steps.
    ''' </summary>
    Private Shared Function Run(ByVal inDomainDialog As IEnumerable(Of Func(Of Boolean)), ByVal ParamArray steps() As Func(Of Boolean)) As Player
        MainWindowTests.LicensedMainWindow()
        ' With both settings files gone, the run starts without a domain or SQL Server, and the
        ' first step waits for the configuration wizard.
        IO.File.Delete(Product.ApplicationSettingsPath(Utilities.DOMAIN_SETTINGS_FILE_NAME))
        IO.File.Delete(Product.ApplicationSettingsPath(Utilities.OTHER_SERVER_SETTINGS_FILE_NAME))
        ' Wizard order: Next on the first page, Add on the domain page, then SpecifyTheDC fills
        ' the DC dialog. The caller's inDomainDialog steps act in that dialog before its OK.
        Dim wizard As New List(Of Func(Of Boolean)) From {
            Function() Window("ConfigurationWizardForm") IsNot Nothing AndAlso Click(Part(Window("ConfigurationWizardForm"), "NextButton")),
            Function() Page("DomainSettingsView") IsNot Nothing AndAlso Click(Part(Page("DomainSettingsView"), "AddNewServerButton")),
            AddressOf SpecifyTheDC}
        wizard.AddRange(inDomainDialog)
        wizard.AddRange({
            Function() Window("frmDCSelection") IsNot Nothing AndAlso Click(Part(Window("frmDCSelection"), "cmdOK")),
            Function() Page("DomainSettingsView") IsNot Nothing AndAlso Part(Page("DomainSettingsView"), "DomainsGrid").RowCount > 0 AndAlso Click(Part(Window("ConfigurationWizardForm"), "NextButton")),
            Function()
                Dim view As Control = Page("SqlSettingsView")
                If view Is Nothing Then Return False
                Part(view, "ServerNameTextBox").Text = MainWindowTests.Setting("SECURITY_SQL_SERVER", "127.0.0.1,14330")
                ' The click on SQL authentication comes before the user name and password are set,
                ' so its handler runs first, as a user's click would.
                Part(view, "SqlAuthenticationRadio").PerformClick()
                Part(view, "UserNameComboBox").Text = "sa"
                Part(view, "PasswordValue").Text = MainWindowTests.Setting("SECURITY_SQL_PASSWORD", "Security#1")
                Return Click(Part(Window("ConfigurationWizardForm"), "FinishButton"))
            End Function})
        wizard.AddRange(steps)
        ' The last step waits until the main window is shown with no dialog over it; then the
        ' empty queue makes Take close the windows.
        wizard.Add(Function() Main() IsNot Nothing)
        Dim user As New Player(wizard)
        ' Blocks until the main window closes; the Player's timer drives every step inside this
        ' loop.
        Application.Run(user.Main)
        Assert.Empty(user.Errors)
        Assert.DoesNotContain(user.Seen, Function(s) s.StartsWith("timed out"))
        Return user
    End Function

    ''' <summary>Fills the open domain dialog with the DC and its administrator.</summary>
    Private Shared Function SpecifyTheDC() As Boolean
        Dim dialog As Form = Window("frmDCSelection")
        ' OK is not clicked here, so Run's caller can add steps in the dialog before Run's own OK
        ' step.
        If dialog Is Nothing Then Return False
        Part(dialog, "txtSpecifiedDCName").Text = Host
        Part(dialog, "chkConnectAs").Checked = True
        Part(dialog, "txtUserName").Text = MainWindowTests.Setting("SECURITY_AD_USER", "EXAMPLE\Administrator")
        Part(dialog, "txtPassword").Text = Password
        Return True
    End Function

    ''' <summary>Drops the product's database, so that a run starts with no history, as a new user's.</summary>
    Private Shared Sub DropDatabase()
        ' Points the shared Database settings at the same server and sa login that the wizard
        ' steps type in, so the drop reaches the database the runs will use.
        Database.SQLServerName = MainWindowTests.Setting("SECURITY_SQL_SERVER", "127.0.0.1,14330")
        Database.SQLServerLoginName = "sa"
        Database.SQLServerLoginAuth = MainWindowTests.Setting("SECURITY_SQL_PASSWORD", "Security#1")
        Database.SQLAuthenticationType = Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL
        If Database.DoesDatabaseExist(Utilities.SQLDBName) Then Assert.True(Database.DeleteDataBase(Utilities.SQLDBName))
    End Sub

    <Fact>
    Public Sub SnapshotShowsItsLastStepInTheProgressLabel()
        ' No extra steps: the snapshot runs after the wizard, and the progress dialog's label is
        ' read after the main window has closed.
        Dim progress As Object = Part(Part(Run({}).Main, "objProcessingDlg"), "ProgressDialog")
        Assert.StartsWith("Collecting data for ", Part(progress, "OverallDescriptionLabel").Text)
    End Sub

    <Fact>
    Public Sub TickingIncludeGpoShowsNoGpmcMessage()
        ' The extra step runs in the DC dialog before OK. Any message box closed unanswered lands
        ' in Seen, so the assertion checks that none of them was about GPO tracking.
        Dim user As Player = Run({Function()
                                      If Window("frmDCSelection") Is Nothing Then Return False
                                      Part(Window("frmDCSelection"), "IncludeGpoCheckBox").Checked = True
                                      Return True
                                  End Function})
        Assert.DoesNotContain(user.Seen, Function(s) s.StartsWith("In order to track GPO changes"))
    End Sub

    <Fact>
    Public Sub SavedTrackingScopeIsShownWhenTheDialogReopens()
        Dim shown As New List(Of String)
        ' The user acts once the window manager has activated the dialog (its first activation fills the grid).
        Dim scope As Func(Of Form) = Function() If(Form.ActiveForm Is Window("frmAuditingScopeDialog"), Window("frmAuditingScopeDialog"), Nothing)
        ' First pass chooses selected containers and picks an OU in the browse dialog, then
        ' confirms once the grid has a row; the second pass reopens the scope dialog, records its
        ' rows and cancels.
        Run({Function() Window("frmDCSelection") IsNot Nothing AndAlso Click(Part(Window("frmDCSelection"), "ChangeScopeButton")),
             Function()
                 Dim dialog As Form = scope()
                 If dialog Is Nothing Then Return False
                 Part(dialog, "optSelectedContainers").PerformClick()
                 Return Click(Part(dialog, "BrowseContainerButton"))
             End Function,
             Function()
                 Dim picker As Form = Window("Form")
                 If picker Is Nothing Then Return False
                 Dim list As ListBox = picker.Controls.OfType(Of ListBox).First()
                 ' FindIndex gives -1 when the OU is not listed, which sets no selection, so the
                 ' OK leaves the grid empty and the test fails on the recorded rows.
                 list.SelectedIndex = list.Items.Cast(Of Object).ToList().FindIndex(Function(i) list.GetItemText(i) = "OU=Sales,DC=example,DC=test")
                 Return Click(Descendants(picker).OfType(Of Button).First(Function(b) b.Text = "OK"))
             End Function,
             Function() Window("frmAuditingScopeDialog") IsNot Nothing AndAlso Part(Window("frmAuditingScopeDialog"), "ContainersGrid").RowCount > 0 AndAlso Click(Part(Window("frmAuditingScopeDialog"), "OkButton")),
             Function() Window("frmDCSelection") IsNot Nothing AndAlso Click(Part(Window("frmDCSelection"), "ChangeScopeButton")),
             Function()
                 Dim dialog As Form = scope()
                 If dialog Is Nothing Then Return False
                 Dim grid As DataGridView = Part(dialog, "ContainersGrid")
                 ' Each row is kept as its first cell and second cell joined by ";", giving the
                 ' expected "OU=Sales,DC=example,DC=test;True".
                 shown.AddRange(grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value) & ";" & CStr(r.Cells(1).Value)))
                 Return Click(Part(dialog, "CancelCommandButton"))
             End Function})
        Assert.Equal({"OU=Sales,DC=example,DC=test;True"}, shown)
    End Sub

    <Fact>
    Public Sub OpeningAHistoryInstanceShowsItsChangesWithNoErrorBox()
        ' A day-first culture, whose dates the SQL server must not read in its own order.
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("de-DE")
        ' The culture is set for new threads and for this UI thread too, since this thread is the
        ' one that runs the main window.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.DefaultThreadCurrentCulture
        ' The first run then snapshots a fresh database as the baseline, and the changed
        ' description gives the second run a change to show.
        DropDatabase()
        Run({}) ' the baseline
        MainWindowTests.ChangeDescription("bob", "Staff member " & Now.Ticks)
        Dim rows As Integer = -1, emptyBuckets As Integer = -1
        Dim reports As frmChangeReports = Nothing
        Dim user As Player = Run({},
            Function() Main() IsNot Nothing AndAlso Click(Part(Main(), "AdReportsMenuItem")),
            Function()
                reports = Application.OpenForms.OfType(Of frmChangeReports).FirstOrDefault()
                ' The instance sought is the last clock node whose grandparent's tag is "EXAMPLE";
                ' it stays Nothing until the reports window and its tree exist.
                Dim instance As TreeNode = If(reports Is Nothing, Nothing, Nodes(Part(reports, "ReportTree").Nodes).LastOrDefault(Function(n) n.ImageKey = "clock" AndAlso CStr(n.Parent.Parent.Tag) = "EXAMPLE"))
                ' The selection is posted so that the tree's selection handler runs from the
                ' message loop, as a user's click would.
                Return instance IsNot Nothing AndAlso Post(Sub() instance.TreeView.SelectedNode = instance)
            End Function,
            Function()
                ' The grid is read once it shows rows; an error box instead is noted and the step waits on.
                If Main() Is Nothing OrElse Part(reports, "ReportTree").SelectedNode.ImageKey <> "clock" OrElse Part(reports, "grdReportData").Rows.Count = 0 Then Return False
                rows = Part(reports, "grdReportData").Rows.Count
                emptyBuckets = Nodes(Part(reports, "ReportTree").Nodes).Count(Function(n) n.ImageKey = "SchFolder" AndAlso n.Nodes.Count = 0)
                Return True
            End Function)
        Assert.True(rows > 0, "rows: " & rows & ", seen: " & String.Join(" | ", user.Seen))
        ' The date folders without instances (Yesterday, Last Week, ...) are left out of the tree.
        Assert.Equal(0, emptyBuckets)
        ' Tips are allowed, but any message box closed during the run fails the test.
        Assert.Empty(user.Seen.Where(Function(s) s <> "TipsForm"))
    End Sub

    <Fact>
    Public Sub DeletedHistoryInstanceLeavesTheTree()
        DropDatabase()
        Run({}) ' the baseline
        MainWindowTests.ChangeDescription("bob", "Staff member " & Now.Ticks)
        Dim deleted As String = Nothing, left As Boolean = True, answered As String = ""
        Run({},
            Function() Main() IsNot Nothing AndAlso Click(Part(Main(), "ChangeHistoryManagerMenuItem")),
            Function()
                If Window("frmTaskManager") Is Nothing Then Return False
                Dim tree As TreeView = Part(Window("frmTaskManager"), "HistoryTreeView")
                ' Last throws until an instance node exists; Tick records that and the step is
                ' retried.
                Dim instance As TreeNode = Nodes(tree.Nodes).Last(Function(n) n.ImageKey = "clock")
                deleted = instance.Text
                ' Both posts are queued in order, so the selection is handled before the clean-up
                ' click.
                Post(Sub() tree.SelectedNode = instance)
                Return Click(Part(Window("frmTaskManager"), "CleanupButton"))
            End Function,
            Function()
                If Window("MessageBoxForm") Is Nothing Then Return False
                answered = Answer(Window("MessageBoxForm"), "Yes")
                Return True
            End Function,
            Function()
                If Window("frmTaskManager") Is Nothing Then Return False
                ' Read after the answered box has closed, so it shows the tree as it is after the
                ' delete.
                left = Nodes(CType(Part(Window("frmTaskManager"), "HistoryTreeView"), TreeView).Nodes).Any(Function(n) n.Text = deleted)
                Return Click(Part(Window("frmTaskManager"), "CloseButton"))
            End Function)
        Assert.StartsWith("This action will permanently delete the selected history instance", answered)
        Assert.False(left)
    End Sub

    <Fact>
    Public Sub DomainSettingsRefuseAConnectedDomainAndCloseOnOkAfterAnEdit()
        Dim settings As Func(Of Form) = Function() Window("ConfigurationSettingsForm")
        Dim refused As String = Nothing
        Run({},
            Function() Main() IsNot Nothing AndAlso Click(Part(Main(), "ConfigurationMenuItem")),
            Function()
                If settings() Is Nothing Then Return False
                Dim tree As TreeView = Part(settings(), "ServerTree")
                ' Posted so that the settings form's selection handler shows the domain page
                ' before the Add button is awaited.
                Return Post(Sub() tree.SelectedNode = Nodes(tree.Nodes).First(Function(n) n.Text = "Domain Settings"))
            End Function,
            Function() settings() IsNot Nothing AndAlso Part(settings(), "AddNewServerButton").Enabled AndAlso Click(Part(settings(), "AddNewServerButton")),
            Function() SpecifyTheDC() AndAlso Click(Part(Window("frmDCSelection"), "cmdOK")),
            Function()
                If Window("MessageBoxForm") Is Nothing Then Return False
                refused = Answer(Window("MessageBoxForm"), "OK")
                Return True
            End Function,
            Function() Window("frmDCSelection") IsNot Nothing AndAlso Click(Part(Window("frmDCSelection"), "cmdCancel")),
            Function() settings() IsNot Nothing AndAlso Part(settings(), "EditServerButton").Enabled AndAlso Click(Part(settings(), "EditServerButton")),
            Function() Window("frmDCSelection") IsNot Nothing AndAlso Click(Part(Window("frmDCSelection"), "cmdOK")),
            Function() settings() IsNot Nothing AndAlso Click(Part(settings(), "OkButton")))
        Assert.Equal("The specified domain already available in Connection Manager.", refused)
    End Sub

    <Fact>
    Public Sub SavedChangeHistorySearchIsListedAndReloaded()
        ' Without the templates file, the template list holds only "(new search)" at first.
        IO.File.Delete(Product.ApplicationSettingsPath("SearchTemplates.xml"))
        Dim answers As New List(Of String), listed As New List(Of String), reloaded As String = ""
        Dim search As Func(Of Form) = Function() Window("SearchDialog")
        ' Builds a step that answers the next message box with the given button and records its
        ' text.
        Dim box As Func(Of String, Func(Of Boolean)) = Function(button) Function()
                                                                       If Window("MessageBoxForm") Is Nothing Then Return False
                                                                       answers.Add(Answer(Window("MessageBoxForm"), button))
                                                                       Return True
                                                                   End Function
        ' Order: saving the default search is refused, saving under a new name succeeds, saving it
        ' again asks to replace and is answered No, then the window reopens to list and reload the
        ' template.
        Run({},
            Function() Main() IsNot Nothing AndAlso Click(Part(Main(), "ChangeHistoryMenuItem")),
            Function() search() IsNot Nothing AndAlso Click(Part(search(), "SaveButton")),
            box("OK"),
            Function()
                If search() Is Nothing Then Return False
                Part(search(), "TemplateCombo").Text = "Bob's changes"
                Part(search(), "ValueText").Text = "Bob*"
                Return Click(Part(search(), "SaveButton"))
            End Function,
            box("OK"),
            Function() search() IsNot Nothing AndAlso Click(Part(search(), "SaveButton")),
            box("No"),
            Function() search() IsNot Nothing AndAlso Click(Part(search(), "CancelCommand")),
            Function() Main() IsNot Nothing AndAlso Click(Part(Main(), "ChangeHistoryMenuItem")),
            Function()
                If search() Is Nothing Then Return False
                Dim templates As ComboBox = Part(search(), "TemplateCombo")
                listed.AddRange(templates.Items.Cast(Of String))
                ' Choosing the item reloads the saved value into ValueText, which is read right
                ' after.
                templates.SelectedItem = "Bob's changes"
                reloaded = Part(search(), "ValueText").Text
                Return Click(Part(search(), "CancelCommand"))
            End Function)
        Assert.Equal({"To save this search template, you must change the default text.", "Saved successfully.",
                      "The given search template already exists. Do you want to replace the existing one?"}, answers)
        Assert.Equal({"(new search)", "Bob's changes"}, listed)
        Assert.Equal("Bob*", reloaded)
    End Sub

End Class
