Option Explicit On

Imports System.Runtime.InteropServices

Namespace GPMGMTLib
' GPMC interop types used by Collector.GroupPolicy, in the form of Interop_GPMC.vb: the GPMC
' type library's interface IDs and DispIds, only the members that are called. GPM is created from
' ProgID GPMgmt.GPM (gpmgmt.dll; here the stand-in in stubs/Com); each coclass name stands for its
' default interface. Not embedded (no TypeIdentifier): Mono has no type equivalence, so 001 and the
' stand-in name these types of this assembly.

<ComImport(), Guid("F5FAE809-3BD6-4DA9-A65E-17665B41D763")> _
Public Interface GPM
    <DispId(1)> Function GetDomain(<[In]()> <MarshalAs(UnmanagedType.BStr)> ByVal bstrDomain As String, <[In]()> <MarshalAs(UnmanagedType.BStr)> ByVal bstrDomainController As String, <[In]()> ByVal lDCFlags As Integer) As <MarshalAs(UnmanagedType.Interface)> GPMDomain
    <DispId(2)> Function GetBackupDir(<[In]()> <MarshalAs(UnmanagedType.BStr)> ByVal bstrBackupDir As String) As <MarshalAs(UnmanagedType.Interface)> GPMBackupDir
    <DispId(6)> Function CreateSearchCriteria() As <MarshalAs(UnmanagedType.Interface)> GPMSearchCriteria
End Interface

<ComImport(), Guid("6B21CC14-5A00-4F44-A738-FEEC8A94C7E3")> _
Public Interface GPMDomain
    <DispId(6)> Function SearchGPOs(<[In]()> <MarshalAs(UnmanagedType.Interface)> ByVal pIGPMSearchCriteria As GPMSearchCriteria) As <MarshalAs(UnmanagedType.Interface)> GPMGPOCollection
End Interface

<ComImport(), Guid("D6F11C42-829B-48D4-83F5-3615B67DFC22")> _
Public Interface GPMSearchCriteria
End Interface

<ComImport(), Guid("B1568BED-0A93-4ACC-810F-AFE7081019B9")> _
Public Interface GPMBackupDir
    <DispId(3)> Function SearchBackups(<[In]()> <MarshalAs(UnmanagedType.Interface)> ByVal pIGPMSearchCriteria As GPMSearchCriteria) As <MarshalAs(UnmanagedType.Interface)> GPMBackupCollection
End Interface

''' <summary>
''' Enumerated with For Each (its _NewEnum); each item is a GPMGPO.
''' </summary>
<ComImport(), Guid("F0F0D5CF-70CA-4C39-9E29-B642F8726C01")> _
Public Interface GPMGPOCollection
    Inherits System.Collections.IEnumerable
End Interface

''' <summary>
''' Enumerated with For Each (its _NewEnum); each item is a GPMBackup.
''' </summary>
<ComImport(), Guid("C786FC0F-26D8-4BAB-A745-39CA7E800CAC")> _
Public Interface GPMBackupCollection
    Inherits System.Collections.IEnumerable
End Interface

<ComImport(), Guid("58CC4352-1CA3-48E5-9864-1DA4D6E0D60F")> _
Public Interface GPMGPO
    Inherits IGPMGPO
End Interface

<ComImport(), Guid("D8A16A35-3B0D-416B-8D02-4DF6F95A7119")> _
Public Interface GPMBackup
    Inherits IGPMBackup
End Interface

<ComImport(), Guid("86DFF7E9-F76F-42AB-9570-CEBC6BE8A52D")> _
Public Interface GPMResult
    ''' <summary>
    ''' The report text for GenerateReport.
    ''' </summary>
    <DispId(2)> ReadOnly Property Result() As Object
    ''' <summary>
    ''' Throws when the operation failed.
    ''' </summary>
    <DispId(3)> Sub OverallStatus()
End Interface
End Namespace
