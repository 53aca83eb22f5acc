' Console entry point that passes the command-line arguments to CommandLineToAction, sets the exit
' code from its Boolean outcome (0 on success, 1 otherwise) and then logs that outcome.
Imports System.Threading

Namespace Launcher
Module ProgramEntry
    Private Const strClassName As String = "TokenEvaluator.mMain"
    Dim thWorker As Thread

    Sub Main()
        Dim CommandLineArguements() As String = Environment.GetCommandLineArgs()
        Dim OperationResult As Boolean

        ' GetCommandLineArgs puts the program path at index 0, so only real arguments make the
        ' length exceed 1. Otherwise OperationResult keeps its default False, which gives exit
        ' code 1.
        If Not CommandLineArguements Is Nothing AndAlso CommandLineArguements.Length > 1 Then
            OperationResult = CBool(PerformUsingCommandLineArguements(CommandLineArguements))
        End If

        If OperationResult Then
            Environment.ExitCode = 0
        Else
            Environment.ExitCode = 1
        End If

        Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(strClassName, "Main", "Operation result -" & CStr(OperationResult), 0L, "")

    End Sub

    ''' <summary>
    ''' Any exception is logged and turned into False, so Main always gets a result instead of an
    ''' exception.
    ''' </summary>
    Private Function PerformUsingCommandLineArguements(ByVal CommandLineArguements() As String) As Object
        Try
            Dim Actor As New Pelvera.ADChangeTracker.TokenEvaluator.CommandLineToAction(CommandLineArguements)
            Return Actor.PerformAction()
        Catch ex As Exception
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(strClassName, "PerformUsingCommandLineArguements", ex.Message, 0L, "")
        End Try
        Return False
    End Function

End Module
End Namespace
