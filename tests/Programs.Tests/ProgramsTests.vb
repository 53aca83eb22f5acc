Imports System.Reflection
Imports Pelvera.ADChangeTracker.Manager
Imports Pelvera.ADChangeTracker.EventListenerService

Public Class ProgramsTests

    ''' <summary>
    ''' Passes the program name and the message as the parser's argument array. It collects every
    ''' Action_Performed message and returns what PerformAction returns.
    ''' </summary>
    Private Shared Function Parse(ByVal message As String, ByVal events As List(Of String)) As Boolean
        Dim actor As New ConsoleMessageParserActor({"ADChangeTrackerTokenEvaluator.exe", message})
        AddHandler actor.Action_Performed, Sub(s, a) events.Add(a.Message)
        Return actor.PerformAction()
    End Function

    <Fact>
    Public Sub ParserHandsOnlyWellFormedServiceMessagesToTheService()
        Dim events As New List(Of String)
        ' Rejected: another area, a method that is no number, a wrong data count.
        For Each message As String In {"2|ADCT Listener Service|1|5|True", "1|ADCT Listener Service|x|5|True", "1|ADCT Listener Service|1|5"}
            events.Clear()
            Assert.False(Parse(message, events))
            Assert.Empty(events)
        Next
        ' A message without the numeric fields throws InvalidCastException instead of returning
        ' False.
        Assert.Throws(Of InvalidCastException)(Function() Parse("abc", events))
    End Sub

    ''' <summary>Runs the TokenEvaluator program as Manager.Audit runs it; returns its exit code.</summary>
    Private Shared Function Evaluate(ByVal message As String, ByRef output As String) As Integer
        ' The message goes quoted as one argument. Output is read to the end before WaitForExit,
        ' so a full output pipe cannot block the child.
        Using evaluator As Process = Process.Start(New ProcessStartInfo(Product.ProgramFilePath("ADChangeTrackerTokenEvaluator.exe"), """" & message & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            output = evaluator.StandardOutput.ReadToEnd()
            evaluator.WaitForExit()
            Return evaluator.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub TokenEvaluatorStartsTheListenerHandsItACustomCommandAndStopsIt()
        Dim output As String = Nothing
        Dim log As String = Product.CurrentPath("ADChangeTrackerErrorLog.Log")
        ' Run order matters: the listener must be started before it can take a custom command and
        ' be stopped.
        Assert.Equal(0, Evaluate("1|ADCT Listener Service|1|1|True", output))
        Assert.Contains("Started - ADCT Listener Service", output)
        ' The log is deleted before the custom command, so the checks see only entries written
        ' from here on.
        File.Delete(log)
        Assert.Equal(0, Evaluate("1|ADCT Listener Service|2|130", output))
        Assert.Contains("ListenerService-OnCustomCommand", File.ReadAllText(log))
        Assert.Equal(0, Evaluate("1|ADCT Listener Service|1|2|True", output))
        Assert.Contains("Stopped - ADCT Listener Service", output)
        Assert.Contains("ListenerService-OnStop", File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub ListenerWritesItsStartUpErrorWhenSqlSettingsAreMissing()
        ' Removing the server settings file leaves the listener without SQL settings. Removing the
        ' old error file means the details read back must come from this start.
        Directory.CreateDirectory(Product.ApplicationSettingsPath(""))
        File.Delete(Product.ApplicationSettingsPath(Utilities.OTHER_SERVER_SETTINGS_FILE_NAME))
        File.Delete(Product.ApplicationSettingsPath("StartUpServiceErrorDetails.xml"))
        Dim controller As New ListenerController()
        ' StartListening is private, so it is invoked by reflection on a new controller.
        GetType(ListenerController).GetMethod("StartListening", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(controller, Nothing)
        Assert.Equal("Error occured in fetching SQL server settings.", Channel.Operations.ListenerStatusInfo.GetStartUpErrorDetails())
    End Sub

End Class
