Option Strict Off
Option Explicit On
Option Infer On
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.SQLite

Public Class Main
    Private objExportSettingsInfo As ExportSettingsInfo = Nothing
    Private ModuleName As String = "Pelvera.ReportServices - Main"

    ''' <summary>
    ''' Passing 0 releases any window that LockWindowUpdate currently holds locked. That is the only
    ''' way this class calls it.
    ''' </summary>
    <DllImport("user32", EntryPoint:="LockWindowUpdate", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Public Shared Function LockWindowUpdate(ByVal hwndLock As Integer) As Integer
    End Function

    ''' <summary>
    ''' Gets or sets no of record to eval version user can export.
    ''' </summary>
    ''' <value>An Integer, Value specifys to no of record to be exported.</value>
    Public Property EvalRecordInfo As Integer

    ''' <summary>
    ''' Gets or sets Report to be exported.
    ''' </summary>
    ''' <value>A String, Value specifys to report name.</value>
    Public Property ReportName As String

    ''' <summary>
    ''' Gets or sets application name of a product.
    ''' </summary>
    ''' <value>A string, application name.</value>
    Public Property ApplicationName As String

    ''' <summary>
    ''' Gets or sets  Application short Name.
    ''' </summary>
    ''' <value>A String, Value specifys to applicatio short name.</value>
    Public Property ApplicationShortName As String

    ''' <summary>
    ''' Gets or sets application version.
    ''' </summary>
    ''' <value>A string, application version.</value>
    Public Property ApplicationVersion As String

    ''' <summary>
    ''' Gets or sets directory path where the exe resides.
    ''' </summary>
    ''' <value>A String, Value specifys to application folder path.</value>
    Public Property ApplicationDirectoryPath As String

    ''' <summary>
    ''' Gets or sets log file path to where the error logs needs to be stored.
    ''' </summary>
    ''' <value>A String, Value specifys to error log path.</value>
    Public Property ErrorLogFilePath As String

    ''' <summary>
    ''' Gets or sets whether the given report is eval version or not.
    ''' </summary>
    ''' <value>A Boolean Value specifys if the given report is eval version or not. If value is true then it indicates that current report is eval version.</value>
    Public Property IsEval As Boolean

    ''' <summary>
    ''' Gets or sets maximum no of records that can be exported.
    ''' </summary>
    ''' <value>An Integer, Value specifys to maximum no of record exported.</value>
    Public Property MaxEvalRecordCount As Integer

    ''' <summary>
    ''' Gets or sets export format of a report.
    ''' </summary>
    ''' <value>A String, Value specifys to export format.</value>
    Public Property ExportFormat As String

    ''' <summary>
    ''' Gets or sets gridview which needs rto be exported.
    ''' </summary>
    ''' <value>A gridview, value specifys to datagrid can be passed so that grid data can be extracted from it.</value>
    Public Property Grd As DataGridView

    ''' <summary>
    ''' Gets or sets report generate date and time.
    ''' </summary>
    ''' <value>A string, value specifys to report created date and time.</value>
    Public Property ReportGenerateDate As String

    ''' <summary>
    ''' Gets or sets xls version.
    ''' </summary>
    ''' <value>A string, value specifys to xls version.</value>
    Public Property XLSVersion As String

    ''' <summary>
    ''' Gets or sets current date and time.
    ''' </summary>
    ''' <value>A datetime, value specifys to current date and time.</value>
    Public Property CurrentDateTime As DateTime

    ''' <summary>
    ''' Gets or sets report headers which needs to be displayed.
    ''' </summary>
    ''' <value>A dictionary object, value specifys to report header values.</value>
    Public Property ReportHeaders As New Dictionary(Of String, String)

    ''' <summary>
    ''' Gets or sets wheatehr SQL format selected or not.
    ''' </summary>
    ''' <value>A boolean, value specifys to booleal value.</value>
    Public Property IsSQLFormatSelected As Boolean

    ''' <summary>
    ''' pop-Dialog to get custom access info...
    ''' </summary>
    ''' <param name="objCustomformat">An Object, For storing reference of object.</param>
    ''' <param name="strapplicationName">A string, Application Name.</param>
    ''' <param name="strapplicationVersion">A string, Application Version</param>
    ''' <param name="strapplicationDirectoryPath">A string, Application Directory Path</param>
    ''' <param name="strerrorLogFilePath">A string, Error Log file Path</param>
    ''' <param name="isEvalVersion">A boolean, Is Eval Version or not</param>
    ''' <param name="strReportName">A string, Report Name</param>
    ''' <param name="ReportHeaderVals">A dictionary, Report header values with key Value pair</param>
    ''' <param name="evalRecordCountval">A long, Eval Record count</param>
    ''' <param name="strReportFormat">A string, Which format to be exported</param>
    ''' <param name="blnIncludeSqlFormat">A boolean, True will export with SQL format other with html formeat</param>
    ''' <param name="strReportGeneratedDate">A string, Report Generated Date</param>
    ''' <param name="ColumnCount">An integer, value specified to Column Count</param>
    ''' <param name="strLicenseType">An string, value specified to License Type</param>
    ''' <param name="blnRecordFormat">A string, value specified as Don't Ask Again Value</param>
    Public Sub New(ByVal strapplicationName As String, ByVal strApplicatioShortName As String, ByVal strapplicationVersion As String, ByVal strapplicationDirectoryPath As String, ByVal strerrorLogFilePath As String, ByVal isEvalVersion As Boolean, ByVal strReportName As String, ByVal strReportGeneratedDate As String, ByRef objCustomformat As Object, _
Optional ByVal ReportHeadervals As Dictionary(Of String, String) = Nothing, Optional ByVal evalRecordCountval As Long = 10, Optional ByRef strReportFormat As String = "HTML", Optional ByVal blnIncludeSqlFormat As Boolean = False, Optional ByVal ColumnCount As Integer = 0, Optional strLicenseType As String = "", _
Optional ByVal blnRecordFormat As Boolean = False)
        Try
            ReportName = strReportName
            mGlob.ErrLogFilePath = strerrorLogFilePath
            ApplicationName = strapplicationName
            ApplicationVersion = strapplicationVersion
            ApplicationDirectoryPath = strapplicationDirectoryPath
            ReportGenerateDate = strReportGeneratedDate
            IsEval = isEvalVersion
            ' The Long is narrowed to Integer under Option Strict Off. A value above
            ' Integer.MaxValue throws OverflowException, which the Catch below logs.
            MaxEvalRecordCount = evalRecordCountval
            CurrentDateTime = Now
            mGlob.Productname = strapplicationName
            mGlob.ProductShortName = strApplicatioShortName
            mGlob.productVersion = strapplicationVersion
            mGlob.EVAL_RECORD_COUNT = evalRecordCountval
            mGlob.LicenseType = strLicenseType
            ' EvalCounter is reset on every new Main, so each construction starts a fresh
            ' evaluation budget. The export methods below return early once EvalCounter reaches
            ' EVAL_RECORD_COUNT.
            mGlob.EvalCounter = 0
            mGlob.ExcelColumnCount = ColumnCount

            objExportSettingsInfo = New ExportSettingsInfo
            objExportSettingsInfo.ReportName = ReportName
            objExportSettingsInfo.ReportGenerateDate = ReportGenerateDate
            objExportSettingsInfo.ErrorLogFilePath = ErrorLogFilePath
            objExportSettingsInfo.ApplicationName = ApplicationName
            objExportSettingsInfo.ApplicationVersion = ApplicationVersion
            objExportSettingsInfo.ApplicationDirectoryPath = ApplicationDirectoryPath
            objExportSettingsInfo.IsEval = IsEval
            objExportSettingsInfo.MaxEvalRecordCount = MaxEvalRecordCount
            objExportSettingsInfo.CurrentDateTime = CurrentDateTime
            objExportSettingsInfo.ReportHeadervalues = ReportHeaders

            ' The chosen format is read back from objExportSettingsInfo after the dialog.
            ' strReportFormat is ByRef, but this constructor never writes to it, so the caller's
            ' variable keeps its original value.
            objExportSettingsInfo.ExportFormat = strReportFormat
            objExportSettingsInfo.IncludeSQLFormat = blnIncludeSqlFormat
            objExportSettingsInfo.IncludeRecordFormat = blnRecordFormat
            objExportSettingsInfo.LicenseType = strLicenseType

            Cursor.Current = Cursors.WaitCursor
            Dim exportoptionsform As New ExportOptions(objExportSettingsInfo)
            ' Everything below runs only on OK. On cancel, objCustomformat and ReportHeaders are
            ' left as they were.
            If (exportoptionsform.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                ' "Report Name" is always added first. A caller entry with the same key is skipped
                ' by the ContainsKey test, so strReportName wins and Add never meets a duplicate.
                ReportHeaders.Clear()
                ReportHeaders.Add("Report Name", strReportName)
                ' CheckDictinary returns False only when ReportHeadervals is Nothing. An empty
                ' dictionary passes here and is stopped by the Count test.
                If CheckDictinary(ReportHeadervals) Then
                    If ReportHeadervals.Count <> 0 Then
                        Dim GetReportvalues As String = String.Empty
                        For Each Reportkeys As String In ReportHeadervals.Keys
                            If Not ReportHeaders.ContainsKey(Reportkeys) Then
                                ' TryGetValue always succeeds here, because the key comes from the
                                ' same dictionary's Keys.
                                ReportHeadervals.TryGetValue(Reportkeys, GetReportvalues)
                                ReportHeaders.Add(Reportkeys, GetReportvalues)
                            End If
                        Next
                    End If
                End If
                ' XLS is mapped to XLSX, so it uses CustomExcelExport and the file gets the .XLSX
                ' extension.
                If objExportSettingsInfo.ExportFormat = "XLS" Then
                    objExportSettingsInfo.ExportFormat = "XLSX"
                End If
                ' A format other than these four leaves objCustomformat as the caller passed it,
                ' and the With block below then works on that object.
                If objExportSettingsInfo.ExportFormat = "HTML" Then
                    objCustomformat = New CustomHTMLExport
                ElseIf objExportSettingsInfo.ExportFormat = "CSV" Then
                    objCustomformat = New CustomCSVExport
                ElseIf objExportSettingsInfo.ExportFormat = "XLSX" Then
                    objCustomformat = New CustomExcelExport
                ElseIf objExportSettingsInfo.ExportFormat = "SQL" Then
                    ' SQL creates no format object and skips StartReportProcessing. The caller
                    ' reads IsSQLFormatSelected and drives the export itself.
                    IsSQLFormatSelected = True
                End If
                If Not IsSQLFormatSelected Then
                    With objCustomformat
                        ' The format object gets a copy of the merged ReportHeaders, including its
                        ' "Report Name" entry.
                        .ReportHeaders = New Dictionary(Of String, String)(ReportHeaders)
                        .ReportName = ReportName
                        .Productname = ApplicationName
                        .ProductVersion = ApplicationVersion
                        ' The extension is the format string itself. For example, with directory
                        ' "C:\App", report "Audit" and format "XLSX" the file is
                        ' "C:\App\Audit.XLSX".
                        .InputFileName = IO.Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, objExportSettingsInfo.ReportName & "." & objExportSettingsInfo.ExportFormat)
                        .IsEval = IsEval
                        .StartReportProcessing()
                    End With
                End If
                ' This runs only after OK, to release any window that is still locked.
                LockWindowUpdate(0)
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the constructor always completes and the
            ' caller must check objCustomformat itself.
            WriteToLog(Err.Number.ToString(), ex.Message, ModuleName, "New")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when Dicvalu is Nothing: reading Count then raises an error, which jumps
    ''' to ErrorHandler. Any other dictionary, including an empty one, gives True.
    ''' </summary>
    Public Function CheckDictinary(ByVal Dicvalu As Dictionary(Of String, String)) As Boolean
        On Error GoTo ErrorHandler
        If Dicvalu.Count >= 0 Then
            Return True
        End If
        Return True
ErrorHandler:
        Return False
    End Function

    ''' <summary>
    ''' Add the report headers ad per the user requirement.
    ''' </summary>
    ''' <param name="Headername">A String, For specify Report header name.</param>
    ''' <param name="HeaderValue">A String, For specify Report header value.</param>
    Public Sub AddReportHeader(ByVal Headername As String, ByVal HeaderValue As String)
        ' Dictionary.Add throws on a duplicate or Nothing key, and nothing here catches it. The
        ' constructor and ExportReportsUsingCustomExport both clear ReportHeaders, so headers must
        ' be added again before each export.
        ReportHeaders.Add(Headername, HeaderValue)
    End Sub

    ''' <summary>
    ''' Add eport data and export data using sql connection which are fired data using Sql query
    ''' </summary>
    ''' <param name="CustomformatObject">An Object, For specify Custom format object Name</param>
    ''' <param name="SQLQuery">A String, For specify for require sql error</param>
    ''' <param name="DatabaseName">A String, For specify for dbname</param>
    ''' <param name="SqlServername">A String,specify for Servername</param>
    ''' <param name="AuthenticationMode">An AuthenticationMode, Authentications Modes Windows/SQL</param>
    ''' <param name="UserName">A String, To specify User name which we are going to specify</param>
    ''' <param name="Password">A String, To specify  password</param>
    ''' <param name="IsHighlightNeeded">A Boolean, Highlight is neede or not</param>
    ''' <param name="ItemstoHighlightwithColor">A Dictionary, To specify Text needs to be highlighted with color</param>
    ''' <param name="Columnkey">A String, To Specify Column key</param>
    ''' <param name="ItemstoHiglight">A List, To highlight specrific itm</param>
    ''' <param name="PermissionstoHighlight">A List, To highlight specrific Permission</param>
    ''' <param name="AccounttoHighlight">A List, To highlight specrific Account</param>
    ''' <param name="IsCompareACLs">A Boolean, To specify ACL need to Compare or not</param>
    ''' <param name="ItemstoHighlighwithBackColor">A Dictionary, To Highlight specrific itm background colors</param>
    ''' <param name="ColumnName">A String, To specify for Column name</param>
    ''' <param name="grdData">A DataTable, To specify Datatable to be exported</param>
    Public Sub ExportReportsInteractivewithSQL(ByVal CustomformatObject As Object, ByVal SQLQuery As String, ByVal DatabaseName As String, ByVal SqlServername As String, ByVal AuthenticationMode As mGlob.AuthenticationMode, ByVal UserName As String, ByVal Password As String, Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing, Optional ByVal IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlighwithBackColor As Dictionary(Of String, String) = Nothing, Optional ByVal ColumnName As String = "", Optional ByVal grdData As DataTable = Nothing)
        Dim sqlDataReader As SqlDataReader = Nothing
        Dim SQLConnection As New SqlConnection
        Try
            ' In evaluation mode this returns before connecting once the budget is used up.
            ' Nothing in this method increments EvalCounter.
            If IsEval AndAlso EvalCounter >= EVAL_RECORD_COUNT Then Exit Sub
            ' These are kept in shared module state, so each call overwrites the values of the one
            ' before.
            mGlob.strSQLDBname = DatabaseName
            mGlob.strSQLServerName = SqlServername
            mGlob.strSQLServerUserName = UserName
            mGlob.strSQLServerUserPassword = Password
            mGlob.CurrentAuthMode = AuthenticationMode
            mGlob.strSqlQuery = SQLQuery

            Dim DatareaderColumnlist As New List(Of String)
            Dim connectionstring As String = String.Empty
            ' Any mode other than SQLAuthentication falls back to Windows integrated security.
            If mGlob.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication Then
                connectionstring = "Data Source=" & mGlob.strSQLServerName & ";Initial Catalog=" & DatabaseName & ";User ID=" & mGlob.strSQLServerUserName & ";Password=" & mGlob.strSQLServerUserPassword
            Else
                ' For example, server "SRV01" and database "Audit" give "Data Source=SRV01;Initial
                ' Catalog=Audit;Integrated Security=SSPI".
                connectionstring = "Data Source=" & mGlob.strSQLServerName & ";Initial Catalog=" & DatabaseName & ";Integrated Security=SSPI"
            End If

            SQLConnection = New SqlConnection(connectionstring)
            SQLConnection.Open()
            Dim SQLCommand As New SqlCommand()

            SQLCommand.Connection = SQLConnection
            SQLCommand.CommandText = SQLQuery
            sqlDataReader = SQLCommand.ExecuteReader
            If Not sqlDataReader Is Nothing Then

                For Columncount = 0 To sqlDataReader.FieldCount - 1
                    DatareaderColumnlist.Add(sqlDataReader.GetName(Columncount))
                Next Columncount
                ' A query that returns no columns exports nothing, but the reader and connection
                ' are still closed.
                If DatareaderColumnlist.Count > 0 Then
                    If IsCompareACLs = True Then
                        ' Option Strict Off makes these calls late-bound: they resolve on the
                        ' runtime type of CustomformatObject. A missing member raises
                        ' MissingMemberException, which is caught and logged.
                        CustomformatObject.AppendDatareaderforCompareACLUsingSQL(sqlDataReader, DatareaderColumnlist, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlighwithBackColor, ColumnName)
                    Else
                        ' objExportSettingsInfo is the object built by the constructor, or the one
                        ' built by ExportReportsUsingCustomExport if that ran later. In single-row
                        ' mode the reader is ignored and grdData is exported instead.
                        If objExportSettingsInfo.IsSingleRow Then
                            CustomformatObject.AppendDataFromDataTable(grdData)
                        Else
                            ' Only this SQL path and the SQLite XLSX path wrap the append in
                            ' Start/EndReportProcessing. On the other paths the caller finishes
                            ' the report, for example through EndCustomExportprocess.
                            CustomformatObject.StartReportProcessing()
                            CustomformatObject.AppendDatareaderforSQL(sqlDataReader, DatareaderColumnlist, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, ItemstoHighlighwithBackColor)
                            CustomformatObject.EndReportProcessing()
                        End If

                    End If
                End If
            End If

            Cursor.Current = Cursors.Default
        Catch ex As Exception
            WriteToLog(Err.Number.ToString(), ex.Message, ModuleName, "ExportReportsInteractivewithSQL")
        Finally
            ' The reader is closed before its connection.
            If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
            SQLConnection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Add eport data and export data using sqlite connection which are fired data using Sql query
    ''' </summary>
    ''' <param name="CustomformatObject">An Object, For specify Custom format object Name</param>
    ''' <param name="ApplicationDBFilename">A String,specify for Servername</param>
    ''' <param name="StrQuery">A String, For specify for require sql error</param>
    ''' <param name="IsHighlightNeeded">A Boolean, Highlight is neede or not</param>
    ''' <param name="ItemstoHighlightwithColor">A Dictionary, To specify Text needs to be highlighted with color</param>
    ''' <param name="Columnkey">A String, To Specify Column key</param>
    ''' <param name="ItemstoHiglight">A List, To highlight specrific itm</param>
    ''' <param name="PermissionstoHighlight">A List, To highlight specrific Permission</param>
    ''' <param name="AccounttoHighlight">A List, To highlight specrific Account</param>
    ''' <param name="IsCompareACLs">A Boolean, To specify ACL need to Compare or not</param>
    ''' <param name="ItemstoHighlightwithBackColor">A Dictionary, To Highlight specrific itm background colors</param>
    ''' <param name="ColumnName">A String, To specify for Column name</param>
    ''' <param name="grdDataTable">A DataTable, To specify Datatable to be exported</param>
    ''' <param name="IncludeGrouping">Boolean which specified "Include Grouping in Report" option is enabled/disabled.</param>
    Public Sub ExportReportsInteractivewithSQLite(ByVal CustomformatObject As Object, ByVal ApplicationDBFilename As String, ByVal StrQuery As String, Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing, Optional ByVal IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing, Optional ByVal ColumnName As String = "", Optional ByVal grdDataTable As DataTable = Nothing, Optional ByVal IncludeGrouping As Boolean = True)
        Dim sqlDataconnection As SQLiteConnection = Nothing
        Dim SQLiteReader As SQLiteDataReader = Nothing
        Try
            If IsEval AndAlso EvalCounter >= EVAL_RECORD_COUNT Then Exit Sub
            sqlDataconnection = New SQLiteConnection()
            Dim SQLiteCmd As New SQLiteCommand
            Dim DatareadercolumnList As New List(Of String)

            Dim connectionstring As String = String.Empty
            ' For example, "C:\data\app.db" gives "Data
            ' Source=C:\data\app.db;Version=3;datetimeformat=CurrentCulture". The last setting
            ' makes System.Data.SQLite read and write DateTime text using the current culture.
            connectionstring = String.Format("Data Source={0};Version=3;datetimeformat=CurrentCulture", ApplicationDBFilename)
            sqlDataconnection.ConnectionString = connectionstring
            sqlDataconnection.Open()
            SQLiteCmd.Connection = sqlDataconnection
            SQLiteCmd.CommandText = StrQuery
            SQLiteCmd.CommandType = CommandType.Text
            SQLiteReader = SQLiteCmd.ExecuteReader()
            If (Not SQLiteReader Is Nothing) Then
                For Columncount = 0 To SQLiteReader.FieldCount - 1
                    DatareadercolumnList.Add(SQLiteReader.GetName(Columncount))
                Next
                If DatareadercolumnList.Count > 0 Then
                    If IsCompareACLs = True Then

                        ' The SQLite reader goes to the method with MDB in its name. It is
                        ' late-bound, so the format object must accept a SQLiteDataReader there.
                        CustomformatObject.AppendDatareaderforCompareACLUsingMDB(SQLiteReader, DatareadercolumnList, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName)
                    Else
                        If objExportSettingsInfo.IsSingleRow Then
                            CustomformatObject.AppendDataFromDataTable(grdDataTable)
                        ElseIf (objExportSettingsInfo.ExportFormat = "XLSX") Then
                            CustomformatObject.StartReportProcessing()
                            CustomformatObject.AppendDatareaderforSQLite(SQLiteReader, DatareadercolumnList, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, ItemstoHighlightwithBackColor, IncludeGrouping)
                            CustomformatObject.EndReportProcessing()
                        Else
                            CustomformatObject.AppendDatareaderforSQLite(SQLiteReader, DatareadercolumnList, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, ItemstoHighlightwithBackColor)
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number.ToString(), ex.Message, ModuleName, "ExportReportsInteractivewithSQLite")
        Finally
            If SQLiteReader IsNot Nothing Then SQLiteReader.Close()
            If sqlDataconnection IsNot Nothing Then sqlDataconnection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Export with Progress bar Progress
    ''' </summary>
    ''' <param name="objexportSet">An Exportprogresssetting class is used to specify expoarate class values</param>
    ''' <param name="ObjMain">An objects of main class show the progress bar</param>
    Public Sub ExportReportswithProgressBar(ByVal objexportSet As ExportProgressSettings, ByVal ObjMain As Main)
        Try
            ' The dialog is modal, so this method does not return until the progress dialog
            ' closes.
            Dim ObjProgressBarDiag As New ProgressBarDiag(objexportSet, ObjMain)
            ObjProgressBarDiag.ShowDialog()
        Catch ex As Exception
            WriteToLog(Err.Number.ToString(), ex.Message, ModuleName, "ExportReportswithProgressBar")
        End Try
    End Sub

    ''' <summary>
    ''' Add eport data and export data using sqlite connection which are fired data using Sql query
    ''' </summary>
    ''' <param name="CustomformatObject">An Object, For specify Custom format object Name</param>
    ''' <param name="MDBFilename">A String, For specify for MDB file Path</param>
    ''' <param name="StrQuery">A String, For specify for require sql error</param>
    ''' <param name="IsHighlightNeeded">A Boolean, Highlight is neede or not</param>
    ''' <param name="ItemstoHighlightwithColor">A Dictionary, To specify Text needs to be highlighted with color</param>
    ''' <param name="Columnkey">A String, To Specify Column key</param>
    ''' <param name="ItemstoHiglight">A List, To highlight specrific itm</param>
    ''' <param name="PermissionstoHighlight">A List, To highlight specrific Permission</param>
    ''' <param name="AccounttoHighlight">A List, To highlight specrific Account</param>
    ''' <param name="IsCompareACLs">A Boolean, To specify ACL need to Compare or not</param>
    ''' <param name="ItemstoHighlightwithBackColor">A Dictionary, To Highlight specrific itm background colors</param>
    ''' <param name="ColumnName">A String, To specify for Column name</param>
    ''' <param name="grdDataTable">A DataTable, To specify Datatable to be exported</param>
    Public Sub ExportReportsInteractivewithMDB(ByVal CustomformatObject As Object, ByVal MDBFilename As String, ByVal StrQuery As String, Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing, Optional ByVal IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing, Optional ByVal ColumnName As String = "", Optional ByVal grdDataTable As DataTable = Nothing)
        Dim accessDataconnection As OleDbConnection = Nothing
        Dim AcessdataReader As OleDbDataReader = Nothing
        Try
            If IsEval AndAlso EvalCounter >= EVAL_RECORD_COUNT Then Exit Sub
            accessDataconnection = New OleDbConnection
            Dim AccessCmd As New OleDbCommand()
            Dim DatareadercolumnList As New List(Of String)

            Dim connectionstring As String = String.Empty
            ' The Microsoft.Jet.OLEDB.4.0 provider exists only for 32-bit processes, so this path
            ' needs the host to run as 32-bit.
            connectionstring = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & MDBFilename & ";"
            accessDataconnection.ConnectionString = connectionstring
            accessDataconnection.Open()
            AccessCmd.Connection = accessDataconnection
            AccessCmd.CommandText = StrQuery
            AccessCmd.CommandType = CommandType.Text
            AcessdataReader = AccessCmd.ExecuteReader()
            If Not AcessdataReader Is Nothing Then
                For Columncount = 0 To AcessdataReader.FieldCount - 1
                    DatareadercolumnList.Add(AcessdataReader.GetName(Columncount))
                Next
                If DatareadercolumnList.Count > 0 Then
                    If IsCompareACLs = True Then

                        CustomformatObject.AppendDatareaderforCompareACLUsingMDB(AcessdataReader, DatareadercolumnList, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName)
                    Else
                        ' There is no Start/EndReportProcessing call for Access data, so the
                        ' caller must start and end the report.
                        If objExportSettingsInfo.IsSingleRow Then
                            CustomformatObject.AppendDataFromDataTable(grdDataTable)
                        Else
                            CustomformatObject.AppendDatareaderforMDB(AcessdataReader, DatareadercolumnList, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, ItemstoHighlightwithBackColor)
                        End If

                    End If
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number.ToString(), ex.Message, ModuleName, "ExportReportsInteractivewithMDB")
        Finally
            If AcessdataReader IsNot Nothing Then AcessdataReader.Close()
            If accessDataconnection IsNot Nothing Then accessDataconnection.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' To export report using gridview
    ''' </summary>
    ''' <returns>Returns true if the report is exported successfully</returns>
    Public Function ExportReportsUsingCustomExport() As Boolean
        Dim status As Boolean = False
        Try
            ' This replaces the settings object made by the constructor. Later SQL, SQLite and
            ' Access calls read IsSingleRow from this new object.
            objExportSettingsInfo = New ExportSettingsInfo
            objExportSettingsInfo.ReportName = ReportName
            objExportSettingsInfo.ReportGenerateDate = ReportGenerateDate
            objExportSettingsInfo.ErrorLogFilePath = ErrorLogFilePath
            objExportSettingsInfo.ApplicationName = ApplicationName
            objExportSettingsInfo.ApplicationVersion = ApplicationVersion
            objExportSettingsInfo.ApplicationDirectoryPath = ApplicationDirectoryPath
            objExportSettingsInfo.IsEval = IsEval
            objExportSettingsInfo.MaxEvalRecordCount = MaxEvalRecordCount
            objExportSettingsInfo.CurrentDateTime = CurrentDateTime
            ' Grd must be set before this call, because this object is the only way the grid
            ' reaches ExportFromGridView.
            objExportSettingsInfo.Grd = Grd
            objExportSettingsInfo.ReportHeadervalues = ReportHeaders

            Cursor.Current = Cursors.WaitCursor
            Dim exportoptionsform As New ExportOptions(objExportSettingsInfo)
            If (exportoptionsform.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                Dim objInteractiveExportProcess As New InteractiveExportProcess
                objInteractiveExportProcess.objExportSettingsInfo = objExportSettingsInfo
                objInteractiveExportProcess.ExportFromGridView()
                LockWindowUpdate(0)
                ' The success message is shown only when ExportFromGridView returns without
                ' throwing.
                MessageBox.Show("Report exported successfully.", mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                status = True
            End If
            ' Headers are cleared after both OK and cancel, but an exception skips this line.
            ReportHeaders.Clear()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, ModuleName, "ExportReportsUsingCustomExport")
            status = False
        Finally
            ' Assigning the function name in Finally sets the return value: True only after OK and
            ' a completed export, False on cancel or error.
            ExportReportsUsingCustomExport = status
        End Try
    End Function

    ''' <summary>
    ''' end the reports
    ''' </summary>
    ''' <param name="objCustomformat">An object, to specify custom object for End process</param>
    ''' <param name="legends">A string, to specify legends of custom reports</param>
    Public Sub EndCustomExportprocess(ByVal objCustomformat As Object, Optional ByVal legends As String = "")
        Try
            ' The message is shown only if EndReportProcessing returns without throwing. A failure
            ' is logged with no message to the user.
            objCustomformat.EndReportProcessing(legends)
            MessageBox.Show("Report exported successfully.", mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, ModuleName, "EndCustomExportprocess")
        End Try
    End Sub

End Class
