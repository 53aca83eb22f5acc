Imports System.IO
Imports System.Reflection
Imports ADChangeTracker

''' <summary>
''' ADChangeTracker's own CommonFunctions (a Friend module) against the Samba DC and the
''' scheduler stand-in, called as the program's windows call them.
''' </summary>
Public Class CommonFunctionsTests

    ''' <summary>
    ''' The program's assembly, reached through its main window type, so that reflection can find
    ''' types the tests cannot name, such as the Friend module CommonFunctions.
    ''' </summary>
    Private Shared ReadOnly Program As Assembly = GetType(mdiADCTracker).Assembly

    ''' <summary>
    ''' Finds the static method by name, public or not, and invokes it. A caller that passes its own
    ''' array sees the values the method writes back into ByRef parameters, while separate arguments
    ''' are packed into a fresh array and those values are lost.
    ''' </summary>
    Private Shared Function CallFunction(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return Program.GetType("ADChangeTracker.Configuration.CommonFunctions").GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
    End Function

    <Fact>
    Public Sub ADsOpenObjectBindsTheDomainOnlyWithTheRightPassword()
        Dim host As String = MainWindowTests.Setting("SECURITY_AD_HOST", "localhost")
        Dim user As String = MainWindowTests.Setting("SECURITY_AD_USER", "EXAMPLE\Administrator")
        Dim password As String = MainWindowTests.Setting("SECURITY_AD_PASSWORD", "Security#1")
        Assert.True(CallFunction("ADsOpenObject", "example.test", host, user, password, False, False, Nothing))
        ' Passed as one array so that the seventh argument, filled in by the call, can be read
        ' afterwards; the assertion below looks for the bind error in its second element.
        Dim args() As Object = {"example.test", host, user, password & "x", False, True, Nothing}
        Assert.False(CallFunction("ADsOpenObject", args))
        Assert.Contains("Invalid Credentials", CStr(args(6)(1)))
    End Sub

    <Fact>
    Public Sub ASavedScheduleIsReadBackAndRunNowStartsTheReporter()
        Dim taskName As String = "Security test task"
        Dim settingsType As Type = Program.GetType("ADChangeTracker.Configuration.ScheduledTaskSettings")
        ' Created with nonPublic True, so a constructor that is not public is used too; its
        ' properties are then set late-bound.
        Dim saved As Object = Activator.CreateInstance(settingsType, True)
        saved.TaskName = taskName
        saved.ScheduleType = 0
        saved.Interval = 3
        saved.StartDate = New Date(2026, 12, 20).ToString()
        saved.StartTime = "10:30"
        saved.TaskParameters = Chr(34) & taskName & Chr(34)
        ' SaveTask is told whether the task already exists, so the test runs the same whether or
        ' not an earlier run left it behind.
        Dim exists As Boolean = CallFunction("IsTaskExists", taskName)
        Assert.True(CallFunction("SaveTask", exists, saved))
        Assert.True(CallFunction("IsTaskExists", taskName))

        Dim args() As Object = {taskName, Activator.CreateInstance(settingsType, True)}
        Assert.True(CallFunction("GetTaskDetails", args))
        Assert.Equal(0, CInt(args(1).ScheduleType))
        Assert.Equal(3, CInt(args(1).Interval))
        Assert.Equal("12/20/2026", args(1).StartDate)
        ' Read and saved again under a day-first culture, the task keeps its date.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        args = {taskName, Activator.CreateInstance(settingsType, True)}
        Assert.True(CallFunction("GetTaskDetails", args))
        Assert.True(CallFunction("SaveTask", True, args(1)))
        args = {taskName, Activator.CreateInstance(settingsType, True)}
        Assert.True(CallFunction("GetTaskDetails", args))
        ' CDate parses with the current day-first culture, so a day and month swapped by the read
        ' and save would fail this comparison.
        Assert.Equal(New Date(2026, 12, 20), CDate(args(1).StartDate))

        Dim log As String = Pelvera.ADChangeTracker.Common.Product.CurrentPath("ADChangeTrackerErrorLog.Log")
        Directory.CreateDirectory(Path.GetDirectoryName(log))
        ' Deleted so that the line looked for below can only come from this run.
        File.Delete(log)
        Assert.True(CallFunction("RunScheduledTask", taskName))
        ' Polls up to 100 times, 300 ms apart (about 30 seconds), because the log line appears
        ' only some time after RunScheduledTask returns.
        For i As Integer = 1 To 100
            If File.Exists(log) AndAlso File.ReadAllText(log).Contains("Schedule Start: ADChangeTracker-Auditing") Then Exit For
            Threading.Thread.Sleep(300)
        Next
        Assert.Contains("Schedule Start: ADChangeTracker-Auditing", File.ReadAllText(log))
    End Sub

End Class
