Imports System.Reflection
Imports Pelvera.ADChangeTracker.Manager
Imports Pelvera.ADChangeTracker.EventListenerService

Public Class ProgramsTests

    Private Shared Function Parse(ByVal message As String, ByVal events As List(Of String)) As Boolean
        Dim actor As New ConsoleMessageParserActor({"ADChangeTrackerTokenEvaluator.exe", message})
        AddHandler actor.Action_Performed, Sub(s, a) events.Add(a.Message)
        Return actor.PerformAction()
    End Function

    <Fact>
    Public Sub ParserHandsOnlyWellFormedServiceMessagesToTheService()
        Dim events As New List(Of String)
        ' Accepted: the restart reaches the service (whose controller Mono lacks, so the result is False).
        Parse("1|ADCT Listener Service|1|5|True", events)
        Assert.StartsWith("Restarting the service - ADCT Listener Service", events(0))
        ' Rejected: another area, a method that is no number, a wrong data count.
        For Each message As String In {"2|ADCT Listener Service|1|5|True", "1|ADCT Listener Service|x|5|True", "1|ADCT Listener Service|1|5"}
            events.Clear()
            Assert.False(Parse(message, events))
            Assert.Empty(events)
        Next
        Assert.Throws(Of InvalidCastException)(Function() Parse("abc", events))
    End Sub

    <Fact>
    Public Sub ListenerWritesItsStartUpErrorWhenSqlSettingsAreMissing()
        Directory.CreateDirectory(Product.ApplicationSettingsPath(""))
        File.Delete(Product.ApplicationSettingsPath(Utilities.OTHER_SERVER_SETTINGS_FILE_NAME))
        File.Delete(Product.ApplicationSettingsPath("StartUpServiceErrorDetails.xml"))
        Dim controller As New ListenerController()
        GetType(ListenerController).GetMethod("StartListening", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(controller, Nothing)
        Assert.Equal("Error occured in fetching SQL server settings.", Channel.Operations.ListenerStatusInfo.GetStartUpErrorDetails())
    End Sub

End Class
