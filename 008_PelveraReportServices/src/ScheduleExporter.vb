' Exports the result of a query against SQL Server or an Access MDB file into an HTML, CSV or
' Excel report, using a separate exporter object for each format. The constructor stores the
' report settings, partly in shared variables such as EVAL_RECORD_COUNT, EvalCounter and
' ReportFormat that are declared outside this class. It then creates the exporter, hands it back
' through its ByRef argument, sets the exporter's properties and calls StartReportProcessing. The
' caller then passes that same exporter to ScheduleReportExportSQL or ScheduleReportExportMDB, and
' finally to EndCustomExportprocess. Failures are written to the log through WriteToLog and are
' not rethrown, so callers get no exception.
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Windows.Forms
Public Class ScheduleExporter
    ''' <summary>
    ''' Used as the source name in every log entry this class writes.
    ''' </summary>
    Dim strFileName As String = "Pelvera.ReportServices - ScheduleExporter"
    Dim objCSVExport As New CustomCSVExport
    Dim objHTMLExport As New CustomHTMLExport
    Dim objXLSXExport As New CustomExcelExport
    Dim objExportSettingsInfo As ExportSettingsInfo = Nothing
    Dim objCustFormat As Object = Nothing
    Dim mPleftstatus As Object = Nothing
    Public Property ReportGenerateDate As String
    Public IsEval As Boolean
    Public EvalMessage As String
    Public MaxEvalRecordCount As Integer
    Public Property ApplicationDirectoryPath As String
    Public Property ApplicationVersion As String
    Public Property ApplicationName As String
    Public Property ApplicationShortName As String
    Public Property ReportName As String
    Public Property ErrorLogFilePath As String
    Public Property CurrentDateTime As String
    ''' <summary>
    ''' The constructor fills this with "Report Name" first, then adds the caller's headers whose
    ''' keys are not already present.
    ''' </summary>
    Public Property ReportHeadervalues As New Dictionary(Of String, String)
    ''' <summary>
    ''' objCustomformat is ByRef, so the caller gets back the exporter created here and must pass it
    ''' to the export and end methods. MaxiEvalRecordCount is a Long but is stored into Integer
    ''' fields.
    ''' </summary>
    Public Sub New(strapplicationName As String, strApplicationShortName As String, strapplicationVersion As String, strapplicationDirectoryPath As String, strerrorLogFilePath As String, isEvalVersion As Boolean, strReportName As String, strReportGeneratedDate As String, strReportFormat As String, ByRef objCustomformat As Object, Optional ReportHeaders As Dictionary(Of String, String) = Nothing, Optional MaxiEvalRecordCount As Long = 10, Optional ColumnCount As Integer = 0, Optional strLicenseType As String = "")
        Try
            Me.ApplicationName = strapplicationName
            Me.ApplicationVersion = strapplicationVersion
            Me.ApplicationDirectoryPath = strapplicationDirectoryPath
            Me.ReportName = strReportName
            ErrLogFilePath = strerrorLogFilePath
            ReportGenerateDate = strReportGeneratedDate
            IsEval = isEvalVersion
            ' Now is converted to a String using the current culture, because CurrentDateTime is a
            ' String property.
            CurrentDateTime = Now
            MaxEvalRecordCount = MaxiEvalRecordCount
            Productname = strapplicationName
            productVersion = strapplicationVersion
            ' The export methods compare EvalCounter with EVAL_RECORD_COUNT. With the default of
            ' 10, once EvalCounter reaches 10 in an evaluation build, every later export call
            ' returns without querying.
            EVAL_RECORD_COUNT = MaxiEvalRecordCount
            ReportFormat = strReportFormat
            LicenseType = strLicenseType
            EvalCounter = 0 ' initialize eval counter
            ExcelColumnCount = ColumnCount
            Dim strkey As String
            ReportHeadervalues.Add("Report Name", strReportName)
            ' CheckDictinary returns False only when ReportHeaders is Nothing, so a missing header
            ' dictionary is skipped instead of failing.
            If (CheckDictinary(ReportHeaders)) Then
                If ReportHeaders.Count <> 0 Then
                    Dim strrValue As String = String.Empty
                    For Each strkey In ReportHeaders.Keys
                        ' If a key is duplicated, the existing entry wins, so a caller-supplied
                        ' "Report Name" never replaces the strReportName argument.
                        If (ReportHeadervalues.ContainsKey(strkey) = False) Then
                            ReportHeaders.TryGetValue(strkey, strrValue)
                            ReportHeadervalues.Add(strkey, strrValue)
                        End If
                    Next
                End If
            End If
            ' The comparisons are case-sensitive. For any other format string, such as "html", the
            ' object passed in by the caller is used unchanged.
            If strReportFormat = "HTML" Then
                objCustomformat = New Pelvera.ReportServices.CustomHTMLExport()
            ElseIf strReportFormat = "CSV" Then
                objCustomformat = New Pelvera.ReportServices.CustomCSVExport()
            ElseIf strReportFormat = "XLS" Or strReportFormat = "XLSX" Then
                objCustomformat = New Pelvera.ReportServices.CustomExcelExport()
            End If
            ' XLS is changed to XLSX only after the exporter is chosen, so it affects just the
            ' file extension. For example, ReportName "Audit" with format "XLS" gives "Audit.XLSX"
            ' inside ApplicationDirectoryPath.
            If strReportFormat = "XLS" Then
                strReportFormat = "XLSX"
            End If
            ' The calls are late-bound on Object and resolved at run time. A missing member, or an
            ' exporter that is Nothing, raises an exception that the Catch below logs. The
            ' exporter receives the caller's raw ReportHeaders, not the merged ReportHeadervalues.
            With objCustomformat
                .ReportHeaders = ReportHeaders
                .ReportName = ReportName
                .Productname = ApplicationName
                .ProductVersion = ApplicationVersion
                .InputFileName = System.IO.Path.Combine(ApplicationDirectoryPath, ReportName & "." & strReportFormat)
                .IsEval = IsEval
                .StartReportProcessing()
            End With
        Catch ex As Exception
            ' Inside a Catch, Err.Number holds the error number of the caught exception.
            WriteToLog(Err.Number.ToString, ex.Message, strFileName, "New")
        End Try
    End Sub
    Public Function CheckDictinary(Dictionaryvalues As Dictionary(Of String, String)) As Boolean
        On Error GoTo l0
        ' For any non-null dictionary Count is at least zero, so this returns True. A Nothing
        ' argument raises an error, which On Error sends to l0.
        If Dictionaryvalues.Count >= 0 Then
            Return True
        End If
        Return True
l0:
        Return False
    End Function
    ''' <summary>
    ''' Call this last, once all the export calls are done, with the exporter the constructor
    ''' returned. Legends is passed straight to EndReportProcessing.
    ''' </summary>
    Public Sub EndCustomExportprocess(objCustomformat As Object, Optional Legends As String = "")
        Try
            With objCustomformat
                .EndReportProcessing(Legends)
            End With
        Catch ex As Exception
            WriteToLog(Err.Number.ToString, ex.Message, strFileName, "EndCustomExportprocess")
        End Try
    End Sub
    Public Sub ScheduleReportExportSQL(CustomformatObject As Object, SQLQuery As String, DatabaseName As String, SqlServername As String, AuthenticationMode As AuthenticationMode, UserName As String, Password As String, Optional IsHighlightNeeded As Boolean = False, Optional ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ItemstoHiglight As List(Of String) = Nothing, Optional PermissionstoHighlight As List(Of String) = Nothing, Optional AccounttoHighlight As List(Of String) = Nothing, Optional IsCompareACLs As Boolean = False, Optional ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing, Optional ColumnName As String = "")
        Dim sqlCommand As SqlCommand
        Try
            ' In an evaluation build that has reached the record limit, the call returns without
            ' connecting to the database.
            If (IsEval = True AndAlso EvalCounter >= EVAL_RECORD_COUNT) Then
                Exit Sub
            End If
            Dim strConnectonActivityLogTable = String.Empty
            Dim nid As New Object()
            ' The connection details and query are kept in shared variables, so they remain after
            ' this call returns.
            strSQLDBname = DatabaseName
            strSQLServerName = SqlServername
            strSQLServerUserName = UserName
            strSQLServerUserPassword = Password
            CurrentAuthMode = AuthenticationMode
            strSqlQuery = SQLQuery
            objExportSettingsInfo = New ExportSettingsInfo()
            objExportSettingsInfo.ReportName = ReportName
            objExportSettingsInfo.ReportGenerateDate = ReportGenerateDate
            objExportSettingsInfo.ErrorLogFilePath = ErrLogFilePath
            objExportSettingsInfo.ApplicationName = ApplicationName
            objExportSettingsInfo.ApplicationVersion = ApplicationVersion
            objExportSettingsInfo.ApplicationDirectoryPath = ApplicationDirectoryPath
            objExportSettingsInfo.IsEval = IsEval
            objExportSettingsInfo.MaxEvalRecordCount = MaxEvalRecordCount
            objExportSettingsInfo.CurrentDateTime = CurrentDateTime
            ' The settings object shares the same ReportHeadervalues dictionary instance rather
            ' than a copy of it.
            objExportSettingsInfo.ReportHeadervalues = ReportHeadervalues
            Dim sqlreader As SqlDataReader = Nothing
            Dim strConnecton As String = String.Empty
            Dim sqlCommandActivityLogTable As New SqlCommand()
            Dim sqlconn As New SqlConnection()
            Dim AllCoulumnsFromSQL As New List(Of String)
            Dim connBuilder As New SqlConnectionStringBuilder()
            ' Nothing is replaced with an empty string so that the builder always receives a
            ' String.
            connBuilder.DataSource = If(strSQLServerName, String.Empty)
            connBuilder.InitialCatalog = If(DatabaseName, String.Empty)
            ' The user name and password are used only for SQL authentication. Any other mode uses
            ' the Windows identity of the process.
            If (CurrentAuthMode = Pelvera.ReportServices.AuthenticationMode.SQLAuthentication) Then
                connBuilder.UserID = If(strSQLServerUserName, String.Empty)
                connBuilder.Password = If(strSQLServerUserPassword, String.Empty)
            Else
                connBuilder.IntegratedSecurity = True
            End If
            strConnecton = connBuilder.ConnectionString
            sqlconn = New SqlConnection(strConnecton)
            ' The inner Finally closes the reader and the connection even when the exporter
            ' throws. The exception then reaches the outer Catch and is logged.
            Try
            sqlconn.Open()
            sqlCommand = New SqlCommand()
            sqlCommand.Connection = sqlconn
            sqlCommand.CommandText = SQLQuery

            ' The reader is forward-only. The column names are read first so the exporter gets the
            ' header list along with the open reader, and it then reads the rows itself.
            sqlreader = sqlCommand.ExecuteReader()
            If Not sqlreader Is Nothing Then
                For colCount = 0 To sqlreader.FieldCount - 1
                    AllCoulumnsFromSQL.Add(sqlreader.GetName(colCount))
                Next
                ' A result with zero columns, such as one from a statement that returns no rows,
                ' produces no export output.
                If AllCoulumnsFromSQL.Count > 0 Then
                    ' The compare path also passes IsCompareACLs and ColumnName. The plain path
                    ' does not.
                    If (IsCompareACLs = True) Then
                        With CustomformatObject
                            .AppendDatareaderforCompareACLUsingSQL(sqlreader, AllCoulumnsFromSQL, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName)
                        End With
                    Else
                        With CustomformatObject
                            .AppendDatareaderforSQL(sqlreader, AllCoulumnsFromSQL, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, ItemstoHighlightwithBackColor)
                        End With
                    End If
                End If
            End If
            Finally
                ' The reader is closed before its connection.
                If sqlreader IsNot Nothing Then sqlreader.Close()
                sqlconn.Close()
            End Try
            ' This runs only when the inner block finished without an exception.
            Cursor.Current = Cursors.Default

        Catch ex As Exception
            WriteToLog(Err.Number.ToString, ex.Message, strFileName, "ScheduleReportExportSQL")
        End Try
    End Sub
    ''' <summary>
    ''' Does the same work as ScheduleReportExportSQL, but reads from an Access MDB file through OLE
    ''' DB.
    ''' </summary>
    Public Sub ScheduleReportExportMDB(CustomformatObject As Object, MDBFilename As String, StrQuery As String, Optional IsHighlightNeeded As Boolean = False, Optional ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ItemstoHiglight As List(Of String) = Nothing, Optional PermissionstoHighlight As List(Of String) = Nothing, Optional AccounttoHighlight As List(Of String) = Nothing, Optional IsCompareACLs As Boolean = False, Optional ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing, Optional ColumnName As String = "")
        Dim strConnecton As String = String.Empty
        Dim obj_mdbcon As New Object
        Try
            If (IsEval = True AndAlso EvalCounter >= EVAL_RECORD_COUNT) Then
                Exit Sub
            End If
            objExportSettingsInfo = New ExportSettingsInfo()
            objExportSettingsInfo.ReportName = ReportName
            objExportSettingsInfo.ReportGenerateDate = ReportGenerateDate
            objExportSettingsInfo.ErrorLogFilePath = ErrLogFilePath
            objExportSettingsInfo.ApplicationName = ApplicationName
            objExportSettingsInfo.ApplicationVersion = ApplicationVersion
            objExportSettingsInfo.ApplicationDirectoryPath = ApplicationDirectoryPath
            objExportSettingsInfo.IsEval = IsEval
            objExportSettingsInfo.MaxEvalRecordCount = MaxEvalRecordCount
            objExportSettingsInfo.CurrentDateTime = CurrentDateTime
            objExportSettingsInfo.ReportHeadervalues = ReportHeadervalues
            ' Shows the wait cursor while the file is being opened and read.
            Cursor.Current = Cursors.WaitCursor

            Dim strCon As New OleDbConnection
            Dim cmd As New OleDbCommand
            Dim AllCoulumnsFromMDB As New List(Of String)
            Dim strConnString As String = String.Empty
            Dim connBuilder As New OleDbConnectionStringBuilder()
            ' The Jet 4.0 provider reads .mdb files and is available only to 32-bit processes.
            connBuilder.Provider = "Microsoft.Jet.OLEDB.4.0"
            connBuilder.DataSource = If(MDBFilename, String.Empty)
            strConnString = connBuilder.ConnectionString
            strCon.ConnectionString = strConnString
            Dim reader As OleDbDataReader = Nothing
            Try
            strCon.Open()
            cmd.Connection = strCon
            cmd.CommandText = StrQuery
            cmd.CommandType = CommandType.Text
            reader = cmd.ExecuteReader()
            ' The column names are collected before the reader is handed over, just as on the SQL
            ' path. A result with zero columns produces no output.
            If Not reader Is Nothing Then
                For colCount = 0 To reader.FieldCount - 1
                    AllCoulumnsFromMDB.Add(reader.GetName(colCount))
                Next
                If AllCoulumnsFromMDB.Count > 0 Then
                    ' IsCompareACLs chooses the exporter method, and only the compare variant
                    ' receives ColumnName.
                    If (IsCompareACLs = True) Then
                        With CustomformatObject
                            .AppendDatareaderforCompareACLUsingMDB(reader, AllCoulumnsFromMDB, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName)
                        End With
                    Else
                        With CustomformatObject
                            .AppendDatareaderforMDB(reader, AllCoulumnsFromMDB, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, ItemstoHighlightwithBackColor)
                        End With
                    End If
                End If
            End If
            Finally
                ' The reader and the connection are closed whether or not the exporter throws.
                If reader IsNot Nothing Then reader.Close()
                strCon.Close()
            End Try

        Catch ex As Exception
            ' Errors from opening the file, running the query or exporting end here and are
            ' logged, not rethrown.
            WriteToLog(Err.Number.ToString, ex.Message, strFileName, "ScheduleReportExportMDB")
        End Try
    End Sub


End Class
