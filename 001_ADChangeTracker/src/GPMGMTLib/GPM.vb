' The GPMC interface frmDCSelection names, embedded here as a COM reference with embedded interop
' types would embed it (no members are called); 011 embeds its own copy for its calls.
Namespace Global.GPMGMTLib
    <System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.TypeIdentifier(), System.Runtime.InteropServices.Guid("F5FAE809-3BD6-4DA9-A65E-17665B41D763")>
    Public Interface GPM
    End Interface
End Namespace
