' Declares a COM interface of string and integer properties that managed code reads and writes on
' a COM object through the runtime. Option Strict Off allows late-bound use of the object
' elsewhere. Each property is matched by DispId for late-bound calls and by declaration order for
' early-bound calls.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Namespace TSUSEREXLib
''' <summary>
''' Because of TypeIdentifier, the runtime treats this declaration as equivalent to any other
''' interface declared with the same GUID, so assemblies can exchange the object without sharing one
''' interop assembly.
''' </summary>
<System.Runtime.InteropServices.ComImport(), _
 System.Runtime.InteropServices.Guid("C4930E79-2989-4462-8A60-2FCF2F2955EF"), _
 System.Runtime.InteropServices.TypeIdentifier()> _
Public Interface IADsTSUserEx
    ' Properties 
    <System.Runtime.InteropServices.DispId(1)> Property TerminalServicesProfilePath() As String
    <System.Runtime.InteropServices.DispId(2)> Property TerminalServicesHomeDirectory() As String
    <System.Runtime.InteropServices.DispId(3)> Property TerminalServicesHomeDrive() As String
    ''' <summary>
    ''' The Integer properties carry raw values. What each number means is defined by the COM
    ''' object, not by this declaration.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(4)> Property AllowLogon() As Integer
    <System.Runtime.InteropServices.DispId(5)> Property EnableRemoteControl() As Integer
    <System.Runtime.InteropServices.DispId(6)> Property MaxDisconnectionTime() As Integer
    <System.Runtime.InteropServices.DispId(7)> Property MaxConnectionTime() As Integer
    <System.Runtime.InteropServices.DispId(8)> Property MaxIdleTime() As Integer
    <System.Runtime.InteropServices.DispId(9)> Property ReconnectionAction() As Integer
    <System.Runtime.InteropServices.DispId(10)> Property BrokenConnectionAction() As Integer
    <System.Runtime.InteropServices.DispId(11)> Property ConnectClientDrivesAtLogon() As Integer
    <System.Runtime.InteropServices.DispId(12)> Property ConnectClientPrintersAtLogon() As Integer
    <System.Runtime.InteropServices.DispId(13)> Property DefaultToMainPrinter() As Integer
    <System.Runtime.InteropServices.DispId(14)> Property TerminalServicesWorkDirectory() As String
    <System.Runtime.InteropServices.DispId(15)> Property TerminalServicesInitialProgram() As String


End Interface
End Namespace
