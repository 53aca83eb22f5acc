' Runs a first collection of Active Directory changes for each domain row in mdtDomainTable behind
' a modal progress dialog, then exports, prints or e-mails reports of what was found. The first
' Activated event starts a BackgroundWorker whose DoWork calls CollectMainSnapShot. That method
' reads export settings through GetExportSettingsFromTask and prepares the export folder. It then
' fills one shared TaskInfo for each domain and hands it to CollectAuditingData, which runs the
' audit and passes each change table to GenerateReport. Progress text leaves through
' OnCollectChangeEventHandler1, raised on the worker thread, and the dialog closes itself when the
' worker completes.
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Channel
Imports Manager = Pelvera.ADChangeTracker.Manager
Imports ADChangeTracker.Configuration
Public Class frmRotatingProgressDialog
    ''' <summary>
    ''' Holds the CanCancel value until Load copies it to the button, so CanCancel must be set
    ''' before the form is shown to have any effect.
    ''' </summary>
    Private bEnableCancel As Boolean

    Private Const m_ModuleName As String = "frmRotatingProgressDialog"
    ''' <summary>
    ''' Guards Activated so the worker is started once per load, even though Activated fires again
    ''' each time the form regains focus.
    ''' </summary>
    Private bInitialActivated As Boolean

    Public Event OnCancelClicked()
    ''' <summary>
    ''' Must be assigned before the form is first activated, because Activated reads
    ''' CancelButtonEnabled from it without a null check.
    ''' </summary>
    Public gProcessingInfo As clsDataCollectionProgress
    Public mCanAlert As Boolean
    ''' <summary>
    ''' Each row supplies one domain, read by column name in CollectMainSnapShot: Domain Name,
    ''' Domain COntroller Name, Tracking Scope, User Name, GPO Tracking and Event Log Collection.
    ''' </summary>
    Public mdtDomainTable As DataTable

    ''' <summary>
    ''' Closes the dialog with a Cancel result but does not call CancelAsync, so a running
    ''' collection is not signalled to stop.
    ''' </summary>
    Private Sub CancelCommand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelCommand.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmRotatingProgressDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CancelCommand.Enabled = bEnableCancel
    End Sub
    Public WriteOnly Property CanCancel() As Boolean
        Set(ByVal Value As Boolean)
            bEnableCancel = Value
        End Set
    End Property

    Private Sub frmRotatingProgressDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If bInitialActivated = True Then
            Exit Sub
        End If
        Dim strVersion As String = ""
        bInitialActivated = True
        If gProcessingInfo.CancelButtonEnabled = False Then
            Me.CancelCommand.Enabled = False
        End If
        Me.Refresh()
        Me.Cursor = Cursors.Default
        ' Lets the pending repaint and cursor change be processed before the long-running work is
        ' queued.
        Application.DoEvents()
        Me.ProcessWorker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Resets the guard on every load, so reopening the same form instance runs the collection
    ''' again.
    ''' </summary>
    Private Sub frmRotatingProgressDialog_Load_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        bInitialActivated = False
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, so everything CollectMainSnapShot raises reaches subscribers
    ''' off the UI thread and they must marshal any control updates themselves.
    ''' </summary>
    Private Sub ProcessWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles ProcessWorker.DoWork
        Dim bw As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        Call CollectMainSnapShot()

        ' CancellationPending only becomes True if CancelAsync was called on this worker, which
        ' the shown code never does.
        If bw.CancellationPending Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Raised back on the UI thread once CollectMainSnapShot returns; because that method catches
    ''' its own exceptions, the dialog closes here even after a failure.
    ''' </summary>
    Private Sub ProcessWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles ProcessWorker.RunWorkerCompleted
        Me.Close()
    End Sub

    ''' <summary>
    ''' Its signature matches the callback given to Audit.Collect, so collection progress and local
    ''' status messages leave through the same event.
    ''' </summary>
    Private Sub updatestatus(ByVal MessageTitle As String, ByVal messageDescription As String)
        RaiseEvent OnCollectChangeEventHandler1(MessageTitle, messageDescription)
    End Sub

    Public Event OnCollectChangeEventHandler1(ByVal messageTItle As String, ByVal messageDescription As String)

    ''' <summary>
    ''' Processes the domains in table order, reusing one TaskInfo object for all of them, and logs
    ''' any exception, which ends processing of the remaining domains.
    ''' </summary>
    Private Sub CollectMainSnapShot()
        Try
            'Declare common required vrariables
            Dim arrDomainViewsScope() As String
            Dim arrScopes() As String

            Dim drwDomainRow As DataRow
            Dim currrentTime As Date
            Dim m As Integer
            Dim currentprocessCount As Integer
            Dim objAuditingInfoBase As Manager.AuditingInfoBase
            Dim exportSettingValue As TaskInfo
            Dim strFolderName As String = String.Empty
            Dim strTimeStamp As String = ""
            Dim str As Integer
            Dim netCred As System.Net.NetworkCredential

            ' Stays Nothing when the settings file, its table or its rows are missing, which
            ' selects the no-export branch below.
            exportSettingValue = Nothing
            updatestatus("Retrieving settings...", "")
            Call GetExportSettingsFromTask(exportSettingValue)
            objAuditingInfoBase = New Manager.AuditingInfoBase
            ' The database check runs before any domain is processed, whether or not export
            ' settings were found.
            objAuditingInfoBase.CheckDB()
            objAuditingInfoBase = Nothing
            RaiseEvent OnCollectChangeEventHandler1("Connection successful, setting up databases. Please wait...", "")
            If exportSettingValue IsNot Nothing Then
                strFolderName = exportSettingValue.ExportPath
                ' The share per domain is 100 divided by the row count, e.g. 4 rows give 25; with
                ' zero rows the division gives infinity, CInt throws and the Catch logs it.
                currentprocessCount = CInt(100 / mdtDomainTable.Rows.Count)
                If String.IsNullOrEmpty(strFolderName) = False AndAlso System.IO.Directory.Exists(strFolderName) = False Then
                    System.IO.Directory.CreateDirectory(exportSettingValue.ExportPath)
                End If
                currrentTime = Now
                strTimeStamp = currrentTime.ToString("yyyy-MM-dd HH-mm-ss")
                ' An empty path means no folder is created or cleaned, and reports receive an
                ' empty folder path.
                If String.IsNullOrEmpty(strFolderName) Then
                    ' No export folder is configured, so no folder is prepared.
                ElseIf exportSettingValue.ExportToTimeStampFolder = True Then
                    System.IO.Directory.CreateDirectory(strFolderName)
                    Err.Clear()
                    strFolderName = strFolderName + "\" + strTimeStamp
                    System.IO.Directory.CreateDirectory(strFolderName)
                    Err.Clear()
                Else
                    ' Without timestamp folders the export path is shared between runs, so the
                    ' error log file is removed first; File.Delete raises no error when the file
                    ' is absent.
                    System.IO.File.Delete(strFolderName + "\" + "ADChangeTrackerErrorLog.Log")
                End If

            Else

                ' Supplies an empty TaskInfo so the domain loop still runs and can fill in
                ' credentials and scope, with every export, print and e-mail flag left at its
                ' default.
                exportSettingValue = New TaskInfo()
            End If

            ' Each pass overwrites the domain fields of the single shared TaskInfo and clears them
            ' at the end, so values from one domain must not be read during the next.
            For m = 0 To (mdtDomainTable.Rows.Count - 1)
                drwDomainRow = mdtDomainTable.Rows(m)
                With exportSettingValue
                    .DomainName = drwDomainRow("Domain Name").ToString
                    .DomainControllerName = drwDomainRow("Domain COntroller Name").ToString
                    ' Tracking Scope holds entries separated by "|", each being "path;flag", e.g.
                    ' "OU=A;True|OU=B;False" gives two scopes, the first including sub-containers
                    ' and the second not.
                    If String.IsNullOrEmpty(drwDomainRow("Tracking Scope").ToString()) = False Then
                        arrDomainViewsScope = drwDomainRow("Tracking Scope").ToString.Split("|"c)

                        If arrDomainViewsScope IsNot Nothing AndAlso arrDomainViewsScope.Length > 0 Then
                            ' Array.Resize on a Nothing array creates a new one, so both arrays
                            ' are rebuilt to exactly this domain's entry count after the previous
                            ' domain cleared them.
                            Array.Resize(.AuditingScope, arrDomainViewsScope.Length)
                            .IncludeSubContainers = Nothing
                            Array.Resize(.IncludeSubContainers, arrDomainViewsScope.Length)
                            For str = 0 To arrDomainViewsScope.Length - 1

                                If String.IsNullOrEmpty(arrDomainViewsScope(str)) = False Then
                                    ' An entry without ";" makes arrScopes(1) throw, which lands
                                    ' in the outer Catch and stops all later domains.
                                    arrScopes = arrDomainViewsScope(str).Split(";"c)
                                    .AuditingScope(str) = arrScopes(0)
                                    .IncludeSubContainers(str) = CBool(arrScopes(1))
                                Else
                                    .AuditingScope(str) = Nothing
                                End If
                            Next str

                        End If
                    End If

                    .UserName = drwDomainRow("User Name").ToString
                    .IncludeGPOAuditing = CBool(drwDomainRow("GPO Tracking"))
                    .EventLogCollection = CBool(drwDomainRow("Event Log Collection"))
                    ' A stored profile supplies the password for the user name; without a profile
                    ' the password keeps the empty value left by the previous pass or by the
                    ' constructor.
                    If String.IsNullOrEmpty(.UserName) = False Then
                        If ProfileManagerBase.IsProfileExists(.UserName) = True Then
                            netCred = CType(ProfileManagerBase.GetNetworkCredential(.UserName), System.Net.NetworkCredential)
                            .Password = netCred.Password
                            netCred = Nothing
                        Else
                            Utilities.WriteToLog(m_ModuleName, "CollectMainSnapShot", "Stored profile for the username '" & exportSettingValue.UserName & "' not available.", 0, "")
                        End If
                        ' When no password was recovered, the user name is cleared too, so the
                        ' audit is never given a user name without its password.
                        If String.IsNullOrEmpty(exportSettingValue.Password) = True Then

                            exportSettingValue.UserName = ""
                            exportSettingValue.Password = ""
                        End If
                    End If
                    ' A row missing either the domain or the controller name is skipped without
                    ' auditing or reporting.
                    If (String.IsNullOrEmpty(exportSettingValue.DomainName) = False AndAlso String.IsNullOrEmpty(exportSettingValue.DomainControllerName) = False) Then
                        RaiseEvent OnCollectChangeEventHandler1("Collecting all Active Directory data for the very first time. This may take several minutes depending on the size of your Active Directory. Please wait...", "")
                        ' Runs the audit and produces all reports for this domain before the next
                        ' status message is raised.
                        Call CollectAuditingData(exportSettingValue, strFolderName)
                        RaiseEvent OnCollectChangeEventHandler1("Collecting data for " + exportSettingValue.DomainName + " domain...", "")
                    End If
                    ' These resets keep credentials and scope from one domain out of the next;
                    ' IncludeSubContainers is not reset here but is rebuilt at the next resize.
                    .DomainName = String.Empty
                    .DomainControllerName = String.Empty
                    .UserName = String.Empty
                    .Password = String.Empty
                    .AuditingScope = Nothing
                End With


            Next m


        Catch ex As Exception
            Utilities.WriteToLog(m_ModuleName, "CollectMainSnapShot", ex.Message, 0, "")
        End Try
    End Sub


    ''' <summary>
    ''' Sets exportSettings only when ServerSettings.XML exists and its tblTaskExportSettings table
    ''' has rows; otherwise the caller's value, Nothing here, is left unchanged.
    ''' </summary>
    Private Sub GetExportSettingsFromTask(ByRef exportSettings As TaskInfo)
        Dim strxmlpath As String
        Dim dsSettings As New DataSet()
        Dim exportDataTable As New DataTable("tblTaskExportSettings")
        Dim drwSetting As DataRow
        drwSetting = Nothing
        Try
            Dim settingFile As String = "ServerSettings.XML"
            strxmlpath = Product.ApplicationSettingsPath(settingFile)

            CommonFunctions.SetReportHeader("Task Export Settings", exportDataTable)
            If System.IO.File.Exists(strxmlpath) = True Then
                dsSettings.ReadXml(strxmlpath)
                ' DataTableCollection returns Nothing for a missing table name, which the next
                ' check handles.
                exportDataTable = dsSettings.Tables("tblTaskExportSettings")
                If exportDataTable IsNot Nothing Then

                    If exportDataTable.Rows.Count > 0 Then
                        exportSettings = New TaskInfo()
                        With exportSettings

                            ' Every row is copied into the same object, so with several rows the
                            ' values of the last row win.
                            For Each drwSetting In exportDataTable.Rows
                                .ExportReport = CBool(drwSetting("Export"))
                                .ExportFormat = CStr(drwSetting("Export Format"))
                                .ExportPath = CStr(drwSetting("Export Path"))
                                .ExportToTimeStampFolder = CBool(drwSetting("Create Time Stamp Folder"))
                                .PrintReport = CBool(drwSetting("Print"))
                                .PrinterName = CStr(drwSetting("Printer"))
                                ' Page setup is read only when Page Height has a value; otherwise
                                ' PapersSize keeps the TaskInfo default, and GenerateReport falls
                                ' back to letter size when it is Nothing.
                                If String.IsNullOrEmpty(Convert.ToString(drwSetting("Page Height"))) = False Then
                                    .PagesSetupInfo.IsLandScape = CBool(drwSetting("IsLandscape Mode"))
                                    .PagesSetupInfo.MarginRegion = New System.Drawing.Printing.Margins(CInt(drwSetting("Page Left Margin")), CInt(drwSetting("Page Right Margin")), CInt(drwSetting("Page Top Margin")), CInt(drwSetting("Page Bottom Margin")))
                                    .PagesSetupInfo.PapersSize = New System.Drawing.Printing.PaperSize()
                                    .PagesSetupInfo.PapersSize.RawKind = CInt(drwSetting("Page Raw Kind"))
                                    .PagesSetupInfo.PapersSize.Width = CInt(drwSetting("Page Width"))
                                    .PagesSetupInfo.PapersSize.Height = CInt(drwSetting("Page Height"))
                                    .PagesSetupInfo.SourceName = CStr(drwSetting("Paper Source Name"))
                                End If
                                .EmailReport = CBool(drwSetting("E-mail"))
                                .EMailAttachFormat = CStr(drwSetting("E-mail Format"))
                                .EMailToAddress = CStr(drwSetting("To Address"))
                                .EMailFromAddress = CStr(drwSetting("From Address"))
                                .EMailSubjectText = CStr(drwSetting("Mail Subject"))
                                .EMailBodyText = CStr(drwSetting("Mail Body Text"))
                                .SMTPServerName = CStr(drwSetting("SMTP Server"))
                                .EMailCanCompress = CBool(drwSetting("Is Zip Format"))
                            Next
                        End With

                        exportDataTable = Nothing
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any missing column or bad conversion lands here, and exportSettings may then hold a
            ' partly filled object.
            Utilities.WriteToLog(m_ModuleName, "GetExportSettingsFromXML", ex.Message, 0, "")
            exportDataTable = Nothing
        Finally
            ' Only reached with a non-Nothing table on paths that did not clear it; both success
            ' and failure set it to Nothing first.
            If exportDataTable IsNot Nothing Then
                exportDataTable.Dispose()
                dsSettings.Dispose()
            End If
            drwSetting = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' The audit must finish before the change tables are read, because the reports are built from
    ''' the tables it fills in the SQL database.
    ''' </summary>
    Private Sub CollectAuditingData(ByRef exportSettings As TaskInfo, ByVal folderPAth As String)
        Try

            Dim objAudit As Manager.Audit
            Dim sqlString As String
            Dim cn As SqlClient.SqlConnection
            Dim bADAuditingValue As Boolean
            Dim bADGPOValue As Boolean
            Dim strFileName As String

            Utilities.WriteToLog(m_ModuleName, "CollectAuditingData", exportSettings.DomainControllerName + " - Start at time - " + Date.Now.ToString, 0, "")
            objAudit = New Manager.Audit
            bADAuditingValue = False
            bADGPOValue = False
            With objAudit
                .DomainName = exportSettings.DomainName
                .HostName = exportSettings.DomainControllerName
                .UserName = exportSettings.UserName
                .Password = exportSettings.Password

                .AuditingScope = exportSettings.AuditingScope
                .IncludeSubContainers = exportSettings.IncludeSubContainers
                .IncludeGPOAuditing = exportSettings.IncludeGPOAuditing
                .CollectEventLog = exportSettings.EventLogCollection
                ' Passing updatestatus lets the audit report progress through this form's status
                ' event while it runs.
                .Collect(AddressOf Me.updatestatus)
            End With
            objAudit = Nothing
            cn = Nothing

            ' The change table is named from the domain, e.g. "corp.local" gives
            ' "corp.local-ADCT_CH"; doubling any "]" keeps the name valid inside the bracketed
            ' identifier.
            strFileName = exportSettings.DomainName + "-ADCT_CH"
            Dim dtblAuditingInfo As DataTable = Nothing
            If Database.HasData(Utilities.SQLDBName, strFileName) = True Then

                sqlString = "SELECT [Object Name],[Object Path],[Object Class],[Change Type],[Property Name],[Old Value],[New Value],[Change made by],[Change made on] FROM [" + strFileName.Replace("]", "]]") + "]"
                ' If the connection cannot be opened the table stays Nothing, GenerateReport then
                ' does nothing, yet the flag below is still set.
                If Database.OpenSQLConnection(Utilities.SQLDBName, cn, "", "") = True Then
                    dtblAuditingInfo = Database.OpenDataTableWithQuery(sqlString, cn, "")
                    Database.CloseSQLCOnnection(cn)
                End If
                GenerateReport(exportSettings, folderPAth, "Active Directory - Auditing(" & exportSettings.DomainName & ")", exportSettings.DomainName & "(" & exportSettings.DomainControllerName & ")", dtblAuditingInfo)

                ' Set because HasData found rows, whether or not a report was produced.
                bADAuditingValue = True


            End If

            ' Group Policy changes come from a second table with its own column set, including
            ' Category instead of Object Class.
            strFileName = exportSettings.DomainName + "-ADCT_GPOCH"
            dtblAuditingInfo = Nothing
            If Database.HasData(Utilities.SQLDBName, strFileName) = True Then

                sqlString = "SELECT [Object Name],[Object Path], [Change Type], [Category], [Property Name], [Old Value], [New Value], [Change made by], [Change made on] FROM [" + strFileName.Replace("]", "]]") + "]"
                If Database.OpenSQLConnection(Utilities.SQLDBName, cn, "", "") = True Then
                    dtblAuditingInfo = Database.OpenDataTableWithQuery(sqlString, cn, "")
                    Database.CloseSQLCOnnection(cn)
                End If
                GenerateReport(exportSettings, folderPAth, "Active Directory - GPO(" & exportSettings.DomainName & ")", exportSettings.DomainName & "(" & exportSettings.DomainControllerName & ")", dtblAuditingInfo)
                bADGPOValue = True

            End If
            Utilities.WriteToLog(m_ModuleName, "CollectAuditingData - Before condition", exportSettings.DomainControllerName + " - End at time - " + Date.Now.ToString, 0, "")
            ' Either table having data counts as changes for the domain; the two status texts
            ' differ only in whether changes were detected.
            If (bADAuditingValue = True Or bADGPOValue = True) Then
                Utilities.WriteToLog(m_ModuleName, "CollectAuditingData", exportSettings.DomainControllerName + " - End at time - " + Date.Now.ToString, 0, "")
                updatestatus("Collecting Active Directory changes from the domain - " + Utilities.Quotes(exportSettings.DomainName.ToUpper), "Changes detected for the domain -" + Utilities.Quotes(exportSettings.DomainName.ToUpper))
                Utilities.WriteToLog(m_ModuleName, "CollectAuditingData", "Changes detected for the domain - " + Utilities.Quotes(exportSettings.DomainName.ToUpper), 0, "")

            Else
                updatestatus("Collecting Active Directory changes from the domain - " + Utilities.Quotes(exportSettings.DomainName.ToUpper), "No changes were detected since the last time a check was performed for the Domain - " + Utilities.Quotes(exportSettings.DomainName.ToUpper))
                Utilities.WriteToLog(m_ModuleName, "CollectAuditingData", "No changes were detected since the last time a check was performed for the Domain -" + Utilities.Quotes(exportSettings.DomainName.ToUpper), 0, "")
            End If

        Catch ex As Exception
            Utilities.WriteToLog(m_ModuleName, "CollectAuditingData", ex.Message, 0, "")
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing but set and restore the cursor when dtblReportData is Nothing; otherwise it
    ''' builds one report object and applies the export, print and e-mail options independently,
    ''' each by its own flag.
    ''' </summary>
    Private Sub GenerateReport(ByVal exportSettings As TaskInfo, ByVal folderPath As String, ByVal reportTitle As String, ByVal reportName As String, ByRef dtblReportData As DataTable)
        Dim objReportManager As Pelvera.ReportViewer.Manager.Main = Nothing

        Dim strReportFormat As String = exportSettings.ExportFormat
        Dim iMarginTop As Double
        Dim iMarginRight As Double
        Dim iMArginLeft As Double
        Dim iMarginButton As Double
        Dim PaperWidth As Double
        Dim PaperHeight As Double
        Try
            Dim strMailSubject As String
            Dim strSMTPServer As String
            Dim strMailBody As String
            Cursor.Current = Cursors.WaitCursor

            If dtblReportData IsNot Nothing Then

                objReportManager = New Pelvera.ReportViewer.Manager.Main("Active Directory Change Tracker", "2.3", "ADChangeTracker", Product.CurrentPath(String.Empty), Product.CurrentPath("ADChangeTrackerErrorLog.Log"), Product.IsEvalVersion, Product.LicenseDisplayName, 100, False, False, True, False)
                If String.IsNullOrEmpty(reportTitle) = False Then
                    objReportManager.AddReportHeader("Report Name", reportTitle)
                End If
                If String.IsNullOrEmpty(reportName) = False Then
                    objReportManager.AddReportHeader("Source", reportName)
                End If
                ' The headers above keep the original title, while colons, slashes and equals
                ' signs are turned into hyphens before the title is passed on with the folder
                ' path.
                reportTitle = reportTitle.Replace(":", "-")
                reportTitle = reportTitle.Replace("/", "-")
                reportTitle = reportTitle.Replace("=", "-")
                strReportFormat = exportSettings.ExportFormat
                If exportSettings.ExportReport = True Then

                    RaiseEvent OnCollectChangeEventHandler1("Exporting " + reportTitle + " report...", "")
                    ' Exports always use letter size, 8.5 by 11 inches with quarter-inch margins,
                    ' whatever page setup was stored.
                    objReportManager.SetExportPageSetupSettings(True, 8.5D, 11D, "", 0.25D, 0.25D, 0.25D, 0.25D)
                    ' The export runs only if both the report build and the viewer load succeed; a
                    ' failure at either step skips it silently.
                    If objReportManager.CreateReportUsingDataTable(dtblReportData) = True Then
                        If objReportManager.LoadReportViewer = True Then
                            objReportManager.Export(folderPath, reportTitle, strReportFormat, True, "")
                        End If
                    End If

                End If
                If exportSettings.PrintReport = True Then

                    RaiseEvent OnCollectChangeEventHandler1("Printing " + reportTitle + " report...", "")
                    With exportSettings
                        If .PagesSetupInfo.PapersSize IsNot Nothing Then
                            ' Stored values are hundredths of an inch, so a width of 850 becomes
                            ' 8.5, and a height of 1169 becomes 11.69.
                            PaperWidth = .PagesSetupInfo.PapersSize.Width / 100
                            PaperHeight = .PagesSetupInfo.PapersSize.Height / 100
                            ' Margins use the same hundredths scale as the paper size, e.g. a
                            ' stored left margin of 25 becomes 0.25.
                            iMArginLeft = .PagesSetupInfo.MarginRegion.Left / 100
                            iMarginRight = .PagesSetupInfo.MarginRegion.Right / 100
                            iMarginTop = .PagesSetupInfo.MarginRegion.Top / 100
                            iMarginButton = .PagesSetupInfo.MarginRegion.Bottom / 100

                            If objReportManager.PrintReportData(.PrinterName, folderPath, reportTitle, strReportFormat, True, .PagesSetupInfo.IsLandScape, CDec(PaperWidth), CDec(PaperHeight), .PagesSetupInfo.SourceName, CDec(iMArginLeft), CDec(iMarginRight), CDec(iMarginTop), CDec(iMarginButton)) = True Then
                            End If
                        Else
                            ' With no stored paper size, printing uses portrait letter size with
                            ' quarter-inch margins, matching the export defaults.
                            If objReportManager.PrintReportData(.PrinterName, folderPath, reportTitle, strReportFormat, True, False, 8.5D, 11D, "", 0.25D, 0.25D, 0.25D, 0.25D) = True Then
                            End If
                        End If
                    End With

                End If
                If exportSettings.EmailReport = True Then
                    strSMTPServer = exportSettings.SMTPServerName
                    strMailSubject = ""
                    strMailBody = ""
                    Dim strfileName As String = ""
                    ' Without an SMTP server the e-mail is skipped and only logged; nothing else
                    ' checks the addresses before sending.
                    If String.IsNullOrEmpty(strSMTPServer) = False Then
                        ' An empty strMailSubject is passed after the server name, alongside the
                        ' configured subject text, and the report table is handed over with the
                        ' report name.
                        Utilities.SendEmailInNonInteractiveMode(reportTitle, exportSettings.EMailFromAddress, exportSettings.EMailToAddress, exportSettings.EMailSubjectText, exportSettings.EMailBodyText, exportSettings.EMailAttachFormat, exportSettings.SMTPServerName, strMailSubject, exportSettings.EMailCanCompress, reportName, dtblReportData, Product.IsEvalVersion, "")
                    Else
                        Utilities.WriteToLog("frmRotatingProgressDialog", "ExportReportInfo", "Send E-mail failed: SMTP Server is empty", Err.Number, "")
                    End If
                End If

            End If

            Cursor.Current = Cursors.Default
        Catch ex As Exception
            Utilities.WriteToLog("frmRotatingProgressDialog", "ExportReportInfo", ex.Message, Err.Number, "")
        Finally
            objReportManager = Nothing
        End Try

    End Sub


End Class
