' Runs a scheduled collection and reporting pass in a small progress window. Load prepares the
' labels and progress bar. The first Activated event starts the background worker, whose DoWork
' runs CollectData; the form closes when the worker completes. CollectData reads domain settings
' and export settings. For each configured domain it fills the shared objTaskInfo, has
' CheckAndTakeSnapShot run an audit collection and read the change tables back from SQL, and
' passes each table to ExportReportInfo to export, print or e-mail. Worker-thread code changes the
' labels and progress bar only through helpers that call Me.Invoke.
Imports Pelvera.ADChangeTracker.Common

Public Class frmExporter

#Region " Class/Module Level Declarations "
    ''' <summary>
    ''' Passed as the source name to every Utilities.WriteToLog call in this form.
    ''' </summary>
    Private Const ClassName As String = "SCHEDULE-frmExporter"
    ''' <summary>
    ''' Guards the Activated handler so the worker is started once, even though the form can be
    ''' activated many times.
    ''' </summary>
    Private mblnIsAlreadyActivated As Boolean
    ''' <summary>
    ''' Load sets this to True before the form is first activated, so Activated only ends the
    ''' process if that never happened.
    ''' </summary>
    Private mblnCanShowSplashScreen As Boolean
    ''' <summary>
    ''' Task settings shared by CollectData, CheckAndTakeSnapShot and ExportReportInfo. Per-domain
    ''' fields are overwritten for each settings row and cleared after it.
    ''' </summary>
    Private objTaskInfo As Channel.TaskInfo
#End Region


#Region " Events, Delegates & Handlers "
    Public Event OnCollectChangeEventHandler1(ByVal messageTItle As String, ByVal messageDescription As String)
    ''' <summary>
    ''' Signatures used to marshal label text and progress values from the worker thread to the UI
    ''' thread through Me.Invoke.
    ''' </summary>
    Private Delegate Sub StatusTextHandler(ByVal textEntry As String)
    Private Delegate Sub ProgressHandler(ByVal iProgressValue As Integer)
    Public Delegate Sub OnProgressBarUpdateEventHandler(ByVal iProgressValue As Integer, ByVal iProgressMaximumValue As Integer)
    Public Delegate Sub OnDomainNameUpdateEventHandler(ByVal DomainName As String, ByVal HostName As String)
#End Region

#Region " Methods "

    Private Sub frmExporter_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        On Error Resume Next

        ' "End" stops the whole process at once, not just this form.
        If mblnCanShowSplashScreen = False Then End

        If mblnIsAlreadyActivated Then Exit Sub
        mblnIsAlreadyActivated = True
        ' Show is wrapped in Refresh calls so the window is painted before the worker starts
        ' changing it from another thread.
        Me.Refresh()
        Me.Show()
        Me.Refresh()

        ' Load has already reset the progress bar and created objTaskInfo, which CollectData
        ' replaces again on the worker thread.
        Worker.RunWorkerAsync()
    End Sub

    Private Sub frmExporter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mblnIsAlreadyActivated = False
        mblnCanShowSplashScreen = True
        ' Combines a long date such as "05 March, 2021" with the current time of day.
        lblStartTime.Text = Today.ToString("dd MMMM, yyyy") + " " + TimeOfDay

        objTaskInfo = New Channel.TaskInfo

        pbrStatus.Minimum = 0
        pbrStatus.Maximum = 100
        pbrStatus.Value = 0

        ' Runs on the UI thread during Load, so it sets the label directly rather than going
        ' through Invoke.
        Me.lblOverallProcessAppendText("Initializing...")
        Me.Text = "ADChangeTracker - Schedule Task" & " - " & "ADChangeTracker-Auditing"
        ' Passes the window handle truncated to a 32-bit integer, matching the Declare at the end
        ' of the class.
        SetActiveWindow(Me.Handle.ToInt32)
    End Sub

    ''' <summary>
    ''' Safe to call only from the UI thread. Worker code must use lblUpdateVariablesAppendText
    ''' instead.
    ''' </summary>
    Private Sub lblOverallProcessAppendText(ByVal strMessage As String)
        lblOverallProcessDescription.Text = strMessage
        lblOverallProcessDescription.Refresh()
    End Sub

    ''' <summary>
    ''' Callable from any thread, and also handed to Audit.Collect as its status callback. Me.Invoke
    ''' blocks the caller until the UI thread has set the label. A null or empty argument leaves
    ''' that label unchanged, so ("text", "") updates only the overall label.
    ''' </summary>
    Private Sub lblUpdateVariablesAppendText(ByVal strMessageOverAll As String, ByVal strMessageCurrent As String)

        If Not String.IsNullOrEmpty(strMessageOverAll) Then
            Me.Invoke(New StatusTextHandler(AddressOf lblOverallProcessDescriptionChanged), strMessageOverAll)
        End If

        If Not String.IsNullOrEmpty(strMessageCurrent) Then
            Me.Invoke(New StatusTextHandler(AddressOf lblCurrentProcessDescriptionChanged), strMessageCurrent)
        End If
    End Sub

    Private Sub lblOverallProcessDescriptionChanged(ByVal textEntry As String)
        lblOverallProcessDescription.Text = textEntry
        lblOverallProcessDescription.Refresh()
    End Sub

    Private Sub lblCurrentProcessDescriptionChanged(ByVal textEntry As String)
        lblCurrentProcessDescription.Text = textEntry
        lblCurrentProcessDescription.Refresh()
    End Sub

    ''' <summary>
    ''' Uses the same empty-string skip rule as lblUpdateVariablesAppendText. The iIndex parameter
    ''' is not read.
    ''' </summary>
    Private Sub lblUpdateDomainAndHostNames(ByVal DomainName As String, ByVal HostName As String, Optional ByVal iIndex As Integer = -1)
        If Not String.IsNullOrEmpty(DomainName) Then
            Me.Invoke(New StatusTextHandler(AddressOf lblDomainNameChanged), DomainName)
        End If

        If Not String.IsNullOrEmpty(HostName) Then
            Me.Invoke(New StatusTextHandler(AddressOf lblDCNameChanged), HostName)
        End If
    End Sub

    Private Sub lblDomainNameChanged(ByVal textEntry As String)
        lblDomainName.Text = textEntry
        lblDomainName.Refresh()
    End Sub

    Private Sub lblDCNameChanged(ByVal textEntry As String)
        lblDCName.Text = textEntry
        lblDCName.Refresh()
    End Sub

    ''' <summary>
    ''' A value of zero or less means "leave unchanged", which is why callers pass -1 for the part
    ''' they do not set. Any positive value is added to the bar; it is not treated as a new
    ''' position.
    ''' </summary>
    Private Sub lblPbrStatus3UpdateProgressBar(ByVal iProgressValue As Integer, ByVal iProgressMaximumValue As Integer)

        If iProgressValue > 0 Then
            Me.Invoke(New ProgressHandler(AddressOf lblPbrStatus3UpdateProgressBarValue), iProgressValue)
        End If

        If iProgressMaximumValue > 0 Then
            Me.Invoke(New ProgressHandler(AddressOf lblPbrStatus3UpdateProgressBarMax), iProgressMaximumValue)
        End If
    End Sub

    Private Sub lblPbrStatus3UpdateProgressBarValue(ByVal iProgressValue As Integer)
        ' The total is capped at Maximum. For example, with Maximum 25 and Value 20, adding 10
        ' gives 25, not 30.
        pbrStatus.Value = Math.Min(pbrStatus.Value + iProgressValue, pbrStatus.Maximum)
        pbrStatus.Refresh()
    End Sub

    Private Sub lblPbrStatus3UpdateProgressBarMax(ByVal iProgressMaximumValue As Integer)
        ' Runs only for positive values, so a Maximum of zero or less is never set here.
        pbrStatus.Maximum = iProgressMaximumValue
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork
        Dim objWorker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        ' CollectData does all of its work on this worker thread. Cancellation is only checked
        ' after it returns, so a cancel request does not interrupt the collection.
        CollectData()

        ' If the operation was canceled by the user, 
        ' set the DoWorkEventArgs.Cancel property to true.
        If objWorker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        ' Closes the form after every outcome of DoWork, including cancellation or an exception.
        Me.Close()
    End Sub

    Private Sub CollectData()

        ' Any failing statement below is skipped and execution continues with the next one, so
        ' partial failures (for example, a directory that cannot be created) do not stop later
        ' domains.
        On Error Resume Next

        Dim row As DataRow
        Dim objDomainServerSettings As DataTable
        Dim iTotalRecordsCount As Integer
        Dim ustrScope() As String
        Dim ustrAuditingScope() As String

        Dim strExportPath As String = String.Empty
        Dim oAudit As Manager.AuditingInfoBase
        Dim objServiceInterface As Channel.IWindowsServiceManager
        Dim dtmNowpresent As Date
        Dim strTimeStamp As String = ""
        ' A fresh TaskInfo replaces the one made in Load, so no values carry over from there.
        objTaskInfo = New Channel.TaskInfo

        objDomainServerSettings = Utilities.GetDomainServerSettingsFromXML()

        If objDomainServerSettings Is Nothing OrElse objDomainServerSettings.Rows.Count <= 0 Then
            Utilities.WriteToLog(ClassName, "frmExporter_Load", "Could not find Domain settings", 0, "")
            ' Close must run on the UI thread, hence Invoke. RunWorkerCompleted will also call
            ' Close after this Exit Sub.
            Me.Invoke(New MethodInvoker(AddressOf Me.Close))
            Exit Sub
        End If
        iTotalRecordsCount = objDomainServerSettings.Rows.Count

        ' Maximum becomes 100 divided by the domain count, using CInt's round-half-to-even. For
        ' example, 4 rows give 25, 3 rows give 33, and 1 row gives 100.
        lblPbrStatus3UpdateProgressBar(-1, CInt(100 / iTotalRecordsCount))

        ' Adds 10 as the initial step, capped at the new Maximum. With 20 rows the Maximum is 5,
        ' so the bar is already full.
        lblPbrStatus3UpdateProgressBar(10, -1)

        Me.lblUpdateVariablesAppendText("Retrieving export settings...", "")
        ' Fills objTaskInfo by reference with the export path, task name and the export, print and
        ' e-mail options read below.
        Utilities.GetExportSettingsFromXML(objTaskInfo)

        Me.lblUpdateVariablesAppendText("Retrieving settings...", "")

        objServiceInterface = New Manager.Audit

        ' Only two status strings produce a warning, and neither stops the run. Collection
        ' continues even if the service is missing or stopped.
        Select Case objServiceInterface.ServiceStatus()
            Case "Service not found"
                Me.lblUpdateVariablesAppendText("The service - 'ADCT Listener Service' is not installed in your machine.", "")
            Case "Stopped"
                Me.lblUpdateVariablesAppendText("ADCT Listener Service is currently not running.", "")
        End Select

        oAudit = New Manager.AuditingInfoBase
        ' Called before any domain is collected. The AuditingInfoBase instance is released right
        ' after.
        oAudit.CheckDB()
        oAudit = Nothing

        Me.lblUpdateVariablesAppendText("Preparing to collect data...", "")

        strExportPath = objTaskInfo.ExportPath
        If Not System.IO.Directory.Exists(strExportPath) Then
            System.IO.Directory.CreateDirectory(objTaskInfo.ExportPath)
        End If

        dtmNowpresent = Now()
        strTimeStamp = dtmNowpresent.ToString("yyyy-MM-dd HH-mm-ss")

        ' The error log goes to ExportPath\TaskName\ADChangeTrackerErrorLog.Log. It is stored in a
        ' global so the profile warning below, and possibly other code, can write there.
        gstrScheduleErrorlogFilePath = System.IO.Path.Combine(strExportPath, objTaskInfo.TaskName)

        If Not System.IO.Directory.Exists(gstrScheduleErrorlogFilePath) Then
            System.IO.Directory.CreateDirectory(gstrScheduleErrorlogFilePath)
        End If

        gstrScheduleErrorlogFilePath = System.IO.Path.Combine(gstrScheduleErrorlogFilePath, "ADChangeTrackerErrorLog.Log")

        If objTaskInfo.ExportToTimeStampFolder = True Then

            ' In timestamp mode, reports go to ExportPath\TaskName\yyyy-MM-dd HH-mm-ss, so each
            ' run gets its own folder. Err.Clear discards any error from CreateDirectory, such as
            ' the folder already existing.
            strExportPath = strExportPath & "\" & objTaskInfo.TaskName
            System.IO.Directory.CreateDirectory(strExportPath)
            Err.Clear()
            strExportPath = strExportPath & "\" & strTimeStamp
            ' Removing dashes, dots and spaces turns "yyyy-MM-dd HH-mm-ss" into "yyyyMMddHHmmss",
            ' which is then prefixed with the task name.
            strTimeStamp = strTimeStamp.Replace("-", "")
            strTimeStamp = strTimeStamp.Replace(".", "")
            strTimeStamp = strTimeStamp.Replace(" ", "")

            strTimeStamp = objTaskInfo.TaskName & "-" & strTimeStamp
            System.IO.Directory.CreateDirectory(strExportPath)
            Err.Clear()
        Else
            ' Without timestamp folders, reports are written straight into ExportPath, and any log
            ' file of that name in the folder is deleted first.
            System.IO.File.Delete(strExportPath & "\ADChangeTrackerErrorLog.Log")
        End If

        ' Each settings row is one domain. Its values are loaded into the shared objTaskInfo,
        ' used, and then cleared at the end of the iteration.
        For i As Integer = 0 To objDomainServerSettings.Rows.Count - 1
            row = objDomainServerSettings.Rows(i)
            With objTaskInfo
                .DomainName = row("Domain Name")
                .DomainControllerName = row("Domain COntroller Name")
                Me.lblUpdateDomainAndHostNames(row("Domain Name"), row("Domain COntroller Name"))

                If Not String.IsNullOrEmpty(row("Tracking Scope").ToString()) Then
                    ' "Tracking Scope" holds entries separated by "|", each written as
                    ' "scope;flag". For example, "X;True|Y;False" gives AuditingScope {X, Y} and
                    ' IncludeSubContainers {True, False}.
                    ustrScope = row("Tracking Scope").ToString().Split("|")
                    If Not (ustrScope Is Nothing) Then
                        If (ustrScope.Length > 0) Then
                            Array.Resize(.AuditingScope, ustrScope.Length)
                            ' Setting the array to Nothing before Array.Resize gives a new
                            ' all-False array, so flags from the previous domain are not kept.
                            .IncludeSubContainers = Nothing
                            Array.Resize(.IncludeSubContainers, ustrScope.Length)
                            For j As Integer = 0 To ustrScope.Length - 1
                                If Not String.IsNullOrEmpty(ustrScope(j)) Then
                                    ustrAuditingScope = ustrScope(j).Split(";")
                                    .AuditingScope(j) = ustrAuditingScope(0)
                                    ' If an entry has no ";", index 1 raises an error that Resume
                                    ' Next skips, so that flag stays False.
                                    .IncludeSubContainers(j) = CBool((ustrAuditingScope(1)))
                                Else
                                    ' An empty segment, as in "X;True||Y;False", leaves a Nothing
                                    ' scope slot at that position.
                                    .AuditingScope(j) = Nothing
                                End If
                            Next
                        End If
                    End If
                End If

                .UserName = row("User Name")

                .IncludeGPOAuditing = row("GPO Tracking")

                .EventLogCollection = row("Event Log Collection")
                If Not String.IsNullOrEmpty(.UserName) Then
                    ' The password comes only from a stored profile for this user name. If there
                    ' is no profile, a warning goes to the task's error log and the password stays
                    ' empty.
                    If ProfileManagerBase.IsProfileExists(objTaskInfo.UserName) Then
                        Dim Credential As System.Net.NetworkCredential
                        Credential = CType(ProfileManagerBase.GetNetworkCredential(objTaskInfo.UserName), System.Net.NetworkCredential)
                        objTaskInfo.Password = Credential.Password
                        Credential = Nothing
                    Else
                        Utilities.WriteToLog(ClassName, "CollectData", "Stored profile for the username '" & objTaskInfo.UserName & "' not available.", 0, gstrScheduleErrorlogFilePath)
                    End If
                    ' A user name with no password is cleared as well, so the audit receives empty
                    ' credentials rather than a user name alone.
                    If String.IsNullOrEmpty(objTaskInfo.Password) Then
                        objTaskInfo.UserName = ""
                        objTaskInfo.Password = ""
                    End If
                End If

                ' A row missing either the domain or the controller name is skipped, with no
                ' collection or report.
                If Not String.IsNullOrEmpty(objTaskInfo.DomainName) AndAlso Not String.IsNullOrEmpty(objTaskInfo.DomainControllerName) Then
                    Me.CheckAndTakeSnapShot(strExportPath, iTotalRecordsCount)
                End If

                ' Cleared so the next row cannot reuse this domain's identity, credentials or
                ' scope.
                objTaskInfo.DomainName = String.Empty
                objTaskInfo.DomainControllerName = String.Empty
                objTaskInfo.UserName = String.Empty
                objTaskInfo.Password = String.Empty
                objTaskInfo.AuditingScope = Nothing
            End With
        Next i
    End Sub

    ''' <summary>
    ''' Collects audit data for the domain now in objTaskInfo, then reads that domain's two change
    ''' tables and sends each one that has data to ExportReportInfo. Any exception is logged and
    ''' ends only this domain's snapshot.
    ''' </summary>
    Private Sub CheckAndTakeSnapShot(ByVal strExportPath As String, ByVal iTotalRecordsCount As Integer)

        Try

            Dim objAudit As Manager.Audit
            Dim objSqlConnection As SqlClient.SqlConnection
            Dim strSQLQuery As String
            Dim objDataTable As DataTable

            objAudit = New Manager.Audit

            Me.lblUpdateVariablesAppendText("Collecting data for " & objTaskInfo.DomainName & " domain...", "")
            With objAudit
                .DomainName = objTaskInfo.DomainName
                .HostName = objTaskInfo.DomainControllerName
                .UserName = objTaskInfo.UserName
                .Password = objTaskInfo.Password
                .AuditingScope = objTaskInfo.AuditingScope
                .IncludeSubContainers = objTaskInfo.IncludeSubContainers
                .IncludeGPOAuditing = objTaskInfo.IncludeGPOAuditing
                .CollectEventLog = objTaskInfo.EventLogCollection
                ' Collect reports its progress through lblUpdateVariablesAppendText, which
                ' marshals to the UI thread, so it can safely be called from this worker thread.
                .Collect(AddressOf Me.lblUpdateVariablesAppendText)
            End With
            objAudit = Nothing
            objSqlConnection = Nothing
            Dim strDBName As String = Utilities.SQLDBName
            Dim strDBPassword As String = ""
            Dim strErrorDescription As String = ""
            Dim strTableName As String
            ' This first open only decides whether any tables are read. Each query below reopens
            ' objSqlConnection and closes it right after reading.
            If Database.OpenSQLConnection(strDBName, objSqlConnection, strDBPassword, strErrorDescription) Then
                ' Tables are named after the domain, such as "corp-ADCT_CH" for domain "corp". Any
                ' "]" in the name is doubled so the name stays inside its bracketed identifier.
                strTableName = objTaskInfo.DomainName & "-" & "ADCT_CH"
                If Database.HasData(Utilities.SQLDBName, strTableName) Then
                    strSQLQuery = "SELECT [Object Name],[Object Path],[Object Class],[Change Type],[Property Name],[Old Value],[New Value],[Change made by],[Change made on] FROM [" & strTableName.Replace("]", "]]") & "]"
                    If Database.OpenSQLConnection(Utilities.SQLDBName, objSqlConnection, "", strErrorDescription) Then
                        objDataTable = Database.OpenDataTableWithQuery(strSQLQuery, objSqlConnection, "")
                        Database.CloseSQLCOnnection(objSqlConnection)
                    End If

                    ' Adds half the domain count to the bar. With 4 domains, CInt(2) adds 2; with
                    ' 5, CInt(2.5) rounds to even and adds 2.
                    lblPbrStatus3UpdateProgressBar(CInt(iTotalRecordsCount / 2), -1)

                    Me.lblUpdateVariablesAppendText("Exporting auditing report for " & objTaskInfo.DomainName & "...", "")
                    ' If the query did not run, objDataTable stays Nothing, and ExportReportInfo
                    ' then does nothing.
                    Me.ExportReportInfo(objTaskInfo, strExportPath, "Active Directory - Auditing(" & objTaskInfo.DomainName & ")", objTaskInfo.DomainName & "(" & objTaskInfo.DomainControllerName & ")", objDataTable)
                End If

                strTableName = objTaskInfo.DomainName & "-" & "ADCT_GPOCH"
                ' Reset so a failed GPO query cannot resend the auditing table read above.
                objDataTable = Nothing
                If Database.HasData(Utilities.SQLDBName, strTableName) Then
                    strSQLQuery = "SELECT [Object Name], [Object Path], [Change Type], [Category], [Property Name], [Old Value], [New Value], [Change made by], [Change made on] FROM [" & strTableName.Replace("]", "]]") & "]"
                    If Database.OpenSQLConnection(Utilities.SQLDBName, objSqlConnection, "", strErrorDescription) Then
                        objDataTable = Database.OpenDataTableWithQuery(strSQLQuery, objSqlConnection, "")
                        Database.CloseSQLCOnnection(objSqlConnection)
                    End If
                    lblPbrStatus3UpdateProgressBar(CInt(iTotalRecordsCount / 2), -1)

                    Me.lblUpdateVariablesAppendText("Exporting auditing report for " & objTaskInfo.DomainName & "...", "")
                    Me.ExportReportInfo(objTaskInfo, strExportPath, "Active Directory - GPO(" & objTaskInfo.DomainName & ")", objTaskInfo.DomainName & "(" & objTaskInfo.DomainControllerName & ")", objDataTable)
                End If
                Database.CloseSQLCOnnection(objSqlConnection)
            End If


        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "CheckAndTakeSnapShot", ex.Message, 0, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills a grid from a query using the already-open connection. It does nothing for an empty
    ''' query or a connection that is not open. Rows are bound only when the result has some. After
    ''' binding, the last column fills the remaining width and the grid is sorted by its first
    ''' column.
    ''' </summary>
    Private Sub DisplayInGrid(ByRef DataGrid As DataGridView, ByVal strSQLQuery As String, ByVal strCustomMsg As String, ByRef objSqlConnection As SqlClient.SqlConnection)

        On Error GoTo ErrHandler

        Dim objDataAdapter As SqlClient.SqlDataAdapter = Nothing
        Dim objDataSet As DataSet = Nothing

        If String.IsNullOrEmpty(strSQLQuery) Then
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor

        ' Errors from clearing columns are ignored. The outer handler is restored right after.
        On Error Resume Next
        DataGrid.Columns.Clear()
        On Error GoTo ErrHandler

        If objSqlConnection.State = ConnectionState.Open Then

            objDataAdapter = New SqlClient.SqlDataAdapter(strSQLQuery, objSqlConnection)
            objDataSet = New DataSet
            objDataAdapter.Fill(objDataSet, "ResultTable")

            Err.Clear()
            If objDataSet.Tables("ResultTable").Rows.Count > 0 Then
                DataGrid.DataSource = objDataSet.Tables("Resulttable")
            End If

        End If

' Runs on both success and error. Sort errors, such as sorting a grid with no columns, are ignored
' under Resume Next.
ExitHandler:
        If DataGrid.ColumnCount > 0 Then
            DataGrid.Columns(DataGrid.ColumnCount - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            DataGrid.Columns(DataGrid.ColumnCount - 1).MinimumWidth = DataGrid.Columns.Item(0).Width
        End If
        On Error Resume Next
        Err.Clear()
        DataGrid.Sort(DataGrid.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        Cursor.Current = Cursors.Default
        Exit Sub

ErrHandler:
        If Err.Number <> 0 Then
            ' Error 3265 resumes at the statement after the one that failed. Every other error
            ' shows a message box and then jumps to ExitHandler.
            If Err.Number = 3265 Then
                Resume Next
            End If
            Dim strMessage As String = "The following error occurred while displaying information:" & vbNewLine & Err.Description
            MsgBox(strMessage, MsgBoxStyle.Exclamation, "ADChangeTracker")
        End If
        Resume ExitHandler
    End Sub


    ''' <summary>
    ''' Turns one result table into a report and sends it to each enabled output: file export,
    ''' printer and e-mail. It does nothing when objTable is Nothing. Errors are logged, not thrown.
    ''' </summary>
    Public Sub ExportReportInfo(ByVal objTaskInfo As Channel.TaskInfo, ByVal ExportPath As String, ByVal ReportName As String, ByVal ReportSource As String, ByRef objTable As DataTable)

        Dim objReportViewer As ReportViewer.Manager.Main = Nothing
        Dim ExportFormat As String = objTaskInfo.ExportFormat

        Dim dtReport As DataTable = Nothing
        Try
            Cursor.Current = Cursors.WaitCursor

            If Not objTable Is Nothing Then
                ' The e-mail step gets its own copy, which is disposed in Finally. The viewer uses
                ' objTable itself.
                dtReport = objTable.Copy()

                objReportViewer = New ReportViewer.Manager.Main("Active Directory Change Tracker", "2.3", "ADChangeTracker", Product.CurrentPath(String.Empty), Product.CurrentPath("ADChangeTrackerErrorLog.Log"), blnIsEvalVersion, Product.LicenseDisplayName, 100, False, False, True, False)


                If Not String.IsNullOrEmpty(ReportName) Then
                    objReportViewer.AddReportHeader("Report Name", ReportName)
                End If

                If Not String.IsNullOrEmpty(ReportSource) Then
                    objReportViewer.AddReportHeader("Source", ReportSource)
                End If

                ' The headers above keep the original name. Only the name used for output files is
                ' changed, so "a:b/c" becomes "a-b-c".
                ReportName = ReportName.Replace(":", "-")
                ReportName = ReportName.Replace("/", "-")
                ReportName = ReportName.Replace("=", "-")

                ExportFormat = objTaskInfo.ExportFormat

                If objTaskInfo.ExportReport = True Then

                    lblUpdateVariablesAppendText("Exporting " & ReportName & " report...", "")
                    ' Exporting always uses letter-size paper, 8.5 by 11, with 0.25 margins,
                    ' whatever page setup the task holds.
                    objReportViewer.SetExportPageSetupSettings(True, 8.5D, 11D, "", 0.25D, 0.25D, 0.25D, 0.25D)
                    ' Export runs only if the report is built and the viewer loads. A failure at
                    ' either step skips the export without logging.
                    If objReportViewer.CreateReportUsingDataTable(objTable) Then
                        If objReportViewer.LoadReportViewer() Then
                            objReportViewer.Export(ExportPath, ReportName, ExportFormat, True, "")
                        End If
                    End If
                End If

                If objTaskInfo.PrintReport = True Then
                    lblUpdateVariablesAppendText("Printing" & ReportName & " report...", "")

                    With objTaskInfo

                        ' With no paper size in the page setup, printing falls back to portrait
                        ' with the same letter-size defaults used for export.
                        If Not .PagesSetupInfo.PapersSize Is Nothing Then
                            ' Sizes and margins are divided by 100 to match the 8.5 by 11 and 0.25
                            ' defaults, e.g. width 850 gives 8.5 and height 1169 gives 11.69.
                            Dim sngSize As Decimal = CType(.PagesSetupInfo.PapersSize.Width / 100, Decimal)
                            Dim sngHeight As Decimal = CType(.PagesSetupInfo.PapersSize.Height / 100, Decimal)

                            Dim sngLeftMargin As Decimal = CType(.PagesSetupInfo.MarginRegion.Left / 100, Decimal)
                            Dim sngRightMargin As Decimal = CType(.PagesSetupInfo.MarginRegion.Right / 100, Decimal)
                            Dim sngTopMargin As Decimal = CType(.PagesSetupInfo.MarginRegion.Top / 100, Decimal)
                            Dim sngBottomMargin As Decimal = CType(.PagesSetupInfo.MarginRegion.Bottom / 100, Decimal)

                            ' The result is not checked, so a failed print is not reported here.
                            If objReportViewer.PrintReportData(.PrinterName, ExportPath, ReportName, ExportFormat, True, .PagesSetupInfo.IsLandScape, sngSize, sngHeight, .PagesSetupInfo.SourceName, sngLeftMargin, sngRightMargin _
                             , sngTopMargin, sngBottomMargin) Then
                            End If
                        Else
                            If objReportViewer.PrintReportData(.PrinterName, ExportPath, ReportName, ExportFormat, True, False, 8.5D, 11D, "", 0.25D, 0.25D _
                             , 0.25D, 0.25D) Then
                            End If
                        End If
                    End With
                End If

                If objTaskInfo.EmailReport = True Then
                    Dim strHostNAme As String
                    Dim strEmailSettingsPath As String
                    Dim strSMTPServerPassword As String
                    Dim strFileAttachmentPath As String
                    Dim strErrorDescription As String

                    With objTaskInfo

                        strHostNAme = .SMTPServerName
                        strEmailSettingsPath = ""
                        strSMTPServerPassword = ""
                        strFileAttachmentPath = ""
                        strErrorDescription = ""

                        lblUpdateVariablesAppendText("E-mailing " & ReportName & " report...", "")
                        ' E-mail goes out only when an SMTP server is set. The settings path is
                        ' passed as an empty string, and the report travels as the dtReport copy.
                        If Not String.IsNullOrEmpty(strHostNAme) Then
                            Utilities.SendEmailInNonInteractiveMode(ReportName, .EMailFromAddress, .EMailToAddress, .EMailSubjectText, .EMailBodyText, .EMailAttachFormat, .SMTPServerName, strEmailSettingsPath, .EMailCanCompress, ReportSource, _
                            dtReport, blnIsEvalVersion, strErrorDescription)
                        Else
                            Utilities.WriteToLog(ClassName, "ExportReportInfo", "Send E-mail failed: SMTP Server is empty", Err.Number, "")
                        End If

                    End With
                End If
            End If
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "ExportReportInfo", ex.Message, Err.Number, "")
        Finally
            objReportViewer = Nothing

            If Not (dtReport Is Nothing) Then
                dtReport.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies the visible columns of a grid into a new DataTable, using header texts as column
    ''' names, and returns True on success. The objDt passed in is always replaced. Two visible
    ''' columns with the same header text make Columns.Add throw, so the result is False.
    ''' </summary>
    Public Function LoadDataFromGridToDataTable(ByVal objGrd As DataGridView, ByRef objDt As DataTable) As Boolean

        Dim blnResult As Boolean = False

        Try
            Dim intCols As Integer
            Dim column As DataGridViewColumn
            Dim row As DataRow
            Dim rows As DataGridViewRow

            objDt = Nothing

            If objDt Is Nothing Then
                objDt = New DataTable
            End If

            For Each column In objGrd.Columns
                If column.Visible Then objDt.Columns.Add(column.HeaderText)
            Next

            ' Every grid row is copied, including the new-row placeholder when the grid allows
            ' adding rows.
            For Each rows In objGrd.Rows
                row = objDt.NewRow()

                intCols = 0

                ' intCols counts only visible cells, so the values line up with the columns added
                ' above. For example, with cells A (hidden), B and C, B goes to column 0 and C to
                ' column 1.
                For j As Integer = 0 To rows.Cells.Count - 1

                    If rows.Cells(j).Visible Then
                        row(intCols) = rows.Cells(j).Value
                        intCols = intCols + 1
                    End If

                Next

                objDt.Rows.Add(row)
                row = Nothing
            Next

            blnResult = True
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "LoadDataFromGridToDataTable", ex.Message, 0, "")
            blnResult = False
        Finally
            LoadDataFromGridToDataTable = blnResult
        End Try


    End Function

#End Region

    ''' <summary>
    ''' Win32 function called by Load to make this form the active window.
    ''' </summary>
    Private Declare Function SetActiveWindow Lib "user32" (ByVal p0 As Integer) As Integer
End Class
