' Runs a command-line request by handing the stored arguments to a ConsoleMessageParserActor and
' printing each message it raises through Action_Performed to the console. Failures are logged and
' reported as False rather than thrown.
Imports Pelvera.ADChangeTracker.Common.Channel

Namespace Pelvera.ADChangeTracker.TokenEvaluator
Public Class CommandLineToAction

    Private Const ClassName As String = "TokenEvaluator.CommandLineToAction"

    Dim CommandLineArguementsReceived() As String
    Dim CommandLinePerfomer As Common.Channel.ICommandLinePerformer

    Public Sub New(ByVal CommandLineArguements() As String)
        CommandLineArguementsReceived = CommandLineArguements
    End Sub

    Public Function PerformAction() As Boolean
        Dim MessageBoxText As String = String.Empty
        Console.WriteLine("Please wait ...")
        Try
            CommandLinePerfomer = New Manager.ConsoleMessageParserActor(CommandLineArguementsReceived)
            ' The handler is attached before PerformAction runs so that messages raised during the
            ' run reach the console.
            AddHandler CommandLinePerfomer.Action_Performed, AddressOf Performer_Action_Performed
            Return CommandLinePerfomer.PerformAction
        Catch ex As Exception
            Common.Utilities.WriteToLog(ClassName, "PerformUsingCommandLineArguements", ex.Message, 0L, "")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Only the Message text of each notification is printed; the sender is not used.
    ''' </summary>
    Private Sub Performer_Action_Performed(ByVal sender As Object, ByVal AdditionalMessage As CustomActionDenoterArgs)
        Console.WriteLine(AdditionalMessage.Message)
    End Sub

End Class
End Namespace
