' Declares .NET views of COM interfaces so managed code can call an external COM component. A
' report format enum is passed to GenerateReport, which appears on both the backup interface and
' the policy object interface and returns a GPMResult. Each call goes through the runtime: a COM
' object is cast to one of these interfaces by its GUID, and the declared marshalling rules
' convert the arguments.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace GPMGMTLib
''' <summary>
''' The runtime passes these integers to the COM side unchanged, so repXML = 0 and repHTML = 1 must
''' match the numbering the component expects.
''' </summary>
Public Enum GPMReportType As Integer
    repXML = 0
    repHTML = 1
End Enum
End Namespace


Namespace GPMGMTLib
' Interface: IGPMBackup 
<System.Runtime.InteropServices.ComImport(), _
 System.Runtime.InteropServices.Guid("D8A16A35-3B0D-416B-8D02-4DF6F95A7119")> _
Public Interface IGPMBackup
    ' Properties 
    <System.Runtime.InteropServices.DispId(2)> ReadOnly Property GPOID() As String

    <System.Runtime.InteropServices.DispId(4)> ReadOnly Property GPODisplayName() As String

    ' Methods 
    <System.Runtime.InteropServices.DispId(9)> Function GenerateReport(<[In]()> ByVal GPMReportType As GPMReportType, <[In](), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(UnmanagedType.Struct)> Optional ByRef pvarGPMProgress As Object = Nothing, <System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(UnmanagedType.Struct), System.Runtime.InteropServices.Out()> Optional ByRef pvarGPMCancel As Object = Nothing) As <System.Runtime.InteropServices.MarshalAs(UnmanagedType.Interface)> GPMResult
End Interface

End Namespace


Namespace GPMGMTLib
''' <summary>
''' No InterfaceType attribute is given, so the runtime treats the interface as dual. Early-bound
''' calls use declaration order as vtable order, while the DispIds serve only late-bound calls, so
''' members must not be reordered.
''' </summary>
<System.Runtime.InteropServices.ComImport(), _
 System.Runtime.InteropServices.Guid("58CC4352-1CA3-48E5-9864-1DA4D6E0D60F")> _
Public Interface IGPMGPO
    ' Properties 
    <System.Runtime.InteropServices.DispId(1)> Property DisplayName() As String
    <System.Runtime.InteropServices.DispId(3)> ReadOnly Property Path() As String
    <System.Runtime.InteropServices.DispId(4)> ReadOnly Property ID() As String
    ''' <summary>
    ''' The COM date value is converted to a .NET Date by the marshaller.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(7)> ReadOnly Property ModificationTime() As Date

    ' Methods 
    <System.Runtime.InteropServices.DispId(21)> Function Backup(<[In]()> <System.Runtime.InteropServices.MarshalAs(UnmanagedType.BStr)> ByVal bstrBackupDir As String, <[In]()> <System.Runtime.InteropServices.MarshalAs(UnmanagedType.BStr)> ByVal bstrComment As String, <[In](), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(UnmanagedType.Struct)> Optional ByRef pvarGPMProgress As Object = Nothing, <System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(UnmanagedType.Struct), System.Runtime.InteropServices.Out()> Optional ByRef pvarGPMCancel As Object = Nothing) As <System.Runtime.InteropServices.MarshalAs(UnmanagedType.Interface)> GPMResult

    ''' <summary>
    ''' Progress is sent as a VARIANT because of UnmanagedType.Struct. Cancel is marked Out, so the
    ''' callee fills it and any value passed in is not read.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(23)> Function GenerateReport(<[In]()> ByVal GPMReportType As GPMReportType, <[In](), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(UnmanagedType.Struct)> Optional ByRef pvarGPMProgress As Object = Nothing, <System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(UnmanagedType.Struct), System.Runtime.InteropServices.Out()> Optional ByRef pvarGPMCancel As Object = Nothing) As <System.Runtime.InteropServices.MarshalAs(UnmanagedType.Interface)> GPMResult
End Interface
End Namespace
