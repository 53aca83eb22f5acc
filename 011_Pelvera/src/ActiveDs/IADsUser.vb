Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Namespace ActiveDs
''' <summary>
''' ADSI user interface (activeds.tlb). ADSnapshot only casts a directory entry's NativeObject to
''' it and on to TSUSEREXLib.IADsTSUserEx, so no member is declared.
''' </summary>
<ComImport(), TypeIdentifier(), Guid("3E37E320-17E2-11CF-ABC4-02608C9E7553")> _
Public Interface IADsUser
End Interface
End Namespace
