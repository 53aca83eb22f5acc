' Abstract contract for installer work: Install takes an MSI package path, UnInstall and Repair
' take a product code, each reports success as a Boolean, and the read-only ErrorMessage gives the
' failure text.
Namespace Channel.BaseClasses

    Public MustInherit Class ADCInstallUtility : Implements IADCInstallUtility

#Region " Methods "

        Public Overloads MustOverride Function Install(ByVal MsiPackageAbsPath As String) As Boolean Implements IADCInstallUtility.Install

        Public Overloads MustOverride Function UnInstall(ByVal ProductCode As String) As Boolean Implements IADCInstallUtility.UnInstall

        Public MustOverride Function Repair(ByVal ProductCode As String) As Boolean Implements IADCInstallUtility.Repair

#End Region

#Region "Properties"

        Public MustOverride ReadOnly Property ErrorMessage() As String Implements IADCInstallUtility.ErrorMessage

#End Region

    End Class

End Namespace
