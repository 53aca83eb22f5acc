' Parses a pipe-delimited command line and carries out the Windows service operation it names. The
' constructor splits the second argument on "|" into InterpretedParams: area, service name, method
' number, then action data, as WindowsServiceMessageInterpreter.Interpret produces. PerformAction
' dispatches on the area. FetchPrimariesFromCMDLineArgs and
' FetchActionDataFromCMDLineArgsForService pull out the fields, and OperateInstalledWindowsService
' drives a WindowsService object and re-raises its Action_Performed events as this class's own.
Imports System
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Utility
Imports Pelvera.ADChangeTracker.Utility.Equipments
Imports System.ServiceProcess
Imports System.ComponentModel
Imports Pelvera.ADChangeTracker.Common.Channel

Namespace Pelvera.ADChangeTracker.Manager
Public Class ConsoleMessageParserActor
    Implements ICommandLinePerformer

#Region " Members "

    Private ClassName As String = "Manager.ConsoleMessageParserActor"

    Private CmdPassedArguements() As String ' includes parameter 1 and 2 only.

    ''' <summary>
    ''' Layout after splitting: index 0 is the area, 1 the service name, 2 the method number, and 3
    ''' onward the method's data. It stays Nothing when fewer than two arguments were passed.
    ''' </summary>
    Private InterpretedParams() As String ' includes parameter 3, 4, 5,..., n.

#End Region ' Members

#Region " Events "

    Public Event Action_Performed(ByVal sender As Object, ByVal args As CustomActionDenoterArgs) Implements Pelvera.ADChangeTracker.Common.Channel.ICommandLinePerformer.Action_Performed

#End Region ' Events

#Region " Constructor "

    Sub New(ByVal CommandLineArguements() As String)
        CmdPassedArguements = CommandLineArguements
        InterpretCommandLineArguements()
    End Sub

#End Region '  Constructor

#Region " Functions "

    ''' <summary>
    ''' Only the second argument is split and the first is never read; for example, "1|Svc|2|3|True"
    ''' gives five entries.
    ''' </summary>
    Private Sub InterpretCommandLineArguements()
        If CmdPassedArguements IsNot Nothing AndAlso CmdPassedArguements.Length > 1 Then
            InterpretedParams = CmdPassedArguements(1).Split(CChar("|"))
        End If
    End Sub

    Public Function PerformAction() As Boolean Implements ICommandLinePerformer.PerformAction

        ' Needs InterpretedParams to be set, so the actor must be built with at least two
        ' arguments. Any area other than Service falls through, and the function returns False.
        Dim SupportedArea As Channel.ConsoleMessageInterpreterSupportedAreas = CInt(InterpretedParams(0))

        Select Case SupportedArea
            Case Channel.ConsoleMessageInterpreterSupportedAreas.Service
                Return OperateInstalledWindowsService()
        End Select
    End Function

    Private Function OperateInstalledWindowsService() As Boolean

        Dim ActionPerformEndPoint As Channel.ConsoleMessageInterpreterSupportedMethods
        Dim IdentifierName As String = String.Empty
        Dim ExceptionMessage As String = String.Empty
        Dim ActionData As String()

        ActionData = Nothing

        If Me.FetchActionDataFromCMDLineArgsForService(IdentifierName, ActionPerformEndPoint, ActionData) Then


            Dim ServiceControl As WindowsService = Nothing

            ServiceControl = New WindowsService(IdentifierName)
            ' Events the service object raises while working are passed on through
            ' OnActionPerformed to handlers of this actor's Action_Performed.
            AddHandler ServiceControl.Action_Performed, AddressOf OnActionPerformed

            Try
                Select Case ActionPerformEndPoint
                    Case Channel.ConsoleMessageInterpreterSupportedMethods.PerformAction
                        ' Expects exactly two items, an integer action value and "True" or "False"
                        ' as Interpret writes them. Any other count drops to the close below and
                        ' ends in False.
                        If ActionData.Length = 2 Then
                            Dim ActionValue As Integer = Int32.Parse(ActionData(0))
                            Dim IncludeDependency As Boolean = Boolean.Parse(ActionData(1))

                            ServiceControl.PerformAction(ActionValue, IncludeDependency)

                            Return True
                        End If

                    Case Channel.ConsoleMessageInterpreterSupportedMethods.ExecuteCustomCommand
                        ' ExecuteCustomCommand expects a single integer item.
                        If ActionData.Length = 1 Then
                            Dim CustomActionID As Integer = Int32.Parse(ActionData(0))
                            ServiceControl.ExecuteCustomCommand(CustomActionID)
                            Return True
                        End If
                End Select

                ' No valid ActionPerformEndPoint found.
                ServiceControl.Close()

            Catch aNEx As ArgumentNullException
                ExceptionMessage = Utilities.GetDetailedTextForException(aNEx)
                Utilities.WriteToLog(ClassName, "OperateInstalledWindowsService - ArgumentNullException", ExceptionMessage)
                MessageBox.Show(ExceptionMessage, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Error)


            Catch invalidEx As InvalidOperationException
                ExceptionMessage = Utilities.GetDetailedTextForException(invalidEx)
                Utilities.WriteToLog(ClassName, "OperateInstalledWindowsService - InvalidOperationException", ExceptionMessage)
                MessageBox.Show(ExceptionMessage, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch timeEx As System.ServiceProcess.TimeoutException
                ExceptionMessage = Utilities.GetDetailedTextForException(timeEx)
                Utilities.WriteToLog(ClassName, "OperateInstalledWindowsService - ServiceProcess.TimeoutException", ExceptionMessage)
                MessageBox.Show(ExceptionMessage, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch win32Ex As Win32Exception
                ExceptionMessage = Utilities.GetDetailedTextForException(win32Ex)
                Utilities.WriteToLog(ClassName, "OperateInstalledWindowsService - Win32Exception", ExceptionMessage)
                MessageBox.Show(ExceptionMessage, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As Exception
                ' Any other failure, including a FormatException from the Parse calls, is only
                ' logged, with no message box.
                Utilities.WriteToLog(ClassName, "OperateInstalledWindowsService", ex.Message)
            Finally
                ' Runs after the Return statements too, so the service object is closed on every
                ' path once it exists.
                If ServiceControl IsNot Nothing Then
                    ServiceControl.Close()
                End If
            End Try
        End If

        ' Nothing converts to False for a Boolean result, so every path that does not return True
        ' above reports failure.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True with ActionData holding every item after the method number; for example,
    ''' "1|Svc|2|3|True" gives {"3","True"}. Returns its default False when the primary fields
    ''' cannot be read.
    ''' </summary>
    Private Function FetchActionDataFromCMDLineArgsForService(ByRef IdentifierName As String, ByRef ServiceActionEndPointDenoter As Channel.ConsoleMessageInterpreterSupportedMethods, ByRef ActionData As String()) As Boolean
        ActionData = Nothing

        Try
            If FetchPrimariesFromCMDLineArgs(IdentifierName, ServiceActionEndPointDenoter) Then
                ActionData = InterpretedParams.Skip(3).ToArray()
                Return True
            End If
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "FetchActionDataFromCMDLineArgsForService", ex.Message)
        End Try
    End Function

    Private Sub OnActionPerformed(ByVal sender As Object, ByVal args As CustomActionDenoterArgs)
        RaiseEvent Action_Performed(sender, args)
    End Sub

    ''' <summary>
    ''' Resets both outputs first, then reads the service name and parses the method number. A
    ''' missing entry or a non-numeric method is logged, and the function returns its default False.
    ''' </summary>
    Private Function FetchPrimariesFromCMDLineArgs(ByRef IdentifierName As String, ByRef ActionEndPointDenoter As Channel.ConsoleMessageInterpreterSupportedMethods) As Boolean
        IdentifierName = String.Empty
        ActionEndPointDenoter = 0

        Try
            IdentifierName = InterpretedParams(1)
            ActionEndPointDenoter = Int32.Parse(InterpretedParams(2))
            Return True
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "FetchPrimariesFromCMDLineArgs", ex.Message)
        End Try
    End Function

#End Region ' Functions

End Class
End Namespace
