Imports System.Reflection
Imports ADChangeTracker

''' <summary>
''' Runs the main window as ADChangeTracker's My.Application does (its default instance) on a
''' message loop. A timer plays the user: it clicks every menu and toolbar item, steps each modal
''' window it meets through its Next button, then closes it; windows left open are closed.
''' </summary>
Public Class MainWindowTests

    Private Shared Function DefaultMainWindow() As mdiADCTracker
        Dim forms As Object = GetType(mdiADCTracker).Assembly.GetType("ADChangeTracker.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Return CType(forms.GetType().GetProperty("mdiADCTracker").GetValue(forms), mdiADCTracker)
    End Function

    Private Class User
        Public Seen As New List(Of String)
        Public Errors As New List(Of String)
        Private ReadOnly _main As Form
        Private ReadOnly _items As Queue(Of ToolStripItem)
        Private ReadOnly _steps As New Dictionary(Of Form, Integer)
        Private ReadOnly _timer As New Timer With {.Interval = 250}
        Private ReadOnly _deadline As Date = Now.AddMinutes(4)
        Private _clicking As Boolean

        Public Sub New(ByVal main As Form, ByVal items As IEnumerable(Of ToolStripItem))
            _main = main
            _items = New Queue(Of ToolStripItem)(items)
            AddHandler _timer.Tick, AddressOf Tick
            AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception.ToString())
            _timer.Start()
        End Sub

        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
            Dim dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
            If dialog IsNot Nothing Then
                Seen.Add(dialog.GetType().Name)
                Dim nextButton As Control = dialog.Controls.Find("NextButton", True).FirstOrDefault()
                Dim count As Integer = 0
                _steps.TryGetValue(dialog, count)
                _steps(dialog) = count + 1
                If nextButton IsNot Nothing AndAlso nextButton.Enabled AndAlso count < 4 Then
                    dialog.BeginInvoke(New MethodInvoker(AddressOf CType(nextButton, Button).PerformClick))
                Else
                    dialog.Close()
                End If
            ElseIf Not _clicking Then
                If _items.Count = 0 OrElse Now > _deadline Then
                    _timer.Stop()
                    If Not _main.IsDisposed Then _main.Close()
                    Return
                End If
                Dim item As ToolStripItem = _items.Dequeue()
                _clicking = True
                _main.BeginInvoke(New MethodInvoker(Sub()
                                                        item.PerformClick()
                                                        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot _main).ToList()
                                                            Seen.Add(f.GetType().Name)
                                                            f.Close()
                                                        Next
                                                        _clicking = False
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

    <Fact>
    Public Sub RefusedLicenceClosesTheMainWindowAfterItsScreen()
        Product.giEvalFlag = 0
        Dim main As mdiADCTracker = DefaultMainWindow()
        Dim user As New User(main, New ToolStripItem() {})
        Application.Run(main)
        Assert.NotEmpty(user.Seen)
        Assert.True(main.IsDisposed)
        Assert.Empty(user.Errors)
    End Sub

    <Fact>
    Public Sub LicensedMainWindowOpensEveryWindowOfItsMenus()
        Product.giEvalFlag = 2
        Product.gIsEvalPeriodExpired = False
        Product.LicenseType = "Standard"
        Dim main As mdiADCTracker = DefaultMainWindow()
        Dim items As List(Of ToolStripItem) = MenuItems(main).Where(Function(i) i.Text.Replace("&", "") <> "Exit").ToList()
        Dim user As New User(main, items)
        Application.Run(main)
        Assert.Empty(user.Errors)
        For Each window As String In {"ConfigurationWizardForm", "AlertForm", "frmChangeReports", "frmTaskManager", "SearchEventsForm", "SearchDialog", "ConfigurationSettingsForm", "frmProfileManagerDialog", "TipsForm"}
            Assert.Contains(window, user.Seen)
        Next
    End Sub

End Class
