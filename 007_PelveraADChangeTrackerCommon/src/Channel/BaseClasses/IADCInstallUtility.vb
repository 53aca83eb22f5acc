' Interface to install an MSI package by path, uninstall or repair by product code, and report
' errors.
Namespace Channel.BaseClasses
Public Interface IADCInstallUtility
    Function Install(MsiPackageAbsPath As String) As Boolean
    Function UnInstall(ProductCode As String) As Boolean
    Function Repair(ProductCode As String) As Boolean
    ReadOnly Property ErrorMessage() As String
End Interface
End Namespace
