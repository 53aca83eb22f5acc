' Sets up the Windows Forms application model for the reporter and, at startup, runs licence and
' database checks before the exporter form opens. Startup calls CheckEval, which fills the shared
' Product licence fields and the global expiry flag that Startup then reads. A failed licence
' check, an expired evaluation or missing SQL Server settings sets e.Cancel, which stops the
' application from showing its main form.
Imports System.Windows.Forms
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Manager
Imports Microsoft.VisualBasic.ApplicationServices

Namespace My

  Partial Friend Class MyApplication

    Private Const ClassName As String = "Pelvera.ADChangeTracker.Reporter.MyApplication"

    ''' <summary>
    ''' Several copies may run at once, and the application closes when frmExporter closes.
    ''' </summary>
    Public Sub New()
      MyBase.New(Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
      Me.IsSingleInstance = False
      Me.EnableVisualStyles = True
      Me.SaveMySettingsOnExit = True
      Me.ShutdownStyle = Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
    End Sub

    Protected Overrides Sub OnCreateMainForm()
      Me.MainForm = Global.Pelvera.ADChangeTracker.Reporter.frmExporter
    End Sub

    ''' <summary>
    ''' gIsEvalPeriodExpired is cleared before CheckEval runs, so the expiry check below sees only
    ''' this run's result.
    ''' </summary>
    Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
      gIsEvalPeriodExpired = False
      If Environment.GetCommandLineArgs.Length > 0 Then
        Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(ClassName, "MyApplication_Startup", "Schedule Start: ADChangeTracker-Auditing", 0, String.Empty)
        If CheckEval() = False Then
          Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(ClassName, "MyApplication_Startup", "CheckEval method returned FALSE.", 0, String.Empty)
          Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(ClassName, "MyApplication_Startup", "Schedule End: ADChangeTracker-Auditing", 0, String.Empty)
          e.Cancel = True
        End If
        ' This depends on CheckEval having just run, since that call sets the flag.
        If gIsEvalPeriodExpired Then
          Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(ClassName, "MyApplication_Startup", "Eval period expired.", 0, String.Empty)
          Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(ClassName, "MyApplication_Startup", "Schedule End: ADChangeTracker-Auditing", 0, String.Empty)
          e.Cancel = True
        End If

        If Pelvera.ADChangeTracker.Common.Utilities.IsSQLServerSettingsAvailable = False Then
          Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(ClassName, "MyApplication_Startup", "Could not find SQL Server settings.", 0, String.Empty)
          Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(ClassName, "MyApplication_Startup", "Schedule End: ADChangeTracker-Auditing", 0, String.Empty)
          e.Cancel = True
          Exit Sub
        End If
        ' CheckDB is reached only when the SQL Server settings were found.
        Dim objAuditingInfoBase As New AuditingInfoBase
        objAuditingInfoBase.CheckDB()
        objAuditingInfoBase = Nothing
      End If
    End Sub

    ''' <summary>
    ''' The licence check of a scheduled run: reads the licence component as Product.ShowAboutScreenFromLicenseComponent
    ''' does, without its about screen. False when the component reports no licence (EvalTypeEnum.Expired).
    ''' </summary>
    Private Function CheckEval() As Boolean
      Dim objLicense As New Pelvera.Windows.Management.LicensingComponent()
      Dim iEvaltype As Integer = objLicense.LicenseManagerInitialisation(Product.PRODUCTSHORTNAME, Product.PRODUCTSHORTVERSION, 1)
      ' A code of 3 sets IsEvalVersion to False and a code of 7 sets it to True. A code of 0
      ' leaves the earlier value unchanged.
      If iEvaltype <> 0 Then Product.IsEvalVersion = Not (iEvaltype >= 2 And iEvaltype <= 5)
      Product.giEvalFlag = CType(iEvaltype, Short)
      ' The result of this call is stored as the expiry flag that Startup then reads.
      gIsEvalPeriodExpired = objLicense.LicenseVerificationCheck()
      Product.LicenseType = objLicense.GetLicenseType()
      Product.LicenseDisplayName = objLicense.GetDisplayName()
      blnIsEvalVersion = Product.IsEvalVersion
      Return iEvaltype <> Product.EvalTypeEnum.Expired
    End Function

  End Class

End Namespace
