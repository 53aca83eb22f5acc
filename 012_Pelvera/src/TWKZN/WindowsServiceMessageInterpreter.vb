' Turns a Windows service request into the pipe-delimited text that ConsoleMessageParserActor
' splits and executes: area number, service name, method number, then method data.
Imports Pelvera.ADChangeTracker.Common.Channel
Imports System.Text

Namespace TWKZN
Friend Class WindowsServiceMessageInterpreter
    Inherits ObjectToMessageInterpreter

    Private OperableArea As ConsoleMessageInterpreterSupportedAreas
    Private KeyIdentifierName As String
    Private MethodName As ConsoleMessageInterpreterSupportedMethods
    Private Params() As Object

#Region " Constructor "

    ' Only Constructor which is coded to handle null object and throws exceptions in defined scenarios.
    Friend Sub New(ByVal Area As ConsoleMessageInterpreterSupportedAreas, ByVal ID As String, ByVal Method As ConsoleMessageInterpreterSupportedMethods, ByVal MethodParams() As Object)
        ' Comparing an enum with Nothing tests for zero, so a member whose value is 0 is rejected
        ' as missing. Params is not checked here.
        If Area = Nothing Then Throw New ArgumentNullException("OperableArea")
        If String.IsNullOrEmpty(ID) Then Throw New ArgumentNullException("KeyIdentifierName")
        If Method = Nothing Then Throw New ArgumentNullException("MethodName")

        OperableArea = Area
        KeyIdentifierName = ID
        MethodName = Method
        Params = MethodParams
    End Sub

#End Region ' Constructors

#Region " Functions "

    ''' <summary>
    ''' For example, PerformAction with action 2 and True gives "area|name|method|2|True". Start,
    ''' Stop and Shutdown give the header alone, ending in "|".
    ''' </summary>
    Public Overrides Function Interpret() As String
        Dim MessageBuilder As New StringBuilder

        ' Constructing [Area|Identifier|Method]
        MessageBuilder.Append(CInt(OperableArea))
        MessageBuilder.Append("|")
        MessageBuilder.Append(KeyIdentifierName)
        MessageBuilder.Append("|")
        MessageBuilder.Append(CInt(MethodName))
        MessageBuilder.Append("|")

        ' Constructing either **[PerformAction|WindowsServiceActionValue|IncludeDependency]** or 
        '     [ExecuteCustomCommand|CustomActionID]
        Select Case MethodName
            Case ConsoleMessageInterpreterSupportedMethods.PerformAction
                ' Params(0) must be exactly a WindowServiceAction and Params(1) a Boolean, and the
                ' action value must lie between 1 and WindowServiceAction.Restart. Otherwise
                ' InvalidOperationException is thrown.
                If ((Params(0).GetType Is GetType(WindowServiceAction)) AndAlso (Params(1).GetType Is GetType(Boolean))) Then
                    Dim ActionValue As Integer = CInt(Params(0))
                    If (ActionValue <= WindowServiceAction.Restart AndAlso ActionValue > 0) Then
                        MessageBuilder.Append(ActionValue.ToString)
                        MessageBuilder.Append("|")

                        Dim IncludeDependency As Boolean = CBool(Params(1))
                        ' Appending a Boolean writes "True" or "False", which Boolean.Parse in the
                        ' parser accepts.
                        MessageBuilder.Append(IncludeDependency)
                        Return MessageBuilder.ToString
                    End If
                End If
                Throw New InvalidOperationException("Signature for PerformAction doesn't matches")


            Case ConsoleMessageInterpreterSupportedMethods.ExecuteCustomCommand
                ' A non-Integer Params(0) does not throw; it leaves the Select and returns
                ' String.Empty.
                If (TypeOf Params(0) Is Integer) Then
                    Dim CustomActionID As Integer = CInt(Params(0))
                    MessageBuilder.Append(CustomActionID.ToString)
                    Return MessageBuilder.ToString
                End If

            Case ConsoleMessageInterpreterSupportedMethods.Start, ConsoleMessageInterpreterSupportedMethods.Stop, ConsoleMessageInterpreterSupportedMethods.Shutdown
                Return MessageBuilder.ToString
        End Select

        ' Also reached for any method not handled above.
        Return String.Empty
    End Function

#End Region ' Functions

End Class
End Namespace
