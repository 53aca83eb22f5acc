' Asks the user to confirm removal of the listener service, then checks whether uninstall
' conditions hold, and only then passes a fixed identifier to an msiexec-based utility. Any
' exception is logged and shown in a message box.
Imports System.Windows.Forms
Imports Pelvera.ADChangeTracker

Module ServiceRemover
    Private Const MODULE_NAME As String = "ServiceUninstaller.mMain"
    Sub Main()
        Try
            If DialogResult.Yes = MessageBox.Show(String.Format("Are you sure you want to uninstall '{0}' ?", _
                                                                 "ADCT Listener Service"), _
                                                                 "ADChangeTracker", MessageBoxButtons.YesNo, _
                                                                 MessageBoxIcon.Information) Then
                Console.WriteLine("Checking for the service - ADCT Listener Service ...")
                ' When this check returns False, nothing is uninstalled and the program ends after
                ' the console message.
                If Manager.Audit.IsServiceUninstallConditionsSuitable() Then
                    Console.WriteLine("Uninstalling the service - ADCT Listener Service ...")
                    System.Threading.Thread.Sleep(200)

                    'uninstalling the service
                    Dim objMSIEXECInstallUtility As New Utility.Equipments.MsiexecInstallUtility()
                    objMSIEXECInstallUtility.UnInstall("{5F03ABC9-24D9-45DE-A70E-AEA509B3864C}")
                End If
            End If
        Catch ex As Exception
            ' Only the exception message is logged under this module's name, not the stack trace.
            Common.Utilities.WriteToLog(MODULE_NAME, "Main", ex.Message, 0, "")
            MessageBox.Show(ex.Message, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
End Module
